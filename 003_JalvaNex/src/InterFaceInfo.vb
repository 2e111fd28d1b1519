''' <summary>
''' Declares one public check, ExistInterFase, which takes any object and returns a Boolean.
''' </summary>
Public Class InterFaceInfo
    Public Function ExistInterFase(ByVal pControl As Object) As Boolean

    End Function
End Class
