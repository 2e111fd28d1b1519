''' <summary>
''' Custom vertical scroll bar that stores its value as the top position of a thumb control inside
''' the back bar's line panel. Pixels convert to values linearly between Minimum and Maximum.
''' Dragging the thumb, holding the track beside it, or pressing either end moves the thumb and then
''' raises ValueChanged followed by Scroll, whose kind gives the source and whether an end was
''' reached. The Value getter reads the value back from the thumb, so the thumb's Top and
''' _SliderStart must be kept in step. The setter only moves the thumb and raises no event.
''' </summary>
Public Class VScrollBar

    Public Event ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Public Event Scroll(ByVal sender As System.Object, ByVal e As ScrollCusEventArgs)

    ''' <summary>
    ''' The constructor adds the thumb to the back bar's line panel, so its Top is measured inside
    ''' that panel.
    ''' </summary>
    Private WithEvents _Slider As New VScrollSlider
    ''' <summary>
    ''' Last top computed for the thumb. Between the ends, the Value getter converts this rather
    ''' than the thumb's Top, so every thumb move in this class also updates it.
    ''' </summary>
    Private _SliderStart As Double
    Private Const _StartPos As Integer = 0
    ''' <summary>
    ''' True from a press on the thumb until its release; MouseMove ignores dragging without it.
    ''' </summary>
    Private _Slider_MouseCapture As Boolean = False
    ''' <summary>
    ''' Set by a release on the track to end the repeating loop in the track press handler.
    ''' </summary>
    Private _BackBar_MouseDownEvent As Boolean = False
    ''' <summary>
    ''' Press Y in thumb coordinates; it stays fixed during the drag because the thumb moves under
    ''' the pointer.
    ''' </summary>
    Private _OldPointY As Integer = 0
    Private _Maximum As Integer = 100
    Private _Minimum As Integer = 0
    Private _SmallChange As Integer = 1
    Private _LargeChange As Integer = 10
    ''' <summary>
    ''' Last value read or written; Resize places the thumb again from it.
    ''' </summary>
    Private _Value As Double = 0
    Private _BarColor As Color = Color.White

    Public Sub New()

        ' この呼び出しはデザイナーで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。

        _Slider.BarColor = BarColor
        VScrollBackBar1.BarColor = BarColor
        ' As a child of the line panel, the thumb shares that panel's origin with the track, so
        ' track press coordinates compare directly with its Top.
        VScrollBackBar1._BarLine.Controls.Add(_Slider)
        _Slider.BringToFront()
        _Slider.Left = 0


    End Sub

    Private Sub VScrollBar_Resize(sender As Object, e As System.EventArgs) Handles Me.Resize
        _Slider.Top = 0
        _Slider.Width = Me.Width
        ' Thumb height is three times the LargeChange share of Maximum: a 200 px line with
        ' LargeChange 10 and Maximum 100 gives 60 px. Maximum must not be zero. Changing these
        ' properties resizes the thumb only on the next resize. The thumb is then placed again at
        ' the current value, without any event.
        _Slider.Height = VScrollBackBar1._BarLine.Height * (LargeChange / Maximum) * 3
        Me.Value = _Value
    End Sub

    ''' <summary>
    ''' Inverse of GetSliderTop: the share of the free travel (line height minus thumb height) maps
    ''' linearly onto the range. With a 200 px line, a 60 px thumb and range 0–100, top 70 gives
    ''' 70/140 = 0.5, so value 50. Nothing here clamps the input.
    ''' </summary>
    Public Function GetValueFromSliderTop(ByVal pTop As Double) As Double
        Dim val As Double = pTop / (VScrollBackBar1._BarLine.Height - _Slider.Height)
        Return ((_Maximum - Minimum) * val) + Minimum

    End Function

    ''' <summary>
    ''' Values at or beyond an end pin the thumb to the top or bottom. Between them, value 25 in
    ''' range 0–100 with 140 px of travel gives top 35.
    ''' </summary>
    Public Function GetSliderTop(ByVal pValue As Double) As Double
        Dim pos As Double
        If pValue >= _Maximum Then
            pos = VScrollBackBar1._BarLine.Height - _Slider.Height
        ElseIf pValue <= _Minimum Then
            pos = 0
        Else
            Dim val As Double = (pValue - Minimum) / (_Maximum - _Minimum)
            pos = (VScrollBackBar1._BarLine.Height - _Slider.Height) * val
        End If
        Return pos

    End Function
    Private Sub _Slider_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles _Slider.MouseDown
        _Slider_MouseCapture = True
        _OldPointY = e.Y

    End Sub
    Private Sub _Slider_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles _Slider.MouseUp
        _Slider_MouseCapture = False

    End Sub
    Private Sub _Slider_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles _Slider.MouseMove
        If e.Button = Windows.Forms.MouseButtons.Left Then
            If Not _Slider_MouseCapture Then Exit Sub
            Dim lCurrentPointY As Integer = e.Y
            ' e.Y is relative to the thumb, which earlier moves have already shifted, so this is
            ' the distance since the last move, not since the press.
            Dim lDiffY As Integer = lCurrentPointY - _OldPointY
            Call Me.MoveSlider(lDiffY)
        End If

    End Sub

    ''' <summary>
    ''' Shifts the thumb by pDiff pixels, clamped to the travel, and compares the value before and
    ''' after; events fire only on a real change. For Scroll, reaching an end gives SliderLast or
    ''' SliderFirst first; otherwise the sign of pDiff picks the kind.
    ''' </summary>
    Public Sub MoveSlider(ByVal pDiff As Integer)

        Dim before As Double = Value
        _SliderStart = _Slider.Top + pDiff
        If _SliderStart <= 0 Then
            _SliderStart = 0
        ElseIf _SliderStart >= VScrollBackBar1._BarLine.Height - _Slider.Height Then
            _SliderStart = VScrollBackBar1._BarLine.Height - _Slider.Height
        End If

        _Slider.Top = _SliderStart
        ' Repaints both controls immediately so the thumb shows its new place during a drag.
        _Slider.Refresh()
        VScrollBackBar1.Refresh()

        Dim now As Double = Value
        If before <> now Then
            RaiseEvent ValueChanged(Me, New System.EventArgs())
            '最後の移動処理か判断
            If now = Maximum Then
                RaiseEvent Scroll(Me, New ScrollCusEventArgs(ScrollCusEventArgs.eEventCusType.SliderLast, before, now, System.Windows.Forms.ScrollOrientation.VerticalScroll))
            ElseIf now = Minimum Then
                RaiseEvent Scroll(Me, New ScrollCusEventArgs(ScrollCusEventArgs.eEventCusType.SliderFirst, before, now, System.Windows.Forms.ScrollOrientation.VerticalScroll))
            Else
                If pDiff < 0 Then
                    RaiseEvent Scroll(Me, New ScrollCusEventArgs(ScrollCusEventArgs.eEventCusType.SliderDecrement, before, now, System.Windows.Forms.ScrollOrientation.VerticalScroll))
                ElseIf pDiff > 0 Then
                    RaiseEvent Scroll(Me, New ScrollCusEventArgs(ScrollCusEventArgs.eEventCusType.SliderIncrement, before, now, System.Windows.Forms.ScrollOrientation.VerticalScroll))
                Else
                    RaiseEvent Scroll(Me, New ScrollCusEventArgs(ScrollCusEventArgs.eEventCusType.SliderDiffZero, before, now, System.Windows.Forms.ScrollOrientation.VerticalScroll))
                End If
            End If

        End If
        ' Lets pending messages, such as the release, be handled before returning.
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Pages by LargeChange toward the press point every 100 ms. It stops when the thumb reaches
    ''' that point or a release on the track sets the stop flag. The flag is cleared first so an
    ''' earlier release does not stop this press. e.Y is fixed at press time. before stays the value
    ''' at the press, so each Scroll reports the whole change so far.
    ''' </summary>
    Private Sub VScrollBackBar1_MouseDown_Line(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles VScrollBackBar1.MouseDown_Line
        _BackBar_MouseDownEvent = False
        Dim before As Double = Value

        '上の場合
        If e.Y < _Slider.Top Then
            Do While True
                If _BackBar_MouseDownEvent Then Exit Sub
                If e.Y >= _Slider.Top Then Exit Sub

                ' Going past the range pins the thumb at the top, and the getter then returns
                ' Minimum. Since e.Y is not negative, the loop then ends.
                Value -= LargeChange
                RaiseEvent ValueChanged(Me, New System.EventArgs())
                '最後の移動処理か判断
                If Value = Minimum Then
                    RaiseEvent Scroll(Me, New ScrollCusEventArgs(ScrollCusEventArgs.eEventCusType.LargeFirst, before, Value, System.Windows.Forms.ScrollOrientation.VerticalScroll))
                Else
                    RaiseEvent Scroll(Me, New ScrollCusEventArgs(ScrollCusEventArgs.eEventCusType.LargeDecrement, before, Value, System.Windows.Forms.ScrollOrientation.VerticalScroll))
                End If
                ' Sleep sets the repeat rate. DoEvents lets the release and repaints run inside
                ' the loop; this is the only way the stop flag can be set while it runs.
                System.Threading.Thread.Sleep(100)
                Application.DoEvents()
            Loop
        Else
            Do While True
                If _BackBar_MouseDownEvent Then Exit Sub
                ' Bottom edge of the thumb; paging stops once the thumb covers the press point.
                If e.Y <= (_Slider.Top + _Slider.Height) Then Exit Sub

                Value += LargeChange
                RaiseEvent ValueChanged(Me, New System.EventArgs())
                '最後の移動処理か判断
                If Value = Maximum Then
                    RaiseEvent Scroll(Me, New ScrollCusEventArgs(ScrollCusEventArgs.eEventCusType.LargeLast, before, Value, System.Windows.Forms.ScrollOrientation.VerticalScroll))
                Else
                    RaiseEvent Scroll(Me, New ScrollCusEventArgs(ScrollCusEventArgs.eEventCusType.LargeIncrement, before, Value, System.Windows.Forms.ScrollOrientation.VerticalScroll))
                End If
                System.Threading.Thread.Sleep(100)
                Application.DoEvents()
            Loop
        End If


    End Sub
    Private Sub VScrollBackBar1_MouseUp_Line(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles VScrollBackBar1.MouseUp_Line
        _BackBar_MouseDownEvent = True
    End Sub

    ''' <summary>
    ''' One SmallChange step back per press. ValueChanged fires even if the value was already
    ''' Minimum.
    ''' </summary>
    Private Sub VScrollBackBar1_MouseDown_Start(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles VScrollBackBar1.MouseDown_Start
        Dim before As Double = Value


        Value -= SmallChange
        RaiseEvent ValueChanged(Me, New System.EventArgs())

        '最後の移動処理か判断
        If Value = Minimum Then
            RaiseEvent Scroll(Me, New ScrollCusEventArgs(ScrollCusEventArgs.eEventCusType.SmallFirst, before, Value, System.Windows.Forms.ScrollOrientation.VerticalScroll))
        Else
            RaiseEvent Scroll(Me, New ScrollCusEventArgs(ScrollCusEventArgs.eEventCusType.SmallDecrement, before, Value, System.Windows.Forms.ScrollOrientation.VerticalScroll))
        End If

    End Sub

    ''' <summary>
    ''' One SmallChange step forward per press. Events fire even if the value was already Maximum.
    ''' </summary>
    Private Sub VScrollBackBar1_MouseDown_End(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles VScrollBackBar1.MouseDown_End
        Dim before As Double = Value


        Value += SmallChange
        RaiseEvent ValueChanged(Me, New System.EventArgs())

        '最後の移動処理か判断
        If Value = Maximum Then
            RaiseEvent Scroll(Me, New ScrollCusEventArgs(ScrollCusEventArgs.eEventCusType.SmallLast, before, Value, System.Windows.Forms.ScrollOrientation.VerticalScroll))
        Else
            RaiseEvent Scroll(Me, New ScrollCusEventArgs(ScrollCusEventArgs.eEventCusType.SmallIncrement, before, Value, System.Windows.Forms.ScrollOrientation.VerticalScroll))
        End If

    End Sub

    ''' <summary>
    ''' Plain store with no check against Minimum. The pixel-to-value maps divide by Maximum minus
    ''' Minimum.
    ''' </summary>
    Public Property Maximum As Integer
        Get
            Return _Maximum
        End Get
        Set(value As Integer)
            _Maximum = value
        End Set
    End Property


    Public Property Minimum As Integer
        Get
            Return _Minimum
        End Get
        Set(value As Integer)
            _Minimum = value
        End Set
    End Property

    Public Property SmallChange As Integer
        Get
            Return _SmallChange
        End Get
        Set(value As Integer)
            _SmallChange = value
        End Set
    End Property


    Public Property LargeChange As Integer
        Get
            Return _LargeChange
        End Get
        Set(value As Integer)
            _LargeChange = value
        End Set
    End Property


    ''' <summary>
    ''' The getter snaps to Minimum or Maximum when the thumb touches an end. Otherwise it converts
    ''' _SliderStart, and it caches the result in _Value.
    ''' </summary>
    Public Property Value As Double
        Get
            If _Slider.Top <= 0 Then
                _Value = Minimum
            ElseIf _Slider.Top >= VScrollBackBar1._BarLine.Height - _Slider.Height Then
                _Value = Maximum
            Else
                _Value = GetValueFromSliderTop(_SliderStart)
            End If
            Return _Value
        End Get
        Set(value As Double)
            ' GetSliderTop clamps the position, but _Value keeps the unclamped value until the
            ' next read replaces it with the clamped one. No event is raised.
            _SliderStart = GetSliderTop(value)
            _Slider.Top = _SliderStart
            _Value = value
        End Set
    End Property


    ''' <summary>
    ''' Pushes the colour to the back bar and the thumb so all parts match.
    ''' </summary>
    Public Property BarColor As Color
        Get
            Return _BarColor
        End Get
        Set(value As Color)
            _BarColor = value
            Me.VScrollBackBar1.BarColor = value
            Me._Slider.BarColor = value
        End Set
    End Property


End Class
