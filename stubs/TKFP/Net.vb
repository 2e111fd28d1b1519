' Stand-in for the TKFP FTP library's TKFP.Net namespace (not in the repository and served by no
' registry): only the members JalvaNex's Web/Ftp.vb calls. The FTP work is handed on to FluentFTP;
' the protocol lines it sends and receives are raised as MessageSend / MessageReceive.
Namespace Net

    Public Enum ConnectionModes
        Passive
    End Enum

    Public Enum ListType
        Listing
    End Enum

    Public Enum TransferTypes
        Binary
    End Enum

    Public Class UnixListDataLoader
    End Class

    Public Class BasicFtpLogon
        Friend ReadOnly UserId As String
        Friend ReadOnly Password As String
        Public Sub New(ByVal pUserId As String, ByVal pPassword As String)
            Me.UserId = pUserId
            Me.Password = pPassword
        End Sub
    End Class

    Public Class MessageArgs
        Inherits EventArgs
        Public ReadOnly Message As String
        Friend Sub New(ByVal pMessage As String)
            Me.Message = pMessage
        End Sub
    End Class

    Public Class FtpClient
        Public Event MessageSend(ByVal sender As Object, ByVal e As MessageArgs)
        Public Event MessageReceive(ByVal sender As Object, ByVal e As MessageArgs)

        Public ConnectionMode As ConnectionModes = ConnectionModes.Passive
        Public ListType As ListType = ListType.Listing
        Public ListCacheValidityInterval As Integer
        Public FileSystemCacheValidityInterval As Integer
        Public ListDataLoader As UnixListDataLoader

        Friend ReadOnly Client As FluentFTP.FtpClient

        Public Sub New(ByVal pLogon As BasicFtpLogon, ByVal pHost As String, ByVal pPort As Integer)
            Me.Client = New FluentFTP.FtpClient(pHost, pLogon.UserId, pLogon.Password, pPort)
            Me.Client.LegacyLogger = AddressOf Me.Log
        End Sub

        Private Sub Log(ByVal pLevel As FluentFTP.FtpTraceLevel, ByVal pLine As String)
            If pLine.StartsWith("Command:") Then
                RaiseEvent MessageSend(Me, New MessageArgs(pLine.Substring(8).Trim & vbCrLf))
            ElseIf pLine.StartsWith("Response:") Then
                RaiseEvent MessageReceive(Me, New MessageArgs(pLine.Substring(9).Replace("Response: ", "").Trim & vbCrLf))
            End If
        End Sub

        Public ReadOnly Property IsEncrypted() As Boolean
            Get
                Return Me.Client.IsEncrypted
            End Get
        End Property

        Public Function Connect() As Boolean
            Try
                Me.Client.Connect()
                Return True
            Catch ex As Exception
                RaiseEvent MessageReceive(Me, New MessageArgs(ex.Message & vbCrLf))
                Return False
            End Try
        End Function

        Public Sub Close()
            Me.Client.Dispose()
        End Sub
    End Class

End Namespace
