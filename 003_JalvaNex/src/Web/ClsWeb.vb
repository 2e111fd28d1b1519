' Provides HTTP client helpers, a small background HTTP listener, SMTP mail sending, opening a URL
' with the system's handler, and loading an XML document. The Http methods reset IsError on entry,
' catch their failures, set IsError and hand the exception to MyException instead of rethrowing.
' Callers therefore test IsError and a Nothing result rather than catching. HttpServer runs an
' HttpListener loop on a thread started by StartServer and raises Request_Accept for each request;
' Close stops that thread, and the listener and runServer are Shared by all instances. MailSend
' needs Connect before SendMail, and SendMail first checks that every address and text property is
' filled.
Imports JalvaNex.ExceptionCus

Namespace Web

''' <summary>
''' Client-side HTTP calls that report failure mostly through IsError, which is reset at the start
''' of each call, so a caller must read it right after the call it cares about.
''' </summary>
Public Class Http
    Inherits JalvaNex.Base

    Public Sub New()
        '例外処理
        IsError = False
    End Sub

    ''' <summary>
    ''' HTML文を取得
    ''' </summary>
    ''' <param name="pURL"></param>
    ''' <param name="pEncoding"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetHtmlSource(ByVal pURL As String, Optional ByVal pEncoding As System.Text.Encoding = Nothing) As String

        ' Reads the response line by line and rebuilds it with CRLF after every line, the last one
        ' included, so LF or CRLF endings both come back as CRLF. An empty body gives an empty
        ' string; any failure gives Nothing with IsError set.
        Dim vsr As System.IO.StreamReader
        Dim vstrSourceCode As String = ""
        Dim vstrline As String = ""

        Dim vobj存在確認 As System.Net.WebRequest

        Try
            '例外処理
            IsError = False

            Dim venc As System.Text.Encoding

            'エンコード指定なしの場合
            If pEncoding Is Nothing Then
                ' Encoding.Default is the machine's ANSI code page on .NET Framework, and the
                ' response's charset header is not consulted, so pEncoding must be passed for
                ' pages in another encoding.
                venc = System.Text.Encoding.Default
            Else
                venc = pEncoding
            End If

            '存在確認
            vobj存在確認 = System.Net.WebRequest.Create(pURL)

            'WebSiteに接続
            Dim vStream As System.IO.Stream = vobj存在確認.GetResponse.GetResponseStream()

            'Webの文字コード設定
            vsr = New System.IO.StreamReader(vStream, venc)

            ' vstrline starts as an empty string rather than Nothing so the body runs at least
            ' once; ReadLine returns Nothing at end of stream, which is skipped and then ends the
            ' loop.
            Do While Not vstrline Is Nothing
                vstrline = vsr.ReadLine()

                If Not vstrline Is Nothing Then
                    vstrSourceCode = vstrSourceCode & vstrline & vbCrLf
                End If

            Loop

            Return vstrSourceCode


        Catch vobjEx As MyException
            '正常終了（何もしない）

        Catch ex As Exception
            IsError = True
            ' An error status still comes with a response, which is closed to free the connection.
            Dim vWebEx As System.Net.WebException = TryCast(ex, System.Net.WebException)
            If vWebEx IsNot Nothing AndAlso vWebEx.Response IsNot Nothing Then vWebEx.Response.Close()
            ' The wrapper is created and dropped at once, so whatever MyException does happens
            ' during its construction; the original exception is not rethrown.
            Dim vobjMyEx As New MyException("", ex)
            vobjMyEx = Nothing
        Finally
            ' Closing the StreamReader also closes the response stream; this runs on both paths,
            ' after the Return value above has already been taken.
            If Not vsr Is Nothing Then vsr.Close()
            vsr = Nothing
            vobj存在確認 = Nothing


        End Try

        ' Reached only after an exception was caught, so Nothing here always goes with IsError =
        ' True.
        Return Nothing

    End Function

    ''' <summary>
    ''' HTTPファイルアップロード処理(転送元ファイルパス指定)
    ''' </summary>
    ''' <param name="pTargetUrl">ターゲットファイルのUrl</param>
    ''' <param name="pLocalFilePath">転送元ファイルのパス</param>
    ''' <remarks></remarks>
    Public Sub HttpFileUpLoad(ByVal pTargetUrl As String, ByVal pLocalFilePath As String)
        ' The target URL is pTargetUrl with the bare local file name appended directly, so
        ' pTargetUrl must end with a slash. For example, a pTargetUrl ending in up/ and a local
        ' path C:\data\a.txt give a URL ending in up/a.txt. WebClient sends it with the PUT verb.
        Try
            '例外処理
            IsError = False

            Dim vobjWebClient As New System.Net.WebClient
            Dim vstrTargetFileUrl As String
            Dim vstrFileName As String
            Dim vbytResult() As Byte

            vstrFileName = System.IO.Path.GetFileName(pLocalFilePath)
            vstrTargetFileUrl = pTargetUrl & vstrFileName

            vbytResult = vobjWebClient.UploadFile(vstrTargetFileUrl, "PUT", pLocalFilePath)

        Catch ex As Exception
            IsError = True
            Dim vobjMyEx As New MyException(Nothing, ex)
            vobjMyEx = Nothing
            Return
        End Try

    End Sub


    ''' <summary>
    ''' HTTPファイルアップロード処理(対話型GUI指定)
    ''' </summary>
    ''' <param name="pTargetUrl">ターゲットファイルのUrl</param>
    ''' <param name="pdlg">転送元ファイルの OpenFileDialog クラス</param>
    ''' <remarks></remarks>
    Public Sub HttpFileUpLoad(ByVal pTargetUrl As String, ByVal pdlg As OpenFileDialog)
        ' Reads the selected file fully into memory and probes the target URL so that an existing
        ' file is not overwritten. It then PUTs the bytes with an explicit Content-Length and
        ' waits for the reply.
        Try
            '例外処理
            IsError = False

            Dim vstrTargetFileUrl As String
            Dim vbytImageFile() As Byte = Nothing
            Dim vReqStream As System.IO.Stream


            Dim vStream As System.IO.Stream = pdlg.OpenFile
            Dim vbr As New System.IO.BinaryReader(vStream)
            Dim vstrFilePath As String = pdlg.SafeFileName
            ' CInt of the stream length limits this to lengths that fit in an Integer; a larger
            ' length overflows, and the error lands in the general Catch below.
            vbytImageFile = vbr.ReadBytes(CInt(vbr.BaseStream.Length))
            vbr.Close()
            vStream.Close()

            ' SafeFileName is the chosen file's name without its folder, joined to pTargetUrl the
            ' same way as in the path overload.
            vstrTargetFileUrl = pTargetUrl & vstrFilePath

            '同名ファイルの存在確認
            Dim vProbe As System.Net.HttpWebResponse = Me.GetWebResponse(vstrTargetFileUrl)
            Dim vExists As Boolean = (vProbe.StatusCode = Net.HttpStatusCode.OK)
            vProbe.Close()
            If vExists Then
                ' Thrown so the MyException Catch below sets IsError without creating a second
                ' wrapper.
                Throw New MyException("既に同じ名前のファイルが存在しています。処理を中止します。")
            End If

            Dim vReq As System.Net.WebRequest
            vReq = System.Net.WebRequest.Create(vstrTargetFileUrl)

            vReq.Method = "PUT"
            vReq.ContentType = "application/x-www-form-urlencoded"
            vReq.ContentLength = vbytImageFile.Length

            vReqStream = vReq.GetRequestStream()
            vReqStream.Write(vbytImageFile, 0, vbytImageFile.Length)
            vReqStream.Close()
            ' The response is read only to complete the request and is closed at once; an HTTP
            ' error status makes GetResponse throw a WebException into the general Catch.
            vReq.GetResponse().Close()

        Catch ex As MyException
            IsError = True
            Return

        Catch ex As Exception
            IsError = True
            Dim vobjMyEx As New MyException(Nothing, ex)
            vobjMyEx = Nothing
            Return
        End Try

    End Sub

    ''' <summary>
    ''' Webのリクエスト
    ''' </summary>
    ''' <param name="pUrl">Webアドレス</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetWebResponse(ByVal pUrl As String) As System.Net.HttpWebResponse
        '対象のサーバファイルを指定する
        Dim vstr対象 As String = pUrl
        Dim vobjWebReq As System.Net.HttpWebRequest
        ' Created outside the Try, so a URL that WebRequest.Create rejects, or one that does not
        ' yield an HttpWebRequest, throws to the caller instead of setting IsError.
        vobjWebReq = DirectCast(System.Net.WebRequest.Create(vstr対象), System.Net.HttpWebRequest)

        'HttpWebResponseを取得
        Dim vobjWebRes As System.Net.HttpWebResponse = Nothing
        Try
            '例外処理
            IsError = False
            vobjWebRes = DirectCast(vobjWebReq.GetResponse(), System.Net.HttpWebResponse)
            Return vobjWebRes

        Catch ex As System.Net.WebException
            ' ProtocolError means the server answered with an HTTP error status. Its response is
            ' returned as an ordinary result with IsError left False, and since vobjWebRes is
            ' still Nothing the Finally does not close it. Callers must check StatusCode
            ' themselves and close the response.
            If ex.Status = System.Net.WebExceptionStatus.ProtocolError Then
                Dim vWebMsg As System.Net.HttpWebResponse
                vWebMsg = DirectCast(ex.Response, System.Net.HttpWebResponse)
                Return vWebMsg
            Else
                ' Other failures, such as name resolution, a refused connection or a timeout, set
                ' IsError and fall through to return Nothing.
                IsError = True
                Dim vobjMyEx As New MyException(Nothing, ex)
                vobjMyEx = Nothing

            End If

        Finally
            '閉じる
            If Not vobjWebRes Is Nothing Then
                vobjWebRes.Close()
            End If

        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' Webサーバからダウンロード
    ''' </summary>
    ''' <param name="pTargetFileUrl">ターゲットファイルのUrl</param>
    ''' <param name="ClientFilePath">クライアントファイル名</param>
    ''' <remarks></remarks>
    Public Sub HttpFileDownLoad(ByVal pTargetFileUrl As String, ByVal ClientFilePath As String)
        ' Copies the response body to the local file one byte at a time until ReadByte returns -1;
        ' FileMode.Create overwrites any existing file. An HTTP error status throws from
        ' GetResponse before the file is opened, so no file is created in that case.
        Try
            '例外処理
            IsError = False

            '対象のサーバファイルを指定する
            Dim vstr対象 As String = pTargetFileUrl
            Dim vobjWebReq As System.Net.HttpWebRequest
            Dim vobjWebRes As System.Net.HttpWebResponse
            Dim vbytsr As IO.Stream
            vobjWebReq = DirectCast(System.Net.WebRequest.Create(vstr対象), System.Net.HttpWebRequest)
            vobjWebRes = DirectCast(vobjWebReq.GetResponse(), System.Net.HttpWebResponse)
            vbytsr = vobjWebRes.GetResponseStream()

            'ダウンロードデータを取得
            Dim vNum As Integer
            Dim vfs As New IO.FileStream(ClientFilePath, IO.FileMode.Create, IO.FileAccess.Write)

            Do While True
                vNum = vbytsr.ReadByte()
                If vNum = -1 Then Exit Do
                vfs.WriteByte(System.Convert.ToByte(vNum))
            Loop

            vfs.Close()
            vbytsr.Close()

        Catch ex As Exception
            ' The URL and local path are attached to the exception's Data before it is wrapped, so
            ' they travel with it.
            ex.Data.Add("pTargetFileUrl", pTargetFileUrl)
            ex.Data.Add("ClientFilePath", ClientFilePath)
            IsError = True
            Dim vobjMyEx As New MyException(Nothing, ex)
            vobjMyEx = Nothing
            Return
        End Try

    End Sub

    ''' <summary>
    ''' Webサーバからダウンロード
    ''' </summary>
    ''' <param name="pTargetFileUrl">ターゲットファイルのUrl</param>
    ''' <param name="pdlg">クライアントファイル名</param>
    ''' <remarks></remarks>
    Public Sub HttpFileDownLoad(ByVal pTargetFileUrl As String, ByVal pdlg As SaveFileDialog)
        ' Does the same byte copy as the path overload, but the destination is the stream from
        ' SaveFileDialog.OpenFile. The dialog must therefore already have been shown and a file
        ' chosen; the stream is opened for writing from the start, replacing the file's contents.
        Try
            '例外処理
            IsError = False

            '対象のサーバファイルを指定する
            Dim vstr対象 As String = pTargetFileUrl
            Dim vobjWebReq As System.Net.HttpWebRequest
            Dim vobjWebRes As System.Net.HttpWebResponse
            Dim vbytsr As IO.Stream
            vobjWebReq = DirectCast(System.Net.WebRequest.Create(vstr対象), System.Net.HttpWebRequest)
            vobjWebRes = DirectCast(vobjWebReq.GetResponse(), System.Net.HttpWebResponse)
            vbytsr = vobjWebRes.GetResponseStream()

            'ダウンロードデータを取得
            Dim vNum As Integer
            Dim vfs As System.IO.Stream = pdlg.OpenFile

            Do While True
                vNum = vbytsr.ReadByte()
                If vNum = -1 Then Exit Do
                vfs.WriteByte(System.Convert.ToByte(vNum))
            Loop

            vfs.Close()
            vbytsr.Close()

        Catch ex As Exception
            IsError = True
            Dim vobjMyEx As New MyException(Nothing, ex)
            vobjMyEx = Nothing
            Return
        End Try

    End Sub


    ''' <summary>
    ''' メッセージの送信 Postメソッドで受信できる
    ''' </summary>
    ''' <param name="pUrl">Webアドレス</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SendPostMsg(ByVal pUrl As String, ByVal pPostMsg As String)
        ' Sends pPostMsg unchanged as the POST body and reads the whole reply as text, using the
        ' system default code page both ways. The caller must supply name=value pairs already
        ' escaped to match the declared content type. Any failure, including an HTTP error status,
        ' returns Nothing with IsError set.
        Dim vReq As System.Net.WebRequest
        Dim vRes As System.Net.WebResponse
        Dim vStream As System.IO.Stream
        Dim vReqStream As System.IO.Stream
        Dim vdata As Byte()
        Dim vsr As System.IO.StreamReader

        Try
            IsError = False

            Dim vstrPostData As String
            vstrPostData = pPostMsg
            ' ContentLength must be the byte count, not the character count; under a double-byte
            ' code page such as Shift_JIS, two kana characters give four bytes.
            vdata = System.Text.Encoding.Default.GetBytes(vstrPostData)

            '初期設定
            vReq = System.Net.WebRequest.Create(pUrl)
            vReq.Method = "POST"
            vReq.ContentType = "application/x-www-form-urlencoded"
            vReq.ContentLength = vdata.Length

            'データの出力
            vReqStream = vReq.GetRequestStream()
            vReqStream.Write(vdata, 0, vdata.Length)
            vReqStream.Close()

            'レスポンスデータのストリームを取得
            vRes = vReq.GetResponse()
            vStream = vRes.GetResponseStream()
            vsr = New System.IO.StreamReader(vStream, System.Text.Encoding.Default)

            '取得データの読込
            Dim vstrSourceCode As String = vsr.ReadToEnd()

            '閉じる
            vsr.Close()

            Return vstrSourceCode

        Catch ex As Exception
            IsError = True
            Dim vobjMyEx As New MyException(Nothing, ex)
            vobjMyEx = Nothing

        Finally

        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' コマンド送信 この場合の戻り値は利用しない
    ''' </summary>
    ''' <param name="pUrl">Webアドレス</param>
    ''' <param name="pCmdMsg">コマンドメッセージ</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SendRequestMsg(ByVal pUrl As String, ByVal pCmdMsg As String)

        ' Issues a GET to pUrl followed by pCmdMsg for its effect on the server. The result is
        ' always Nothing, so success can be read only from IsError.
        Try
            IsError = False

            ' pCmdMsg is appended with no separator or encoding, so the caller supplies "?" or "/"
            ' as needed. GetWebResponse does not throw for HTTP errors; it returns their response,
            ' which sets IsError here and is closed.
            Dim vRes As System.Net.HttpWebResponse = GetWebResponse(pUrl & pCmdMsg)
            If vRes IsNot Nothing Then
                ' Statuses of 400 and above count as failure. HttpWebRequest follows redirects by
                ' default, so a 3xx normally arrives here as the final status it led to.
                If vRes.StatusCode >= 400 Then IsError = True
                vRes.Close()
            End If

            Return Nothing

        Catch ex As Exception
            IsError = True
            Dim vobjMyEx As New MyException(Nothing, ex)
            vobjMyEx = Nothing

        Finally

        End Try

        Return Nothing

    End Function

