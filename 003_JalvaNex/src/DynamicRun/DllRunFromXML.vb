Imports JalvaNex.Xml
Imports JalvaNex.ExceptionCus


Namespace DynamicRun

''' <summary>
''' Reads a script of RunClass records from the XML at XmlPath and replays it against one DllRun
''' object. Each record's RecType attribute picks the action, and the records run in file order.
''' </summary>
Public Class DllRunFromXML
    Inherits JalvaNex.Xml.XmlBase

    Public Sub New()
        MyBase.New("", True)

        ' Run copies these two names into the reader for the script, so the script needs a "doc"
        ' root element holding "RunClass" records.
        Me.RootName = "doc"
        Me.TableName = "RunClass"
    End Sub

    ''' <summary>
    ''' Order matters in the script. A DllClass record must come before any SetProperty, GetProperty
    ''' or GoMethod record, because only DllClass creates the instance in ldrDll and opens
    ''' lXmlSubClass. The later records look up member types in lXmlSubClass and call members on
    ''' that instance.
    ''' </summary>
    Sub Run()
        Try
            Dim ldrDll As New DllRun
            Dim lXmlMainClass As New JalvaNex.Xml.XmlDao
            Dim lXmlSubClass As New JalvaNex.Xml.XmlDao

            Dim lstrDll As String = ""
            Dim lstrClass As String = ""
            With lXmlMainClass
                .XmlPath = XmlPath
                .RootName = RootName
                .TableName(JalvaNex.Xml.XmlDao.eRecNameType.Record_Constant) = TableName
                .OpenTable()

                ' The loop runs while MoveNext returns True, so an empty table runs no records.
                Do Until Not .MoveNext
                    Select Case .Record_Attributes("RecType")
                        Case "DllClass"
                            lstrDll = .Fields("DllName")
                            lstrClass = .Fields("ClassName")

                            Call ldrDll.CreateInstance(lstrDll, lstrClass)

                            With lXmlSubClass
                                ' The class info file is named after the DLL. For example, DllName
                                ' "Calc" and ClassName "Adder" open "Calc_ClassInfo.xml" with root
                                ' "Calc", reading the member records filed under "Adder".
                                .XmlPath = lstrDll & "_ClassInfo.xml"
                                .RootName = lstrDll
                                .TableName(JalvaNex.Xml.XmlDao.eRecNameType.Member_Comstant) = lstrClass
                                .OpenTable()
                            End With
                        Case "SetProperty"
                            Dim lobjParam(0) As Object
                            ' The property's type comes from the class info, as a method's parameter types do.
                            lXmlSubClass.FindRecordAttribute("Name", .Fields("Name"), "MemberType", "Property")
                            ' The script's Value text is converted to the type named in the class
                            ' info. For example, Value "5" with ReturnType "System.Int32" becomes
                            ' the Int32 5. A name that Type.GetType cannot resolve gives Nothing,
                            ' and ChangeType then throws, which ends up in the general Exception
                            ' handler.
                            lobjParam(0) = Convert.ChangeType(.Fields("Value"), System.Type.GetType(lXmlSubClass.Fields("ReturnType")))

                            Call ldrDll.SetProperty(.Fields("Name"), lobjParam)
                        Case "GetProperty"
                            Dim lobj As Object = Nothing
                            lobj = ldrDll.GetProperty(.Fields("Name"))
                        Case "GoMethod"
                            '型定義をXmlから取得
                            Dim lParamAy As Object() = Nothing
                            ' The Param fields of the class info's Method record give the
                            ' parameter type names. If no method record matches, or it has no
                            ' Param fields, a MyException stops the run.
                            If lXmlSubClass.FindRecordAttribute("Name", .Fields("Name"), "MemberType", "Method") Then
                                lParamAy = lXmlSubClass.GetFieldsArray("Param")
                            End If
                            If lParamAy Is Nothing Then
                                Throw New MyException(.Fields("Name") & "メソッドのParamが取得できませんでした。")
                            End If

                            '実体をXmlから取得
                            Dim lParamAy2 As Object() = Nothing
                            ' The actual arguments are the script record's own Param fields,
                            ' matched to the type names by position.
                            lParamAy2 = .GetFieldsArray("Param")

                            '型を変換
                            lParamAy2 = ChgArrayValueType(lParamAy2, lParamAy)

                            Dim lret As Object = Nothing
                            lret = ldrDll.GoMethod(.Fields("Name"), lParamAy2)

                            MsgBox(lret)

                    End Select
                Loop
            End With

        Catch ex As MyException
            ' A MyException raised above passes up to the caller unchanged.
            Throw ex
        Catch ex As Exception
            Dim lEx As MyException
            ' Any other exception is wrapped in a MyException, whose constructor builds its UI
            ' object. The wrapper is not thrown, so Run returns normally.
            lEx = New MyException(Nothing, ex)
            lEx = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Converts each value in place, using the type name at the same index. pTypeArray needs at
    ''' least as many entries as pValueArray. For example, {"3","True"} with
    ''' {"System.Int32","System.Boolean"} becomes {3, True}.
    ''' </summary>
    Function ChgArrayValueType(pValueArray As Array, pTypeArray As Array) As Object
        For li As Int16 = 0 To pValueArray.Length - 1
            pValueArray(li) = Convert.ChangeType(pValueArray(li), System.Type.GetType(CStr(pTypeArray(li))))

        Next
        ' Returns the same array object that was passed in, already modified.
        Return pValueArray

    End Function
End Class

End Namespace
