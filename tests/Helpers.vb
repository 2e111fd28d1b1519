''' <summary>Test data and helpers shared by the tests.</summary>
Public Module Helpers
    Public ReadOnly StartupPath As String = Application.StartupPath

    ''' <summary>Writes a PCM WAV of tones (Hz, seconds; 0 Hz is silence).</summary>
    Public Function MakeWav(ByVal pPath As String, ByVal pRate As Integer, ByVal pBits As Integer, ByVal pChannels As Integer, ParamArray pTones As Double()) As String
        Dim lBytes As New List(Of Byte)
        For i As Integer = 0 To pTones.Length - 1 Step 2
            Dim lCount As Integer = CInt(pTones(i + 1) * pRate)
            For n As Integer = 0 To lCount - 1
                Dim v As Double = If(pTones(i) = 0, 0, 0.6 * Math.Sin(2 * Math.PI * pTones(i) * n / pRate))
                For c As Integer = 1 To pChannels
                    If pBits = 8 Then lBytes.Add(CByte(128 + Math.Round(v * 127))) Else lBytes.AddRange(BitConverter.GetBytes(CShort(Math.Round(v * 32767))))
                Next
            Next
        Next
        Using w As New BinaryWriter(File.Create(pPath))
            w.Write("RIFF".ToCharArray) : w.Write(36 + lBytes.Count) : w.Write("WAVEfmt ".ToCharArray) : w.Write(16)
            w.Write(CShort(1)) : w.Write(CShort(pChannels)) : w.Write(pRate) : w.Write(pRate * pChannels * pBits \ 8)
            w.Write(CShort(pChannels * pBits \ 8)) : w.Write(CShort(pBits)) : w.Write("data".ToCharArray) : w.Write(lBytes.Count)
            w.Write(lBytes.ToArray)
        End Using
        Return pPath
    End Function

    ''' <summary>The note numbers of a MIDI file's note-on events, in order.</summary>
    Public Function MidiNotes(ByVal pPath As String) As List(Of Integer)
        Dim b As Byte() = File.ReadAllBytes(pPath)
        Dim lNotes As New List(Of Integer)
        For i As Integer = 0 To b.Length - 3
            If b(i) = &H90 AndAlso b(i + 2) > 0 Then lNotes.Add(b(i + 1))
        Next
        Return lNotes
    End Function
End Module
