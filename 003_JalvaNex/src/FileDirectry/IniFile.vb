' Reads and writes Windows INI file values through the kernel32 profile functions, one key per
' call.
Namespace FileDirectry
Public Class IniFile
    Private Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Long
    Private Declare Function GetPrivateProfileInt Lib "kernel32" Alias "GetPrivateProfileIntA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal nDefault As Long, ByVal lpFileName As String) As Long
    ''' <summary>
    ''' Declared Auto, unlike the two ANSI declarations above, so strings are marshalled in the
    ''' platform's native character set.
    ''' </summary>
    Public Declare Auto Function GetPrivateProfileString Lib "kernel32" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As System.Text.StringBuilder, ByVal nSize As UInteger, ByVal lpFileName As String) As UInteger
    Public Sub IniWrt(ByVal IniSection As String, ByVal Inikey As String, ByVal IniValue As String, ByVal IniFilePath As String)
        Dim IniRet As Long
        IniRet = WritePrivateProfileString(IniSection, Inikey, IniValue, IniFilePath)
    End Sub
    Public Function IniRed(ByVal IniSection As String, ByVal Inikey As String, ByVal IniFilePath As String) As String

        Dim MySB As New System.Text.StringBuilder(&H400)
        ' Reads into a 1024-character buffer. If the section, key or file is missing, the text
        ' "--Error--" comes back, and longer values are cut to fit the buffer.
        Dim rc As UInteger = GetPrivateProfileString(IniSection, Inikey, "--Error--", MySB, Convert.ToUInt32(MySB.Capacity), IniFilePath)

        Return MySB.ToString()

    End Function
End Class
End Namespace
