Namespace CollectionClass

''' <summary>
''' 変換結果の音符 1 つ。HummingMidi の musicalPart と同じフィールドを持ち、ListPart.obj へ直列化される。
''' </summary>
Public Class ListPart
    Public SortKey As Long
    Public KeyTick As Long
    Public PartPosTick As Long
    Public posTick As Long
    Public Control As String
    Public durTick As Integer
    Public noteNum As Short
    Public velocity As Short
    Public lyric As String
    Public AttrVal As Integer
    Public NoteIdx As Integer
    Public ByteIdx As Long
    Public QuantDur As Short
    Public evpa As Double
End Class

''' <summary>
''' ListPart の一覧。ListPart.obj として HummingMidi と MidiViewer の間で受け渡す。
''' </summary>
Public Class ListPartCollection
    Inherits System.Collections.ObjectModel.Collection(Of ListPart)
End Class

End Namespace
