' Builds a horizontal scroll thumb out of three picture boxes: a 16 px left cap, a stretching
' middle bar that holds a centred 16 px grip, and a 16 px right cap. SetImageColor loads the
' normal and pressed images from resources and tints them toward BarColor. The constructor calls
' it once, and the BarColor setter calls it again. The Resize handler lays the pieces out across
' the panel's full height and width. Mouse events from any piece switch between the pressed and
' normal images and are re-raised through this panel's own MouseMove, MouseDown and MouseUp
' events, so a host handles one control.
Imports System.Math

<System.ComponentModel.ToolboxItem(False)> _
Public Class HScrollSlider
    Inherits System.Windows.Forms.Panel

    ''' <summary>
    ''' MouseMove passes a piece name string as sender, while MouseDown and MouseUp pass the picture
    ''' box that was clicked. The coordinates in e are relative to that piece, not to the panel.
    ''' </summary>
    Public Event MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    Public Event MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    Public Event MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)


    ''' <summary>
    ''' These are declared WithEvents so the Handles clauses below can bind to them.
    ''' </summary>
    Private WithEvents _Slider1 As PictureBox
    Private WithEvents _SliderLine As PictureBox
    Private WithEvents _SliderCenter As PictureBox
    Private WithEvents _Slider2 As PictureBox

    Dim _img_Slider1 As Image
    Dim _img_SliderLine As Image
    Dim _img_Slider2 As Image

    'click
    Dim _img_Slider1_C As Image
    Dim _img_SliderLine_C As Image
    Dim _img_Slider2_C As Image
    Dim _img_SliderCenter As Image
    Dim _img_SliderCenter_C As Image

    ''' <summary>
    ''' ChangeColor skips tinting when this is White, so White shows the resource images unchanged.
    ''' </summary>
    Dim _BarColor As Color = Color.LightCyan

    Public Property BarColor() As Color
        Get
            Return _BarColor
        End Get
        Set(ByVal value As Color)
            _BarColor = value
            ' SetImageColor reloads every image from resources before tinting, so a new colour is
            ' applied to the resource images rather than to previously shifted ones.
            SetImageColor()
        End Set
    End Property


    Public Sub New()
        MyBase.New()

        _Slider1 = New PictureBox
        _SliderLine = New PictureBox
        _SliderCenter = New PictureBox
        _Slider2 = New PictureBox
        _Slider1.Parent = Me
        _SliderLine.Parent = Me
        ' The grip is a child of the bar, so the grip's Left and Top are measured from the bar's
        ' corner.
        _SliderCenter.Parent = _SliderLine
        _Slider2.Parent = Me


        Me.BorderStyle = Windows.Forms.BorderStyle.None
        Me.BackColor = Color.Transparent


        _Slider1.BorderStyle = Windows.Forms.BorderStyle.None
        _SliderLine.BorderStyle = Windows.Forms.BorderStyle.None
        _SliderCenter.BorderStyle = Windows.Forms.BorderStyle.None
        _Slider2.BorderStyle = Windows.Forms.BorderStyle.None

        _Slider1.BackColor = Color.Transparent
        _SliderLine.BackColor = Color.Transparent
        _SliderCenter.BackColor = Color.Transparent
        _Slider2.BackColor = Color.Transparent

        _Slider1.SizeMode = PictureBoxSizeMode.StretchImage
        _SliderLine.SizeMode = PictureBoxSizeMode.StretchImage
        _SliderCenter.SizeMode = PictureBoxSizeMode.StretchImage
        _Slider2.SizeMode = PictureBoxSizeMode.StretchImage

        _Slider1.BackgroundImageLayout = ImageLayout.Stretch
        _SliderLine.BackgroundImageLayout = ImageLayout.Stretch
        _SliderCenter.BackgroundImageLayout = ImageLayout.Stretch
        _Slider2.BackgroundImageLayout = ImageLayout.Stretch

        ' Runs before the pieces are added, so each picture box already has its normal image when
        ' first shown.
        SetImageColor()

        _SliderLine.Controls.Add(_SliderCenter)
        Me.Controls.Add(_Slider1)
        Me.Controls.Add(_SliderLine)
        Me.Controls.Add(_Slider2)

    End Sub

    Public Sub SetImageColor()
        _img_Slider1 = My.Resources.HSlider1
        _img_SliderLine = My.Resources.HSliderLine
        _img_Slider2 = My.Resources.HSlider2
        ' The grip images are never passed through ChangeColor, so they keep their resource
        ' colours whatever BarColor is.
        _img_SliderCenter = My.Resources.HSliderCenter

        _img_Slider1_C = My.Resources.HSlider1_C
        _img_SliderLine_C = My.Resources.HSliderLine_C
        _img_Slider2_C = My.Resources.HSlider2_C
        _img_SliderCenter_C = My.Resources.HSliderCenter_C

        _img_Slider1 = ChangeColor(_img_Slider1)
        _img_SliderLine = ChangeColor(_img_SliderLine)
        _img_Slider2 = ChangeColor(_img_Slider2)
        _img_Slider1_C = ChangeColor(_img_Slider1_C)
        _img_SliderLine_C = ChangeColor(_img_SliderLine_C)
        _img_Slider2_C = ChangeColor(_img_Slider2_C)

        _Slider1.BackgroundImage = _img_Slider1
        _SliderLine.BackgroundImage = _img_SliderLine
        _Slider2.BackgroundImage = _img_Slider2
        _SliderCenter.BackgroundImage = _img_SliderCenter

    End Sub

    ''' <summary>
    ''' Shifts each channel of every visible pixel by BarColor minus 255 and writes the result back
    ''' into the same bitmap it was given. With LightCyan (224,255,255), the shift is (-31,0,0), so
    ''' a grey pixel (200,200,200) becomes (169,200,200) and a white pixel becomes exactly BarColor.
    ''' </summary>
    Private Function ChangeColor(ByVal pImage As Image)
        If BarColor = Color.White Then Return pImage

        ' Short holds the negative shift, from -255 to 0, which Byte could not hold.
        Dim dr As Short = BarColor.R - &HFF
        Dim dg As Short = BarColor.G - &HFF
        Dim db As Short = BarColor.B - &HFF

        Dim aBitmap As Bitmap = pImage
        For x = 0 To aBitmap.Width - 1
            For y = 0 To aBitmap.Height - 1
                Dim aColor As Color = aBitmap.GetPixel(x, y)
                ' Fully transparent pixels are left untouched.
                If aColor.A <> 0 Then
                    Dim newR As Short = aColor.R + dr
                    Dim newG As Short = aColor.G + dg
                    Dim newB As Short = aColor.B + db

                    ' Each channel is clamped to 0..255 before Color.FromArgb, which rejects
                    ' values outside that range.
                    If newR < 0 Then newR = 0
                    If newR > 255 Then newR = 255

                    If newG < 0 Then newG = 0
                    If newG > 255 Then newG = 255

                    If newB < 0 Then newB = 0
                    If newB > 255 Then newB = 255

                    ' The pixel keeps its alpha, so partly transparent edges stay so.
                    aColor = Color.FromArgb(aColor.A, newR, newG, newB)
                    Call aBitmap.SetPixel(x, y, aColor)

                End If
            Next
        Next

        Return aBitmap
    End Function


    ''' <summary>
    ''' For a 200 px panel, both caps are 16 wide, the bar is 168 wide at Left 16, and the right cap
    ''' sits at Left 184. Every piece takes the panel's full height.
    ''' </summary>
    Private Sub HScrollSlider_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        _Slider1.Width = 16
        _Slider2.Width = 16

        _Slider1.Height = Me.Height
        _SliderLine.Height = Me.Height
        _Slider2.Height = Me.Height
        _SliderCenter.Height = Me.Height

        _Slider1.Top = 0
        _Slider1.Left = 0

        _SliderLine.Top = 0
        _SliderLine.Left = _Slider1.Width
        _SliderLine.Width = Me.Width - _Slider1.Width - _Slider2.Width

        _SliderCenter.Top = 0
        ' Centers the 16 px grip on the bar; a 168 bar gives Left 76.
        _SliderCenter.Width = 16
        ' The / operator yields a Double that is rounded to an Integer. A 167 px bar gives 83.5 -
        ' 8 = 75.5, which rounds to 76.
        _SliderCenter.Left = _SliderLine.Width / 2 - _SliderCenter.Width / 2

        _Slider2.Top = 0
        _Slider2.Left = _Slider1.Width + _SliderLine.Width


    End Sub

    Private Sub _Slider1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _Slider1.MouseMove
        ' The sender becomes a name string, so listeners can tell which piece the pointer is over
        ' without holding the private boxes.
        RaiseEvent MouseMove("_Slider1", e)
    End Sub

    Private Sub _SliderLine_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _SliderLine.MouseMove
        RaiseEvent MouseMove("_SliderLine", e)
    End Sub

    Private Sub _Slider2_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _Slider2.MouseMove
        RaiseEvent MouseMove("_Slider2", e)
    End Sub


    ''' <summary>
    ''' Pressing any piece switches all four boxes to their pressed images at once, so the whole
    ''' thumb shows as held.
    ''' </summary>
    Private Sub _SliderLine_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _SliderLine.MouseDown
        _Slider1.BackgroundImage = _img_Slider1_C
        _SliderLine.BackgroundImage = _img_SliderLine_C
        _Slider2.BackgroundImage = _img_Slider2_C
        _SliderCenter.BackgroundImage = _img_SliderCenter_C

        RaiseEvent MouseDown(sender, e)
    End Sub

    ''' <summary>
    ''' Releasing restores the normal images that SetImageColor stored.
    ''' </summary>
    Private Sub _SliderLine_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _SliderLine.MouseUp
        _Slider1.BackgroundImage = _img_Slider1
        _SliderLine.BackgroundImage = _img_SliderLine
        _Slider2.BackgroundImage = _img_Slider2
        _SliderCenter.BackgroundImage = _img_SliderCenter
        RaiseEvent MouseUp(sender, e)
    End Sub


    ''' <summary>
    ''' The left cap repeats the bar's pressed-image swap, and the sender passed on is the cap
    ''' itself.
    ''' </summary>
    Private Sub _Slider1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _Slider1.MouseDown
        _Slider1.BackgroundImage = _img_Slider1_C
        _SliderLine.BackgroundImage = _img_SliderLine_C
        _Slider2.BackgroundImage = _img_Slider2_C
        _SliderCenter.BackgroundImage = _img_SliderCenter_C

        RaiseEvent MouseDown(sender, e)
    End Sub

    Private Sub _Slider1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _Slider1.MouseUp
        _Slider1.BackgroundImage = _img_Slider1
        _SliderLine.BackgroundImage = _img_SliderLine
        _Slider2.BackgroundImage = _img_Slider2
        _SliderCenter.BackgroundImage = _img_SliderCenter
        RaiseEvent MouseUp(sender, e)
    End Sub


    ''' <summary>
    ''' The right cap uses the same pattern, and MouseUp below undoes the swap.
    ''' </summary>
    Private Sub _Slider2_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _Slider2.MouseDown
        _Slider1.BackgroundImage = _img_Slider1_C
        _SliderLine.BackgroundImage = _img_SliderLine_C
        _Slider2.BackgroundImage = _img_Slider2_C
        _SliderCenter.BackgroundImage = _img_SliderCenter_C

        RaiseEvent MouseDown(sender, e)
    End Sub

    Private Sub _Slider2_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _Slider2.MouseUp
        _Slider1.BackgroundImage = _img_Slider1
        _SliderLine.BackgroundImage = _img_SliderLine
        _Slider2.BackgroundImage = _img_Slider2
        _SliderCenter.BackgroundImage = _img_SliderCenter

        RaiseEvent MouseUp(sender, e)
    End Sub

    Private Sub _SliderCenter_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _SliderCenter.MouseDown
        ' The grip forwards to the bar's handlers, so it behaves as part of the bar. Down and Up
        ' still pass the grip box as sender.
        _SliderLine_MouseDown(sender, e)
    End Sub

    Private Sub _SliderCenter_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _SliderCenter.MouseMove
        ' Because it forwards to the bar's handler, the grip reports MouseMove under the bar's
        ' name, "_SliderLine".
        _SliderLine_MouseMove(sender, e)
    End Sub

    Private Sub _SliderCenter_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _SliderCenter.MouseUp
        _SliderLine_MouseUp(sender, e)
    End Sub

End Class
