''' <summary>
''' Holds shared constants, debug switches and buffer sizes, where FFT_SIZE is twice BUF_SIZE
''' (16384), plus one shared KeyInterval whose tables are built when the module initializes.
''' GetExeAppPath returns the entry assembly's folder, or an empty string when no entry assembly
''' exists. ArrDebugtext writes each array element on its own line to a text file.
''' </summary>
Module mCommon
    Public Const START_NOTE_NAME As String = "C2" '基準ノート
    Public Const NOTE_LOW_LIMIT = 30
    Public Const NOTE_LOW_LIMIT2 = 60

    Public DebugDataTextOut_Summary As Boolean = False
    Public DebugDataTextOut_Detail As Boolean = False
    Public DebugDataTempMidi As Boolean = False
    Public DebugDataMidiLyric As Boolean = False

    Public BUF_SIZE As Integer = 8192
    Public FFT_SIZE As Integer = BUF_SIZE * 2
    Public mi As New MusicalVoice.KeyInterval


    Public Function GetExeAppPath() As String
        Dim asm As System.Reflection.Assembly = _
            System.Reflection.Assembly.GetEntryAssembly()
        If asm Is Nothing Then
            Return ""
        End If
        Return System.IO.Path.GetDirectoryName(asm.Location)
    End Function
    Public Sub ArrDebugtext(ByVal pArr As System.Array, ByVal pfilename As String)
        Dim strb As New System.Text.StringBuilder
        For i = 0 To pArr.Length - 1
            strb.Append(pArr(i) & vbCrLf)
        Next
        System.IO.File.WriteAllText(pfilename, strb.ToString)
    End Sub


End Module
