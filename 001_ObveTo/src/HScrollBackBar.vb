' Draws a horizontal scroll-bar track from three picture boxes: a button at each end and a
' stretched middle line between them. Resize sets the layout, and SetImageColor loads the resource
' images and tints them toward BarColor. Holding an end button raises MouseDown_Start or
' MouseDown_End again and again until the matching MouseUp sets the shared _MouseUp flag. The
' middle line only passes on its press and release.
Imports System.ComponentModel

<ToolboxItem(False)> _
Public Class HScrollBackBar
    Inherits PanelCus


    Public Event MouseDown_Start(ByVal sender As Object, ByVal e As MouseEventArgs)
    Public Event MouseDown_End(ByVal sender As Object, ByVal e As MouseEventArgs)
    Public Event MouseDown_Line(ByVal sender As Object, ByVal e As MouseEventArgs)
    Public Event MouseUp_Line(ByVal sender As Object, ByVal e As MouseEventArgs)

    Private WithEvents _Bar1 As New PictureBox
    Public WithEvents _BarLine As New PictureBox
    Private WithEvents _Bar2 As New PictureBox
    ''' <summary>
    ''' Both end-button loops share this flag: each MouseDown handler clears it, and either MouseUp
    ''' handler sets it to end the loop.
    ''' </summary>
    Private _MouseUp As Boolean = False


    Private _img_Bar1 As Image
    Private _img_Bar2 As Image
    Private _img_BarLine As Image

    ''' <summary>
    ''' These pressed-state images are shown while an end button is held and swapped back on
    ''' MouseUp.
    ''' </summary>
    Private _img_Bar1_C As Image
    Private _img_Bar2_C As Image


    Private _BarColor As Color = Color.White
    Public Property BarColor() As Color
        Get
            Return _BarColor
        End Get
        Set(ByVal value As Color)
            _BarColor = value
            ' Setting the color retints all five images at once, so the new color shows without
            ' waiting for a repaint request.
            Me.SetImageColor()
        End Set
    End Property

    Public Sub New()
        Me.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.BackColor = Color.Transparent

        _Bar1.BorderStyle = BorderStyle.None
        _BarLine.BorderStyle = BorderStyle.None
        _Bar2.BorderStyle = BorderStyle.None
        _Bar1.BackColor = Color.Transparent
        _Bar2.BackColor = Color.Transparent
        _Bar1.SizeMode = PictureBoxSizeMode.Normal
        _BarLine.SizeMode = PictureBoxSizeMode.Normal
        _Bar2.SizeMode = PictureBoxSizeMode.Normal
        _Bar1.BackgroundImageLayout = ImageLayout.Stretch
        _BarLine.BackgroundImageLayout = ImageLayout.Stretch
        _Bar2.BackgroundImageLayout = ImageLayout.Stretch
        ' At this point BarColor is still White, so ChangeColor returns the resource images
        ' untouched.
        Me.SetImageColor()

        Me.Controls.Add(_Bar1)
        Me.Controls.Add(_BarLine)
        Me.Controls.Add(_Bar2)
    End Sub

    Public Sub SetImageColor()
        ' Each call starts again from the resource images before tinting them.
        _img_Bar1 = My.Resources.HBar1
        _img_Bar2 = My.Resources.HBar2
        _img_BarLine = My.Resources.HBarLine

        _img_Bar1_C = My.Resources.HBar1_C
        _img_Bar2_C = My.Resources.HBar2_C

        _img_Bar1 = Me.ChangeColor(_img_Bar1)
        _img_Bar2 = Me.ChangeColor(_img_Bar2)
        ' The factor 0.3 shifts the middle line only part of the way toward BarColor, so it stays
        ' lighter than the end buttons.
        _img_BarLine = Me.ChangeColor(_img_BarLine, 0.3)

        _img_Bar1_C = Me.ChangeColor(_img_Bar1_C)
        _img_Bar2_C = Me.ChangeColor(_img_Bar2_C)

        _Bar1.BackgroundImage = _img_Bar1
        _Bar2.BackgroundImage = _img_Bar2
        _BarLine.BackgroundImage = _img_BarLine

    End Sub

    ''' <summary>
    ''' For each channel of each non-transparent pixel, adds (BarColor channel − 255) × Per and
    ''' clamps the result to 0..255. For example, BarColor.R = 100 gives dr = −155, so a pixel R of
    ''' 200 becomes 45 with Per = 1, and with Per = 0.3 it becomes Math.Round(153.5) = 154. Alpha is
    ''' kept as it is.
    ''' </summary>
    Private Function ChangeColor(ByVal pImage As Image, _
                                 Optional ByVal Per As Single = 1)
        If Me.BarColor = Color.White Then Return pImage

        ' This assignment only casts the reference, so the pixels are written into the passed
        ' image itself, and that same object is returned.
        Dim bm As Bitmap = pImage
        Dim dr, dg, db As Short
        Dim x, y As Integer
        Dim c, c2 As System.Drawing.Color
        dr = Me.BarColor.R - 255
        dg = Me.BarColor.G - 255
        db = Me.BarColor.B - 255
        For x = 0 To bm.Width - 1
            For y = 0 To bm.Height - 1
                c = bm.GetPixel(x, y)
                If c.A <> 0 Then

                    Dim r As Short = Math.Round(c.R + dr * Per)
                    Dim g As Short = Math.Round(c.G + dg * Per)
                    Dim b As Short = Math.Round(c.B + db * Per)

                    If r < 0 Then r = 0
                    If r > 255 Then r = 255
                    If g < 0 Then g = 0
                    If g > 255 Then g = 255
                    If b < 0 Then b = 0
                    If b > 255 Then b = 255

                    c2 = Color.FromArgb(c.A, r, g, b)
                    bm.SetPixel(x, y, c2)
                End If
            Next
        Next

        Return bm
    End Function

    Private Sub HScrollBackBar_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' The end buttons are fixed at 22 pixels wide and the line takes the remaining width. With
        ' a width of 200, the line is 156 wide starting at 22, and _Bar2 starts at 178.
        _Bar1.Width = 22
        _Bar2.Width = 22

        _Bar1.Height = Me.Height
        _BarLine.Height = Me.Height
        _Bar2.Height = Me.Height

        _Bar1.Top = 0
        _Bar1.Left = 0
        _BarLine.Top = 0
        _BarLine.Left = _Bar1.Width
        _BarLine.Width = Me.Width - _Bar1.Width - _Bar2.Width
        _Bar2.Top = 0
        _Bar2.Left = _Bar1.Width + _BarLine.Width
    End Sub

    Private Sub _Bar1_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles _Bar1.MouseDown
        _Bar1.BackgroundImage = _img_Bar1_C
        _MouseUp = False
     
        ' The event fires at once and then about every 90 ms. DoEvents is what lets the MouseUp
        ' handler run and set _MouseUp while this loop is still going.
        Do

            If _MouseUp = True Then GoTo FinMouseMove

            RaiseEvent MouseDown_Start(sender, e)

            System.Threading.Thread.Sleep(90)
            System.Windows.Forms.Application.DoEvents()
        Loop

FinMouseMove:

    End Sub
    Private Sub _Bar1_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles _Bar1.MouseUp
        _MouseUp = True
        _Bar1.BackgroundImage = _img_Bar1
    End Sub

    Private Sub _Bar2_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles _Bar2.MouseDown
        _Bar2.BackgroundImage = _img_Bar2_C
        _MouseUp = False
        
        Do

            If _MouseUp = True Then GoTo FinMouseMove

            RaiseEvent MouseDown_End(sender, e)
            System.Threading.Thread.Sleep(90)
            System.Windows.Forms.Application.DoEvents()
        Loop

FinMouseMove:

    End Sub
    Private Sub _Bar2_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles _Bar2.MouseUp
        _Bar2.BackgroundImage = _img_Bar2
        _MouseUp = True
    End Sub

    ''' <summary>
    ''' The middle line does not repeat: it raises one event per press and one per release.
    ''' </summary>
    Private Sub _BarLine_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles _BarLine.MouseDown

        RaiseEvent MouseDown_Line(sender, e)

    End Sub
    Private Sub _BarLine_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles _BarLine.MouseUp

        RaiseEvent MouseUp_Line(sender, e)

    End Sub


End Class
