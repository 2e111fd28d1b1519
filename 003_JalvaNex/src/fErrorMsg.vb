''' <summary>
''' Error dialog that shows a message, a stack trace and a data grid. The caller sets ErrorType,
''' Massage, StackTrace and DataTable before showing it. The text setters fill their boxes at once,
''' and the DataTable setter turns complex values in Object columns into XML text before binding a
''' DataView to the grid. ErrorType is read during Load: SystemErr shows the trace button and
''' message scroll bars, while UserErr hides them. Show詳細 switches the form height between 165 and
''' 400, and mbln詳細表示 records which height is current so the button click can toggle it.
''' </summary>
Public Class fErrorMsg
    ''' <summary>
    ''' True while the form is expanded. Only Show詳細 changes it, so the toggle stays in step with
    ''' the height.
    ''' </summary>
    Private mbln詳細表示 As Boolean = False

    Public Sub New()
        ' InitializeComponent() をコールします。
        InitializeComponent()

    End Sub

    Public Property ErrorType As JalvaNex.ExceptionCus.MyEnum.eErrorType
        Get
            Return mErrorType
        End Get
        Set(ByVal Value As JalvaNex.ExceptionCus.MyEnum.eErrorType)
            mErrorType = Value
        End Set
    End Property
    Private mErrorType As JalvaNex.ExceptionCus.MyEnum.eErrorType

    Public Property Massage() As String
        Get
            Return mstrMassage
        End Get
        Set(ByVal Value As String)
            mstrMassage = Value
            Me.txtMsg.Text = Value
        End Set
    End Property
    Private mstrMassage As String


    Public Property StackTrace() As String
        Get
            Return mstrStackTrace
        End Get
        Set(ByVal Value As String)
            mstrStackTrace = Value
            Me.txtStackTrace.Text = Value
        End Set
    End Property
    Private mstrStackTrace As String

    ''' <summary>
    ''' The passed table itself is changed in place, and it must not be Nothing. For example, a
    ''' DateTime held in an Object column is replaced by its XML text.
    ''' </summary>
    Public WriteOnly Property DataTable As DataTable
        Set(value As DataTable)
            mDataTable = value
            For li行 As Integer = 0 To mDataTable.Rows.Count - 1
                Dim lObj As Object = Nothing
                For li列 As Integer = 0 To mDataTable.Columns.Count - 1

                    lObj = mDataTable.Rows(li行)(li列)

                    ' A typed column (e.g. a date column) shows its values as they are; only an Object
                    ' column can take the XML text in their place.
                    If TypeOf lObj Is String Or TypeOf lObj Is Int16 Or TypeOf lObj Is Integer Or TypeOf lObj Is Long Or TypeOf lObj Is Int32 Or TypeOf lObj Is Decimal Or TypeOf lObj Is Double Or TypeOf lObj Is Single Or TypeOf lObj Is Boolean Or mDataTable.Columns(li列).DataType IsNot GetType(Object) Then
                        '何もしない
                    Else
                        Dim lstr As String
                        lstr = Me.SerializeString(lObj)
                        mDataTable.Rows(li行)(li列) = lstr
                    End If
                Next
            Next
            ' The grid binds to a DataView over the rewritten table, not to the table directly.
            Dim ldata As Object = New DataView(mDataTable)
            Me.dgv.DataSource = ldata

        End Set
    End Property
    Private mDataTable As DataTable


    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        'ダイアログを閉じる(OKで）
        Me.Close()
    End Sub

    Private Sub fErrorMsg_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        'フォームがアクティブになったらOKボタンにフォーカス移動
        Me.btnOK.Focus()
    End Sub

    Private Sub fErrorMsg_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.txtMsg.BackColor = Me.BackColor
        Me.txtStackTrace.BackColor = Me.BackColor

        'フォームロード時に選択されている文字を解除
        Me.txtMsg.Select(0, 0)

        ' An ErrorType other than these two leaves the button and scroll bars as they were
        ' designed.
        Select Case ErrorType
            Case JalvaNex.ExceptionCus.MyEnum.eErrorType.SystemErr
                Me.btnShowTrace.Visible = True
                Me.txtMsg.ScrollBars = ScrollBars.Both
            Case JalvaNex.ExceptionCus.MyEnum.eErrorType.UserErr
                Me.btnShowTrace.Visible = False
                Me.txtMsg.ScrollBars = ScrollBars.None
        End Select

        ' The form always opens collapsed, at height 165.
        Show詳細(False)
    End Sub

    Private Sub btnShowTrace_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnShowTrace.Click

        If mbln詳細表示 = False Then
            Show詳細(True)
        Else
            Show詳細(False)
        End If
    End Sub

    Public Sub Show詳細(ByVal p詳細表示 As Boolean)
        If p詳細表示 Then
            Me.Height = 400
            mbln詳細表示 = True
            btnShowTrace.Text = "詳細非表示>>"
        ElseIf p詳細表示 = False Then
            Me.Height = 165
            mbln詳細表示 = False
            btnShowTrace.Text = "詳細表示>>"
        End If
    End Sub


    ''' <summary>
    ''' Serializes into sb through a StringWriter, so the text includes an XML declaration. A
    ''' Nothing argument fails at GetType inside the Try and also returns "".
    ''' </summary>
    Function SerializeString(ByVal pObj As Object) As String

        Dim xs As System.Xml.Serialization.XmlSerializer
        Dim sb As New System.Text.StringBuilder
        Dim sw As New IO.StringWriter(sb)
        Try
            ' A type that XmlSerializer cannot take (e.g. DBNull) fails here and gives "".
            xs = New System.Xml.Serialization.XmlSerializer(pObj.GetType)
            xs.Serialize(sw, pObj)
            Return sb.ToString
        Catch ex As Exception

        Finally
            ' Finally closes the writer on both the success and failure paths, after sb has
            ' already produced the result.
            sw.Close()
        End Try

        Return ""
    End Function

End Class
