' Builds a format-1 Standard MIDI File in memory and writes it to disk. SetNormalTack must run
' first: it encodes each note track as an MTrk chunk into _MsNTrack and sets _TrackCnt. SaveMidi
' then writes the MThd header and a conductor track with tempo changes and a 4/4 time signature,
' appends the note-track chunks and saves _Ms. Delta times come from GetDelta as variable-length
' quantities, ReverseBytes makes multi-byte numbers big-endian, and all channel events use channel
' 1. Both streams only grow, so one instance should write one file.
Imports JalvaNex

Public Class SmfWriter

    ''' <summary>
    ''' Whole output file: header, conductor track, then the note tracks copied from _MsNTrack.
    ''' </summary>
    Private _Ms As System.IO.MemoryStream        '出力データMemoryStream
    Private _MsNTrack As System.IO.MemoryStream        '出力データMemoryStream
    ''' <summary>
    ''' Passed as the buffer offset to every Write and never changed, so each array is written from
    ''' its first byte.
    ''' </summary>
    Private _offset As Int16 = 0           '出力Dataのindex   
    ''' <summary>
    ''' Set by SetNormalTack and written into the header by SaveMidi as a single byte.
    ''' </summary>
    Private _TrackCnt As Int16 = 0
    Private _Path As String = ""
    Private _Resolution As Int16
    Private _preMeasure As Int16
    Private _ProgramNo As Int16 = 1

#Region "カスタムプロパティ"
    Public Sub Close()

        _Ms = Nothing
        _MsNTrack = Nothing
    End Sub

    Public Property Resolution() As UShort
        Get
            Return _Resolution
        End Get
        Set(ByVal Value As UShort)
            _Resolution = Value
        End Set
    End Property

    Public Property preMeasure() As UShort
        Get
            Return _preMeasure
        End Get
        Set(ByVal Value As UShort)
            _preMeasure = Value
        End Set
    End Property

    Public Property ProgramNo() As UShort
        Get
            Return _ProgramNo
        End Get
        Set(ByVal Value As UShort)
            _ProgramNo = Value
        End Set
    End Property

