' A thin progress bar that can be set by clicking. PicBar sits inside Panel1, which sits inside
' the background picture PicBackBar, and PicBar's width as a share of Panel1's width is the value.
' Left clicks, unless ReadOnly, go through SetPicBarWidth, which acts according to StateMove.
' Resize rescales the bar so the stored value stays the same.
Imports System.Windows.Forms

Public Class ProgressBarSlim

    Public Event MouseDownValChange(ByVal sender As Object, ByVal e As System.EventArgs)
    Public [ReadOnly] As Boolean = False
    Private _StateMove As eStateMove
    Private _Value As Double
    Private _Maximum As Integer
    Private _Minimum As Integer
    Private _BarColor As eBarColor = eBarColor.Blue
    ''' <summary>
    ''' UpToDown and DownToUp share the values of Running and EndStop, so SetPicBarWidth treats each
    ''' alias exactly like its partner.
    ''' </summary>
    Public Enum eStateMove
        Running
        EndStop
        UpToDown = Running
        DownToUp = EndStop
    End Enum
    Public Enum eBarColor
        Blue
        Green
        StepColor = Blue
        StepColorGreen = Green
    End Enum
    Public Property StateMove() As eStateMove
        Get
            StateMove = _StateMove
        End Get
        Set(ByVal value As eStateMove)
            _StateMove = value
        End Set
    End Property
    Public Property Value() As Double
        Get
            Dim wd As Double
            ' Example: a 50 px PicBar in a 200 px Panel1 gives 0.25, so a 0 to 100 range reads 25.
            ' Int drops any fraction, and the result also overwrites _Value.
            wd = Me.PicBar.Width / Me.Panel1.Width
            _Value = Int(Me._Minimum + (Me._Maximum - Me._Minimum) * wd)
            Value = _Value
        End Get

        Set(ByVal value As Double)
            If value >= Me._Maximum Then value = Me._Maximum
            ' Maximum must be greater than Minimum, since the range is the divisor. Resize checks
            ' this before rescaling.
            Dim f As Double = (value - Me._Minimum) / (Me._Maximum - Me._Minimum)
            ' Example: value 25 in a 0 to 100 range gives 0.25, so a 200 px Panel1 gets a 50 px
            ' bar.
            Me.PicBar.Width = CInt(Int(Me.Panel1.Width * f))
            _Value = value
        End Set
    End Property
    Public Property Maximum() As Integer
        Get
            Maximum = Me._Maximum
        End Get
        Set(ByVal value As Integer)
            Me._Maximum = value
        End Set
    End Property
    Public Property Minimum() As Integer
        Get
            Minimum = Me._Minimum
        End Get
        Set(ByVal value As Integer)
            Me._Minimum = value
        End Set
    End Property
    Public Property BarColor() As eBarColor
        Get
            BarColor = _BarColor
        End Get
        Set(ByVal value As eBarColor)
            Select Case value
                Case eBarColor.Blue
                    Me.PicBar.Image = My.Resources.Bar_Blue
                Case eBarColor.Green
                    Me.PicBar.Image = My.Resources.Bar_Green
            End Select
            _BarColor = value
        End Set
    End Property
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        Me.InitializeComponent()

        ' Panel1 becomes the track inside PicBackBar, inset 2 px from the left. Its width is the
        ' full-scale bar length.
        Me.Panel1.Parent = Me.PicBackBar
        Me.Panel1.Top = 0
        Me.Panel1.Left = 2
        Me.Panel1.Height = Me.PicBackBar.Height
        Me.Panel1.Width = Me.PicBackBar.Width - 2
        Me.Panel1.BackColor = Color.Transparent

        Me.PicBar.Parent = Me.Panel1
        Me.PicBar.Left = 0
        Me.PicBar.Top = 4
        Me.PicBar.Height = 3
        Me.PicBar.SizeMode = PictureBoxSizeMode.StretchImage

        ' The range is set before Value because the Value setter divides by it.
        Me.Maximum = 100
        Me.Minimum = 0
        Me.Value = 0
        Me.BarColor = eBarColor.Blue
    End Sub
    Private Sub ProgressBarSlim_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Height is held at 11 px whatever size the layout asks for.
        Me.Height = 11
        Me.Panel1.Height = Me.PicBackBar.Height
        Me.Panel1.Width = Me.PicBackBar.Width - 2
        ' The bar is rescaled to the new width, so Value stays.
        If Me._Maximum > Me._Minimum Then Me.Value = _Value
    End Sub
    Private Sub PicBackBar_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Panel1.MouseDown, PicBackBar.MouseDown
        If Me.ReadOnly Then Exit Sub
        If e.Button = Windows.Forms.MouseButtons.Left Then
            SetPicBarWidth(e.Location)
        End If
    End Sub
    Private Sub PicBar_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PicBar.MouseDown
        If Me.ReadOnly Then Exit Sub
        If e.Button = Windows.Forms.MouseButtons.Left Then
            SetPicBarWidth(e.Location)
        End If
    End Sub

    Private Sub SetPicBarWidth(ByVal pLocation As Point)
        If StateMove = eStateMove.Running Then
            ' The click's X over Panel1's width scales into the range: for example, X 50 of 200 px
            ' in 0 to 100 gives 25. The next line then sets the exact pixel width.
            Value = Int(Me.Minimum + (Me.Maximum - Me.Minimum) * (pLocation.X / Panel1.Width))
            Me.PicBar.Width = pLocation.X
            RaiseEvent MouseDownValChange(Me, New EventArgs())
        ElseIf StateMove = eStateMove.EndStop Then
            ' In EndStop a click only resets Value to 0 and raises no event.
            Value = 0
        End If
    End Sub
End Class
