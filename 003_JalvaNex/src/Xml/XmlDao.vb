' Reads and writes an XML file laid out as a root element, table elements under it, record
' elements under a table and field elements under a record, with records keyed by attributes such
' as RID. Setting RootName and then TableName builds or finds the root and table elements.
' OpenTable with MoveNext, FindRecord or FindRecordAttribute then selects a current record, or
' AddOrEdit finds or appends one. Fields, GetFieldsArray and Record_Attributes read or write that
' current record, held in Element_Record. UpdateRecord writes the whole document back to XmlPath.
Option Strict On
Option Explicit On
Imports System.Xml

Namespace Xml
Public Class XmlDao
	Inherits XmlBase

	Private s As New MyString
	Private t As New ExceptionCus.MyExceptionTraceData
	Private mstrFieldName(100) As String
	Private mstrFieldValue(100) As String
	Private Element_Root As XmlElement
	Private Element_Talbe As XmlElement
	''' <summary>
	''' Current record shared by MoveNext, the Find methods, AddOrEdit, Fields, GetFieldsArray and
	''' Record_Attributes; it is Nothing after MoveNext runs past the end or a Find finds nothing.
	''' </summary>
	Private Element_Record As XmlElement
	Private Element_Field As XmlElement
	Private Attribute As XmlAttribute
	Private ValText As XmlText

	''' <summary>
	''' Cursor over the table's child nodes, set by OpenTable or a Find method and advanced by
	''' MoveNext; a successful Find leaves it on the match, so MoveNext continues from the next
	''' record.
	''' </summary>
	Private mIenum As System.Collections.IEnumerator
	''' <summary>
	''' Stays eNon until the first AddOrEdit; the Fields setter refuses to write while it is eNon.
	''' </summary>
	Private mintNewEdit As eNewEdit = eNewEdit.eNon

	Private Enum eNewEdit
		eNon
		eNew
		eEdi
	End Enum

	Public Enum eRecType
		RID = 1
		NOT_RID
	End Enum

	''' <summary>
	''' Chooses how the TableName setter names record elements: derived from the table name, or
	''' fixed as Record or Member.
	''' </summary>
	Public Enum eRecNameType
		TableName_Base = 0
		Record_Constant
		Member_Comstant
	End Enum

	Sub New()
		MyBase.New("", True)
		MyBase.PreserveWhitespace = False
	End Sub

	Private mstrRootName As String
	''' <summary>
	''' pPath_Xsl becomes the href of an xml-stylesheet processing instruction, so
	''' RootName("list.xsl") = "Data" on an empty document gives the declaration,
	''' &lt;?xml-stylesheet type='text/xsl' href='list.xsl'?&gt; and an empty &lt;Data/&gt;.
	''' </summary>
	Public Property RootName(Optional ByVal pPath_Xsl As String = "") As String
		Get
			Return Me.mstrRootName
		End Get
		Set(ByVal Value As String)
			Try
				' With XmlPath empty, the exception thrown here is caught below and the setter
				' returns without storing the name.
				If Me.XmlPath = "" Then Throw New ExceptionCus.MyException("XmlPathプロパティーが設定されていません。")
				Me.mstrRootName = Value
				Me.Element_Root = Me.mDoc.CreateElement(Me.mstrRootName)
				Dim declar As XmlDeclaration = Me.mDoc.CreateXmlDeclaration("1.0", "UTF-8", Nothing)
				
				Dim xsl As String = "type='text/xsl' href='" & pPath_Xsl & "'"
				Dim pi As XmlProcessingInstruction = Me.mDoc.CreateProcessingInstruction("xml-stylesheet", xsl)

				' Nodes are added only to an empty document; for one already loaded only the name
				' is kept, and later lookups find the root by that name, so it must match the
				' existing root element.
				If Me.mDoc.HasChildNodes = False Then
					Me.mDoc.AppendChild(declar)
					Me.mDoc.AppendChild(pi)
					Me.mDoc.AppendChild(Me.Element_Root)
				End If

			Catch ex As ExceptionCus.MyException
				Return
			Catch ex As Exception
				Dim wMyEX As ExceptionCus.MyException = New ExceptionCus.MyException(Nothing, ex)
				wMyEX = Nothing
			End Try
		End Set
	End Property

	Private mstrTableName, mstrRecordName As String
	Public Property TableName(Optional ByVal pRecordNameType As eRecNameType = eRecNameType.TableName_Base) As String
		Get
			Return Me.mstrTableName
		End Get
		Set(ByVal Value As String)
			Try
				'テーブルがない場合もある
				If Me.mDoc Is Nothing Then Return

				Me.mstrTableName = Value
				Me.mstrTableName = CStr(Chg禁止文字変換(Me.mstrTableName, e変換.変換))
				Me.t.AddList("mstrTableName", Value)
				' With the default type, "User" becomes table "Users" with record "User", and
				' "Users" stays as it is and also gives "User"; Record_Constant and
				' Member_Comstant leave the table name unchanged.
				Select Case pRecordNameType
					Case eRecNameType.Record_Constant			'Record固定
						Me.mstrRecordName = "Record"
					Case eRecNameType.Member_Comstant
						Me.mstrRecordName = "Member"
					Case Else
						'文字列の最後が"s"で終わっていない
						If Right(Me.mstrTableName, 1) <> "s" Then
							Me.mstrTableName = Me.mstrTableName & "s"
						End If
						Me.mstrRecordName = Me.mstrTableName.Substring(0, Me.mstrTableName.Length - 1)
				End Select

				' A new table element is made first but replaced by an existing child of the root
				' with the same name, so setting the same TableName twice reuses one element; the
				' root is looked up by mstrRootName, so RootName must be set before this.
				Me.Element_Talbe = Me.mDoc.CreateElement(Me.mstrTableName)
				Dim wblnExist As Boolean = False
				Dim Ienum As System.Collections.IEnumerator = Me.mDoc(Me.mstrRootName).GetEnumerator
				Do While Ienum.MoveNext
					If TypeOf Ienum.Current Is XmlElement Then
						Dim wElement_Me As XmlElement = CType(Ienum.Current, XmlElement)
						If wElement_Me.Name = Me.mstrTableName Then
							Me.Element_Talbe = wElement_Me
							wblnExist = True
							Exit Do
						End If
					End If
				Loop
				If wblnExist = False Then Me.mDoc(Me.mstrRootName).AppendChild(Me.Element_Talbe)

			Catch ex As ExceptionCus.MyException
			Catch ex As Exception
				Dim wMyEX As New ExceptionCus.MyException("", ex)
				wMyEX = Nothing
			End Try
		End Set
	End Property
	''' <summary>
	''' Must run before MoveNext, which uses the enumerator stored here; Item returns the first
	''' child element with the given name, so only the first table of that name is read.
	''' </summary>
	Public Sub OpenTable()
		If Me.mDoc Is Nothing Then Return
		Try
			Me.mIenum = Me.mDoc.Item(Me.mstrRootName).Item(Me.mstrTableName).GetEnumerator
		Catch ex As Exception
			ex.Data("mstrRootName") = Me.mstrRootName
			ex.Data("mstrTableName") = Me.mstrTableName
			Dim wMyEX As New ExceptionCus.MyException(Nothing, ex)
			wMyEX = Nothing
		Finally
		End Try
	End Sub

	Private mstrTableColumnsName() As String
	''' <summary>
	''' Column names come from the child elements of the first record only; ReDim Preserve to i + 1
	''' leaves one extra slot, so fields Name and Age give a three-element array ending in Nothing.
	''' </summary>
	Public Function GetTableColumnsName() As System.Array
		Dim i As Integer = 0
		Dim ienumRecord As System.Collections.IEnumerator = Me.mDoc.Item(Me.mstrRootName).Item(Me.mstrTableName).GetEnumerator
		If ienumRecord.MoveNext = True Then
			Dim wElement_Record As XmlElement = CType(ienumRecord.Current, XmlElement)
			Dim ienumParameter As System.Collections.IEnumerator = wElement_Record.GetEnumerator
			Do While ienumParameter.MoveNext
				Dim wElement_Parameter As XmlElement = CType(ienumParameter.Current, XmlElement)
				ReDim Preserve Me.mstrTableColumnsName(i + 1)
				Me.mstrTableColumnsName(i) = wElement_Parameter.Name
				i += 1
			Loop
		End If
		Return Me.mstrTableColumnsName
	End Function

	Private mstrTablesName() As String
	''' <summary>
	''' Lists the names of the root's child elements in document order, with the same trailing
	''' Nothing slot as GetTableColumnsName, so two tables give a three-element array.
	''' </summary>
	Public Function GetTableNames() As System.Array
		Dim i As Integer = 0
		Dim Ienum As System.Collections.IEnumerator = Me.mDoc.Item(Me.mstrRootName).GetEnumerator
		Do While Ienum.MoveNext
			Dim wElement_Me As XmlElement = CType(Ienum.Current, XmlElement)
			If Not wElement_Me Is Nothing Then
				If wElement_Me.Name <> "" Then
					ReDim Preserve Me.mstrTablesName(i + 1)
					Me.mstrTablesName(i) = wElement_Me.Name
					i = i + 1
				End If
			End If
		Loop
		Return Me.mstrTablesName
	End Function

	Private mGetFieldsArray() As Object

	Private mblnEof As Boolean
	''' <summary>
	''' Needs OpenTable first; it returns True and makes the next node the current record, or at the
	''' end returns False, clears the current record and sets EOF.
	''' </summary>
	Public Function MoveNext() As Boolean
		If Me.mDoc Is Nothing Then Return False
		If Me.mIenum.MoveNext = True Then
			Element_Record = Me.mDoc.CreateElement(Me.mstrRecordName)
			Dim wXmlElement As XmlElement = CType(Me.mIenum.Current, XmlElement)
			Me.Element_Record = wXmlElement
			Me.mblnEof = False
			Return True
		Else
			Element_Record = Nothing
			Me.mblnEof = True
			Return False
		End If
	End Function

	''' <summary>
	''' Restarts from the table's first record and stops at the first one whose RID equals pstrRID
	''' and, when pAttrivuteName01 is given, whose pAttrivuteName01 attribute equals
	''' pAttrivuteValue01; GetAttribute returns an empty string for a missing attribute, so an empty
	''' pstrRID matches records without RID.
	''' </summary>
	Public Function FindRecord(ByVal pstrRID As String, Optional ByVal pAttrivuteName01 As String = "", Optional ByVal pAttrivuteValue01 As String = "") As Boolean
		Me.mIenum = Me.mDoc.Item(Me.mstrRootName).Item(Me.mstrTableName).GetEnumerator
		Element_Record = Nothing
		Me.mblnEof = True
		Do While Me.mIenum.MoveNext
			Dim wElement_Record As XmlElement = CType(Me.mIenum.Current, XmlElement)
			If wElement_Record.GetAttribute("RID") = pstrRID Then
				If pAttrivuteName01 = "" Then
					Me.Element_Record = wElement_Record
					Me.mblnEof = False
					Return True
				Else
					If wElement_Record.GetAttribute(pAttrivuteName01) = pAttrivuteValue01 Then
						Me.Element_Record = wElement_Record
						Me.mblnEof = False
						Return True
					End If
				End If
			End If
		Loop
		Return False
	End Function

	''' <summary>
	''' Works like FindRecord, but any attribute name serves as the first key, with an optional
	''' second name and value pair that must also match.
	''' </summary>
	Public Function FindRecordAttribute(ByVal pAttrivuteName01 As String, ByVal pAttrivuteValue01 As String, Optional ByVal pAttrivuteName02 As String = "", Optional ByVal pAttrivuteValue02 As String = "") As Boolean
		Me.mIenum = Me.mDoc.Item(Me.mstrRootName).Item(Me.mstrTableName).GetEnumerator
		Element_Record = Nothing
		Me.mblnEof = True
		Do While Me.mIenum.MoveNext
			Dim wElement_Record As XmlElement = CType(Me.mIenum.Current, XmlElement)
			If wElement_Record.GetAttribute(pAttrivuteName01) = pAttrivuteValue01 Then
				If pAttrivuteName02 = "" Then
					Me.Element_Record = wElement_Record
					Me.mblnEof = False
					Return True
				Else
					If wElement_Record.GetAttribute(pAttrivuteName02) = pAttrivuteValue02 Then
						Me.Element_Record = wElement_Record
						Me.mblnEof = False
						Return True
					End If
				End If
			End If
		Loop
		Return False
	End Function

	''' <summary>
	''' Searches the table for a record whose pstrAttributesName01 attribute equals pRecordID, and
	''' whose pstrAttributesName02 equals pAttributeValue02 when that name is given; a match becomes
	''' the current record for editing, otherwise a new record element carrying those attributes is
	''' made.
	''' </summary>
	Public Sub AddOrEdit(ByVal pRecordID As String, Optional ByVal pstrAttributesName01 As String = "RID", Optional ByVal pstrAttributesName02 As String = "", Optional ByVal pAttributeValue02 As String = "")
		Dim Ienum As System.Collections.IEnumerator = Me.mDoc.Item(Me.mstrRootName).Item(Me.mstrTableName).GetEnumerator
		Me.mblnEof = False
		Me.Element_Record = Me.mDoc.CreateElement(Me.mstrRecordName)
		Me.mintNewEdit = eNewEdit.eNew

		Do While Ienum.MoveNext
			If TypeOf Ienum.Current Is XmlElement Then
				Dim wElement_TableRecord As XmlElement = CType(Ienum.Current, XmlElement)
				If pstrAttributesName02 = "" Then
					' In this branch every record must carry pstrAttributesName01, because its
					' InnerText is read without a Nothing check.
					If wElement_TableRecord.Attributes(pstrAttributesName01).InnerText = pRecordID Then
						Me.Element_Record = wElement_TableRecord
						Me.mintNewEdit = eNewEdit.eEdi
						Exit Do
					End If
				Else
					If pstrAttributesName02 <> "" Then
						' Records lacking the second attribute are skipped rather than compared.
						If Not wElement_TableRecord.Attributes(pstrAttributesName02) Is Nothing Then
							If wElement_TableRecord.Attributes(pstrAttributesName01).InnerText = pRecordID And _
							wElement_TableRecord.Attributes(pstrAttributesName02).InnerText = pAttributeValue02 Then
								Me.Element_Record = wElement_TableRecord
								Me.mintNewEdit = eNewEdit.eEdi
								Exit Do
							End If
						End If
					End If
				End If
			End If
		Loop
		' Only new records get attributes here; an empty pstrAttributesName01 adds no key
		' attribute.
		If Me.mintNewEdit = eNewEdit.eNew Then
			If pstrAttributesName01 <> "" Then
				Me.Attribute = Me.mDoc.CreateAttribute(pstrAttributesName01)
				Me.Attribute.Value = pRecordID
				Me.Element_Record.Attributes.Append(Me.Attribute)
			End If
			If pstrAttributesName02 <> "" Then
				Me.Attribute = Me.mDoc.CreateAttribute(pstrAttributesName02)
				Me.Attribute.Value = pAttributeValue02
				Me.Element_Record.Attributes.Append(Me.Attribute)
			End If
		End If
		' AppendChild moves a node that is already in the tree, so an edited record moves to the
		' end of the table and a new one is added there; either way it stays the current record
		' for Fields.
		Me.Element_Talbe.AppendChild(Me.Element_Record)
	End Sub

	''' <summary>
	''' Forwards to the other overload, passing the value before the attribute name to match that
	''' overload's order.
	''' </summary>
	Public Sub AddOrEdit(ByVal pRecType As eRecType, ByVal pstrAttributesName01 As String, ByVal pstrAttributesValue01 As String, Optional ByVal pstrAttributesName02 As String = "", Optional ByVal pAttributeValue02 As String = "")
		Me.AddOrEdit(pstrAttributesValue01, pstrAttributesName01, pstrAttributesName02, pAttributeValue02)
	End Sub

	''' <summary>
	''' Reads from the current record, so a record must be selected first; a missing attribute gives
	''' an empty string.
	''' </summary>
	Public ReadOnly Property Record_Attributes(ByVal pAttributeName As String) As String
		Get
			If Me.Element_Record.Attributes(pAttributeName) Is Nothing Then
				Return ""
			Else
				Return Me.Element_Record.Attributes(pAttributeName).InnerText
			End If
		End Get
	End Property

	''' <summary>
	''' Collects the text of every child of the current record named pFieldName, in document order,
	''' into an array sized to the matches, so &lt;Tel&gt;1&lt;/Tel&gt;&lt;Tel&gt;2&lt;/Tel&gt;
	''' gives {"1", "2"}.
	''' </summary>
	Public Property GetFieldsArray(ByVal pFieldName As String) As Object
		Get
			Try
				Dim i As Integer = 0
				' Nothing when the record has no such field, not an earlier call's values.
				mGetFieldsArray = Nothing
				Dim Ienum As System.Collections.IEnumerator = Me.Element_Record.GetEnumerator()
				Do While Ienum.MoveNext
					Dim wElement As XmlElement = CType(Ienum.Current, XmlElement)
					If wElement.Name = pFieldName Then
						ReDim Preserve mGetFieldsArray(i)
						mGetFieldsArray(i) = wElement.InnerText
						i = i + 1
					End If
				Loop
			Catch ex As ExceptionCus.MyException
			Catch ex As Exception
				Dim wMyEX As New ExceptionCus.MyException(Nothing, ex)
				wMyEX = Nothing
			End Try
			Return mGetFieldsArray
		End Get
		Set(ByVal Value As Object)
			MsgBox("現在未ｻﾎﾟｰﾄ", MsgBoxStyle.Critical)
		End Set
	End Property

	''' <summary>
	''' Without an attribute filter the getter returns the first child named pFieldName; with one it
	''' returns the first such child whose attribute equals pstrAttributesValue01. Either way a
	''' missing field gives Nothing.
	''' </summary>
	Public Property Fields(ByVal pFieldName As String, Optional ByVal pstrAttributesName01 As String = "", Optional ByVal pstrAttributesValue01 As String = "") As String
		Get
			Try
				If Me.Element_Record.Item(pFieldName) Is Nothing Then Return Nothing
				If pstrAttributesName01 = "" Then
					Return Me.Element_Record.Item(pFieldName).InnerText
				End If

				Dim Ienum As System.Collections.IEnumerator = Me.Element_Record.GetEnumerator()
				Do While Ienum.MoveNext
					Me.Element_Field = CType(Ienum.Current, XmlElement)
					If Me.Element_Field.Name = pFieldName And Me.Element_Field.GetAttribute(pstrAttributesName01) = pstrAttributesValue01 Then
						Return Me.Element_Field.InnerText
					End If
				Loop
			Catch ex As ExceptionCus.MyException
			Catch ex As Exception
				ex.Data("pFieldName") = pFieldName
				ex.Data("pstrAttributesName01") = pstrAttributesName01
				ex.Data("pstrAttributesValue01") = pstrAttributesValue01
				Dim wMyEX As New ExceptionCus.MyException(Nothing, ex)
				wMyEX = Nothing
			End Try
			Return Nothing
		End Get
		Set(ByVal Value As String)
			Try
				' The flag is never set back to eNon, so after any AddOrEdit this check passes and
				' writes go to whatever record is current, including one chosen later by MoveNext
				' or a Find.
				If Me.mintNewEdit = eNewEdit.eNon Then _
				Throw New ExceptionCus.MyException("AddOrEditメソッドが実行されていません。")

				Dim wblnNewCreate As Boolean = False

				' With <Tel type="home">1</Tel> in the record, Fields("Tel", "type", "work") = "2"
				' finds no match and appends <Tel type="work">2</Tel>, while Fields("Tel") = "3"
				' overwrites the first Tel's text.
				Me.Element_Field = Me.Element_Record.Item(pFieldName)
				If Me.Element_Field Is Nothing Then
					wblnNewCreate = True
				ElseIf pstrAttributesName01 <> "" Then
					Dim Ienum As System.Collections.IEnumerator = Me.Element_Record.GetEnumerator()
					wblnNewCreate = True
					Do While Ienum.MoveNext
						Me.Element_Field = CType(Ienum.Current, XmlElement)
						If Me.Element_Field.Name = pFieldName And Me.Element_Field.GetAttribute(pstrAttributesName01) = pstrAttributesValue01 Then
							wblnNewCreate = False
							Exit Do
						End If
					Loop
				End If
				If wblnNewCreate = True Then

					Me.Element_Field = Me.mDoc.CreateElement(pFieldName)
					Me.Element_Field.InnerText = Value
					If pstrAttributesName01 <> "" Then
						Me.Attribute = Me.mDoc.CreateAttribute(pstrAttributesName01)
						Me.Attribute.Value = pstrAttributesValue01
						Me.Element_Field.Attributes.Append(Me.Attribute)
					End If
					Me.Element_Record.AppendChild(Me.Element_Field)

				Else
					' Setting InnerText replaces the field's content with one text node; changes
					' stay in memory until UpdateRecord.
					Me.Element_Field.InnerText = Value
				End If

			Catch ex As ExceptionCus.MyException
			Catch ex As Exception
				Dim wMyEX As New ExceptionCus.MyException("", ex)
				wMyEX = Nothing
			End Try
		End Set
	End Property

	Public ReadOnly Property EOF() As Boolean
		Get
			Return Me.mblnEof
		End Get
	End Property

	''' <summary>
	''' Overwrites the file at XmlPath with the whole document, indented and UTF-8 encoded.
	''' </summary>
	Public Sub UpdateRecord()
		Dim txtWriter As XmlTextWriter = Nothing
		Try
			txtWriter = New XmlTextWriter(Me.XmlPath, System.Text.Encoding.UTF8)
			txtWriter.Formatting = Formatting.Indented
			Me.mDoc.Save(txtWriter)
			txtWriter.Flush()
			txtWriter.Close()
			' Clearing the variable after a successful Close keeps the Finally block from closing
			' it a second time; after a failure, Finally closes the writer.
			txtWriter = Nothing
		Catch ex As ExceptionCus.MyException
		Catch ex As Exception
			Dim wMyEX As New ExceptionCus.MyException(Nothing, ex)
			wMyEX = Nothing
		Finally
			If txtWriter IsNot Nothing Then txtWriter.Close()
		End Try
	End Sub
End Class
End Namespace
