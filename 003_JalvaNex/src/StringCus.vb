''' <summary>
''' Adds no members; it exposes only what it inherits from JalvaNex.MyString.
''' </summary>
Public Class StringCus : Inherits JalvaNex.MyString

End Class
