' Uses reflection to write a description of a compiled assembly to an XML file through an XmlDao,
' and to look up enum member names and values. Setting AssemblyName chooses both the assembly to
' load and the XML file, so it must be set before WrtXML is called. WrtXML loads the assembly and
' opens one table per exported type. GetClassMember then sends each declared method and property
' to a writer that records its name, return type and parameters. The enum helpers keep no state.
Option Strict Off
Imports System.Reflection

Namespace Info
Public Class ClassMemberInfo
    Inherits Info.Base

    Private mDll As System.Reflection.Assembly
    Private mXml As New JalvaNex.Xml.XmlDao
    Private mstrAssemblyName As String

    Public Property AssemblyName() As String
        Get
            Return mstrAssemblyName
        End Get
        Set(ByVal Value As String)
            mstrAssemblyName = Value
            ' The XML file name is the assembly path plus a suffix, so Foo.dll gives
            ' Foo.dll_ClassInfo.xml in the same folder.
            mXml.XmlPath = Value & "_ClassInfo.xml"
            mXml.RootName("") = Value
        End Set
    End Property

    Public Sub WrtXML()
        Dim mMem As MemberInfo
        Try
            mDll = Reflection.Assembly.LoadFrom(AssemblyName)
            ' Each exported Type is handled through its MemberInfo base. Its ToString gives the
            ' full name, with nested types written as Outer+Inner, and that name both labels the
            ' table and is passed back to Assembly.GetType.
            For Each mMem In mDll.GetExportedTypes()
                mXml.TableName(JalvaNex.Xml.XmlDao.eRecNameType.Member_Comstant) = mMem.ToString
                mXml.OpenTable()
                GetClassMember(mMem.ToString)
            Next
            ' UpdateRecord runs once, after every type has been written, not once per type.
            mXml.UpdateRecord()
        Catch ex As ExceptionCus.MyException
        Catch ex2 As Exception
            ' Any other exception is wrapped in a new MyException, which is not thrown here, and a
            ' MyException from the Try is caught with nothing done, so WrtXML returns normally
            ' either way.
            Dim mEx As New ExceptionCus.MyException(, ex2)
        End Try
    End Sub

    Private Sub GetClassMember(ByVal pClassNameFull As String)
        Try
            Dim mTypeOfObj As Type
            Dim mMemberInfoArray As MemberInfo()
            Dim mMemberInfo As MemberInfo
            Dim mMethodInfo As MethodInfo
            ' For a generic type, ToString gives a form such as List`1[T] that GetType does not
            ' resolve, so Nothing comes back and the check below throws.
            mTypeOfObj = mDll.GetType(pClassNameFull)
            If mTypeOfObj Is Nothing Then
                Throw New ExceptionCus.MyException(pClassNameFull & " のTypeが作成できませんでした。" & vbCrLf _
                              & "ジェネリック型のクラスは出力できません。")
            End If

            ' DeclaredOnly leaves out inherited members, and the other flags take in instance and
            ' shared members of every access level.
            mMemberInfoArray = mTypeOfObj.GetMembers( _
                      Reflection.BindingFlags.DeclaredOnly Or _
                      Reflection.BindingFlags.Instance Or _
                      Reflection.BindingFlags.Static Or _
                      Reflection.BindingFlags.Public Or _
                      Reflection.BindingFlags.NonPublic _
                  )
            For Each mMemberInfo In mMemberInfoArray
                With mMemberInfo
                    ' Only methods and properties are recorded; constructors, fields, events and
                    ' nested types fall through the Select.
                    Select Case .MemberType
                        Case MemberTypes.Method
                            mMethodInfo = CType(mMemberInfo, MethodInfo)
                            ' Special-name methods include property get_ and set_ accessors, event
                            ' add_ and remove_ methods and operators, so skipping them keeps
                            ' accessors from being listed again beside their property.
                            If mMethodInfo.IsSpecialName = False Then
                                GetMethodInfo(mMemberInfo)
                            End If
                        Case MemberTypes.Property
                            Call GetPropertyInfo(CType(mMemberInfo, PropertyInfo))
                    End Select
                End With
            Next
        Catch ex As ExceptionCus.MyException
        Catch ex2 As Exception
            Dim mEx As New ExceptionCus.MyException("", ex2)
        End Try

    End Sub

    Private Sub GetPropertyInfo(ByVal pPropertyInfo As PropertyInfo)
        Try
            Dim mParamInfoArray As ParameterInfo()
            Dim mParamInfo As ParameterInfo
            Dim mLoop As Integer
            mXml.AddOrEdit(JalvaNex.Xml.XmlDao.eRecType.NOT_RID, "Name", pPropertyInfo.Name, "MemberType", pPropertyInfo.MemberType.ToString)
            mXml.Fields("ReturnType") = pPropertyInfo.PropertyType.ToString
            ' GetIndexParameters is empty for an ordinary property, so the loop runs zero times;
            ' an indexer Item(index As Integer) gets one Param field named index with the value
            ' System.Int32.
            mParamInfoArray = pPropertyInfo.GetIndexParameters()
            For mLoop = 0 To mParamInfoArray.Length - 1
                mParamInfo = mParamInfoArray(mLoop)
                mXml.Fields("Param", "Name", mParamInfo.Name) = mParamInfo.ParameterType.ToString
            Next
        Catch ex As ExceptionCus.MyException
        Catch ex2 As Exception
            Dim mEx As New ExceptionCus.MyException("", ex2)
        End Try

    End Sub

    Private Sub GetMethodInfo(ByVal pMethodInfo As MethodInfo)
        Try
            Dim mParamInfoArray As ParameterInfo()
            Dim mParamInfo As ParameterInfo
            Dim mLoop As Integer
            mXml.AddOrEdit(JalvaNex.Xml.XmlDao.eRecType.NOT_RID, "Name", pMethodInfo.Name, "MemberType", pMethodInfo.MemberType.ToString)
            mXml.Fields("ReturnType") = pMethodInfo.ReturnType.ToString
            mParamInfoArray = pMethodInfo.GetParameters
            For mLoop = 0 To mParamInfoArray.Length - 1
                mParamInfo = mParamInfoArray(mLoop)
                mXml.Fields("Param", "Name", mParamInfo.Name) = mParamInfo.ParameterType.ToString
            Next
        Catch ex As ExceptionCus.MyException
        Catch ex2 As Exception
            Dim mEx As New ExceptionCus.MyException("", ex2)
        End Try
    End Sub
