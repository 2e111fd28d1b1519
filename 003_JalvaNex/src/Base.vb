''' <summary>
''' IsError を持つ各クラスの基底クラス。
''' </summary>
Public Class Base
    ''' <summary>
    ''' Starts False and changes only through the public setter.
    ''' </summary>
    Private _IsError As Boolean = False
    Public Property IsError() As Boolean
        Get
            Return _IsError
        End Get
        Set(ByVal Value As Boolean)
            _IsError = Value
        End Set
    End Property
End Class
