' Turns a list of musical parts and one tempo into a Standard MIDI File by preparing SmfWriter's
' inputs and calling it. HummToMidi stores the tempo and builds a one-entry tempo list. It then
' builds a single track named "Humming" from the parts, sorted by SortKey. Finally it configures
' the writer and calls SetNormalTack before SaveMidi, because SaveMidi writes the track count that
' SetNormalTack computes.
Imports JalvaNex

Public Class HummingMidiWrite

#Region "カスタムプロパティ"

    ''' <summary>
    ''' 1-based program number; SmfWriter subtracts 1 before writing the program change, so the
    ''' default 1 becomes instrument byte 0.
    ''' </summary>
    Public Property ProgramNo() As UShort
        Get
            Return _ProgramNo
        End Get
        Set(ByVal Value As UShort)
            _ProgramNo = Value
        End Set
    End Property

#End Region


    Private _Doc As System.Xml.XmlDocument
    Private _tempoList As List(Of TempoTag)
    Private _TrackList As List(Of mCommonMIDI.TrackTag)

    Private _PartList As JalvaNex.Dao.ListCus(Of mCommonMIDI.musicalPart)
    Private _Tempo As Integer
    Private _ProgramNo As Int16 = 1
    Public Sub Close()

        _Doc = Nothing
        _tempoList = Nothing
        _TrackList = Nothing
        _PartList = Nothing
    End Sub

    Public Sub HummToMidi(ByVal pPathMidi As String, ByVal pPartList As JalvaNex.Dao.ListCus(Of mCommonMIDI.musicalPart), ByVal pTempo As Integer)


        Dim smfWrite As New SmfWriter
        _Tempo = pTempo
        SetTempo()
        SetTrack(pPartList)

        With smfWrite
            If IsNumeric(ProgramNo) Then
                .ProgramNo = ProgramNo
            Else
                .ProgramNo = 1
            End If
            ' With 480 ticks per quarter and one pre-measure, SmfWriter subtracts 480*4*1 = 1920
            ' ticks from each KeyTick: a part at tick 2400 is written at 480.
            .Resolution = 480
            .preMeasure = 1
            .SetNormalTack(_TrackList)
            .SaveMidi(pPathMidi, _tempoList)
        End With

        smfWrite.Close()
        smfWrite = Nothing

    End Sub
    Private Sub SetTrack(ByVal pPartList As JalvaNex.Dao.ListCus(Of mCommonMIDI.musicalPart))
        _TrackList = New List(Of mCommonMIDI.TrackTag)

        Dim track As mCommonMIDI.TrackTag = Nothing
        track.trackName = "Humming"
        _PartList = pPartList

        ' Ascending SortKey order is what the writer relies on, since each delta is measured from
        ' the previous event.
        _PartList.SortCus("SortKey", Dao.eSortType.ASC)
        track.musicalPart = _PartList
        _TrackList.Add(track)

    End Sub


    Private Sub SetTempo()
        Dim tempo As TempoTag = Nothing
        _tempoList = New List(Of TempoTag)

        tempo.postTick = 0
        ' One tempo at tick 0; SaveMidi turns the bpm into microseconds per quarter note.
        tempo.bpm = _Tempo
        _tempoList.Add(tempo)

    End Sub

End Class
