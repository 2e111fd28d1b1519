Imports System.Net
Imports System.IO
Imports JalvaNex.ExceptionCus

Namespace Web
    Public Class FtpClient
        Inherits Base
#Region "メンバー変数"
        Private mFtpServer As String
        Private mFtpUid As String
        Private mFtpPwd As String
        Private mFtpDir As String
        Private mstrFtpFileName As ArrayList
        Private mstrSaveLocalDir As String
#End Region

#Region "プロパティ"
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
        Public Property SaveLocalDir() As String
            Set(ByVal strName As String)
                mstrSaveLocalDir = strName
            End Set
            Get
                Return mstrSaveLocalDir
            End Get
        End Property
#End Region
        Public Enum eRunType
            UpLoad = 0
            DownLoad = 1
        End Enum
        Public Sub Run(ByVal pRunType As eRunType)
            Try
                Dim MyStr As New MyString
                Dim MyWeb As New WebClient
                MyWeb.Credentials = New System.Net.NetworkCredential(FtpUid, FtpPwd)
                Dim x As Short = 0
                For x = 0 To FtpFileName.Count - 1
                    ' Entries that MyStr.Nk turns into an empty string are skipped rather than
                    ' ending the loop.
                    If MyStr.Nk(FtpFileName(x)) <> "" Then
                        Select Case pRunType
                            Case eRunType.UpLoad
                                Dim LocalFileInfo As IO.FileInfo = Nothing
                                LocalFileInfo = New IO.FileInfo(FtpFileName(x).ToString)
                                MyWeb.UploadFile(FtpServer & FtpDir & LocalFileInfo.Name, FtpFileName.Item(x))
                            Case eRunType.DownLoad
                                ' For a download, each entry must be a bare file name. It is used
                                ' both for the remote address and the local path, so SaveLocalDir
                                ' must end with a separator.
                                MyWeb.DownloadFile(FtpServer & FtpDir & FtpFileName(x), SaveLocalDir & FtpFileName(x))
                        End Select
                    End If
                Next
                MyWeb.Dispose()
                MyStr = Nothing
            Catch ex As Exception
                Me.IsError = True
                Dim biko As New MyException(, ex)
                biko = Nothing
            End Try
        End Sub
    End Class
End Namespace
