Imports System.Data
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports JalvaNex.ExceptionCus
Imports JalvaNex.FileDirectry
Imports JalvaNex.Dao

Namespace Dao
''' <summary>
''' Wraps a SQL Server connection, one SqlCommand and a DataTable so that rows can be loaded, bound
''' and written back. The first two constructors open the connection and load at once, either a
''' caller's SELECT or a schema-only empty result. GetEnumerator, which LoadData also calls, builds
''' the command text, fills the table, attaches a primary key read from catalog metadata and
''' rebuilds the DataView and BindingSource. Update passes the same command to a SqlDataAdapter so
''' changes go back through generated statements, and Close releases the connection. Failures set
''' IsError and hand the exception to MyException instead of propagating it, so callers check
''' IsError after each call.
''' </summary>
Public Class DataSetAct : Inherits Base

#Region "変数宣言"
    ' <Summary>SQL接続用</Summary>
    Private _con As SqlConnection
    ' <Summary>コマンド</Summary>
    Private _cmd As SqlCommand
    ' <Summary>コマンド</Summary>
    Public Property SqlCommand() As SqlCommand
        Get
            Return _cmd
        End Get
        Set(ByVal value As SqlCommand)
            ' GetEnumerator and Update reuse a command assigned here: GetEnumerator overwrites its
            ' CommandText and CommandType but keeps whatever Connection it has.
            _cmd = value
        End Set
    End Property

    ' <Summary>接続文字列</Summary>
    Private _ConnectionString As String
    ' <Summary>接続文字列</Summary>
    Public Property ConnectionString() As String
        Get
            Return _ConnectionString
        End Get
        Set(ByVal value As String)
            _ConnectionString = value
        End Set
    End Property
    ' <Summary>Select文</Summary>
    Private _SelectSql As String = ""
    ' <Summary>Select文</Summary>
    Public Property SelectSql() As String
        Get
            Return _SelectSql
        End Get
        Set(ByVal value As String)
            ' When non-empty, this text takes precedence over every filter and SELECT passed to
            ' GetEnumerator or LoadData.
            _SelectSql = value
        End Set
    End Property


    ' <Summary>データテーブル</Summary>
    Private _DataTable As DataTable
    ' <Summary>データテーブル</Summary>
    Public Property DataTable() As DataTable
        Get
            Return _DataTable
        End Get
        Set(ByVal value As DataTable)
            ' The table's TableName is what GetEnumerator queries when no SQL is given, and what
            ' GetPrimaryKeyForDataTable looks up.
            _DataTable = value
        End Set
    End Property
    ' <Summary>データビュー</Summary>
    Private _DataView As DataView
    ' <Summary>データビュー</Summary>
    Public Property DataView() As DataView
        Get
            Return _DataView
        End Get
        Set(ByVal value As DataView)
            _DataView = value
        End Set
    End Property

    ''' <summary>
    ''' Every successful GetEnumerator creates a new instance, so a control bound to an earlier one
    ''' stays on the previous object.
    ''' </summary>
    Private _BindingSource As BindingSource

    Public Property BindingSource() As BindingSource
        Get
            Return _BindingSource
        End Get
        Set(ByVal value As BindingSource)
            _BindingSource = value
        End Set
    End Property
   

    ''' <summary>
    ''' Applied to the command on each open and each load; StoredProcedure also makes
    ''' GetPrimaryKeyForDataTable skip the key lookup.
    ''' </summary>
    Private _CommandType As CommandType = CommandType.Text

    Public Property CommandType() As CommandType
        Get
            Return _CommandType
        End Get
        Set(ByVal value As CommandType)
            _CommandType = value
        End Set
    End Property

