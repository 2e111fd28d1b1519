''' <summary>
''' An empty class with no members.
''' </summary>
Public Class PanelOnForm
End Class
