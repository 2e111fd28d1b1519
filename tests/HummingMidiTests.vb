''' <summary>
''' Drives the HummingMidi pipeline on generated WAV files and checks the MIDI it writes. CreateMidi
''' turns a WAV into a temporary MIDI and also writes ListPart.obj. CreateMidiFromCollection
''' rebuilds a MIDI from that ListPart.obj, so the collection test runs CreateMidi first. The tests
''' share files by name under StartupPath. Results are checked through the note-on numbers MidiNotes
''' finds, the header bytes, or the whole file as hex.
''' </summary>
Public Class HummingMidiTests
    <Fact> Public Sub CreateMidiWritesTheHummedPitches()
        ' The tones come as Hz and seconds pairs with silent gaps between them: 440 Hz is A4 (69),
        ' 330 Hz is E4 (64) and 523.25 Hz is C5 (72). The silences must give no notes.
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

    <Fact> Public Sub CreateMidiReads8BitWaves()
        Dim lHumming As New HummingMidi.HummingMidi
        ' In 8-bit PCM, silence is byte 128. 392 Hz is G4 (67) and 587.33 Hz is D5 (74).
        Assert.True(lHumming.CreateMidi(MakeWav(Path.Combine(StartupPath, "hum8.wav"), 11025, 8, 1, 0, 0.5, 392, 1.2, 0, 0.6, 587.33, 1.2, 0, 0.5)))
        Assert.Equal(New Integer() {67, 74}, MidiNotes(lHumming.PathTempMidi))
        ' A longer "fmt " chunk and a chunk before "data" are skipped: the same MIDI comes out.
        Dim lPlain As Byte() = File.ReadAllBytes(lHumming.PathTempMidi)
        Assert.True(lHumming.CreateMidi(WithExtraChunks(MakeWav(Path.Combine(StartupPath, "hum8x.wav"), 11025, 8, 1, 0, 0.5, 392, 1.2, 0, 0.6, 587.33, 1.2, 0, 0.5))))
        Assert.Equal(lPlain, File.ReadAllBytes(lHumming.PathTempMidi))
    End Sub

    <Fact> Public Sub CreateMidiRejectsStereoAndTooLongWaves()
        Dim lStereo As String = MakeWav(Path.Combine(StartupPath, "stereo.wav"), 11025, 16, 2, 440, 0.5)
        Dim lResult As Boolean = True
        ' Answering clicks OK on the message box and returns its text, which must mention stereo.
        Assert.Contains("ステレオ", Answering(Reply(DialogResult.OK), Sub() lResult = New HummingMidi.HummingMidi().CreateMidi(lStereo)))
        Assert.False(lResult)
        Dim lLong As String = Path.Combine(StartupPath, "long.wav")
        ' With no tones, MakeWav writes only a header. The file is then stretched and the data
        ' size at offset 40 is set to 12000002 bytes, which at 8000 bytes per second is 1500 s, so
        ' the length check must refuse it.
        MakeWav(lLong, 8000, 8, 1)
        Using f As New FileStream(lLong, FileMode.Open)
            f.SetLength(44 + 12000002)
            f.Position = 40
            f.Write(BitConverter.GetBytes(12000002), 0, 4)
        End Using
        lResult = True
        Assert.Contains("サポート容量", Answering(Reply(DialogResult.OK), Sub() lResult = New HummingMidi.HummingMidi().CreateMidi(lLong)))
        Assert.False(lResult)
    End Sub

    <Fact> Public Sub CreateMidiFromCollectionKeepsTheNotesInsideTheLimits()
        Dim lHumming As New HummingMidi.HummingMidi
        Assert.True(lHumming.CreateMidi(MakeWav(Path.Combine(StartupPath, "hum.wav"), 11025, 16, 1, 0, 0.5, 440, 1.2, 0, 0.6, 330, 1.2, 0, 0.6, 523.25, 1.2, 0, 0.8)))
        ' Limiting notes to 65 to 80 drops E4 (64) and keeps 69 and 72; a PowerLimit of 400 keeps
        ' both.
        Dim lAgain As New HummingMidi.HummingMidi With {.MiniMidiNum = 65, .MaxiMidiNum = 80, .PowerLimit = 400}
        lAgain.CreateMidiFromCollection()
        Assert.Equal(New Integer() {69, 72}, MidiNotes(lAgain.PathTempMidi))
        Dim lParts = New JalvaNex.Serial.Serialize().DeSerialize(Of ListPartCollection.CollectionClass.ListPartCollection)(Path.Combine(StartupPath, "ListPart.obj"))
        Dim lQuiet As New HummingMidi.HummingMidi With {.PowerLimit = CInt(lParts.Min(Function(p) p.evpa)) + 1}
        lQuiet.CreateMidiFromCollection()
        Assert.Equal(lParts.Where(Function(p) p.evpa < lQuiet.PowerLimit).Count, MidiNotes(lQuiet.PathTempMidi).Count)
        Assert.True(MidiNotes(lQuiet.PathTempMidi).Count < lParts.Count)
    End Sub

    <Fact> Public Sub KeyIntervalNamesHzAndMidiNumbers()
        Dim lKeys As New HummingMidi.MusicalVoice.KeyInterval
        Assert.Equal("A4", lKeys.Mnemonic(440.0))
        ' 450 Hz is still named after the nearest key, A4, which is MIDI 69.
        Assert.Equal(69, lKeys.MidiIndex(lKeys.Mnemonic(450.0)))
        Assert.Equal(440.0, lKeys.Hz(lKeys.IndexFromMnemonic("A4")), 6)
        Assert.Equal("A4", lKeys.MnemonicFromMidiIdx(69))
        ' The scale index must clamp to 0 and 71 for frequencies far below and above the range,
        ' and MIDI numbers 0 and 200 must clamp to C1 and B6.
        Assert.Equal({0, 71}, {lKeys.GetScaleIndex(1), lKeys.GetScaleIndex(100000)})
        Assert.Equal({"C1", "B6"}, {lKeys.MnemonicFromMidiIdx(0), lKeys.MnemonicFromMidiIdx(200)})
    End Sub

    <Fact> Public Sub SmfWriterCountsEveryTrackAndAnyLengthOfConductor()
        Dim lTracks As New List(Of HummingMidi.mCommonMIDI.TrackTag)
        For t As Integer = 1 To 10
            ' Each of the 10 tracks has a single note, numbered 61 to 70.
            Dim p As New HummingMidi.mCommonMIDI.musicalPart With {.noteNum = CShort(60 + t), .durTick = 240, .PartPosTick = 1920, .KeyTick = 1920, .Control = "NOTEON", .velocity = 100, .lyric = ""}
            lTracks.Add(New HummingMidi.mCommonMIDI.TrackTag With {.trackName = "T" & t, .musicalPart = New JalvaNex.Dao.ListCus(Of HummingMidi.mCommonMIDI.musicalPart) From {p}})
        Next
        Dim lTempos = Enumerable.Range(0, 40).Select(Function(i) New HummingMidi.TempoTag With {.postTick = i * 480, .bpm = 100 + i}).ToList
        Dim lPath As String = Path.Combine(StartupPath, "tracks.mid")
        Dim w As New HummingMidi.SmfWriter With {.Resolution = 480, .preMeasure = 1}
        w.SetNormalTack(lTracks)
        w.SaveMidi(lPath, lTempos)
        Dim b As Byte() = File.ReadAllBytes(lPath)
        ' Header bytes 10 and 11 hold the track count: 10 note tracks plus the conductor gives 11.
        Assert.Equal(11, b(10) * 256 + b(11))
        ' The conductor chunk's length is big-endian at bytes 18 to 21. Forty tempo events push it
        ' past 255, so a length written in one byte would fail. The next chunk must begin at 22 +
        ' length, after the 14-byte header and 8-byte chunk header.
        Dim lConductor As Integer = CInt(b(18)) << 24 Or CInt(b(19)) << 16 Or CInt(b(20)) << 8 Or b(21)
        Assert.True(lConductor > 255)
        Assert.Equal("MTrk", System.Text.Encoding.ASCII.GetString(b, 22 + lConductor, 4))
        Assert.Equal(11, System.Text.Encoding.ASCII.GetString(b).Split({"MTrk"}, StringSplitOptions.None).Length - 1)
    End Sub

    <Fact> Public Sub HummingMidiWriteWritesAFormat1File()
        Dim lParts As New JalvaNex.Dao.ListCus(Of HummingMidi.mCommonMIDI.musicalPart)
        ' Each array is a note number, a position and a duration in ticks. 64 is added before 60,
        ' but the file must list 60 first because it comes earlier in time.
        For Each lNote In {New Integer() {64, 480, 240}, New Integer() {60, 0, 480}}
            Dim p As New HummingMidi.mCommonMIDI.musicalPart With {.noteNum = CShort(lNote(0)), .posTick = lNote(1), .durTick = lNote(2), .PartPosTick = 1920, .Control = "NOTEON", .velocity = 100, .lyric = ""}
            p.KeyTick = p.PartPosTick + p.posTick
            p.SortKey = p.KeyTick * 1000 + 1
            lParts.Add(p)
        Next
        Dim lPath As String = Path.Combine(StartupPath, "small.mid")
        Dim w As New HummingMidi.HummingMidiWrite
        ' 100 bpm gives 60000000 / 100 = 600000 µs, written as 09 27 C0. Delta times are
        ' variable-length: 480 = 3 * 128 + 96 becomes 83 60, and 240 = 128 + 112 becomes 81 70.
        w.HummToMidi(lPath, lParts, 100)
        ' Header (format 1, 2 tracks, 480 per beat); conductor: name, tempo 600000 us, 4/4;
        ' the notes sorted by time: on 60, 480 ticks, off; on 64, 240 ticks, off.
        Assert.Equal("4D-54-68-64-00-00-00-06-00-01-00-02-01-E0-4D-54-72-6B-00-00-00-20-00-FF-03-09-43-6F-6E-64-75-63-74-6F-72-00-FF-51-03-09-27-C0-00-FF-58-04-04-02-18-08-00-FF-2F-00-4D-54-72-6B-00-00-00-29-00-FF-03-07-48-75-6D-6D-69-6E-67-00-FF-21-01-00-00-C0-00-00-90-3C-64-83-60-80-3C-00-00-90-40-64-81-70-80-40-00-00-FF-2F-00", BitConverter.ToString(File.ReadAllBytes(lPath)))
    End Sub
End Class
