' An exception type that reports itself as soon as it is constructed. Each constructor calls
' ShowMsg, which builds a short message and a detail block (stack trace, source, exception type
' and any Exception.Data entries) and writes both to the event log. It then either shows them in
' an fErrorMsg dialog or, depending on Config, appends the message to a text file. Config reads
' its two switches from HisK2Lib.Config each time ShowMsg runs. Failures inside this reporting are
' caught and passed to WriteExceptionText, which prepends a timestamped entry to a debug file.
Option Strict On
Namespace ExceptionCus
Public Class MyExceptionUI
    Inherits JalvaNex.ExceptionCus.Base

#Region "構造体の定義"
    ''' <summary>
    ''' Holds the two output switches. LoadConfig sets the defaults first (dialog on, text file
    ''' off), so a missing config file leaves them in force.
    ''' </summary>
    Public Structure Config
        Dim ShowDialog As Boolean
        Dim WriteErrorMsgText As Boolean
        Public Sub LoadConfig()
            Try
                ' The path is relative, so it resolves against the process's current directory
                ' (see FileDirectry.File.SetCurrentDir), not the executable's folder.
                Dim tmpPath As String = ".\HisK2Lib.Config"
                Dim tmpFileINfo As New System.IO.FileInfo(tmpPath)

                ShowDialog = True
                WriteErrorMsgText = False

                If System.IO.File.Exists(tmpFileINfo.FullName) Then
                    Dim tmpIni As New JalvaNex.Xml.XmlIni
                    tmpIni.XmlPath = tmpFileINfo.FullName
                    Dim tmpVal As String = ""
                    ' The value is converted to Boolean and back to text, so only text that CBool
                    ' accepts gets through, such as True, False or a number where 0 means False.
                    ' Anything else throws, and the catch below leaves the remaining fields at the
                    ' values already set.
                    tmpVal = CStr(CBool(tmpIni.ReadXml("MyExceptionUI", "ShowDialog").Trim))
                    If tmpVal.Trim <> "" Then
                        ShowDialog = CBool(tmpVal)
                    Else
                        ShowDialog = True
                    End If

                    tmpVal = CStr(CBool(tmpIni.ReadXml("MyExceptionUI", "WriteErrorMsgText").Trim))
                    If tmpVal.Trim <> "" Then
                        WriteErrorMsgText = CBool(tmpVal)
                    Else
                        WriteErrorMsgText = False
                    End If
                End If


            Catch ex As Exception
                ' The failure is logged here instead of rethrown, so ShowMsg continues with
                ' whatever values the fields hold.
                MyExceptionUI.WriteExceptionText(ex)
            End Try
        End Sub
    End Structure
#End Region
#Region " Constructor & Destructor "
    ''' <summary>
    ''' Every constructor ends by calling ShowMsg, so creating the exception logs it and shows it
    ''' before any Throw.
    ''' </summary>
    Public Sub New(ByVal message As String)
        MyBase.New(message)
        ShowMsg()
    End Sub
    Public Sub New(ByVal message As String, ByVal ex As Exception)
        MyBase.New(message, ex)
        ShowMsg()
    End Sub
    ''' <summary>
    ''' Rebuilds the reported exception from XML produced by serializing a Base with
    ''' JalvaNex.Serial.Serialize.
    ''' </summary>
    Public Sub New(ByVal message As String, ByVal ExceptionCus_BaseXml As String, ByVal site As MyEnum.eSite, ByVal DataTableData As System.Data.DataTable)
        MyBase.New(message)
        ' Set before ShowMsg so the report takes the unexpected-error path, which includes the
        ' stack trace and source.
        MyBase.ErrorType = MyEnum.eErrorType.SystemErr
        Dim tmpExceptionCus As JalvaNex.ExceptionCus.Base
        Dim mySerialize As New JalvaNex.Serial.Serialize
        tmpExceptionCus = New JalvaNex.ExceptionCus.Base
        tmpExceptionCus = mySerialize.DeSerializeString(Of JalvaNex.ExceptionCus.Base)(ExceptionCus_BaseXml)

        ' Only these four members are copied from the deserialized object; everything else comes
        ' from MyBase.New(message).
        MyBase.Message = tmpExceptionCus.Message
        MyBase.Source = tmpExceptionCus.Source
        MyBase.StackTrace = tmpExceptionCus.StackTrace
        MyBase.ToStrings = tmpExceptionCus.ToStrings

        tmpExceptionCus = Nothing

        ShowMsg()
    End Sub

#End Region
#Region "コンストラクタ--メイン処理"
    ''' <summary>
    ''' Builds two texts: the dialog message (tmpStrBuilder), and a detail block (tmpStrBuilder02)
    ''' that becomes the form's StackTrace. Data dictionaries are collected separately into a table
    ''' for the form.
    ''' </summary>
    Public Sub ShowMsg()
        Try
            Dim tmpExceptionForm As New fErrorMsg
            Dim tmpStrBuilder02 As New System.Text.StringBuilder
            Dim tmpStrBuilder As New System.Text.StringBuilder
            Dim tmpMyString As New JalvaNex.MyString
            Dim tmpExceptionTraventData As New JalvaNex.ExceptionCus.MyExceptionTraceData
            '------------------------------------------------------------------------------------------------
            '表示するメッセージを生成
            '
            If True Then

                ' UserErr shows only the caller's message, and an empty message after Nk ends
                ' ShowMsg with nothing logged or shown. For any other ErrorType besides SystemErr,
                ' the message stays empty but logging and display still run.
                If ErrorType = MyEnum.eErrorType.UserErr Then

                    'ユーザー任意のメッセージ表示
                    If tmpMyString.Nk(Me.Message) = "" Then
                        Exit Sub
                    End If
                    tmpStrBuilder.Append(Me.Message & vbCrLf)
                    tmpExceptionForm.Massage = tmpStrBuilder.ToString

                ElseIf ErrorType = MyEnum.eErrorType.SystemErr Then

                    tmpStrBuilder.Append("【予期せぬエラーです。】" & vbCrLf)
                    tmpStrBuilder.Append(Me.Message)
                    tmpExceptionForm.Massage = tmpStrBuilder.ToString


                    tmpStrBuilder02.Append("【StackTrace】" & vbCrLf)
                    tmpStrBuilder02.Append(Me.StackTrace & vbCrLf)
                    tmpStrBuilder02.Append("-----------------------------------------------" & vbCrLf)
                    tmpStrBuilder02.Append("【Source】" & vbCrLf)
                    tmpStrBuilder02.Append(Me.Source & vbCrLf)
                    tmpStrBuilder02.Append("-----------------------------------------------" & vbCrLf)
                    tmpStrBuilder02.Append("【例外Type】" & vbCrLf)
                    tmpStrBuilder02.Append(Me.Exception.GetType.ToString & vbCrLf)
                End If


                'メッセージ追加
                'Exception.Data
                If Not Me.Exception Is Nothing Then
                    ' Only the Data header goes into the detail text; the entries themselves go
                    ' into the trace table that the form shows.
                    If Not Me.Exception.Data Is Nothing Then
                        If Me.Exception.Data.Count > 0 Then
                            tmpStrBuilder02.Append("-----------------------------------------------" & vbCrLf)
                            tmpStrBuilder02.Append("【Exception.Data】" & vbCrLf)
                            tmpExceptionTraventData.AddList(Me.Exception.Data)
                        End If
                    End If
                    ' Only one level of InnerException is examined; deeper inner exceptions are
                    ' not walked.
                    If Not Me.Exception.InnerException Is Nothing Then

                        If Not Me.Exception.InnerException.Data Is Nothing Then

                            If Me.Exception.InnerException.Data.Count > 0 Then

                                tmpStrBuilder02.Append("-----------------------------------------------" & vbCrLf)
                                tmpStrBuilder02.Append("【Exception.InnerException.Data】" & vbCrLf)
                                tmpExceptionTraventData.AddList(Me.Exception.InnerException.Data)

                            End If
                        End If
                    End If
                End If
            End If

            'メッセージの生成処理は上記で終了----------------------------------------------------------------------
            Dim tmpAddMessage As String = ""

            If True Then
                tmpExceptionForm.DataTable = tmpExceptionTraventData.TraceDataTable
                tmpExceptionForm.StackTrace = tmpStrBuilder02.ToString
                tmpExceptionForm.ErrorType = Me.ErrorType
            End If
            'エラーログにエラー書き込み
            Dim tmpEventLog As New EventLogCus
            ' Logging happens before the dialog, so the event log entry exists while the modal
            ' dialog is open and also when no dialog is shown.
            tmpEventLog.WrtEventLog(tmpExceptionForm.Massage & vbCrLf & tmpExceptionForm.StackTrace, 10001, ".", "")
            tmpEventLog = Nothing

            'エラーメッセージ表示クラス起動の判断
            '---------------------------------------------------------------------------------
            Dim myConfig As New MyExceptionUI.Config
            ' Config is read again on every report, so edits to HisK2Lib.Config take effect
            ' without a restart.
            myConfig.LoadConfig()
            If myConfig.ShowDialog = True Then
                tmpExceptionForm.ShowDialog()
            Else
                Dim tmpFile As New JalvaNex.FileDirectry.File
                If myConfig.WriteErrorMsgText = True Then
                    ' WriteFile's default SeekOrigin.End appends, so this file collects only the
                    ' message text, not the detail block.
                    tmpFile.WriteFile(tmpExceptionForm.Massage, ".\HisK2Lib.MyExceptionUI.txt")
                End If
                tmpFile = Nothing
            End If

            tmpExceptionForm = Nothing
            tmpMyString = Nothing
            Me.Finalize()
        Catch ex As Exception
            WriteExceptionText(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Formats the exception and its first InnerException with the current time, and writes them in
    ''' front of the existing content of a debug file.
    ''' </summary>
    Public Shared Sub WriteExceptionText(ByVal ex As Exception)
        Dim tmpFileObject As JalvaNex.FileDirectry.File
        Dim tmpMSG As String
        '------------------------------------------
        '
        tmpFileObject = New JalvaNex.FileDirectry.File
        '
        tmpMSG = "----------------------------------------------------------" + vbCrLf
        tmpMSG = tmpMSG + CStr(Now) + ":" + vbCrLf
        tmpMSG = tmpMSG + ex.Message + vbCrLf
        tmpMSG = tmpMSG + ex.StackTrace + vbCrLf
        '
        If Not ex.InnerException Is Nothing Then
            tmpMSG = tmpMSG + "--------InnerException-------------" & vbCrLf
            tmpMSG = tmpMSG + ex.InnerException.Message + vbCrLf
            tmpMSG = tmpMSG + ex.InnerException.StackTrace + vbCrLf

        End If
        '
        ' Mono maps no drive letter, so on Unix the debug file goes to the temp folder instead.
        Dim tmpPath As String = "c:\HisK2Lib.MyExceptionUI.debug.txt"
        If Environment.OSVersion.Platform = PlatformID.Unix Then tmpPath = System.IO.Path.Combine(System.IO.Path.GetTempPath, "HisK2Lib.MyExceptionUI.debug.txt")
        ' Begin with pReWrite False makes WriteFile read the existing file and write this entry in
        ' front of it, so the newest entry comes first.
        tmpFileObject.WriteFile(tmpMSG, tmpPath, System.IO.SeekOrigin.Begin, False)
        tmpFileObject = Nothing

    End Sub
#End Region
End Class
End Namespace
