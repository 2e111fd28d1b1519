''' <summary>
''' Keeps _Value and NumericUpDown1 in step and raises ValueChanged whenever the spinner changes. On
''' load and on every visibility change it reloads the value from fMain._Tempo through the Value
''' setter.
''' </summary>
Public Class MetoroTempo
    Public Event ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)

    Private _Value As Integer

    '************************************************************************
    '   Property Value  -  Value MetroTempo
    '************************************************************************
    Public Property Value() As Integer
        Get
            Return _Value
        End Get

        Set(ByVal Value As Integer)
            ' The spinner throws for a value outside its Minimum to Maximum range, before _Value
            ' is updated.
            Me.NumericUpDown1.Value = Value
            _Value = Value
        End Set
        
    End Property

    Private Sub NumericUpDown1_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NumericUpDown1.ValueChanged

        Me.Value = Me.NumericUpDown1.Value
        RaiseEvent ValueChanged(Me, e)
    End Sub

    Private Sub MetoroTempo_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Value = fMain._Tempo
    End Sub

    Private Sub MetoroTempo_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        Me.Value = fMain._Tempo
    End Sub
End Class
