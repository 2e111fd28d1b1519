' Maps between frequencies, table indices 0–71, note names C1–B6 and MIDI note numbers. It uses an
' equal-tempered table where index i is MIDI note 24+i, and A4 (index 45, MIDI 69) is 440 Hz. A
' frequency is matched to a note by binary search over the 71 midpoints between neighbouring
' entries, so each note claims the band halfway to its neighbours.
Namespace MusicalVoice
Public Class KeyInterval

    ''' <summary>
    ''' scale(0) = 440*2^(-45/12) ≈ 32.70 Hz, which is C1; scale(71) is B6.
    ''' </summary>
    Public ReadOnly scale() As Double = New Double(71) {}

    '音と音の間の周波数
    Private ReadOnly interval() As Double

    Public ReadOnly _mnemonic() As String = {"C1", "C1#", "D1", "D1#", "E1", "F1", _
                                      "F1#", "G1", "G1#", "A1", "A1#", "B1", _
                                      "C2", "C2#", "D2", "D2#", "E2", "F2", _
                                      "F2#", "G2", "G2#", "A2", "A2#", "B2", _
                                      "C3", "C3#", "D3", "D3#", "E3", "F3", _
                                      "F3#", "G3", "G3#", "A3", "A3#", "B3", _
                                      "C4", "C4#", "D4", "D4#", "E4", "F4", _
                                      "F4#", "G4", "G4#", "A4", "A4#", "B4", _
                                      "C5", "C5#", "D5", "D5#", "E5", "F5", _
                                      "F5#", "G5", "G5#", "A5", "A5#", "B5", _
                                      "C6", "C6#", "D6", "D6#", "E6", "F6", _
                                      "F6#", "G6", "G6#", "A6", "A6#", "B6"}

    Sub New()
        For i As Integer = 0 To scale.Length - 1
            scale(i) = 440 * 2 ^ ((24 + i - 69) / 12)
        Next
        ' interval(i) is the plain average of scale(i) and scale(i+1), e.g. interval(0) ≈
        ' (32.70+34.65)/2 ≈ 33.68 Hz.
        ReDim interval(scale.Length - 2)
        For i As Integer = 0 To interval.Length - 1
            interval(i) = (scale(i) + scale(i + 1)) / 2
        Next
    End Sub

    Public Function GetScaleIndex(ByVal hz As Double) As Integer
        ' Frequencies outside the table are clamped to index 0 or 71 instead of failing.
        If hz < interval(0) Then Return 0
        If hz > interval(interval.Length - 1) Then Return interval.Length
        Return ScaleIndex(hz, 0, interval.Length - 1)
    End Function
    ''' <summary>
    ''' Keeps hz between interval(start) and interval(stop), halving the range until stop = start+1,
    ''' then returns stop. Example: 440 Hz lies between interval(44) ≈ 427.7 and interval(45) ≈
    ''' 453.1, giving 45, "A4".
    ''' </summary>
    Private Function ScaleIndex(ByVal hz As Double, ByVal start As Integer, ByVal [stop] As Integer) As Integer

        Dim m As Integer = (start + [stop]) \ 2
        If m <= start Then Return [stop]

        If hz <= interval(m) Then
            Return ScaleIndex(hz, start, m)
        Else
            Return ScaleIndex(hz, m, [stop])
        End If
    End Function

    ''' <summary>音名取得。C1～B6</summary>
    ''' <param name="index">index = 0～71</param>
    Public Function Mnemonic(ByVal index As Integer) As String
        Return Me._mnemonic(index)
    End Function

    Public Function Hz(ByVal index As Integer) As Double
        Return scale(index)
    End Function

    Public Function Mnemonic(ByVal hz As Double) As String
        Return Mnemonic(GetScaleIndex(hz))
    End Function

    ''' <remarks>0～71</remarks>
    Function IndexFromMnemonic(ByVal mn As String) As Integer
        Return Array.FindIndex(Me._mnemonic, Function(x As String) x.Equals(mn))
    End Function

    ''' <summary>
    ''' MIDIノート番号を取得します
    ''' </summary>
    ''' <returns>12～83</returns>
    Function MidiIndex(ByVal mn As String) As Integer
        ' An unknown name makes FindIndex return -1, so the result is 23.
        Return Me.IndexFromMnemonic(mn) + 24
    End Function

    Public Function MnemonicFromMidiIdx(ByVal MidiIdx As Short) As String
        Dim pureIndex As Short = MidiIdx - 24
        ' Out-of-range MIDI numbers are clamped to the table ends: 60 gives "C4", 10 gives "C1",
        ' 100 gives "B6".
        If pureIndex < 0 Then pureIndex = 0
        If pureIndex >= _mnemonic.Length - 1 Then pureIndex = _mnemonic.Length - 1
        Return _mnemonic(pureIndex)
    End Function

End Class
End Namespace
