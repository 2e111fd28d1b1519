' Fills a text template with values from strings, Hashtables, user objects, DataTables, DataViews,
' lists and arrays, then turns it into the final text. A caller sets TemlObjName and
' TemplateLines, calls SetAttribute once per named object, and reads the result through ToString.
' SetAttribute first fills "$name$" and "$name.member$" placeholders for single values. It then
' makes a line-loop pass and a CSV-loop pass: each cuts a loop body out, expands it once per row
' through a type-specific SetAttribute_ helper, and splices the rows back in. Row-level $if(a=b)$
' … $else$ … $endif$ blocks are settled by GetIfCondition and GetIfConditionEdit, and blocks that
' cannot be decided yet wait until ToString. Errors caught by the MyException and Exception
' handlers set the shared IsError flag, after which SetAttribute does nothing and ToString returns
' an empty string.
Imports JalvaNex.Tools
Imports JalvaNex.ExceptionCus
Imports System.Reflection

Namespace StringTemplate
''' <summary>
''' All working state lives in the instance, and TemplateLines is rewritten in place by every
''' SetAttribute call and by ToString. As a Structure it is copied on assignment, so every call must
''' go to the same variable.
''' </summary>
Public Structure StringTemplate

    ''' <summary>
    ''' SetAttribute loops from LineLoop to CsvLoop and matches them as 0 and 1. The line-loop pass
    ''' therefore always runs first, and these implicit values must not change.
    ''' </summary>
    Enum eFuncType
        LineLoop
        CsvLoop
    End Enum
    ''' <summary>
    ''' This is a sticky failure flag set by catch handlers throughout the structure. While it is
    ''' True, SetAttribute returns at once and ToString yields "". It stays True until a caller
    ''' assigns False.
    ''' </summary>
    Private _IsError As Boolean
    Public Property IsError() As Boolean
        Get
            Return _IsError
        End Get
        Set(ByVal Value As Boolean)
            _IsError = Value
        End Set
    End Property

    ''' <summary>
    ''' This is the text put between CSV loop rows. SetAttribute replaces Nothing or "" with ","
    ''' before any loop runs.
    ''' </summary>
    Private _Separator As String
    Property Separator() As String
        Get
            Return _Separator
        End Get
        Set(ByVal Value As String)
            _Separator = Value
        End Set
    End Property

    Public dmy As Object
    ''' <summary>
    ''' These are the names SetAttribute accepts. It must be filled before the first SetAttribute
    ''' call, and a name not found in it makes that call fail and set IsError.
    ''' </summary>
    Public TemlObjName() As String
    ''' <summary>
    ''' The template goes in here and the result comes out here. It must be set before the first
    ''' SetAttribute call, and after ToString it holds the finished text.
    ''' </summary>
    Public TemplateLines As String
    ''' <summary>
    ''' These are the start and end tags of the loop kind being processed, e.g. "&lt;$rows&gt;" and
    ''' "&lt;/$rows&gt;" in the line pass or "&lt;$rows:csv&gt;" and "&lt;/$rows:csv&gt;" in the CSV
    ''' pass. ChkTemplateLines reads them, so SetAttribute sets them first.
    ''' </summary>
    Private _LooStart, _LoopEnd As String
    Private _LoopTagInnerText As String
    ''' <summary>
    ''' GetIfCondition sets this to True when a condition still holds an unfilled "$" placeholder
    ''' and evaluation is put off.
    ''' </summary>
    Private _IfCancel As Boolean
    ''' <summary>
    ''' SetAttribute_AfterChange builds the leftover-"$" banner here and rebuilds it on each call.
    ''' </summary>
    Private _ErrMsg As System.Text.StringBuilder