End Class

Public Class EnumMemberInfo
    ''' <summary>
    ''' Returns the member names in the order GetFields gives them; for a T that is not an enum it
    ''' returns that type's public shared field names instead.
    ''' </summary>
    Public Function GetEnumFieldNameStrings(Of T)() As System.Collections.ArrayList

        Dim mList As New System.Collections.ArrayList
        Dim mType As Type = GetType(T) '型情報を取得 
        ' Only the static fields are the enum's members; the instance field value__ holds the
        ' underlying value.
        For Each mMem As MemberInfo In mType.GetFields(BindingFlags.Public Or BindingFlags.Static)
            mList.Add(mMem.Name)
        Next
        Return mList
    End Function
    Public Function GetEnumValue(Of T)(ByVal pFieldName As String) As T
        Dim mEnumObj As T
        ' mEnumObj holds the default value of T, and for an enum that boxes to a value whose
        ' GetType is the enum type itself.
        Dim mType As Type = mEnumObj.GetType
        Dim mInfo As System.Reflection.FieldInfo
        mInfo = mType.GetField(pFieldName)

        ' GetValue on a shared field ignores its argument, so the string passed has no effect, and
        ' the Object result is converted to T late-bound under Option Strict Off. An unknown name
        ' leaves mInfo as Nothing, and this line then throws NullReferenceException.
        Return mInfo.GetValue(mInfo.ToString)
    End Function
    Public Function GetEnumFieldNameString(Of T)(ByVal pNumber As Integer) As String
        Dim mEnumObj As T
        Dim mType As Type = mEnumObj.GetType
        Dim mInfo As System.Reflection.FieldInfo
        For Each mInfo In mType.GetFields
            ' The value__ field has the underlying integer type rather than the enum type, so this
            ' test keeps only the named members.
            If mInfo.FieldType.IsEnum = True Then
                ' The raw constant is in the underlying type and is compared late-bound with
                ' pNumber; when two members share a value, the first field returned wins.
                If mInfo.GetRawConstantValue = pNumber Then
                    Dim mName As String
                    mName = mEnumObj.GetType.ToString
                    ' A nested enum prints as Outer+Color, so Red = 1 in Ns.Outer.Color gives
                    ' Ns.Outer.Color.Red for pNumber 1.
                    mName = mName.Replace("+", ".")
                    Return mName & "." & mInfo.Name
                End If
            End If
        Next
        Return Nothing
    End Function

    Public Function GetEnumValue(ByVal pAssemblyName As String, ByVal pEnumFullName As String, ByVal pFieldName As String) As Object
        Try
            Dim mAssemblyObj As System.Reflection.Assembly
            ' A backslash marks pAssemblyName as a file path to load; any other value is ignored
            ' and the running application's own assembly is searched.
            If pAssemblyName.IndexOf("\") > -1 Then
                mAssemblyObj = System.Reflection.Assembly.LoadFrom(pAssemblyName)
            Else
                mAssemblyObj = System.Reflection.Assembly.Load(My.Application.Info.AssemblyName)
            End If
            Dim mEnumObj As Type
            Dim mInfo As System.Reflection.FieldInfo

            mEnumObj = mAssemblyObj.GetType(pEnumFullName)
            mInfo = mEnumObj.GetField(pFieldName)
            Return mInfo.GetValue(mEnumObj.ToString)
        Catch ex As Exception
            ' The inputs are attached to the exception's Data before wrapping, and the function
            ' then falls through to return Nothing.
            ex.Data("pAssemblyName") = pAssemblyName
            ex.Data("pEnumFullName") = pEnumFullName
            ex.Data("pFieldName") = pFieldName
            Dim mEx As New ExceptionCus.MyException(, ex)
        Finally
        End Try
        Return Nothing
    End Function
End Class
End Namespace
