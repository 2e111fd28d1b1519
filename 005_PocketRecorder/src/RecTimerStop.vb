''' <summary>
''' Mirrors a minute count between the txtTimerStopMm control and the Value property, and re-raises
''' the control's changes as ValueChanged; it reloads the value from fMain._RecTimerMinute on load
''' and on every visibility change.
''' </summary>
Public Class RecTimerStop

    Public Event ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)

    Public Property Value() As Integer
        Get
            Return _Value
        End Get
        Set(ByVal Value As Integer)
            txtTimerStopMm.Value = Value
            _Value = Value
        End Set
    End Property
    Dim _Value As Integer

    Private Sub RecTimerStop_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Value = fMain._RecTimerMinute
    End Sub
    Private Sub RecTimerStop_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        ' This also runs when the control is hidden, not only when it is shown.
        Value = fMain._RecTimerMinute
    End Sub

    Private Sub txtTimerStopMm_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTimerStopMm.ValueChanged
        ' Writing Value also writes the same number back into txtTimerStopMm.
        Value = txtTimerStopMm.Value
        RaiseEvent ValueChanged(Me, e)
    End Sub
End Class
