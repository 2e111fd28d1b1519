' Loads a template file and, for a given key, extracts one template definition of the form
' Key(name,...)<< ... >>. The constructor reads the whole file into memory and records any failure
' in IsError instead of throwing. GetInstanceOf then pulls two things out of that text for the
' key: the template body between "<<" and ">>", and the comma-separated names inside the brackets.
' It writes both into one shared StringTemplate object and returns it, and every failure ends up
' as an error flag.
Imports System.IO
Imports JalvaNex.ExceptionCus

Namespace StringTemplate
    Public Class StringTemplateGroup
#Region "メンバー変数"
        ''' <summary>
        ''' The single result object that GetInstanceOf fills and returns on every call, so each
        ''' call overwrites the body and names left by the call before it.
        ''' </summary>
        Private _st As StringTemplate
        ''' <summary>
        ''' The whole file text, read once by the constructor; GetInstanceOf rewrites it in place on
        ''' each call to normalise line endings.
        ''' </summary>
        Private _TemplateAll As String
        Private _InstanceLines As String
        Private _IsError As Boolean
#End Region
#Region "メソッド"

        '
        ' Constructor
        Public Sub New(ByVal TempletePath As String, ByVal Encoding As System.Text.Encoding)
            Try
                ' No exception leaves the constructor. Callers must check IsError, and while it is
                ' True, GetInstanceOf skips all parsing and returns the error-flagged result.
                IsError = False '初期化
                'チェック---------------------------------
                If System.IO.File.Exists(TempletePath) = False Then
                    Throw New MyException("テンプレートファイル [" & TempletePath & "]　が存在しません。")
                End If

                '読み込み-----------------------------------
                Dim File As New JalvaNex.FileDirectry.File
                _TemplateAll = File.ReadFile(TempletePath, System.IO.SeekOrigin.Begin, Encoding)
                Return
            Catch ex As MyException
                IsError = True
                Return
            Catch ex As Exception
                IsError = True
                Dim biko As New MyException(, ex)
                biko = Nothing
                Return
            Finally

            End Try
        End Sub
#End Region
#Region "プロパティ"
        Public Property IsError() As Boolean
            Get
                Return _IsError
            End Get
            Set(ByVal Value As Boolean)
                _IsError = Value
            End Set
        End Property
#End Region
        Public Function GetInstanceOf(ByVal TempleteKey As String) As StringTemplate
#Region "インスタンスを作成する"
            Try
                If IsError = True Then
                    _st.IsError = True
                    Return _st
                Else
                    Dim MyStr As New MyString
                    ' Chr(255) stands in for CRLF while stray LF and CR characters are removed,
                    ' then CRLF is restored; for example "a" CRLF "b" LF "c" becomes "a" CRLF
                    ' "bc". Repeating this on later calls leaves the text unchanged.
                    _TemplateAll = _TemplateAll.Replace(vbCrLf, Chr(255))
                    _TemplateAll = _TemplateAll.Replace(vbLf, "")
                    _TemplateAll = _TemplateAll.Replace(vbCr, "")
                    _TemplateAll = _TemplateAll.Replace(Chr(255), vbCrLf)
                    _InstanceLines = MyStr.GetWord_LeftFind(_TemplateAll, TempleteKey & "(", ">>", False)
                    If _InstanceLines = "" Then
                        Throw New MyException("インスタンス名 & '(' が存在しません。又は テンプレート終了記号'>>'が存在しません。")
                    Else
                        ' The opening bracket and closing ">>" are added back around the found
                        ' text, so that the later searches for "(" and ">>" still match.
                        _InstanceLines = "(" & _InstanceLines & ">>"
                    End If
                    'オブジェクト定義を取得する-------------------------------------------
                    Dim AryInstanceLime() As String = MyStr.GetStringArray(_InstanceLines)
                    Dim InstanceLimes As String = ""
                    Dim flgEnd As Boolean = False
                    For i As Integer = 0 To AryInstanceLime.Length - 1
                        ' Only the first line that contains "<<" has its trailing spaces removed,
                        ' so the next search for "<<" followed by CRLF still matches when spaces
                        ' follow the marker.
                        If AryInstanceLime(i).IndexOf("<<") > -1 And flgEnd = False Then
                            AryInstanceLime(i) = AryInstanceLime(i).TrimEnd()
                            flgEnd = True
                        End If
                        InstanceLimes = InstanceLimes & AryInstanceLime(i) & vbCrLf
                    Next
                    'テンプレート行を取得する
                    _st.TemplateLines = MyStr.GetWord_LeftFind(InstanceLimes, "<<" & vbCrLf, ">>", False)
                    If _st.TemplateLines = "" Then
                        Throw New MyException("テンプレート開始記号'<<'が存在しません。")
                    End If
                    '色々取得する--------------------------------------------------------------------------
                    '---(ｵﾌﾞｼﾞｪｸﾄ名)<<---
                    Dim TempleteInstance As String = ""
                    TempleteInstance = MyStr.GetWord_LeftFind(_TemplateAll, TempleteKey & "(", "<<", True)
                    TempleteInstance = MyStr.GetWord_LeftFind(TempleteInstance, "(", ")", False)
                    Dim AryTempleteObjName() As String = TempleteInstance.Split(CChar(","))
                    If Not AryTempleteObjName Is Nothing Then
                        Dim mErrMsg As String = "オブジェクト名が取得できませんでした。想定される原因は、" & vbCrLf & _
                            "'インスタンス名(ｵﾌﾞｼﾞｪｸﾄ名,・・・)'の書式になって無い場合"
                        If AryTempleteObjName Is Nothing Then
                            Throw New MyException(mErrMsg)
                        ElseIf AryTempleteObjName.Length = 0 Then
                            Throw New MyException(mErrMsg)
                        ElseIf AryTempleteObjName(0) = "" Then
                            Throw New MyException(mErrMsg)
                        End If
                    End If

                    _st.TemlObjName = MyStr.GetArrayAllStringTrim(AryTempleteObjName)

                    Return _st
                End If
            Catch ex As MyException
                ' Both this group and the returned object are marked as failed, so a bad key makes
                ' later calls return the error flag at once.
                IsError = True
                _st.IsError = True
                Return _st
            Catch ex As Exception
                IsError = True
                Dim biko As New MyException(, ex)
                biko = Nothing
                _st.IsError = True
                Return _st
            Finally

            End Try
#End Region
        End Function
    End Class
End Namespace
