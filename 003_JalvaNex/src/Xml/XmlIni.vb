' Stores settings in an XML file shaped as a root, section elements and key elements holding text
' values. ReadXml and FindVal read the loaded document, while WrtXml adds or updates one key and
' then saves the whole document to XmlPath.
Option Strict On
Option Explicit On
Imports System.Xml

Namespace Xml
Public Class XmlIni
	Inherits XmlBase

	Sub New()
		MyBase.New("", True)
	End Sub

	''' <summary>
	''' Uses only the first child of the root named pSection; that section must contain a pKey
	''' element, whose text is read without a Nothing check.
	''' </summary>
	Public Function ReadXml(ByVal pSection As String, ByVal pKey As String) As String
		If Me.mDoc.DocumentElement Is Nothing Then Return ""
		Dim Ienum As System.Collections.IEnumerator = Me.mDoc.DocumentElement.GetEnumerator()
		Do While Ienum.MoveNext
			Dim wElement As XmlNode = CType(Ienum.Current, XmlNode)
			If Not wElement Is Nothing Then
				If wElement.Name = pSection Then
					Return wElement.Item(pKey).InnerText
				End If
			End If
		Loop
		Return ""

	End Function

	''' <summary>
	''' Returns pGetKey from the first root child whose pFindKey text equals pFindVal, so
	''' FindVal("Id", "7", "Name") on
	''' &lt;User&gt;&lt;Id&gt;7&lt;/Id&gt;&lt;Name&gt;A&lt;/Name&gt;&lt;/User&gt; returns "A"; every
	''' child up to the match needs a pFindKey element.
	''' </summary>
	Public Function FindVal(ByVal pFindKey As String, ByVal pFindVal As String, ByVal pGetKey As String) As String

		If Me.mDoc.DocumentElement Is Nothing Then Return ""
		Dim Ienum As System.Collections.IEnumerator = Me.mDoc.DocumentElement.GetEnumerator()
		Do While Ienum.MoveNext
			Dim wElement As XmlNode = CType(Ienum.Current, XmlNode)
			If wElement.Item(pFindKey).InnerText = pFindVal Then
				Return wElement.Item(pGetKey).InnerText
			End If
		Loop
		Return ""
	End Function

	Public Sub WrtXml(ByVal pRoot As String, ByVal pSection As String, ByVal pKey As String, ByVal pVal As String)
		Dim Element_Root As XmlElement = Me.mDoc.CreateElement(pRoot)
		Dim Element_Section As XmlElement = Me.mDoc.CreateElement(pSection)
		Dim Element_Key As XmlElement = Me.mDoc.CreateElement(pKey)
		Dim Element_Val As XmlText = Me.mDoc.CreateTextNode(pVal)


		Dim [declare] As XmlDeclaration = Me.mDoc.CreateXmlDeclaration("1.0", "UTF-8", Nothing)
		' The declaration and root are added only to an empty document; otherwise pRoot must name
		' the existing root for the lookups below.
		If Me.mDoc.HasChildNodes = False Then
			Me.mDoc.AppendChild([declare])
			Me.mDoc.AppendChild(Element_Root)
		End If

		If Me.mDoc.Item(pRoot).Item(pSection) Is Nothing Then
			Me.mDoc.Item(pRoot).AppendChild(Element_Section)
		End If

		If Me.mDoc.Item(pRoot).Item(pSection).Item(pKey) Is Nothing Then
			Element_Key.AppendChild(Element_Val)
			Me.mDoc.Item(pRoot).Item(pSection).AppendChild(Element_Key)
		Else
			Me.mDoc.Item(pRoot).Item(pSection).Item(pKey).InnerText = pVal
		End If

		' Each call rewrites the whole file, unindented.
		Dim txtWrite As New XmlTextWriter(XmlPath, System.Text.Encoding.UTF8)
		txtWrite.Formatting = Formatting.None
		Me.mDoc.Save(txtWrite)
		txtWrite.Flush()
		txtWrite.Close()
		txtWrite = Nothing

	End Sub


End Class
End Namespace
