''' <summary>
''' Plays a list of note parts one at a time through the MIDI output opened with device -1, timing
''' each wait from ticks converted with Tempo. Play picks the first part after StartTick and waits
''' until it. For that part and each one after, it raises NewNoteChanged, sleeps over any rest and
''' calls NoteOn, which blocks for the note's duration. Every wait and send first checks the shared
''' _PlayStop flag, so Stop, which sets the flag and closes the device, ends playback at the next
''' check. Notes outside the MiniMidiNum–MaxiMidiNum range, or with evpa at or above PowerLimit, are
''' still timed but sent at volume 0.
''' </summary>
Public Class MidiPlayer

    ''' <summary>MIDIデバイスをオープンする</summary>
    ''' <param name="lphMidiOut">[in,out] オープンするデバイスのID格納先</param>
    ''' <param name="uDeviceID">[in] デバイス指定 (-1の場合はMIDI Mapperが使用される)</param>
    ''' <param name="dwCallback">[in] コールバック関数（C言語スタイル)、ウィンドウハンドル等を指定</param>
    ''' <param name="dwInstance">[in] クライアントアプリケーション指定の情報</param>
    ''' <param name="dwFlags">[in] コールバックのタイプを示すフラグ</param>
    ''' <returns>0：成功、30：デバイスを使用中(ビジー)</returns>
    ''' <remarks></remarks>    
    Private Declare Function midiOutOpen Lib "winmm.dll" (ByRef lphMidiOut As Integer, _
    ByVal uDeviceID As Integer, ByVal dwCallback As Integer, _
    ByVal dwInstance As Integer, ByVal dwFlags As Integer) As Integer
    ''' <summary>ショートメッセージをMIDI出力デバイスに送る</summary>
    ''' <param name="hMidiOut">[in] デバイスを示すハンドル</param>
    ''' <param name="dwMsg">[in] 送信するMIDIメッセージ</param>
    ''' <returns>0：成功</returns>
    ''' <remarks></remarks>
    Private Declare Function midiOutShortMsg Lib "winmm.dll" (ByVal hMidiOut As Integer, ByVal dwMsg As Integer) As Integer
    ''' <summary>MIDIデバイスをクローズする</summary>
    ''' <param name="hMidiOut">[in] クローズするデバイスを示すハンドル</param>
    ''' <returns>0：成功、25：無効ハンドル</returns>
    ''' <remarks></remarks>
    Private Declare Function midiOutClose Lib "winmm.dll" (ByVal hMidiOut As Integer) As Integer

#Region "Property"
    ''' <summary>音符情報変化時のイベントハンドラ</summary>
    Event NewNoteChanged(ByVal pPosTick As Integer)

    ''' <summary>
    ''' Device handle filled by midiOutOpen in MidiInit and used by every send and by the close in
    ''' Stop.
    ''' </summary>
    Private hMid As Object
    Private _Inst As Object = 0 '音色
    ''' <summary>
    ''' Stop flag shared by Play, SleepWait, NoteOn and Stop. Stop sets it, and so does Play when
    ''' nothing remains after StartTick; only the start of Play clears it.
    ''' </summary>
    Dim _PlayStop As Boolean = False

    Public ReadOnly Property PlayStop() As Boolean
        Get
            Return _PlayStop
        End Get
    End Property

    ''' <summary>
    ''' Divides 60 seconds in GetMillsecFromTick; the default 100 gives 600 ms per 480 ticks, 1.25
    ''' ms per tick.
    ''' </summary>
    Private _Tempo As Short = 100

    Public Property Tempo() As Short
        Get
            Return _Tempo
        End Get
        Set(ByVal value As Short)
            _Tempo = value
        End Set
    End Property

    ''' <summary>
    ''' A part's evpa must be strictly below this for NoteOn to sound it at full volume.
    ''' </summary>
    Private _PowerLimit As Double = 200

    Public Property PowerLimit() As Double
        Get
            Return _PowerLimit
        End Get
        Set(ByVal value As Double)
            _PowerLimit = value
        End Set
    End Property

    ''' <summary>
    ''' Exclusive upper bound in NoteOn, so with the default 127 note 127 itself is sent at volume
    ''' 0.
    ''' </summary>
    Private _MaxiMidiNum As Integer = 127

    Public Property MaxiMidiNum() As Integer
        Get
            Return _MaxiMidiNum
        End Get
        Set(ByVal value As Integer)
            _MaxiMidiNum = value
        End Set
    End Property

    ''' <summary>
    ''' Inclusive lower bound in NoteOn; notes below 13 by default are sent at volume 0.
    ''' </summary>
    Private _MiniMidiNum As Integer = 13

    Public Property MiniMidiNum() As Integer
        Get
            Return _MiniMidiNum
        End Get
        Set(ByVal value As Integer)
            _MiniMidiNum = value
        End Set
    End Property

    ''' <summary>
    ''' Parts in play order. Play indexes this from 0 and reads PartPosTick, posTick, durTick,
    ''' noteNum and evpa from each part.
    ''' </summary>
    Private _PartListCollection As ListPartCollection.CollectionClass.ListPartCollection

    Public Property PartListCollection() As ListPartCollection.CollectionClass.ListPartCollection
        Get
            Return _PartListCollection
        End Get
        Set(ByVal value As ListPartCollection.CollectionClass.ListPartCollection)
            _PartListCollection = value
        End Set
    End Property

    ''' <summary>
    ''' Absolute tick to begin from, compared with PartPosTick + posTick of each part.
    ''' </summary>
    Private _StartTick As Integer

    Public Property StartTick() As Integer
        Get
            Return _StartTick
        End Get
        Set(ByVal value As Integer)
            _StartTick = value
        End Set
    End Property
