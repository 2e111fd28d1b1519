' Sort direction flag; ASC is 0, so DESC follows as 1.
Option Strict On
Option Explicit On

Namespace Dao

	Public Enum eSortType
		ASC = 0			'小さいものから大きい方へ
		DESC			'大きいものから小さい方へ
	End Enum
End Namespace
