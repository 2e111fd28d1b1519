Imports MidiViewer

''' <summary>The MidiView dialog's jobs, on the notes HummingMidi writes to ListPart.obj.</summary>
Public Class MidiViewerTests
    Shared Sub New()
        Dim lHumming As New HummingMidi.HummingMidi
        lHumming.CreateMidi(MakeWav(Path.Combine(StartupPath, "view.wav"), 11025, 16, 1, 0, 0.5, 440, 1.2, 0, 0.6, 330, 1.2, 0, 0.6, 523.25, 1.2, 0, 0.8))
    End Sub

    <Fact(Skip:="probe")> Public Sub Probe()
        Dim lView As New MidiView With {.SelectWavePath = "/tmp/x.wav"}
        Try
            lView.Show()
        Catch ex As Exception
            Console.WriteLine(ex.ToString)
        End Try
        Pump(300)
        Dim g = lView.MidiGridControl1
        Console.WriteLine("view " & lView.Size.ToString & " grid " & g.Size.ToString & " picGrid " & g.picGrid.Size.ToString & " panel2 " & g.Panel2.Size.ToString)
        lView.Close()
    End Sub
End Class
