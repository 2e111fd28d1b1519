' Uploads, overwrites, deletes or renames a list of files on an FTP server over port 21 in passive
' mode, and echoes the protocol traffic into a log form. The caller sets the server, credentials,
' remote directory and file lists through the properties, then calls FtpServerAction with a mode.
' Each run builds a new client and a new log form, connects, and works through FtpFileName in
' order. Results are reported only through FtpErrNo, and unexpected runtime errors jump to a
' common handler that logs them in red. FtpFileNameAfter is read by index, in step with
' FtpFileName, for renames only.
Imports TKFP.IO
Imports TKFP.Net

Namespace Web
    Public Class Ftp
        Private FtpClient As TKFP.Net.FtpClient
        Private CurrentDirectory As DirectoryInfo
        Private FtpFileInfo As FileInfo
        Private mFtpLog As fFtpLog
        Private mblnLogFormVisible As Boolean
        Private mFtpServer As String
        Private mFtpUid As String
        Private mFtpPwd As String
        Private mFtpDir As String
        ''' <summary>
        ''' Local file paths for add, overwrite and delete; for a delete, only the file-name part of
        ''' each entry is used.
        ''' </summary>
        Private mstrFtpFileName As New ArrayList 'File Name (必ず初期化)
        ''' <summary>
        ''' New names for rename mode, matched to FtpFileName by index, so entry i renames the file
        ''' named by entry i of FtpFileName.
        ''' </summary>
        Private mstrFtpFileNameAfter As New ArrayList  'FIle ReName (この変数が無いと連番を振ることができないため)
        ''' <summary>
        ''' Result code of the last run: 0 success, 1 connect failed, 3 or 6 no client, 5 empty file
        ''' list, 55 rename target missing on the server, 999 runtime error.
        ''' </summary>
        Private mintFtpErrNo As Integer


#Region "プロパティ"
            Public Property LogFormVisible() As Boolean
                Set(ByVal strName As Boolean)
                    mblnLogFormVisible = strName
                End Set
                Get
                    Return mblnLogFormVisible
                End Get
            End Property
            Public Property FtpServer() As String
                Set(ByVal strName As String)
                    mFtpServer = strName
                End Set
                Get
                    Return mFtpServer
                End Get
            End Property
            Public Property FtpUid() As String
                Set(ByVal strName As String)
                    mFtpUid = strName
                End Set
                Get
                    Return mFtpUid
                End Get
            End Property
            Public Property FtpPwd() As String
                Set(ByVal strName As String)
                    mFtpPwd = strName
                End Set
                Get
                    Return mFtpPwd
                End Get
            End Property
            Public Property FtpDir() As String
                Set(ByVal strName As String)
                    mFtpDir = strName
                End Set
                Get
                    Return mFtpDir
                End Get
            End Property
            Public Property FtpFileName() As ArrayList
                Set(ByVal strName As ArrayList)
                    mstrFtpFileName = strName
                End Set
                Get
                    Return mstrFtpFileName
                End Get
            End Property
            Public Property FtpFileNameAfter() As ArrayList
                Set(ByVal strName As ArrayList)
                    mstrFtpFileNameAfter = strName
                End Set
                Get
                    Return mstrFtpFileNameAfter
                End Get
            End Property
            Public Property FtpErrNo() As Integer
                Set(ByVal strName As Integer)
                    mintFtpErrNo = strName
                End Set
                Get
                    Return mintFtpErrNo
                End Get
            End Property
