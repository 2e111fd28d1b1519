' A Windows Forms window that shows a note grid, plays it back on a thread-pool thread and writes
' the notes out as a MIDI file. Load reads window settings from an XML config, builds the toolbar
' around hosted controls, deserializes the part list and pushes tempo, note range and sensitivity
' into the grid. Play queues MultiThread with the grid's current tick, and TimerPlayer polls the
' _MultiDone flag that thread sets to switch button states or restart from a new tick. Saving and
' the external editor both first call CreateMidiRe, then use the file at _TempMidiPath or the
' saved path.
Imports System.Threading
Imports HummingMidi
Imports ObveTo
Public Class MidiView
    ''' <summary>
    ''' One settings instance: LoadConfig sets its XmlPath, and Load hands the same object to
    ''' _InitTab, so both read and write the same file.
    ''' </summary>
    Private _Conf As New JalvaNex.Xml.XmlIni
    ''' <summary>
    ''' Replaced in Load by the deserialized ListPart.obj, which MultiThread later passes to the
    ''' player.
    ''' </summary>
    Private _PartListCollection As New ListPartCollection.CollectionClass.ListPartCollection
    ''' <summary>
    ''' Driven from the worker in MultiThread; its NewNoteChanged event scrolls the grid while
    ''' playing.
    ''' </summary>
    Private WithEvents _mplay As New MidiPlayer
    ''' <summary>
    ''' Starts with a backslash because it is appended straight to Application.StartupPath, which
    ''' has no trailing separator.
    ''' </summary>
    Private Const _TempMidiPath As String = "\~temp.mid"
    Private Const _APP_NAME As String = "SelmeDex MidiView"

    ''' <summary>
    ''' _MultiDone is set by the pool thread when Play returns and read by TimerPlayer_Tick;
    ''' _ChangePlayCurrent asks that tick to restart playback instead of going idle.
    ''' </summary>
    Private _MultiWork As WaitCallback
    Private _MultiDone As Boolean = False
    Private _ChangePlayCurrent As Boolean = False

    ''' <summary>
    ''' Halved or doubled by the zoom buttons and clamped by ZoomCheack, so it only takes 0.25, 0.5,
    ''' 1 or 2.
    ''' </summary>
    Private _ZoomPer As Single = 1.0F
    Private WithEvents _TrackBar1 As New TrackBarAddOnVal
    Private WithEvents _MidiInfo As New MidiInfo

    Private WithEvents _MidiNumRange As New MidiNumRange
    Private WithEvents _btnIniSetting As New ToolStripDropDownButton
    Private WithEvents _InitTab As New InitTab

    ''' <summary>
    ''' Path of the external MIDI editor, read from config with any quotes removed.
    ''' </summary>
    Public Shared _Path_Editer As String = ""

 
    ''' <summary>
    ''' Default 200 lies inside the slider's 50 to 400 range set in Load.
    ''' </summary>
    Public Property PowerLimit As Double = 200
    Public Property Tempo As Int16 = 100
    Public Property MiniMidiNum As Integer = 13
    Public Property MaxiMidiNum As Integer = 127

    Public Property SelectWavePath As String    'チェックされているWavePath()
    Public Property SaveMidiPath As String


    'フォームの kill の際に呼ばれる
    Private Sub MidiView_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Stop the timer before _mplay is set to Nothing, so no tick reaches the released player.
        ' A playback still running also stops the grid's cursor, which would tick on a closed window.
        If Me.TimerPlayer.Enabled Then MidiGridControl1.ScrollStop()
        ' The existing check has already stopped the grid cursor; stopping the timer here keeps
        ' its poll of _MultiDone from running while the form closes.
        Me.TimerPlayer.Stop()

        WriteConfig()

        ' Only a running player is stopped.
        If _mplay.PlayStop = False Then _mplay.Stop()
        _mplay = Nothing

    End Sub

    'フォームの起動時に呼ばれる
    Private Sub MidiView_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        LoadConfig()

        ' The info control goes to index 0 and a separator to index 1; the remaining items are
        ' appended after whatever the toolbar already holds.
        Dim infoHost As New ToolStripControlHost(_MidiInfo)
        infoHost.AutoSize = False
        ToolStrip1.Items.Insert(0, infoHost)


        Dim w As New ToolStripSeparator
        ToolStrip1.Items.Insert(1, w)

        Dim sensitiveHost As New ToolStripControlHost(_TrackBar1)
        sensitiveHost.AutoSize = False
        sensitiveHost.Width = 170

        Dim a As New ToolStripSeparator
        Dim rangeHost As New ToolStripControlHost(_MidiNumRange)

        Dim b As New ToolStripSeparator
       

        ToolStrip1.Items.Add(sensitiveHost)
        ToolStrip1.Items.Add(a)
        ToolStrip1.Items.Add(rangeHost)
        ToolStrip1.Items.Add(b)
        _btnIniSetting = New ToolStripDropDownButton
        _btnIniSetting.Image = My.Resources.init
        _btnIniSetting.Text = "設定"
        _btnIniSetting.DisplayStyle = ToolStripItemDisplayStyle.Image
        ToolStrip1.Items.Add(_btnIniSetting)

        Dim iniTabHost As New ToolStripControlHost(_InitTab)

        _InitTab.ParentControl = _btnIniSetting
        _InitTab._Conf = _Conf

        _btnIniSetting.DropDownItems.Add(iniTabHost)
        
        Dim c As New ToolStripSeparator
        ToolStrip1.Items.Add(c)

        Dim ser As New JalvaNex.Serial.Serialize
        ' This deserialized object is what MultiThread passes to the player.
        _PartListCollection = ser.DeSerialize(Of ListPartCollection.CollectionClass.ListPartCollection)(Application.StartupPath & "\ListPart.obj")

        '感度スライダー設定
        _TrackBar1.BorderStyle = BorderStyle.Fixed3D
        _TrackBar1.Width = 170
        _TrackBar1.Maximum = 400
        _TrackBar1.Minimum = 50
        ' The slider bounds are set before its value.
        _TrackBar1.Value = Me.PowerLimit

        'システムテンポ設定
        _MidiInfo.Tempo = Me.Tempo


        'Mp3に合わせて、グリッドを書く
        chkRedNoteView.Checked = True

        ' Tempo, note range and sensitivity are handed to the grid before CreateNote and CheckEvpa
        ' run.
        MidiGridControl1.Tempo = Me.Tempo
        MidiGridControl1.MaxiMidiNum = Me.MaxiMidiNum
        MidiGridControl1.MiniMidiNum = Me.MiniMidiNum
        MidiGridControl1.PowerLimit = Me.PowerLimit

        MidiGridControl1.CreateNote(MidiGridControl.eCallState.Load)
        MidiGridControl1.CheckEvpa(chkRedNoteView.Checked)

        'MidiNumRange
        _MidiNumRange.MaxiMidiNum = Me.MaxiMidiNum
        _MidiNumRange.MiniMidiNum = Me.MiniMidiNum


        'メイン画面タイトル表示
        Dim str As String = ""
        ' Example: C:\x\Song.WAV becomes song.wav, then song, giving the title "SelmeDex MidiView
        ' - song"; lower-casing first lets an upper-case .WAV be stripped too.
        If SelectWavePath <> "" Then
            Dim fName As New System.IO.FileInfo(SelectWavePath)
            str = fName.Name.ToLower
            str = str.Replace(".wav", "")
        Else
            str = "No Title"
        End If
        Me.Text = _APP_NAME & " - " & str

    End Sub

    Sub LoadConfig()

        With _Conf
            .XmlPath = Application.StartupPath & "\MidiViewer.Conf"
            ' The config strings are converted implicitly to the integer position and size
            ' properties.
            Me.Top = .ReadXml("Conf", "Top")
            Me.Left = .ReadXml("Conf", "Left")

            Me.Width = .ReadXml("Conf", "Width")
            Me.Height = .ReadXml("Conf", "Height")

            _Path_Editer = .ReadXml("Conf", "MidiEditer")
            ' Example: "C:\Tools\ed.exe" with quotes becomes C:\Tools\ed.exe, so File.Exists can
            ' test it and the editor button can add its own quotes when launching.
            If _Path_Editer.IndexOf("""") <> -1 Then _Path_Editer = _Path_Editer.Replace("""", "")

        End With
    End Sub

    Sub WriteConfig()

        With _Conf
            ' Writes the same keys that LoadConfig reads on the next start.
            .WrtXml("Viewer", "Conf", "Top", Me.Top)
            .WrtXml("Viewer", "Conf", "Left", Me.Left)
            .WrtXml("Viewer", "Conf", "Width", Me.Width)
            .WrtXml("Viewer", "Conf", "Height", Me.Height)
            .WrtXml("Viewer", "Conf", "MidiEditer", _Path_Editer)
        End With
    End Sub


    'フォームのリサイズ
    Private Sub MidiView_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Keeps the grid directly under the toolbar, full width, and 26 pixels shorter than the
        ' remaining form height.
        MidiGridControl1.Top = ToolStrip1.Height + 2
        MidiGridControl1.Left = 0
        MidiGridControl1.Width = Me.Width
        MidiGridControl1.Height = Me.Height - ToolStrip1.Height - 26
    End Sub

    'トラックバーによる感度値の更新
    Private Sub TrackBar1_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _TrackBar1.ValueChanged

        ' Sensitivity is applied both to the grid's note colouring and to a player that may be
        ' running.
        MidiGridControl1.PowerLimit = _TrackBar1.Value
        MidiGridControl1.CheckEvpa(chkRedNoteView.Checked)
        _mplay.PowerLimit = _TrackBar1.Value

    End Sub

    '「Play」ボタンをクリック
    Private Sub btnPlay_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPlay.Click
        PlaySound()
    End Sub

    'マルチThreadによる再生
    Sub PlaySound()
        Dim args As Object
        ' The start tick is taken on the UI thread before the worker is queued.
        args = MidiGridControl1.CurrentTick

        StatePlay()

        ' Cleared before queuing so a True left from the last run cannot end the new playback on
        ' the first tick.
        _MultiDone = False
        _MultiWork = AddressOf MultiThread
        ThreadPool.UnsafeQueueUserWorkItem(_MultiWork, args)

        ' From here each timer tick checks whether the worker has finished.
        TimerPlayer.Start()
        MidiGridControl1.ScrollPlaying()
    End Sub



    'MultiThread用再生ルーチン
    Private Sub MultiThread(ByVal pParam As Object)
        ' Runs on a pool thread; the player gets the current part list, range, tempo and slider
        ' value just before Play.
        Dim startTick As Integer = pParam

        With _mplay
            .PartListCollection = _PartListCollection
            .PowerLimit = _TrackBar1.Value
            .MiniMidiNum = MiniMidiNum
            .MaxiMidiNum = MaxiMidiNum
            .Tempo = Tempo
            .StartTick = startTick
            .Play()
        End With
        ' Set only after Play returns, which the tick handler treats as the end of playback.
        _MultiDone = True
    End Sub


    '「Stop」ボタンをクリック
    Private Sub btnStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStop.Click
        StopSound()
    End Sub

    'マルチThreadによる再生ストップ
    Sub StopSound()
        ' Acts only while a playback is running and being polled. StateWait disables every button,
        ' even Stop, until the next tick sees _MultiDone and either restarts or goes idle.
        If _mplay.PlayStop = False AndAlso TimerPlayer.Enabled = True Then
            StateWait()

            _mplay.Stop()
            MidiGridControl1.ScrollStop()


        End If
    End Sub

    Private Sub StateWait()
        btnPlay.Enabled = False
        btnStop.Enabled = False
        btnZoomIn.Enabled = False
        btnZoomOut.Enabled = False
        btnSaveMidi.Enabled = False
        btnRedNoteVisible.Enabled = False
        _MidiNumRange.Enabled = False
        btnMidiEditer.Enabled = False
        

    End Sub

    Private Sub StatePlay()
        btnPlay.Enabled = False
        btnStop.Enabled = True
        btnZoomIn.Enabled = True
        btnZoomOut.Enabled = True
        btnSaveMidi.Enabled = False
        btnRedNoteVisible.Enabled = True
        _MidiNumRange.Enabled = True
        btnMidiEditer.Enabled = False

    End Sub
    Private Sub StateIdle()
        'Idle時
        btnPlay.Enabled = True
        btnStop.Enabled = True
        btnZoomIn.Enabled = True
        btnZoomOut.Enabled = True
        btnSaveMidi.Enabled = True
        btnRedNoteVisible.Enabled = True
        _MidiNumRange.Enabled = True

        ' The editor button needs both the editor program and the temporary MIDI file to exist.
        If IO.File.Exists(_Path_Editer) And ExistTempMidi() Then
            btnMidiEditer.Enabled = True
        Else
            btnMidiEditer.Enabled = False
        End If

    End Sub
    '再生用タイマー
    Private Sub TimerPlayer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerPlayer.Tick
        ' Example: a current-line change during playback sets _ChangePlayCurrent and stops the
        ' player; when the worker ends, this tick stops polling, clears the flag and plays again
        ' from the grid's new current tick.
        If _MultiDone Then
            Me.TimerPlayer.Stop()
            MidiGridControl1.ScrollStop()

            If _ChangePlayCurrent = True Then
                _ChangePlayCurrent = False
                PlaySound()
                Exit Sub
            End If

            'Idle時
            StateIdle()
        Else
            '再生時
            StatePlay()

        End If
    End Sub

    Private Sub _mplay_NewNoteChanged(ByVal pPosTick As Integer) Handles _mplay.NewNoteChanged
        ' Note events arriving after a stop no longer move the grid.
        If _mplay.PlayStop Then Exit Sub
        MidiGridControl1.ScrollEdite(pPosTick)
    End Sub


    '赤色バーの表示、非表示切り替え
    Private Sub chkRedNoteView_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkRedNoteView.Click


        ' The button image follows the checkbox, and the grid re-colours notes with the current
        ' slider value.
        If chkRedNoteView.Checked = True Then
            btnRedNoteVisible.Image = My.Resources.NoteRed
        Else
            btnRedNoteVisible.Image = My.Resources.NoteBlue
        End If
        MidiGridControl1.PowerLimit = _TrackBar1.Value
        MidiGridControl1.CheckEvpa(chkRedNoteView.Checked)
    End Sub


    'Midiファイルへ書き出し
    Private Sub btnSaveMidi_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSaveMidi.Click
        Dim strExt As String
        Dim strDir As String

        Cursor = Cursors.WaitCursor
        btnSaveMidi.Enabled = False

        With SaveFileDialog1

            ' Example: Song.wav gives the default name Song; the replace here is case-sensitive.
            If _SelectWavePath <> "" Then
                Dim fName As New IO.FileInfo(_SelectWavePath)
                .FileName = fName.Name.Replace(".wav", "")      'ファイル名欄に記入する文字列
            Else
                .FileName = ""                               'ファイル名欄に記入する文字列
            End If

            ' The folder used last time is offered, otherwise the user's Music folder.
            strDir = _Conf.ReadXml("Conf", "SaveFolder")
            If IO.Directory.Exists(strDir) Then
                .InitialDirectory = strDir          'デフォルトで開くフォルダ
            Else
                .InitialDirectory = _
                    Environment.GetFolderPath(Environment.SpecialFolder.MyMusic)
            End If

            .Filter = "Midi files (*.mid)|*.mid"

            If .ShowDialog() = DialogResult.Cancel Then
                Cursor = Cursors.Default
                btnSaveMidi.Enabled = True
                Exit Sub 'キャンセルされた場合は、終了
            End If

            strExt = (New IO.FileInfo(.FileName)).Extension
            ' The file is rebuilt and copied only for an exact .mid extension; the folder is
            ' stored in config either way.
            If strExt = ".mid" Then

                CreateMidiRe()

                'midi保存名をフォームに記入！！
                _SaveMidiPath = .FileName
                Me.Text = _APP_NAME & " - " & (New IO.FileInfo(.FileName)).Name
                ' Overwrites an existing file at the chosen path.
                IO.File.Copy(Application.StartupPath & _TempMidiPath, .FileName, True)

            End If
            _Conf.WrtXml("Viewer", "Conf", "SaveFolder", New System.IO.FileInfo(.FileName).DirectoryName)

        End With

        Cursor = Cursors.Default
        btnSaveMidi.Enabled = True

    End Sub

    Public Sub CreateMidiRe()
        'MidiGridControlにある「note」コレクションより、midiファイルへ書き出し     

        PowerLimit = _TrackBar1.Value
        MaxiMidiNum = MidiGridControl1.MaxiMidiNum
        MiniMidiNum = MidiGridControl1.MiniMidiNum

        Dim humming As New HummingMidi.HummingMidi

        With humming
            .MaxiMidiNum = MaxiMidiNum
            .MiniMidiNum = MiniMidiNum
            .PowerLimit = CInt(PowerLimit)
            .Tempo = Tempo

            .CreateMidiFromCollection()
            .Close()
        End With
        humming = Nothing
    End Sub


    ''' <summary>
    ''' Shadows hides Form.Close, so a call through a MidiView reference releases the grid and
    ''' fields here without closing the window; a call through a Form reference runs the base Close.
    ''' </summary>
    Public Shadows Sub Close()

        MidiGridControl1.Close()

        _mplay = Nothing
        _TrackBar1 = Nothing
        _MidiInfo = Nothing
    End Sub
#Region "ズーム処理"
    Private Sub btnZoomOut_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnZoomOut.Click
        btnZoomOut.Enabled = False
        ' Example: 0.25 halves to 0.125, which ZoomCheack lifts back to 0.25, and ZoomEnable then
        ' keeps Zoom Out disabled.
        _ZoomPer /= 2
        ZoomCheack()
        MidiGridControl1.Zoom(_ZoomPer)
        MidiGridControl1.PowerLimit = _TrackBar1.Value
        MidiGridControl1.CheckEvpa(chkRedNoteView.Checked)
        ZoomEnable()
    End Sub

    Private Sub btnZoomIn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnZoomIn.Click
        btnZoomIn.Enabled = False
        _ZoomPer *= 2
        ZoomCheack()
        MidiGridControl1.Zoom(_ZoomPer)
        MidiGridControl1.PowerLimit = _TrackBar1.Value
        MidiGridControl1.CheckEvpa(chkRedNoteView.Checked)
        ZoomEnable()
    End Sub

    ''' <summary>
    ''' Clamps the zoom factor to the range 0.25 to 2.
    ''' </summary>
    Public Sub ZoomCheack()
        If _ZoomPer <= 0.25 Then
            _ZoomPer = 0.25
        ElseIf _ZoomPer >= 2 Then
            _ZoomPer = 2
        End If
    End Sub

    ''' <summary>
    ''' Each button is disabled only at its own limit; the button clicked was disabled before the
    ''' zoom and is re-enabled here when allowed.
    ''' </summary>
    Public Sub ZoomEnable()
        If _ZoomPer <= 0.25 Then
            btnZoomOut.Enabled = False
            btnZoomIn.Enabled = True
        ElseIf _ZoomPer >= 2 Then
            btnZoomIn.Enabled = False
            btnZoomOut.Enabled = True
        Else
            btnZoomIn.Enabled = True
            btnZoomOut.Enabled = True
        End If
    End Sub
#End Region
  
    Private Sub MidiGridControl1_CurrentLineChanged(ByVal pCurrentTick As Integer) Handles MidiGridControl1.CurrentLineChanged
        ' The flag must be set before StopSound, so the tick handler that sees the finished run
        ' starts playback again. It is set only when StopSound really stops a playback.
        _ChangePlayCurrent = (_mplay.PlayStop = False AndAlso TimerPlayer.Enabled = True)
        StopSound()
    End Sub

    ''' <summary>
    ''' Player, range control and form property are kept in step with the grid's new upper note.
    ''' </summary>
    Private Sub MidiGridControl1_MaxMidiNumChanged(ByVal pMidiNum As Integer) Handles MidiGridControl1.MaxMidiNumChanged
        _mplay.MaxiMidiNum = pMidiNum
        _MidiNumRange.MaxiMidiNum = pMidiNum
        Me.MaxiMidiNum = pMidiNum
    End Sub

    ''' <summary>
    ''' Same syncing for the lower note.
    ''' </summary>
    Private Sub MidiGridControl1_MiniMidiNumChanged(ByVal pMidiNum As Integer) Handles MidiGridControl1.MiniMidiNumChanged
        _mplay.MiniMidiNum = pMidiNum
        _MidiNumRange.MiniMidiNum = pMidiNum
        Me.MiniMidiNum = pMidiNum
    End Sub

    Private Sub btnMidiEditer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMidiEditer.Click

        Dim xPath As String = ""
        ' The MIDI is rebuilt before the editor opens, so it shows the current notes.
        CreateMidiRe()

        ' A file saved earlier is opened in preference to the temporary file.
        If _SaveMidiPath <> "" Then
            xPath = _SaveMidiPath
        Else
            xPath = (Application.StartupPath & _TempMidiPath).Replace("\", IO.Path.DirectorySeparatorChar)
        End If

        If IO.File.Exists(_Path_Editer) Then
            ' Both paths are quoted so paths with spaces reach the editor as single arguments.
            Shell("""" & _Path_Editer & """ """ & xPath & """", AppWinStyle.NormalFocus)
        End If

    End Sub

    ''' <summary>
    ''' Used by StateIdle to decide whether the editor button can be enabled.
    ''' </summary>
    Function ExistTempMidi() As Boolean
        Return IO.File.Exists(Application.StartupPath & _TempMidiPath)
    End Function

  
End Class
