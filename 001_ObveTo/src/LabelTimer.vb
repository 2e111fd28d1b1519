' Implements a label that shows a status message with a small icon at its left and a sound, and
' clears itself Interval milliseconds later. SetText picks the icon and wave resource for the
' chosen style. Setting Text restarts the timer, and the tick clears text and icon and stops it.
' The icon is a PictureBox at the top-left corner, and SetLabelStyle shifts the label's padding to
' leave room for it only while an image is set.
Imports System.IO
Imports System.Media

Public Class LabelTimer
    Inherits System.Windows.Forms.Label

    ''' <summary>
    ''' Selects both the icon and the sound in SetText.
    ''' </summary>
    Enum eMsgStyle
        Critical
        Exclamation
        Information
        Writing
    End Enum

    Private _Pic As System.Windows.Forms.PictureBox
    ''' <summary>
    ''' Side length of the icon in pixels; it also sets the left padding (16 + 4 = 20 px).
    ''' </summary>
    Private IMAGE_HEIGHT As Integer = 16
    ''' <summary>
    ''' Holds the current player so the next PlaySound can stop and dispose it first.
    ''' </summary>
    Public _player As SoundPlayer = Nothing
    Private _Text As String
    Private _Interval As Integer = 5000
    Private _ImageHeader As Image

    Public Sub SetText(ByVal pText As String, ByVal pMsgStyle As eMsgStyle)

        Me.Text = pText
        Select Case pMsgStyle
            Case eMsgStyle.Critical
                Me.ImageHeader = My.Resources.Critical
                Me.PlaySound(My.Resources.Critical_Stop_Wav)
            Case eMsgStyle.Exclamation
                Me.ImageHeader = My.Resources.Exclamation
                Me.PlaySound(My.Resources.Exclamation_Wav)
            Case eMsgStyle.Information
                Me.ImageHeader = My.Resources.Information
                Me.PlaySound(My.Resources.Information_Wav)
            Case eMsgStyle.Writing
                Me.ImageHeader = My.Resources.Writing
                Me.PlaySound(My.Resources.Balloon_Wav)
        End Select

    End Sub

    Public Overrides Property Text() As String
        Get
            Text = MyBase.Text
        End Get
        Set(ByVal strValue As String)
            ' Outside design mode every new text restarts the countdown, so the message stays
            ' Interval ms after the latest change.
            If Not Me.DesignMode Then
                If Me.Timer1.Enabled = True Then
                    Me.Timer1.Stop()
                End If
                ' Interval is read on each set, so a new Interval takes effect with the next text.
                Me.Timer1.Interval = Me.Interval
                Me.Timer1.Start()
            End If

            Call Me.SetLabelStyle()
            _Text = strValue
            MyBase.Text = strValue
        End Set
    End Property

    Public Property Interval() As Integer
        Get
            Return (_Interval)
        End Get
        Set(ByVal Value As Integer)
            _Interval = Value
        End Set
    End Property

    Public Property ImageHeader() As Image
        Get
            Return (_ImageHeader)
        End Get
        Set(ByVal Value As Image)
            ' Assigned before SetLabelStyle because that method looks at _Pic.Image to choose the
            ' padding.
            _Pic.Image = Value
            Call Me.SetLabelStyle()
            _ImageHeader = Value
        End Set
    End Property

    Private Sub SetLabelStyle()
        If _Pic.Image IsNot Nothing Then
            Me.Padding = New Padding(IMAGE_HEIGHT + 4, 2, 0, 0)
            _Pic.Width = IMAGE_HEIGHT
            _Pic.Height = IMAGE_HEIGHT
        Else
            Me.Padding = New Padding(2)
            _Pic.Width = 0
            _Pic.Height = 0
        End If
    End Sub

    Public Sub New()

        Me._Pic = New PictureBox

        With Me._Pic
            .Top = 0
            .Left = 0
            .Width = 0
            .Height = 0
            .BorderStyle = BorderStyle.None
            .SizeMode = PictureBoxSizeMode.StretchImage
        End With

        Me.Controls.Add(Me._Pic)
        ' Created disabled; only the Text setter starts it.
        Me.Timer1 = New Timer
        Me.Timer1.Enabled = False
        ' The Writing icon sets the starting padding; MyBase.Text skips the overridden setter, so
        ' no timer is started here.
        Me.ImageHeader = My.Resources.Writing
        MyBase.Text = "LabelTimer"

    End Sub

    Private Sub LabelTimer_Layout(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles Me.Layout
        ' Forced off on every layout so the label keeps its set size whatever the text and
        ' padding.
        Me.AutoSize = False
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick

        If Me.DesignMode Then
            Return
        End If

        Call Me.StopTimer()

    End Sub

    Private Sub StopTimer()
        Me.Text = ""
        Me.ImageHeader = Nothing
        ' Stopped after clearing the text because the Text setter has just restarted the timer.
        Me.Timer1.Stop()
    End Sub

    ' ---------------------------- sound

    Public Sub PlaySound(ByVal waveFile As System.IO.Stream)
        If Me._player IsNot Nothing Then
            Me.StopSound()
        End If
        'スピーカーでWAVファイルを再生する
        Me._player = New SoundPlayer(waveFile)
        ' SoundPlayer.Play returns at once and plays in the background, so the message appears
        ' without waiting for the sound.
        Me._player.Play()
    End Sub

    Private Sub StopSound()
        '再生中なら止める
        If Me._player IsNot Nothing Then
            Me._player.Stop()
            Me._player.Dispose()
            Me._player = Nothing
        End If
    End Sub

End Class
