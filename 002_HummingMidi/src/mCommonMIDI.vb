''' <summary>
''' Shared MIDI data shapes: TempoTag records a tempo at a tick position, TrackTag names a track and
''' holds its list of musicalPart records, eCC lists control codes, and musicalPart describes one
''' note with its timing, pitch, velocity and lyric.
''' </summary>
Public Structure TempoTag
    Public postTick As Long
    Public bpm As Integer
End Structure
Public Module mCommonMIDI
    Public Structure TrackTag
        Public trackName As String
        Public musicalPart As JalvaNex.Dao.ListCus(Of musicalPart)
    End Structure
    ''' <summary>
    ''' PIT and PBS lie above 127, the highest MIDI controller number, so those two values only have
    ''' meaning inside this program.
    ''' </summary>
    Public Enum eCC As Integer
        NOTEOFF = 0
        NOTEON = 1
        DYN = 11    '0x0b
        VEL = 71    '0x47
        BRE = 72    '0x48
        BRI = 73    '0x49
        CLE = 91    '0x5b
        OPE = 93    '0x5d

        GEN = 82    '0x52
        POR = 83    '0X53 ポルタメント ON/OFF
        PIT = 130   '0X82 ピッチベンド
        PBS = 151   '0X97 ピッチベンドセンシティビティ 
    End Enum

    Public Structure musicalPart
        Public SortKey As Long
        Public KeyTick As Long
        Public PartPosTick As Long
        Public posTick As Long      ' 発声開始のタイミング
        Public Control As String
        Public durTick As Integer         ' 発声の長
        Public noteNum As Short
        Public velocity As Short
        Public lyric As String
        Public AttrVal As Integer
        Public NoteIdx As Integer
        Public ByteIdx As Long

        Public QuantDur As Short
        Public evpa As Double
    End Structure


End Module
