' A PictureBox that sounds its NoteNum on MIDI device -1 while the left mouse button is held on
' it. MouseDown calls NoteOn, which opens the device on every press, sets the program and a
' controller, sends a note-on at velocity 127 and raises sustain. MouseUp calls NoteOff, which
' releases sustain, sends the note-off and closes the device. The handle is kept in hMid between
' the two, so the device is closed only when a press is followed by its release.
Option Explicit On
Public Class PictureBoxMidi
    Inherits PictureBox
    Private Declare Function midiOutOpen Lib "winmm.dll" (ByRef lphMidiOut As Integer, _
    ByVal uDeviceID As Integer, ByVal dwCallback As Integer, _
    ByVal dwInstance As Integer, ByVal dwFlags As Integer) As Integer
    ''' <summary>MIDIデバイスをオープンする</summary>
    ''' <param name="lphMidiOut">[in,out] オープンするデバイスのID格納先
    ''' <param name="uDeviceID">[in] デバイス指定 (-1の場合はMIDI Mapperが使用される)</param>
    ''' <param name="dwCallback">[in] コールバック関数（C言語スタイル)、ウィンドウハンドル等を指定</param>
    ''' <param name="dwInstance">[in] クライアントアプリケーション指定の情報</param>
    ''' <param name="dwFlags">[in] コールバックのタイプを示すフラグ</param>
    ''' <returns>0：成功、30：デバイスを使用中(ビジー)<returns>
    ''' <remarks></remarks>    
    Private Declare Function midiOutShortMsg Lib "winmm.dll" (ByVal hMidiOut As Integer, ByVal dwMsg As Integer) As Integer
    ''' <summary>ショートメッセージをMIDI出力デバイスに送る</summary>
    ''' <param name="hMidiOut">[in] デバイスを示すハンドル</param>
    ''' <param name="dwMsg">[in] 送信するMIDIメッセージ</param>
    ''' <returns>0：成功</returns>
    ''' <remarks></remarks>
    Private Declare Function midiOutClose Lib "winmm.dll" (ByVal hMidiOut As Integer) As Integer
    ''' <summary>MIDIデバイスをクローズする</summary>
    ''' <param name="hMidiOut">[in] クローズするデバイスを示すハンドル</param>
    ''' <returns>0：成功、25：無効ハンドル</returns>
    ''' <remarks></remarks>

#Region "Properties"
    ''' <summary>
    ''' Handle filled by midiOutOpen on each press and closed by MidiClose on each release.
    ''' </summary>
    Private hMid As Object
    ''' <summary>
    ''' Velocity for the note-on; MidiInit sets it to 127 only after a successful open.
    ''' </summary>
    Private _Vol As Integer
    Private _Inst As Object = 0


    Private _evpa As Double

    Public Property evpa() As Double
        Get
            Return _evpa
        End Get
        Set(ByVal value As Double)
            _evpa = value
        End Set
    End Property

    Private _NoteNum As Integer

    Public Property NoteNum() As Integer
        Get
            Return _NoteNum
        End Get
        Set(ByVal value As Integer)
            _NoteNum = value
        End Set
    End Property
#End Region


#Region "OutPut MIDI"
    Private Sub MidiInit()

        Dim rValue As Integer

        rValue = midiOutOpen(hMid, -1, 0, 0, 0)

        ' Any nonzero result counts as a failed open and skips the setup messages.
        If rValue <> 0 Then

            MsgBox("MIDIデバイスオープンに失敗しました")

        Else
            _Inst = 0
            _Vol = 127

            ' Program change, then controller &H0B set to &H5F on channel 1, packed as in
            ' MidiPlayer.
            midiOutShortMsg(hMid, &HC0S + _Inst * &H100)
            midiOutShortMsg(hMid, &H5F0BB0)

        End If

    End Sub
    Private Sub MidiClose()

        midiOutClose(hMid)

    End Sub
    Private Sub NoteOn()
        MidiInit()
        ' Note-on for NoteNum on channel 1 at velocity _Vol, with the bytes packed status, note,
        ' velocity from low to high.
        midiOutShortMsg(hMid, &H90S + _NoteNum * &H100S + _Vol * &H10000)
        ' Sustain controller &H40 at &H7F, held until NoteOff sends value 0.
        midiOutShortMsg(hMid, &H7F40B0)

    End Sub
    Private Sub NoteOff()
        midiOutShortMsg(hMid, &H40B0)

        midiOutShortMsg(hMid, &H80S + _NoteNum * &H100S + &H7F0000)
        ' The close comes after the note-off, so the next press reopens the device in NoteOn.
        MidiClose()

    End Sub
#End Region

#Region "Events"
    ''' <summary>
    ''' マウスダウンイベント
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub PictureBoxMidi_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown

        If e.Button = System.Windows.Forms.MouseButtons.Left Then
            NoteOn()
        End If
    End Sub
    ''' <summary>
    ''' マウスエンターイベント
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub PictureBoxMidi_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseEnter
    End Sub
    ''' <summary>
    ''' マウスアップイベント
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub PictureBoxMidi_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        ' Only the left button sounds a note, so only its release ends one.
        If e.Button = System.Windows.Forms.MouseButtons.Left Then NoteOff()
    End Sub
#End Region

End Class
