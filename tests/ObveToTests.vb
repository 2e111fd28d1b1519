Imports ObveTo
Imports EventType = ObveTo.ScrollCusEventArgs.eEventCusType

''' <summary>The controls' jobs, each hosted in a form as a program hosts it.</summary>
Public Class ObveToTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance per test, so each test gets its own form, closed in Dispose.
    ''' </summary>
    Private ReadOnly _Form As New Form With {.Width = 500, .Height = 300}

    ''' <summary>
    ''' Width 0 keeps the default; the control comes back typed as given.
    ''' </summary>
    Private Function Host(Of T As Control)(ByVal pControl As T, Optional ByVal pWidth As Integer = 0) As T
        _Form.Controls.Add(pControl)
        If pWidth > 0 Then pControl.Width = pWidth
        _Form.Show()
        Pump(50)
        Return pControl
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        _Form.Close()
    End Sub

    ''' <summary>
    ''' Reaches private instance methods by name, here the bars' mouse handlers; an unknown name
    ''' makes GetMethod return Nothing and the call throw.
    ''' </summary>
    Private Shared Sub Invoke(ByVal pObject As Object, ByVal pMethod As String, ParamArray pArgs As Object())
        pObject.GetType.GetMethod(pMethod, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(pObject, pArgs)
    End Sub

    <Fact> Public Sub ProgressBarSlimSeeksOnAClickOnlyWhileRunning()
        Dim lBar = Host(New ProgressBarSlim)
        Dim lEvents As Integer = 0
        AddHandler lBar.MouseDownValChange, Sub(s, e) lEvents += 1
        lBar.Value = 50
        Assert.Equal(50, lBar.Value)
        lBar.StateMove = ProgressBarSlim.eStateMove.UpToDown
        Click(lBar.PicBackBar, lBar.Panel1.Width \ 4, 5)
        ' Integer division picks the click point, then the ratio gives the value: with a 400-pixel
        ' panel, 400 \ 4 = 100 and Int(100 * 100 / 400) = 25.
        Assert.Equal(Int(100 * (lBar.Panel1.Width \ 4) / lBar.Panel1.Width), lBar.Value)
        Assert.Equal(1, lEvents)
        ' ReadOnly makes the right-edge click leave the value from the quarter click, below 50.
        lBar.ReadOnly = True
        Click(lBar.PicBackBar, lBar.Panel1.Width - 1, 5)
        Assert.True(lBar.Value < 50)
        lBar.ReadOnly = False
        ' With DownToUp a right-edge click gives 0 and raises no MouseDownValChange, so the count
        ' stays 1.
        lBar.StateMove = ProgressBarSlim.eStateMove.DownToUp
        Click(lBar.PicBackBar, lBar.Panel1.Width - 1, 5)
        Assert.Equal(0, lBar.Value)
        Assert.Equal(1, lEvents)
        lBar.Value = 500
        Assert.Equal(100, lBar.Value)
        ' A range that starts above zero.
        lBar.Minimum = 100 : lBar.Maximum = 300
        lBar.Value = 200
        Assert.Equal(200, lBar.Value)
        ' 200 lies halfway through 100..300, so the bar fills half the panel, one pixel allowed
        ' for rounding.
        Assert.InRange(lBar.PicBar.Width, lBar.Panel1.Width \ 2 - 1, lBar.Panel1.Width \ 2)
        lBar.StateMove = ProgressBarSlim.eStateMove.UpToDown
        Click(lBar.PicBackBar, lBar.Panel1.Width \ 4, 5)
        ' A quarter of the way gives 100 + 200 / 4 = 150, or 149 when the pixel position rounds
        ' down.
        Assert.InRange(lBar.Value, 149, 150)
    End Sub

    <Fact> Public Sub VerticalSliderMapsItsThumbToZeroToHundred()
        Dim lSlider = Host(New VerticalSlider)
        Dim lEvents As Integer = 0
        AddHandler lSlider.ValueChanged, Sub(s, e) lEvents += 1
        lSlider.Value = 50
        Assert.Equal(50, lSlider.Value)
        Assert.Equal(1, lEvents)
        lSlider.Value = 150
        Assert.Equal(100, lSlider.Value)
        Click(lSlider.picBar, 5, lSlider.picBar.Height - 1)
        Assert.Equal(0, lSlider.Value)
    End Sub

    <Fact> Public Sub VerticalSliderWorksInADropDownWithAThumbThatStandsOut()
        ' Hosted in a ToolStripDropDown rather than through Host.
        Dim lSlider As New VerticalSlider
        Dim lDropDown As New ToolStripDropDown
        lDropDown.Items.Add(New ToolStripControlHost(lSlider))
        _Form.Show()
        lDropDown.Show(_Form, 0, 0)
        Pump(100)
        lSlider.Value = 50
        Click(lSlider.PicSlider, 5, 5, False)
        lSlider.MoveSlider(New Point(5, -15))
        Assert.Equal(68, lSlider.Value)
        lDropDown.Close()
        ' The thumb images must differ from their backgrounds at these pixels.
        Assert.NotEqual(ObveTo.My.Resources.BackSrider.GetPixel(5, 5), ObveTo.My.Resources.Srider.GetPixel(5, 5))
        Assert.NotEqual(ObveTo.My.Resources.BackHSriderBlack.GetPixel(5, 3), ObveTo.My.Resources.BarBlue.GetPixel(5, 5))
    End Sub

    <Fact> Public Sub TrackBarAddOnValShowsItsValue()
        Dim lBar = Host(New TrackBarAddOnVal)
        lBar.Minimum = 50
        lBar.Maximum = 400
        lBar.Value = 200
        ' The precision 0 rounds the Double before comparing.
        Assert.Equal(200, lBar.Value, 0)
        Assert.Equal("200", lBar.lblValue.Text)
        lBar.Value = 10
        Assert.Equal(50, lBar.Value)
        ' A resize, as in a tool strip, keeps the value and the label.
        lBar.Value = 200
        lBar.Width += 60
        Assert.Equal(200, lBar.Value, 0)
        Assert.Equal("200", lBar.lblValue.Text)
    End Sub

    <Fact> Public Sub TrackBarJumpsToAClickAndMovesByDrag()
        Dim lBar = Host(New TrackBar, 330)
        Dim lEvents As Integer = 0
        AddHandler lBar.ValueChanged, Sub(s, e) lEvents += 1
        ' At width 330 the click at x 159 is expected to fall in the middle.
        Click(lBar.picBackBar, 159, 2)
        Assert.Equal(50, lBar.Value, 0)
        Assert.Equal(1, lEvents)
        lBar.MoveSlider(1000)
        Assert.Equal(100, lBar.Value)
        lBar.Value = -5
        Assert.Equal(0, lBar.Value)
        lBar.Value = 50
        lBar.Width = 200
        Assert.Equal(50, lBar.Value, 0)
    End Sub

    <Fact> Public Sub ScrollBarsRaiseTheScrollTypeOfEachMove()
        ' Both bars run the same steps; they are handled as Control, so members are reached
        ' through reflection and CallByName.
        For Each lBar As Control In {Host(New ObveTo.HScrollBar, 300), Host(New ObveTo.VScrollBar)}
            lBar.Height = If(TypeOf lBar Is ObveTo.VScrollBar, 300, 17)
            Pump(50)
            Dim lSeen As New List(Of ScrollCusEventArgs)
            ' The inner back bar's Name is the prefix of the private handler names called below.
            Dim lBack As Control = CType(Member(lBar, If(TypeOf lBar Is ObveTo.VScrollBar, "VScrollBackBar1", "HScrollBackBar1")), Control)
            Dim lHandler As Action(Of Object, ScrollCusEventArgs) = Sub(s, e) lSeen.Add(e)
            ' The Action's target and method are bound into the event's own delegate type, which
            ' is not known at compile time here.
            lBar.GetType.GetEvent("Scroll").AddEventHandler(lBar, [Delegate].CreateDelegate(lBar.GetType.GetEvent("Scroll").EventHandlerType, lHandler.Target, lHandler.Method))
            Dim lPrefix As String = lBack.Name
            ' These four calls give the first four expected events; 5000 is clamped, so the fourth
            ' has NewValue 100.
            Invoke(lBar, lPrefix & "_MouseDown_End", lBar, New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0))
            Invoke(lBar, lPrefix & "_MouseDown_Start", lBar, New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0))
            CallByName(lBar, "MoveSlider", CallType.Method, 20)
            CallByName(lBar, "MoveSlider", CallType.Method, 5000)
            ' A click at 0 on the back bar pages down, from LargeDecrement until LargeFirst,
            ' leaving the value at 0.
            Invoke(lBar, lPrefix & "_MouseDown_Line", lBar, New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0))
            Assert.Equal(New EventType() {EventType.SmallIncrement, EventType.SmallFirst, EventType.SliderIncrement, EventType.SliderLast}, lSeen.Take(4).Select(Function(e) e.EventCusType).ToArray)
            Assert.Equal(New ScrollEventType() {ScrollEventType.SmallIncrement, ScrollEventType.First, ScrollEventType.ThumbTrack, ScrollEventType.Last}, lSeen.Take(4).Select(Function(e) e.Type).ToArray)
            Assert.Equal(EventType.LargeDecrement, lSeen(4).EventCusType)
            Assert.Equal(EventType.LargeFirst, lSeen.Last.EventCusType)
            Assert.Equal(0.0, CDbl(CallByName(lBar, "Value", CallType.Get)))
            Assert.Equal(100, lSeen(3).NewValue)
            ' A resize keeps the value where it was.
            CallByName(lBar, "Value", CallType.Let, 50.0)
            ' Only the long side changes; the value must come back as 50 after rounding.
            If TypeOf lBar Is ObveTo.VScrollBar Then lBar.Height = 250 Else lBar.Width = 250
            Pump(50)
            Assert.Equal(50.0, CDbl(CallByName(lBar, "Value", CallType.Get)), 0)
        Next
    End Sub

    <Fact> Public Sub LabelTimerShowsAMessageThenClearsItself()
        Dim lLabel = Host(New LabelTimer)
        lLabel.Interval = 300
        lLabel.SetText("Saved", LabelTimer.eMsgStyle.Information)
        Assert.Equal("Saved", lLabel.Text)
        Assert.NotNull(lLabel.ImageHeader)
        ' 600 ms is twice the interval, so text and image must both be gone by then.
        Pump(600)
        Assert.Equal("", lLabel.Text)
        Assert.Null(lLabel.ImageHeader)
    End Sub

    <Fact> Public Sub PanelCusPaintsComposited()
        Dim lPanel = Host(New PanelCus)
        ' CreateParams is protected, so it is read through reflection on Control; the call still
        ' reaches PanelCus's override.
        Dim lParams = CType(GetType(Control).GetProperty("CreateParams", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(lPanel), CreateParams)
        ' And isolates the one bit, so other extended styles do not affect the result.
        Assert.Equal(&H2000000, lParams.ExStyle And &H2000000)
    End Sub
End Class
