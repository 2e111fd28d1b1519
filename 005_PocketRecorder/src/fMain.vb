' A single form records audio to a temporary WAV file, plays it or an opened WAV back through a
' Windows Media Player COM object, saves it, and turns it into MIDI for a viewer window. Four
' pieces of state decide which toolbar buttons each state method enables: _bRecording, _bSave,
' _CreateMid and _SelectWavePath. Load must run in order: the duplicate-instance check, hotkey
' registration, LoadConfig (which creates _Conf), player creation, temp cleanup and then
' IdleState. Closing runs the reverse steps. Global hotkeys arrive through WndProc and drive
' seeking, speed and clipboard bookmarks. Timers count recording seconds, blink the label, update
' playback progress and tick the metronome.
Imports System
Imports System.IO
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports WMPLib

Partial Public Class fMain

    ''' <summary>
    ''' Tempo control hosted in the metronome drop-down; its ValueChanged handler copies the value
    ''' into _Tempo and writes it to the config.
    ''' </summary>
    Dim WithEvents _MetoroTempo As New MetoroTempo

    '設定ボリュームスライダ
    Dim WithEvents _Slider As New ObveTo.VerticalSlider

    '初期設定タブ
    Dim WithEvents _InitTab As New InitTab

    '録音タイマーStopコントロール
    Dim WithEvents _RecTimerStop As New RecTimerStop

    '音楽を作る変換クラス
    WithEvents HummingMidi As HummingMidi.HummingMidi

    ''' <summary>
    ''' Created in Load; Start is called from btnRec_Click, and Stop from the stop button, the
    ''' auto-stop timer and FormClosing.
    ''' </summary>
    Dim _MciRecorder As MciRecorder
    Private Const _APP_NAME As String = "Pocket Recorder"
    ''' <summary>
    ''' Set by RecordingState and cleared by IdleState and PlayState; the stop button and
    ''' FormClosing use it to choose between stopping the recorder and stopping playback.
    ''' </summary>
    Dim _bRecording As Boolean

    ''' <summary>
    ''' False from the moment a recording starts until it is saved or discarded; close, New and Open
    ''' prompt before discarding while it is False, and the title shows " (*)".
    ''' </summary>
    Dim _bSave As Boolean = True

    ''' <summary>
    ''' True after a successful conversion, so the MIDI viewer button can skip converting again;
    ''' cleared by a new recording, New and Open.
    ''' </summary>
    Public _CreateMid As Boolean = False
    ''' <summary>
    ''' These are defaults that LoadConfig overwrites. _Hz, _Ch and _Bits are handed to the recorder
    ''' at the start of each recording.
    ''' </summary>
    Public _Hz As Integer = 11025
    Public _Ch As Integer = 1
    Public _Bits As Integer = 16
    Public _Tempo As Integer = 100
    ''' <summary>
    ''' When chkTimerOn is checked, TimerRec stops the recording this many minutes after
    ''' _RecStartTime.
    ''' </summary>
    Public _RecTimerMinute As Integer = 45
    Public _KeyCC As Boolean = False
    ''' <summary>
    ''' _PowerLimit, _MaxiMidiNum and _MiniMidiNum go to both the converter and the viewer, and are
    ''' read back after the viewer closes.
    ''' </summary>
    Public _PowerLimit As Short = 200
    Public _MaxiMidiNum As Integer = 127
    Public _MiniMidiNum As Integer = 13
    ''' <summary>
    ''' Seconds skipped by the rewind and fast-forward hotkeys, multiplied by _Speed.
    ''' </summary>
    Public _FF_RR_Sec As Short = 3

    'デバック用
    Public DebugDataTempMidi As Boolean = False

    'xml
    Dim _Conf As JalvaNex.Xml.XmlIni

    '文字列操作
    Dim _Str As New JalvaNex.StringCus

    ''' <summary>
    ''' The temp paths are appended to Application.StartupPath, which is why they begin with a
    ''' backslash. The temp WAV is both the recording target and the unsaved working copy.
    ''' </summary>
    Dim _NoTitleString As String = "No Title"
    Dim _TempWavePath As String = "\~temp.wav"
    Dim _TempMidiPath As String = "\~temp.mid"

    ''' <summary>
    ''' Empty means the session works on the temp recording; otherwise it holds the opened or saved
    ''' file, which playback, conversion and the name label then use.
    ''' </summary>
    Dim _SelectWavePath As String = ""

    ''' <summary>
    ''' _RecSec is advanced by TimerRec only for the on-screen clock. The auto-stop check uses
    ''' _RecStartTime against the wall clock instead.
    ''' </summary>
    Dim _RecSec As Integer = 0
    Dim _RecStartTime As DateTime

    ''' <summary>
    ''' Window position read by LoadConfig and written back by WriteConfig; a negative value means
    ''' the window is centred in the working area.
    ''' </summary>
    Dim _Top As Integer
    Dim _Left As Integer

    '再生中のMediaPlayer
    Dim _mediaPlayer As WMPLib.WindowsMediaPlayer

    ''' <summary>
    ''' Playback rate, kept between 0.5 and 2.0 and changed in 0.1 steps by hotkeys; it also scales
    ''' the skip distance and appears in the title bar.
    ''' </summary>
    Dim _Speed As Single = 1.0F

    'メトロノーム
    Dim _IntervalTempo As Integer
    ''' <summary>
    ''' Beat counter for TimerTemp; counts that are multiples of 4 play the accented sound.
    ''' </summary>
    Dim _MetoroPlaying As Boolean = False
    Dim _MetoroCnt As Integer = 0

    '録音状態
    Public Sub RecordingState()
        ' Every button except Stop is disabled, so nothing else can touch the temp WAV while the
        ' recorder writes to it.
        _bRecording = True
        btnPlay.Enabled = False
        btnSave.Enabled = False
        btnStop.Enabled = True
        btnRec.Enabled = False
        btnNew.Enabled = False
        btnOpen.Enabled = False
        btnMetoro.Enabled = False
        btnMidiViewer.Enabled = False
        btnInit.Enabled = False

        lblRecTime.Text = "00:00:00"
        lblWavName.Text = "Recording..."
        lblWavName.ForeColor = Color.Red

        lblRecTime.Visible = True
        lblRecTime.BringToFront()
        ' Red background and white text; TimerRecState then toggles the background to make the
        ' label blink.
        lblRecTime.BackColor = Color.Red
        lblRecTime.ForeColor = Color.White
    End Sub

    '待機中状態
    Public Sub IdleState()
        _bRecording = False

        btnPlay.Image = My.Resources.Play1
        ' When there is audio, either the temp recording or an existing selected file, Play and
        ' the viewer are enabled and Rec is disabled. A new recording therefore cannot overwrite
        ' the temp WAV until New clears it.
        If (ExistTempWav()) OrElse (System.IO.File.Exists(_SelectWavePath)) Then
            btnPlay.Enabled = True
            btnRec.Enabled = False
            btnMidiViewer.Enabled = True
        Else
            btnPlay.Enabled = False
            btnRec.Enabled = True
            btnMidiViewer.Enabled = False
        End If
        ' New is enabled exactly when Rec is disabled, that is, when there is audio that New would
        ' discard.
        btnNew.Enabled = Not btnRec.Enabled
        ' Save depends only on the temp WAV, so an opened file, or a recording already saved (and
        ' its temp deleted), leaves Save disabled.
        btnSave.Enabled = ExistTempWav()
        btnStop.Enabled = False
        btnOpen.Enabled = True
        btnMetoro.Enabled = True
        btnInit.Enabled = True

        lblRecTime.Visible = False
        lblPlayTime.BringToFront()
        lblPlayTime.Text = ""

        If _SelectWavePath = "" Then
            lblWavName.Text = _NoTitleString
        Else
            lblWavName.Text = New System.IO.FileInfo(_SelectWavePath).Name
        End If
        lblWavName.ForeColor = Color.White

        If _bSave = False Then
            Me.Text = _APP_NAME & " (*)"
        Else
            Me.Text = _APP_NAME
        End If

        ' Resets the progress bar that playback or conversion may have filled.
        ProgressBarSlim1.Value = 0
        ProgressBarSlim1.StateMove = ObveTo.ProgressBarSlim.eStateMove.DownToUp
    End Sub

    'Midi作成モード
    Public Sub MidiCreateState()
        ' Disables the buttons during conversion; btnInit is not touched. CreateToMidi calls
        ' IdleState afterwards to restore them.
        btnNew.Enabled = False
        btnOpen.Enabled = False
        btnSave.Enabled = False
        btnPlay.Enabled = False
        btnStop.Enabled = False
        btnRec.Enabled = False
        btnMidiViewer.Enabled = False
        btnMetoro.Enabled = False
    End Sub

    '再生状態
    Public Sub PlayState()
        lblPlayTime.BringToFront()
        _bRecording = False

        If _mediaPlayer Is Nothing = False Then
            ' Play stays enabled during playback because the same button pauses and resumes.
            btnStop.Enabled = False
            btnPlay.Enabled = True

            ' This waits, pumping messages, until the player reports Playing or Paused, so the
            ' button shows the state actually reached. Stopped or Undefined (nothing could be
            ' played, or it has already ended) also ends the wait, showing Play.
            Do
                If _mediaPlayer.playState = WMPLib.WMPPlayState.wmppsPlaying Then
                    btnPlay.Image = My.Resources.Pause
                    btnPlay.Text = "一時停止"
                    Exit Do
                ElseIf _mediaPlayer.playState = WMPLib.WMPPlayState.wmppsPaused Or _mediaPlayer.playState = WMPLib.WMPPlayState.wmppsStopped Or _mediaPlayer.playState = WMPLib.WMPPlayState.wmppsUndefined Then
                    btnPlay.Image = My.Resources.Play1
                    btnPlay.Text = "再生"
                    Exit Do
                End If
                Application.DoEvents()
            Loop While True
        End If

        ' Stop is enabled for playback, and actions that would change the loaded file are
        ' disabled; btnInit stays usable.
        btnStop.Enabled = True
        btnSave.Enabled = False
        btnRec.Enabled = False
        btnNew.Enabled = False
        btnOpen.Enabled = False
        btnMetoro.Enabled = False
        btnMidiViewer.Enabled = False
        btnInit.Enabled = True

        If _SelectWavePath = "" Then
            lblWavName.Text = _NoTitleString
        Else
            lblWavName.Text = New System.IO.FileInfo(_SelectWavePath).Name
        End If

        If _bSave = False Then
            Me.Text = _APP_NAME & " (*)"
        Else
            Me.Text = _APP_NAME
        End If
    End Sub

    ''' <summary>
    ''' The unsaved-data prompt comes first, so a cancelled close keeps the hotkeys and the config
    ''' (which WriteConfig releases).
    ''' </summary>
    Private Sub fMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If _bSave = False Then
            Dim sMstr As String = "録音データは保存されていません。" & vbCrLf & "データを破棄して終了しても良いですか？"
            If MsgBox(sMstr, MsgBoxStyle.Question Or MsgBoxStyle.OkCancel) = MsgBoxResult.Cancel Then
                e.Cancel = True
                Exit Sub
            End If
        End If

        'ホットキーの解除
        mHotKeys.CloseHotKeys(Me)

        '設定を保存
        WriteConfig()

        ' The recorder is stopped before the temp files are deleted below, so it no longer writes
        ' to the temp WAV.
        If _bRecording = True Then
            _MciRecorder.Stop()
            TimerRec.Stop()
            TimerRecState.Stop()
        End If

        If _MciRecorder Is Nothing = False Then
            _MciRecorder = Nothing
        End If

        If _mediaPlayer Is Nothing = False Then
            _mediaPlayer.close()
            _mediaPlayer = Nothing
        End If

        '残っているTempファイルの削除
        DelTempFile()
        ' The temp MIDI file is kept when the debug flag is set, so it can be inspected after
        ' exit.
        If DebugDataTempMidi = False Then DelTempFile(True)
    End Sub

    Public Sub WriteConfig()
        ' A negative position is replaced by a centred one. For example, a working-area height of
        ' 1040 and a form height of 300 give Top = 370.
        If Me.Top < 0 Then
            _Top = (My.Computer.Screen.WorkingArea.Height - Me.Height) / 2
        Else
            _Top = Me.Top
        End If

        If Me.Left < 0 Then
            _Left = (My.Computer.Screen.WorkingArea.Width - Me.Width) / 2
        Else
            _Left = Me.Left
        End If


        '設定を保存
        With _Conf
            .WrtXml("PRec", "conf", "Top", CStr(_Top))
            .WrtXml("PRec", "conf", "Left", CStr(_Left))
            ' Saves the current player volume, which Load feeds back into the slider next time.
            .WrtXml("PRec", "conf", "PlayVolume", CStr(_mediaPlayer.settings.volume))
        End With
        ' The config object is released here, which is why FormClosing calls this only after the
        ' cancel prompt.
        _Conf = Nothing
    End Sub

    '他のプロセスからのMessageを取得する
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        '他プロセスからのMessage取得
        MyBase.WndProc(m)
        ' WParam carries the id of the hotkey that fired, so each Case must match an id registered
        ' through mHotKeys.
        If m.Msg = mHotKeys.WM_HOTKEY Then
            ' Each case below except play/pause checks CheckPlayerState first, so seeking, speed
            ' and bookmarks act only on a playing or paused file.
            Select Case m.WParam
                Case mHotKeys.hotkeyID_PS
                    ' Play/pause reuses the button handler, but only when the button is enabled,
                    ' so the hotkey follows the same rules as the toolbar.
                    If btnPlay.Enabled Then btnPlay_Click(Me, Nothing)
                Case mHotKeys.hotkeyID_RR
                    If CheckPlayerState() = True Then
                        ' The Double position is rounded into an Integer. For example, 10.7 s
                        ' becomes 11; with 3 s at speed 1.5 the result is 11 − 4.5 = 6.5, stored
                        ' as 6, and never below 0.
                        Dim Playtime As Integer = _mediaPlayer.controls.currentPosition
                        Playtime = Playtime - (_FF_RR_Sec * _Speed)
                        If Playtime <= 0 Then Playtime = 0
                        _mediaPlayer.controls.currentPosition = Playtime
                    End If
                Case mHotKeys.hotkeyID_FF
                    If CheckPlayerState() = True Then
                        Dim Playtime As Integer = _mediaPlayer.controls.currentPosition
                        Playtime = Playtime + (_FF_RR_Sec * _Speed)
                        ' Fast-forward is clamped to the media duration so the position cannot
                        ' pass the end.
                        If Playtime >= _mediaPlayer.currentMedia.duration Then Playtime = _mediaPlayer.currentMedia.duration
                        _mediaPlayer.controls.currentPosition = Playtime
                    End If
                Case mHotKeys.hotkeyID_RX
                    If CheckPlayerState() = True Then
                        ' Each press lowers the rate by 0.1 and stops at 0.5; the new rate is
                        ' applied to the player immediately.
                        _Speed = _Speed - 0.1
                        If _Speed <= 0.5 Then _Speed = 0.5
                        _mediaPlayer.settings.rate = _Speed
                    End If
                Case mHotKeys.hotkeyID_FX
                    If CheckPlayerState() = True Then
                        _Speed = _Speed + 0.1
                        If _Speed >= 2.0 Then _Speed = 2.0
                        _mediaPlayer.settings.rate = _Speed
                    End If
                Case mHotKeys.hotkeyID_CP
                    If CheckPlayerState() = True Then
                        ' Copies the position with one decimal, e.g. 12.34 s becomes "12.3". The
                        ' paste hotkey below jumps back to such a value.
                        Dim Playtime As Double = _mediaPlayer.controls.currentPosition
                        Clipboard.SetText(Playtime.ToString("#0.0"))
                    End If
                Case mHotKeys.hotkeyID_PA
                    If CheckPlayerState() = True Then
                        Dim Playtime = Clipboard.GetText()
                        ' Clipboard text that is not numeric is ignored, so arbitrary copied text
                        ' does not move the player.
                        If IsNumeric(Playtime) Then
                            _mediaPlayer.controls.currentPosition = Playtime
                        End If
                    End If
            End Select
        End If
    End Sub

    Public Function CheckPlayerState() As Boolean
        ' True only when the position is past 0 and the player is Playing or Paused; at position 0
        ' the hotkeys that depend on it do nothing.
        If _mediaPlayer.controls.currentPosition > 0 AndAlso _mediaPlayer Is Nothing = False Then
            If _mediaPlayer.playState = WMPLib.WMPPlayState.wmppsPlaying OrElse _mediaPlayer.playState = WMPLib.WMPPlayState.wmppsPaused Then
                Return True
            End If
        End If
        Return False
    End Function


    Private Sub fMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            '二重起動ならば終了
            If ChkMyProcessExist() = True Then
                ' The window is hidden before the message, and End terminates the process, so the
                ' second copy never reaches the rest of Load.
                Me.Hide()
                MsgBox("既に起動しています。", MsgBoxStyle.Critical)
                End
            End If

            '別スレッドからのコントロールアクセスを許可する
            Control.CheckForIllegalCrossThreadCalls = False

            'HotKeyの設定
            mHotKeys.LoadHotKeys(Me)


            '設定の読み込み
            LoadConfig()

            ' A fresh start has nothing unsaved, so no discard prompt appears until a recording is
            ' made.
            _bSave = True

            '再生の準備
            _mediaPlayer = New WMPLib.WindowsMediaPlayerClass
            With _mediaPlayer
                .settings.autoStart = False
            End With

            '残っているTempファイルを削除
            DelTempFile()
            DelTempFile(True)

            'Pocket Recorder待機状態
            _MciRecorder = New MciRecorder
            IdleState()

            'スライダの読み込み
            '再生ボリュームコントロール
            Dim volumeHost As ToolStripControlHost = New ToolStripControlHost(_Slider)
            volumeHost.Margin = New System.Windows.Forms.Padding(0)
            btnVolumePlay.DropDown.Items.Add(volumeHost)
            btnVolumePlay.DropDown.AutoSize = True

            'メトロノームテンポコントロール
            Dim metoroTempoHost As ToolStripControlHost = New ToolStripControlHost(_MetoroTempo)
            btnMetoro.DropDown.Items.Add(metoroTempoHost)
            btnMetoro.DropDown.AutoSize = True

            '初期設定用UserConの読み込み
            _InitTab.ParentControl = btnInit
            ' The settings tab gets the same config object that this form reads and writes.
            _InitTab._Conf = _Conf
            Dim initTabHost As ToolStripControlHost = New ToolStripControlHost(_InitTab)
            btnInit.DropDown.Items.Add(initTabHost)
            btnInit.DropDown.AutoSize = True

            ' The stored volume is read after LoadConfig has created _Conf, and it is pushed to
            ' the player.
            _Slider.Value = _Conf.ReadXml("conf", "PlayVolume")
            _mediaPlayer.settings.volume = _Slider.Value

            Dim recTimerHost As ToolStripControlHost = New ToolStripControlHost(_RecTimerStop)
            btnTimer.DropDown.Items.Add(recTimerHost)

        Catch ex As Exception
            ' Any failure in setup is shown with the handler name as title, and the form still
            ' opens.
            MsgBox(ex.Message, MsgBoxStyle.Critical, "fMain_Load")
        End Try
    End Sub

    '設定を読み込む
    Public Sub LoadConfig()
        ' The config file sits beside the executable. Each ReadXml result is converted implicitly
        ' to the field's type (Integer, Short or Boolean).
        _Conf = New JalvaNex.Xml.XmlIni
        With _Conf
            .XmlPath = Application.StartupPath & "\PocketRecorder.Conf"
            _Top = .ReadXml("conf", "Top")
            _Left = .ReadXml("conf", "Left")

            ' A negative stored coordinate (as WriteConfig never writes for a visible, on-screen
            ' window) centres the form; otherwise the saved position is restored.
            If _Top < 0 Then
                Me.Top = (My.Computer.Screen.WorkingArea.Height - Me.Height) / 2
            Else
                Me.Top = _Top
            End If

            If _Left < 0 Then
                Me.Left = (My.Computer.Screen.WorkingArea.Width - Me.Width) / 2
            Else
                Me.Left = _Left
            End If

            _Hz = .ReadXml("conf", "Hz")
            _Ch = .ReadXml("conf", "Ch")
            _Bits = .ReadXml("conf", "Bits")
            _Tempo = .ReadXml("conf", "Tempo")
            _RecTimerMinute = .ReadXml("conf", "RecTimerMinute")
            _KeyCC = .ReadXml("conf", "KeyCC")
            _PowerLimit = .ReadXml("conf", "PowerLimit")
            _MaxiMidiNum = .ReadXml("conf", "MaxiMidiNum")
            _MiniMidiNum = .ReadXml("conf", "MiniMidiNum")
            _FF_RR_Sec = .ReadXml("conf", "FF_RR_Sec")
        End With
    End Sub

    Public Function ChkMyProcessExist() As Boolean
        Dim myProcesses() As Process
        ' Looks for other instances by process name.
        myProcesses = Process.GetProcessesByName("PocketRecorder")
        ' Under Mono another copy is named "mono-sgen", with PocketRecorder.exe on its command line.
        myProcesses = myProcesses.Concat(Process.GetProcessesByName("mono-sgen").Where(Function(p) File.ReadAllText("/proc/" & p.Id & "/cmdline").Contains("PocketRecorder.exe"))).ToArray
        ' The list includes this process, so more than one match means another copy is running.
        If myProcesses.Length > 1 Then
            Return True
        End If
        Return False

    End Function

    '録音開始
    Private Sub btnRec_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRec.Click
        ' A new recording becomes the working file, so playback, saving and conversion switch back
        ' to the temp WAV.
        _SelectWavePath = ""
        With _MciRecorder
            .SampleRate = _Hz
            .BitperSample = _Bits
            .Channels = _Ch
            ' The recorder writes to the temp WAV path, replacing any earlier temp recording.
            .PathWaveFile = Application.StartupPath + _TempWavePath
            .Start()
        End With

        ' _RecSec drives the displayed clock; _RecStartTime drives the auto-stop check.
        _RecSec = 0                 '秒数クリア
        _RecStartTime = Now         '録音開始時間

        TimerRec.Start()
        TimerRecState.Start()
        ' Marks the session unsaved and forces a fresh conversion for the new audio.
        _bSave = False
        _CreateMid = False

        RecordingState()

        If chkMetoro.Checked = True Then
            'メトロノームを開始する
            _MetoroCnt = 0
            ' The first beat sounds immediately with the accented sound and counts as beat 0;
            ' TimerTemp then continues from 1.
            mTempoSound.PlaySound(My.Resources.metoro1)
            _MetoroCnt += 1

            ' Converts beats per minute into a timer interval. For example, tempo 100 gives 60 /
            ' 100 × 1000 = 600 ms between beats.
            _IntervalTempo = (60 / Val(_Tempo)) * 1000 'Millisecond
            TimerTemp.Interval = _IntervalTempo
            TimerTemp.Start()
        End If
    End Sub

    '停止
    Private Sub btnStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStop.Click
        btnStop.Enabled = False

        ' While recording, the recorder and all three recording timers are stopped. Otherwise
        ' playback is stopped only if the player is Playing or Paused.
        If _bRecording = True Then
            _MciRecorder.Stop()
            TimerRec.Stop()
            TimerRecState.Stop()
            TimerTemp.Stop()
        Else
            If _mediaPlayer Is Nothing = False Then
                If _mediaPlayer.playState = WMPLib.WMPPlayState.wmppsPlaying Or _
                    _mediaPlayer.playState = WMPLib.WMPPlayState.wmppsPaused Then
                    StopSound()
                End If
            End If
        End If
        btnStop.Enabled = True

        ' IdleState recomputes the buttons from whatever file now exists.
        IdleState()
    End Sub

    '再生
    Private Sub btnPlay_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPlay.Click
        ' One button serves three cases. Ready, Stopped or Undefined loads and plays the selected
        ' file, or the temp recording when none is selected. Paused resumes, and Playing pauses.
        If _mediaPlayer.playState = WMPLib.WMPPlayState.wmppsReady Or
           _mediaPlayer.playState = WMPLib.WMPPlayState.wmppsStopped Or
           _mediaPlayer.playState = WMPLib.WMPPlayState.wmppsUndefined Then
            Dim sMediaFile As String = ""
            If _SelectWavePath <> "" Then
                sMediaFile = _SelectWavePath
            Else
                sMediaFile = Application.StartupPath + _TempWavePath
            End If
            If System.IO.File.Exists(sMediaFile) Then
                PlaySound(sMediaFile)
            Else
                MsgBox(sMediaFile & "　が存在しません。", MsgBoxStyle.Critical)
            End If
        Else
            If _mediaPlayer.playState = WMPLib.WMPPlayState.wmppsPaused Then
                PlaySound("", True)
            ElseIf _mediaPlayer.playState = WMPLib.WMPPlayState.wmppsPlaying Then
                PauseSound()
            End If
        End If
        ' PlayState then waits for the player's real state to pick the button's image and text.
        PlayState()
    End Sub

    '新規
    Private Sub btnNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNew.Click
        ' Disabled while the prompt is open so the handler cannot run twice; it is re-enabled on
        ' both exits.
        btnNew.Enabled = False
        If _bSave = False Then
            Dim sMstr As String = "録音データは保存されていません。" & vbCrLf & "データを破棄しても良いですか？"
            If MsgBox(sMstr, MsgBoxStyle.Question Or MsgBoxStyle.OkCancel) = MsgBoxResult.Cancel Then
                btnNew.Enabled = True
                Exit Sub
            End If
        End If

        ' Discarding deletes both temp files and clears the selection, returning to the empty
        ' state where only Rec and Open are enabled.
        _bSave = True
        _CreateMid = False
        DelTempFile()
        DelTempFile(True)
        _SelectWavePath = ""
        btnNew.Enabled = True
        IdleState()
    End Sub

    '保存
    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        If ExistTempWav() = False Then Exit Sub

        Me.Cursor = Cursors.WaitCursor
        ' Cleared before the dialog, so cancelling leaves the session on the temp recording, shown
        ' as No Title.
        _SelectWavePath = ""
        With SaveFileDialog1
            .FileName = ""

            ' Opens in the last folder used for saving or opening, or in the user's Music folder
            ' when that folder no longer exists.
            Dim sDir As String = _Conf.ReadXml("conf", "SaveFolder")
            If System.IO.Directory.Exists(sDir) = True Then
                .InitialDirectory = sDir
            Else
                .InitialDirectory = System.Environment.GetFolderPath(System.Environment.SpecialFolder.MyMusic)
            End If
            .Filter = "Wave files (*.wav)|*.wav"

            If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                _SelectWavePath = .FileName
                ' The chosen extension decides the format: ".mp3" runs an external encoder, ".wav"
                ' copies the temp file, and anything else only shows a message.
                Dim sExt As String = New FileInfo(.FileName).Extension
                If sExt = ".mp3" Then
                    Dim sWaveFile As String = Application.StartupPath + _TempWavePath
                    ' Runs the encoder from the application folder with both paths quoted. Shell
                    ' waits for it (True) with its window hidden, so the existence check below
                    ' sees the finished result.
                    Dim sCommand As String = Application.StartupPath & "\lame -h """ & sWaveFile & """ """ & .FileName & """"
                    Shell(sCommand, AppWinStyle.Hide, True)
                    If System.IO.File.Exists(.FileName) = False Then
                        ' When no MP3 was produced, the recording is still kept as a WAV with the
                        ' same name and a .wav extension.
                        Dim sNewFile As String = .FileName.Replace(".mp3", ".wav")
                        System.IO.File.Copy(Application.StartupPath + _TempWavePath, sNewFile, True)
                        MsgBox("MP3の保存に失敗した為、Wave形式で保存しました。", MsgBoxStyle.Critical)
                    End If
                    ' The temp WAV is deleted once its content is saved, which makes IdleState
                    ' disable Save.
                    DelTempFile()
                    _bSave = True
                ElseIf sExt = ".wav" Then
                    System.IO.File.Copy(Application.StartupPath + _TempWavePath, .FileName, True)
                    DelTempFile()
                    _bSave = True
                Else
                    MsgBox("System Error!! Extension is Bat")
                End If

                ' Remembers the folder for the next Save or Open dialog.
                _Conf.WrtXml("PRec", "conf", "SaveFolder", New FileInfo(.FileName).DirectoryName)
            End If
        End With
        Me.Cursor = Cursors.Default
        IdleState()
    End Sub

    '開く
    Private Sub btnOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOpen.Click
        ' Unsaved audio is confirmed before anything is deleted.
        If _bSave = False Then
            Dim sMstr As String = "録音データは保存されていません。" & vbCrLf & "データを破棄しても良いですか？"
            If MsgBox(sMstr, MsgBoxStyle.Question Or MsgBoxStyle.OkCancel) = MsgBoxResult.Cancel Then
                Exit Sub
            End If
        End If

        ' The temp files are deleted and the session marked saved before the dialog, even if the
        ' dialog is then cancelled.
        DelTempFile()
        DelTempFile(True)
        _bSave = True
        _CreateMid = False
        With OpenFileDialog1
            .FileName = ""

            Dim sDir As String = _Conf.ReadXml("conf", "SaveFolder")
            If System.IO.Directory.Exists(sDir) = True Then
                .InitialDirectory = sDir
            Else
                .InitialDirectory = System.Environment.GetFolderPath(System.Environment.SpecialFolder.MyMusic)
            End If
            .Filter = "Wav files (*.wav)|*.wav"

            If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                ' The opened file becomes the working file; IdleState then enables Play and the
                ' viewer and shows its name.
                _SelectWavePath = .FileName
                IdleState()
                _Conf.WrtXml("PRec", "conf", "SaveFolder", New FileInfo(.FileName).DirectoryName)
            Else
                IdleState()
            End If
        End With
    End Sub

    '録音秒数のカウントアップ
    Private Sub TimerRec_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerRec.Tick
        ' Each tick adds one second to the display. For example, 3725 becomes 1 h, rest 125, then
        ' 2 min 5 s, shown as "01:02:05".
        _RecSec += 1
        Dim iHour As Short = 0
        Dim iMinute As Short = 0
        Dim iRest As Short
        Dim iSecond As Short = 0
        If _RecSec >= 3600 Then
            iHour = _RecSec \ 3600
            iRest = _RecSec Mod 3600
        Else
            iRest = _RecSec
        End If

        If iRest >= 60 Then
            iMinute = iRest \ 60
            iSecond = iRest Mod 60
        Else
            iMinute = 0
            iSecond = iRest
        End If

        lblRecTime.Text = Format(iHour, "00") & ":" & Format(iMinute, "00") & ":" & Format(iSecond, "00")

        If chkTimerOn.Checked = True Then
            '録音終了
            If DateAdd(DateInterval.Minute, _RecTimerMinute, _RecStartTime) <= Now Then
                _MciRecorder.Stop()
                TimerRec.Stop()
                TimerRecState.Stop()
                TimerTemp.Stop()
                IdleState()
            End If
        End If
    End Sub

    '一時ファイルの削除
    Public Function DelTempFile(Optional pMid As Boolean = False) As Boolean
        ' pMid selects the file: False deletes the temp WAV and True the temp MIDI. A missing file
        ' counts as success; a failed delete shows a message and returns False.
        Dim Result As Boolean
        Try
            If pMid = False Then
                If System.IO.File.Exists(Application.StartupPath & _TempWavePath) Then
                    System.IO.File.Delete(Application.StartupPath & _TempWavePath)
                End If
            Else
                If System.IO.File.Exists(Application.StartupPath & _TempMidiPath) Then
                    System.IO.File.Delete(Application.StartupPath & _TempMidiPath)
                End If
            End If
            Result = True
        Catch ex As Exception
            MsgBox("Tempデータの削除に失敗しました。", MsgBoxStyle.Critical)
            Result = False
        End Try
        Return Result
    End Function

    '一時ファイルは存在するか？
    Public Function ExistTempWav() As Boolean
        Return System.IO.File.Exists(Application.StartupPath & _TempWavePath)
    End Function

    '一時ファイルは存在するか？
    Public Function ExistTempMidi() As Boolean
        Return System.IO.File.Exists(Application.StartupPath & _TempMidiPath)
    End Function

    '演奏一時停止
    Public Sub PauseSound()
        If _mediaPlayer.playState = WMPLib.WMPPlayState.wmppsPlaying Then
            ' Pausing is done only from Playing, so calling this in any other state has no effect.
            _mediaPlayer.controls.pause()
        End If
    End Sub

    '再生
    Public Sub PlaySound(ByVal pMediaFile As String, Optional ByVal pPauseReStart As Boolean = False)
        ' A fresh start sets the URL, shows the initial time in the duration's format, prepares
        ' the progress bar and starts TimerPlayer. A resume only calls play, keeping the position
        ' and the timer.
        If pPauseReStart = False Then
            _mediaPlayer.URL = pMediaFile
            ' A duration string of up to 5 characters is in mm:ss form, so the zero time is shown
            ' as "00:00". Longer ones include hours and get "00:00:00".
            If _mediaPlayer.currentMedia.durationString.Length <= 5 Then
                lblPlayTime.Text = "00:00 / " & _mediaPlayer.currentMedia.durationString
            Else
                lblPlayTime.Text = "00:00:00 / " & _mediaPlayer.currentMedia.durationString
            End If

            ProgressBarSlim1.Value = 0
            ProgressBarSlim1.StateMove = ObveTo.ProgressBarSlim.eStateMove.UpToDown
            ProgressBarSlim1.ReadOnly = False
            ProgressBarSlim1.BarColor = ObveTo.ProgressBarSlim.eBarColor.StepColor
            _mediaPlayer.controls.play()
            TimerPlayer.Start()
        Else
            _mediaPlayer.controls.play()
        End If
    End Sub

    '再生停止
    Public Sub StopSound()
        ' close after stop releases the media, so the file is no longer held by the player.
        If _mediaPlayer Is Nothing = False Then
            TimerPlayer.Stop()
            ProgressBarSlim1.StateMove = ObveTo.ProgressBarSlim.eStateMove.DownToUp
            _mediaPlayer.controls.stop()
            _mediaPlayer.close()
        End If
    End Sub


    Private Sub TimerPlayer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerPlayer.Tick
        If _mediaPlayer Is Nothing = False Then
            ' The duration can be 0 before the media is loaded, so the bar's range is set only
            ' once it is known.
            If _mediaPlayer.currentMedia.duration > 0 Then
                ProgressBarSlim1.Maximum = _mediaPlayer.currentMedia.duration
                ProgressBarSlim1.Minimum = 0
            End If

            If _mediaPlayer.controls.currentPosition > 0 Then
                ProgressBarSlim1.Value = _mediaPlayer.controls.currentPosition
                lblPlayTime.Text = _mediaPlayer.controls.currentPositionString & " / " & _mediaPlayer.currentMedia.durationString

                ' Refreshes the speed tag in the title on every tick, so a hotkey speed change
                ' appears while playing.
                Call AddTitleBarText()
            End If

            ' Detects that playback has ended by itself and performs the same cleanup as StopSound
            ' before returning to idle.
            If _mediaPlayer.playState = WMPLib.WMPPlayState.wmppsStopped Then
                TimerPlayer.Stop()
                ProgressBarSlim1.StateMove = ObveTo.ProgressBarSlim.eStateMove.DownToUp
                _mediaPlayer.controls.stop()
                _mediaPlayer.close()
                IdleState()
            End If
        End If
    End Sub

    Public Sub AddTitleBarText()
        Dim AddText As String = ""
        ' For example, speed 1.5 gives " [x1.5]"; at 1.0 the tag is empty.
        If _Speed <> 1.0 Then AddText = " [x" & _Speed.ToString("0.0") & "]"
        ' If GetWord_LeftFind returns an earlier tag, it is replaced rather than appended again,
        ' and replacing it with "" removes it once the speed is back to 1.0.
        Dim OldText As String = _Str.GetWord_LeftFind(Me.Text, " [x", "]", True)
        If OldText <> "" Then
            Me.Text = Me.Text.Replace(OldText, AddText)
        Else
            Me.Text = Me.Text & AddText
        End If
    End Sub

    '録音中の点滅
    Private Sub TimerRecState_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerRecState.Tick
        ' Alternates between red and the play-time label's background, making the recording clock
        ' blink.
        If lblRecTime.BackColor = Color.Red Then
            lblRecTime.BackColor = lblPlayTime.BackColor
        Else
            lblRecTime.BackColor = Color.Red
        End If
    End Sub

    'Player Volume Changed
    Private Sub _Slider_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _Slider.ValueChanged
        ' Applies slider changes to the player at once; WriteConfig later saves the player's
        ' volume.
        _mediaPlayer.settings.volume = _Slider.Value
    End Sub

    'Playerボリュームコントロール ドロップダウン表示
    Private Sub btnVolumePlay_DropDownOpened(sender As Object, e As EventArgs) Handles btnVolumePlay.DropDownOpened
        _Slider.Focus()
    End Sub

    Private Sub ProgressBarSlim1_MouseDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles ProgressBarSlim1.MouseDownValChange
        ' Seeking from a click on the bar happens only while Playing and when the bar's value is
        ' above 0.
        If ProgressBarSlim1.Value > 0 AndAlso _mediaPlayer Is Nothing = False Then
            If _mediaPlayer.playState = WMPLib.WMPPlayState.wmppsPlaying Then
                _mediaPlayer.controls.currentPosition = ProgressBarSlim1.Value
            End If
        End If
    End Sub

    Private Sub TimerTemp_Tick(sender As Object, e As EventArgs) Handles TimerTemp.Tick
        ' Beats 0, 4, 8 and so on play the accented sound and the others the plain one, giving a
        ' four-beat pattern.
        If _MetoroCnt Mod 4 = 0 Then
            '頭
            mTempoSound.PlaySound(My.Resources.metoro1)
        Else
            '裏
            mTempoSound.PlaySound(My.Resources.metoro)
        End If
        _MetoroCnt = _MetoroCnt + 1
    End Sub

    Private Sub chkMetoro_CheckedChanged(sender As Object, e As EventArgs) Handles chkMetoro.CheckedChanged
        ' Unchecking stops a metronome that is already ticking. Checking does not start it; only
        ' btnRec_Click starts TimerTemp.
        If chkMetoro.Checked = False Then
            TimerTemp.Stop()
        End If
    End Sub

    Private Sub chkMetoro_Click(sender As Object, e As EventArgs) Handles chkMetoro.Click
        ' Only the toolbar icon changes, to show whether the metronome will sound at the next
        ' recording.
        If chkMetoro.Checked = True Then
            btnMetoro.Image = My.Resources.MetronomPlayOn
        Else
            btnMetoro.Image = My.Resources.MetronomPlay
        End If
    End Sub

    '波形>MidiにCreate
    Public Function CreateToMidi() As Boolean
        ' Cleared first so that a failed or skipped conversion leaves the viewer button converting
        ' again next time.
        _CreateMid = False
        Try
            MidiCreateState()

            Dim sSelectFilePath As String = ""

            'Wavファイルのパスを取得
            If _SelectWavePath <> "" Then
                sSelectFilePath = _SelectWavePath
            Else
                sSelectFilePath = Application.StartupPath + _TempWavePath
            End If

            ' If the WAV does not exist, nothing is converted and the function returns False after
            ' IdleState.
            If System.IO.File.Exists(sSelectFilePath) Then
                Dim BefWaveText As String

                ProgressBarSlim1.Value = 0
                ' The bar is set to a range of 0–200 and made read-only;
                ' HummingMidi_ProgressValueChanged copies the converter's progress into it.
                ProgressBarSlim1.Maximum = 200
                ProgressBarSlim1.BarColor = ObveTo.ProgressBarSlim.eBarColor.StepColorGreen
                ProgressBarSlim1.ReadOnly = True

                '待機中表示
                BefWaveText = lblWavName.Text
                lblWavName.Text = "Changing Wave To Midi...."
                lblWavName.ForeColor = Color.Red

                '作る
                HummingMidi = New HummingMidi.HummingMidi
                ' The converter gets the same settings that the viewer receives later in
                ' ShowMidiViewer.
                HummingMidi.HoseiKeyC = _KeyCC
                HummingMidi.PowerLimit = _PowerLimit
                HummingMidi.MiniMidiNum = _MiniMidiNum
                HummingMidi.MaxiMidiNum = _MaxiMidiNum
                HummingMidi.Tempo = _Tempo

                ' On failure the function returns early, but Finally still closes the converter
                ' and restores the idle state.
                If HummingMidi.CreateMidi(sSelectFilePath) = False Then
                    Return False
                End If

                lblWavName.ForeColor = Color.White
                lblWavName.Text = BefWaveText
                _CreateMid = True
            End If
            IdleState()
            Return _CreateMid
        Catch ex As Exception
            Dim myEx As New JalvaNex.ExceptionCus.MyException(, ex)
            myEx = Nothing
        Finally
            ' Runs on every exit path. The converter is closed and released, memory is collected,
            ' and IdleState re-enables the buttons that MidiCreateState disabled.
            If HummingMidi IsNot Nothing Then HummingMidi.Close()
            HummingMidi = Nothing
            System.GC.Collect()
            MemoryRelease.Release()
            IdleState()
        End Try
    End Function

    Private Sub HummingMidi_ProgressValueChanged(Sender As Object, e As HummingMidi.HummingMidi.ProgressEventArgs) Handles HummingMidi.ProgressValueChanged
        ' Raised by the converter during CreateMidi; the value is shown on the bar whose maximum
        ' was set to 200.
        ProgressBarSlim1.Value = e.Value
    End Sub

    Private Sub btnMidiViewer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMidiViewer.Click
        btnMidiViewer.Enabled = False
        ' Converts only when there is no result yet for the current audio; otherwise the viewer
        ' opens directly.
        If _CreateMid = False Then
            If CreateToMidi() = True Then
                ShowMidiViewer()
            End If
        Else
            ShowMidiViewer()
        End If
        btnMidiViewer.Enabled = True
    End Sub

    Sub ShowMidiViewer()
        'Midi画面
        Dim oMidiView As New MidiViewer.MidiView
        oMidiView.MaxiMidiNum = _MaxiMidiNum
        oMidiView.MiniMidiNum = _MiniMidiNum
        oMidiView.Tempo = _Tempo
        oMidiView.SelectWavePath = _SelectWavePath
        oMidiView.PowerLimit = _PowerLimit
        ' The viewer is modal, so the values below are read back only after the user closes it.
        oMidiView.ShowDialog()
        _PowerLimit = oMidiView.PowerLimit
        _MaxiMidiNum = oMidiView.MaxiMidiNum
        _MiniMidiNum = oMidiView.MiniMidiNum
        ' Only PowerLimit is written to the config; the MIDI note limits changed in the viewer
        ' last until the application exits.
        If _Conf Is Nothing = False Then
            _Conf.WrtXml("PRec", "conf", "PowerLimit", _PowerLimit)
        End If
        oMidiView.Close()
        oMidiView = Nothing
        System.GC.Collect()
        MemoryRelease.Release()
    End Sub

    Private Sub _MetoroTempo_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _MetoroTempo.ValueChanged
        ' The new tempo is stored in the config at once and sets the metronome interval at the
        ' next recording start.
        _Tempo = _MetoroTempo.Value
        _Conf.WrtXml("PRec", "conf", "Tempo", _Tempo)
    End Sub

    Private Sub _RecTimerStop_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _RecTimerStop.ValueChanged
        ' Stored in the config at once. TimerRec reads it on each tick, so it also changes the
        ' limit of a recording in progress.
        _RecTimerMinute = _RecTimerStop.Value
        _Conf.WrtXml("PRec", "conf", "RecTimerMinute", _RecTimerMinute)
    End Sub

    Private Sub chkTimerOn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkTimerOn.Click
        ' Only the icon changes; TimerRec checks chkTimerOn on each tick to decide whether
        ' auto-stop applies.
        If chkTimerOn.Checked = True Then
            btnTimer.Image = My.Resources.timer_Red
        Else
            btnTimer.Image = My.Resources.timer_Black
        End If
    End Sub

    Private Sub バージョン情報ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles バージョン情報ToolStripMenuItem.Click
        About.ShowDialog()
    End Sub
End Class
