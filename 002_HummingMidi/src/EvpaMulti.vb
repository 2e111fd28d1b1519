''' <summary>
''' 波形の EVPA と音量包絡線 (MoveMax) をワーカースレッドで求める。
''' EVPA は WaveFFT.GetEVPA と同じ尺度 (平均からの距離を、その距離の二乗平均平方根に対する % で表す)
''' で、平均は最低音 (START_NOTE_NAME) の 1 周期分の区間ごとに取る。区間ごとに直流分が除かれるので、
''' 8 ビット PCM の無音 (128) と末尾の 0 埋めも音量 0 になる。MoveMax は各サンプルの区間の EVPA の最大値。
''' </summary>
Public Class EvpaMulti

    ''' <summary>
    ''' These events are raised on the worker and Parallel.For pool threads, not on the caller's
    ''' thread, so a form handler has to marshal to the UI thread before touching controls.
    ''' </summary>
    Public Event EVPADone(ByVal pThreadNo As Short)
    Public Event MoveDone(ByVal pThreadNo As Short)
    Public Event MultiDone(ByVal pEvpa() As Double, ByVal pMoveMax() As Double)

    Private _Samples() As Short
    Private _Evpa() As Double
    Private _MoveMax() As Double
    Private _BlockMean() As Double
    ''' <summary>
    ''' Samples per block: one period of the lowest note at the wave's sample rate. For example,
    ''' 11025 samples per second over 110 Hz gives CInt(100.2) = 100.
    ''' </summary>
    Private _Window As Integer
    Private _ThreadCount As Integer

    Public Sub New(ByVal pSamples() As Short)
        Me._Samples = pSamples
    End Sub

    ''' <summary>
    ''' すぐに戻る。pThreadCount 本のスレッドがそれぞれ EVPADone と MoveDone を 1 回ずつ、最後に MultiDone を 1 回起こす。
    ''' </summary>
    Public Sub EvpaRunMain(ByVal pThreadCount As Integer)
        Me._ThreadCount = pThreadCount
        ' Math.Max keeps the window at 1 or more, so the block arithmetic below never divides by
        ' zero.
        Me._Window = Math.Max(1, CInt(HummingMidi._WaveHeader.SamplesPerSec / mi.Hz(mi.IndexFromMnemonic(START_NOTE_NAME))))
        ReDim Me._Evpa(Me._Samples.Length - 1), Me._MoveMax(Me._Samples.Length - 1)
        ' The upper bound is the ceiling of samples over window. With 250 samples and a window of
        ' 100, 249 \ 100 = 2 gives blocks 0 to 2, and the last block has only 50 samples.
        ReDim Me._BlockMean((Me._Samples.Length - 1) \ Me._Window)
        ' The work runs on its own background thread so this method returns at once and the thread
        ' does not keep the process alive.
        Dim lThread As New Threading.Thread(AddressOf Me.RunMain)
        lThread.IsBackground = True
        lThread.Start()
    End Sub

    Private Sub RunMain()
        ' Slots 1 to ThreadCount each belong to one thread, so no lock is needed; slot 0 stays 0
        ' and does not change the Sum.
        Dim lSquare(Me._ThreadCount) As Double
        ' Every block mean and squared deviation must be finished before the RMS, which divides
        ' the total of all threads by the sample count.
        Parallel.For(1, Me._ThreadCount + 1, Sub(pThreadNo) lSquare(pThreadNo) = Me.SetBlockMean(pThreadNo))
        Dim lRms As Double = Math.Sqrt(lSquare.Sum / Me._Samples.Length)
        ' A thread's SetMoveMax reads only the EVPA of its own blocks, so it follows SetEvpa in
        ' the same thread without waiting for the others.
        Parallel.For(1, Me._ThreadCount + 1, Sub(pThreadNo)
                                                 Me.SetEvpa(pThreadNo, lRms)
                                                 RaiseEvent EVPADone(CShort(pThreadNo))
                                                 Me.SetMoveMax(pThreadNo)
                                                 RaiseEvent MoveDone(CShort(pThreadNo))
                                             End Sub)
        RaiseEvent MultiDone(Me._Evpa, Me._MoveMax)
    End Sub

    ''' <summary>スレッド pThreadNo (1～) が受け持つ区間の範囲。</summary>
    Private Sub GetBlockRange(ByVal pThreadNo As Integer, ByRef pFirst As Integer, ByRef pLast As Integer)
        ' The blocks are split evenly and without overlap. For 10 blocks and 3 threads, thread 1
        ' gets 0 to 2, thread 2 gets 3 to 5 and thread 3 gets 6 to 9. With more threads than
        ' blocks, some ranges are empty (First > Last) and their loops do nothing.
        Dim lCount As Integer = Me._BlockMean.Length
        pFirst = CInt(Math.Floor(lCount * (pThreadNo - 1) / Me._ThreadCount))
        pLast = CInt(Math.Floor(lCount * pThreadNo / Me._ThreadCount)) - 1
    End Sub

    ''' <summary>区間の平均を求め、区間平均からの距離の二乗和を返す。</summary>
    Private Function SetBlockMean(ByVal pThreadNo As Integer) As Double
        Dim lFirst, lLast As Integer
        Me.GetBlockRange(pThreadNo, lFirst, lLast)
        Dim lSquare As Double = 0
        For lBlock As Integer = lFirst To lLast
            Dim lStart As Integer = lBlock * Me._Window
            ' Math.Min shortens the last block to end at the last sample.
            Dim lEnd As Integer = Math.Min(lStart + Me._Window, Me._Samples.Length) - 1
            Dim lSum As Double = 0
            For i As Integer = lStart To lEnd
                lSum += Me._Samples(i)
            Next
            Me._BlockMean(lBlock) = lSum / (lEnd - lStart + 1)
            For i As Integer = lStart To lEnd
                lSquare += (Me._Samples(i) - Me._BlockMean(lBlock)) ^ 2
            Next
        Next
        Return lSquare
    End Function

    Private Sub SetEvpa(ByVal pThreadNo As Integer, ByVal pRms As Double)
        Dim lFirst, lLast As Integer
        Me.GetBlockRange(pThreadNo, lFirst, lLast)
        For i As Integer = lFirst * Me._Window To Math.Min((lLast + 1) * Me._Window, Me._Samples.Length) - 1
            ' Sample 30 in a block whose mean is 10, with an RMS of 40, gives |30 - 10| / 40 * 100
            ' = 50.
            Me._Evpa(i) = Math.Abs(Me._Samples(i) - Me._BlockMean(i \ Me._Window)) / pRms * 100
        Next
    End Sub

    Private Sub SetMoveMax(ByVal pThreadNo As Integer)
        Dim lFirst, lLast As Integer
        Me.GetBlockRange(pThreadNo, lFirst, lLast)
        For lBlock As Integer = lFirst To lLast
            Dim lStart As Integer = lBlock * Me._Window
            Dim lEnd As Integer = Math.Min(lStart + Me._Window, Me._Samples.Length) - 1
            ' Starting from 0 is enough because every EVPA is an absolute value.
            Dim lMax As Double = 0
            For i As Integer = lStart To lEnd
                lMax = Math.Max(lMax, Me._Evpa(i))
            Next
            For i As Integer = lStart To lEnd
                Me._MoveMax(i) = lMax
            Next
        Next
    End Sub

    Public Sub Close()
        ' The arrays already handed out through MultiDone stay with their receivers; only this
        ' object's references are dropped.
        Me._Samples = Nothing
        Me._Evpa = Nothing
        Me._MoveMax = Nothing
        Me._BlockMean = Nothing
    End Sub

End Class
