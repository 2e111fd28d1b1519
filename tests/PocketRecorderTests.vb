Imports PocketRecorder

''' <summary>The program's jobs, through fMain's default instance as the program starts it.</summary>
Public Class PocketRecorderTests
    ''' <summary>
    ''' Shared because the stale-file check can only run when the form is first shown; later test
    ''' instances read the value stored then.
    ''' </summary>
    Private Shared _StaleTempFilesCleared As Boolean
    ''' <summary>
    ''' The default instance is one form for all tests, so the constructor resets it; after the
    ''' close test disposes it, My.Forms makes a new one on the next access.
    ''' </summary>
    Private ReadOnly _Main As fMain = PocketRecorder.My.MyProject.Forms.fMain
    Private ReadOnly _TempWav As String = Path.Combine(StartupPath, "~temp.wav")
    Private ReadOnly _Mic As String = MakeWav(Path.Combine(StartupPath, "mic.wav"), 22050, 16, 1, 440, 1.5, 330, 1.5)

    Public Sub New()
        ' Points the microphone at mic.wav, which the tone and note checks below depend on; set
        ' before the form is first shown.
        Environment.SetEnvironmentVariable("WINMM_MIC_WAV", _Mic)
        If Not _Main.Visible Then
            ' Written before Show so its removal at start can be seen; only the first construction
            ' gets here, while the form is not yet visible.
            File.WriteAllText(_TempWav, "stale")
            _Main.Show()
            _StaleTempFilesCleared = Not File.Exists(_TempWav)
        End If
        ' Each job starts from no data, as after New.
        If _Main.btnStop.Enabled Then _Main.btnStop.PerformClick()
        If _Main.btnNew.Enabled Then Answering(Reply(DialogResult.OK), Sub() _Main.btnNew.PerformClick())
        Pump(50)
    End Sub

    Private Sub Record(ByVal pMs As Integer)
        _Main.btnRec.PerformClick()
        Pump(pMs)
        _Main.btnStop.PerformClick()
    End Sub

    Private ReadOnly Property Player As WMPLib.WindowsMediaPlayer
        Get
            Return CType(Member(_Main, "_mediaPlayer"), WMPLib.WindowsMediaPlayer)
        End Get
    End Property

    <Fact> Public Sub StartReadsTheConfigClearsTempFilesAndIsIdle()
        Assert.True(_StaleTempFilesCleared)
        ' These are the config's start values; the settings test writes 11025 and 3 back, so the
        ' run order does not matter.
        Assert.Equal(11025, _Main._Hz)
        Assert.Equal(3, _Main._FF_RR_Sec)
        Assert.Equal("Pocket Recorder", _Main.Text)
        Assert.True(_Main.btnRec.Enabled)
        Assert.False(_Main.btnPlay.Enabled Or _Main.btnSave.Enabled Or _Main.btnNew.Enabled)
        Assert.Contains(_Main.btnInit.DropDown.Items.OfType(Of ToolStripControlHost), Function(h) TypeOf h.Control Is InitTab)
    End Sub

    <Fact> Public Sub RecordAndStopWriteTheMicrophoneToTempWav()
        _Main.btnRec.PerformClick()
        Assert.Equal("Recording...", _Main.lblWavName.Text)
        Assert.True(_Main.btnStop.Enabled And Not _Main.btnPlay.Enabled)
        Dim lColors As New HashSet(Of Color)
        For i As Integer = 1 To 22
            Pump(100)
            lColors.Add(_Main.lblRecTime.BackColor)
        Next
        Assert.Equal("00:00:02", _Main.lblRecTime.Text)
        ' Over 2.2 seconds the time label's background takes exactly two colours.
        Assert.Equal(2, lColors.Count)
        _Main.btnStop.PerformClick()
        Dim lBytes As Byte() = File.ReadAllBytes(_TempWav)
        ' Canonical WAV header fields: sample rate at byte 24, bits per sample at 34, data size at
        ' 40.
        Assert.Equal(11025, BitConverter.ToInt32(lBytes, 24))
        Assert.Equal(16, BitConverter.ToInt16(lBytes, 34))
        ' At 11025 Hz, 16-bit mono, one second is 22050 bytes, so the data size divided by it is
        ' the length: about 2.2 s plus the stop.
        Assert.InRange(BitConverter.ToInt32(lBytes, 40) / 22050.0, 2.1, 2.6)
        ' The first second is the microphone's 440 Hz tone: 880 sign changes.
        Dim lSamples = Enumerable.Range(0, 11025).Select(Function(i) BitConverter.ToInt16(lBytes, 44 + i * 2)).ToList
        ' A 440 Hz tone crosses zero twice per cycle, 880 times a second, with 20 either way
        ' allowed.
        Assert.InRange(Enumerable.Range(1, 11024).Count(Function(i) (lSamples(i - 1) < 0) <> (lSamples(i) < 0)), 860, 900)
        Assert.Equal("Pocket Recorder (*)", _Main.Text)
        Assert.True(_Main.btnPlay.Enabled And _Main.btnSave.Enabled And _Main.btnNew.Enabled And Not _Main.btnRec.Enabled)
    End Sub

    <Fact> Public Sub RecordTimerStopsTheRecording()
        _Main.chkTimerOn.Checked = True
        ' A 0-minute limit lets the timer end the recording within 1.3 s and leave ~temp.wav
        ' behind.
        _Main._RecTimerMinute = 0
        Try
            _Main.btnRec.PerformClick()
            Pump(1300)
            Assert.False(_Main.btnStop.Enabled)
            Assert.True(File.Exists(_TempWav))
        Finally
            ' Restored in Finally because the form is shared with the later tests.
            _Main.chkTimerOn.Checked = False
            _Main._RecTimerMinute = 45
        End Try
    End Sub

    <Fact> Public Sub MetronomeAccentsEveryFourthClick()
        _Main.chkMetoro.Checked = True
        _Main._Tempo = 300
        Dim lClicks As New List(Of Boolean)
        Try
            _Main.btnRec.PerformClick()
            Dim lPlayer As Media.SoundPlayer = Nothing
            ' 100 polls of 20 ms give about two seconds of recording, in which 6 to 16 clicks are
            ' expected.
            For i As Integer = 1 To 100
                ' A new player object marks a new click; it counts as accented when its bytes from
                ' ReadAndSkip(60) match those of metoro1.
                If mTempoSound.player IsNot lPlayer Then
                    lPlayer = mTempoSound.player
                    lClicks.Add(lPlayer.Stream.ReadAndSkip(60) = PocketRecorder.My.Resources.metoro1.ReadAndSkip(60))
                End If
                Pump(20)
            Next
            _Main.btnStop.PerformClick()
        Finally
            _Main.chkMetoro.Checked = False
            _Main._Tempo = 100
        End Try
        Assert.InRange(lClicks.Count, 6, 16)
        ' Mono's SoundPlayer writes 125 ms blocks: a shorter click is never heard.
        Assert.All({PocketRecorder.My.Resources.metoro, PocketRecorder.My.Resources.metoro1}, Sub(s) Assert.True(s.Length > 44 + 11025 \ 8))
        ' Clicks 0, 4, 8 and so on are accented, the rest not, so the first click is an accented
        ' one.
        Assert.Equal(Enumerable.Range(0, lClicks.Count).Select(Function(i) i Mod 4 = 0), lClicks)
    End Sub

    <Fact> Public Sub PlayPauseSeekAndStop()
        Record(3600)
        _Main.btnPlay.PerformClick()
        Assert.Equal(WMPLib.WMPPlayState.wmppsPlaying, Player.playState)
        Pump(1200)
        Assert.Equal("00:01 / 00:03", _Main.lblPlayTime.Text)
        Assert.Equal(1, _Main.ProgressBarSlim1.Value)
        ' A click 10 pixels from the right end seeks near the end of the recording.
        Click(_Main.ProgressBarSlim1.PicBackBar, _Main.ProgressBarSlim1.Width - 10, 5)
        Assert.InRange(Player.controls.currentPosition, 3, 3.3)
        _Main.btnPlay.PerformClick()
        Assert.Equal(WMPLib.WMPPlayState.wmppsPaused, Player.playState)
        CType(Member(_Main, "_Slider"), ObveTo.VerticalSlider).Value = 30
        Assert.Equal(30, Player.settings.volume)
        _Main.btnStop.PerformClick()
        Assert.Equal(WMPLib.WMPPlayState.wmppsUndefined, Player.playState)
        Assert.True(_Main.btnPlay.Enabled)
        _Main.btnPlay.PerformClick()
        ' 4.2 s outlasts the 3.6-second recording, after which the time label is cleared.
        Pump(4200)
        Assert.Equal("", _Main.lblPlayTime.Text)
    End Sub

    <Fact> Public Sub SaveAsWavAndAsMp3()
        Dim lDir As String = Path.Combine(StartupPath, "saved")
        If Directory.Exists(lDir) Then Directory.Delete(lDir, True)
        Directory.CreateDirectory(lDir)
        Record(1200)
        ' The save dialog is answered with a full path; the extension picks the format, as the MP3
        ' check below shows.
        Answering(TypeFileName(Path.Combine(lDir, "a.wav")), Sub() _Main.btnSave.PerformClick())
        Assert.True(File.Exists(Path.Combine(lDir, "a.wav")))
        Assert.False(File.Exists(_TempWav))
        Assert.Equal("Pocket Recorder", _Main.Text)
        Assert.Equal("a.wav", _Main.lblWavName.Text)
        _Main.btnNew.PerformClick()
        Record(1200)
        Answering(TypeFileName(Path.Combine(lDir, "b.mp3")), Sub() _Main.btnSave.PerformClick())
        Dim lMp3 As Byte() = File.ReadAllBytes(Path.Combine(lDir, "b.mp3"))
        ' An MP3 starts either with an ID3 tag or with a frame header, whose first byte is 0xFF.
        Assert.True(lMp3(0) = &HFF OrElse System.Text.Encoding.ASCII.GetString(lMp3, 0, 3) = "ID3")
        _Main.btnPlay.PerformClick()
        Assert.Equal(WMPLib.WMPPlayState.wmppsPlaying, Player.playState)
        Assert.InRange(Player.currentMedia.duration, 1.1, 1.5)
        _Main.btnStop.PerformClick()
    End Sub

    <Fact> Public Sub NewAsksBeforeDiscardingAndOpenLoadsAWav()
        Record(1200)
        ' Cancel keeps the recording; Answering returns the prompt's text for the check below.
        Dim lPrompt As String = Answering(Reply(DialogResult.Cancel), Sub() _Main.btnNew.PerformClick())
        Assert.Contains("録音データは保存されていません。", lPrompt)
        Assert.True(File.Exists(_TempWav))
        Answering(Reply(DialogResult.OK), Sub() _Main.btnNew.PerformClick())
        Assert.False(File.Exists(_TempWav))
        Assert.True(_Main.btnRec.Enabled)
        ' Open discards a recording, then is cancelled: the window shows that nothing is left.
        Record(1200)
        Dim lDiscardThenCancel As Action(Of Form) = Sub(f)
                                                        ' Forms with a private msgbox_text field are the
                                                        ' discard prompt and get OK; any other form, the
                                                        ' file dialog, is cancelled through its
                                                        ' CancelButton.
                                                        If f.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance) IsNot Nothing Then f.DialogResult = DialogResult.OK Else CType(f.CancelButton, Button).PerformClick()
                                                    End Sub
        ' Nested so that both forms, the prompt and then the file dialog, get answered.
        Answering(lDiscardThenCancel, Sub() Answering(lDiscardThenCancel, Sub() _Main.btnOpen.PerformClick()))
        Assert.False(File.Exists(_TempWav))
        Assert.True(_Main.btnRec.Enabled And Not _Main.btnPlay.Enabled)
        Assert.Equal("Pocket Recorder", _Main.Text)
        Answering(TypeFileName(_Mic), Sub() _Main.btnOpen.PerformClick())
        Assert.Equal("mic.wav", _Main.lblWavName.Text)
        Assert.True(_Main.btnPlay.Enabled And Not _Main.btnSave.Enabled)
        ' An opened file that has since gone: Play and the MIDI view say so, and the program goes on.
        Dim lGone As String = Path.Combine(StartupPath, "gone.wav")
        For Each lButton As ToolStripButton In {_Main.btnPlay, _Main.btnMidiViewer}
            ' Each pass opens a fresh copy, then deletes it before the button is pressed.
            File.Copy(_Mic, lGone, True)
            Answering(TypeFileName(lGone), Sub() _Main.btnOpen.PerformClick())
            File.Delete(lGone)
            Dim lSeen As String = Answering(Reply(DialogResult.OK), Sub() lButton.PerformClick())
            ' Play reports the missing file in a message, while the MIDI view shows none; in both
            ' cases Play keeps its idle caption.
            If lButton Is _Main.btnPlay Then Assert.Contains("が存在しません", lSeen) Else Assert.Null(lSeen)
            Assert.Equal("再生", _Main.btnPlay.Text)
            If _Main.btnStop.Enabled Then _Main.btnStop.PerformClick()
        Next
    End Sub

    <Fact> Public Sub SettingsAreKeptInTheConfig()
        Dim lInit As InitTab = CType(Member(_Main, "_InitTab"), InitTab)
        _Main._Tempo = 30
        _Main.btnInit.ShowDropDown()
        Assert.Equal(30, lInit.txtTempo.Value)
        Click(lInit.picTempo, 2, 2)
        lInit.txtTempo.Value = 100
        lInit.opt22050hz.Checked = True
        lInit.txtFF_RR_Sec.Value = 5
        lInit.btnOK.PerformClick()
        ' A fresh XmlIni reads back what OK wrote to the file.
        Dim lConf As New JalvaNex.Xml.XmlIni With {.XmlPath = Path.Combine(StartupPath, "PocketRecorder.Conf")}
        Assert.Equal("22050", lConf.ReadXml("conf", "Hz"))
        Assert.Equal("5", lConf.ReadXml("conf", "FF_RR_Sec"))
        Assert.Equal(22050, _Main._Hz)
        _Main.btnInit.ShowDropDown()
        ' Writes back the start values, 11025 Hz and 3 s, that the start test expects.
        lInit.opt11025hz.Checked = True
        lInit.txtFF_RR_Sec.Value = 3
        lInit.btnOK.PerformClick()
        Assert.Equal("11025", New JalvaNex.Xml.XmlIni With {.XmlPath = lConf.XmlPath}.ReadXml("conf", "Hz"))
    End Sub

    <Fact> Public Sub ConvertToMidiShowsTheNotesInMidiView()
        ' 3.2 s takes in both tones of mic.wav.
        Record(3200)
        Dim lView As MidiViewer.MidiView = Nothing
        Answering(Sub(f)
                      ' The form is caught and closed so the test can go on, and its type proves
                      ' the MIDI view opened.
                      lView = CType(f, MidiViewer.MidiView)
                      f.Close()
                  End Sub, Sub() _Main.btnMidiViewer.PerformClick())
        Assert.NotNull(lView)
        ' 69 and 64 are the MIDI numbers of 440 Hz and about 329.6 Hz, read from the ~temp.mid
        ' written next to ~temp.wav.
        Assert.Equal(New Integer() {69, 64}, MidiNotes(Path.Combine(StartupPath, "~temp.mid")))
        Assert.True(_Main.btnMidiViewer.Enabled)
    End Sub

    <Fact> Public Sub HotkeysPlayPauseSeekAndChangeSpeed()
        Dim lKey = Sub(pKeys As String)
                       ' xdotool sends real key presses to the X display, and the pause gives the
                       ' program time to act on them.
                       Process.Start("xdotool", "key " & pKeys).WaitForExit()
                       Pump(400)
                   End Sub
        ' While recording, the play hotkey leaves the recording alone.
        _Main.btnRec.PerformClick()
        Assert.Null(Answering(Reply(DialogResult.OK), Sub() lKey("shift+F8")))
        Assert.Equal("Recording...", _Main.lblWavName.Text)
        Pump(2100)
        _Main.btnStop.PerformClick()
        lKey("shift+F8")
        Assert.Equal(WMPLib.WMPPlayState.wmppsPlaying, Player.playState)
        ' The program sees the modifier let go, so later typing is not shifted.
        Assert.Equal(Keys.None, Control.ModifierKeys)
        ' Ctrl+F9 raises the rate to 1.1; the title shows it only after a further pause.
        lKey("ctrl+F9")
        Assert.Equal(1.1, Player.settings.rate, 3)
        Pump(500)
        Assert.EndsWith(" [x1.1]", _Main.Text)
        lKey("shift+F8")
        Assert.Equal(WMPLib.WMPPlayState.wmppsPaused, Player.playState)
        lKey("ctrl+F7")
        Assert.Equal(1.0, Player.settings.rate, 3)
        ' Shift+F9 seeks to the end, and Shift+F7 below to the start.
        lKey("shift+F9")
        Assert.Equal(Player.currentMedia.duration, Player.controls.currentPosition, 3)
        Player.controls.currentPosition = 2
        lKey("shift+F7")
        Assert.Equal(0, Player.controls.currentPosition)
        _Main.btnStop.PerformClick()
    End Sub

    <Fact> Public Sub AboutShowsTheProgram()
        Dim lSeen As String = Answering(Sub(f) f.Close(), Sub() _Main.バージョン情報ToolStripMenuItem.PerformClick())
        ' The text Answering reports must show a version number and then OK.
        Assert.Matches("Version [0-9.]+\|OK", lSeen)
    End Sub

    <Fact> Public Sub ASecondCopyLeavesTheFirstCopysRecording()
        ' Two separate processes; 5 s lets the first start before the temp file appears, so its
        ' start-up cleanup cannot remove it.
        Dim lFirst As Process = Process.Start("mono", Path.Combine(StartupPath, "PocketRecorder.exe"))
        Threading.Thread.Sleep(5000)
        File.WriteAllText(_TempWav, "the first copy's recording")
        Dim lSecond As Process = Process.Start("mono", Path.Combine(StartupPath, "PocketRecorder.exe"))
        Try
            Threading.Thread.Sleep(5000)
            Assert.True(File.Exists(_TempWav))
        Finally
            lSecond.Kill()
            lFirst.Kill()
        End Try
    End Sub

    <Fact> Public Sub CloseSavesTheConfigAsksAndDeletesTempFiles()
        Record(1200)
        Answering(Reply(DialogResult.Cancel), Sub() _Main.Close())
        File.Delete(Path.Combine(StartupPath, "kept.wav"))
        Answering(TypeFileName(Path.Combine(StartupPath, "kept.wav")), Sub() _Main.btnSave.PerformClick())
        Assert.True(File.Exists(Path.Combine(StartupPath, "kept.wav")))
        _Main.btnNew.PerformClick()
        Record(1200)
        ' The window position is saved in the config on close and read back below.
        _Main.Left = 40
        Dim lPrompt As String = Answering(Reply(DialogResult.OK), Sub() _Main.Close())
        Assert.Contains("データを破棄して終了しても良いですか？", lPrompt)
        Assert.True(_Main.IsDisposed)
        Assert.False(File.Exists(_TempWav))
        Assert.Equal("40", New JalvaNex.Xml.XmlIni With {.XmlPath = Path.Combine(StartupPath, "PocketRecorder.Conf")}.ReadXml("conf", "Left"))
    End Sub
End Class
