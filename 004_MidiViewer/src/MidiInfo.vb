''' <summary>
''' Keeps a tempo, default 100, and each set also shows it as text in lblTempo.
''' </summary>
Public Class MidiInfo

    Private _Tempo As Short = 100
    ''' <summary>
    ''' Tempo
    ''' </summary>
    Public Property Tempo() As Short
        Get
            Return _Tempo
        End Get
        Set(ByVal Value As Short)
            lblTempo.Text = CStr(Value)
            _Tempo = Value
        End Set
    End Property
End Class
