Imports System.Data
Imports System.IO
Imports System.Text
Imports JalvaNex.ExceptionCus
Imports JalvaNex.FileDirectry
Imports JalvaNex.Dao

Namespace Dao
''' <summary>
''' Moves data between tab-separated text files and the DataTable held in the DataTable property.
''' ImportTabText appends rows to an existing table whose columns are already defined, matching the
''' file's header names after ChangeColName normalises them. GetDataTable instead builds a new
''' all-string table from the file's header. ExportTabText writes the table's column names and its
''' optionally filtered rows back out. Reading, writing and splitting into lines go through
''' FileDirectry.File and StringCus.
''' </summary>
Public Class DataTableForTabText : Inherits Base
#Region "変数宣言"
    ' <Summary>データテーブル</Summary>
    Private _DataTable As DataTable
    ' <Summary>データテーブル</Summary>
    Public Property DataTable() As DataTable
        Get
            Return _DataTable
        End Get
        Set(ByVal value As DataTable)
            _DataTable = value
        End Set
    End Property

#End Region

#Region "関数定義"
    Public Sub New()
    End Sub

    ''' <summary>タブテキストを読み込む</summary>
    ''' <param name="pTabTextPath">タブテキストのパス</param>
    ''' <remarks></remarks>
    Public Function ImportTabText(ByVal pTabTextPath As String, Optional ByVal pEncoding As System.Text.Encoding = Nothing) As System.Int64
        Dim _sc As New StringCus
        Dim _File As New FileDirectry.File
        Dim DataArray() As String = Nothing
        Dim ColName As String = ""
        Dim ColIndex As Integer = -1
        Dim LoadValue As Object = Nothing
        'インポート行
        Dim ReturnCount As Int64 = 0

        Try

            Dim _str As String = _
                _File.ReadFile(pTabTextPath, SeekOrigin.Begin, pEncoding)

            ' Dropping a tab right before each line break removes trailing empty fields, so a
            ' header ending in a tab yields no extra blank name.
            _str = _str.Replace(vbTab & vbCrLf, vbCrLf)

            Dim _i As Integer = 0
            ' The header may have at most as many fields as the table has columns; a longer header
            ' fails the copy below and ends the import through the general handler.
            ReDim DataArray(DataTable.Columns.Count - 1)

            Dim _str1 As String
            Dim _Enumerator As IEnumerator = _sc.GetStringEnumerator(_str, False)
            '各行単位で
            While _Enumerator.MoveNext
                _str1 = CStr(_Enumerator.Current)

                ' An empty line ends the import only after the header and the first data line; an
                ' earlier empty line has fewer than two fields and is skipped below.
                If _str1 = "" And _i > 1 Then Exit While

                Dim _str2 As String() = _str1.Split(CType(vbTab, Char))

                ' The first line is the header; its names are kept by position in DataArray for
                ' every later line.
                If _i = 0 Then

                    For cnt As Integer = 0 To _str2.Length - 1

                        DataArray(cnt) = _str2(cnt)

                    Next

                Else

                    Dim NewRow As DataRow = _DataTable.NewRow

                    ' Lines with fewer than two fields are ignored, so a single-column file
                    ' imports nothing.
                    If _str2.Length >= 2 Then
                        '行に指定列が存在する場合
                        For cnt2 As Integer = 0 To _str2.Length - 1


                            ' The header name at the same position picks the target column, so a
                            ' data line with more fields than the header fails here.
                            ColName = ChangeColName(DataArray(cnt2).Trim())
                            ColIndex = cnt2
                            LoadValue = _str2(cnt2)


                            ' Blank header names skip their field, and AutoIncrement columns are
                            ' left for the table to number.
                            If Not _sc.Nk(ColName) = "" Then
                                If DataTable.Columns.Item(ColName) Is Nothing Then
                                    ' The MyException handler below catches this, after which the
                                    ' function ends with the default value 0 even if rows were
                                    ' already added.
                                    Throw New ExceptionCus.MyException("[" & ColName & "] 列がﾃｰﾌﾞﾙに存在しません。(ﾃｷｽﾄﾌｧｲﾙﾌｫｰﾏｯﾄ不正)")
                                ElseIf Not DataTable.Columns.Item(ColName).AutoIncrement Then
                                    ' String columns take the raw text, so an empty field becomes
                                    ' an empty string rather than DBNull.
                                    If DataTable.Columns(ColName).DataType Is GetType(String) Then
                                        NewRow.Item(ColName) = _str2(ColIndex)
                                    Else
                                        If _str2(ColIndex) <> "" Then
                                            ' Commas are removed for non-string columns, e.g.
                                            ' 1,234 becomes 1234 before the DataRow converts it to
                                            ' the column type.
                                            LoadValue = LoadValue.ToString.Replace(",", "")
                                            NewRow.Item(ColName) = LoadValue
                                        Else
                                            NewRow.Item(ColName) = DBNull.Value
                                        End If
                                    End If
                                End If

                            End If


                        Next cnt2
                        _DataTable.Rows.Add(NewRow)
                        ' Counts the rows added; this is the return value on success and after a
                        ' general failure.
                        ReturnCount += 1
                    End If
                End If
                _i += 1
            End While

            Return ReturnCount
        Catch ex As ExceptionCus.MyException

        Catch ex As Exception
            ' The current column name goes into ex.Data so the failing field can be identified.
            ex.Data("ColName") = ColName
            Dim Myex As New ExceptionCus.MyException(Nothing, ex)
            Myex = Nothing
            Return ReturnCount
        Finally
            _sc = Nothing
            _File = Nothing
        End Try

    End Function
    ''' <summary>列名を変換する</summary>
    ''' <param name="pColName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ChangeColName(ByVal pColName As String) As String
        ' VB string comparison treats Nothing as equal to an empty string, so Nothing also returns
        ' at this first branch.
        If pColName = "" Then
            Return pColName
        ElseIf pColName Is Nothing Then
            Return pColName
        End If

        ChangeColName = pColName
        ' Replacements run in this order: brackets and slashes, then full-width and half-width
        ' spaces, double before single so each pair becomes one underscore, then line breaks are
        ' removed.
        ChangeColName = ChangeColName.Replace("(", "_")
        ChangeColName = ChangeColName.Replace(")", "_")
        ChangeColName = ChangeColName.Replace("（", "_")
        ChangeColName = ChangeColName.Replace("）", "_")
        ChangeColName = ChangeColName.Replace("/", "_")
        ChangeColName = ChangeColName.Replace("／", "_")
        ChangeColName = ChangeColName.Replace("　　", "_")
        ChangeColName = ChangeColName.Replace("　", "_")
        ChangeColName = ChangeColName.Replace("  ", "_")
        ChangeColName = ChangeColName.Replace(" ", "_")
        ChangeColName = ChangeColName.Replace(vbCrLf, "")

        ' A leading digit gets an underscore prefix, e.g. 1(a b) becomes 1_a_b_ above and then
        ' _1_a_b_.
        If IsNumeric(ChangeColName.Substring(0, 1)) Then
            ChangeColName = "_" & ChangeColName
        End If
    End Function
    ''' <summary>タブテキストを読み込む
    '''     １行目 データテーブル列名
    ''' 　　２行目
    ''' 　　３行目 インポートデータ</summary>
    ''' <param name="pTableName">テーブル名</param>
    ''' <param name="pTabTextPath">タブテキストのパス</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetDataTable(ByVal pTableName As String, ByVal pTabTextPath As String, Optional ByVal pEncoding As System.Text.Encoding = Nothing) As System.Data.DataTable
        Dim _sc As New StringCus
        Dim _File As New FileDirectry.File


        Try
            ' A fresh table replaces the property's table, so the returned table and DataTable are
            ' the same object afterwards.
            _DataTable = New DataTable
            DataTable.TableName = pTableName

            Dim _str As String = _
                _File.ReadFile(pTabTextPath, SeekOrigin.Begin, pEncoding)

            Dim _i As Integer = 0

            _DataTable.Rows.Clear()

            Dim _str1 As String
            Dim _Enumerator As IEnumerator = _sc.GetStringEnumerator(_str, True)
            '各行単位で
            While _Enumerator.MoveNext
                _str1 = CStr(_Enumerator.Current)

                Dim _str2 As String() = _str1.Split(CType(vbTab, Char))

                ' Each header field becomes a String column named exactly as written, without
                ' ChangeColName; duplicate names make Columns.Add fail, and the function then
                ' returns Nothing.
                If _i = 0 Then

                    '列名登録
                    For cnt As Integer = 0 To _str2.Length - 1

                        _DataTable.Columns.Add(_str2(cnt), GetType(String))

                    Next

                Else

                    Dim NewRow As DataRow = _DataTable.NewRow


                    For cnt2 As Integer = 0 To _str2.Length - 1

                        ' Fields are placed by position: more fields than header columns fails the
                        ' row and returns Nothing, fewer leaves the remaining columns DBNull.
                        NewRow(cnt2) = _str2(cnt2)

                    Next cnt2

                    _DataTable.Rows.Add(NewRow)

                End If
                _i += 1
            End While

            Return DataTable
        Catch er As Exception
            Dim Myex As New MyException(Nothing, er)
            Myex = Nothing
            ' The partly built table stays in DataTable even though Nothing is returned.
            Return Nothing
        Finally
            _sc = Nothing
            _File = Nothing
        End Try
    End Function
    ''' <summary>タブテキストを書き込む</summary>
    ''' <param name="pTabTextPath">タブテキストのパス</param>
    Public Function ExportTabText(ByVal pTabTextPath As String, Optional ByVal pRowFilter As String = "") As Integer
        Dim File As New FileDirectry.File
        Dim OutStr As New System.Text.StringBuilder
        Dim Str As String = ""

        Try

            '列
            For C As System.Int32 = 0 To DataTable.Columns.Count - 1
                If C = DataTable.Columns.Count - 1 Then
                    ' Column names are joined by tabs, with none after the last, to form the
                    ' header line.
                    Str = Str & DataTable.Columns(C).ColumnName
                Else
                    Str = Str & DataTable.Columns(C).ColumnName & ControlChars.Tab
                End If
            Next

            '\r\n
            OutStr.Append(Str & ControlChars.CrLf)


            '行
            Dim DV As New DataView(DataTable)
            ' pRowFilter uses DataView filter-expression syntax; an empty string exports every
            ' row.
            DV.RowFilter = pRowFilter

            For R As System.Int32 = 0 To DV.ToTable.Rows.Count - 1
                Str = ""
                '列
                For C As System.Int32 = 0 To DataTable.Columns.Count - 1
                    If C = DataTable.Columns.Count - 1 Then
                        ' Values are written with ToString, so DBNull becomes an empty field; each
                        ' line ends in CR LF.
                        Str = Str & DV.Item(R).Item(C).ToString
                    Else
                        Str = Str & DV.Item(R).Item(C).ToString & ControlChars.Tab
                    End If
                Next
                '\r\n
                OutStr.Append(Str & ControlChars.CrLf)
            Next


            Str = Nothing

            File.WriteFile(OutStr.ToString, pTabTextPath, SeekOrigin.Begin, True, Nothing)
            ' Returns the number of rows that passed the filter; after a failure the function ends
            ' with 0.
            Return DV.ToTable.Rows.Count

        Catch ex As Exception
            Dim Myex As New MyException(Nothing, ex)
            Myex = Nothing
        Finally
            OutStr = Nothing
            File = Nothing
        End Try
    End Function
#End Region
End Class
End Namespace
