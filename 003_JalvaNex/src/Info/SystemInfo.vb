' Reports facts about the local machine and process: the DNS host name and its resolved addresses,
' the logged-on user name and the folder of the assembly that holds this code.
Namespace Info
Public Class SystemInfo
	Inherits Info.Base

	Public Function GetIPAddress() As Array

		Dim mIPAddressInfo As System.Net.IPAddress
		Dim mlngLoop As Short
		Dim mstrIPAddress() As String
		Dim mHostEntry As System.Net.IPHostEntry
		Dim mstrDNSHostName As String

		Try
			' IsError is cleared on entry and set in the Catch, so after a call it shows whether
			' the lookup failed and Nothing was returned.
			IsError = False
			mstrDNSHostName = System.Net.Dns.GetHostName
			mHostEntry = System.Net.Dns.GetHostEntry(mstrDNSHostName)
			ReDim mstrIPAddress(mHostEntry.AddressList.Length - 1)
			mlngLoop = 0

			' The array is sized to the address list and filled in the same order.
			For Each mIPAddressInfo In mHostEntry.AddressList
				mstrIPAddress.SetValue(mIPAddressInfo.ToString(), mlngLoop)
				mlngLoop += 1
			Next
			Return mstrIPAddress
		Catch ex As Exception
			IsError = True
			Dim mEx As New ExceptionCus.MyException(, ex)
			Return Nothing
		End Try
	End Function

	'%-----------------------------------------------------------------------------
	Public Function GetComputerName()

		Return System.Net.Dns.GetHostName()
	End Function

	'%-----------------------------------------------------------------------------
	'%GetLogonUserName
	Public Function GetLogonUserName()
		Return System.Environment.UserName()
	End Function

	Public Function StartUpAsmDirPath() As String
        ' GetExecutingAssembly is the assembly containing this class, so the result is this
        ' library's folder, which need not be the entry program's folder.
        Dim mExecutiongAsm As System.Reflection.Assembly = _
            System.Reflection.Assembly.GetExecutingAssembly()

        Return System.IO.Path.GetDirectoryName( _
            mExecutiongAsm.Location)
    End Function
End Class
End Namespace
