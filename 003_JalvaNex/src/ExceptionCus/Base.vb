Imports System.Xml.Serialization
Imports System.Data.OleDb

Namespace ExceptionCus

''' <summary>
''' Holds an exception's details as plain string properties plus ErrorType, so the object can be
''' XML-serialized, while the live Exception stays in mEx.
''' </summary>
<Serializable()> _
Public Class Base

#Region " 構成項目 "
        ''' <summary>
        ''' mEx is the Exception the constructors build. WrtEventLog writes its text and Source.
        ''' </summary>
        Private mEx As System.Exception
        Private mMessage As String
        Private mSource As String
        Private mStackTrace As String
        Private mToStrings As String
        Private mErrorType As MyEnum.eErrorType
#End Region

#Region " プロパティ群 "
        ''' <summary>
        ''' XmlSerializer skips this property, so only the strings and ErrorType reach the XML.
        ''' </summary>
        <XmlIgnore()> _
        Public Property Exception() As System.Exception
            Get
                Return mEx
            End Get
            Set(ByVal Value As System.Exception)
                mEx = Value
            End Set
        End Property

        Public Property Message() As String
            Get
                Return mMessage
            End Get
            Set(ByVal Value As String)
                mMessage = Value
            End Set
        End Property

        Public Property Source() As String
            Get
                Return mSource
            End Get
            Set(ByVal Value As String)
                mSource = Value
            End Set
        End Property

        Public Property StackTrace() As String
            Get
                Return mStackTrace
            End Get
            Set(ByVal Value As String)
                mStackTrace = Value
            End Set
        End Property

        Public Property ToStrings() As String
            Get
                Return mToStrings
            End Get
            Set(ByVal Value As String)
                mToStrings = Value
            End Set
        End Property

        Public Property ErrorType() As MyEnum.eErrorType
            Get
                Return mErrorType
            End Get
            Set(ByVal Value As MyEnum.eErrorType)
                mErrorType = Value
            End Set
        End Property
#End Region

        ''' <summary>
        ''' XmlSerializer needs a public parameterless constructor to deserialize this class.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' A message-only error is marked UserErr. Source, StackTrace and ToStrings stay unset.
        ''' </summary>
        Public Sub New(ByVal message As String)
            mEx = New System.Exception(message)
            Me.Message = message
            Me.ErrorType = MyEnum.eErrorType.UserErr
        End Sub

        ''' <summary>
        ''' Each later non-empty candidate overwrites Message, so the innermost wins. For example,
        ''' pMessage "A" with ex.Message "B" and no inner exception gives "B".
        ''' </summary>
        Public Sub New(ByVal pMessage As String, ByVal ex As System.Exception)
            mEx = New System.Exception(pMessage, ex)
            Dim myString As New MyString

            If myString.Nk(Me.Message) = "" Then
                If myString.Nk(pMessage) <> "" Then : Me.Message = pMessage : End If
                If myString.Nk(ex.Message) <> "" Then : Me.Message = ex.Message : End If

                If ex.InnerException IsNot Nothing Then
                    If myString.Nk(ex.InnerException.Message) <> "" Then : Me.Message = ex.InnerException.Message : End If
                End If
            End If

            ' mEx.InnerException is ex itself, so these values describe the passed exception. ex
            ' must not be Nothing, since both this line and the Message checks dereference it.
            Me.Source = mEx.InnerException.Source
            Me.StackTrace = mEx.InnerException.StackTrace
            Me.ToStrings = mEx.InnerException.ToString
            Me.ErrorType = MyEnum.eErrorType.SystemErr

            myString = Nothing
        End Sub

        'イベントログ書き込み
        Public Sub WrtEventLog()
            ' Writes the full text of mEx as an Error entry with event ID 1000 to the local
            ' machine, using mEx.Source as the source suffix.
            Dim EventLogCus As New EventLogCus

            '例外情報をイベントログに書き込む
            EventLogCus.WrtEventLog(Me.mEx.ToString, 1000, ".", Me.mEx.Source)
        End Sub

End Class

Public Class EventLogCus

    ''' <summary>
    ''' Writes pMessage as an Error entry in the Application log of pWrtTargetServerName, where "."
    ''' means the local machine.
    ''' </summary>
    Public Sub WrtEventLog(ByVal pMessage As String, Optional ByVal pEventID As Integer = 1000, Optional ByVal pWrtTargetServerName As String = ".", Optional ByVal pSourceName As String = "")
        Dim ovEventLog As System.Diagnostics.EventLog
        Dim ovSourceName As String = ""

        'Sourceをアプリ名に変える
        If pSourceName = "" Then
            ' An empty pSourceName gives the fixed application source name. Otherwise that name, a
            ' colon and pSourceName form the source.
            ovSourceName = "HisK2 App"
        Else
            ovSourceName = "HisK2 App:" & pSourceName
        End If

        '例外情報をイベントログに書き込む
        ovEventLog = New System.Diagnostics.EventLog("Application", pWrtTargetServerName, ovSourceName)
        ovEventLog.WriteEntry(pMessage, EventLogEntryType.Error, pEventID)

    End Sub

End Class

End Namespace
