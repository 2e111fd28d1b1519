' Converts a mono 8- or 16-bit PCM WAV file into a temporary MIDI file. It finds the loud spans of
' the signal, then estimates a pitch for each span from framed frequency analysis. CreateMidi
' reads the samples into _FftJit and starts EvpaMulti; its MultiDone event turns the returned
' level curve into three note lists (_PartList, _PartListRt, then the merged _PartListRtMarge).
' EditMidiOnFFT_Main splits the merged list across thread-pool workers, each of which fills its
' own _FftList slot. A 200 ms timer waits for every worker's _FftDone flag, then scores, sums and
' splits the frames into _PartListSp and _PartListAll and writes the output. CreateMidi only pumps
' messages until _ProgressValue reaches _ProgressMaximum, so every path must end by setting that
' value.
Imports HummingMidi.mCommonMIDI

Imports System.Text
Imports System.IO
Imports System.Runtime.InteropServices
Imports JalvaNex
Imports JalvaNex.Dao
Imports JalvaNex.Xml

''' <summary>変換クラス</summary>
Public Class HummingMidi
    ''' <summary>
    ''' Raised from the caller's thread, from the EvpaMulti handlers and from pool threads in
    ''' EditMidiOnFFT_Multi, so a handler runs on whichever thread raised it; the value passed is
    ''' the running total, not a step.
    ''' </summary>
    Public Event ProgressValueChanged(ByVal Sender As Object, ByVal e As ProgressEventArgs)

    ''' <summary>Waveヘッダー</summary>
    Public Structure WaveHeader
        ''' <summary>
        ''' Decoded form of WaveHeaderByte that ReadWave fills and stores in the shared _WaveHeader;
        ''' the string fields are the four-byte chunk tags decoded as UTF-8.
        ''' </summary>
        Dim sRIFF As String
        Dim RiffSize As Int32
        Dim sWAVE As String
        Dim sFmt As String
        Dim FmtSize As Byte
        Dim FormatID As Int16
        Dim Channels As Int16
        Dim SamplesPerSec As Int32
        Dim AvgBytesPerSec As Int32
        Dim BlockSize As Int16
        Dim BitsPerSample As Int16
        Dim sData As String
        ''' <summary>
        ''' Set to the clamped count of data bytes actually read, which can be smaller than the size
        ''' stored in the file.
        ''' </summary>
        Dim DataSize As Int32
    End Structure
    ''' <summary>Waveヘッダーバイト</summary>
    Private Structure WaveHeaderByte
        ''' <summary>
        ''' Raw header bytes in file order; SetFix must run before the reads because ms.Read writes
        ''' into these arrays and needs them already sized.
        ''' </summary>
        Dim sRIFF() As Byte
        Dim RiffSize() As Byte
        Dim sWAVE() As Byte
        Dim sFmt() As Byte
        Dim FmtSize() As Byte
        Dim FormatID() As Byte
        Dim Channels() As Byte
        Dim SamplesPerSec() As Byte
        Dim AvgBytesPerSec() As Byte
        Dim BlockSize() As Byte
        Dim BitsPerSample() As Byte
        Dim sData() As Byte
        Dim DataSize() As Byte
        ''' <summary>
        ''' Sized in ReadWave from the clamped data length, then released once the samples are
        ''' copied into _FftJit.
        ''' </summary>
        Dim Data() As Byte

        ''' <summary>
        ''' Allocates each field at its fixed size in bytes, 4 for tags and 32-bit values and 2 for
        ''' 16-bit values; FmtSize gets 4 bytes so BitConverter.ToInt32 can read it.
        ''' </summary>
        Sub SetFix()
            Me.sRIFF = New Byte(3) {}
            Me.RiffSize = New Byte(3) {}
            Me.sWAVE = New Byte(3) {}
            Me.sFmt = New Byte(3) {}
            Me.FmtSize = New Byte(3) {}
            Me.FormatID = New Byte(1) {}
            Me.Channels = New Byte(1) {}
            Me.SamplesPerSec = New Byte(3) {}
            Me.AvgBytesPerSec = New Byte(3) {}
            Me.BlockSize = New Byte(1) {}
            Me.BitsPerSample = New Byte(1) {}
            Me.sData = New Byte(3) {}
            Me.DataSize = New Byte(3) {}
        End Sub

    End Structure

    ''' <summary>
    ''' One value per sample plus one extra slot, since ReDim takes _FftJit.Length as the upper
    ''' bound; CreateNote compares it per index against a threshold, so its indexes are sample
    ''' positions.
    ''' </summary>
    Public _MoveMax() As Double
    ''' <summary>
    ''' Shared by every instance, so the last ReadWave of any instance decides the sample rate and
    ''' bit depth that later steps read.
    ''' </summary>
    Public Shared _WaveHeader As WaveHeader
    ''' <summary>
    ''' Mono samples zero-padded to a power of two; both EvpaMulti and AnalysisFFT read from it by
    ''' sample index.
    ''' </summary>
    Public _FftJit() As Short

    ''' <summary>
    ''' Drops the large buffers and lists so they can be collected; call it only after the last
    ''' conversion, because the part lists become Nothing and CreateNote clears them without a
    ''' check.
    ''' </summary>
    Public Sub Close()
        Me._Timer = Nothing
        Me._MoveMax = Nothing
        Me._FftJit = Nothing
        Me._FftWork = Nothing
        Me._FftDone = Nothing
        Me._FftList = Nothing
        Me._FftListSum = Nothing
        Me._PartList = Nothing
        Me._PartListRt = Nothing
        Me._PartListRtMarge = Nothing
        Me._PartListSp = Nothing
        Me._PartListAll = Nothing
        Me._fsb = Nothing

        GC.Collect()
        MemoryRelease.Release()
    End Sub

    ''' <summary>
    ''' _Onpu16B is the number of samples that maps to 120 ticks at the current tempo; both fields
    ''' are recomputed in CreateNote and again in every worker.
    ''' </summary>
    Private _Onpu16Base As Int32 = 0
    Private _Onpu16B As Double = 0
    ''' <summary>
    ''' Kept as a Double so the fractional per-note amounts added by workers accumulate; reaching
    ''' _ProgressMaximum ends the wait loop in CreateMidi.
    ''' </summary>
    Private _ProgressValue As Double = 0
    Private _ProgressMaximum As Int32 = 200
    ''' <summary>
    ''' _PartList holds notes from the first threshold, _PartListRt from the second,
    ''' _PartListRtMarge the first list cut at the second list's onsets, _PartListSp the filtered
    ''' output and _PartListAll every pitched segment before filtering.
    ''' </summary>
    Private _PartList As New ListCus(Of musicalPart)
    Private _PartListRt As New ListCus(Of musicalPart)
    Private _PartListRtMarge As New ListCus(Of musicalPart)
    Private _PartListSp As New ListCus(Of musicalPart)
    Private _PartListAll As New ListCus(Of musicalPart)
    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below receive its progress and completion events.
    ''' </summary>
    Private WithEvents _EvpaMulti As EvpaMulti
    Private _Timer As Threading.Timer
    ''' <summary>
    ''' The per-thread arrays use slots 1 to _ThreadMax, one per worker; slot 0 of _FftListSum later
    ''' collects the totals of all threads.
    ''' </summary>
    Private _ThreadMax As Int32 = 0
    Private _FftWork() As Threading.WaitCallback
    Private _FftDone() As Boolean
    Private _FftList() As ListCus(Of fft)
    Private _FftListSum() As ListCus(Of fftSum)
    ''' <summary>
    ''' Reused for each note in EditMidiOnFFT_Split to hold only that note's pitch candidates.
    ''' </summary>
    Private _FftListSumSel As New ListCus(Of fftSum)
    Private _xml As New XmlIni
    Private _PathWave As String = ""
    ''' <summary>
    ''' Text buffer for the optional FftList.txt dump.
    ''' </summary>
    Private _fsb As New StringBuilder
    ''' <summary>変換エラーが発生したかどうか。</summary>
    Private _IsError As Boolean

    ''' <summary>
    ''' One analysed frame: SortKey packs ThreadNo*100000 + NoteIdx*10000 + logIdx, Bidx is the
    ''' frame's first sample index, logIdx counts frames within one AnalysisFFT call, and evpa and
    ''' diff are filled in later by EditMidiOnFFT_EVPA.
    ''' </summary>
    Structure fft
        Dim SortKey As Integer
        Dim ThreadNo As Short
        Dim NoteIdx As Integer
        Dim logIdx As Integer
        Dim Bidx As Long
        Dim hz As Double
        Dim power As Double
        Dim len As Integer
        Dim RealKey As String
        Dim TryNo As Short
        Dim evpa As Double
        Dim diff As Double
    End Structure

    ''' <summary>
    ''' Per-note, per-pitch-name totals built by EditMidiOnFFT_Sum: Power and evpa are sums over
    ''' NoteCnt frames, and AddIdx is the logIdx of the first frame that produced the name.
    ''' </summary>
    Structure fftSum
        Dim SortKey As Integer
        Dim ThreadNo As Short
        Dim NoteIdx As Integer
        Dim AddIdx As Integer
        Dim NoteName As String
        Dim Power As Double
        Dim evpa As Double
        Dim NoteCnt As Integer
    End Structure

    ''' <summary>
    ''' Frame range for one AnalysisFFT call: frames start at StartPos, StartPos + iStep and so on,
    ''' up to EndPos inclusive.
    ''' </summary>
    Structure LoopPos
        Dim ThreadNo As Short
        Dim StartPos As Long
        Dim EndPos As Long
        Dim iStep As Int32
        Dim NoteIdx As Integer
        Dim TryNo As Short
    End Structure

    ''' <summary>
    ''' Inclusive index range of _PartListRtMarge given to one worker.
    ''' </summary>
    Private Structure PListPos
        Dim ThreadNo As Short
        Dim StartIdx As Short
        Dim EndIdx As Short
    End Structure

    ''' <summary>変換エラーが発生したかどうか。</summary>
    Public Property IsError() As Boolean
        Get
            Return _IsError
        End Get
        Set(ByVal Value As Boolean)
            _IsError = Value
        End Set
    End Property

    ''' <summary>
    ''' When True, EditMidiOnFFT_Sum passes each sharp pitch name through GetHoseiKey before
    ''' transposing it.
    ''' </summary>
    Private _HoseiKeyC As Boolean = False
    ''' <summary>Cキーに対する補正を掛けるかどうか。</summary>
    Public Property HoseiKeyC() As Boolean
        Get
            Return _HoseiKeyC
        End Get
        Set(ByVal Value As Boolean)
            _HoseiKeyC = Value
        End Set
    End Property

    ''' <summary>
    ''' Added to the MIDI index of every detected pitch in EditMidiOnFFT_Sum before the name is
    ''' rebuilt, so totals are grouped by the shifted name.
    ''' </summary>
    Private _TransPosi As Int32 = 0
    ''' <summary>キーの移動幅。</summary>
    Public Property TransPosi() As Int32
        Get
            Return _TransPosi
        End Get
        Set(ByVal Value As Int32)
            _TransPosi = Value
        End Set
    End Property

    Private _PathTempMidi As String
    ''' <summary>
    ''' Rebuilt from the application folder on every read; EditMidiOnFFT_Split and
    ''' CreateMidiFromCollection both write here, so each run replaces the previous file.
    ''' </summary>
    Public ReadOnly Property PathTempMidi() As String
        Get
            _PathTempMidi = mCommon.GetExeAppPath & "\~temp.mid"
            Return _PathTempMidi
        End Get
    End Property

    ''' <summary>
    ''' Compared with a segment's average evpa, not with its power: segments at or above this value
    ''' are left out of the MIDI output but are still saved in ListPart.obj.
    ''' </summary>
    Private _PowerLimit As Int32 = 150
    ''' <summary>基準音声パワー</summary>
    Public Property PowerLimit() As Int32
        Get
            Return _PowerLimit
        End Get
        Set(ByVal Value As Int32)
            _PowerLimit = Value
        End Set
    End Property

    ''' <summary>テンポ</summary>
    Private _Tempo As Int16 = 100
    ''' <summary>
    ''' Divides into _Onpu16B, so raising it from 100 to 200 halves the samples per 120 ticks and
    ''' the same sound spans twice as many ticks.
    ''' </summary>
    Public Property Tempo() As Int16
        Get
            Return _Tempo
        End Get
        Set(ByVal Value As Int16)
            _Tempo = Value
        End Set
    End Property

    ''' <summary>キー下限</summary>
    Private _MiniMidiNum As Int32 = 13
    ''' <summary>
    ''' Inclusive lower bound on a segment's MIDI index, applied in EditMidiOnFFT_Split and
    ''' CreateMidiFromCollection.
    ''' </summary>
    Public Property MiniMidiNum() As Int32
        Get
            Return _MiniMidiNum
        End Get
        Set(ByVal Value As Int32)
            _MiniMidiNum = Value
        End Set
    End Property

    ''' <summary>キー上限</summary>
    Private _MaxiMidiNum As Int32 = 127
    ''' <summary>
    ''' Exclusive upper bound in the same filters: the default 127 keeps index 126 but drops 127.
    ''' </summary>
    Public Property MaxiMidiNum() As Int32
        Get
            Return _MaxiMidiNum
        End Get
        Set(ByVal Value As Int32)
            _MaxiMidiNum = Value
        End Set
    End Property

    ''' <summary>Midiファイル生成</summary>
    Public Function CreateMidi(ByVal pInputWavePath As String) As Boolean
        ' Returns False at once when ReadWave rejects the file; otherwise it blocks until the
        ' asynchronous chain finishes and returns False if a worker or the timer set IsError.
        Me.IsError = False
        Me._PathWave = pInputWavePath
        Debug.Print(Now & "============== Startt ====================")

        'プログレス初期化=========================
        Me._ProgressValue = 0
        RaiseEvent ProgressValueChanged(Me, New ProgressEventArgs(Me._ProgressValue))
        '=========================================
        If Me.ReadWave(Me._PathWave) = False Then
            Return False
        Else
            ' Everything after this point runs from EvpaMulti's MultiDone event, not from this
            ' method.
            Me.CreateMoveMax()
        End If
        ' The conversion finishes asynchronously through EvpaMulti events and the FFT timer, so
        ' this loop pumps messages until the progress value reaches _ProgressMaximum. Only
        ' EditMidiOnFFT_Split and the error branch of TimerThreadStateControl set that value; after
        ' an error, workers still running may add to it.
        Do
            System.Windows.Forms.Application.DoEvents()
            If Me._ProgressValue >= Me._ProgressMaximum Then Exit Do
        Loop While True
        Return Not Me.IsError
    End Function

    ''' <summary>MoveMax作成</summary>
    ''' <remarks>CreateMoveMax -> ReadWave END -> EditMidiOnFFT_Main(スレッド開始) -> AnalysisFFT END -> TimerThreadStateControl END -> EditMidiOnFFT_Sum(スレッド実施ループ)</remarks>
    Private Sub CreateMoveMax()
        ' _MoveMax must exist before EvpaMulti starts, because MultiDone copies the level curve
        ' into it.
        ReDim Me._MoveMax(Me._FftJit.Length)

        Me._EvpaMulti = New EvpaMulti(Me._FftJit)
        Debug.Print(Now & "-- Start Multi GetEVPA ")
        Me._EvpaMulti.EvpaRunMain(1)
    End Sub

    Private Sub _EvpaMulti_EVPADone(ByVal pThreadNo As Short) Handles _EvpaMulti.EVPADone
        ' Each EVPADone and each MoveDone event adds 10 to the progress total.
        Me._ProgressValue += 10
        RaiseEvent ProgressValueChanged(Me, New ProgressEventArgs(Me._ProgressValue))
    End Sub

    Private Sub _EvpaMulti_MoveDone(ByVal pThreadNo As Short) Handles _EvpaMulti.MoveDone
        Me._ProgressValue += 10
        RaiseEvent ProgressValueChanged(Me, New ProgressEventArgs(Me._ProgressValue))
    End Sub

    Private Sub EvpaMulti_MultiDone(ByVal pEvpa() As Double, ByVal pMoveMax() As Double) Handles _EvpaMulti.MultiDone
        Debug.Print(Now & "-- End _MoveMax ")
        Array.Copy(pMoveMax, Me._MoveMax, pMoveMax.Length)

        ' The three passes must run in this order: CreateNoteOnRetry reads both lists built by
        ' CreateNote, and EditMidiOnFFT_Main partitions the list that CreateNoteOnRetry builds.
        CreateNote(1)    '音符生成１
        CreateNote(2)    '音符生成２
        CreateNoteOnRetry()

        Me.EditMidiOnFFT_Main()
    End Sub

    Private Function ReadWave(ByVal pFileName As String) As Boolean
        'Waveファイルを読み込み
        Dim b() As Byte = File.ReadAllBytes(pFileName)
        Dim ms As New MemoryStream(b)
        ms.Seek(0, SeekOrigin.Begin)  'ファイルの先頭にシークする

        Dim wh As New WaveHeader
        Dim whb As WaveHeaderByte : whb.SetFix()
        Dim cntReadByte As Int32 = 0
        ' The offset argument of Read is the position in the target array, so cntReadByte stays 0
        ' while the stream moves forward. The header is read as fields of 4, 4, 4, 4, 4, 2, 2, 4,
        ' 4, 2 and 2 bytes; the rest of a longer "fmt " chunk and any chunk before "data" are
        ' skipped, then the 4 and 4 bytes of the data chunk's header come directly before the
        ' samples.
        ms.Read(whb.sRIFF, cntReadByte, whb.sRIFF.Length)
        ms.Read(whb.RiffSize, cntReadByte, whb.RiffSize.Length)
        ms.Read(whb.sWAVE, cntReadByte, whb.sWAVE.Length)
        ms.Read(whb.sFmt, cntReadByte, whb.sFmt.Length)
        ms.Read(whb.FmtSize, cntReadByte, whb.FmtSize.Length)
        ms.Read(whb.FormatID, cntReadByte, whb.FormatID.Length)
        ms.Read(whb.Channels, cntReadByte, whb.Channels.Length)
        ms.Read(whb.SamplesPerSec, cntReadByte, whb.SamplesPerSec.Length)
        ms.Read(whb.AvgBytesPerSec, cntReadByte, whb.AvgBytesPerSec.Length)
        ms.Read(whb.BlockSize, cntReadByte, whb.BlockSize.Length)
        ms.Read(whb.BitsPerSample, cntReadByte, whb.BitsPerSample.Length)
        JalvaNex.Sound.WaveReadWrite.SeekDataChunk(ms, whb.FmtSize, whb.sData, whb.DataSize)
        ' A negative size is treated as 0, and a size larger than the bytes left after the data
        ' header is cut to what remains, so a truncated file is read up to its end.
        Dim BufferSize As Int32 = BitConverter.ToInt32(whb.DataSize, 0)
        Dim remainSize As Int64 = ms.Length - ms.Position
        If BufferSize < 0 Then BufferSize = 0
        If BufferSize > remainSize Then BufferSize = CInt(remainSize)
        ReDim whb.Data(BufferSize - 1)
        ms.Read(whb.Data, cntReadByte, BufferSize)

        ms.Close()
        ms.Dispose()

        ' The tags are decoded for the header record only; nothing here checks that they read
        ' RIFF, WAVE or fmt.
        wh.sRIFF = Encoding.UTF8.GetString(whb.sRIFF)
        wh.RiffSize = BitConverter.ToInt32(whb.RiffSize, 0)
        wh.sWAVE = Encoding.UTF8.GetString(whb.sWAVE)
        wh.sFmt = Encoding.UTF8.GetString(whb.sFmt)
        wh.FmtSize = BitConverter.ToInt32(whb.FmtSize, 0)
        wh.FormatID = BitConverter.ToInt16(whb.FormatID, 0)
        wh.Channels = BitConverter.ToInt16(whb.Channels, 0)
        wh.SamplesPerSec = BitConverter.ToInt32(whb.SamplesPerSec, 0)
        wh.AvgBytesPerSec = BitConverter.ToInt32(whb.AvgBytesPerSec, 0)
        wh.BlockSize = BitConverter.ToInt16(whb.BlockSize, 0)
        wh.BitsPerSample = BitConverter.ToInt16(whb.BitsPerSample, 0)
        wh.sData = Encoding.UTF8.GetString(whb.sData)
        wh.DataSize = BufferSize

        _WaveHeader = wh
        '--------------------------------------------- 
        'チャンネルがステレオ（2）の場合
        If wh.Channels = 2 Then
            MsgBox("ステレオ録音データはサポートしてません。モノラルのみです。", MsgBoxStyle.Critical)
            Return False
        End If

        '--------------------------------------------- 

        Dim pow As Int32        'データ数を2の冪数に補正
        Dim pow16 As Int32      'データ数を2の冪数に補正(16対応)
        Dim j As Int32 = 0
        Dim l As Int32 = 0
        ' l is the last sample index: a 16-bit file with 2000 data bytes gives l = 999, that is
        ' 1000 samples; bit depths other than 8 and 16 leave l at 0 and fill nothing below.
        Select Case wh.BitsPerSample
            Case 8 ' 8ビットPCM
                l = wh.DataSize - 1
            Case 16 ' 16ビットPCM
                l = wh.DataSize \ 2 - 1
        End Select
        ' The limit counts samples, not bytes.
        If l > 12000000 Then
            MsgBox("サポート容量を超えております。申し訳ございません。m(__)m", MsgBoxStyle.Critical)
            Return False
        End If
        '-------------------------------------
        'フーリエ変換ファイル作成

        Dim data() As Byte = Nothing    '分析データ１
        Dim data16() As Short = Nothing '分析データ16bit対応
        Dim allocSize As Integer = 0
        ' The bytes are staged in unmanaged memory so Marshal.Copy can read them back as 16-bit
        ' values for 16-bit data.
        allocSize = Marshal.SizeOf(whb.Data(0)) * whb.Data.Length
        Dim bufferP As IntPtr = Marshal.AllocHGlobal(allocSize)

        Marshal.Copy(whb.Data, 0, bufferP, whb.Data.Length)
        Select Case wh.BitsPerSample
            Case 8 ' 8ビットPCM
                ReDim data(l)
                Marshal.Copy(bufferP, data, 0, data.Length)
                ' Pads to the next power of two strictly above the length: 1000 samples gives
                ' Int(9.97) = 9 and 2^10 = 1024, while exactly 1024 samples gives 2^11 = 2048; the
                ' tail stays zero.
                pow = Int(Math.Log(data.Length, 2))
                pow = Math.Pow(2, pow + 1)

                ReDim Me._FftJit(pow - 1)
                Array.Clear(Me._FftJit, 0, Me._FftJit.Length)
                ' Array.Copy widens each unsigned byte to Short, so 8-bit samples stay in the 0 to
                ' 255 range without re-centring.
                Array.Copy(data, Me._FftJit, data.Length)
                Array.Clear(data, 0, data.Length)
                data = Nothing
            Case 16 ' 16ビットPCM
                ReDim data16(l)
                Marshal.Copy(bufferP, data16, 0, data16.Length)
                pow16 = Int(Math.Log(data16.Length, 2))
                pow16 = Math.Pow(2, pow16 + 1)

                ReDim Me._FftJit(pow16 - 1)
                Array.Clear(Me._FftJit, 0, Me._FftJit.Length)
                Array.Copy(data16, Me._FftJit, data16.Length)
                Array.Clear(data16, 0, data16.Length)
                data16 = Nothing
        End Select
        _WaveHeader = wh
        whb.Data = Nothing
        b = Nothing
        ' The unmanaged buffer is freed only after both Select branches have copied out of it.
        Marshal.FreeHGlobal(bufferP)

        GC.Collect()
        MemoryRelease.Release()
        ' Reading the file counts as the first 10 of the 200 progress units.
        Me._ProgressValue += 10
        RaiseEvent ProgressValueChanged(Me, New ProgressEventArgs(Me._ProgressValue))
        Return True
    End Function

    ''' <summary>
    ''' 音符生成１
    ''' </summary>
    ''' <param name="pTryNo">呼び出し回数/1～</param>
    ''' <remarks></remarks>
    Private Sub CreateNote(ByVal pTryNo As Short)
        ' Every note gets the fixed pitch 48 at this stage; real pitches come later from the
        ' frequency frames.
        Dim keyNoteNum As Int32 = 48   '音符の音高
        Dim beginOnNote As Int32 = -1  '音符が開始していれば、開始の際の値
        Dim durTick As Int32 = 0     '音符の長さ
        Dim noteIdx As Int32 = -1  '音符開始したとき、前回が音符の一部だった際の、前回の値
        Dim durLast As Int32 = 0     '音符開始したとき、前回が音符の一部だっとた際の、前回の長さ
        Dim onpuLen As Int32 = 0      '現在の音符の長さ
        Dim lengthOn As Boolean = False   '音符を数えている状態かどうか
        Dim onpuIdx As Int32 = 0    '音符のid
        Dim onMoveIdx As Int64 = 0     '音符が始まったときのデータIdx
        Dim crt As Int16 = 0           '音階がとれた条件

        ' Pass 1 writes _PartList using NOTE_LOW_LIMIT and pass 2 writes _PartListRt using
        ' NOTE_LOW_LIMIT2; only these two values of pTryNo are handled.
        Select Case pTryNo
            Case 1
                Me._PartList.Clear()
                crt = NOTE_LOW_LIMIT
            Case 2
                Me._PartListRt.Clear()
                crt = NOTE_LOW_LIMIT2
        End Select

        ' At 44100 Hz the base is 5512.5, which becomes 5512 when stored in Int32; at tempo 100,
        ' _Onpu16B is then 5512 * 120 / 100 = 6614.4 samples per 120 ticks.
        Me._Onpu16Base = 5512.5 * (Me._WaveHeader.SamplesPerSec / 44100)
        Me._Onpu16B = (Me._Onpu16Base * 120) / Me._Tempo

        Dim list As ListCus(Of musicalPart)
        Dim onpuLenx As Int32
        Dim onpuBeat As Int32
        Dim idx As Int64
        ' Walks the level curve once. A run of values above crt opens a note, and the note is
        ' written only when the level falls back, so a run still open at the last index produces
        ' no note.
        For idx = 0 To Me._MoveMax.Length - 1
            If Me._MoveMax(idx) > crt Then
                '基準音量以上
                If lengthOn = False Then
                    ' Converts a sample index to ticks: idx 13229 with _Onpu16B 6614.4 gives
                    ' Int(240.01) = 240.
                    beginOnNote = Int((idx / Me._Onpu16B) * 120)
                    onMoveIdx = idx
                End If
                lengthOn = True
                onpuLen += 1
            Else
                '基準音量以下
                If lengthOn = True AndAlso beginOnNote <> -1 Then 'NoteOnのタイミングがある
                    onpuLenx = idx - onMoveIdx
                    ' Runs no longer than half of _Onpu16B are dropped.
                    If onpuLenx > Me._Onpu16B / 2 Then '0.5拍以上とれている
                        ' Example: onpuLenx 10000 with _Onpu16B 6614.4 gives Int(1.51) = 1; the
                        ' remainder 3385.6 is more than 3307.2, so onpuBeat becomes 2 and durTick
                        ' becomes 240.
                        onpuBeat = Int(onpuLenx / Me._Onpu16B)  'データ数を小節数へ
                        If onpuBeat = 0 Then
                            onpuBeat = 1   '0小節のものは1小節として扱う
                        ElseIf onpuLenx Mod Me._Onpu16B > Me._Onpu16B / 2 Then
                            onpuBeat += 1 '小節の後ろ半分以上のデータがとれている場合は、小節を追加
                        End If
                        durTick = onpuBeat * 120

                        list = Nothing
                        Select Case pTryNo
                            Case 1
                                list = Me._PartList
                            Case 2
                                list = Me._PartListRt
                        End Select

                        ' If the new note starts before the previous one ends, the previous note
                        ' is shortened to end here. When that would leave it 60 ticks or less,
                        ' EditMidi keeps it and the new note is moved to start where the previous
                        ' one ends. noteIdx starts at -1, so the first note never takes this
                        ' branch.
                        If beginOnNote < noteIdx + durLast Then
                            If Me.EditMidi(onpuIdx - 1, beginOnNote, list) = -1 Then
                                beginOnNote = noteIdx + durLast
                            End If
                        End If
                        ' ByteIdx records the run's first sample index, which EditMidiOnFFT_Multi
                        ' later uses as the frame start.
                        Me.SetMidi(onMoveIdx, onpuIdx, keyNoteNum, beginOnNote, durTick, list, 100)
                        onpuIdx += 1

                        noteIdx = beginOnNote
                        durLast = durTick
                    End If
                End If
                lengthOn = False '基準音量より小さい
                onpuLen = 0
                beginOnNote = -1
            End If
        Next

        '---------------------------------------------------------------------------------
        ' ＤＥＢＵＧ 一時Midi出力
        '---------------------------------------------------------------------------------
        If DebugDataTempMidi = True Then
            Dim w As New HummingMidiWrite
            Select Case pTryNo
                Case 1
                    w.HummToMidi(GetExeAppPath() & "\~temp01.mid", Me._PartList, Me._Tempo)
                Case 2
                    w.HummToMidi(GetExeAppPath() & "\~temp02.mid", Me._PartListRt, Me._Tempo)
            End Select
            w.Close()
            w = Nothing
        End If
    End Sub

    ''' <summary>リトライ個所の音符生成</summary>
    ''' <remarks></remarks>
    Private Sub CreateNoteOnRetry()
        Dim durTick As Int32 = 0     '音符の長さ
        Dim posTick As Int32 = 0
        Dim noteIdx As Int32 = 0
        Me._PartListRtMarge.Clear()

        Dim byteIdx As Int64
        Dim durIdx As Int32
        Dim partMom As musicalPart
        Dim durList() As Int32
        Dim partRt As musicalPart
        ' For each first-pass note, collects the indexes of second-pass notes that lie wholly
        ' inside its tick span.
        For idxRt As Int16 = 0 To Me._PartList.Count - 1
            partMom = Me._PartList(idxRt)
            partRt = Nothing : durList = Nothing : durIdx = 0 : byteIdx = 0
            For idxOn As Int16 = 0 To Me._PartListRt.Count - 1
                partRt = Me._PartListRt(idxOn)
                If partMom.posTick <= partRt.posTick AndAlso partRt.posTick + partRt.durTick <= partMom.posTick + partMom.durTick Then
                    ReDim Preserve durList(durIdx)
                    durList(durIdx) = idxOn
                    durIdx += 1
                End If
            Next
            ' With no contained note, or only one, the parent is copied unchanged.
            If durList Is Nothing OrElse durList.Length = 1 Then '操作したデータがない場合
                Me.SetMidi(partMom.ByteIdx, noteIdx, partMom.noteNum, partMom.posTick, partMom.durTick, Me._PartListRtMarge, 100)
                noteIdx += 1
            Else
                If durList.Length >= 2 Then '親が2つ以上の場合
                    ' Otherwise the parent is cut at the onsets of the second and later contained
                    ' notes and keeps its pitch. A parent at 0 lasting 480, with children starting
                    ' at 120 and 300, gives segments 0 to 300 and 300 to 480. The first segment
                    ' keeps the parent's ByteIdx; later segments take their child's.
                    For idxDur As Int16 = 0 To durList.Length - 1
                        If idxDur = 0 Then
                            posTick = partMom.posTick
                            byteIdx = partMom.ByteIdx
                        Else
                            posTick = posTick + durTick
                            partRt = Me._PartListRt.Item(durList(idxDur))
                            byteIdx = partRt.ByteIdx
                        End If
                        If idxDur = durList.Length - 1 Then
                            durTick = partMom.posTick + partMom.durTick - posTick
                        Else
                            partRt = Me._PartListRt.Item(durList(idxDur + 1))
                            durTick = partRt.posTick - posTick
                        End If
                        ' noteIdx numbers the merged list from 0 upward; EditMidiOnFFT_Multi and
                        ' EditMidiOnFFT_Split match frames back to notes by this value.
                        Me.SetMidi(byteIdx, noteIdx, partMom.noteNum, posTick, durTick, Me._PartListRtMarge, 100)
                        noteIdx += 1
                    Next
                End If
            End If
        Next

        '---------------------------------------------------------------------------------
        ' ＤＥＢＵＧ 一時Midi出力
        '---------------------------------------------------------------------------------
        If DebugDataTempMidi = True Then
            Dim w3 As New HummingMidiWrite
            w3.HummToMidi(GetExeAppPath() & "\~temp03.mid", Me._PartListRtMarge, Me._Tempo)
            w3.Close()
            w3 = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Shortens the note at list position pNoteIDx so it ends at pPosTick. It relies on NoteIdx
    ''' equalling the list position, which holds because SetMidi appends pitch-48 notes in order
    ''' from 0. It returns -1 without storing anything when the new length is 60 ticks or less.
    ''' </summary>
    Private Function EditMidi(ByVal pNoteIDx As Int32, ByVal pPosTick As Int32, ByVal pPartList As ListCus(Of musicalPart)) As Int32
        Dim partSrc As musicalPart = pPartList.Item(pNoteIDx)
        If partSrc.NoteIdx <> pNoteIDx Then
            MsgBox("EditMidi pNoteIDx アンマッチ システムを終了します。")
        End If
        partSrc.durTick = pPosTick - partSrc.posTick
        If partSrc.durTick <= 60 Then
            Return -1
        Else
            pPartList.Item(pNoteIDx) = partSrc : partSrc = Nothing
            Return 0
        End If
    End Function

    ''' <summary>ノート変換メインＦＦＴ</summary>
    ''' <remarks>MoveMax処理をマルチスレッドで実行する。</remarks>
    Private Sub EditMidiOnFFT_Main()
        ' Picks the worker count from the note count: more than 10 notes use 8 workers, 3 to 10
        ' use 2, and 0 to 2 use 1.
        Me._ThreadMax = 2 '2スレッド

        If Me._PartListRtMarge.Count > 10 Then
            Me._ThreadMax = 8 '8スレッド
        ElseIf Me._PartListRtMarge.Count > 2 Then
            Me._ThreadMax = 2 '2スレッド 
        Else
            Me._ThreadMax = 1 '1スレッド
        End If

        Dim pp(Me._ThreadMax) As PListPos
        ReDim Me._FftWork(Me._ThreadMax), Me._FftDone(Me._ThreadMax)
        ReDim Me._FftList(Me._ThreadMax), Me._FftListSum(Me._ThreadMax)
        For i As Int16 = 0 To Me._ThreadMax
            Me._FftListSum(i) = New ListCus(Of fftSum)
        Next
        Me.IsError = False
        ' Each worker but the last gets Int(Count / _ThreadMax) notes and the last takes the rest.
        ' For example, 25 notes on 8 workers give 0 to 2 up to 18 to 20, and worker 8 gets 21 to
        ' 24. With no notes, the single worker gets 0 to -1 and finishes at once.
        Dim len As Int32 = Int(Me._PartListRtMarge.Count / Me._ThreadMax)
        For i As Short = 1 To Me._ThreadMax
            Me._FftList(i) = New ListCus(Of fft)
            Me._FftDone(i) = False
            pp(i).ThreadNo = i
            If i = 1 Then
                pp(i).StartIdx = 0
            Else
                pp(i).StartIdx = pp(i - 1).EndIdx + 1
            End If
            If i = Me._ThreadMax Then
                pp(i).EndIdx = Me._PartListRtMarge.Count - 1
            Else
                pp(i).EndIdx = pp(i).StartIdx + len - 1
            End If
            Me._FftWork(i) = New Threading.WaitCallback(AddressOf Me.EditMidiOnFFT_Multi)
            ' pp(i) is a structure, so boxing it for the queue gives each worker its own copy of
            ' its range.
            Threading.ThreadPool.UnsafeQueueUserWorkItem(Me._FftWork(i), pp(i))
        Next

        'スレッド終了を監視するタイマー
        Dim tmCallback As New Threading.TimerCallback(AddressOf Me.TimerThreadStateControl)
        ' Fires at once and then every 200 ms until TimerThreadStateControl disposes it.
        Me._Timer = New Threading.Timer(tmCallback, Nothing, 0, 200)
    End Sub

    ''' <summary>
    ''' Runs on a pool thread for one index range. For each note it frames the samples around the
    ''' onset, trying up to three start positions until a frame above the START_NOTE_NAME pitch
    ''' appears, then adds that note's share of the progress.
    ''' </summary>
    Private Sub EditMidiOnFFT_Multi(ByVal o As Object)
        Dim p As PListPos = CType(o, PListPos)
        Me._Onpu16Base = 5512.5 * (Me._WaveHeader.SamplesPerSec / 44100)
        ' Unlike CreateNote, this truncates _Onpu16B: 6614.4 becomes 6614, so qLen is 3307 at
        ' 44100 Hz and tempo 100.
        Me._Onpu16B = Int((Me._Onpu16Base * 120) / Me._Tempo)

        '数に奇数が来た場合、切り捨て
        Dim qLen As Int32 = Int(Me._Onpu16B / 2)

        Dim len As Int32        'スタートエンド間の長さ
        '----------------------------------
        ' --- 音階をつくる
        '----------------------------------
        Dim part As musicalPart
        Me._FftList(p.ThreadNo).Clear()
        Dim double_1Pro As Double   '音符を1%としたときの値

        For idx As Int32 = p.StartIdx To p.EndIdx
            part = Me._PartListRtMarge(idx)
            Dim crtHz As Boolean = False
            Dim tryNo As Int16 = 0
            Do
                '------------------
                ' 開始値の再設定
                '------------------
                Dim pos As New LoopPos
                pos.ThreadNo = p.ThreadNo
                pos.NoteIdx = part.NoteIdx
                ' Try 0 starts half of _Onpu16B before the onset (clamped at 0), try 1 starts at
                ' the onset, and try 2 starts a quarter of _Onpu16B after it.
                Select Case tryNo
                    Case 0
                        'default
                        pos.StartPos = part.ByteIdx - qLen : If pos.StartPos < 0 Then pos.StartPos = 0
                    Case 1
                        'start 指定
                        pos.StartPos = part.ByteIdx
                    Case 2
                        '半拍スタート
                        pos.StartPos = part.ByteIdx + qLen / 2
                End Select

                len = GetQuantize(part.durTick, 120)
                ' A durTick of 240 keeps len at 240, so EndPos is StartPos + 2 * 6614 - 3307 =
                ' StartPos + 9921, giving frames at offsets 0, 3307, 6614 and 9921.
                pos.EndPos = pos.StartPos + Int(len / 120 * Me._Onpu16B) - qLen
                pos.iStep = qLen
                pos.TryNo = tryNo

                ' A quantized length over 32767 sets IsError and leaves this worker's _FftDone
                ' False; the timer then sees IsError and ends the conversion.
                If len > 32767 Then
                    MsgBox("音を検知できませんでした。録音ボリュームを上げてみて下さい。", MsgBoxStyle.Critical)
                    Me.IsError = True
                    Exit Sub
                End If

                ' The write back into the shared list touches only this worker's own index range.
                part.QuantDur = len
                Me._PartListRtMarge(idx) = part
                ' The list is cleared only once per worker, so frames from failed tries stay in
                ' _FftList and later steps include them.
                Me.AnalysisFFT(pos)

                Dim ff As fft
                For Each ff In Me._FftList(p.ThreadNo)
                    ' Only the current note's frames count, so each note retries until it has a
                    ' frame above C2 of its own.
                    If ff.NoteIdx = part.NoteIdx AndAlso ff.hz > mi.scale(mi.IndexFromMnemonic(START_NOTE_NAME)) Then
                        crtHz = True
                        If tryNo = 1 Then Debug.Print("リトライ 1回目でHz取得 -- " & part.NoteIdx)
                        If tryNo = 2 Then Debug.Print("リトライ 2回目でHz取得 -- " & part.NoteIdx)
                        Exit For
                    End If
                Next
                If crtHz = False AndAlso tryNo = 2 Then Exit Do
                tryNo += 1
            Loop While crtHz = False

            ' Adds 100 / Count per note, so all workers together add 100 units; with 4 notes each
            ' one adds 25.
            double_1Pro = (1 / Me._PartListRtMarge.Count * 100)
            Me._ProgressValue += double_1Pro
            RaiseEvent ProgressValueChanged(Me, New ProgressEventArgs(Me._ProgressValue))
        Next
        '----------------------------------

        Me._FftDone(p.ThreadNo) = True
        Debug.Print(Now & " -- EditMidiOnFFT_Multi end : ThreadNo=" & p.ThreadNo)
    End Sub

    ''' <summary>
    ''' Maps average frame power linearly to a MIDI velocity clamped to 0 to 127: power -40 gives
    ''' 90, -30 gives 110, and -100 gives -30, which is clamped to 0.
    ''' </summary>
    Private Function GetVelocity(ByVal pPower As Double) As Short
        Dim v As Short = Int(pPower * 2 + 170)
        If v > 127 Then v = 127 Else If v < 0 Then v = 0
        Return v
    End Function

    ''' <summary>Quantize処理</summary>
    ''' <param name="pDur"></param>
    ''' <param name="pLowDur">最低音符長さ</param>
    ''' <returns></returns>
    ''' <remarks>最低の長さを、pLowDur として強制的に根元へ治す。例）48=120</remarks>
    Private Function GetQuantize(ByVal pDur As Int32, Optional ByVal pLowDur As Short = 120) As Int32
        ' Rounds to the nearest multiple of pLowDur, with a floor of one unit and exact halves
        ' rounding down. With 120: 60 becomes 120, 170 becomes 120, 180 becomes 120 and 200
        ' becomes 240.
        Dim dur As Int32 = pDur
        If dur < pLowDur Then
            dur = pLowDur
        ElseIf dur Mod pLowDur > (pLowDur / 2) Then
            dur = (Int(dur / pLowDur) + 1) * pLowDur
        Else
            dur = Int(dur / pLowDur) * pLowDur
        End If
        Return dur
    End Function

    Private Sub EditMidiOnFFT_Sum(ByVal pThreadNo As Short)
        ' Sorting by Bidx puts the thread's frames in sample order, which decides whose logIdx
        ' becomes AddIdx for each pitch name.
        Me._FftList(pThreadNo).SortCus("Bidx", eSortType.Asc)

        For Each ff As fft In Me._FftList(pThreadNo)
            Dim idx As Int32 = mi.GetScaleIndex(ff.hz)
            Dim realKey As String = mi.Mnemonic(idx)

            Dim crt As Boolean = False
            ' Both bit depths use the same -100 cut, which also excludes the placeholder frames
            ' that AnalysisFFT adds with power -100.
            If _WaveHeader.BitsPerSample = 16 Then
                If ff.power > -100 Then crt = True
            ElseIf _WaveHeader.BitsPerSample = 8 Then
                If ff.power > -100 Then crt = True
            End If
            If crt = True AndAlso realKey <> START_NOTE_NAME Then    '最低レベル以上であれば

                '補正キー
                Dim realKeyH As String = ""
                If Me._HoseiKeyC = True Then
                    realKeyH = Me.GetHoseiKey(realKey, ff.hz, idx)
                Else
                    realKeyH = realKey
                End If
                ' Transposition goes through the MIDI index and back to a name, so totals are
                ' grouped by the transposed name.
                Dim idxSft As Int16 = mi.MidiIndex(realKeyH) + Me._TransPosi 'キーを移動
                realKeyH = mi.MnemonicFromMidiIdx(idxSft)

                'fftを集計する
                Dim idxFlist As Int32 = Me.ExistFftListSum(ff.ThreadNo, ff.NoteIdx, realKeyH)
                Dim fftS As fftSum
                If idxFlist = -1 Then
                    fftS.ThreadNo = ff.ThreadNo
                    fftS.NoteIdx = ff.NoteIdx
                    fftS.AddIdx = ff.logIdx
                    fftS.NoteName = realKeyH
                    fftS.Power = ff.power
                    fftS.evpa = ff.evpa
                    fftS.NoteCnt = 1
                    Me._FftListSum(pThreadNo).Add(fftS)
                Else
                    fftS = Me._FftListSum(pThreadNo).Item(idxFlist)
                    fftS.evpa = fftS.evpa + ff.evpa
                    fftS.Power = fftS.Power + ff.power
                    fftS.NoteCnt = fftS.NoteCnt + 1
                    Me._FftListSum(pThreadNo).Item(idxFlist) = fftS
                End If
            Else
                '音無し
            End If
        Next
    End Sub

    ''' <summary>
    ''' Runs once on the timer thread after all sums exist. For each merged note, it turns the pitch
    ''' names found in its frames into consecutive segments whose lengths follow their frame counts.
    ''' </summary>
    Private Sub EditMidiOnFFT_Split()
        Debug.Print(Now & "-- EditMidiOnFFT_Split start")
        Me._PartListSp.Clear()
        ' Slot 0 is emptied before being refilled with every thread's sums, so the merged list
        ' holds each total once.
        Me._FftListSum(0).Clear()
        For idx As Int16 = 1 To Me._ThreadMax
            Me._FftListSum(0).AddRange(Me._FftListSum(idx))
        Next
        Dim p As musicalPart
        Dim bidx As Int32
        Dim noteIdx As Int32
        For idxOn As Int16 = 0 To Me._PartListRtMarge.Count - 1
            p = Me._PartListRtMarge(idxOn)

            Me._FftListSumSel.Clear()
            For idxSum As Int16 = 0 To Me._FftListSum(0).Count - 1
                Dim fftS As fftSum = Me._FftListSum(0).Item(idxSum)
                If p.NoteIdx = fftS.NoteIdx Then Me._FftListSumSel.Add(fftS)
            Next

            Dim noteSumCnt As Int16 = 0
            Dim fftS3 As fftSum
            For idxSum As Int16 = 0 To Me._FftListSumSel.Count - 1
                fftS3 = Me._FftListSumSel(idxSum)
                ' All candidates of one note come from one worker, so this order is in effect by
                ' AddIdx, the first frame in which each name appeared.
                fftS3.SortKey = fftS3.ThreadNo * 100000 + fftS3.NoteIdx * 10000 + fftS3.AddIdx
                Me._FftListSumSel(idxSum) = fftS3
                noteSumCnt += fftS3.NoteCnt
            Next
            Me._FftListSumSel.SortCus("SortKey", eSortType.Asc)

            Dim lastIdx As Int16 = -1
            Dim fftS2 As fftSum
            Dim chkDurTick As Int32
            Dim velocity As Int16 = 0
            ' Repeatedly removes the first candidate whose share of durTick is under 30 ticks,
            ' then recomputes the shares from the smaller total. With durTick 240 and counts 1 and
            ' 9, Int(240 * 1 / 10) = 24, so the first is removed and the second gets all 240; with
            ' counts 1 and 7, the first keeps Int(240 / 8) = 30.
            Do
                For idxSum As Int16 = 0 To Me._FftListSumSel.Count - 1
                    fftS2 = Me._FftListSumSel(idxSum)
                    chkDurTick = Int(p.durTick * (fftS2.NoteCnt / noteSumCnt))
                    If chkDurTick < 30 Then
                        lastIdx = idxSum
                        noteSumCnt -= fftS2.NoteCnt
                        Exit For
                    End If
                Next
                If lastIdx <> -1 Then
                    Me._FftListSumSel.RemoveAt(lastIdx)
                    lastIdx = -1
                Else
                    Exit Do
                End If
            Loop While True
            Dim fftS4 As fftSum
            Dim durSum As Int32
            ' Segments follow each other from the note's posTick. Each length is truncated, so
            ' counts 3 and 4 over 240 ticks give 102 and 137 and end one tick early.
            For idxSum As Int16 = 0 To Me._FftListSumSel.Count - 1
                fftS4 = Me._FftListSumSel(idxSum)
                noteIdx = mi.MidiIndex(fftS4.NoteName)
                If idxSum = 0 Then
                    bidx = p.posTick
                Else
                    bidx = bidx + durSum
                End If
                durSum = Int(p.durTick * (fftS4.NoteCnt / noteSumCnt))
                velocity = Me.GetVelocity(fftS4.Power / fftS4.NoteCnt)
                Dim e As Double = fftS4.evpa / fftS4.NoteCnt
                ' Only segments with an average evpa below PowerLimit and a MIDI index in
                ' [MiniMidiNum, MaxiMidiNum) go to the MIDI list. Every segment goes to
                ' _PartListAll so CreateMidiFromCollection can filter again later, though SetMidi
                ' still drops indexes of 24 or less from both.
                If e < PowerLimit AndAlso noteIdx >= MiniMidiNum AndAlso noteIdx < MaxiMidiNum Then
                    Me.SetMidi(p.ByteIdx, p.NoteIdx, noteIdx, bidx, durSum, Me._PartListSp, velocity, e)
                End If
                Me.SetMidi(p.ByteIdx, p.NoteIdx, noteIdx, bidx, durSum, Me._PartListAll, velocity, e)
            Next
        Next
        ' Saves _PartListAll to ListPart.obj before the MIDI file is written.
        Me.ListPartToCollection()

        If DebugDataTextOut_Summary = True Then
            Me._fsb.Append(New IO.FileInfo(Me._PathWave).Name & vbNewLine)

            'FFT結果のメモ用
            For idx As Int16 = 1 To Me._FftList.Length - 1
                Me._FftList(idx).SortCus("SortKey", eSortType.Asc)
                Dim f As fft
                For Each f In Me._FftList(idx)
                    Me._fsb.Append(f.ThreadNo & "-" & f.NoteIdx.ToString("000") & "-" & f.logIdx.ToString("000") & vbTab & vbTab & f.hz.ToString("#0.0") & vbTab & f.RealKey & vbTab & vbTab & f.power.ToString("#0.0") & vbTab & f.TryNo & vbTab & f.evpa.ToString("#0.0") & vbNewLine)
                Next
            Next
            IO.File.WriteAllText(GetExeAppPath() & "\FftList.txt", Me._fsb.ToString())
        End If

        ' The MIDI file is written before the progress value is set to its maximum, so CreateMidi
        ' returns only after the file exists.
        Dim w2 As New HummingMidiWrite
        w2.HummToMidi(Me.PathTempMidi, Me._PartListSp, Me._Tempo)
        w2.Close()
        w2 = Nothing

        '==================================================         
        'プログレスを返す。
        RaiseEvent ProgressValueChanged(Me, New ProgressEventArgs(Me._ProgressValue))
        'プログレスをMaxにする----------------------------------
        Me._ProgressValue = Me._ProgressMaximum
        Debug.Print(Now & ":完了しました...")
    End Sub

    ''' <summary>内容確認用のコレクションオブジェクトにリストパートを院幻コレクションへ格納する。</summary>
    ''' <remarks></remarks>
    Public Sub ListPartToCollection()
        ' Copies every field of each unfiltered segment into a serializable collection and writes
        ' it to ListPart.obj in the application folder, replacing any earlier file.
        Dim lpc As New ListPartCollection.CollectionClass.ListPartCollection
        Dim lp As musicalPart
        For idx As Int16 = 0 To Me._PartListAll.Count - 1
            lp = Me._PartListAll(idx)
            Dim lc As New ListPartCollection.CollectionClass.ListPart
            With lc
                .AttrVal = lp.AttrVal
                .ByteIdx = lp.ByteIdx
                .Control = lp.Control
                .durTick = lp.durTick
                .evpa = lp.evpa
                .KeyTick = lp.KeyTick
                .lyric = lp.lyric
                .NoteIdx = lp.NoteIdx
                .noteNum = lp.noteNum
                .PartPosTick = lp.PartPosTick
                .posTick = lp.posTick
                .QuantDur = lp.QuantDur
                .SortKey = lp.SortKey
                .velocity = lp.velocity
            End With
            lpc.Add(lc)
        Next

        Dim s As New JalvaNex.Serial.Serialize
        s.Serialize(lpc, GetExeAppPath() & "\ListPart.obj", Nothing)
        lpc = Nothing : s = Nothing
    End Sub

    ''' <summary>コレクションオブジェクトをﾘｽﾄパートへ変換し、Midiファイルを作成する。</summary>
    ''' <remarks></remarks>
    Public Sub CreateMidiFromCollection()
        ' Reads ListPart.obj back, applies the same evpa and MIDI index filter as
        ' EditMidiOnFFT_Split using the current property values, and writes the result to
        ' PathTempMidi, replacing _PartList. A conversion must have saved the file first.
        Dim lpc As New ListPartCollection.CollectionClass.ListPartCollection
        Dim s As New JalvaNex.Serial.Serialize
        ' The empty collection created above is replaced by the deserialized one.
        lpc = s.DeSerialize(Of ListPartCollection.CollectionClass.ListPartCollection)(GetExeAppPath() & "\ListPart.obj")
        Me._PartList.Clear()
        For idx As Int16 = 0 To lpc.Count - 1
            Dim lc As ListPartCollection.CollectionClass.ListPart = lpc.Item(idx)
            Dim lp As New musicalPart
            With lc
                lp.AttrVal = .AttrVal
                lp.ByteIdx = .ByteIdx
                lp.Control = .Control
                lp.durTick = .durTick
                lp.evpa = .evpa
                lp.KeyTick = .KeyTick
                lp.lyric = .lyric
                lp.NoteIdx = .NoteIdx
                lp.noteNum = .noteNum
                lp.PartPosTick = .PartPosTick
                lp.posTick = .posTick
                lp.QuantDur = .QuantDur
                lp.SortKey = .SortKey
                lp.velocity = .velocity
            End With
            If lp.evpa < Me.PowerLimit AndAlso lp.noteNum >= Me.MiniMidiNum AndAlso lp.noteNum < Me.MaxiMidiNum Then

                Me._PartList.Add(lp)
            End If
        Next
        Dim w2 As New HummingMidiWrite
        w2.HummToMidi(Me.PathTempMidi, Me._PartList, Me._Tempo)
        s = Nothing : w2 = Nothing : lpc = Nothing
    End Sub

    ''' <summary>
    ''' Appends to _PartListSp with the same 24-or-below cut that SetMidi applies.
    ''' </summary>
    Private Sub SetMidiSpAdd(ByVal p As musicalPart)
        If p.noteNum <= 24 Then Exit Sub
        Me._PartListSp.Add(p)
    End Sub

    ''' <summary>
    ''' Returns the list position of the total for this note and name in the thread's sum list, or
    ''' -1 when there is none yet; the search is linear.
    ''' </summary>
    Private Function ExistFftListSum(ByVal pThreadNo As Int16, ByVal pNoteIdx As Int32, ByVal pNoteName As String) As Int32
        Dim ff As fftSum
        For idx As Int16 = 0 To Me._FftListSum(pThreadNo).Count - 1
            ff = Me._FftListSum(pThreadNo).Item(idx)
            If ff.NoteIdx = pNoteIdx AndAlso ff.NoteName = pNoteName Then
                Return idx
            End If
        Next
        Return -1
    End Function

    ''' <summary>ＦＦＴスレッドの実行状態を確認する。</summary>
    ''' <remarks></remarks>
    Private Sub TimerThreadStateControl()
        ' Relaxed delegate conversion lets this parameterless method serve as a TimerCallback.
        ' _Timer is set to Nothing before the long steps run, so a tick that fires after that
        ' returns here.
        If Me._Timer Is Nothing Then Exit Sub

        Dim chkCount As Int16 = 0
        ' Counts finished workers and releases their callbacks.
        For idx As Int16 = 1 To Me._ThreadMax
            If Me._FftDone(idx) = True Then
                chkCount += 1
                Me._FftWork(idx) = Nothing
            End If
        Next
        'エラーが発生している場合
        If Me.IsError = True Then
            'タイマーのDispose
            Me._Timer.Dispose()
            Me._Timer = Nothing
            Me._EvpaMulti.Close() : Me._EvpaMulti = Nothing
            ' On error, progress jumps to its maximum, which ends the wait in CreateMidi without
            ' writing any output.
            chkCount = 0

            'プログレス断念-----------------------------------
            Me._ProgressValue = Me._ProgressMaximum

        ElseIf chkCount = Me._ThreadMax Then
            chkCount = 0
            Me._Timer.Dispose()
            Me._Timer = Nothing
            Debug.Print(Now & "TimerThreadStateControl..")

            ' EditMidiOnFFT_EVPA must run before the sums, because EditMidiOnFFT_Sum adds up the
            ' evpa values it sets.
            Me._EvpaMulti.Close() : Me._EvpaMulti = Nothing
            Me.EditMidiOnFFT_EVPA()

            'キーの分解処理
            For idx As Int16 = 1 To Me._ThreadMax
                Me.EditMidiOnFFT_Sum(idx)
            Next

            'リズムの分解処理
            Me.EditMidiOnFFT_Split()
        End If
    End Sub

    ''' <summary>ＥＶＰＡを取得　分散値より変動が大きいほどＥＶＰＡは小さい</summary>
    ''' <remarks>
    ''' １．基本 EditMidiOnFFT_Multi : Private Sub EditMidiOnFFT_Multi(ByVal o As Object)
    ''' ２．null EditMidiOnFFT_Sum : Private Sub EditMidiOnFFT_Sum(ByVal pThreadNo As short)
    ''' ３．ソート処理 TimerThreadStateControl : Private Sub TimerThreadStateControl()
    ''' ３．１．EVPA処理 EditMidiOnFFT_EVPA : private Sub EditMidiOnFFT_EVPA()
    ''' ４．リズム処理 EditMidiOnFFT_Split() : private Sub EditMidiOnFFT_Split() + ListPartToCollection
    ''' ５．キー処理 Form_Midi.vb
    ''' </remarks>
    Public Sub EditMidiOnFFT_EVPA()
        ' Scores each frame above -100 by how far its power lies from the mean of all such frames,
        ' in units of their standard deviation times 100. Powers -40 and -60 give mean -50,
        ' deviation 10 and an evpa of 100 for both.
        Dim avg As Double = 0.0
        Dim cnt As Int32 = 0
        For i As Int16 = 1 To Me._ThreadMax
            For Each ff As fft In Me._FftList(i)
                If ff.power > -100 Then avg += ff.power : cnt += 1
            Next
        Next
        avg = avg / cnt

        Dim diff As Double = 0.0
        For i As Int16 = 1 To Me._ThreadMax
            For idxF As Int32 = 0 To Me._FftList(i).Count - 1
                Dim f As fft = Me._FftList(i).Item(idxF)
                If f.power > -100 Then
                    f.diff = Math.Abs(f.power - avg)
                    diff += f.diff ^ 2 '〇乗
                    Me._FftList(i).Item(idxF) = f
                End If
            Next
        Next
        diff = diff / cnt
        diff = Math.Sqrt(diff)

        For i As Int16 = 1 To Me._ThreadMax
            For idxF As Int32 = 0 To Me._FftList(i).Count - 1
                Dim f As fft = Me._FftList(i).Item(idxF)
                If f.power > -100 Then
                    ' Frames at or below -100 keep the evpa they were created with.
                    f.evpa = f.diff / diff * 100
                    Me._FftList(i).Item(idxF) = f
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Analyses frames of BUF_SIZE samples from _FftJit for one note's range and appends one fft
    ''' entry per frame to the calling worker's own list only.
    ''' </summary>
    Private Sub AnalysisFFT(ByVal o As Object, Optional ByRef pOnNoteStartByte As Int32 = -1)
        Dim fftL As fft
        Dim p As LoopPos = CType(o, LoopPos)
        Dim wv As New WaveFFTrans.WaveFFT(Me._WaveHeader.SamplesPerSec, FFT_SIZE)
        Dim cnt As Int32 = 0
        Dim buf() As Short = New Short(BUF_SIZE - 1) {}
        Dim hz As Double
        Dim pow As Double
        Dim idx As Int32 = 0
        Dim realKey As String = ""
        wv.DebugDataTextOut_Detail = DebugDataTextOut_Detail
        For i As Long = p.StartPos To p.EndPos Step p.iStep

            Dim size As Int32 = BUF_SIZE

            ' When fewer than BUF_SIZE samples remain after i, a placeholder with hz 0 and power
            ' -100 is added and the range ends; later steps skip it through the -100 cut.
            If Me._FftJit.Length - 1 - i < BUF_SIZE Then
                Debug.Print("AnalysisFFT: 最終Step BUF_SIZE 不足 NoteIdx={0}", p.NoteIdx)
                idx = mi.GetScaleIndex(0)
                realKey = mi.Mnemonic(idx)
                fftL.NoteIdx = p.NoteIdx
                fftL.Bidx = i
                fftL.hz = 0
                fftL.power = -100
                fftL.len = 0
                fftL.ThreadNo = p.ThreadNo
                fftL.logIdx = cnt
                fftL.RealKey = realKey
                Me._FftList(p.ThreadNo).Add(fftL)
                Exit For
            End If
            '------------------------

            Array.Copy(Me._FftJit, i, buf, 0, size)
            hz = wv.GetFrequency(buf, buf, p.ThreadNo, p.NoteIdx, cnt)
            pow = wv.GetMaxPower()

            idx = mi.GetScaleIndex(hz)
            realKey = mi.Mnemonic(idx)
            fftL.ThreadNo = p.ThreadNo
            fftL.NoteIdx = p.NoteIdx
            fftL.logIdx = cnt
            fftL.Bidx = i
            fftL.hz = hz
            fftL.power = pow
            ' The last frame's len is the leftover distance to EndPos. In the 9921-sample example
            ' with step 3307, the fourth frame has cnt 3 and len 0; every other frame has len
            ' 3307.
            If cnt = Int((p.EndPos - p.StartPos) / p.iStep) Then
                fftL.len = p.EndPos - (p.StartPos + p.iStep * cnt)
            Else
                fftL.len = p.iStep
            End If
            fftL.RealKey = realKey
            fftL.SortKey = fftL.ThreadNo * 100000 + fftL.NoteIdx * 10000 + fftL.logIdx
            fftL.TryNo = p.TryNo
            Me._FftList(p.ThreadNo).Add(fftL)

            If size <> BUF_SIZE Then i += size
            cnt += 1
        Next
        wv = Nothing
        buf = Nothing
    End Sub

    Private Sub SetMidi(ByVal pByteIdx As Long, _
                        ByVal pNoteIdx As Int32, _
                        ByVal pKeyNo As Int32, _
                        ByVal pPosTick As Int32, _
                        ByVal pDurTick As Int32, _
                        ByVal pList As ListCus(Of musicalPart), _
                        Optional ByVal pVelocity As Int32 = 100, _
                        Optional ByVal pEvpa As Double = 0)
        Dim e As New Info.EnumMemberInfo

        ' Keys of 24 or less are dropped before anything is built.
        If pKeyNo <= 24 Then Exit Sub
        Dim p As musicalPart
        p.ByteIdx = pByteIdx
        p.NoteIdx = pNoteIdx
        p.Control = "NOTEON"
        ' Every note is offset by 1920 ticks through PartPosTick, so KeyTick = 1920 + posTick:
        ' posTick 240 gives KeyTick 2160 and a SortKey of 2160000 plus the eCC value of NOTEON.
        p.PartPosTick = 1920
        p.posTick = pPosTick
        p.durTick = pDurTick
        p.noteNum = pKeyNo
        p.velocity = pVelocity
        If DebugDataMidiLyric = True Then
            p.lyric = pNoteIdx & " - " & pEvpa
        Else
            p.lyric = ""
        End If
        p.evpa = pEvpa
        p.KeyTick = p.PartPosTick + p.posTick
        p.SortKey = p.KeyTick * 1000 + e.GetEnumValue(Of eCC)(p.Control)
        pList.Add(p)
        e = Nothing
        p = Nothing
    End Sub

    Private Function GetHoseiKey(ByVal pRealKey As String, ByVal pHz As Double, ByVal pHzIdx As Int32) As String
        ' Replaces a sharp name by walking the index downward while pHz is below mi.Hz(idx) and
        ' upward otherwise, returning the first name without '#'. D1# becomes @@, and names
        ' without '#' come back unchanged. If a bound is reached, the walk stops before reading
        ' that name, so the result is the last name read, or an empty string if the first step
        ' hits the bound.
        Dim idx As Int32 = pHzIdx
        GetHoseiKey = ""
        If pRealKey = "D1#" Then Return "@@"
        If pRealKey.IndexOf("#") > 0 Then
            '階段を検索
            Do
                If pHz < mi.Hz(idx) Then
                    idx -= 1
                    If idx <= 0 Then
                        idx = 0
                        Exit Do
                    End If
                Else
                    idx += 1
                    If idx >= mi._mnemonic.Length - 1 Then
                        idx = mi._mnemonic.Length - 1
                        Exit Do
                    End If
                End If
                GetHoseiKey = mi.Mnemonic(idx)
                If GetHoseiKey.IndexOf("#") = -1 Then
                    Exit Do
                End If
            Loop While True
        Else
            Return pRealKey
        End If
    End Function

    Private Sub DebugPrint(ByVal wh As WaveHeader)
        ' Writes each decoded header field to the debug output, one line per field.
        Debug.Print("sRIFF={0}", wh.sRIFF)
        Debug.Print("RiffSize={0}", wh.RiffSize)
        Debug.Print("sWAVE={0}", wh.sWAVE)
        Debug.Print("sFmt={0}", wh.sFmt)
        Debug.Print("FmtSize={0}", wh.FmtSize)
        Debug.Print("FormatID={0}", wh.FormatID)
        Debug.Print("Channels={0}", wh.Channels)
        Debug.Print("SamplesPerSec={0}", wh.SamplesPerSec)
        Debug.Print("AvgBytesPerSec={0}", wh.AvgBytesPerSec)
        Debug.Print("BlockSize={0}", wh.BlockSize)
        Debug.Print("BitsPerSample={0}", wh.BitsPerSample)
        Debug.Print("sData={0}", wh.sData)
        Debug.Print("DataSize={0}", wh.DataSize)
    End Sub

#Region "プログレスイベント"
    ''' <summary>プログレスイベントハンドラ</summary>
    Public Class ProgressEventArgs
        Inherits EventArgs
        ''' <summary>
        ''' Value is Int16, so the Double progress total is rounded on the way in. Maximum defaults
        ''' to 120 and the raising code never sets it, while the converter's own maximum is 200.
        ''' </summary>
        Private _Value As Int16
        Private _Maximum As Int16 = 120

        Sub New(ByVal pValue As Int32)
            Me._Value = pValue
        End Sub

        ''' <summary>現在の処理バーの値</summary>
        Public Property Value() As Int16
            Get
                Return _Value
            End Get
            Set(ByVal Value As Int16)
                _Value = Value
            End Set
        End Property

        ''' <summary>処理バーのMax総数</summary>
        Public Property Maximum() As Int16
            Get
                Return _Maximum
            End Get
            Set(ByVal Value As Int16)
                _Maximum = Value
            End Set
        End Property
    End Class
#End Region
End Class
