' Draws a vertical bar as a panel of three stacked picture boxes: a 16-pixel top cap, a stretching
' line and a 16-pixel bottom cap, with a fourth box nested in the line at its middle. Images come
' from the project resources. All but the centre images are tinted toward BarColor whenever
' SetImageColor runs, which the constructor and the BarColor setter both do. Resize lays the parts
' out, and pressing any part swaps all four to pressed images until release. Mouse activity on the
' parts is re-raised through the panel's own events.
Imports System.ComponentModel

<ToolboxItem(False)> _
Public Class VScrollSlider
    Inherits System.Windows.Forms.Panel

    ''' <summary>
    ''' Sender is a string naming the part (the centre box reports as the line), and the coordinates
    ''' in e are relative to that part, not to the panel.
    ''' </summary>
    Public Event MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    ''' <summary>
    ''' Sender is the picture box that was pressed, including the centre box.
    ''' </summary>
    Public Event MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    Public Event MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

    ''' <summary>
    ''' The Handles clauses below hook these boxes; the centre box sits inside the line box, so its
    ''' Top is measured from the line's top edge.
    ''' </summary>
    WithEvents _Slider1 As System.Windows.Forms.PictureBox
    WithEvents _SliderLine As System.Windows.Forms.PictureBox
    WithEvents _SliderCenter As System.Windows.Forms.PictureBox
    WithEvents _Slider2 As System.Windows.Forms.PictureBox

    ''' <summary>
    ''' Normal images shown while no button is held; the _C fields hold the pressed versions swapped
    ''' in by the MouseDown handlers.
    ''' </summary>
    Dim _img_Slider1 As Image
    Dim _img_SliderLine As Image
    Dim _img_Slider2 As Image

    Dim _img_Slider1_C As Image
    Dim _img_SliderLine_C As Image
    Dim _img_Slider2_C As Image

    Dim _img_SliderCenter As Image
    Dim _img_SliderCenter_C As Image

    ''' <summary>
    ''' As a field initializer this is set before the constructor calls SetImageColor, so the first
    ''' tint uses it.
    ''' </summary>
    Dim _BarColor As Color = Color.LightCyan '色情報を保持
    Public Property BarColor() As Color
        Get
            Return _BarColor
        End Get
        Set(ByVal value As Color)
            ' Setting the colour re-tints and reassigns the images at once.
            _BarColor = value
            SetImageColor()
        End Set
    End Property

    Sub New()
        '*初期サイズは規定値で良い。
        _Slider1 = New System.Windows.Forms.PictureBox
        _SliderLine = New System.Windows.Forms.PictureBox
        _SliderCenter = New System.Windows.Forms.PictureBox
        _Slider2 = New System.Windows.Forms.PictureBox

        _Slider1.Parent = Me
        _SliderLine.Parent = Me
        _SliderCenter.Parent = _SliderLine
        _Slider2.Parent = Me

        Me.BorderStyle = BorderStyle.None
        Me.BackColor = Color.Transparent

        _Slider1.BorderStyle = BorderStyle.None
        _SliderLine.BorderStyle = BorderStyle.None
        _SliderCenter.BorderStyle = BorderStyle.None
        _Slider2.BorderStyle = BorderStyle.None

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

        ' Must come after the boxes are created, because SetImageColor assigns their
        ' BackgroundImage.
        SetImageColor()

        '上下クリック用のソリッドバーの登録
        '前　後　以外にも　コントールされたカーソルの間を指定するなんか
        _SliderCenter.Parent = _SliderLine
        _SliderLine.Controls.Add(_SliderCenter)

        Me.Controls.Add(_Slider1)
        Me.Controls.Add(_SliderLine)
        Me.Controls.Add(_Slider2)
    End Sub

    ''' <summary>
    ''' Reloads every image from the resources before tinting, so each call starts from the resource
    ''' pixels rather than an already tinted image; the centre images keep their resource colours.
    ''' </summary>
    Sub SetImageColor()
        _img_Slider1 = My.Resources.VSlider1
        _img_SliderLine = My.Resources.VSliderLine
        _img_Slider2 = My.Resources.VSlider2
        _img_SliderCenter = My.Resources.VSliderCenter
        _img_Slider1_C = My.Resources.VSlider1_C
        _img_SliderLine_C = My.Resources.VSliderLine_C
        _img_Slider2_C = My.Resources.VSlider2_C
        _img_SliderCenter_C = My.Resources.VSliderCenter_C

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
    ''' Lowers each visible pixel by how far BarColor falls below 255 in each channel, so white
    ''' areas become BarColor and darker areas keep their shading. With LightCyan (224, 255, 255)
    ''' the offsets are -31, 0, 0: white becomes (224, 255, 255) and grey (128, 128, 128) becomes
    ''' (97, 128, 128).
    ''' </summary>
    Private Function ChangeColor(ByVal pImage As Image)

        '*選択色と近い色で且つ透過ではないpixelは、選択色に変えて返す。
        Dim bmp As Bitmap

        Dim c, pix As Color
        Dim mR, mG, mB As Short '*補正値を格納する
        Dim R1, G1, B1 As Short '*補正値を格納する

        ' White gives all-zero offsets, so the image is returned untouched without the pixel loop.
        If BarColor = Color.White Then
            Return pImage
        End If

        ' The image must be a Bitmap or DirectCast throws; its pixels are changed in place and the
        ' same object is returned.
        bmp = DirectCast(pImage, Bitmap)

        c = BarColor '-目的の色
        '* 補正値の確定読み込み
        mR = c.R - 255 '*R
        mG = c.G - 255 '*G
        mB = c.B - 255 '*B

        For i As Integer = 0 To bmp.Width - 1
            For j As Integer = 0 To bmp.Height - 1
                'ピクセルの色を取得する
                pix = bmp.GetPixel(i, j)
                ' Fully transparent pixels are skipped.
                If pix.A = 0 Then
                Else
                    R1 = pix.R + mR
                    G1 = pix.G + mG
                    B1 = pix.B + mB
                    ' A channel pushed below zero is clamped, e.g. 20 + (-31) becomes 0.
                    If R1 < 0 Then R1 = 0
                    If R1 > 255 Then R1 = 255
                    If G1 < 0 Then G1 = 0
                    If G1 > 255 Then G1 = 255
                    If B1 < 0 Then B1 = 0
                    If B1 > 255 Then B1 = 255

                    ' The pixel keeps its alpha, so half-transparent pixels stay so.
                    pix = Color.FromArgb(pix.A, R1, G1, B1)
                    'ピクセルの色を設定する
                    bmp.SetPixel(i, j, pix)
                End If
            Next
        Next
        Return bmp
    End Function

    Private Sub VScrollSlider_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize

        ' Caps are a fixed 16 pixels and the line takes the rest: a 100-pixel-high panel gives the
        ' line Top 16 and Height 68, and the bottom cap Top 84.
        _Slider1.Height = 16
        _Slider2.Height = 16
        _Slider1.Width = Me.Width
        _SliderLine.Width = Me.Width
        _Slider2.Width = Me.Width
        _SliderCenter.Width = Me.Width

        _Slider1.Top = 0
        _Slider1.Left = 0
        _SliderLine.Top = _Slider1.Height
        _SliderLine.Left = 0
        _SliderLine.Height = Me.Height - _Slider1.Height - _Slider2.Height

        _SliderCenter.Height = 16
        ' With line height 68 the box sits at 34 - 8 = 26; the Double result is rounded to an
        ' Integer on assignment.
        _SliderCenter.Top = _SliderLine.Height / 2 - _SliderCenter.Height / 2
        _SliderCenter.Left = 0

        _Slider2.Top = _Slider1.Height + _SliderLine.Height
        _Slider2.Left = 0

    End Sub

    Private Sub _Slider1_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _Slider1.MouseMove
        ' A string rather than the control is passed as sender so listeners can tell the parts
        ' apart.
        RaiseEvent MouseMove("_Slider1", e)
    End Sub

    Private Sub _SliderLine_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _SliderLine.MouseMove
        RaiseEvent MouseMove("_SliderLine", e)
    End Sub

    Private Sub _Slider2_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _Slider2.MouseMove
        RaiseEvent MouseMove("_Slider2", e)
    End Sub

    ''' <summary>
    ''' Pressing any part shows the pressed images on all four boxes.
    ''' </summary>
    Private Sub _SliderLine_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _SliderLine.MouseDown
        _Slider1.BackgroundImage = _img_Slider1_C
        _SliderLine.BackgroundImage = _img_SliderLine_C
        _Slider2.BackgroundImage = _img_Slider2_C
        _SliderCenter.BackgroundImage = _img_SliderCenter_C

        RaiseEvent MouseDown(sender, e)

    End Sub

    ''' <summary>
    ''' Releasing restores the normal tinted images on all four.
    ''' </summary>
    Private Sub _SliderLine_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _SliderLine.MouseUp
        _Slider1.BackgroundImage = _img_Slider1
        _SliderLine.BackgroundImage = _img_SliderLine
        _Slider2.BackgroundImage = _img_Slider2
        _SliderCenter.BackgroundImage = _img_SliderCenter

        RaiseEvent MouseUp(sender, e)
    End Sub

    Private Sub _Slider1_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _Slider1.MouseDown
        _Slider1.BackgroundImage = _img_Slider1_C
        _SliderLine.BackgroundImage = _img_SliderLine_C
        _Slider2.BackgroundImage = _img_Slider2_C
        _SliderCenter.BackgroundImage = _img_SliderCenter_C

        RaiseEvent MouseDown(sender, e)
    End Sub

    Private Sub _Slider1_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _Slider1.MouseUp
        _Slider1.BackgroundImage = _img_Slider1
        _SliderLine.BackgroundImage = _img_SliderLine
        _Slider2.BackgroundImage = _img_Slider2
        _SliderCenter.BackgroundImage = _img_SliderCenter

        RaiseEvent MouseUp(sender, e)
    End Sub

    Private Sub _Slider2_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _Slider2.MouseDown
        _Slider1.BackgroundImage = _img_Slider1_C
        _SliderLine.BackgroundImage = _img_SliderLine_C
        _Slider2.BackgroundImage = _img_Slider2_C
        _SliderCenter.BackgroundImage = _img_SliderCenter_C

        RaiseEvent MouseDown(sender, e)
    End Sub

    Private Sub _Slider2_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _Slider2.MouseUp
        _Slider1.BackgroundImage = _img_Slider1
        _SliderLine.BackgroundImage = _img_SliderLine
        _Slider2.BackgroundImage = _img_Slider2
        _SliderCenter.BackgroundImage = _img_SliderCenter

        RaiseEvent MouseUp(sender, e)
    End Sub

    ''' <summary>
    ''' The centre box reuses the line's handlers, so its moves report as the line while down and up
    ''' pass the centre box itself as sender.
    ''' </summary>
    Private Sub _SliderCenter_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _SliderCenter.MouseDown
        _SliderLine_MouseDown(sender, e)
    End Sub

    Private Sub _SliderCenter_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _SliderCenter.MouseMove
        _SliderLine_MouseMove(sender, e)
    End Sub

    Private Sub _SliderCenter_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _SliderCenter.MouseUp
        _SliderLine_MouseUp(sender, e)
    End Sub

End Class
