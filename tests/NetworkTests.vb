Imports JalvaNex.Web

''' <summary>Local servers on 127.0.0.1: an FTP server (port 21, as Ftp.vb uses) and an SMTP sink (port 25).</summary>
Public Class LocalServers
    Implements IDisposable
    ''' <summary>
    ''' Root served by the FTP server; tests read it directly to see what each FTP call did.
    ''' </summary>
    Public ReadOnly FtpDir As String = Path.Combine(StartupPath, "ftproot")
    ''' <summary>
    ''' Handed to the SMTP server's Mailbox handler, which stores each message as a maildir file.
    ''' </summary>
    Public ReadOnly MailDir As String = Path.Combine(StartupPath, "maildir")
    Private ReadOnly _Servers As New List(Of Process)

    ''' <summary>
    ''' Wiping both directories keeps files from an earlier run from satisfying an assertion; the
    ''' mail directory is left for the SMTP server to create.
    ''' </summary>
    Public Sub New()
        For Each lDir In {FtpDir, MailDir}
            If Directory.Exists(lDir) Then Directory.Delete(lDir, True)
        Next
        Directory.CreateDirectory(FtpDir)
        ' The FTP server gets write permission, the user and password RunFtp sends, and FtpDir as
        ' root.
        For Each lServer In {"pyftpdlib -i 127.0.0.1 -p 21 -w -u user -P pass -d " & FtpDir, "aiosmtpd -n -l 127.0.0.1:25 -c aiosmtpd.handlers.Mailbox " & MailDir}
            ' exec replaces the shell with python, so Kill in Dispose stops the server itself.
            _Servers.Add(Process.Start("/bin/sh", "-c 'exec /usr/bin/python3 -m " & lServer & " 2>/dev/null'"))
        Next
        ' A fixed pause with no readiness check; a slower server start makes the first tests fail
        ' to connect.
        Threading.Thread.Sleep(1500)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each lServer In _Servers
            lServer.Kill()
        Next
    End Sub
End Class

''' <summary>JalvaNex's network jobs against servers on this machine.</summary>
Public Class NetworkTests
    Implements IClassFixture(Of LocalServers)
    ''' <summary>
    ''' xUnit shares one LocalServers across the class, so server files persist from test to test.
    ''' </summary>
    Private ReadOnly _Servers As LocalServers
    Private ReadOnly _Local As String = Path.Combine(StartupPath, "ftplocal")

    Public Sub New(ByVal pServers As LocalServers)
        _Servers = pServers
        Directory.CreateDirectory(_Local)
    End Sub

    ''' <summary>
    ''' Returns the path so a call can sit inline in a file list; reusing a name rewrites the file,
    ''' as a.txt goes from "one" to "three".
    ''' </summary>
    Private Function LocalFile(ByVal pName As String, ByVal pText As String) As String
        File.WriteAllText(Path.Combine(_Local, pName), pText)
        Return Path.Combine(_Local, pName)
    End Function

    ''' <summary>
    ''' pAfter is set only for renames, its names paired by position with pFiles; the Ftp object is
    ''' returned so the caller can read FtpErrNo.
    ''' </summary>
    Private Function RunFtp(ByVal pMode As Ftp.eMode, ByVal pFiles As String(), Optional ByVal pAfter As String() = Nothing, Optional ByVal pHost As String = "127.0.0.1") As Ftp
        Dim lFtp As New Ftp With {.FtpServer = pHost, .FtpUid = "user", .FtpPwd = "pass", .FtpDir = "/", .LogFormVisible = False}
        lFtp.FtpFileName = New ArrayList(pFiles)
        If pAfter IsNot Nothing Then lFtp.FtpFileNameAfter = New ArrayList(pAfter)
        lFtp.FtpServerAction(pMode)
        Return lFtp
    End Function

    ''' <summary>
    ''' Order matters: a.txt must exist on the server to be renamed, and b.txt to be deleted.
    ''' </summary>
    <Fact> Public Sub FtpAddsOverwritesRenamesAndDeletesFiles()
        Dim lServer As String = _Servers.FtpDir
        Assert.Equal(0, RunFtp(Ftp.eMode.cAdd, {LocalFile("a.txt", "one"), LocalFile("b.txt", "two")}).FtpErrNo)
        Assert.Equal("two", File.ReadAllText(Path.Combine(lServer, "b.txt")))
        Assert.Equal(0, RunFtp(Ftp.eMode.cEdi, {LocalFile("a.txt", "three")}).FtpErrNo)
        Assert.Equal("three", File.ReadAllText(Path.Combine(lServer, "a.txt")))
        Assert.Equal(0, RunFtp(Ftp.eMode.cReName, {"a.txt"}, {"c.txt"}).FtpErrNo)
        Assert.True(File.Exists(Path.Combine(lServer, "c.txt")) And Not File.Exists(Path.Combine(lServer, "a.txt")))
        ' A missing rename source is expected to yield FtpErrNo 55, not an exception.
        Assert.Equal(55, RunFtp(Ftp.eMode.cReName, {"missing.txt"}, {"d.txt"}).FtpErrNo)
        Assert.Equal(0, RunFtp(Ftp.eMode.cDel, {"b.txt"}).FtpErrNo)
        Assert.False(File.Exists(Path.Combine(lServer, "b.txt")))
    End Sub

    <Fact> Public Sub FtpShowsTheProtocolInItsLogAndReportsAFailedConnect()
        Dim lFtp As New Ftp With {.FtpServer = "127.0.0.1", .FtpUid = "user", .FtpPwd = "pass", .FtpDir = "/", .LogFormVisible = True}
        lFtp.FtpFileName = New ArrayList({LocalFile("log.txt", "x")})
        lFtp.FtpServerAction(Ftp.eMode.cAdd)
        ' Last picks the newest log form if older ones are still open.
        Dim lLog As JalvaNex.fFtpLog = Application.OpenForms.OfType(Of JalvaNex.fFtpLog).Last
        Assert.Contains("STOR /log.txt", lLog.txtFtpLog.Text)
        ' 230 is the standard FTP reply to a successful login.
        Assert.Contains("230", lLog.txtFtpLog.Text)
        Assert.Equal("処理完了しました。", lLog.StatasBar.Text)
        lLog.OK_Button.PerformClick()
        Assert.Equal(1, RunFtp(Ftp.eMode.cAdd, {LocalFile("x.txt", "x")}, pHost:="127.0.0.2").FtpErrNo)
    End Sub

    <Fact> Public Sub FtpClientUploadsAndDownloads()
        Dim lClient As New JalvaNex.Web.FtpClient With {.FtpServer = "ftp://127.0.0.1", .FtpDir = "/", .FtpUid = "user", .FtpPwd = "pass"}
        lClient.FtpFileName = New ArrayList({LocalFile("up.txt", "uploaded")})
        lClient.Run(JalvaNex.Web.FtpClient.eRunType.UpLoad)
        Assert.Equal("uploaded", File.ReadAllText(Path.Combine(_Servers.FtpDir, "up.txt")))
        ' Placed straight in the server root so the download does not depend on the upload.
        File.WriteAllText(Path.Combine(_Servers.FtpDir, "down.txt"), "served")
        lClient.FtpFileName = New ArrayList({"down.txt"})
        lClient.SaveLocalDir = _Local & "/"
        lClient.Run(JalvaNex.Web.FtpClient.eRunType.DownLoad)
        Assert.Equal("served", File.ReadAllText(Path.Combine(_Local, "down.txt")))
        Assert.False(lClient.IsError)
    End Sub

    <Fact> Public Sub HttpClientTalksToHttpServer()
        ' Port 15019 is reused by the browser test, which works only because Finally closes this
        ' server.
        Dim lServer As New HttpServer With {.Port = 15019, .ReturnType = HttpServer.eReturnType.PostMessage}
        Dim lReceived As New List(Of String)
        AddHandler lServer.Request_Accept, Sub(m) lReceived.Add(m)
        lServer.StartServer()
        Threading.Thread.Sleep(500)
        Try
            Dim lHttp As New Http
            Dim lUrl As String = "http://127.0.0.1:15019/"
            For i As Integer = 1 To 3
                Assert.Contains("[HisK2 WebServer]", lHttp.GetHtmlSource(lUrl & "page"))
            Next
            Assert.Contains("[HisK2 WebServer]", CStr(lHttp.SendPostMsg(lUrl & "post", "name=value")))
            lHttp.HttpFileUpLoad(lUrl, LocalFile("put.txt", "put body"))
            ' Switched while the server runs: this upload is then reported as the base URL plus
            ' the file name.
            lServer.ReturnType = HttpServer.eReturnType.Url
            lHttp.HttpFileUpLoad(lUrl, LocalFile("b.txt", "b"))
            Assert.Contains(lUrl & "b.txt", lReceived)
            lHttp.HttpFileDownLoad(lUrl & "file", Path.Combine(_Local, "got.html"))
            Assert.Contains("[HisK2 WebServer]", File.ReadAllText(Path.Combine(_Local, "got.html")))
            Assert.Equal(Net.HttpStatusCode.OK, lHttp.GetWebResponse(lUrl).StatusCode)
            lHttp.SendRequestMsg(lUrl, "?cmd=1")
            Assert.False(lHttp.IsError)
            ' These arrived under PostMessage, which passed the posted text and the uploaded
            ' file's contents to the handler.
            Assert.Contains("name=value", lReceived)
            Assert.Contains("put body", lReceived)
        Finally
            lServer.Close()
        End Try
        ' A refused connection shows Close stopped the listener.
        Assert.ThrowsAny(Of Net.Sockets.SocketException)(Function() New Net.Sockets.TcpClient("127.0.0.1", 15019))
    End Sub

    <Fact> Public Sub HttpFileUpLoadFromADialogPutsEveryFile()
        ' A server where no file exists yet (404) and PUT stores one (201), for three uploads.
        Dim lListener As New Net.HttpListener
        lListener.Prefixes.Add("http://127.0.0.1:15021/")
        lListener.Start()
        Dim lPuts As New List(Of String)
        Call New Threading.Thread(Sub()
                                      ' Nine requests are answered, the uploads' and the
                                      ' commands'; every non-PUT gets 404.
                                      For i As Integer = 1 To 9
                                          Dim c As Net.HttpListenerContext = lListener.GetContext()
                                          If c.Request.HttpMethod = "PUT" Then lPuts.Add(New StreamReader(c.Request.InputStream).ReadToEnd)
                                          c.Response.StatusCode = If(c.Request.HttpMethod = "PUT", 201, 404)
                                          c.Response.Close()
                                      Next
                                  End Sub) With {.IsBackground = True}.Start()
        Try
            Dim lHttp As New Http
            For i As Integer = 1 To 3
                ' The dialog is never shown; its FileName supplies the file, rewritten with new
                ' text each time.
                lHttp.HttpFileUpLoad("http://127.0.0.1:15021/", New OpenFileDialog With {.FileName = LocalFile("up.txt", "take " & i)})
            Next
            Assert.Equal({"take 1", "take 2", "take 3"}, lPuts)
            ' A command the server refuses (404) is reported, each time.
            For i As Integer = 1 To 3
                ' IsError must be set on each failed call, not only the first.
                lHttp.SendRequestMsg("http://127.0.0.1:15021/", "?cmd=" & i)
                Assert.True(lHttp.IsError)
            Next
        Finally
            lListener.Stop()
        End Try
    End Sub

    <Fact> Public Sub HttpServerReportsABusyPort()
        ' Holding the port on all addresses makes StartServer's bind fail.
        Dim lTaken As New Net.Sockets.TcpListener(Net.IPAddress.Any, 15024)
        lTaken.Start()
        Try
            Quietly(Sub()
                        Dim lBusy As New HttpServer With {.Port = 15024}
                        lBusy.StartServer()
                        ' Gives the start attempt time to fail before IsError is read.
                        Threading.Thread.Sleep(1000)
                        Assert.True(lBusy.IsError)
                    End Sub)
        Finally
            lTaken.Stop()
        End Try
    End Sub

    <Fact> Public Sub ShowBrowserOpensTheUrlInTheBrowser()
        Dim lServer As New HttpServer With {.Port = 15019}
        Dim lReceived As New List(Of String)
        AddHandler lServer.Request_Accept, Sub(m) lReceived.Add(m)
        lServer.StartServer()
        ' A curl command as BROWSER turns opening the URL into one silent request to the local
        ' server.
        Environment.SetEnvironmentVariable("BROWSER", "curl -s -o /dev/null %s")
        Try
            Call New WebBrowser().ShowBrowser("http://127.0.0.1:15019/opened")
            ' Polls every 100 ms for up to 5 seconds.
            For i As Integer = 1 To 50
                If lReceived.Count > 0 Then Exit For
                Threading.Thread.Sleep(100)
            Next
            Assert.Equal({"http://127.0.0.1:15019/opened"}, lReceived)
        Finally
            ' Cleared so later processes do not inherit it.
            Environment.SetEnvironmentVariable("BROWSER", Nothing)
            lServer.Close()
        End Try
    End Sub

    <Fact> Public Sub MailSendDeliversSubjectAndBody()
        Dim lMail As New MailSend With {.From_Adress = "rec@example.org", .From_Name = "Rec", .To_Adress = "me@example.org", .To_Name = "Me", .Msg_Title = "Take 1", .Msg_Body = "Recorded."}
        lMail.Connect("127.0.0.1", "user", "pass")
        lMail.SendMail()
        ' Single holds because the fixture wiped MailDir and only this test sends mail.
        Dim lMessage As String = File.ReadAllText(Directory.GetFiles(Path.Combine(_Servers.MailDir, "new")).Single)
        Assert.Contains("Subject: Take 1", lMessage)
        ' The body is matched in Base64 of its UTF-8 bytes.
        Assert.Contains(Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes("Recorded.")), lMessage)
    End Sub
End Class
