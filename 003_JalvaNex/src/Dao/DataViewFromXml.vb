Imports JalvaNex.ExceptionCus
Imports JalvaNex.FileDirectry
Imports JalvaNex.Dao
Imports System.Xml

Namespace Dao
''' <summary>
''' Reads an XML file into a DataTable and hands it out in three forms: a DataView over a copy, a
''' row enumerator, or an array of one field's values converted to a given type. Each call reloads
''' the file from XmlPath, with XmlResolver set to Nothing so external resources are not fetched.
''' </summary>
Public Class DataViewFromXml : Inherits Base
    ''' <summary>XMLパス</summary>
    ''' <remarks></remarks>
    Dim _XmlPath As String
    Dim _dt As DataTable
    Dim _DataTableName As String
    ''' <summary>XMLパス</summary>
    ''' <remarks></remarks>
    Public Property XmlPath() As String
        Get
            Return _XmlPath
        End Get
        Set(ByVal value As String)
            _XmlPath = value
        End Set
    End Property

    ''' <summary>
    ''' Valid only after GetDataView has run; _dt is Nothing before that and after GetArray.
    ''' </summary>
    Public ReadOnly Property DataTableName() As String
        Get
            Return _dt.TableName
        End Get
    End Property

    Public Sub New(ByVal XmlPath As Object)
        Me.XmlPath = XmlPath
    End Sub

    Public Overloads Function GetDataView() As System.Data.DataView
        Try
            IsError = False
            _dt = New DataTable
            Dim doc As New XmlDocument
            doc.XmlResolver = Nothing
            doc.PreserveWhitespace = True
            doc.Load(Me.XmlPath)

            Using reader As XmlNodeReader = New XmlNodeReader(doc.DocumentElement)
                _dt.ReadXml(reader)
                ' The view wraps a copy, so edits to it do not reach _dt; on failure the function
                ' ends with Nothing and IsError is True.
                Return New DataView(_dt.Copy)
            End Using

        Catch ex As Exception
            ex.Data("XmlPath") = XmlPath
            Dim myex As New MyException(Nothing, ex)
            myex = Nothing
            Me.IsError = True
        Finally

        End Try
    End Function
    Public Overloads Function GetEnumerator() As Object
        Return Me.GetDataView.GetEnumerator
    End Function
    ''' <summary>
    ''' Each row's field is converted to T with CType, and the array grows by one per row; a file
    ''' with no rows returns Nothing, and load errors reach the caller because there is no handler.
    ''' </summary>
    Public Overloads Function GetArray(Of T)(ByVal pFieldName As String) As Array
        If pFieldName = "" Then
            MsgBox("FieldNameが指定されていません。", MsgBoxStyle.Critical)
            Return Nothing
        End If
        Dim doc As New XmlDocument
        doc.XmlResolver = Nothing
        doc.PreserveWhitespace = True
        doc.Load(Me.XmlPath)
        Using reader As XmlNodeReader = New XmlNodeReader(doc.DocumentElement)
            _dt = New DataTable
            _dt.ReadXml(reader)
        End Using


        Dim dv As DataView = New DataView(_dt.Copy)

        Dim b() As T = Nothing

        Dim row As DataRowView
        Dim c As Integer = 0

        For Each row In dv
            ReDim Preserve b(c)
            b(c) = CType(row.Item(pFieldName), T)
            c += 1
        Next

        _dt = Nothing

        Return b
    End Function
End Class
End Namespace
