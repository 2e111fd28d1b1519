Imports MidiViewer

''' <summary>The MidiView dialog's jobs, on the notes HummingMidi writes to ListPart.obj from a hummed WAV.</summary>
Public Class MidiViewerTests
    Implements IDisposable

    Private Shared ReadOnly _Wav As String = MakeWav(Path.Combine(StartupPath, "View.WAV"), 11025, 16, 1, 0, 0.5, 440, 1.2, 0, 0.6, 330, 1.2, 0, 0.6, 523.25, 1.2, 0, 0.8)
    Private ReadOnly _Log As String = Path.Combine(StartupPath, "midi.log")
    Private ReadOnly _View As MidiView
    Private ReadOnly _Parts As ListPartCollection.CollectionClass.ListPartCollection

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
        Environment.SetEnvironmentVariable("WINMM_MIDI_LOG", Nothing)
    End Sub

    Private ReadOnly Property Notes As List(Of PictureBoxMidi)
        Get
            Return _View.MidiGridControl1.picGrid.Controls.OfType(Of PictureBoxMidi).ToList
        End Get
    End Property

    ''' <summary>The note numbers of the note-on messages the MIDI-out stand-in logged.</summary>
    Private Function LoggedNoteOns() As List(Of Integer)
        If Not File.Exists(_Log) Then Return New List(Of Integer)
        Return File.ReadAllLines(_Log).Select(Function(l) Convert.ToInt32(l.Split(" "c)(1), 16)) _
            .Where(Function(m) (m And &HF0) = &H90 AndAlso (m >> 16) > 0).Select(Function(m) (m >> 8) And &H7F).ToList
    End Function

    Private Sub WaitIdle()
        For i As Integer = 1 To 150
            Pump(100)
            If _View.btnPlay.Enabled Then Exit For
        Next
    End Sub

    <Fact> Public Sub ShowsTheNotesOnTheirRowsAndColumnsWithTitleAndWindowConfig()
        Assert.Equal("SelmeDex MidiView - view", _View.Text)
        Assert.Equal(_Parts.Count, Notes.Count)
        For i As Integer = 0 To _Parts.Count - 1
            Assert.Equal(_Parts(i).noteNum * -10 + 1311, Notes(i).Top)
            Assert.Equal(CInt((_Parts(i).PartPosTick + _Parts(i).posTick) * 0.05), Notes(i).Left)
        Next
        _View.Width = 700
        CType(_View, Form).Close()
        Assert.Equal("700", New JalvaNex.Xml.XmlIni With {.XmlPath = Path.Combine(StartupPath, "MidiViewer.Conf")}.ReadXml("Conf", "Width"))
    End Sub

    <Fact> Public Sub PlaysTheNotesThroughMidiOutAndStops()
        Dim lCursor As Integer = _View.MidiGridControl1.LineTimeBody.Left
        _View.btnPlay.PerformClick()
        Pump(1500)
        Assert.True(_View.MidiGridControl1.LineTimeBody.Left > lCursor)
        WaitIdle()
        Assert.Equal(_Parts.Where(Function(p) p.evpa < 200).Select(Function(p) CInt(p.noteNum)), LoggedNoteOns())
        File.Delete(_Log)
        _View.btnPlay.PerformClick()
        Pump(300)
        _View.btnStop.PerformClick()
        WaitIdle()
        Assert.InRange(LoggedNoteOns().Count, 0, 1)
    End Sub

    <Fact> Public Sub AClickOnTheHeaderPlaysFromThere()
        Dim lLast As ListPartCollection.CollectionClass.ListPart = _Parts(_Parts.Count - 1)
        _View.btnPlay.PerformClick()
        Pump(1000)
        Click(_View.MidiGridControl1.picGridHead, CInt((lLast.PartPosTick + lLast.posTick) * 0.05) - 2, 5)
        WaitIdle()
        Assert.Equal({CInt(lLast.noteNum)}, LoggedNoteOns())
    End Sub

    <Fact> Public Sub SensitivityAndRedNoteToggleColourTheNotesOverTheLimit()
        Dim lSlider As ObveTo.TrackBarAddOnVal = CType(Member(_View, "_TrackBar1"), ObveTo.TrackBarAddOnVal)
        Assert.Equal(200, lSlider.Value)
        lSlider.Value = 50
        Dim lOver = Notes.Where(Function(n) n.evpa > 50).ToList
        Assert.NotEmpty(lOver)
        Assert.All(lOver, Sub(n) Assert.Equal(Color.Red, n.BackColor))
        _View.chkRedNoteView.PerformClick()
        Assert.All(lOver, Sub(n) Assert.Equal(Color.Transparent, n.BackColor))
        Assert.All(Notes.Except(lOver), Sub(n) Assert.Equal(Color.FromArgb(128, 128, 255), n.BackColor))
    End Sub

    <Fact> Public Sub ZoomHalvesAndDoublesTheNoteWidthsWithinLimits()
        Dim lWidth As Integer = Notes(0).Width
        _View.btnZoomIn.PerformClick()
        Assert.InRange(Notes(0).Width, lWidth * 2 - 1, lWidth * 2 + 1)
        Assert.False(_View.btnZoomIn.Enabled)
        For i As Integer = 1 To 3
            _View.btnZoomOut.PerformClick()
        Next
        Assert.InRange(Notes(0).Width, lWidth \ 4 - 1, lWidth \ 4 + 1)
        Assert.False(_View.btnZoomOut.Enabled)
    End Sub

    <Fact> Public Sub DraggingTheRangeLinesSetsTheRange()
        Dim lLines = _View.MidiGridControl1.picGrid.Controls.OfType(Of LineHorizonMove).ToList
        Dim lUp As LineHorizonMove = lLines.First(Function(l) l.MaxiMidiNum = 127)
        Click(lUp, 5, 0, False)
        GetType(Control).GetMethod("OnMouseMove", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(lUp, {New MouseEventArgs(MouseButtons.Left, 0, 5, (127 - 80) * 10, 0)})
        GetType(Control).GetMethod("OnMouseUp", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(lUp, {New MouseEventArgs(MouseButtons.Left, 1, 5, 0, 0)})
        Assert.Equal(80, _View.MaxiMidiNum)
        Dim lRange As MidiNumRange = CType(Member(_View, "_MidiNumRange"), MidiNumRange)
        Assert.Equal(80, lRange.MaxiMidiNum)
        Assert.Contains(New HummingMidi.MusicalVoice.KeyInterval().MnemonicFromMidiIdx(80), AllControls(lRange).Select(Function(c) c.Text))
    End Sub

    <Fact> Public Sub SavesTheShownNotesAsMidi()
        Dim lPath As String = Path.Combine(StartupPath, "saved.mid")
        File.Delete(lPath)
        CType(Member(_View, "_TrackBar1"), ObveTo.TrackBarAddOnVal).Value = 400
        Answering(TypeFileName(lPath), Sub() _View.btnSaveMidi.PerformClick())
        Assert.Equal(_Parts.Where(Function(p) p.evpa < 400).Select(Function(p) CInt(p.noteNum)), MidiNotes(lPath))
        Assert.Equal("SelmeDex MidiView - saved.mid", _View.Text)
    End Sub

    <Fact> Public Sub PressingANotePlaysIt()
        Click(Notes(1), 2, 2)
        Assert.Equal({CInt(_Parts(1).noteNum)}, LoggedNoteOns())
    End Sub

    <Fact> Public Sub TheEditorButtonOpensTheMidiInTheConfiguredEditor()
        Dim lEditor As String = Path.Combine(StartupPath, "editor.sh")
        Dim lOut As String = Path.Combine(StartupPath, "editor.out")
        File.WriteAllText(lEditor, "#!/bin/sh" & vbLf & "echo ""$1"" > '" & lOut & "'" & vbLf)
        Process.Start("chmod", "+x " & lEditor).WaitForExit()
        File.Delete(lOut)
        Dim lInit As InitTab = CType(Member(_View, "_InitTab"), InitTab)
        lInit.txtPath_Editer.Text = lEditor
        lInit.btnOK.PerformClick()
        Assert.Equal(lEditor, New JalvaNex.Xml.XmlIni With {.XmlPath = Path.Combine(StartupPath, "MidiViewer.Conf")}.ReadXml("Conf", "MidiEditer"))
        _View.btnPlay.PerformClick()
        _View.btnStop.PerformClick()
        WaitIdle()
        Assert.True(_View.btnMidiEditer.Enabled)
        _View.btnMidiEditer.PerformClick()
        For i As Integer = 1 To 30
            If File.Exists(lOut) Then Exit For
            Pump(100)
        Next
        Assert.Equal(Path.Combine(StartupPath, "~temp.mid").Replace("/", "\"), File.ReadAllText(lOut).Trim.Replace("/", "\"))
    End Sub
End Class