End Class

''' <summary>
''' Minimal HTTP listener that answers every request with the same HTML acknowledgement and reports
''' each one through Request_Accept. The event is raised on the listener's callback thread, not on
''' the thread that called StartServer, so UI handlers must marshal back to their own thread.
''' </summary>
Public Class HttpServer
    Inherits JalvaNex.Base

    ''' <summary>
    ''' メッセージが飛んできた時に起動する
    ''' </summary>
    ''' <param name="RequestMessage"></param>
    ''' <remarks></remarks>
    Public Event Request_Accept(ByVal RequestMessage As String)

    ''' <summary>
    ''' 戻り値タイプ
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum eReturnType As Int16
        ''' <summary>
        ''' Urlを返す
        ''' </summary>
        ''' <remarks></remarks>
        Url = 0

        ''' <summary>
        ''' Postメソッドで受信したデータを返す
        ''' </summary>
        ''' <remarks></remarks>
        PostMessage = 1
    End Enum

    ''' <summary>
    ''' 戻り値タイプ
    ''' </summary>
    ''' <remarks></remarks>
    Private mReturnType As eReturnType
    ''' <summary>
    ''' Read once per request inside the callback, so a change made while the server runs takes
    ''' effect with the next request.
    ''' </summary>
    Public Property ReturnType() As eReturnType
        Get
            Return mReturnType
        End Get
        Set(ByVal value As eReturnType)
            mReturnType = value
        End Set
    End Property

    ''' <summary>
    ''' 初期化の一部
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' By default the request URL is reported and port 15019 is used; set Port before
        ' StartServer to use another.
        mReturnType = eReturnType.Url
        runServer = True
        IsError = False
        Port = 15019
    End Sub

    ''' <summary>
    ''' HTTPサーバー起動
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub StartServer()
        ' runServer is Shared, so setting it here also affects every other instance. The listener
        ' loop runs on its own thread, so StartServer returns at once.
        runServer = True
        t = New System.Threading.Thread(AddressOf StartListener)
        t.Start()

    End Sub

    ''' <summary>
    ''' 接続準備
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub StartListener()
        ' 複数のプロトコル://ホスト:ポート/パスを指定できる
        Dim vstrPath As String = "http://*:<%Port%>/"
        ' The prefix matches any host name on Port. On Windows a wildcard prefix needs
        ' administrator rights or a URL reservation; otherwise listener.Start throws and the Catch
        ' below sets IsError.
        vstrPath = vstrPath.Replace("<%Port%>", CStr(Port))
        Dim vstrPathList As String() = New String() {vstrPath}
        ' This runs on its own thread, so a failure to start (port in use) is reported here.
        Try
            Call AsyncListener(vstrPathList)
        Catch ex As System.Threading.ThreadAbortException
            ' Close aborts this thread; that is no failure.
        Catch ex As Exception
            IsError = True
            Dim vobjMyEx As New MyException(Nothing, ex)
            vobjMyEx = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' 接続
    ''' </summary>
    ''' <param name="prefixes"></param>
    ''' <remarks></remarks>
    Public Sub AsyncListener(ByVal prefixes() As String)

        listener = New System.Net.HttpListener()

        '接続準備
        For Each prefix As String In prefixes
            listener.Prefixes.Add(prefix)
        Next

        '接続開始
        listener.Start()

        ' Only one BeginGetContext is pending at a time. The loop blocks on its handle until a
        ' request arrives or the listener stops, then checks runServer and queues the next wait.
        Do While runServer

            ' 接続待機を始める。非同期処理のため、BeginGetContext()はすぐに返る
            Dim vRet As IAsyncResult = listener.BeginGetContext(New AsyncCallback(AddressOf Me.AsyncListenerCallback), listener)

            ' WaitHandleを使って、待機する
            vRet.AsyncWaitHandle.WaitOne()

        Loop

        ' Reached only when runServer is found False at the loop check, for example after a
        ' request wakes the loop once the flag has been cleared.
        listener.Close()

    End Sub

    ''' <summary>
    ''' 受信通知デリゲート
    ''' </summary>
    ''' <param name="result"></param>
    ''' <remarks></remarks>
    Public Sub AsyncListenerCallback(ByVal result As IAsyncResult)
        ' Stopping the listener completes its pending wait, with no request to take.
        If Not CType(result.AsyncState, System.Net.HttpListener).IsListening Then Exit Sub
        Try
            ' 非同期のコールバックから、リスナーを取り出す (stateに入れて渡される)
            Dim listener As System.Net.HttpListener = CType(result.AsyncState, System.Net.HttpListener)

            ' EndGetContext with this same result yields the request; if the listener was closed
            ' in the meantime it throws, and the Catch below deals with that.
            Dim ctx As System.Net.HttpListenerContext = listener.EndGetContext(result)

            Dim req As System.Net.HttpListenerRequest = ctx.Request

            ' クライアントから送信されたデータを読み込む
            Dim sRead As New System.IO.StreamReader(req.InputStream, System.Text.Encoding.Default)
            ' The body is decoded with the system default code page whatever charset the client
            ' declared; a GET has an empty body, so PostMessage mode then reports an empty string.
            Dim strMsg As String = sRead.ReadToEnd()

            Dim strReturn As String = ""
            ' The two checks are exclusive; for any value outside the enum, strReturn stays empty.
            If Me.ReturnType = eReturnType.PostMessage Then
                strReturn = strMsg
            End If
            If Me.ReturnType = eReturnType.Url Then
                strReturn = req.Url.ToString()
            End If


            '受信した時のイベント発生
            RaiseEvent Request_Accept(strReturn)

            Dim res As System.Net.HttpListenerResponse = ctx.Response

            ' クライアントに返すメッセージ作成

            Dim strHtmlMsg As String = "<html>[HisK2 WebServer]要求を受け付けました。</html>"
            ' ContentLength64 below takes this encoded byte length, which for the Japanese text is
            ' larger than its character count under a double-byte code page.
            Dim content() As Byte = System.Text.Encoding.Default.GetBytes(strHtmlMsg)

            ' 応答書き込み
            res.ContentLength64 = content.Length
            res.ContentType = "text/html"
            Dim stream As System.IO.Stream = res.OutputStream

            stream.Write(content, 0, content.Length)

            sRead.Close()
            stream.Flush()
            stream.Close()

        Catch ex As Exception
            IsError = True
            Dim vobjMyEx As New MyException(Nothing, ex)
            vobjMyEx = Nothing
            ' A failed request stops the server only when the listener itself has stopped.
            If Not CType(result.AsyncState, System.Net.HttpListener).IsListening Then Me.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Thread created by StartServer; Close aborts it, so Close expects StartServer to have run
    ''' first.
    ''' </summary>
    Dim t As System.Threading.Thread
    ''' <summary>
    ''' Shared, so every HttpServer instance and Close work on the same listener, and the last
    ''' AsyncListener call to assign it wins.
    ''' </summary>
    Private Shared listener As System.Net.HttpListener

    ''' <summary>
    ''' リスナーを閉じる
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Close()
        ' runServer is cleared first so that, should the loop wake before the abort, it exits
        ' instead of waiting again.
        runServer = False
        ' Setting runServer alone would leave the loop blocked in WaitOne until the next request,
        ' so the thread is aborted as well, and the listener is stopped and closed so the port is
        ' freed.
        t.Abort()
        listener.Stop()
        listener.Close()
    End Sub

    Private mPort As Integer
    Public Property Port() As Integer
        Get
            Return mPort
        End Get
        Set(ByVal value As Integer)
            mPort = value
        End Set
    End Property

    ''' <summary>
    ''' Shared by all instances; the constructor, StartServer and Close write it, and the listener
    ''' loop on the other thread reads it.
    ''' </summary>
    Public Shared runServer As Boolean = True


