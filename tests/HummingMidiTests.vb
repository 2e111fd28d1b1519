Public Class HummingMidiTests
    <Fact> Public Sub CreateMidiWritesTheHummedPitches()
        Dim lWav As String = MakeWav(Path.Combine(StartupPath, "hum.wav"), 11025, 16, 1, 0, 0.5, 440, 1.2, 0, 0.6, 330, 1.2, 0, 0.6, 523.25, 1.2, 0, 0.8)
        Dim lHumming As New HummingMidi.HummingMidi
        Dim lLast As Integer = 0
        AddHandler lHumming.ProgressValueChanged, Sub(s, e) lLast = e.Value
        Assert.True(lHumming.CreateMidi(lWav))
        Assert.Equal(130, lLast)
        Dim lNotes = MidiNotes(lHumming.PathTempMidi)
        Assert.Equal(New Integer() {69, 64, 72}, lNotes)
        Assert.True(File.Exists(Path.Combine(StartupPath, "ListPart.obj")))
    End Sub
End Class
