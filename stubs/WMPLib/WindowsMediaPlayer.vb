' Stand-in for Windows Media Player's COM interop (WMPLib), which has no counterpart here: only
' the members PocketRecorder's fMain uses. It plays nothing aloud; it reads the duration of the
' WAV named by URL (an MP3 is first decoded to a WAV by Debian's lame) and moves currentPosition
' with the clock (times settings.rate) while playing, keeps it while paused, and is wmppsStopped
' once the end of the media is reached.

Public Enum WMPPlayState
    ''' <summary>
    ''' The values keep WMPLib's numbers, but states such as media ended and transitioning are
    ''' missing. At the end of the media this stub goes straight to stopped, where WMP reports media
    ''' ended first.
    ''' </summary>
    wmppsUndefined = 0
    wmppsStopped = 1
    wmppsPaused = 2
    wmppsPlaying = 3
    wmppsReady = 10
End Enum

Public Class Settings
    Public autoStart As Boolean = True
    Public volume As Integer = 50
    Friend _Player As WindowsMediaPlayer
    Private _Rate As Double = 1.0
    Public Property rate() As Double
        Get
            Return _Rate
        End Get
        Set(ByVal value As Double)
            Dim lPosition As Double = Me._Player.controls.currentPosition
            _Rate = value
            Me._Player.controls.currentPosition = lPosition
        End Set
    End Property
End Class

Public Class Media
    Public duration As Double
    Public ReadOnly Property durationString() As String
        Get
            Return Controls.ToTimeString(Me.duration)
        End Get
    End Property
End Class

Public Class Controls
    Friend _Player As WindowsMediaPlayer
    Private _Position As Double
    Private _StartTime As DateTime

    Public Sub play()
        Me._StartTime = DateTime.Now
        Me._Player._State = WMPPlayState.wmppsPlaying
    End Sub

    Public Sub pause()
        Me._Position = Me.currentPosition
        Me._Player._State = WMPPlayState.wmppsPaused
    End Sub

    Public Sub [stop]()
        Me._Position = 0
        Me._Player._State = WMPPlayState.wmppsStopped
    End Sub

    Public Property currentPosition() As Double
        Get
            If Me._Player._State <> WMPPlayState.wmppsPlaying Then Return Me._Position
            Return Math.Min(Me._Position + (DateTime.Now - Me._StartTime).TotalSeconds * Me._Player.settings.rate, Me._Player.currentMedia.duration)
        End Get
        Set(ByVal value As Double)
            Me._Position = Math.Max(0, Math.Min(value, Me._Player.currentMedia.duration))
            Me._StartTime = DateTime.Now
        End Set
    End Property

    Public ReadOnly Property currentPositionString() As String
        Get
            Return ToTimeString(Me.currentPosition)
        End Get
    End Property

    ' "mm:ss" under an hour, "h:mm:ss" from an hour on.
    Friend Shared Function ToTimeString(ByVal pSeconds As Double) As String
        Dim lTime As TimeSpan = TimeSpan.FromSeconds(Math.Floor(pSeconds))
        If lTime.TotalHours >= 1 Then Return CInt(Math.Floor(lTime.TotalHours)) & ":" & lTime.ToString("mm\:ss")
        Return lTime.ToString("mm\:ss")
    End Function
End Class

Public Class WindowsMediaPlayer
    Public ReadOnly settings As New Settings
    Public ReadOnly controls As New Controls
    Public currentMedia As New Media
    Friend _State As WMPPlayState = WMPPlayState.wmppsUndefined
    Private _URL As String = ""

    Public Sub New()
        Me.settings._Player = Me
        Me.controls._Player = Me
    End Sub

    Public Property URL() As String
        Get
            Return _URL
        End Get
        Set(ByVal value As String)
            _URL = value
            Me.currentMedia = New Media
            Me.currentMedia.duration = WaveDuration(value)
            Me.controls.stop()
            Me._State = WMPPlayState.wmppsReady
            If Me.settings.autoStart Then Me.controls.play()
        End Set
    End Property

    Public ReadOnly Property playState() As WMPPlayState
        Get
            ' The end of the media is noticed only when playState is read. WMP changes state by
            ' itself and raises PlayStateChange, an event this stub does not have.
            If Me._State = WMPPlayState.wmppsPlaying AndAlso Me.controls.currentPosition >= Me.currentMedia.duration Then
                Me.controls.stop()
            End If
            Return Me._State
        End Get
    End Property

    Public Sub close()
        Me.controls.stop()
        Me.currentMedia = New Media
        Me._State = WMPPlayState.wmppsUndefined
    End Sub

    ' Length of a PCM WAV in seconds: the "data" chunk's size over the "fmt " chunk's bytes per second.
    Private Shared Function WaveDuration(ByVal pPath As String) As Double
        If pPath.EndsWith(".mp3", StringComparison.OrdinalIgnoreCase) Then
            Dim lWav As String = System.IO.Path.GetTempFileName()
            Diagnostics.Process.Start("lame", "--decode --quiet """ & pPath & """ """ & lWav & """").WaitForExit()
            Try
                Return WaveDuration(lWav)
            Finally
                System.IO.File.Delete(lWav)
            End Try
        End If
        Using lReader As New System.IO.BinaryReader(System.IO.File.OpenRead(pPath))
            lReader.BaseStream.Position = 12
            Dim lBytesPerSec As Integer = 0
            Do While lReader.BaseStream.Position + 8 <= lReader.BaseStream.Length
                Dim lId As String = New String(lReader.ReadChars(4))
                Dim lSize As Integer = lReader.ReadInt32()
                If lId = "fmt " Then
                    lReader.BaseStream.Position += 8
                    lBytesPerSec = lReader.ReadInt32()
                    lReader.BaseStream.Position += lSize - 12
                ElseIf lId = "data" Then
                    Return Math.Min(lSize, lReader.BaseStream.Length - lReader.BaseStream.Position) / lBytesPerSec
                Else
                    lReader.BaseStream.Position += lSize
                End If
            Loop
        End Using
        Return 0
    End Function
End Class

Public Class WindowsMediaPlayerClass
    Inherits WindowsMediaPlayer
End Class