#End Region
            Public Enum eMode
                cAdd = 0
                cEdi = 1
                cDel = 2
                cReName = 3
            End Enum

            ''' <summary>
            ''' Shows again the log form created by the latest FtpServerAction call.
            ''' </summary>
            Public Sub ShowLogForm()
                mFtpLog.Show()
            End Sub

            Public Sub FtpServerAction(ByVal pMode As eMode)
                ' Any runtime error in the steps below jumps to L3, which logs the error and sets
                ' code 999.
                On Error GoTo L3
#Region "Ftp初期設定"
                '    pMode
                '        "ファイル追加" 0
                '        "上書き" 1
                '        "ファイル削除" 2
                Dim pFileName As String
                Dim FtpFileInfo As FileInfo
                mintFtpErrNo = 0
                Dim objCredential As BasicFtpLogon = New BasicFtpLogon(mFtpUid, mFtpPwd)
                ' FtpClient インスタンスを生成
                Me.FtpClient = New TKFP.Net.FtpClient(objCredential, mFtpServer, 21)
                ' パッシブモードにする
                Me.FtpClient.ConnectionMode = ConnectionModes.Passive
                'リストデータの種類を設定（unix）
                Me.FtpClient.ListType = ListType.Listing
                ' リストデータの読込を考慮するキャッシュ間隔　ミリ秒60秒
                Me.FtpClient.ListCacheValidityInterval = 60
                ' ディレクトリキャッシュの更新を考慮する時間　ミリ秒60秒
                Me.FtpClient.FileSystemCacheValidityInterval = 60
                'リストデータの読み込み種類
                Me.FtpClient.ListDataLoader = New UnixListDataLoader
                'ログオフォーム生成
                mFtpLog = New fFtpLog
                ' The OK button stays disabled until the run finishes or fails, so the user cannot
                ' dismiss the log in the middle of a transfer.
                mFtpLog.OK_Button.Enabled = False

                If LogFormVisible = True Then
                    mFtpLog.Show()
                Else
                    mFtpLog.Hide()
                    mFtpLog.Visible = LogFormVisible
                End If
                '基本設定
                System.Windows.Forms.Application.DoEvents()

                'コントロールイベントハンドラ設定
                AddHandler Me.FtpClient.MessageReceive, AddressOf FtpClient_MessageReceive
                ' The handlers are attached to the client created in this call, so repeated runs
                ' do not stack handlers on one client.
                AddHandler Me.FtpClient.MessageSend, AddressOf FtpClient_MessageSend
#End Region
#Region "サーバー接続"
                ' サーバー接続確認
                ' 接続が失敗だったら後処理
                If Not Me.FtpClient.Connect() Then
                    ' After a failed connect, the run closes the client, enables OK and exits with
                    ' code 1, leaving the form open for the user to read.
                    mFtpLog.StatasBar.Text = "接続失敗"
                    mFtpLog.OK_Button.Enabled = True
                    Me.FtpClient.Close()
                    Me.FtpClient = Nothing
                    mintFtpErrNo = 1
                    Exit Sub
                End If

                mFtpLog.StatasBar.Text = "接続成功"
                ' 暗号化を確認
                If Me.FtpClient.IsEncrypted Then
                    mFtpLog.StatasBar.Text &= " (暗号化)"
                End If

                ' カレントディレクトリの設定
                Me.CurrentDirectory = New DirectoryInfo(Me.FtpClient, mFtpDir)
                If Me.FtpClient Is Nothing Then
                    Me.mintFtpErrNo = 3
                    Exit Sub
                End If
#End Region
#Region "処置"
                ' An empty list stops the run with code 5 before any file is processed.
                If mstrFtpFileName.Count = 0 Then
                    mintFtpErrNo = 5
                    MsgBox("System Error -- Sub FtpServerAction(ByVal pMode As eMode) mstrFtpFileName.Count = 0 ")
                    Exit Sub
                End If
                Dim intloop As Integer
                For intloop = 0 To FtpFileName.Count - 1
                    ' The first Nothing or empty entry ends the loop, so entries after a gap are
                    ' ignored.
                    If IsNothing(FtpFileName.Item(intloop)) = True Then
                        Exit For
                    ElseIf FtpFileName.Item(intloop) = "" Then
                        Exit For
                    End If
                    Dim LocalFileInfo As IO.FileInfo = Nothing
                    LocalFileInfo = New IO.FileInfo(FtpFileName.Item(intloop).ToString)

                    pFileName = CurrentDirectory.FullName & LocalFileInfo.Name
                    FtpFileInfo = New FileInfo(CurrentDirectory.FtpClient, pFileName)

                    Select Case pMode
                        Case eMode.cAdd
                            FtpFileInfo.TransferType = TransferTypes.Binary
                            FtpFileInfo.ReadFrom(LocalFileInfo.FullName)
                        ' Overwrite runs the same binary upload as add.
                        Case eMode.cEdi
                            FtpFileInfo.TransferType = TransferTypes.Binary
                            FtpFileInfo.ReadFrom(LocalFileInfo.FullName)

                        Case eMode.cDel
                            FtpFileInfo.Delete()

                        Case eMode.cReName
                            If FtpFileInfo.Exists = True Then
                                FtpFileInfo.ReName(FtpFileNameAfter.Item(intloop))
                            Else
                                ' A missing remote file ends the loop with code 55; the closing
                                ' steps below still run and report completion.
                                mintFtpErrNo = 55
                                Exit For
                            End If
                    End Select

                    LocalFileInfo = Nothing
                    FtpFileInfo = Nothing
                    ' The directory listing is refreshed after each file, so the next Exists check
                    ' sees the changes made so far.
                    Me.CurrentDirectory.Refresh()

                Next
#End Region
#Region "終了処理"
                If Me.FtpClient Is Nothing = True Then
                    mintFtpErrNo = 6
                    Exit Sub
                End If
                Me.FtpClient.Close()

                ' オブジェクト破棄
                Me.FtpClient = Nothing
                mFtpLog.StatasBar.Text = ("処理完了しました。")
                mFtpLog.OK_Button.Enabled = True
                'ログ表示
                If LogFormVisible = False Then
                    ' When the log is hidden, the form is closed once the run succeeds; when it is
                    ' visible, it stays open with OK enabled.
                    mFtpLog.Close()
                End If
#End Region

                Exit Sub
L3:
                If Not Me.FtpClient Is Nothing Then Me.FtpClient.Close()
                ' An error can occur before the log form is created, so one is created here if
                ' needed.
                If mFtpLog Is Nothing Then mFtpLog = New fFtpLog
                mFtpLog.txtFtpLog.SelectionColor = Color.Red
                mFtpLog.txtFtpLog.AppendText(Err.Description)
                mFtpLog.txtFtpLog.Focus()
                mFtpLog.txtFtpLog.Refresh()
                System.Windows.Forms.Application.DoEvents()
                mFtpLog.OK_Button.Enabled = True
                mintFtpErrNo = 999
            End Sub

            ''' <summary>
            ''' Commands sent to the server are shown in red, and replies (below) in blue. DoEvents
            ''' lets the form repaint while the transfer blocks the UI thread.
            ''' </summary>
            Private Sub FtpClient_MessageSend(ByVal sender As Object, ByVal e As MessageArgs)

                mFtpLog.txtFtpLog.SelectionColor = Color.Red
                mFtpLog.txtFtpLog.AppendText(e.Message)
                mFtpLog.txtFtpLog.Focus()
                mFtpLog.txtFtpLog.Refresh()
                System.Windows.Forms.Application.DoEvents()
            End Sub

            Private Sub FtpClient_MessageReceive(ByVal sender As Object, ByVal e As MessageArgs)
                mFtpLog.txtFtpLog.SelectionColor = Color.Blue
                mFtpLog.txtFtpLog.AppendText(e.Message)
                mFtpLog.txtFtpLog.Focus()
                mFtpLog.txtFtpLog.Refresh()
                System.Windows.Forms.Application.DoEvents()

            End Sub
        End Class
End Namespace
