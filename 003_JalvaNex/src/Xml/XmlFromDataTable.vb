Option Strict On
Option Explicit On

Imports System.Data

Namespace Xml
''' <summary>
''' Saves a DataTable to an XML file at the given path, with its schema written inline so column
''' definitions travel with the data.
''' </summary>
Public Class XmlFromDataTable
	Public Sub WrtXml(ByVal pDataTable As DataTable, ByVal pOutPutPath As String)
		'XML ファイルの書き込み
		pDataTable.WriteXml(pOutPutPath, XmlWriteMode.WriteSchema)
	End Sub
End Class

End Namespace
