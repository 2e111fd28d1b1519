' A Panel created with the WS_EX_COMPOSITED extended style, so Windows paints it and its child
' controls double-buffered, bottom to top.
Imports System
Imports System.Windows.Forms

Public Class PanelCus
    Inherits Panel

    Private Const WS_EX_COMPOSITED As Integer = &H2000000

    Protected Overrides ReadOnly Property CreateParams() As System.Windows.Forms.CreateParams
        Get
            Dim cp As CreateParams = MyBase.CreateParams
            cp.ExStyle = cp.ExStyle Or WS_EX_COMPOSITED
            Return cp
        End Get
    End Property

End Class
