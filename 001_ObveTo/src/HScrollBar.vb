''' <summary>
''' Implements a horizontal scroll bar from a back bar (HScrollBackBar1 and its _BarLine) with a
''' slider control placed inside the bar line. The value maps linearly between Minimum..Maximum and
''' a slider left of 0..(bar line width - slider width), and GetSliderLeft and
''' GetValueFromSliderLeft convert in each direction. Dragging the slider goes through MoveSlider.
''' Holding the mouse on the bar line pages by LargeChange until the slider reaches the pointer or
''' the button is released. Pressing the start or end part steps by SmallChange. The mouse handlers
''' raise ValueChanged and then Scroll, whose ScrollCusEventArgs kind tells first, last, increment
''' or decrement.
''' </summary>
Public Class HScrollBar

    Event ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
    Event Scroll(ByVal sender As Object, ByVal e As ScrollCusEventArgs)

    ''' <summary>
    ''' WithEvents lets this class handle the slider's mouse events; the constructor puts it inside
    ''' the bar line.
    ''' </summary>
    Private WithEvents _Slider As New HScrollSlider
    ''' <summary>
    ''' Last computed slider left in pixels; the Value getter reads it for positions between the
    ''' ends, so every move of the slider must also update it.
    ''' </summary>
    Private _SliderStart As Double
    Private Const _StartPos As Integer = 0
    ''' <summary>
    ''' Set on slider mouse down and cleared on mouse up; MouseMove drags only while it is True.
    ''' </summary>
    Private _Slider_MouseCapture As Boolean = False
    ''' <summary>
    ''' Cleared when a press on the bar line starts and set by the matching mouse up; the paging
    ''' loop checks it on each pass to know when to stop.
    ''' </summary>
    Private _BackBar_MouseDownEvent As Boolean = False
    ''' <summary>
    ''' Pointer X inside the slider at mouse down; e.X in MouseMove is also relative to the slider,
    ''' so the difference is the drag distance.
    ''' </summary>
    Private _OldPointX As Integer = 0

    Private _Maximum As Integer = 100
    Private _Minimum As Integer = 0
    Private _SmallChange As Integer = 1
    Private _LargeChange As Integer = 10
    ''' <summary>
    ''' Cached value; the getter recomputes it from the slider position rather than trusting this
    ''' field.
    ''' </summary>
    Private _Value As Double = 0

    Private _BarColor As Color = Color.White

    Public Property Maximum() As Integer
        Get
            Return (_Maximum)
        End Get
        Set(ByVal Value As Integer)
            _Maximum = Value
        End Set
    End Property

    Public Property Minimum() As Integer
        Get
            Return (_Minimum)
        End Get
        Set(ByVal Value As Integer)
            _Minimum = Value
        End Set
    End Property

    Public Property SmallChange() As Integer
        Get
            Return (_SmallChange)
        End Get
        Set(ByVal Value As Integer)
            _SmallChange = Value
        End Set
    End Property

    Public Property LargeChange() As Integer
        Get
            Return (_LargeChange)
        End Get
        Set(ByVal Value As Integer)
            _LargeChange = Value
        End Set
    End Property

    Public Property Value() As Double
        Get
            If _Slider.Left <= 0 Then
                _Value = Minimum
            ElseIf _Slider.Left >= HScrollBackBar1._BarLine.Width - _Slider.Width Then
                _Value = Maximum
            Else
                _Value = GetValueFromSliderLeft(_SliderStart)
            End If
            Return _Value
        End Get
        Set(ByVal Value As Double)
            ' GetSliderLeft clamps the position to the bar, but _Value keeps the value as given.
            _SliderStart = GetSliderLeft(Value)
            _Slider.Left = _SliderStart
            _Value = Value
        End Set
    End Property

    Public Property BarColor() As Color
        Get
            Return (_BarColor)
        End Get
        Set(ByVal Value As Color)
            _BarColor = Value
            HScrollBackBar1.BarColor = Value
            _Slider.BarColor = Value
        End Set
    End Property

    Sub New()
        InitializeComponent()
        _Slider.BarColor = BarColor
        HScrollBackBar1.BarColor = BarColor
        HScrollBackBar1._BarLine.Controls.Add(_Slider)
        _Slider.BringToFront()
        _Slider.Left = 0
    End Sub

    Private Sub HScrollBar_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        _Slider.Top = 0
        _Slider.Height = Me.Height
        ' Slider width grows with LargeChange relative to Maximum; a 200 px bar line, LargeChange
        ' 10 and Maximum 100 give 200 * 0.1 * 3 = 60 px.
        _Slider.Width = HScrollBackBar1._BarLine.Width * (LargeChange / Maximum) * 3
        ' The slider is placed again for the new widths, so it keeps showing the value.
        Me.Value = _Value
    End Sub

    ''' <summary>
    ''' Turns a left position into the fraction of the travel and scales it to the range; with
    ''' travel 160 and range 0..100, pLeft 40 gives 0.25 and so 25. The result is not clamped.
    ''' </summary>
    Public Function GetValueFromSliderLeft(ByVal pLeft As Double) As Double

        Dim SliderLeft As Double
        SliderLeft = pLeft / (HScrollBackBar1._BarLine.Width - _Slider.Width)
        GetValueFromSliderLeft = (_Maximum - Minimum) * SliderLeft + Minimum

    End Function

    ''' <summary>
    ''' Inverse of GetValueFromSliderLeft; values at or past either end snap to that end, so with
    ''' travel 160 and range 0..100 a value of 25 gives 40 and 130 gives 160.
    ''' </summary>
    Public Function GetSliderLeft(ByVal pValue As Double) As Double

        Dim SliderLeft As Double
        Dim SliderPCT As Double
        If pValue >= _Maximum Then
            SliderLeft = HScrollBackBar1._BarLine.Width - _Slider.Width
        ElseIf pValue <= _Minimum Then
            SliderLeft = 0
        Else
            SliderPCT = (pValue - Minimum) / (_Maximum - _Minimum)
            SliderLeft = (HScrollBackBar1._BarLine.Width - _Slider.Width) * SliderPCT
        End If
        GetSliderLeft = SliderLeft

    End Function

    Private Sub _Slider_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _Slider.MouseDown
        _Slider_MouseCapture = True
        _OldPointX = e.X
    End Sub

    Private Sub _Slider_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _Slider.MouseUp
        _Slider_MouseCapture = False
    End Sub

    Private Sub _Slider_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _Slider.MouseMove

        ' Drags only with the left button and only after a mouse down on the slider itself.
        If e.Button <> MouseButtons.Left Then Exit Sub
        If _Slider_MouseCapture = False Then Exit Sub
        Dim lCurrentPointX As Integer = e.X
        Dim lDiffX As Integer = lCurrentPointX - _OldPointX

        MoveSlider(lDiffX)

    End Sub

    ''' <summary>
    ''' Shifts the slider by pDiff pixels, clamps it to 0..travel, repaints both parts and compares
    ''' the value before and after. Events are raised only when the value changed; the Scroll kind
    ''' is SliderLast at Maximum, SliderFirst at Minimum, otherwise taken from the sign of pDiff.
    ''' </summary>
    Public Sub MoveSlider(ByVal pDiff As Integer)

        ' Read before the move so the change can be detected and reported as the old value.
        Dim lOldValue As Double = Me.Value
        Dim lNewValue As Double
        _SliderStart = _Slider.Left + pDiff

        If _SliderStart <= 0 Then
            _SliderStart = 0
        ElseIf _SliderStart >= HScrollBackBar1._BarLine.Width - _Slider.Width Then
            _SliderStart = HScrollBackBar1._BarLine.Width - _Slider.Width
        End If

        _Slider.Left = _SliderStart
        ' Repaints at once so the slider follows the pointer during a drag.
        _Slider.Refresh()
        HScrollBackBar1.Refresh()

        lNewValue = Me.Value
        If lOldValue <> lNewValue Then
            RaiseEvent ValueChanged(Me, New System.EventArgs)
            If lNewValue = Maximum Then
                RaiseEvent Scroll(Me, New ScrollCusEventArgs(ScrollCusEventArgs.eEventCusType.SliderLast, lOldValue, lNewValue, ScrollOrientation.HorizontalScroll))
            ElseIf lNewValue = Minimum Then
                RaiseEvent Scroll(Me, New ScrollCusEventArgs(ScrollCusEventArgs.eEventCusType.SliderFirst, lOldValue, lNewValue, ScrollOrientation.HorizontalScroll))
            Else
                If pDiff < 0 Then
                    RaiseEvent Scroll(Me, New ScrollCusEventArgs(ScrollCusEventArgs.eEventCusType.SliderDecrement, lOldValue, lNewValue, ScrollOrientation.HorizontalScroll))
                ElseIf pDiff > 0 Then
                    RaiseEvent Scroll(Me, New ScrollCusEventArgs(ScrollCusEventArgs.eEventCusType.SliderIncrement, lOldValue, lNewValue, ScrollOrientation.HorizontalScroll))
                Else
                    RaiseEvent Scroll(Me, New ScrollCusEventArgs(ScrollCusEventArgs.eEventCusType.SliderDiffZero, lOldValue, lNewValue, ScrollOrientation.HorizontalScroll))
                End If
            End If
        End If
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Pages toward the pointer: a press left of the slider decrements, any other press increments,
    ''' one LargeChange per pass. Each pass sleeps 100 ms and pumps messages, which lets
    ''' MouseUp_Line run and set _BackBar_MouseDownEvent. lOldValue is taken once, so every Scroll
    ''' event of one press carries the value from the start of the press.
    ''' </summary>
    Private Sub HScrollBackBar1_MouseDown_Line(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles HScrollBackBar1.MouseDown_Line
        _BackBar_MouseDownEvent = False
        Dim lOldValue As Double
        lOldValue = Me.Value
        If e.X < _Slider.Left Then
            Do While True
                If _BackBar_MouseDownEvent Then Exit Sub
                If e.X >= _Slider.Left Then Exit Sub
                ' The Value setter snaps at the end, so once the slider sits at left 0 the getter
                ' reports Minimum.
                Me.Value = Me.Value - LargeChange
                RaiseEvent ValueChanged(Me, New System.EventArgs)
                If Me.Value = Minimum Then
                    RaiseEvent Scroll(Me, New ScrollCusEventArgs(ScrollCusEventArgs.eEventCusType.LargeFirst, lOldValue, Me.Value, ScrollOrientation.HorizontalScroll))
                Else
                    RaiseEvent Scroll(Me, New ScrollCusEventArgs(ScrollCusEventArgs.eEventCusType.LargeDecrement, lOldValue, Me.Value, ScrollOrientation.HorizontalScroll))
                End If
                System.Threading.Thread.Sleep(100)
                Application.DoEvents()
            Loop
        Else
            Do While True
                If _BackBar_MouseDownEvent Then Exit Sub
                ' The increment side compares against the slider's right edge, so paging stops as
                ' soon as the slider covers the pointer.
                If e.X <= _Slider.Left + _Slider.Width Then Exit Sub
                Me.Value = Me.Value + LargeChange
                RaiseEvent ValueChanged(Me, New System.EventArgs)
                If Me.Value = Maximum Then
                    RaiseEvent Scroll(Me, New ScrollCusEventArgs(ScrollCusEventArgs.eEventCusType.LargeLast, lOldValue, Me.Value, ScrollOrientation.HorizontalScroll))
                Else
                    RaiseEvent Scroll(Me, New ScrollCusEventArgs(ScrollCusEventArgs.eEventCusType.LargeIncrement, lOldValue, Me.Value, ScrollOrientation.HorizontalScroll))
                End If
                System.Threading.Thread.Sleep(100)
                Application.DoEvents()
            Loop
        End If

    End Sub

    Private Sub HScrollBackBar1_MouseUp_Line(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles HScrollBackBar1.MouseUp_Line
        _BackBar_MouseDownEvent = True
    End Sub

    ''' <summary>
    ''' One SmallChange step down per press, with no repeat while held; ValueChanged is raised
    ''' whether or not the value moved, unlike in MoveSlider.
    ''' </summary>
    Private Sub HScrollBackBar1_MouseDown_Start(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles HScrollBackBar1.MouseDown_Start
        Dim lOldValue As Double
        lOldValue = Me.Value
        Me.Value = Me.Value - SmallChange
        RaiseEvent ValueChanged(Me, New System.EventArgs)
        If Me.Value = Minimum Then
            RaiseEvent Scroll(Me, New ScrollCusEventArgs(ScrollCusEventArgs.eEventCusType.SmallFirst, lOldValue, Me.Value, ScrollOrientation.HorizontalScroll))
        Else
            RaiseEvent Scroll(Me, New ScrollCusEventArgs(ScrollCusEventArgs.eEventCusType.SmallDecrement, lOldValue, Me.Value, ScrollOrientation.HorizontalScroll))
        End If

    End Sub

    ''' <summary>
    ''' Mirror of MouseDown_Start: one SmallChange step up, reporting SmallLast once the value reads
    ''' Maximum.
    ''' </summary>
    Private Sub HScrollBackBar1_MouseDown_End(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles HScrollBackBar1.MouseDown_End
        Dim lOldValue As Double
        lOldValue = Me.Value
        Me.Value = Me.Value + SmallChange
        RaiseEvent ValueChanged(Me, New System.EventArgs)
        If Me.Value = Maximum Then
            RaiseEvent Scroll(Me, New ScrollCusEventArgs(ScrollCusEventArgs.eEventCusType.SmallLast, lOldValue, Me.Value, ScrollOrientation.HorizontalScroll))
        Else
            RaiseEvent Scroll(Me, New ScrollCusEventArgs(ScrollCusEventArgs.eEventCusType.SmallIncrement, lOldValue, Me.Value, ScrollOrientation.HorizontalScroll))
        End If

    End Sub

End Class
