Namespace Info
''' <summary>
''' Info 名前空間の各クラスの基底クラス。
''' </summary>
Public Class Base : Inherits JalvaNex.Base
End Class
End Namespace