End Class

''' <summary>
''' Keeps the message fields as properties and an SmtpClient created by Connect. SendMail builds a
''' fresh MailMessage from the current property values on each call, so one instance can send
''' several mails.
''' </summary>
Public Class MailSend

    Private mSc As System.Net.Mail.SmtpClient

    Private mstrFrom_Adress As String
    Public Property From_Adress() As String
        Get
            Return mstrFrom_Adress
        End Get
        Set(ByVal value As String)
            mstrFrom_Adress = value
        End Set
    End Property

    Private mstrFrom_Name As String
    Public Property From_Name() As String
        Get
            Return mstrFrom_Name
        End Get
        Set(ByVal value As String)
            mstrFrom_Name = value
        End Set
    End Property

    Private mstrTo_Adress As String
    Public Property To_Adress() As String
        Get
            Return mstrTo_Adress
        End Get
        Set(ByVal value As String)
            mstrTo_Adress = value
        End Set
    End Property

    Private mstrTo_Name As String
    Public Property To_Name() As String
        Get
            Return mstrTo_Name
        End Get
        Set(ByVal value As String)
            mstrTo_Name = value
        End Set
    End Property

    Private mstrMsg_Title As String
    Public Property Msg_Title() As String
        Get
            Return mstrMsg_Title
        End Get
        Set(ByVal value As String)
            mstrMsg_Title = value
        End Set
    End Property

    Private mstrMsg_Body As String
    Public Property Msg_Body() As String
        Get
            Return mstrMsg_Body
        End Get
        Set(ByVal value As String)
            mstrMsg_Body = value
        End Set
    End Property


    ''' <summary>
    ''' サーバー接続
    ''' </summary>
    ''' <param name="pSmtpHostName"></param>
    ''' <param name="pUserID"></param>
    ''' <param name="pPassword"></param>
    ''' <remarks></remarks>
    Public Sub Connect(ByVal pSmtpHostName As String, ByVal pUserID As String, ByVal pPassword As String)
        'SmtpClientオブジェクトを作成し、SMTPホストを指定
        mSc = New System.Net.Mail.SmtpClient
        ' Each Connect replaces the previous client. The Timeout of 100000 milliseconds is 100
        ' seconds; SSL and port are not set here, so SmtpClient's defaults apply.
        With mSc
            .Host = pSmtpHostName
            '資格情報を指定する
            .Credentials = New System.Net.NetworkCredential(pUserID, pPassword)
            'タイムアウト時間を設定
            .Timeout = 100000
        End With

    End Sub
    ''' <summary>
    ''' メール送信(必要なプロパティーをセットした後実行する)
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SendMail()
        ' A failed check shows a message box and returns without sending or raising anything, so
        ' it needs an interactive session to be noticed.
        If CheckAdress() = False Then
            Exit Sub
        End If

        Dim vMainMessage As New System.Net.Mail.MailMessage

        ' 送信処理
        '差出人アドレスとして、From_Adress
        vMainMessage.From = New System.Net.Mail.MailAddress(Me.From_Adress, Me.From_Name)
        vMainMessage.Subject = Msg_Title
        vMainMessage.Body = Msg_Body

        '日本語のメールを送る時、必要なコード
        vMainMessage.BodyEncoding = System.Text.Encoding.Default
        ' Subject and body both use the system default code page, so the mail's charset follows
        ' the machine's regional setting.
        vMainMessage.SubjectEncoding = System.Text.Encoding.Default

        'メールを送信する
        vMainMessage.To.Add(New System.Net.Mail.MailAddress(To_Adress, To_Name))
        ' Needs Connect first, because mSc is Nothing before it and after Close; nothing here
        ' catches, so a Send failure reaches the caller.
        mSc.Send(vMainMessage)

    End Sub

    ''' <summary>
    ''' 閉じる
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Close()
        mSc = Nothing
    End Sub

    ''' <summary>
    ''' 設定されていない項目がないかをチェックする
    ''' </summary>
    ''' <remarks></remarks>
    Private Function CheckAdress() As Boolean
        ' Checks in a fixed order and stops at the first empty field, so each call reports one
        ' missing property at most. In VB, Nothing compares equal to "", so properties never set
        ' fail too.
        If From_Adress = "" Then
            MsgBox("From_Adress　プロパティーが未指定です。", MsgBoxStyle.Critical)
            Return False
        End If
        If From_Name = "" Then
            MsgBox("From_Name　プロパティーが未指定です。", MsgBoxStyle.Critical)
            Return False
        End If
        If To_Adress = "" Then
            MsgBox("To_Adress　プロパティーが未指定です。", MsgBoxStyle.Critical)
            Return False
        End If
        If To_Name = "" Then
            MsgBox("To_Name　プロパティーが未指定です。", MsgBoxStyle.Critical)
            Return False
        End If
        If Msg_Title = "" Then
            MsgBox("Msg_Title　プロパティーが未指定です。", MsgBoxStyle.Critical)
            Return False
        End If
        If Msg_Body = "" Then
            MsgBox("Msg_Body　プロパティーが未指定です。", MsgBoxStyle.Critical)
            Return False
        End If
        Return True

    End Function

