Namespace Web
Public Structure Constant
	Public dmy As String

	''' <summary>
	''' Short allows ports only up to 32767.
	''' </summary>
	Public Const HTTPSRV_PORT As Short = 15019  'TCP Listnen Port No.
	Public Const CMD_URL As String = "url"      'CGI Execute Command
	Public Const DELIMIT_CHAR As String = ","
End Structure
End Namespace
