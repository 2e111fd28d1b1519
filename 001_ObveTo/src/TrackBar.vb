''' <summary>
''' Provides a horizontal slider control whose knob can be dragged or placed by clicking the bar,
''' and which maps the knob's pixel position to a Double value between Minimum and Maximum.
''' GetSliderLeft turns a value into a knob position and GetValueFromSliderLeft turns a position
''' back into a value. The Value getter recomputes the value from the knob's current position each
''' time, while the setter moves the knob. Mouse handlers on picSlider move the knob by pixel deltas
''' through MoveSlider, which raises ValueChanged only when the value actually changes.
''' </summary>
Public Class TrackBar
    Public Event ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)

    ''' <summary>
    ''' Set by a mouse-down on the knob and cleared by mouse-up; while False, PicSlider_MouseMove
    ''' ignores movement, so a drag must start on the knob.
    ''' </summary>
    Private _MouseDownEvent As Boolean = False
    ''' <summary>
    ''' Pointer X inside the knob at the moment it was grabbed.
    ''' </summary>
    Private _OldPointX As Integer

    Private _Maximum As Integer = 100
    Private _Minimum As Integer = 0

    ''' <summary>
    ''' Knob left edge kept as a Double; picSlider.Left holds only a rounded Integer, so this keeps
    ''' the exact position for value math.
    ''' </summary>
    Private _SliderLeft As Double

    ''' <summary>
    ''' Last value set or read; Resize uses it to place the knob again on the resized bar.
    ''' </summary>
    Private _Value As Double = 0

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub TrackBar_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Height is forced back to 26 on every resize, so only the width can really be changed.
        Me.Height = 26
        picBackBar.Left = 0
        ' The bar starts at 0 and fills the control, so bar coordinates and control coordinates
        ' are the same in this class.
        picBackBar.Width = Me.Width

        ' Every resize places the knob again at the current value on the new bar.
        _SliderLeft = GetSliderLeft(_Value)
        picSlider.Left = _SliderLeft
        picTipDmy.Top = 0
        ' The tooltip anchor follows the knob with a fixed 15 pixel offset (see GetTipDmyLeft).
        picTipDmy.Left = GetTipDmyLeft(_SliderLeft)

    End Sub
    ' ================================================================
    '   最大値
    Public Property Maximum() As Integer
        Get
            Return _Maximum
        End Get
        Set(ByVal Value As Integer)
            ' Only the field changes; the knob stays where it is until the next Resize or Value
            ' set, and a later read maps that old position into the new range.
            _Maximum = Value
        End Set
    End Property

    ' ================================================================
    '   最小値
    Public Property Minimum() As Integer
        Get
            Return _Minimum
        End Get
        Set(ByVal Value As Integer)
            _Minimum = Value
        End Set
    End Property

    ' ================================================================
    '   Value
    Public Property Value() As Double

        Get
            ' スライダー位置から計算
            If picSlider.Left = 0 Then
                ' The ends compare the rounded Integer Left, so a knob at either end reports
                ' exactly Minimum or Maximum; any position in between uses the unrounded
                ' _SliderLeft.
                _Value = Minimum
            ElseIf picSlider.Left >= Me.Width - picSlider.Width Then
                _Value = Maximum
            Else
                _Value = GetValueFromSliderLeft(_SliderLeft)
            End If
            ' Reading also overwrites _Value, so the value cached for Resize is whatever was last
            ' read or set.
            Return _Value
        End Get

        Set(ByVal Value As Double)
            '変更
            _SliderLeft = GetSliderLeft(Value)
            ' Assigning the Double to the Integer Left rounds it to the nearest pixel.
            picSlider.Left = _SliderLeft
            picTipDmy.Left = GetTipDmyLeft(_SliderLeft)

            ' Setting Value moves the knob but does not raise ValueChanged.
            _Value = Value
        End Set
    End Property

    ' ================================================================
    '--------------------------------------------------------------------------------
    '   スライダの位置を指定してツールチップの位置を求める
    '--------------------------------------------------------------------------------
    Public Function GetTipDmyLeft(ByVal pPicSliderLeft As Double) As Double
        ' Example: knob at 45 puts the tooltip anchor at 60.
        Return pPicSliderLeft + 15
    End Function
    ' ================================================================
    '--------------------------------------------------------------------------------
    '   スライダの位置を指定してValue値を求める
    '--------------------------------------------------------------------------------
    Public Function GetValueFromSliderLeft(ByVal pLeft As Double) As Double
        Dim lRateVal As Double
        ' Fraction of the knob's travel; with Width 200 and a 20-pixel knob the travel is 180, so
        ' a left of 45 gives 0.25.
        lRateVal = pLeft / (Me.Width - picSlider.Width)
        ' Continuing the example with Minimum 0 and Maximum 100: 100 * 0.25 + 0 = 25.
        Return (_Maximum - Minimum) * lRateVal + Minimum
    End Function
    ' ================================================================
    '   Value値を指定してスライダの位置を求める
    '--------------------------------------------------------------------------------
    Public Function GetSliderLeft(ByVal pValue As Double) As Double
        Dim lRet As Double
        Dim lRateVal As Double

        ' Values outside the range are clamped to the ends; if Maximum equals Minimum every value
        ' takes one of the first two branches, so the division below is never reached.
        If pValue >= _Maximum Then
            lRet = Me.Width - picSlider.Width
        ElseIf pValue <= _Minimum Then
            lRet = 0
        Else
            lRateVal = (pValue - Minimum) / (_Maximum - _Minimum)
            ' Example: value 25 in 0..100 gives 0.25, and 180 * 0.25 = 45 pixels.
            lRet = (Me.Width - picSlider.Width) * lRateVal
        End If

        Return lRet
    End Function
    ' ================================================================
    '   バーをクリックしたら、スライダーを移動
    '--------------------------------------------------------------------------------
    Private Sub picBackBar_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picBackBar.MouseDown
        If e.Button = System.Windows.Forms.MouseButtons.Left Then
            ' e.Location is relative to picBackBar, which here matches the control's own
            ' coordinates; the knob's left edge goes to the click point, clamped only at the right
            ' end.
            _SliderLeft = e.Location.X
            If _SliderLeft >= picBackBar.Width - picSlider.Width Then
                _SliderLeft = picBackBar.Width - picSlider.Width
            End If
            picSlider.Left = _SliderLeft
            picTipDmy.Left = GetTipDmyLeft(_SliderLeft)

            ' Raised on every left click on the bar, even when the resulting value has not
            ' changed.
            RaiseEvent ValueChanged(Me, New EventArgs)
        End If

    End Sub