End Class

Public Class WebBrowser

    ''' <summary>
    ''' ウェブページを表示するメソッド
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ShowBrowser(ByVal pstrUrl As String)
        ' The string goes to the shell, which opens it with the handler registered for its scheme
        ' or file type; under Mono, which has no such shell, xdg-open does that.
        If Environment.OSVersion.Platform = PlatformID.Unix Then
            System.Diagnostics.Process.Start("xdg-open", pstrUrl)
        Else
            System.Diagnostics.Process.Start(pstrUrl)
        End If
    End Sub

End Class

End Namespace

Public Class WebService
    ''' <summary>
    ''' Ignores context and always returns an empty string.
    ''' </summary>
    Public Function GetRootPath(ByVal context As String)
        Return ""
    End Function
End Class

Namespace Xml

    ''' <summary>
    ''' Setting XmlPath is what loads mDoc, and the setter copies PreserveWhitespace into the new
    ''' document, so PreserveWhitespace must be set before XmlPath.
    ''' </summary>
    Public MustInherit Class XmlBase
        Public mDoc As System.Xml.XmlDocument

        Private _PreserveWhitespace As Boolean
        Property PreserveWhitespace() As Boolean
            Get
                Return _PreserveWhitespace
            End Get
            Set(ByVal Value As Boolean)
                _PreserveWhitespace = Value
            End Set
        End Property

        Private _IsError As Boolean = False
        Property IsError() As Boolean
            Get
                Return _IsError
            End Get
            Set(ByVal Value As Boolean)
                _IsError = Value
            End Set
        End Property

        ''' <summary>
        ''' PreserveWhitespace is assigned before XmlPath for that reason; an empty path skips
        ''' loading and leaves mDoc Nothing until XmlPath is set.
        ''' </summary>
        Public Sub New(Optional ByVal pstrXmlPath As String = "", Optional ByVal pPreserveWhitespace As Boolean = True)

            Me.PreserveWhitespace = pPreserveWhitespace
            If pstrXmlPath <> "" Then
                Me.XmlPath = pstrXmlPath
            End If

        End Sub


        Private mstrXmlPath As String
        Public Property XmlPath() As String
            Get
                Return mstrXmlPath
            End Get
            Set(ByVal value As String)
                Try
                    mstrXmlPath = value
                    ' Each set builds a new document, so a local path that does not exist leaves
                    ' an empty document rather than the previous one, and IsError is not set in
                    ' that case.
                    mDoc = New System.Xml.XmlDocument
                    ' With no resolver, Load does not fetch external DTDs or entities.
                    mDoc.XmlResolver = Nothing
                    mDoc.PreserveWhitespace = Me.PreserveWhitespace
                    '設定XMLファイルの読込

                    If mstrXmlPath.IndexOf("://") > 0 Then
                        mDoc.Load(mstrXmlPath)
                    Else
                        If System.IO.File.Exists(mstrXmlPath) = True Then
                            mDoc.Load(mstrXmlPath)
                        End If
                    End If

                Catch ex As Exception
                    IsError = True
                    ex.Data.Add("XmlPath.Value", value)
                    Dim vobjMyEx As New ExceptionCus.MyException(Nothing, ex)
                    vobjMyEx = Nothing
                Finally
                End Try
            End Set
        End Property

        Private mstrRootName As String
        Public Property RootName() As String
            Get
                Return mstrRootName
            End Get
            Set(ByVal value As String)
                mstrRootName = value
            End Set
        End Property

        Private mstrTableName As String
        Public Property TableName() As String
            Get
                Return mstrTableName
            End Get
            Set(ByVal value As String)
                mstrTableName = value
            End Set
        End Property

        ''' <summary>
        ''' 変換指定指定
        ''' </summary>
        ''' <remarks></remarks>
        Enum e変換
            ''' <summary>
            ''' "."は使えないので、変換を行う
            ''' </summary>
            ''' <remarks></remarks>
            変換

            ''' <summary>
            ''' Xml格納された項目名を変換前の項目に戻す
            ''' </summary>
            ''' <remarks></remarks>
            復元
        End Enum

        ''' <summary>
        ''' "."は使えないので、変換を行う
        ''' </summary>
        ''' <param name="pstrLine"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function Chg禁止文字変換(ByVal pstrLine As String, ByVal p変換 As e変換)

            ' 変換 replaces characters not allowed in XML names with placeholder text, and 復元 puts
            ' back only ":", "+" and "`". For example, A.B:C+D becomes A_B_-_C_Pulas_D, and
            ' restoring that gives A_B:C+D, because "." and the brackets are not restored.
            Dim vstrLine As String = pstrLine
            If p変換 = e変換.変換 Then
                vstrLine = vstrLine.Replace(".", "_")
                vstrLine = vstrLine.Replace(":", "_-_")
                vstrLine = vstrLine.Replace("+", "_Pulas_")
                vstrLine = vstrLine.Replace("`", "_z_")
                vstrLine = vstrLine.Replace("[", "_zz_")
                vstrLine = vstrLine.Replace("]", "_zzz_")
                Return vstrLine

            ElseIf p変換 = e変換.復元 Then
                vstrLine = vstrLine.Replace("_-_", ":")
                vstrLine = vstrLine.Replace("_Pulas_", "+")
                vstrLine = vstrLine.Replace("_z_", "`")
                Return vstrLine

            End If

            ' Reached only when p変換 is neither enum member, for example an integer cast to e変換.
            Return ""

        End Function

    End Class


End Namespace
