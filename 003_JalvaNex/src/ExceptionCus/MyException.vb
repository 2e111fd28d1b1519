Imports System.Xml.Serialization
Imports System.Data.OleDb

Namespace ExceptionCus

''' <summary>
''' Every constructor also creates a MyExceptionUI as soon as the exception object is built, before
''' any Throw. The third constructor does this only for the Webservice site.
''' </summary>
Public Class MyException
    Inherits System.Exception

    Public Sub New(ByVal message As String)
        MyBase.New(message)
        Dim ui As New MyExceptionUI(message)
        ui = Nothing
    End Sub

    ''' <summary>
    ''' Both parameters are optional, so New MyException() lands here. A call with only a string
    ''' still picks the one-argument constructor, since VB prefers overloads without omitted
    ''' optionals.
    ''' </summary>
    Public Sub New(Optional ByVal message As String = "", Optional ByVal e As System.Exception = Nothing)
        MyBase.New(message, e)
        Dim ui As New MyExceptionUI(message, e)
        ui = Nothing
    End Sub

    Public Sub New(ByVal message As String, ByVal ExceptionCus_BaseXml As String, ByVal site As MyEnum.eSite, ByVal DataTableData As DataTable)
        MyBase.New(message)

        ' For any other site, only the message is stored and no UI object is made.
        If site = MyEnum.eSite.Webservice Then
            Dim ui As New MyExceptionUI(message, ExceptionCus_BaseXml, site, DataTableData)
            ui = Nothing
        End If
    End Sub

End Class

''' <summary>
''' Collects name/value pairs as rows of a two-column DataTable. The Value column is typed Object,
''' so any value fits.
''' </summary>
Public Class MyExceptionTraceData
    Private mDt As DataTable
    Property TraceDataTable As DataTable
        Get
            Return mDt
        End Get
        Set(value As DataTable)
            mDt = value
        End Set
    End Property

    Public Sub New()
        mDt = New DataTable("ExceptionTraceData")
        mDt.Columns.Add("Name", Type.GetType("System.String"))
        mDt.Columns.Add("Value", Type.GetType("System.Object"))
    End Sub

    ''' <summary>
    ''' Adds one row per key, in the dictionary's enumeration order, through the single-pair
    ''' overload. Each key is converted to String for the Name column.
    ''' </summary>
    Public Sub AddList(pData As System.Collections.IDictionary)
        Dim lNameEnum As System.Collections.IEnumerator = pData.Keys.GetEnumerator

        Dim lstr As String
        Do While lNameEnum.MoveNext
            lstr = lNameEnum.Current
            Me.AddList(lstr, (pData(lstr)))
        Loop
    End Sub

    ''' <summary>
    ''' Rows are appended with no check, so repeated names produce repeated rows.
    ''' </summary>
    Public Sub AddList(pName As String, pVal As Object)
        Dim lRow As DataRow = mDt.NewRow
        lRow("Name") = pName
        lRow("Value") = pVal
        mDt.Rows.Add(lRow)
    End Sub
End Class

End Namespace
