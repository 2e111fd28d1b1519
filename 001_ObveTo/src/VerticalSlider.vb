''' <summary>
''' Vertical slider for 0 to 100, drawn as a picture box thumb whose Top runs from TOP_MAX at value
''' 0 up to TOP_MIN at 100, 1.13 px per unit. A hidden companion picture box follows the thumb so
''' the value tooltip can anchor beside it. Dragging the thumb or pressing the bar goes through
''' MoveSlider, which raises ValueChanged only when the value changes.
''' </summary>
Public Class VerticalSlider

    Private _MouseDownPoint As Point
    ''' <summary>
    ''' The 113 px span between these Tops over 100 units gives the 1.13 factor below.
    ''' </summary>
    Private Const TOP_MIN As Integer = 13
    Private Const TOP_MAX As Integer = 126

    Private _Value As Integer = 0
    Public Shadows Event ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

    Public Sub New()
        MyBase.New()
        Call InitializeComponent()
        ' Puts the thumb at TOP_MIN; this raises ValueChanged during construction.
        Me.Value = 100

        Me.PicSlider.Left = 8
        Me.PicTipDmy.Top = Me.PicSlider.Top
        Me.PicTipDmy.Left = Me.PicSlider.Left + 20
    End Sub

    '************************************************
    '   バー位置から値を取得 
    '************************************************
    Public Property Value() As Integer
        Get
            Dim bMove As Double
            '実バー
            If Me.PicSlider.Top = TOP_MAX Then
                _Value = 0
            ElseIf Me.PicSlider.Top = TOP_MIN Then
                _Value = 100
            Else
                bMove = 1.13
                ' Top 70 gives (126 − 70) / 1.13 = 49.6, truncated to 49.
                _Value = Int((TOP_MAX - Me.PicSlider.Top) / bMove)
            End If
            Return _Value
        End Get
        Set(ByVal Value As Integer)
            ' Clamps to 0–100. Value 50 gives Top Int(126 − 56.5) = 69, which reads back as 50.
            ' ValueChanged fires on every set, even without a change.
            If Value > 100 Then Value = 100
            If Value < 0 Then Value = 0
            Dim bMove As Double
            bMove = 1.13
            Me.PicSlider.Top = Int(TOP_MAX - (Value * bMove))
            Me.PicTipDmy.Top = Me.PicSlider.Top
            'イベントを発生させる
            RaiseEvent ValueChanged(Me, New System.EventArgs())
            _Value = Value

        End Set
    End Property

    Private Sub PicSlider_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles PicSlider.MouseDown
        ' Press point in thumb coordinates, the reference MoveSlider measures drags from.
        _MouseDownPoint = e.Location
        ToolTipVal.ShowTip(Value, PicTipDmy)
    End Sub

    Private Sub PicSlider_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles PicSlider.MouseMove
        If e.Button = Windows.Forms.MouseButtons.Left Then
            Call MoveSlider(e.Location)
        End If
    End Sub

    Private Sub picBar_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles picBar.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Left Then
            ' With the reference set to the thumb's Top and the target set to the press point in
            ' this control's coordinates, the thumb's top edge jumps to the pressed spot.
            _MouseDownPoint.Y = PicSlider.Top
            Dim mPoint As New System.Drawing.Point
            mPoint.Y = picBar.Top + e.Location.Y
            Call MoveSlider(mPoint)
        End If
    End Sub
    ''' <summary>
    ''' Moves the thumb by the gap between pNowPoint and the press point, clamped to
    ''' TOP_MIN–TOP_MAX, and the tip anchor follows. During a drag both points are thumb-relative
    ''' and the thumb moves with the pointer, so each call adds the distance since the last one.
    ''' </summary>
    Public Sub MoveSlider(ByVal pNowPoint As Point)
        Dim beforeValue As Integer = Value
        Dim bufSTop As Integer = Me.PicSlider.Top

        If pNowPoint.Y < _MouseDownPoint.Y Then
            bufSTop -= (_MouseDownPoint.Y - pNowPoint.Y)
            If bufSTop <= TOP_MIN Then
                Me.PicSlider.Top = TOP_MIN
            Else
                Me.PicSlider.Top = bufSTop
            End If
        Else
            bufSTop += (pNowPoint.Y - _MouseDownPoint.Y)
            If bufSTop >= TOP_MAX Then
                Me.PicSlider.Top = TOP_MAX
            Else
                Me.PicSlider.Top = bufSTop
            End If
        End If
        Me.PicTipDmy.Top = Me.PicSlider.Top

        ' Pixel moves within one unit leave the read-back value unchanged, so they show no tip and
        ' raise no event.
        If beforeValue <> Value Then
            ToolTipVal.ShowTip(Value, PicTipDmy)
            RaiseEvent ValueChanged(Me, New System.EventArgs())
        End If
    End Sub

    Private Sub PicSlider_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PicSlider.MouseLeave
        ToolTipVal.Hide(PicTipDmy)
    End Sub

    Private Sub PicSlider_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PicSlider.MouseEnter
        ToolTipVal.ShowTip(Value, PicTipDmy)
    End Sub

End Class
