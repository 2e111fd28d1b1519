' Holds two enums; eCancel.Yes is -1, VB's integer value of True, and eCheck counts from 0.
Option Strict On
Option Explicit On
Public Structure MyEnum
	Public dmy As Object
	Public Enum eCancel
		Yes = -1
		No = 0
	End Enum

	Public Enum eCheck
		OK
		Err
	End Enum

End Structure
