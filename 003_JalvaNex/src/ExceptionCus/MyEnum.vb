' Holds two enums; eSite counts from 0, while eErrorType starts at 1, so UserErr is 2.
Namespace ExceptionCus
Public Structure MyEnum
	Public dmy As String
	Public Enum eSite
		Non
		Webservice
	End Enum
	Public Enum eErrorType
		SystemErr = 1
		UserErr
	End Enum

End Structure

End Namespace
