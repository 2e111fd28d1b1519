' Stand-in for the TKFP FTP library's TKFP.IO namespace: only the members JalvaNex's Web/Ftp.vb
' calls, handing the work on to FluentFTP through TKFP.Net.FtpClient.
Namespace IO

    Public Class DirectoryInfo
        Public ReadOnly FtpClient As Net.FtpClient
        Public ReadOnly FullName As String

        Public Sub New(ByVal pFtpClient As Net.FtpClient, ByVal pPath As String)
            Me.FtpClient = pFtpClient
            Me.FullName = If(pPath.EndsWith("/"), pPath, pPath & "/")
        End Sub

        ' Nothing is cached, so there is nothing to refresh.
        Public Sub Refresh()
        End Sub
    End Class

    Public Class FileInfo
        Private ReadOnly _FtpClient As Net.FtpClient
        Private ReadOnly _Path As String
        Public TransferType As Net.TransferTypes = Net.TransferTypes.Binary

        Public Sub New(ByVal pFtpClient As Net.FtpClient, ByVal pPath As String)
            Me._FtpClient = pFtpClient
            Me._Path = pPath
        End Sub

        Public ReadOnly Property Exists() As Boolean
            Get
                Return Me._FtpClient.Client.FileExists(Me._Path)
            End Get
        End Property

        Public Sub ReadFrom(ByVal pLocalPath As String)
            Me._FtpClient.Client.UploadFile(pLocalPath, Me._Path, FluentFTP.FtpRemoteExists.Overwrite)
        End Sub

        Public Sub Delete()
            Me._FtpClient.Client.DeleteFile(Me._Path)
        End Sub

        ' A name without "/" stays in the file's own directory.
        Public Sub ReName(ByVal pNewName As String)
            If Not pNewName.StartsWith("/") Then pNewName = Me._Path.Substring(0, Me._Path.LastIndexOf("/") + 1) & pNewName
            Me._FtpClient.Client.Rename(Me._Path, pNewName)
        End Sub
    End Class

End Namespace
