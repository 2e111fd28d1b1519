' A Panel whose window is created with the WS_EX_COMPOSITED extended style, so Windows paints it
' and its children double-buffered.
Option Explicit On

Public Class PanelCus

    Inherits Panel

    Private Const WS_EX_COMPOSITED As Integer = &H2000000

    Protected Overrides ReadOnly Property CreateParams() As CreateParams
        Get
            Dim cp As CreateParams = MyBase.CreateParams
            cp.ExStyle = cp.ExStyle Or WS_EX_COMPOSITED
            Return cp
        End Get
    End Property

End Class
