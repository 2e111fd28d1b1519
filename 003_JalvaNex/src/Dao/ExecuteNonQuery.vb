Imports System.Data
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports JalvaNex.ExceptionCus
Imports JalvaNex.FileDirectry
Imports JalvaNex.Dao
Namespace Dao
''' <summary>
''' Runs SQL statements that return no result set over one open SQL Server connection. OpenConnect
''' must be called first to open the connection and create the command. Each ExecuteNonQuery call
''' then reuses that command with new text and the current CommandType, and Close releases both.
''' Errors set IsError and go to MyException instead of propagating.
''' </summary>
Public Class ExecuteNonQuery : Inherits Base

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
            _cmd = value
        End Set
    End Property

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

    ''' <summary>
    ''' SQLServerへⅠs_Not暫定
    ''' </summary>
    ''' <param name = "pConnectionString">
    ''' </param>
    ''' <remarks></remarks>
    Public Sub OpenConnect(ByVal pConnectionString As String)

        Try
            IsError = False

            _con = New SqlConnection
            _con.ConnectionString = pConnectionString
            _con.Open()
            _cmd = New SqlCommand
        Catch ex As Exception
            IsError = True
            Dim myex As New MyException(Nothing, ex)
            myex = Nothing
        Finally

        End Try
    End Sub

    ''' <summary>SQL実行</summary>
    ''' <remarks></remarks>
    Public Sub ExecuteNonQuery(ByVal pFullSelectSql As String)
        Try
            IsError = False
            ' With CommandType StoredProcedure this text is the procedure name; the affected-row
            ' count returned by the call is discarded.
            _cmd.CommandText = pFullSelectSql
            _cmd.CommandType = CommandType
            _cmd.Connection = _con
            _cmd.ExecuteNonQuery()
        Catch ex As Exception
            ex.Data("pFullSelectSql") = pFullSelectSql
            IsError = True
            Dim myex As New MyException(Nothing, ex)
            myex = Nothing

        Finally

        End Try
    End Sub

#End Region
    ''' <summary>閉じる</summary>
    ''' <remarks></remarks>
    Public Sub Close()
        If _cmd IsNot Nothing Then _cmd.Dispose()
        ' After Close, OpenConnect must run again before executing anything, because the
        ' connection field is cleared.
        If _con IsNot Nothing Then _con.Close()
        _con = Nothing
    End Sub
End Class
End Namespace