#End Region

    Public Sub New()
        _Ms = New System.IO.MemoryStream
        _MsNTrack = New System.IO.MemoryStream

    End Sub

    Public Sub SetNormalTack(ByVal pTracklist As Object)

        ' The argument must be a List(Of TrackTag); CType throws InvalidCastException otherwise.
        Dim trackList As List(Of mCommonMIDI.TrackTag) = CType(pTracklist, List(Of mCommonMIDI.TrackTag))
        Dim eEnum As New JalvaNex.Info.EnumMemberInfo


        For Each track As mCommonMIDI.TrackTag In trackList

            Dim msNote As New System.IO.MemoryStream
            msNote.Position = 0

            Dim strHeader() As Byte = System.Text.ASCIIEncoding.ASCII.GetBytes("MTrk")

            ' GetDelta(0, 0) is the single byte 0, so the name sits at the very start of the
            ' track.
            SetTrackName(msNote, GetDelta(0, 0, -1), track.trackName)

            ' Meta event FF 21 with length 1 and data 0 assigns this track to the first MIDI port.
            Dim dat() As Byte = New Byte(4) {0, &HFF, &H21, &H1, 0}
            msNote.Write(dat, _offset, dat.Length)

            ' Program change on channel 1; ProgramNo 1 becomes instrument byte 0.
            Dim porg As Byte = CByte(ProgramNo - 1)
            dat = New Byte(2) {0, &HC0, porg}
            msNote.Write(dat, _offset, dat.Length)

            ' Tick of the last written event; each delta is measured from it, so parts must arrive
            ' in ascending time order.
            Dim offsetDelta As Long = 0

            For Each part As mCommonMIDI.musicalPart In track.musicalPart

                Dim startTick As Long
                ' Subtracts preMeasure measures of four quarters each: with Resolution 480 and
                ' preMeasure 1 the cut is 1920 ticks, so KeyTick 2400 gives startTick 480.
                If part.KeyTick >= Resolution * 4 * preMeasure Then
                    startTick = part.KeyTick - (Resolution * 4 * preMeasure)
                Else
                    ' A part inside the pre-measure ends the whole method here, so this track and
                    ' any later ones are never added to _MsNTrack and _TrackCnt keeps its previous
                    ' value.
                    MsgBox("SystemError")
                    Return
                End If

                Select Case part.Control
                    Case "PIT"
                        Call SetPIT(msNote, GetDelta(startTick, offsetDelta), part.AttrVal)
                    ' A note writes note-on, an optional lyric at delta 0, and a note-off durTick
                    ' later. offsetDelta then holds the note-off tick, so the next delta counts
                    ' from the note's end: a note at 480 lasting 240 ends at 720, and a next note
                    ' at 960 gets delta 240.
                    Case "NOTEON"
                        Call NoteOn(msNote, GetDelta(startTick, offsetDelta, part.NoteIdx), part.noteNum, part.velocity)
                        Call SetLyrics(msNote, GetDelta(0, 0), part.lyric)
                        offsetDelta = startTick
                        startTick += part.durTick
                        Call NoteOff(msNote, GetDelta(startTick, offsetDelta), part.noteNum)
                    Case Else
                        ' Any other Control string is taken as the name of an eCC member and
                        ' written as that controller's change.
                        Call SetCC(msNote, GetDelta(startTick, offsetDelta), eEnum.GetEnumValue(Of mCommonMIDI.eCC)(part.Control), part.AttrVal)
                End Select
                offsetDelta = startTick

            Next
            'データ終端 
            dat = New Byte(3) {0, &HFF, &H2F, &H0}
            msNote.Write(dat, _offset, dat.Length)

            ' 各トラックのサイズを格納
            Dim TrackSize As Integer = CInt(msNote.Length)
            ' The chunk length counts only the event bytes, not the "MTrk" tag or the length
            ' field.
            Dim TrackSizeArray() As Byte = BitConverter.GetBytes(TrackSize)
            If BitConverter.IsLittleEndian Then TrackSizeArray = ReverseBytes(TrackSizeArray) 'バイト配列順序反転
            With _MsNTrack
                .Write(strHeader, _offset, strHeader.Length)
                .Write(TrackSizeArray, _offset, 4)
                ' GetBuffer can be longer than the data, so only msNote.Length bytes are copied.
                .Write(msNote.GetBuffer(), _offset, msNote.Length)
            End With
            msNote = Nothing
        Next

        ' The extra one counts the conductor track that SaveMidi writes first.
        _TrackCnt = trackList.Count + 1
        trackList = Nothing

    End Sub


    Public Sub SaveMidi(ByVal pPath As String, ByVal pTempoList As List(Of TempoTag))

        _Path = pPath

        '-----------------------------------------------
        'ファイルヘッダ
        Dim MidiHeaderArray() As Byte = System.Text.ASCIIEncoding.ASCII.GetBytes("MThd")

        'フォーマットタイプ 0001=smf
        Dim SmfFormat() As Byte = {&H0, &H0, &H0, 6}
        ' The four bytes before this are the header length 6; these two select format 1, in which
        ' all tracks play together.
        Dim SmfType() As Byte = {&H0, &H1}
        ' High byte fixed at 0, so the track count must fit in one byte.
        Dim TrackCntArray() As Byte = {&H0, CByte(_TrackCnt)}

        ' Converting to hex text and parsing it back yields the same number: 480 becomes "1E0" and
        ' then 480, written big-endian as 01 E0.
        Dim sRes As Int16 = Int16.Parse(Hex(Resolution), Globalization.NumberStyles.HexNumber)
        Dim ResolutionArray() As Byte = BitConverter.GetBytes(sRes)
        If BitConverter.IsLittleEndian Then ResolutionArray = ReverseBytes(ResolutionArray) 'バイト配列順序反転

        With _Ms
            .Write(MidiHeaderArray, _offset, MidiHeaderArray.Length)
            .Write(SmfFormat, _offset, SmfFormat.Length)
            .Write(SmfType, _offset, SmfType.Length)
            .Write(TrackCntArray, _offset, TrackCntArray.Length)
            .Write(ResolutionArray, _offset, ResolutionArray.Length)
        End With

        '-----------------------------------------------
        'Track1(Conductor)
        Dim msTrack1 As New System.IO.MemoryStream

        Dim TrackHeaderArray() As Byte = System.Text.ASCIIEncoding.ASCII.GetBytes("MTrk")
        Call SetTrackName(msTrack1, GetDelta(0, 0), "Conductor")

        ' Tick of the previous tempo entry, the base for later tempo deltas.
        Dim tempo_Pos As Long
        For pos As Int16 = 0 To pTempoList.Count - 1
            Dim tempo As TempoTag = pTempoList(pos)
            If pos = 0 Then
                Call SetTempo(msTrack1, GetDelta(tempo.postTick), tempo.bpm)

                ' Time signature 4/4 (numerator 4, denominator 2^2), 24 MIDI clocks per metronome
                ' click and eight 32nd notes per quarter; written once, right after the first
                ' tempo.
                Dim dat() As Byte = New Byte(7) {0, &HFF, &H58, &H4, &H4, &H2, &H18, &H8}
                msTrack1.Write(dat, _offset, dat.Length)

            Else
                Call SetTempo(msTrack1, GetDelta(tempo.postTick, tempo_Pos), tempo.bpm)
            End If
            tempo_Pos = tempo.postTick
        Next

        '     dataデータ終端 (Conductor) 
        Dim datEnd() As Byte = {&H0, &HFF, &H2F, &H0}
        msTrack1.Write(datEnd, _offset, datEnd.Length)

        ' The length is written as four big-endian bytes, as for the note tracks.
        Dim trackSize1() As Byte = BitConverter.GetBytes(CInt(msTrack1.Length))
        If BitConverter.IsLittleEndian Then trackSize1 = ReverseBytes(trackSize1) 'バイト配列順序反転

        With _Ms
            .Write(TrackHeaderArray, _offset, TrackHeaderArray.Length)
            .Write(trackSize1, _offset, trackSize1.Length)
            .Write(msTrack1.GetBuffer(), _offset, msTrack1.Length)
        End With


        '---------------------------------------------------
        '以下NoteVoice専用
        With _Ms
            ' Note tracks follow the conductor, matching the count already written in the header.
            .Write(_MsNTrack.GetBuffer(), _offset, _MsNTrack.Length)
        End With

        ' ToArray returns only the written bytes; WriteAllBytes replaces any existing file.
        System.IO.File.WriteAllBytes(pPath, _Ms.ToArray())
        msTrack1 = Nothing

    End Sub

    ''' <summary>
    ''' Encodes pPosTick - pPosTick_Bef as a MIDI variable-length quantity. The 7-bit groups are
    ''' collected lowest first, reversed, and every byte but the last gets the 0x80 continuation
    ''' bit. Example: 480 gives groups 96 and 3, reversed to 03 60, giving 83 60; a difference of 0
    ''' gives the single byte 00. pNoteIdx appears only in the error message.
    ''' </summary>
    Private Function GetDelta(ByVal pPosTick As Long, Optional ByVal pPosTick_Bef As Long = 0, Optional ByVal pNoteIdx As Integer = -1) As Byte()

        Dim msDelta As New System.IO.MemoryStream

        ' A negative difference shows a message box naming the file and both ticks; execution then
        ' carries on.
        If pPosTick - pPosTick_Bef < 0 Then
            MsgBox(_Path & vbCrLf & "pNoteIdx=" & CStr(pNoteIdx) & " pPosTick_Bef=" & CStr(pPosTick_Bef) & "  pPosTick=" & CStr(pPosTick) & "  System Error", vbCritical)
        End If


        Dim value As Integer = CInt(pPosTick - pPosTick_Bef)

        Do
            If value <= &H7F Then
                msDelta.Write(New Byte() {CByte(value)}, 0, 1)
                Exit Do
            Else
                msDelta.Write(New Byte() {CByte((value Mod 128))}, 0, 1)
                ' Int(value / 128) floors, which matches integer division for non-negative values.
                value = CInt(Int(value / 128))
            End If
        Loop


        Dim deltaBuf(CInt(msDelta.Length) - 1) As Byte
        Array.Copy(msDelta.GetBuffer(), deltaBuf, msDelta.Length)
        deltaBuf = ReverseBytes(deltaBuf) 'バイト配列順序反転

        For index As Int16 = 0 To deltaBuf.Length - 2
            deltaBuf(index) += &H80
        Next

        msDelta = Nothing
        Return deltaBuf

    End Function

    Private Sub SetTempo(ByVal msNote As System.IO.MemoryStream, ByVal pDelta() As Byte, ByVal pTempo As Short)

        Dim ComBinBuf() As Byte = {&HFF, &H51, &H3}

        ' Example: 120 bpm gives 500000 = 0x0007A120, reversed to 00 07 A1 20, of which the last
        ' three bytes are written. A tempo of 0 gives infinity, and CInt throws OverflowException.
        Dim microSecPerQuarter As Integer = CInt(60000000 / pTempo)

        Dim TempoArray() As Byte = BitConverter.GetBytes(microSecPerQuarter)
        If BitConverter.IsLittleEndian Then TempoArray = ReverseBytes(TempoArray) 'バイト配列順序反転

        msNote.Write(pDelta, 0, pDelta.Length)
        msNote.Write(ComBinBuf, 0, ComBinBuf.Length)
        msNote.Write(TempoArray, 1, 3)

    End Sub

    Private Sub SetPIT(ByVal msNote As System.IO.MemoryStream, ByVal pDelta() As Byte, ByVal pVal As Int16)

        ' Pitch bend is 14 bits centred on 8192 and sent low 7 bits first: pVal 0 gives E0 00 40,
        ' -8192 gives E0 00 00, 8191 gives E0 7F 7F.
        Dim buf As Short = CType(pVal + 8192, Int16)
        Dim dat1 As Byte = CType((buf >> 7) And &H7F, Byte)
        Dim dat2 As Byte = CType(buf And &H7F, Byte)
        Dim dat As Byte() = {&HE0, dat2, dat1}

        msNote.Write(pDelta, _offset, pDelta.Length)
        msNote.Write(dat, _offset, dat.Length)

    End Sub

    Private Sub SetCC(ByVal msNote As System.IO.MemoryStream, ByVal pDelta() As Byte, ByVal pCC As mCommonMIDI.eCC, ByVal pVal As Int16)

        Dim cc As Short = pCC
        Dim val2 As Short = pVal

        ' Status B0 is a control change on channel 1; the controller number and value are each
        ' cast to one byte.
        Dim dat() As Byte = {&HB0, CType(cc, Byte), CType(val2, Byte)} 'コントロールチェンジ

        ' 書き込みます
        msNote.Write(pDelta, _offset, pDelta.Length)
        msNote.Write(dat, _offset, dat.Length)

    End Sub

    'インサートテキスト
    Private Sub SetTrackName(ByVal msNote As System.IO.MemoryStream, ByVal pDelta() As Byte, ByVal pText As String)

        ' Text is encoded with Encoding.Default and its byte length is stored as one byte, so it
        ' must stay under 256 bytes.
        Dim datBuf() As Byte = System.Text.Encoding.Default.GetBytes(pText)
        Dim dat() As Byte = {&HFF, &H3, CByte(datBuf.Length)}

        ' 書き込みます
        msNote.Write(pDelta, _offset, pDelta.Length)
        msNote.Write(dat, _offset, dat.Length)
        msNote.Write(datBuf, _offset, datBuf.Length)

    End Sub

    Private Sub SetLyrics(ByVal msNote As System.IO.MemoryStream, ByVal pDelta() As Byte, ByVal pText As String)

        ' Null or empty lyrics write nothing, so no zero-length lyric event is written between
        ' note-on and note-off.
        If (pText Is Nothing OrElse pText = "") Then
            Return
        End If

        Dim datBuf() As Byte = System.Text.Encoding.Default.GetBytes(pText)
        Dim dat() As Byte = {&HFF, &H5, CByte(datBuf.Length)}

        ' 書き込みます
        msNote.Write(pDelta, _offset, pDelta.Length)
        msNote.Write(dat, _offset, dat.Length)
        msNote.Write(datBuf, _offset, datBuf.Length)

    End Sub

    'ベロシティー
    Private Sub SetDYN(ByVal msNote As System.IO.MemoryStream, ByVal pDelta() As Byte, ByVal pVelocity As Int16)

        Dim velocity As Short = pVelocity

        ' Controller 0x0B (11) on channel 1, carrying the given value.
        Dim dat() As Byte = {&HB0, &HB, CType(velocity, Byte)} 'コントロールチェンジ

        ' 書き込みます
        msNote.Write(pDelta, _offset, pDelta.Length)
        msNote.Write(dat, _offset, dat.Length)

    End Sub

    Private Sub NoteOn(ByVal msNote As System.IO.MemoryStream, ByVal pDelta() As Byte, ByVal pNoteNo As Int16, ByVal pVelocity As Int16)
        Dim noteNo As Short = pNoteNo
        Dim velocity As Short = pVelocity
        Dim dat() As Byte = {&H90, CType(noteNo, Byte), CType(velocity, Byte)}
        msNote.Write(pDelta, _offset, pDelta.Length)
        msNote.Write(dat, _offset, dat.Length)
    End Sub

    Private Sub NoteOff(ByVal msNote As System.IO.MemoryStream, ByVal pDelta() As Byte, ByVal pNoteNo As Int16)
        Dim noteNo As Short = pNoteNo
        ' Note-off with release velocity 0.
        Dim dat() As Byte = {&H80, CType(noteNo, Byte), 0}
        msNote.Write(pDelta, _offset, pDelta.Length)
        msNote.Write(dat, _offset, dat.Length)
    End Sub

    ''' <summary>
    ''' Reverses the array in place and returns the same array, swapping the ends inward. Callers
    ''' use it to turn BitConverter's little-endian bytes into big-endian order, and to put the
    ''' variable-length groups highest first.
    ''' </summary>
    Private Function ReverseBytes(ByVal inArray() As Byte) As Byte()
        Dim high As Integer = inArray.Length - 1
        Dim temp As Byte
        Dim i As Integer

        For i = 0 To high \ 2
            temp = inArray(i)
            inArray(i) = inArray(high)
            inArray(high) = temp
            high -= 1
        Next i

        Return inArray
    End Function

End Class
