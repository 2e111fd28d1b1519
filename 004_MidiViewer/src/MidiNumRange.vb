' A pair of text boxes showing a low and a high MIDI note number. Each property setter shows the
' number as a mnemonic from KeyInterval in its box, puts the raw number in that box's tooltip,
' then stores it.
Option Explicit On
Imports HummingMidi

Public Class MidiNumRange

    ''' <summary>
    ''' Defaults 13 and 127 match MidiPlayer's MiniMidiNum and MaxiMidiNum defaults.
    ''' </summary>
    Private _MiniMidiNum As Integer = 13


    Public Property MiniMidiNum() As Integer
        Get
            Return _MiniMidiNum
        End Get
        Set(ByVal value As Integer)
            Dim key As New MusicalVoice.KeyInterval
            txtMiniMidiNum.Text = key.MnemonicFromMidiIdx(value)
            key = Nothing
            ToolTip1.SetToolTip(Me.txtMiniMidiNum, value)
            _MiniMidiNum = value
        End Set
    End Property

    Private _MaxiMidiNum As Integer = 127


    Public Property MaxiMidiNum() As Integer
        Get
            Return _MaxiMidiNum
        End Get
        Set(ByVal value As Integer)
            Dim key As New MusicalVoice.KeyInterval
            txtMaxiMidiNum.Text = key.MnemonicFromMidiIdx(value)
            key = Nothing
            ToolTip1.SetToolTip(Me.txtMaxiMidiNum, value)
            _MaxiMidiNum = value
        End Set
    End Property

    ''' <summary>
    ''' Pressing a box sets its tooltip again to the stored number, the same text the setter put
    ''' there.
    ''' </summary>
    Private Sub txtMaxiMidiNum_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtMaxiMidiNum.MouseDown
        ToolTip1.SetToolTip(Me.txtMaxiMidiNum, Me.MaxiMidiNum)
    End Sub

    Private Sub txtMiniMidiNum_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtMiniMidiNum.MouseDown
        ToolTip1.SetToolTip(Me.txtMiniMidiNum, Me.MiniMidiNum)
    End Sub
End Class