'    ******************************************************************************************************************
'       * 機能：属性値設定
'       * 機能説明：ループ・・・インスタンス名・フィールド名のみの行は強制的にインスタンスに関する繰返し文字列とする
'       *                       それ以外は繰返し指示子にて動作を変える
'       * ************************************　注意　******************************************
'       * インスタンス名・フィールド名のみの行は強制的にインスタンスに関する繰返し文字列とする
'       * インスタンス名に関する繰返し文字列は、開始:<$インスタンス名>　　終了:</$インスタンス名>のタグを使用
'       * ループ繰返し文字列は、ＣＲＬＦを含んで記述必要
'       *
'       * セパレートループ文字列は、開始:<$インスタンス名:csv>　　終了:</$インスタンス名:csv>タグを使用
'       * セパレートループの場合は、繰返し文字列の改行コード(\r\n)は不要(内部的にセパレータ文字が改行コード内に含む)
'       * *************************************************************************************
'    ******************************************************************************************************************
    Sub SetAttribute(ByVal ReceiveObjName As String, ByVal ReceiveObj As Object)

        Try
            ' A failure in an earlier call blocks every later one, so ToString will return "" for
            ' the whole template.
            If IsError = True Then Exit Sub

            IsError = False

            ' VB treats Nothing as equal to "", so an unset Separator also becomes ",".
            If Separator = "" Then Separator = ","


            Dim iMystr As New MyString
            ' A name that FindArraiCount reports zero times in TemlObjName is rejected. The
            ' MyException is caught below, so the caller sees the failure only through IsError.
            If iMystr.FindArraiCount(TemlObjName, ReceiveObjName) = 0 Then
                Throw New MyException("指定されたオブジェクト名 '" & ReceiveObjName & "' が インスタンス名直後の（）内に存在しません。")
            End If

            ' A plain string fills every "$name$", inside loop bodies as well.
            If TypeOf ReceiveObj Is String Then
                TemplateLines = TemplateLines.Replace("$" & ReceiveObjName & "$", CType(ReceiveObj, String))
            End If
            ' Each key fills "$name.key$". For example, key "Id" with value 5 under name "rec"
            ' turns "$rec.Id$" into "5". The key is trimmed both for the placeholder and for the
            ' lookup.
            If TypeOf ReceiveObj Is Hashtable Then
                Dim wObj As Hashtable
                Dim FieldName, FieldKey As String

                wObj = New Hashtable
                wObj = CType(ReceiveObj, Hashtable)
                For Each FieldKey In wObj.Keys
                    FieldName = Trim(FieldKey)
                    TemplateLines = TemplateLines.Replace("$" & ReceiveObjName & "." & FieldName & "$", CType(wObj(FieldName), String))
                Next
            End If

            ' Types whose full name lacks "System." are treated as user classes, and their
            ' properties and fields are filled into the whole template. This runs before loop
            ' expansion. So a "$name.member$" inside a loop body that matches a member of the
            ' object itself gets that object's value, not a row's.
            If ReceiveObj.GetType.ToString.IndexOf("System.") = -1 Then
                TemplateLines = SetAttribute_UserClass(ReceiveObjName, ReceiveObj)
            End If

            Dim EndInstanceTag As String
            Dim ParamLine As String
            ' There are two passes, line loops and then CSV loops, and each pass expands every
            ' loop of this name.
            For eFunc As eFuncType = eFuncType.LineLoop To eFuncType.CsvLoop

                Select Case CType(eFunc, Integer)
                    Case 0
                        _LooStart = "<$" & ReceiveObjName & ">"
                        _LoopEnd = "</$" & ReceiveObjName & ">"
                        ' This rewrites each line that holds a loop tag down to the bare tag. The
                        ' CRLF-suffixed lookups below depend on that. On a malformed tag line it
                        ' sets IsError, returns False and SetAttribute stops.
                        If ChkTemplateLines() = False Then Exit Sub
                        ' An end tag on the last line gets the line break that the lookups below
                        ' expect.
                        If TemplateLines.EndsWith(_LoopEnd) Then TemplateLines = TemplateLines & vbCrLf
                    Case 1
                        _LooStart = "<$" & ReceiveObjName & ":csv>"
                        _LoopEnd = "</$" & ReceiveObjName & ":csv>"
                End Select

                ' Start and end tags must both be present or both be absent. A lone tag throws,
                ' which sets IsError and ends this call.
                If TemplateLines.IndexOf(_LooStart) > -1 Then
                    If TemplateLines.IndexOf(_LoopEnd) = -1 Then
                        EndInstanceTag = String.Format("繰返開始文字列[{0}]に対応する繰返終了文字列が存在しません。", _LooStart)
                        Throw New MyException(EndInstanceTag)
                    End If
                End If

                If TemplateLines.IndexOf(_LoopEnd) > -1 Then
                    If TemplateLines.IndexOf(_LooStart) = -1 Then
                        EndInstanceTag = String.Format("繰返終了文字列[{0}]に対応する繰返開始文字列が存在しません。", _LoopEnd)
                        Throw New MyException(EndInstanceTag)
                    End If
                End If

                ' Each turn cuts out one loop body, expands it and splices the rows back in. It
                ' repeats until no start tag for this name remains.
                Do Until TemplateLines.IndexOf(_LooStart) = -1
                    ParamLine = ""

                    Select Case CType(eFunc, Integer)
                        Case 0
                            ' With the tags on their own lines, the body lies between
                            ' "<$name>"+CRLF and "</$name>"+CRLF and keeps its last CRLF. For
                            ' example, "<$r>\r\n$r$\r\n</$r>\r\n" gives "$r$\r\n", and the whole
                            ' block becomes "<%LoopVal%>".
                            _LoopTagInnerText = iMystr.GetWord_LeftFind(TemplateLines, _LooStart & vbCrLf, _LoopEnd & vbCrLf, False)
                            ParamLine = _LoopTagInnerText
                            ' The marker ends each row's copy. SetAttribute_AfterChange strips it
                            ' together with the line breaks that follow it.
                            _LoopTagInnerText = _LoopTagInnerText & "</@@@loopend@@@>"
                            TemplateLines = TemplateLines.Replace(_LooStart & vbCrLf & ParamLine & _LoopEnd & vbCrLf, "<%LoopVal%>")
                        Case 1
                            ' A CSV loop shares one line with its body. A line holding the start
                            ' tag without the end tag throws. A line holding $if gets "\\csvend\\"
                            ' after its end tag for the trailing-separator cleanup in
                            ' SetAttribute_AfterChange.
                            TemplateLines = EditCsvLoopIfExist(TemplateLines, _LooStart, _LoopEnd, "\\csvend\\")
                            _LoopTagInnerText = iMystr.GetWord_LeftFind(TemplateLines, _LooStart, _LoopEnd, False)
                            ParamLine = _LoopTagInnerText
                            _LoopTagInnerText = _LoopTagInnerText & "</@@@loopend@@@>"
                            ' Only the tags and body are replaced, so an added "\\csvend\\" stays
                            ' right after the expanded rows.
                            TemplateLines = TemplateLines.Replace(_LooStart & ParamLine & _LoopEnd, "<%LoopVal%>")
                    End Select

                    ' The checks below choose an expander by runtime type, and later checks can
                    ' overwrite SetStr. A helper that fails returns Nothing, which equals "" in
                    ' these tests, so the fallback branches still run after IsError is set.
                    Dim SetStr As String = ""
                    If TypeOf ReceiveObj Is DataTable Or TypeOf ReceiveObj Is DataView Then
                        SetStr = SetAttribute_DataTable(eFunc, ReceiveObjName, ReceiveObj)
                    End If
                    ' This test and the following ones use ToString rather than GetType. For a
                    ' generic List, ToString returns its type name, which is what they match.
                    If ReceiveObj.ToString.IndexOf("System.Collections.Generic.List") > -1 Then
                        SetStr = SetAttribute_ListClass(eFunc, ReceiveObjName, ReceiveObj)
                    End If
                    If ReceiveObj.ToString.IndexOf("System.") > -1 Then
                        If TypeOf ReceiveObj Is ArrayList Then
                            SetStr = SetAttribute_ArrayList(eFunc, ReceiveObjName, ReceiveObj)
                        End If
                    End If

                    If ReceiveObj.ToString.IndexOf("System.") > -1 Then
                        If TypeOf ReceiveObj Is System.Array Then
                            SetStr = SetAttribute_ArrayList(eFunc, ReceiveObjName, ReceiveObj)
                        End If
                    End If

                    If SetStr = "" Then
                        If ReceiveObj.ToString.IndexOf("JalvaNex.Dao.ListCus") > -1 Then
                            SetStr = SetAttribute_ListClass(eFunc, ReceiveObjName, ReceiveObj)
                        End If
                    End If

                    If SetStr = "" AndAlso Not TypeOf ReceiveObj Is DataTable AndAlso Not TypeOf ReceiveObj Is System.Array Then
                        ' This is the fallback for any other object. Count and GetEnumerator are
                        ' late-bound, and a missing member throws, which is caught and sets
                        ' IsError. An empty DataTable or array has no rows and stays "".
                        SetStr = SetAttribute_UserClassEnumerator(eFunc, ReceiveObjName, ReceiveObj)
                    End If

                    ' Every "<%LoopVal%>" is filled, so identical loop blocks removed together by
                    ' the Replace above all receive the same rows.
                    TemplateLines = TemplateLines.Replace("<%LoopVal%>", SetStr)
                Loop

            Next

        Catch ex As MyException
            IsError = True
            Exit Sub
        Catch ex As Exception
            ' The wrapper is built from the original exception and then released, so beyond its
            ' constructor the failure is recorded only in IsError.
            IsError = True
            Dim AppEx As New MyException(Nothing, ex)
            AppEx = Nothing
            Exit Sub
        End Try

    End Sub

    ''' <summary>
    ''' Returns "" after a failure. Otherwise it runs SetAttribute_AfterChange, which rewrites
    ''' TemplateLines in place, so a second call works on text that is already finished.
    ''' </summary>
    Public Overloads Function [ToString]()

        If IsError = True Then Return ""
        SetAttribute_AfterChange()
        Return TemplateLines

    End Function

    ''-----------------------------------------------------------------------------------------------------------------
    '   * 機能：属性値設定(DataTable)
    '-----------------------------------------------------------------------------------------------------------------
    Private Function SetAttribute_DataTable(ByVal pFuncType As eFuncType, ByVal pReceiveObjName As String, ByVal ReceiveObj As Object) As String

        Try

            Dim iStr As New MyString
            Dim rtObj As String = ""
            Dim ParamLine As String = ""
            Dim FieldString As String = ""
            Dim ReplaceInstance As String
            Dim rowIndex As Integer = 0
            Dim DataMaxOffset As Integer = 0
            Dim EnumDat As IEnumerator = Nothing

            ' DataTable rows come as DataRow and DataView rows as DataRowView, and both are
            ' reduced to a DataRow below. DataMaxOffset is the last zero-based row index, -1 when
            ' there are no rows, in which case the result stays "".
            If TypeOf ReceiveObj Is System.Data.DataTable Then
                Dim dat As New DataTable
                dat = CType(ReceiveObj, DataTable)

                DataMaxOffset = dat.Rows.Count - 1
                EnumDat = dat.Rows.GetEnumerator
            End If

            If TypeOf ReceiveObj Is System.Data.DataView Then
                Dim dat As New DataView
                dat = CType(ReceiveObj, DataView)

                DataMaxOffset = dat.Count - 1
                EnumDat = dat.GetEnumerator
            End If

            Dim row As DataRow
            Do Until EnumDat.MoveNext = False

                ParamLine = _LoopTagInnerText
                row = Nothing
                If TypeOf (EnumDat.Current) Is DataRow Then
                    row = CType(EnumDat.Current, DataRow)
                End If

                If TypeOf (EnumDat.Current) Is DataRowView Then
                    Dim DatView As DataRowView
                    DatView = CType(EnumDat.Current, DataRowView)
                    row = DatView.Row
                End If

                Dim column As DataColumn
                ' Each column fills "$name.Column$" with the cell value passed through Nk. For
                ' example, column "Code" under name "t" fills "$t.Code$". The trimmed column name
                ' is used both for the placeholder and to index the row.
                For Each column In row.Table.Columns
                    FieldString = Trim(column.ColumnName)

                    ReplaceInstance = "$<%ObjName%>.<%FieldName%>$"
                    ReplaceInstance = ReplaceInstance.Replace("<%ObjName%>", pReceiveObjName)
                    ReplaceInstance = ReplaceInstance.Replace("<%FieldName%>", FieldString)

                    If ParamLine.IndexOf(ReplaceInstance) > -1 Then ParamLine = ParamLine.Replace(ReplaceInstance, iStr.Nk(row(FieldString)))
                Next

                ' %RowIndex% counts from 0 in enumeration order, so for a DataView it follows the
                ' view's sort and filter.
                ParamLine = ParamLine.Replace("$" & pReceiveObjName & ".%RowIndex%$", CStr(rowIndex))

                Select Case pFuncType
                    ' Line loops settle each row's if blocks now and end the row with CRLF.
                    Case eFuncType.LineLoop
                        ParamLine = GetIfCondition(ParamLine)
                        rtObj = rtObj & ParamLine & vbCrLf
                    Case eFuncType.CsvLoop
                        ' When a CSV row holds an if block, the Separator goes inside it, just
                        ' before the last $endif$ and before its $else$. A row whose condition
                        ' fails without an else then drops its separator along with its text.
                        ' Because this happens on every row, the last row also gets one, and
                        ' "\\csvend\\" lets SetAttribute_AfterChange remove it.
                        Dim ifIndex As Integer = ParamLine.LastIndexOf("$endif$")
                        If ifIndex > -1 Then
                            ParamLine = ParamLine.Insert(ifIndex, Separator)
                            ParamLine = InsertSeparatorBeforeElse(ParamLine)
                            rtObj = rtObj & ParamLine
                        ElseIf rowIndex <> DataMaxOffset Then
                            ' Rows without an if block get the Separator after every row except
                            ' the last. For example, rows A, B, C with "," build
                            ' "A</@@@loopend@@@>,B</@@@loopend@@@>,C</@@@loopend@@@>", which
                            ' cleanup turns into "A,B,C".
                            rtObj = rtObj & ParamLine & Separator
                        Else
                            rtObj = rtObj & ParamLine
                        End If
                End Select

                rowIndex = rowIndex + 1

            Loop

            ' %RowMaxIndex% is the same for every row, so it is filled once over the joined text;
            ' with 3 rows it becomes 2.
            rtObj = rtObj.Replace("$" & pReceiveObjName & ".%RowMaxIndex%$", CStr(DataMaxOffset))


            Return rtObj
        Catch ex As MyException
            IsError = True
            Exit Try
        Catch ex As Exception
            IsError = True
            Dim AppEx As New MyException(Nothing, ex)
            AppEx = Nothing
            Exit Try
        End Try

        ' This is reached only after a caught failure, with IsError already set.
        Return ""

    End Function

    ''' <summary>
    ''' A row's if block with an $else$ also gets the Separator before its last $else$.
    ''' </summary>
    Private Function InsertSeparatorBeforeElse(ByVal pParamLine As String) As String
        Dim elseIndex As Integer = pParamLine.LastIndexOf("$else$")
        ' Only an $else$ after the last "$if(" is used. For example, "$if(1=1)$A$else$B,$endif$"
        ' with "," becomes "$if(1=1)$A,$else$B,$endif$", so whichever branch survives carries one
        ' separator.
        If elseIndex > pParamLine.LastIndexOf("$if(") Then Return pParamLine.Insert(elseIndex, Separator)
        Return pParamLine
    End Function

    ''' <summary>
    ''' Expands a loop for a generic List or ListCus by reading only the public fields of each item.
    ''' Count and GetEnumerator are late-bound.
    ''' </summary>
    Private Function SetAttribute_ListClass(ByVal pFuncType As eFuncType, ByVal pReceiveObjName As String, ByVal pReceiveObj As Object) As String
        Try
            ' An empty list returns "", which lets SetAttribute's fallback branches run; they also
            ' produce no rows.
            If pReceiveObj.Count = 0 Then Return ""

            Dim iStr As New MyString
            Dim ParamLine As String = ""
            Dim rtObj As String = ""

            Dim rowIndex As Integer = 0
            Dim DataMaxOffset As Integer = pReceiveObj.Count - 1

            Dim rowEnumerator As IEnumerator = pReceiveObj.GetEnumerator

            Dim row As Object

            Do Until rowEnumerator.MoveNext = False

                ParamLine = _LoopTagInnerText

                row = rowEnumerator.Current
                Dim fieldEnumerator As IEnumerator = row.GetType.GetFields.GetEnumerator

                Dim field As FieldInfo
                Do Until fieldEnumerator.MoveNext = False
                    field = CType(fieldEnumerator.Current, FieldInfo)

                    ' A Hashtable field fills two-level placeholders: field "Attr" with key
                    ' "Color" under name "p" fills "$p.Attr.Color$". A Hashtable field holding
                    ' Nothing throws and sets IsError.
                    If field.FieldType.FullName = "System.Collections.Hashtable" Then '//Hashtable

                        Dim TemplateVal As Hashtable
                        TemplateVal = New Hashtable
                        TemplateVal = CType(row.GetType.InvokeMember(field.Name, BindingFlags.GetField, Nothing, row, Nothing), Hashtable)
                        Dim FieldEnumerator2 As IEnumerator = TemplateVal.Keys.GetEnumerator
                        Dim FieldKey As String
                        Do Until FieldEnumerator2.MoveNext = False
                            FieldKey = CType(FieldEnumerator2.Current, String)
                            ParamLine = ParamLine.Replace("$" & pReceiveObjName & "." & field.Name & "." & FieldKey & "$", CType(TemplateVal(FieldKey), String))
                        Loop

                    Else

                        Dim FieldValue As Object = row.GetType.InvokeMember(field.Name, BindingFlags.GetField, Nothing, row, Nothing)
                        ' A field holding Nothing leaves its placeholder in place. If it is still
                        ' there in ToString, it triggers the "$" banner.
                        If FieldValue IsNot Nothing Then
                            ParamLine = ParamLine.Replace("$" & pReceiveObjName & "." & field.Name & "$", FieldValue.ToString)
                        End If
                    End If
                Loop

                ParamLine = ParamLine.Replace("$" & pReceiveObjName & ".%RowIndex%$", CStr(rowIndex))

                Select Case pFuncType
                    Case eFuncType.LineLoop
                        ParamLine = GetIfCondition(ParamLine)
                        rtObj = rtObj & ParamLine & vbCrLf
                    Case eFuncType.CsvLoop
                        Dim ifIndex As Integer = ParamLine.LastIndexOf("$endif$")
                        If ifIndex > -1 Then
                            ParamLine = ParamLine.Insert(ifIndex, Separator)
                            ParamLine = InsertSeparatorBeforeElse(ParamLine)
                            rtObj = rtObj & ParamLine
                        ElseIf rowIndex <> DataMaxOffset Then
                            rtObj = rtObj & ParamLine & Separator
                        Else
                            rtObj = rtObj & ParamLine
                        End If
                End Select

                rowIndex = rowIndex + 1


            Loop
            rtObj = rtObj.Replace("$" & pReceiveObjName & ".%RowMaxIndex%$", CStr(DataMaxOffset))
            Return rtObj

        Catch ex As MyException
            IsError = True
            Exit Try
        Catch ex As Exception
            IsError = True
            Dim AppEx As New MyException(Nothing, ex)
            AppEx = Nothing
            Exit Try
        End Try

        ' This is reached only after a caught failure, and Nothing counts as "" in SetAttribute's
        ' checks.
        Return Nothing

    End Function

    ''' <summary>
    ''' This is the fallback expander for any other object with late-bound Count and GetEnumerator.
    ''' Each item is read through its public properties (Hashtable-typed ones included) and its
    ''' parameterless methods.
    ''' </summary>
    Private Function SetAttribute_UserClassEnumerator(ByVal pFuncType As eFuncType, ByVal pReceiveObjName As String, ByVal pReceiveObj As Object) As String

        Try

            Dim iStr As New MyString
            Dim ParamLine As String = ""
            Dim rtObj As String = ""

            Dim rowIndex As Integer = 0
            ' DataMaxOffset decides which row goes without a CSV separator, so Count has to match
            ' the number of items GetEnumerator yields.
            Dim DataMaxOffset As Integer = pReceiveObj.Count - 1

            Dim rowEnumerator As IEnumerator = pReceiveObj.GetEnumerator

            Dim row As Object

            Do Until rowEnumerator.MoveNext = False

                ParamLine = _LoopTagInnerText
                row = rowEnumerator.Current
                Dim fieldEnumerator As IEnumerator = row.GetType.GetProperties.GetEnumerator

                Dim field As PropertyInfo
                Do Until fieldEnumerator.MoveNext = False
                    field = CType(fieldEnumerator.Current, PropertyInfo)

                    If field.PropertyType.FullName = "System.Collections.Hashtable" Then '//Hashtable

                        Dim TemplateVal As Hashtable
                        TemplateVal = New Hashtable
                        TemplateVal = CType(row.GetType.InvokeMember(field.Name, BindingFlags.GetProperty, Nothing, row, Nothing), Hashtable)
                        Dim FieldEnumerator2 As IEnumerator = TemplateVal.Keys.GetEnumerator
                        Dim FieldKey As String
                        Do Until FieldEnumerator2.MoveNext = False
                            FieldKey = CType(FieldEnumerator2.Current, String)
                            ParamLine = ParamLine.Replace("$" & pReceiveObjName & "." & field.Name & "." & FieldKey & "$", CType(TemplateVal(FieldKey), String))
                        Loop

                    Else

                        '//インデックスを必要とするプロパティの考慮
                        Dim PropertysIndex() As ParameterInfo = field.GetIndexParameters()
                        ' Indexed properties are skipped because InvokeMember would need index
                        ' arguments. Every other property is read for each row whether the
                        ' template uses it or not, so a getter that throws sets IsError for the
                        ' whole loop.
                        If PropertysIndex.Length = 0 Then
                            Dim FieldValue As Object = row.GetType.InvokeMember(field.Name, BindingFlags.GetProperty, Nothing, row, Nothing)
                            If FieldValue IsNot Nothing Then
                                ParamLine = ParamLine.Replace("$" & pReceiveObjName & "." & field.Name & "$", FieldValue.ToString)
                            End If
                        End If
                    End If
                Loop

                ' A public method with no parameters, inherited ones included, is invoked once per
                ' row when the template uses it. Its result fills "$name.Method$".
                Dim fieldEnumerator3 As IEnumerator = row.GetType.GetMethods.GetEnumerator

                Dim FieldMethod As MethodInfo
                Do Until fieldEnumerator3.MoveNext = False
                    FieldMethod = CType(fieldEnumerator3.Current, MethodInfo)

                    Dim MethodsParam() As ParameterInfo = FieldMethod.GetParameters()

                    If MethodsParam.Length = 0 AndAlso ParamLine.IndexOf("$" & pReceiveObjName & "." & FieldMethod.Name & "$") > -1 Then
                        Dim FieldValue As Object = row.GetType.InvokeMember(FieldMethod.Name, BindingFlags.InvokeMethod, Nothing, row, Nothing)
                        If FieldValue IsNot Nothing Then
                            ParamLine = ParamLine.Replace("$" & pReceiveObjName & "." & FieldMethod.Name & "$", FieldValue.ToString)
                        End If
                    End If

                Loop


                ParamLine = ParamLine.Replace("$" & pReceiveObjName & ".%RowIndex%$", CStr(rowIndex))

                Select Case pFuncType
                    Case eFuncType.LineLoop
                        ParamLine = GetIfCondition(ParamLine)
                        rtObj = rtObj & ParamLine & vbCrLf
                    Case eFuncType.CsvLoop
                        Dim ifIndex As Integer = ParamLine.LastIndexOf("$endif$")
                        If ifIndex > -1 Then
                            ParamLine = ParamLine.Insert(ifIndex, Separator)
                            ParamLine = InsertSeparatorBeforeElse(ParamLine)
                            rtObj = rtObj & ParamLine
                        ElseIf rowIndex <> DataMaxOffset Then
                            rtObj = rtObj & ParamLine & Separator
                        Else
                            rtObj = rtObj & ParamLine
                        End If
                End Select

                rowIndex = rowIndex + 1

            Loop

            rtObj = rtObj.Replace("$" & pReceiveObjName & ".%RowMaxIndex%$", CStr(DataMaxOffset))

            Return rtObj
        Catch ex As MyException
            IsError = True
            Exit Try
        Catch ex As Exception
            IsError = True
            Dim AppEx As New MyException(Nothing, ex)
            AppEx = Nothing
            Exit Try
        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' Expands a loop over an ArrayList or array, where each element's ToString fills "$name$". For
    ''' example, elements "x" and "y" in a CSV loop give "x,y" once the markers are stripped.
    ''' </summary>
    Private Function SetAttribute_ArrayList(ByVal pFuncType As eFuncType, ByVal pReceiveObjName As String, ByVal pReceiveObj As Object) As String
        Try

            '//要素が一つもないなら終了
            If TypeOf pReceiveObj Is System.Collections.ArrayList Then
                If pReceiveObj.Count = 0 Then Return ""
            End If

            ' An empty array or ArrayList returns "", so the loop block is replaced by nothing.
            If TypeOf pReceiveObj Is System.Array Then
                If pReceiveObj.length = 0 Then Return ""
            End If

            Dim iStr As New MyString
            Dim ParamLine As String = ""
            Dim rtObj As String = ""

            Dim rowIndex As Integer = 0
            Dim DataMaxOffset As Integer

            If TypeOf pReceiveObj Is System.Array Then
                DataMaxOffset = pReceiveObj.Length - 1
            End If

            If TypeOf pReceiveObj Is System.Collections.ArrayList Then
                DataMaxOffset = pReceiveObj.Count - 1
            End If

            Dim rowEnumerator As IEnumerator = pReceiveObj.GetEnumerator

            Dim row As Object

            Do Until rowEnumerator.MoveNext = False

                ParamLine = _LoopTagInnerText
                ' An element that is Nothing makes ToString throw, which sets IsError.
                row = rowEnumerator.Current

                ' Elements have no member placeholders, so only "$name$" and "$name.%RowIndex%$"
                ' are filled.
                ParamLine = ParamLine.Replace("$" & pReceiveObjName & "$", row.ToString)
                ParamLine = ParamLine.Replace("$" & pReceiveObjName & ".%RowIndex%$", CStr(rowIndex))

                Select Case pFuncType
                    Case eFuncType.LineLoop
                        ParamLine = GetIfCondition(ParamLine)
                        rtObj = rtObj & ParamLine & vbCrLf
                    Case eFuncType.CsvLoop
                        Dim ifIndex As Integer = ParamLine.LastIndexOf("$endif$")
                        If ifIndex > -1 Then
                            ParamLine = ParamLine.Insert(ifIndex, Separator)
                            ParamLine = InsertSeparatorBeforeElse(ParamLine)
                            rtObj = rtObj & ParamLine
                        ElseIf rowIndex <> DataMaxOffset Then
                            rtObj = rtObj & ParamLine & Separator
                        Else
                            rtObj = rtObj & ParamLine
                        End If
                End Select

                rowIndex = rowIndex + 1

            Loop

            rtObj = rtObj.Replace("$" & pReceiveObjName & ".%RowMaxIndex%$", CStr(DataMaxOffset))

            Return rtObj
        Catch ex As MyException
            IsError = True
            Exit Try
        Catch ex As Exception
            IsError = True
            Dim AppEx As New MyException(Nothing, ex)
            AppEx = Nothing
            Exit Try
        End Try


        Return Nothing

    End Function

    ''' <summary>
    ''' Fills "$name.member$" across the whole template from the object's public non-indexed
    ''' properties and its public fields. It writes into TemplateLines directly and also returns it.
    ''' </summary>
    Private Function SetAttribute_UserClass(ByVal pReceiveObjName As String, ByVal pReceiveObj As Object) As String
        Try

            Dim wType As Type

            wType = pReceiveObj.GetType
            Dim pInfo As PropertyInfo
            Dim pEnumerator As IEnumerator = wType.GetProperties.GetEnumerator
            Do Until pEnumerator.MoveNext = False
                pInfo = CType(pEnumerator.Current, PropertyInfo)
                Dim GetVal As Object = ""
                If pInfo.GetIndexParameters.Length > 0 Then Continue Do
                GetVal = wType.InvokeMember(pInfo.Name, BindingFlags.GetProperty, Nothing, pReceiveObj, Nothing)
                ' A member that is Nothing leaves its placeholder untouched.
                If GetVal IsNot Nothing Then
                    TemplateLines = TemplateLines.Replace("$" & pReceiveObjName & "." & pInfo.Name & "$", GetVal.ToString)
                End If
            Loop

            Dim fInfo As FieldInfo
            Dim fEnumerator As IEnumerator = wType.GetFields.GetEnumerator
            Do Until fEnumerator.MoveNext = False
                fInfo = CType(fEnumerator.Current, FieldInfo)

                Dim GetVal As Object = ""
                GetVal = wType.InvokeMember(fInfo.Name, BindingFlags.GetField, Nothing, pReceiveObj, Nothing)
                If GetVal IsNot Nothing Then
                    TemplateLines = TemplateLines.Replace("$" & pReceiveObjName & "." & fInfo.Name & "$", GetVal.ToString)
                End If

            Loop

            Return TemplateLines

        Catch ex As MyException
            IsError = True
            Exit Try
        Catch niEx As MissingMethodException
            Return TemplateLines
        Catch ex As Exception
            IsError = True
            Dim AppEx As New MyException(Nothing, ex)
            AppEx = Nothing
            Exit Try
        End Try

        ' After other failures this returns Nothing, which SetAttribute assigns to TemplateLines.
        ' IsError is already set, so ToString returns "".
        Return Nothing

    End Function

    ''' <summary>
    ''' Works only on the tags held in _LooStart and _LoopEnd, so it must run after SetAttribute has
    ''' set them for the current pass.
    ''' </summary>
    Private Function ChkTemplateLines() As Boolean

        Dim iStr As New MyString
        Dim rtObj As String = ""
        Dim CrLfStr() As String = Nothing
        Dim aline As String
        Try
            Dim LineCode As Integer
            CrLfStr = iStr.GetStringArray(TemplateLines)

            For LineCode = 0 To CrLfStr.Length - 1
                aline = CrLfStr(LineCode)

                If aline.IndexOf(_LooStart) > -1 Then
                    ' For example, "  <$r>  " passes and becomes "<$r>", while "<$r> x" throws.
                    If aline.Trim <> _LooStart Then Throw New MyException("行内に'<$変数名>'以外の文字列は記述できません。" & vbCrLf & aline.Trim)
                    aline = aline.Trim
                End If
                If aline.IndexOf(_LoopEnd) > -1 Then
                    If aline.Trim <> _LoopEnd Then Throw New MyException("行内に'</$変数名>'以外の文字列は記述できません。" & vbCrLf & aline.Trim)
                    aline = aline.Trim
                End If

                If LineCode = CrLfStr.Length - 1 Then
                    rtObj = rtObj & aline
                Else
                    rtObj = rtObj & aline & vbCrLf
                End If
            Next

            TemplateLines = rtObj

            Return True

        Catch ex As MyException
            IsError = True
            Return False
        Catch ex As Exception
            IsError = True
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Tests presence only: one "$if" and one "$endif$" anywhere are enough to pass, whatever their
    ''' counts. A False result also sets IsError.
    ''' </summary>
    Private Function CheckIfConditon(ByVal pLines As String) As Boolean
        Try
            If pLines.IndexOf("$if") > -1 Then
                If pLines.IndexOf("$endif$") = -1 Then
                    Throw New MyException("$if と $endif$ がペアで存在しません。")
                End If
            End If

            If pLines.IndexOf("$endif$") > -1 Then
                If pLines.IndexOf("$if") = -1 Then
                    Throw New MyException("$if と $endif$ がペアで存在しません。")
                End If
            End If
        Catch ex As MyException
            IsError = True
            Return False
        Catch ex As Exception
            IsError = True
            Dim aEx As New MyException(Nothing, ex)
            aEx = Nothing
            Return False
        End Try

        Return True

    End Function
    ''-----------------------------------------------------------------------------------------------------------------
    '   * 機能：if文処理
    '   * 機能説明：
    '       複数のif文がある場合、ネストしていても対応可能
    '       一度に置換できるif文は複数ある場合１つのif文と１つのelse,endif文とする
    ''-----------------------------------------------------------------------------------------------------------------
    Private Function GetIfCondition(ByVal pLines As String, Optional ByVal pAfterChange As Boolean = False) As String
        Try

            Dim iStr As New MyString
            Dim rtObj, TemplateLines As String
            Dim ParamLine As String = ""
            Dim rtnIfCondition As Boolean
            Dim CrLfStr() As String = Nothing

            TemplateLines = pLines

            If pLines = "" Then Return ""

            rtnIfCondition = CheckIfConditon(pLines)
            ' A "$if" without "$endif$", or the reverse, sets IsError and returns the text
            ' unchanged.
            If rtnIfCondition = False Then Return pLines

            '//if文が存在しない場合
            If pLines.IndexOf("$if") = -1 And pLines.IndexOf("$endif$") = -1 Then
                Return pLines
            End If

            Dim rtnWord As Boolean = False
            Dim LineEnumerator As IEnumerator = iStr.GetStringEnumerator(TemplateLines, False)
            Dim aline As String
            Do Until LineEnumerator.MoveNext = False
                aline = CStr(LineEnumerator.Current)
                ' Each line holding "$if" must also contain "(" and ")$" somewhere on it.
                If aline.IndexOf("$if") > -1 And aline.IndexOf("(") = -1 Then
                    Throw New MyException("$ifの後に'('が存在しません。")
                End If

                If aline.IndexOf("$if") > -1 And aline.IndexOf(")$") = -1 Then
                    Throw New MyException("$ifが存在する行に')$'が存在しません。")
                End If

                Dim ForwordStr As String = iStr.GetWord_LeftFind(aline, "$if", "(", False)

                ' Only blanks may stand between "$if" and "(", and they are removed. For example,
                ' "$if  (a=a)$" becomes "$if(a=a)$" wherever it occurs.
                If ForwordStr.Length > 0 And ForwordStr.Trim = "" Then
                    Dim removeStr As String = iStr.GetWord_LeftFind(aline, "$if", "(", True)
                    TemplateLines = TemplateLines.Replace(removeStr, "$if(")
                End If
            Loop

            '//仕様外改行を削除
            TemplateLines = DelVbcrlfReservedString(TemplateLines)

            ' Runs until every "$if" and "$endif$" is gone. Each turn settles one block, and the
            ' block's result carries no "$".
            Do Until TemplateLines.IndexOf("$if") = -1 And TemplateLines.IndexOf("$endif$") = -1

                rtnIfCondition = CheckIfConditon(TemplateLines)
                If rtnIfCondition = False Then Return pLines

                ' The span from the first "$if" to "$endif$", stripped of "$else$", ")$" and
                ' "$\n$", must hold no "$". A leftover means a placeholder is still unfilled, e.g.
                ' "$if($o.Flag$=1)$" before o is set. The text then returns unchanged, and
                ' ToString evaluates it later with pAfterChange True.
                Dim ChkAttributeVal As String = iStr.GetWord_LeftFind(TemplateLines, "$if", "$endif$", False)
                ChkAttributeVal = ChkAttributeVal.Replace("$else$", "")
                ChkAttributeVal = ChkAttributeVal.Replace(")$", "")
                ChkAttributeVal = ChkAttributeVal.Replace("$\n$", "")
                If pAfterChange = False Then
                    If ChkAttributeVal.IndexOf("$") > -1 Then
                        _IfCancel = True
                        Return pLines
                    Else
                        _IfCancel = False
                    End If
                Else
                    _IfCancel = False
                End If

                ' The innermost block goes first: the last "$if(" before the first "$endif$".
                ParamLine = iStr.GetWord_RigthFind(TemplateLines.Substring(0, TemplateLines.IndexOf("$endif$") + 7), "$if(", "$endif$", True)
                ' The block is swapped out through a placeholder, so every identical copy of it is
                ' settled at once.
                TemplateLines = TemplateLines.Replace(ParamLine, "<%IfVal%>")

                Dim ifval As String = GetIfConditionEdit(ParamLine)
                TemplateLines = TemplateLines.Replace("<%IfVal%>", ifval)

                ' A failed block returns the original text, so the row's if markup stays as
                ' written.
                If IsError = True Then Return pLines
            Loop
            iStr = Nothing
            Return TemplateLines

        Catch ex As MyException
            IsError = True
            Exit Try
        Catch ex As Exception
            IsError = True
            Dim AppEx As New MyException(Nothing, ex)
            AppEx = Nothing
            Exit Try
        End Try

        Return pLines

    End Function

    ''******************************************************************************************************************
    ''       * 機能：if文処理
    ''       * 機能説明：
    ''                     複数のif文がある場合、ネストしていても対応可能
    ''                     一度に置換できるif文は複数ある場合１つのif文と１つのelse,endif文とする
    ''******************************************************************************************************************
    Private Function GetIfConditionEdit(ByVal pLines As String) As String

        Try

            Dim iStr As New MyString
            Dim rtObj, TemplateLines As String
            Dim ParamLine As String = ""

            TemplateLines = pLines

            ' The condition is the text between "$if(" and ")$". The two sides of its single "="
            ' are compared as trimmed strings. For example, "$if( 1 = 1 )$Y$else$N$endif$" keeps
            ' Y, and "$if(1=2)$Y$else$N$endif$" keeps N.
            ParamLine = iStr.GetWord_LeftFind(TemplateLines, "$if(", ")$", False)
            If ParamLine.IndexOf("=") = -1 Then
                Throw New MyException("if文の()内に'='が存在しません。")
            ElseIf ParamLine.Split("=").Length = 2 Then
                If Trim(ParamLine.Split("=")(0)) = Trim(ParamLine.Split("=")(1)) Then		'//一致
                    ParamLine = iStr.GetWord_LeftFind(TemplateLines, "$if(", ")$", True)
                    TemplateLines = TemplateLines.Replace(ParamLine, "")
                    If TemplateLines.IndexOf("$else$") > -1 Then
                        ParamLine = iStr.GetWord_LeftFind(TemplateLines, "$else$", "$endif$", True)
                        TemplateLines = TemplateLines.Replace(ParamLine, "")
                    Else
                        ' A true condition without $else$ keeps the body.
                        TemplateLines = TemplateLines.Replace("$endif$", "")
                    End If
                Else
                    If TemplateLines.IndexOf("$else$") > -1 Then
                        ParamLine = iStr.GetWord_LeftFind(TemplateLines, "$if(", "$else$", True)
                        TemplateLines = TemplateLines.Replace(ParamLine, "")
                        TemplateLines = TemplateLines.Replace("$endif$", "")
                    Else
                        ' A false condition without $else$ drops the whole block, so the result is
                        ' "<@@@if@@@></@@@if@@@>".
                        ParamLine = iStr.GetWord_LeftFind(TemplateLines, "$if(", "$endif$", True)
                        TemplateLines = TemplateLines.Replace(ParamLine, "")
                    End If
                End If
            Else
                ' Two or more "=" throw, while "a=" is allowed and compares "a" with an empty
                ' string.
                Throw New MyException("if文の()内に'='は１つしか許可されません。")
            End If

            ' The markers hold no "$", so GetIfCondition's loop can end. SetAttribute_AfterChange
            ' uses them to remove the line break after a block.
            Return "<@@@if@@@>" & TemplateLines & "</@@@if@@@>"

        Catch ex As MyException
            IsError = True
            Exit Try
        Catch ex As Exception
            IsError = True
            Dim AppEx As New MyException(Nothing, ex)
            AppEx = Nothing
            Exit Try
        End Try


        Return pLines

    End Function

    ''' <summary>
    ''' A line holding "$if(", "$else$" or "$endif$" is trimmed and joined to the next one, so
    ''' directive lines leave no blank lines. For example, "$if(a=a)$", "Text", "$endif$" becomes
    ''' "$if(a=a)$Text" + CRLF + "$endif$". Every other line, the last included, ends with CRLF.
    ''' </summary>
    Private Function DelVbcrlfReservedString(ByVal pLines) As String

        Dim iStr As New MyString
        Dim rtObj As String = ""
        Dim rtnDelStrDef As Boolean = False

        Dim IfElseEndIfStr() As String = New String() {"$if(", "$else$", "$endif$"}

        Dim LineEnumerator As IEnumerator = iStr.GetStringEnumerator(CStr(pLines), False)
        Dim aline As String
        Do Until LineEnumerator.MoveNext = False
            aline = CStr(LineEnumerator.Current)

            rtnDelStrDef = False
            ' A CSV line marked with "\\csvend\\" keeps its spaces and its line break.
            If aline.IndexOf("\\csvend\\") = -1 Then
                For Each TrueStr As String In IfElseEndIfStr
                    If aline.IndexOf(TrueStr) > -1 Then
                        aline = aline.Trim
                        rtnDelStrDef = True
                        Exit For
                    End If
                Next
            End If

            If rtnDelStrDef = True Then
                rtObj = rtObj & aline
            Else
                rtObj = rtObj & aline & vbCrLf
            End If
        Loop

        Return rtObj
    End Function

    ''' <summary>
    ''' Checks that each line with a CSV start tag also holds its end tag, and appends pAddOnChar
    ''' after the end tag on lines that use "$if". The lines are rejoined with CRLF and no break
    ''' after the last one.
    ''' </summary>
    Private Function EditCsvLoopIfExist(ByVal pTemplateLines As String, ByVal pCsvLoopStartTag As String, ByVal pCsvLoopEndTag As String, ByVal pAddOnChar As String) As String
        Dim iStr As New StringCus
        Dim CrLfStr() As String = iStr.GetStringArray(pTemplateLines)
        Dim rtObj As String = ""

        Try
            Dim LineCode As Integer
            Dim aLine As String
            For LineCode = 0 To CrLfStr.Length - 1
                aLine = CrLfStr(LineCode)
                If aLine.IndexOf(pCsvLoopStartTag) > -1 Then
                    If aLine.IndexOf(pCsvLoopEndTag) > -1 Then
                        If aLine.IndexOf("$if") > -1 Then
                            aLine = aLine.Replace(pCsvLoopEndTag, pCsvLoopEndTag & pAddOnChar)
                        End If
                    Else
                        Throw New MyException("csvloop開始タグと終了タグは一行内にセットで記述必要です。")
                    End If
                End If

                If LineCode = CrLfStr.Length - 1 Then
                    rtObj = rtObj & aLine
                Else
                    rtObj = rtObj & aLine & vbCrLf
                End If
            Next
            Return rtObj
        Catch ex As MyException
            IsError = True
            Exit Try
        Catch ex As Exception
            IsError = True
            Dim AppEx As New MyException(Nothing, ex)
            AppEx = Nothing
            Exit Try
        End Try
        iStr = Nothing
        ' After a failure this sets IsError and returns "", which becomes the template at the
        ' caller.
        Return ""

    End Function

    ''******************************************************************************************************************
    ''       * 機能：Setattibute後処理
    ''       * 機能説明：
    ''                     自動生成された<%@@@if@@@>,</@@@if@@@>文字列を削除する。
    ''******************************************************************************************************************
    Private Function SetAttribute_AfterChange() As String

        ' Deferred line-loop blocks and all CSV if blocks are settled here with pAfterChange True.
        ' A condition with an unfilled placeholder is then compared as written, e.g. "$o.Flag$"
        ' against "1" is false.
        If TemplateLines.IndexOf("$if") > -1 Then TemplateLines = GetIfCondition(TemplateLines, True)

        ' Order matters. An emptied block goes first together with its line break, so a failed if
        ' line leaves no blank line. Then the break after each block end goes, and then the bare
        ' markers.
        TemplateLines = TemplateLines.Replace("<@@@if@@@></@@@if@@@>" & vbCrLf, "")
        TemplateLines = TemplateLines.Replace("</@@@if@@@>" & vbCrLf, "")
        TemplateLines = TemplateLines.Replace("<@@@if@@@>", "")
        TemplateLines = TemplateLines.Replace("</@@@if@@@>", "")
        ' The longer loopend patterns go first, so a marker followed by two breaks loses both. For
        ' example, a line-loop row "A" + CRLF + marker + CRLF ends as "A" + CRLF.
        TemplateLines = TemplateLines.Replace("</@@@loopend@@@>" & vbCrLf & vbCrLf, "")
        TemplateLines = TemplateLines.Replace("</@@@loopend@@@>" & vbCrLf, "")
        TemplateLines = TemplateLines.Replace("</@@@loopend@@@>", "")

        Dim istr As New StringCus

        ' On each line, the stretch GetWord_RigthFind returns from the last Separator up to
        ' "\\csvend\\" is removed, and then the marker itself. For example, "A,B,\\csvend\\"
        ' becomes "A,B".
        If TemplateLines.IndexOf("\\csvend\\") > -1 Then

            Dim CrLfStr() As String = istr.GetStringArray(TemplateLines)
            Dim LineCode As Integer
            Dim rtObj As String = ""
            Dim aStr As String
            For LineCode = 0 To CrLfStr.Length - 1
                aStr = istr.GetWord_RigthFind(CrLfStr(LineCode), Separator, "\\csvend\\", True)
                If aStr <> "" Then CrLfStr(LineCode) = CrLfStr(LineCode).Replace(aStr, "")
                CrLfStr(LineCode) = CrLfStr(LineCode).Replace("\\csvend\\", "")

                If LineCode = CrLfStr.Length - 1 Then
                    rtObj = rtObj & CrLfStr(LineCode)
                Else
                    rtObj = rtObj & CrLfStr(LineCode) & vbCrLf
                End If
            Next
            TemplateLines = rtObj

        End If

        istr = Nothing

        ' "$\n$" is the template's explicit line break. It becomes CRLF only now, after the if
        ' logic has ignored it.
        TemplateLines = TemplateLines.Replace("$\n$", vbCrLf)

        _ErrMsg = New System.Text.StringBuilder
        ' Any "$" left puts the banner in front of the text, whether it comes from an unfilled
        ' placeholder or from a substituted value.
        If TemplateLines.IndexOf("$") > -1 Then
            _ErrMsg.Append("■■■■■■■■■■■■■■■■■■■■■■■■■■■■■■■■■" & vbCrLf)
            _ErrMsg.Append("■　　　　　　　　　エラー情報　　　　　　　　　　　　　　　　　■" & vbCrLf)
            _ErrMsg.Append("■■■■■■■■■■■■■■■■■■■■■■■■■■■■■■■■■" & vbCrLf)
            _ErrMsg.Append("変換できなかった変数があります。生成後テキストに'$'が存在しています。" & vbCrLf)
            _ErrMsg.Append("----------------------------------------------------------------" & vbCrLf)
            TemplateLines = _ErrMsg.ToString & TemplateLines
        End If


        Return TemplateLines
    End Function

End Structure
End Namespace
