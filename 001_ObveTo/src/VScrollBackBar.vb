' Draws a vertical scroll track from three picture boxes stacked top to bottom: a 22-pixel start
' button, a stretched middle line and a 22-pixel end button, with images taken from resources and
' tinted by BarColor. Holding either end button runs a loop that raises its repeat event about
' every 90 milliseconds and pumps messages until the matching mouse-up sets a shared flag. The
' middle line only forwards its mouse down and up to its own events. Changing BarColor reloads and
' tints all five images again.
Option Explicit On
Imports System.ComponentModel
Imports System.Drawing


''' <summary>
''' This is only used to reduce clashes between classes
''' and should be excluded from the Toolbox palette
''' </summary>
<ToolboxItem(False)> _
Public Class VScrollBackBar
    Inherits PanelCus

    ''' <summary>
    ''' Raised over and over while the top button is held; MouseDown_End does the same for the
    ''' bottom button.
    ''' </summary>
    Public Event MouseDown_Start(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    Public Event MouseDown_End(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    Public Event MouseDown_Line(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    Public Event MouseUp_Line(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

    Private WithEvents _Bar1 As PictureBox
    Public WithEvents _BarLine As PictureBox
    Private WithEvents _Bar2 As PictureBox


    ''' <summary>
    ''' Shared by both end buttons: each MouseDown clears it and loops until the MouseUp handler
    ''' sets it.
    ''' </summary>
    Dim _MouseUp As Boolean = False
    Dim _img_Bar1 As System.Drawing.Image
    Dim _img_Bar2 As System.Drawing.Image
    Dim _img_BarLine As System.Drawing.Image

    ''' <summary>
    ''' Pressed-state images, shown only while the matching end button is held down.
    ''' </summary>
    Dim _img_Bar1_C As System.Drawing.Image
    Dim _img_Bar2_C As System.Drawing.Image

    Dim _BarColor As Color = Color.White

    Public Property BarColor() As Color
        Get
            Return Me._BarColor
        End Get
        Set(ByVal value As Color)
            Me._BarColor = value
            ' Reapplies the tint at once, so the new color shows without a resize.
            Me.SetImageColor()
        End Set
    End Property

    Public Sub New()
        _Bar1 = New PictureBox
        _BarLine = New PictureBox
        _Bar2 = New PictureBox

        Me.BorderStyle = BorderStyle.None
        Me.BackColor = System.Drawing.Color.Transparent


        Me._Bar1.BorderStyle = BorderStyle.None
        Me._BarLine.BorderStyle = BorderStyle.None
        Me._Bar2.BorderStyle = BorderStyle.None

        Me._Bar1.BackColor = Color.Transparent
        Me._Bar2.BackColor = Color.Transparent


        Me._Bar1.SizeMode = PictureBoxSizeMode.Normal
        Me._BarLine.SizeMode = PictureBoxSizeMode.Normal
        Me._Bar2.SizeMode = PictureBoxSizeMode.Normal

        Me._Bar1.BackgroundImageLayout = ImageLayout.Stretch
        Me._BarLine.BackgroundImageLayout = ImageLayout.Stretch
        Me._Bar2.BackgroundImageLayout = ImageLayout.Stretch

        ' BarColor is still white here, so the resource images are used untinted.
        Me.SetImageColor()

        Me.Controls.Add(Me._Bar1)
        Me.Controls.Add(Me._BarLine)
        Me.Controls.Add(Me._Bar2)
    End Sub

    Public Sub SetImageColor()
        ' Images are reloaded from resources on every call before tinting.
        Me._img_Bar1 = My.Resources.VBar1
        Me._img_Bar2 = My.Resources.VBar2
        Me._img_BarLine = My.Resources.VBarLine

        Me._img_Bar1_C = My.Resources.VBar1_C
        Me._img_Bar2_C = My.Resources.VBar2_C

        Me._img_Bar1 = ChangeColor(_img_Bar1)
        Me._img_Bar2 = ChangeColor(_img_Bar2)
        Me._img_BarLine = ChangeColor(_img_BarLine, 0.3)

        Me._img_Bar1_C = ChangeColor(_img_Bar1_C)
        Me._img_Bar2_C = ChangeColor(_img_Bar2_C)

        Me._Bar1.BackgroundImage = Me._img_Bar1
        Me._Bar2.BackgroundImage = Me._img_Bar2
        Me._BarLine.BackgroundImage = Me._img_BarLine
    End Sub

    ''' <summary>
    ''' Shifts each visible pixel's channels by (BarColor channel - 255) times Per, which only
    ''' darkens or keeps a channel. Example: BarColor R=200 gives -55, so a pixel R of 240 becomes
    ''' 185 with Per 1, or 223.5 rounded to 224 with Per 0.3.
    ''' </summary>
    Private Function ChangeColor(ByVal pImage As Image, Optional ByVal Per As Single = 1) As Image
        Dim lBitmap As Bitmap
        Dim lColor As Color

        ' 颜色
        Dim R As Int16
        Dim G As Int16
        Dim B As Int16

        ' 当前颜色
        Dim CR As Int16
        Dim CG As Int16
        Dim CB As Int16

        Dim XX As Int32
        Dim YY As Int32

        ' White gives an offset of zero on every channel, so the image is returned as it is.
        If Me.BarColor = Color.White Then
            Return pImage
        End If


        ' The image is cast to Bitmap and its pixels are changed in place, so the returned bitmap
        ' is the same object that was passed in.
        lBitmap = pImage

        ' 计算颜色改变量
        CR = Me.BarColor.R - 255
        CG = Me.BarColor.G - 255
        CB = Me.BarColor.B - 255

        ' 循环改变颜色
        For XX = 0 To lBitmap.Width - 1
            For YY = 0 To lBitmap.Height - 1
                ' 像素颜色
                lColor = lBitmap.GetPixel(XX, YY)

                ' 跳过透明点
                If lColor.A = 0 Then
                    GoTo LNext
                End If

                ' 计算新颜色
                R = lColor.R + CR * Per
                G = lColor.G + CG * Per
                B = lColor.B + CB * Per


                ' 判断范围
                If R < 0 Then R = 0
                If R > 255 Then R = 255
                If G < 0 Then G = 0
                If G > 255 Then G = 255
                If B < 0 Then B = 0
                If B > 255 Then B = 255

                ' 设置新颜色
                lColor = Color.FromArgb(lColor.A, R, G, B)
                lBitmap.SetPixel(XX, YY, lColor)
LNext:
            Next
        Next

        Return lBitmap

    End Function


    Private Sub VScrollBackBar_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Me._Bar1.Height = 22
        Me._Bar2.Height = 22
        Me._Bar1.Width = Me.Width
        Me._BarLine.Width = Me.Width
        Me._Bar2.Width = Me.Width

        Me._Bar1.Top = 0
        Me._Bar1.Left = 0
        Me._BarLine.Top = Me._Bar1.Height
        ' The line fills the space between the two caps, e.g. a height of 100 gives a line of 56
        ' and puts the end button at 78.
        Me._BarLine.Height = Me.Height - Me._Bar1.Height - Me._Bar2.Height
        Me._BarLine.Left = 0
        Me._Bar2.Top = Me._Bar1.Height + Me._BarLine.Height
        Me._Bar2.Left = 0
    End Sub



    Private Sub _Bar1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _Bar1.MouseDown
        Me._Bar1.BackgroundImage = Me._img_Bar1_C

        Me._MouseUp = False

        ' The loop runs on the UI thread; DoEvents is what lets the MouseUp handler run and set
        ' _MouseUp, so without it the loop could never end.
        While True
            If _MouseUp Then
                Return
            End If
            RaiseEvent MouseDown_Start(sender, e)
            System.Threading.Thread.Sleep(90)
            System.Windows.Forms.Application.DoEvents()
        End While


    End Sub

    ''' <summary>
    ''' Ends the repeat loop started in _Bar1_MouseDown and restores the normal image.
    ''' </summary>
    Private Sub _Bar1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _Bar1.MouseUp
        _MouseUp = True

        Me._Bar1.BackgroundImage = Me._img_Bar1
    End Sub

    Private Sub _Bar2_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _Bar2.MouseDown

        Me._Bar2.BackgroundImage = Me._img_Bar2_C
        Me._MouseUp = False

        While True
            If _MouseUp Then
                Return
            End If
            RaiseEvent MouseDown_End(sender, e)
            System.Threading.Thread.Sleep(90)
            System.Windows.Forms.Application.DoEvents()
        End While


    End Sub

    Private Sub _Bar2_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _Bar2.MouseUp
        Me._Bar2.BackgroundImage = Me._img_Bar2
        Me._MouseUp = True
    End Sub

    ''' <summary>
    ''' The line raises a single event per press, with no repeat loop.
    ''' </summary>
    Private Sub _BarLine_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _BarLine.MouseDown
        RaiseEvent MouseDown_Line(sender, e)
    End Sub
    Private Sub _BarLine_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _BarLine.MouseUp
        RaiseEvent MouseUp_Line(sender, e)
    End Sub

End Class
