''' <summary>
''' Provides a slider control like TrackBar, but with the bar placed between a value label
''' (lblValue) on the left and a spacer label (lbldmy) on the right. Because the bar no longer
''' starts at 0, knob positions are in control coordinates, and every conversion between value and
''' pixel position adds or subtracts picBackBar.Left. GetSliderLeft and GetValueFromSliderLeft map
''' between a value and a knob position, and Value reads its result back from the knob's position.
''' Dragging goes through MoveSlider, which refreshes lblValue and raises ValueChanged when the
''' value changes. Setting Value also updates the label and raises ValueChanged.
''' </summary>
Public Class TrackBarAddOnVal
    Public Event ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)

    ''' <summary>
    ''' Set by a left-button mouse-down on the knob and cleared on mouse-up; drag movement is
    ''' ignored while it is False.
    ''' </summary>
    Private _MouseDownEvent As Boolean = False
    Private _OldPointX As Integer

    Private _Maximum As Integer = 100
    Private _Minimum As Integer = 0

    ''' <summary>
    ''' Unrounded knob left edge in control coordinates, including the picBackBar.Left offset.
    ''' </summary>
    Private _SliderLeft As Double

    ''' <summary>
    ''' Cached value used by Resize; it is overwritten by each Value read or set.
    ''' </summary>
    Private _Value As Double = 0

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub TrackBarAddOnVal_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Height is forced to 22 on every resize.
        Me.Height = 22
        picBackBar.Left = lblValue.Width
        ' The bar takes the width left over between the two labels; for example, a width of 240
        ' with labels of 30 and 10 gives a bar at 30 that is 200 wide.
        picBackBar.Width = Me.Width - lblValue.Width - lbldmy.Width

        ' Every resize places the knob again at the current value on the new bar.
        _SliderLeft = GetSliderLeft(_Value)
        picSlider.Left = _SliderLeft
        picTipDmy.Top = 0
        picTipDmy.Left = GetTipDmyLeft(_SliderLeft)

        ' Puts the spacer label directly after the bar's right end.
        lbldmy.Left = picBackBar.Left + picBackBar.Width
    End Sub
    ' ================================================================
    '   最大値
    Public Property Maximum() As Integer
        Get
            Return _Maximum
        End Get
        Set(ByVal Value As Integer)
            ' Only stores the bound; the knob moves only on the next Resize or Value set.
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
            If picSlider.Left <= picBackBar.Left Then
                ' The end tests are offset by picBackBar.Left, so a knob clamped to either end
                ' reports exactly Minimum or Maximum.
                _Value = Minimum
            ElseIf picSlider.Left >= picBackBar.Left + picBackBar.Width - picSlider.Width Then
                _Value = Maximum
            Else
                _Value = GetValueFromSliderLeft(_SliderLeft)
            End If
            ' Middle positions use _SliderLeft, which avoids the rounding of the Integer Left.
            Return _Value
        End Get

        Set(ByVal Value As Double)
            '変更
            _SliderLeft = GetSliderLeft(Value)
            picSlider.Left = _SliderLeft
            picTipDmy.Left = GetTipDmyLeft(_SliderLeft)
            ' Formatted with "#0", so the label shows the value rounded to a whole number.
            lblValue.Text = Value.ToString("#0")
            ' Raised before _Value is stored, but handlers that read Value still get the new
            ' value, because the getter recomputes it from the knob that has already moved.
            RaiseEvent ValueChanged(Me, New EventArgs)

            _Value = Value
        End Set
    End Property

    ' ================================================================
    '--------------------------------------------------------------------------------
    '   スライダの位置を指定してツールチップの位置を求める
    '--------------------------------------------------------------------------------
    Public Function GetTipDmyLeft(ByVal pPicSliderLeft As Double) As Double
        ' Same fixed 15 pixel tooltip offset as in TrackBar.
        Return pPicSliderLeft + 15
    End Function
    ' ================================================================
    '--------------------------------------------------------------------------------
    '   スライダの位置を指定してValue値を求める
    '--------------------------------------------------------------------------------
    Public Function GetValueFromSliderLeft(ByVal pLeft As Double) As Double
        Dim lRateVal As Double
        ' The bar offset is removed first; with the bar at 30, 200 wide and a 20-pixel knob, a
        ' left of 120 gives (120 - 30) / 180 = 0.5.
        lRateVal = (pLeft - picBackBar.Left) / (picBackBar.Width - picSlider.Width)
        ' With range 0..100 that example gives 50.
        Return (_Maximum - Minimum) * lRateVal + Minimum
    End Function
    ' ================================================================
    '   Value値を指定してスライダの位置を求める
    '--------------------------------------------------------------------------------
    Public Function GetSliderLeft(ByVal pValue As Double) As Double
        Dim lRet As Double
        Dim lRateVal As Double

        ' If Maximum equals Minimum, one of the two end branches always applies, so the division
        ' is never reached.
        If pValue >= _Maximum Then
            lRet = picBackBar.Left + picBackBar.Width - picSlider.Width
        ElseIf pValue <= _Minimum Then
            lRet = picBackBar.Left
        Else
            lRateVal = (pValue - Minimum) / (_Maximum - _Minimum)
            ' Example: value 50 gives 30 + 180 * 0.5 = 120, the inverse of GetValueFromSliderLeft.
            lRet = picBackBar.Left + (picBackBar.Width - picSlider.Width) * lRateVal
        End If

        Return lRet
    End Function
    ' ================================================================
#Region "スライダー処理"
    Private Sub PicSlider_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picSlider.MouseDown
        ' Other buttons neither start a drag nor show the tooltip.
        If e.Button <> System.Windows.Forms.MouseButtons.Left Then Return
        _MouseDownEvent = True
        _OldPointX = e.X
        ToolTipVal.ShowTip(Value.ToString("#0"), picTipDmy)
    End Sub

    Private Sub picSlider_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picSlider.MouseUp
        _MouseDownEvent = False
    End Sub

    Private Sub PicSlider_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picSlider.MouseMove
        If e.Button <> System.Windows.Forms.MouseButtons.Left Then Return
        If Not _MouseDownEvent Then Return

        Dim lCurrentPointX As Integer = e.X
        ' The pointer offset relative to the knob; the knob moves by this many pixels.
        Dim lDiff As Integer = lCurrentPointX - _OldPointX

        MoveSlider(lDiff)
    End Sub

    ' --------------------------------------------------------------------------------
    Public Sub MoveSlider(ByVal pdiff As Integer)
        ' Read before moving so that a real change can be detected.
        Dim lOldValue As Double = Value

        '---------------------------
        '   置く場所を計算
        _SliderLeft = picSlider.Left + pdiff

        '---------------------------
        '   指定範囲を超える場合、範囲内に止める
        If _SliderLeft <= picBackBar.Left Then
            _SliderLeft = picBackBar.Left
        End If
        If _SliderLeft >= picBackBar.Left + picBackBar.Width - picSlider.Width Then
            ' Keeps the knob between the bar's left edge and its right edge minus the knob width.
            _SliderLeft = picBackBar.Left + picBackBar.Width - picSlider.Width
        End If

        '---------------------------
        '   位置設定
        picSlider.Left = _SliderLeft
        picTipDmy.Left = GetTipDmyLeft(_SliderLeft)

        ' Forced repaints keep the knob and the bar in step during a drag.
        picSlider.Refresh()
        picBackBar.Refresh()

        If lOldValue <> Value Then
            ToolTipVal.ShowTip(Value.ToString("#0"), picTipDmy)
            lblValue.Text = Value.ToString("#0")
            ' The label is refreshed at once so the number updates while dragging.
            lblValue.Refresh()
            ' Not raised when a clamped drag leaves the value unchanged.
            RaiseEvent ValueChanged(Me, New EventArgs)
        End If
    End Sub


#End Region

    Private Sub PicSlider_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles picSlider.MouseLeave
        ToolTipVal.Hide(picTipDmy)
    End Sub

    Private Sub PicSlider_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles picSlider.MouseEnter
        ToolTipVal.ShowTip(Value.ToString("#0"), picTipDmy)
    End Sub

End Class
