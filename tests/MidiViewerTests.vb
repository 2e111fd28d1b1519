Imports MidiViewer

''' <summary>The MidiView dialog's jobs, on the notes HummingMidi writes to ListPart.obj from a hummed WAV.</summary>
Public Class MidiViewerTests
    Implements IDisposable

    ''' <summary>
    ''' One WAV built once and shared by every test in the class. CreateMidi turns it into the notes
    ''' the view shows.
    ''' </summary>
    Private Shared ReadOnly _Wav As String = MakeWav(Path.Combine(StartupPath, "View.WAV"), 11025, 16, 1, 440, 1.2, 0, 1.2, 330, 1.2, 0, 0.6, 523.25, 1.2, 0, 0.8)
    ''' <summary>
    ''' Set as WINMM_MIDI_LOG in the constructor. LoggedNoteOns reads the MIDI messages back from
    ''' this file.
    ''' </summary>
    Private ReadOnly _Log As String = Path.Combine(StartupPath, "midi.log")
    Private ReadOnly _View As MidiView
    Private ReadOnly _Parts As ListPartCollection.CollectionClass.ListPartCollection

    ''' <summary>
    ''' Runs before each test. CreateMidi writes ListPart.obj under StartupPath, and reading it back
    ''' gives the parts every test compares against. The log is deleted before the variable is set,
    ''' so each test's log starts empty. Pumping after Show lets the notes be placed before any
    ''' assert.
    ''' </summary>
    Public Sub New()
        Dim lHumming As New HummingMidi.HummingMidi
        Assert.True(lHumming.CreateMidi(_Wav))
        _Parts = New JalvaNex.Serial.Serialize().DeSerialize(Of ListPartCollection.CollectionClass.ListPartCollection)(Path.Combine(StartupPath, "ListPart.obj"))
        File.Delete(_Log)
        Environment.SetEnvironmentVariable("WINMM_MIDI_LOG", _Log)
        _View = New MidiView With {.SelectWavePath = _Wav, .Tempo = 100, .PowerLimit = 200}
        _View.Show()
        Pump(300)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        CType(_View, Form).Close()
        ' Clears the variable so later code no longer logs to this file.
        Environment.SetEnvironmentVariable("WINMM_MIDI_LOG", Nothing)
    End Sub

    Private ReadOnly Property Notes As List(Of PictureBoxMidi)
        Get
            ' The test compares Notes(i) with _Parts(i), which relies on the note controls being
            ' in the parts' order.
            Return _View.MidiGridControl1.picGrid.Controls.OfType(Of PictureBoxMidi).ToList
        End Get
    End Property

    ''' <summary>The note numbers (or the ms since open) of the note-on messages the MIDI-out stand-in logged.</summary>
    Private Function LoggedNoteOns(Optional ByVal pTimes As Boolean = False) As List(Of Integer)
        ' No log file means no message was sent, so the result is an empty list.
        If Not File.Exists(_Log) Then Return New List(Of Integer)
        ' Each line is "milliseconds hexmessage". The MIDI status in the low byte must be note-on
        ' (&H90), and the velocity byte must be above zero, since a zero-velocity note-on acts as
        ' a note-off. For "120 7F4590", the note is &H45 = 69.
        Return File.ReadAllLines(_Log).Select(Function(l) l.Split(" "c)).Select(Function(f) New With {.Ms = CInt(f(0)), .Message = Convert.ToInt32(f(1), 16)}) _
            .Where(Function(m) (m.Message And &HF0) = &H90 AndAlso (m.Message >> 16) > 0).Select(Function(m) If(pTimes, m.Ms, (m.Message >> 8) And &H7F)).ToList
    End Function

    Private Sub WaitIdle(Optional ByVal pView As MidiView = Nothing)
        ' Play is enabled again only once playback has ended. Polling it waits for the end without
        ' a fixed sleep.
        PumpUntil(Function() If(pView, _View).btnPlay.Enabled, 150)
    End Sub

    <Fact> Public Sub ShowsTheNotesOnTheirRowsAndColumnsWithTitleAndWindowConfig()
        Assert.Equal("SelmeDex MidiView - view", _View.Text)
        Assert.Equal(_Parts.Count, Notes.Count)
        For i As Integer = 0 To _Parts.Count - 1
            ' Top falls 10 px per semitone: noteNum 69 gives 69 * -10 + 1311 = 621, and higher
            ' notes sit higher. Left is total ticks times 0.05, so tick 2000 gives 100.
            Assert.Equal(_Parts(i).noteNum * -10 + 1311, Notes(i).Top)
            Assert.Equal(CInt((_Parts(i).PartPosTick + _Parts(i).posTick) * 0.05), Notes(i).Left)
        Next
        ' Closing the form saves its width under Conf/Width in MidiViewer.Conf.
        _View.Width = 700
        CType(_View, Form).Close()
        Assert.Equal("700", New JalvaNex.Xml.XmlIni With {.XmlPath = Path.Combine(StartupPath, "MidiViewer.Conf")}.ReadXml("Conf", "Width"))
    End Sub

    <Fact> Public Sub PlaysTheNotesThroughMidiOutAndStops()
        Dim lCursor As Integer = _View.MidiGridControl1.LineTimeBody.Left
        _View.btnPlay.PerformClick()
        ' The cursor's timer runs on the thread pool, which Mono can be slow to grow.
        PumpUntil(Function() _View.MidiGridControl1.LineTimeBody.Left > lCursor, 50)
        Assert.True(_View.MidiGridControl1.LineTimeBody.Left > lCursor)
        WaitIdle()
        ' Only parts whose evpa is below PowerLimit 200 are played, in order.
        Dim lPlayed = _Parts.Where(Function(p) p.evpa < 200).ToList
        Assert.Equal(lPlayed.Select(Function(p) CInt(p.noteNum)), LoggedNoteOns())
        ' Each note sounds at its tick, 1.25 ms a tick at tempo 100, after a first note at tick 0 too.
        Assert.Equal(0, lPlayed(0).posTick)
        Dim lTimes = LoggedNoteOns(True)
        For i As Integer = 1 To lTimes.Count - 1
            ' Each onset may drift ±60 ms from its tick time. A note 400 ticks after the first
            ' should be logged 500 ms later.
            Assert.InRange(lTimes(i) - lTimes(0) - (lPlayed(i).PartPosTick + lPlayed(i).posTick - lPlayed(0).PartPosTick) * 1.25, -60, 60)
        Next
        File.Delete(_Log)
        ' A second run stopped after 300 ms of pumping may log at most one note-on.
        _View.btnPlay.PerformClick()
        Pump(300)
        _View.btnStop.PerformClick()
        WaitIdle()
        Assert.InRange(LoggedNoteOns().Count, 0, 1)
    End Sub

    <Fact> Public Sub NotesThatOverlapBothSound()
        ' The shared view is closed first. Then part 1 is moved to start halfway through part 0:
        ' with durTick 480 it starts 240 ticks later. The parts are saved back to ListPart.obj,
        ' where the new view reads them.
        CType(_View, Form).Close()
        _Parts(1).PartPosTick = _Parts(0).PartPosTick
        _Parts(1).posTick = _Parts(0).posTick + _Parts(0).durTick \ 2
        Call New JalvaNex.Serial.Serialize().Serialize(_Parts, Path.Combine(StartupPath, "ListPart.obj"))
        File.Delete(_Log)
        Using lView As New MidiView With {.SelectWavePath = _Wav, .Tempo = 100, .PowerLimit = 200}
            lView.Show()
            Pump(300)
            lView.btnPlay.PerformClick()
            WaitIdle(lView)
        End Using
        ' Both overlapping notes must still be logged, in part order.
        Assert.Equal(_Parts.Where(Function(p) p.evpa < 200).Select(Function(p) CInt(p.noteNum)), LoggedNoteOns())
    End Sub

    <Fact> Public Sub PlaybackPagesWithinTheRoll()
        Dim lGrid As MidiGridControl = _View.MidiGridControl1
        ' Calls the private DemandExec through reflection with the cursor's x as a Double.
        Dim lDemand = Sub(pLeft As Integer) GetType(MidiGridControl).GetMethod("DemandExec", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(lGrid, {CDbl(pLeft)})
        ' The cursor passes the paging point again and again, up to the end of the roll.
        For i As Integer = 1 To 10
            ' An x 20 px before the visible right edge of Panel2 triggers a page. Repeating it ten
            ' times drives the view to the end of the roll.
            lDemand(-lGrid.picGrid.Left + lGrid.Panel2.Width - 20)
        Next
        ' Value stops at Maximum − LargeChange, the largest value a scroll bar reaches by
        ' scrolling. picGrid.Left always mirrors it as −Value.
        Assert.Equal(lGrid.HScrollBar1.Maximum - lGrid.HScrollBar1.LargeChange, lGrid.HScrollBar1.Value)
        Assert.Equal(-lGrid.HScrollBar1.Value, lGrid.picGrid.Left)
        ' A cursor left of the view brings the view back to it.
        lDemand(10)
        Assert.Equal(10, lGrid.HScrollBar1.Value)
        Assert.Equal(-10, lGrid.picGrid.Left)
    End Sub

    <Fact> Public Sub TheViewerClosedWhilePlayingStopsItsCursor()
        ' Shown and closed as PocketRecorder does: ShowDialog, then Close.
        Dim lView As New MidiView With {.SelectWavePath = _Wav, .Tempo = 100, .PowerLimit = 200}
        ' Play is clicked while the modal dialog is open, then the dialog is closed. Close is
        ' called again afterward, as a caller would.
        Answering(Sub(f)
                      lView.btnPlay.PerformClick()
                      Pump(500)
                      f.Close()
                  End Sub, Sub() lView.ShowDialog())
        lView.Close()
        Pump(1000)
        ' After a second of pumping, the grid's private _Playing flag must have gone False.
        Assert.False(CBool(Member(lView.MidiGridControl1, "_Playing")))
    End Sub

    <Fact> Public Sub AClickOnTheHeaderPlaysFromThere()
        Dim lLast As ListPartCollection.CollectionClass.ListPart = _Parts(_Parts.Count - 1)
        _View.btnPlay.PerformClick()
        Pump(1000)
        ' Clicks the header 2 px left of the last note's x while playback runs. The log must then
        ' hold only that last note's note-on.
        Click(_View.MidiGridControl1.picGridHead, CInt((lLast.PartPosTick + lLast.posTick) * 0.05) - 2, 5)
        WaitIdle()
        Assert.Equal({CInt(lLast.noteNum)}, LoggedNoteOns())
    End Sub

    <Fact> Public Sub SensitivityAndRedNoteToggleColourTheNotesOverTheLimit()
        Dim lSlider As ObveTo.TrackBarAddOnVal = CType(Member(_View, "_TrackBar1"), ObveTo.TrackBarAddOnVal)
        Assert.Equal(200, lSlider.Value)
        ' The slider starts at PowerLimit 200. At 50, every note with evpa above 50 turns red.
        lSlider.Value = 50
        Dim lOver = Notes.Where(Function(n) n.evpa > 50).ToList
        Assert.NotEmpty(lOver)
        Assert.All(lOver, Sub(n) Assert.Equal(Color.Red, n.BackColor))
        ' The toggle makes the over-limit notes transparent, and every other note takes the colour
        ' (128, 128, 255).
        _View.chkRedNoteView.PerformClick()
        Assert.All(lOver, Sub(n) Assert.Equal(Color.Transparent, n.BackColor))
        Assert.All(Notes.Except(lOver), Sub(n) Assert.Equal(Color.FromArgb(128, 128, 255), n.BackColor))
    End Sub

    <Fact> Public Sub ZoomHalvesAndDoublesTheNoteWidthsWithinLimits()
        Dim lWidth As Integer = Notes(0).Width
        _View.btnZoomIn.PerformClick()
        ' Zoom in doubles the width within ±1 px of rounding and then disables itself. The view
        ' therefore opens one step below the largest zoom.
        Assert.InRange(Notes(0).Width, lWidth * 2 - 1, lWidth * 2 + 1)
        Assert.False(_View.btnZoomIn.Enabled)
        ' Three zoom-outs go 2x, x, x/2, x/4, and the last step disables the button.
        For i As Integer = 1 To 3
            _View.btnZoomOut.PerformClick()
        Next
        Assert.InRange(Notes(0).Width, lWidth \ 4 - 1, lWidth \ 4 + 1)
        Assert.False(_View.btnZoomOut.Enabled)
    End Sub

    ''' <summary>Runs xdotool with the mouse at pControl's point (pX, pY), then lets the program take the events.</summary>
    Private Sub Mouse(ByVal pControl As Control, ByVal pX As Integer, ByVal pY As Integer, ByVal pAction As String)
        Dim lAt As Point = pControl.PointToScreen(New Point(pX, pY))
        ' PointToScreen turns control coordinates into screen ones for xdotool. WaitForExit makes
        ' sure the events are queued before pumping.
        Process.Start("xdotool", "mousemove " & lAt.X & " " & lAt.Y & " " & pAction).WaitForExit()
        Pump(300)
    End Sub

    <Fact> Public Sub TheMouseScrollsTheRollAndDragsTheRangeLines()
        Dim lGrid As MidiGridControl = _View.MidiGridControl1
        Dim lTop As Integer = lGrid.picGrid.Top
        ' Three clicks on the lower arrow lower picGrid.Top by three SmallChange steps. The 150
        ' clicks on the upper arrow are more than needed, because the value stops at the top, 0.
        Mouse(lGrid.VScrollBar1, 8, lGrid.VScrollBar1.Height - 8, "click --repeat 3 --delay 100 1")
        Assert.Equal(lTop - 3 * lGrid.VScrollBar1.SmallChange, lGrid.picGrid.Top)
        Mouse(lGrid.VScrollBar1, 8, 8, "click --repeat 150 --delay 10 1")
        Assert.Equal(0, lGrid.picGrid.Top)
        ' Drags the horizontal thumb right in three 40 px moves. picGridHead must follow picGrid,
        ' and both Left values must equal −Value.
        Mouse(lGrid.HScrollBar1, lGrid.HScrollBar1.Height + 4, 8, "mousedown 1")
        For i As Integer = 1 To 3
            Mouse(lGrid.HScrollBar1, lGrid.HScrollBar1.Height + 4 + i * 40, 8, "")
        Next
        Mouse(lGrid.HScrollBar1, lGrid.HScrollBar1.Height + 124, 8, "mouseup 1")
        Assert.True(lGrid.picGrid.Left < 0)
        Assert.Equal(-lGrid.HScrollBar1.Value, lGrid.picGrid.Left)
        Assert.Equal(lGrid.picGrid.Left, lGrid.picGridHead.Left)
        ' The upper range line starts at note 127. Dragging it down to y 521 of picGrid sets
        ' MaxiMidiNum to 80 in both the view and its MidiNumRange, whose labels include the note
        ' name for 80.
        Dim lUp As LineHorizonMove = lGrid.picGrid.Controls.OfType(Of LineHorizonMove).First(Function(l) l.MaxiMidiNum = 127)
        Mouse(lUp, -lGrid.picGrid.Left + 20, 1, "mousedown 1")
        For Each lY In {200, 400, 521}
            Mouse(lGrid.picGrid, -lGrid.picGrid.Left + 20, lY, "")
        Next
        Mouse(lGrid.picGrid, -lGrid.picGrid.Left + 20, 521, "mouseup 1")
        Assert.Equal(80, _View.MaxiMidiNum)
        Dim lRange As MidiNumRange = CType(Member(_View, "_MidiNumRange"), MidiNumRange)
        Assert.Equal(80, lRange.MaxiMidiNum)
        Assert.Contains(New HummingMidi.MusicalVoice.KeyInterval().MnemonicFromMidiIdx(80), AllControls(lRange).Select(Function(c) c.Text))
        ' A right click on a line that was set from code leaves it there.
        lUp.MidiNum = 110
        Mouse(lUp, -lGrid.picGrid.Left + 20, 1, "click 3")
        ' The line stays at GetLineTop(110), the position set from code.
        Assert.Equal(lUp.GetLineTop(110), lUp.Top)
    End Sub

    <Fact> Public Sub SavesTheShownNotesAsMidi()
        Dim lPath As String = Path.Combine(StartupPath, "saved.mid")
        File.Delete(lPath)
        ' Raising the limit to 400 before saving means the MIDI holds the notes with evpa below
        ' 400. The title then names the saved file.
        CType(Member(_View, "_TrackBar1"), ObveTo.TrackBarAddOnVal).Value = 400
        Answering(TypeFileName(lPath), Sub() _View.btnSaveMidi.PerformClick())
        Assert.Equal(_Parts.Where(Function(p) p.evpa < 400).Select(Function(p) CInt(p.noteNum)), MidiNotes(lPath))
        Assert.Equal("SelmeDex MidiView - saved.mid", _View.Text)
    End Sub

    <Fact> Public Sub PressingANotePlaysIt()
        ' Clicking one note must log exactly that note's note-on and nothing else.
        Click(Notes(1), 2, 2)
        Assert.Equal({CInt(_Parts(1).noteNum)}, LoggedNoteOns())
    End Sub

    <Fact> Public Sub TheEditorButtonOpensTheMidiInTheConfiguredEditor()
        Dim lEditor As String = Path.Combine(StartupPath, "editor.sh")
        Dim lOut As String = Path.Combine(StartupPath, "editor.out")
        ' The script writes its first argument to editor.out. That shows which file the editor
        ' button passes.
        File.WriteAllText(lEditor, "#!/bin/sh" & vbLf & "echo ""$1"" > '" & lOut & "'" & vbLf)
        Process.Start("chmod", "+x " & lEditor).WaitForExit()
        File.Delete(lOut)
        ' The settings drop-down holds InitTab. Its folder button opens a file dialog, answered
        ' with the script's path. OK saves that path under Conf/MidiEditer.
        Dim lInit As InitTab = CType(Member(_View, "_InitTab"), InitTab)
        Dim lSettings As ToolStripDropDownButton = CType(Member(_View, "_btnIniSetting"), ToolStripDropDownButton)
        lSettings.ShowDropDown()
        ' Under Mono the drop-down closes once the user works in the file dialog.
        Answering(Sub(f)
                      lSettings.HideDropDown()
                      TypeFileName(lEditor)(f)
                  End Sub, Sub() lInit.btnOpenForlder.PerformClick())
        ' A user who finds the drop-down closed opens it again to click OK.
        If Not lSettings.DropDown.Visible Then lSettings.ShowDropDown()
        lInit.btnOK.PerformClick()
        Assert.Equal(lEditor, New JalvaNex.Xml.XmlIni With {.XmlPath = Path.Combine(StartupPath, "MidiViewer.Conf")}.ReadXml("Conf", "MidiEditer"))
        ' After a play and stop, the editor button must be enabled. It must call the script with
        ' ~temp.mid under StartupPath.
        _View.btnPlay.PerformClick()
        _View.btnStop.PerformClick()
        WaitIdle()
        Assert.True(_View.btnMidiEditer.Enabled)
        _View.btnMidiEditer.PerformClick()
        PumpUntil(Function() File.Exists(lOut) AndAlso File.ReadAllText(lOut) <> "", 30)
        Assert.Equal(Path.Combine(StartupPath, "~temp.mid"), File.ReadAllText(lOut).Trim)
    End Sub
End Class