#End Region
#Region "関数定義"
    ''' <summary>両フィールドを設定</summary>
    ''' <param name="pConnectionString">DB接続文字列</param>
    ''' <param name="pDBTableName">DB物理テーブル</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal pConnectionString As String, ByVal pDBTableName As String, Optional ByVal pFullSelectSql As String = "")
        ' With a full SELECT the table stays unnamed, so the text is loaded as given, and the key
        ' lookup, which queries an empty name, finds no object.
        Dim _Dt As New DataTable()
        If pFullSelectSql = "" Then
            _Dt.TableName = pDBTableName
        End If
        OpenConnect(pConnectionString, _Dt, pFullSelectSql)
    End Sub
    ''' <summary>両フィールドを設定</summary>
    ''' <param name="pConnectionString">DB接続文字列</param>
    ''' <param name="pDataTableCus">データテーブルオブジェクト</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal pConnectionString As String, ByVal pDataTableCus As DataTable)
        ' The caller's table is used as is: its TableName picks the queried table, and the load
        ' uses a 1=0 filter, so only columns arrive.
        OpenConnect(pConnectionString, pDataTableCus)
    End Sub
    ''' <summary>両フィールドを設定</summary>
    ''' <param name="pConnectionString">DB接続文字列</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal pConnectionString As String)
        ' No query runs here; rows arrive only after SelectSql is set or LoadData is called, and
        ' without SelectSql the query targets a table literally named datatable.
        Dim _Dt As New DataTable("datatable")
        DataTable = _Dt
        OpenConnectNormal(pConnectionString)
    End Sub
    ''' <summary>
    ''' SQLServerへⅠs_Not暫定
    ''' </summary>
    ''' <param name = "pConnectionString">
    ''' </param>
    ''' <param name = "pDataTableCus">
    ''' </param>
    ''' <remarks></remarks>
    Private Sub OpenConnect(ByVal pConnectionString As String, ByVal pDataTableCus As DataTable, Optional ByVal pFullSelectSql As String = "")

        Try
            IsError = False
            ConnectionString = pConnectionString
            _con = New SqlConnection
            _con.ConnectionString = ConnectionString
            ' The connection stays open and shared by every later load and Update until Close.
            _con.Open()

            DataTable = pDataTableCus
            _cmd = New SqlCommand
            If Not pFullSelectSql = "" Then
                _cmd.CommandText = pFullSelectSql
            Else
                ' Doubling ] keeps the name inside bracket quoting, e.g. a]b becomes [a]]b];
                ' GetEnumerator rebuilds this text anyway.
                _cmd.CommandText = "select * from [" & DataTable.TableName.Replace("]", "]]") & "]"
            End If
            _cmd.CommandType = CommandType
            _cmd.Connection = _con
            If Not pFullSelectSql = "" Then
                GetEnumerator("", LoadOption.PreserveChanges, pFullSelectSql)
            Else
                ' The 1=0 condition returns no rows, so the table gets its columns and key from
                ' the database while staying empty, ready for new rows and Update.
                GetEnumerator("1=0", LoadOption.PreserveChanges, "")
            End If
        Catch ex As Exception
            ' Any failure, including an unreachable server, leaves IsError True while the object
            ' still exists, with _con possibly closed or _cmd unset.
            IsError = True
            Dim myex As New MyException(Nothing, ex)
            myex = Nothing
        Finally

        End Try
    End Sub
    ''' <summary>
    ''' SQLServerへⅠs_Not暫定
    ''' </summary>
    ''' <param name = "pConnectionString">
    ''' </param>
    ''' <remarks></remarks>
    Private Sub OpenConnectNormal(ByVal pConnectionString As String)

        Try
            IsError = False
            ConnectionString = pConnectionString
            _con = New SqlConnection
            _con.ConnectionString = ConnectionString
            _con.Open()
            _cmd = New SqlCommand

            ' Unlike OpenConnect, no CommandText is set here; GetEnumerator builds it on the first
            ' load.
            _cmd.CommandType = CommandType
            _cmd.Connection = _con
        Catch ex As Exception
            IsError = True
            Dim myex As New MyException(Nothing, ex)
            myex = Nothing
        Finally

        End Try
    End Sub

    ''' <summary>LOOP</summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetEnumerator(Optional ByVal pFilterSql As String = "", Optional ByVal pLoadOption As LoadOption = LoadOption.PreserveChanges, Optional ByVal pSelectSql As String = "") As IEnumerator
        Try
            IsError = False
            ' Precedence is SelectSql, then pSelectSql, then the table name with or without a
            ' WHERE. Example: no SelectSql, filter ID=5 and table T give SELECT * FROM [T] WHERE
            ' ID=5. The filter is inserted verbatim, so it must be a valid T-SQL condition.
            If Not SelectSql = "" Then
                _cmd.CommandText = SelectSql
            ElseIf Not pSelectSql = "" Then
                _cmd.CommandText = pSelectSql
            ElseIf pFilterSql = "" Then
                _cmd.CommandText = "SELECT * FROM [" & DataTable.TableName.Replace("]", "]]") & "]"

            Else
                _cmd.CommandText = "SELECT * FROM [" & DataTable.TableName.Replace("]", "]]") & "] WHERE " & pFilterSql
            End If


            _cmd.CommandType = CommandType

            Dim dr As SqlDataReader = _cmd.ExecuteReader

            ' Clear empties the rows before Load, so each call replaces the data instead of
            ' appending to it.
            DataTable.Clear()
            DataTable.Load(dr, pLoadOption)
            ' Key columns are looked up by table name on a separate connection; a result of
            ' Nothing (stored procedure, no key or lookup failure) leaves any earlier PrimaryKey
            ' in place.
            Dim CKey As Array = Me.GetPrimaryKeyForDataTable

            If Not CKey Is Nothing Then
                DataTable.PrimaryKey = CKey
            End If
            dr = Nothing
            _DataView = Nothing
            ' The view and the binding source are rebuilt over the same table so they reflect the
            ' new load.
            _DataView = New DataView(DataTable)
            _BindingSource = Nothing
            _BindingSource = New BindingSource
            _BindingSource.DataSource = _DataTable
            ' Callers iterate DataRow objects; on failure the function ends with Nothing.
            Return DataTable.Rows.GetEnumerator()

        Catch ex As Exception
            ' Storing the command text and type in ex.Data gives MyException the failing SQL.
            ex.Data("_cmd.CommandText") = _cmd.CommandText
            ex.Data("_cmd.CommandType") = CType(_cmd.CommandType, CommandType).ToString
            IsError = True
            Dim myex As New MyException(Nothing, ex)
            myex = Nothing

        Finally

        End Try
    End Function

    ''' <summary>データロード</summary>
    ''' <param name="pFilterSql">Where条件（不要の場合は「""」</param>
    ''' <remarks></remarks>
    Public Sub LoadData(Optional ByVal pFilterSql As String = "", Optional ByVal pLoadOption As LoadOption = LoadOption.PreserveChanges, Optional ByVal pSelectSql As String = "")
        Try
            IsError = False
            GetEnumerator(pFilterSql, pLoadOption, pSelectSql)
        Catch ex As Exception
            IsError = True
            Dim myex As New MyException(Nothing, ex)
            myex = Nothing

        Finally

        End Try
    End Sub
    ''' <summary>データロード</summary>
    Public Sub LoadData(ByVal pClearDataTable As Boolean, Optional ByVal pDataTableName As String = "datatable")

        Try
            IsError = False
            ' True discards the old table, with its columns and key, and starts an empty one under
            ' pDataTableName; that name becomes the queried table unless SelectSql is set.
            If pClearDataTable = True Then
                DataTable = Nothing
                Dim _Dt As New DataTable(pDataTableName)
                DataTable = _Dt
            End If

            ' With the defaults there is no filter and no extra SELECT, so SelectSql runs, or else
            ' SELECT * of the whole table.
            GetEnumerator()
        Catch ex As Exception
            IsError = True

            Dim myex As New MyException(Nothing, ex)
            myex = Nothing

        Finally

        End Try
    End Sub
#End Region
    ''' <summary>更新</summary>
    ''' <remarks></remarks>
    Public Function Update(Optional ByVal pDataTable As DataTable = Nothing) As Boolean
        Try
            IsError = False
            Dim _sda As New SqlDataAdapter
            ' SqlCommandBuilder derives INSERT, UPDATE and DELETE from this command's current
            ' text, which is whatever GetEnumerator last ran; UPDATE and DELETE need that result
            ' to include a key or unique column.
            _sda.SelectCommand = _cmd
            Dim _scb As New SqlCommandBuilder(_sda)
            If pDataTable Is Nothing Then
                ' Only rows with pending changes are sent, and each row that succeeds is accepted.
                _sda.Update(DataTable)
            Else
                _sda.Update(pDataTable)
            End If

            _sda = Nothing
            _scb = Nothing
            Return True
        Catch ex As Exception
            IsError = True
            Dim myex As New MyException(Nothing, ex)
            myex = Nothing

        Finally

        End Try
        ' Reached only after a caught failure; rows sent before that failure stay written.
        Return False
    End Function
    ''' <summary>閉じる</summary>
    ''' <remarks></remarks>
    Public Sub Close()
        _cmd = Nothing
        ' Only the connection is released; the table, view and binding source keep their data, but
        ' loading or updating needs a new object because _cmd and _con are cleared.
        If _con IsNot Nothing Then _con.Close()
        _con = Nothing
    End Sub
    ''' <summary>主キー取得</summary>
    ''' <remarks></remarks>
    Public Function GetPrimaryKeyForDataTable() As Array
        Try
            IsError = False
            ' A stored procedure has no table to inspect, so no key is attached.
            If CommandType = CommandType.StoredProcedure Then
                Return Nothing
            End If

            ' These locals shadow the fields, so the shared connection and command are left
            ' untouched.
            Dim _con As New SqlClient.SqlConnection
            _con.ConnectionString = ConnectionString
            _con.Open()

            ' Declared as Object, so the calls below bind late, at run time.
            Dim _cmd As Object = New System.Data.SqlClient.SqlCommand
            ' Returns the names of the columns in the primary-key index of every object with this
            ' name, whatever its schema.
            Dim sql As String = "select name as KeyColName FROM sys.all_columns " _
            & "WHERE   (object_id ) IN  ( SELECT object_id FROM sys.objects WHERE sys.objects.name = @tblName ) " _
            & "AND  (column_id) IN   " _
            & "(SELECT   idxc.column_id   " _
            & "FROM  sys.index_columns AS idxc                    " _
            & "INNER JOIN  sys.objects  ON idxc.object_id = sys.objects.object_id                   " _
            & "INNER JOIN sys.indexes AS idx    " _
            & "ON idxc.object_id = idx.object_id  AND  idxc.index_id = idx.index_id                    " _
            & "WHERE  (idx.is_primary_key = 1) and (sys.objects.name = @tblName) " _
            & " )"

            ' The table name is passed as a parameter, not concatenated into the text.
            _cmd.Parameters.AddWithValue("@tblName", DataTable.TableName)
            _cmd.CommandText = sql
            _cmd.Connection = _con
            Dim _dr As SqlDataReader = _cmd.ExecuteReader

            Dim _Dt As New DataTable
            _Dt.Load(_dr)
            Dim _ColumnList() As DataColumn = Nothing
            ' No rows leaves _ColumnList as Nothing, which the caller treats as no key; otherwise
            ' each name maps to the loaded column of that name, in the order the query returns
            ' them, e.g. a key (A, B) gives a two-element array.
            If _Dt.Rows.Count > 0 Then
                ReDim _ColumnList(_Dt.Rows.Count - 1)
                Dim i As Integer = 0
                Dim _Dc As DataColumn
                For Each dr As DataRow In _Dt.Rows
                    _Dc = DataTable.Columns.Item(dr.Item("KeyColName"))
                    _ColumnList(i) = _Dc
                    i += 1
                Next
            End If
            _Dt = Nothing

            _dr = Nothing
            _cmd = Nothing
            _con.Close()
            _con = Nothing

            Return _ColumnList
        Catch ex As Exception
            ' On failure the function ends with Nothing.
            IsError = True
            Dim myex As New MyException(Nothing, ex)
            myex = Nothing

        Finally

        End Try

    End Function
End Class
End Namespace