#Region "スライダー処理"
    Private Sub PicSlider_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picSlider.MouseDown
        _MouseDownEvent = True
        ' Because the knob moves along with the pointer, this grab offset stays valid for the
        ' whole drag.
        _OldPointX = e.X
        ToolTipVal.ShowTip(Value.ToString("#0"), picTipDmy)
    End Sub

    Private Sub picSlider_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picSlider.MouseUp
        _MouseDownEvent = False
    End Sub
    Private Sub PicSlider_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picSlider.MouseMove
        If e.Button <> System.Windows.Forms.MouseButtons.Left Then Return
        If Not _MouseDownEvent Then Return

        Dim lDiff As Integer
        Dim lCurrentPointX As Integer = e.X
        ' e.X is relative to the knob itself, so the difference is how far the pointer has drifted
        ' from the grab point; grabbing at 5 and moving to 12 gives 7.
        lDiff = lCurrentPointX - _OldPointX

        MoveSlider(lDiff)
    End Sub

    ' --------------------------------------------------------------------------------
    Public Sub MoveSlider(ByVal pDiff As Integer)
        ' Captured before moving, so that the change test below can compare old and new values.
        Dim lOldValue As Double = Value

        '---------------------------
        '   置く場所を計算
        _SliderLeft = picSlider.Left + pDiff

        '---------------------------
        '   指定範囲を超える場合、範囲内に止める
        If _SliderLeft <= 0 Then
            _SliderLeft = 0
        End If
        ' Clamped so the knob stays fully on the bar: 0 to bar width minus knob width.
        If _SliderLeft >= picBackBar.Width - picSlider.Width Then
            _SliderLeft = picBackBar.Width - picSlider.Width
        End If

        '---------------------------
        '   位置設定
        picSlider.Left = _SliderLeft
        picTipDmy.Left = GetTipDmyLeft(_SliderLeft)

        ' Repaints at once so the knob follows the pointer during a drag.
        picSlider.Refresh()
        picBackBar.Refresh()

        ' Dragging past an end leaves the value unchanged, so no event or tooltip update fires
        ' there.
        If lOldValue <> Value Then
            ToolTipVal.ShowTip(Value.ToString("#0"), picTipDmy)
            RaiseEvent ValueChanged(Me, New EventArgs)
        End If
    End Sub


#End Region

    Private Sub PicSlider_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles picSlider.MouseLeave
        ' Hides the tooltip anchored on picTipDmy when the pointer leaves the knob.
        ToolTipVal.Hide(picTipDmy)
    End Sub

    Private Sub PicSlider_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles picSlider.MouseEnter
        ToolTipVal.ShowTip(Value.ToString("#0"), picTipDmy)
    End Sub

End Class