#End Region


#Region "OutPut MIDI"
    Private Sub MidiInit()
        ' A stop that comes before the open leaves the device unopened.
        If _PlayStop = True Then Exit Sub

        ' midiOutOpen returns 0 on success, so any nonzero code takes the failure branch; on
        ' success the call fills hMid.
        If midiOutOpen(hMid, -1, 0, 0, 0) Then

            MsgBox("MIDIデバイスオープンに失敗しました")

        Else
            _Inst = 0
            If _PlayStop = True Then Exit Sub
            ' Program change on channel 1: status &HC0 in the low byte and the program number
            ' _Inst shifted into the second byte.
            midiOutShortMsg(hMid, &HC0S + _Inst * &H100)
            If _PlayStop = True Then Exit Sub
            ' Control change on channel 1, packed the same way: controller &H0B with value &H5F.
            midiOutShortMsg(hMid, &H5F0BB0)

        End If

    End Sub
    Public Sub Play()
        Try
            ' Clearing the flag first lets a stopped player be played again.
            _PlayStop = False
            Dim lStartTick As Integer = StartTick
            Dim lSleepTime As Integer = 0
            Dim lIdxSleep As Integer = -1
            If _PlayStop = True Then Exit Sub
            'SleepTimeとindexナンバーの取得
            For i As Short = 0 To PartListCollection.Count - 1
                Dim tempListPart As ListPartCollection.CollectionClass.ListPart = PartListCollection(i)

                If _PlayStop = True Then Exit Sub
                ' The test is strict, so a part starting exactly at StartTick is skipped. Example:
                ' StartTick 960 with parts at 960 and 1200 picks the 1200 part and waits 240
                ' ticks.
                If lStartTick < tempListPart.PartPosTick + tempListPart.posTick Then
                    lSleepTime = tempListPart.PartPosTick + tempListPart.posTick - lStartTick
                    lIdxSleep = i
                    Exit For
                End If
            Next

            'すべての音符が演奏し終わっていた場合は処理を終了
            If lIdxSleep = -1 Then _PlayStop = True : Exit Sub

            If _PlayStop = True Then Exit Sub

            ' The device is opened only once a part to play has been found.
            MidiInit()

            Dim lastPosTick As Integer = -1
            Dim lastDurTick As Integer = -1


            ' Always true here, since the -1 case has already returned.
            If lIdxSleep >= 0 Then
                'Startが一小節目でないならStart位置まで空白時間を作る
                SleepWait(lSleepTime)

                If _PlayStop = True Then Exit Sub

                For i As Short = lIdxSleep To PartListCollection.Count - 1
                    Dim tempListPart As ListPartCollection.CollectionClass.ListPart = PartListCollection(i)

                    If _PlayStop = True Then Exit Sub
                    ' Rests use posTick only. Example: previous posTick 480 with durTick 240 and
                    ' next posTick 960 give a 240-tick wait, 300 ms at tempo 100. A note that starts
                    ' before the previous one ends gets no wait.
                    If lastPosTick >= 0 AndAlso lastPosTick + lastDurTick < tempListPart.posTick Then
                        lSleepTime = tempListPart.posTick - (lastPosTick + lastDurTick)
                        SleepWait(lSleepTime)
                    End If
                    If _PlayStop = True Then Exit Sub
                    ' The event carries the part's absolute tick, the same sum that chose the
                    ' start.
                    RaiseEvent NewNoteChanged(tempListPart.PartPosTick + tempListPart.posTick)
                    ' NoteOn blocks for durTick, so the next rest is measured from where this note
                    ' ended.
                    NoteOn(tempListPart.noteNum, tempListPart.durTick, tempListPart.evpa)
                    lastPosTick = tempListPart.posTick
                    lastDurTick = tempListPart.durTick
                Next
            End If

            If _PlayStop = True Then Exit Sub

            ' One extra 480-tick pause, 600 ms at tempo 100, lets the last note finish before Stop
            ' closes the device.
            System.Threading.Thread.Sleep(GetMillsecFromTick(480))

            If _PlayStop = True Then Exit Sub

            Me.Stop()

        Catch ex As Exception
            ' The exception is handed to MyException's constructor and not rethrown, so Play
            ' returns normally after a failure.
            Dim myEx As New JalvaNex.ExceptionCus.MyException(Nothing, ex)
            myEx = Nothing
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Sleeps pWaitTick ticks, in 500 ms slices once the wait reaches 500 ms, and checks _PlayStop
    ''' before each slice. Example: 1300 ms gives eachMillsec 2 and remMillsec 300, so the loop
    ''' sleeps 500, 500, then 300.
    ''' </summary>
    Private Sub SleepWait(ByVal pWaitTick As Integer)
        Dim waitMillsec As Integer = GetMillsecFromTick(pWaitTick)
        Dim noteMillsec As Integer = 500
        If waitMillsec < noteMillsec Then
            System.Threading.Thread.Sleep(waitMillsec)

        Else
            Dim eachMillsec As Integer = Int(waitMillsec / noteMillsec)
            Dim remMillsec As Integer = waitMillsec Mod noteMillsec
            For idxEach As Integer = 1 To eachMillsec + 1
                If _PlayStop = True Then Exit Sub
                If idxEach = eachMillsec + 1 Then
                    System.Threading.Thread.Sleep(remMillsec)
                Else
                    System.Threading.Thread.Sleep(noteMillsec)
                End If
            Next
        End If
    End Sub
    Public Sub [Stop]()
        Try
            ' The flag is set before the close so that the loops in Play, SleepWait and NoteOn
            ' leave at their next check.
            _PlayStop = True
            midiOutClose(hMid)
        Catch ex As Exception
            Dim myEx As New JalvaNex.ExceptionCus.MyException(Nothing, ex)
            myEx = Nothing
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' ノートオン
    ''' </summary>
    ''' <param name="pNoteNum">キーのナンバー</param>
    ''' <param name="pDurTick">演奏させる時間</param>
    ''' <param name="pEvpa">パワー値</param>
    Private Sub NoteOn(ByVal pNoteNum As Integer, ByVal pDurTick As Integer, ByVal pEvpa As Double)
        Dim lVol As Short = 127
        ' A note that fails any test still goes through the same sends and waits at volume 0, so
        ' the timing of later notes is unchanged.
        If pEvpa < Me.PowerLimit AndAlso pNoteNum >= Me.MiniMidiNum AndAlso pNoteNum < Me.MaxiMidiNum Then
            lVol = 127

        Else
            lVol = 0
        End If

        If _PlayStop = True Then Exit Sub

        ' Note-on on channel 1, with the note number in the second byte and lVol as velocity in
        ' the third; in MIDI a velocity of 0 acts as a note-off.
        midiOutShortMsg(hMid, &H90S + pNoteNum * &H100S + lVol * &H10000)

        If _PlayStop = True Then Exit Sub
        ' Controller &H40 (sustain pedal) is set to lVol for the length of the note.
        midiOutShortMsg(hMid, &H40B0 + lVol * &H10000)
        SleepWait(pDurTick)
        If _PlayStop = True Then Exit Sub

        ' Releases the sustain controller with value 0 before the note-off.
        midiOutShortMsg(hMid, &H40B0)
        If _PlayStop = True Then Exit Sub
        ' Note-off for the same note with release velocity &H7F.
        midiOutShortMsg(hMid, &H80S + pNoteNum * &H100S + &H7F0000)

    End Sub

#End Region

    Public Function GetMillsecFromTick(ByVal pTick As Integer) As Integer

        ' The result is 480 ticks per 60/Tempo seconds. At tempo 100 one tick is 1.25 ms, and CInt
        ' rounds, so 3 ticks give 3.75, returned as 4.
        Dim timeOfOneTick As Double = 60 / _Tempo / 480 * 1000

        Return CInt(pTick * timeOfOneTick)

    End Function
End Class
