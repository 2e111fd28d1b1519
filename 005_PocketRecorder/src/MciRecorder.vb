Public Class MciRecorder
    '***********************************************
    'recorder
    'using Win32 API winmm.dll
    '************************************************

    Private Declare Function mciSendString Lib "winmm.dll" Alias "mciSendStringA" (ByVal lpstrCommand As String, ByVal lpstrReturnString As String, ByVal uReturnLength As UInteger, ByVal hwndCallback As Integer) As Integer

    Private _SampleRate As Integer = 44100
    Private _BitperSample As Integer = 16
    Private _Channels As Short = 1
    Private _PathWaveFile As String = "~temp.wav"
    '*******************Property*******************************

    Public Property SampleRate() As Integer
        Get
            Return _SampleRate
        End Get
        Set(ByVal Value As Integer)
            _SampleRate = Value
        End Set
    End Property
    Public Property BitperSample() As Integer
        Get

            Return _BitperSample

        End Get
        Set(ByVal Value As Integer)
            _BitperSample = Value
        End Set
    End Property
    Public Property Channels() As Short
        Get
            Return _Channels
        End Get
        Set(ByVal Value As Short)
            _Channels = Value
        End Set
    End Property
    Public Property PathWaveFile() As String

        Get
            Return _PathWaveFile
        End Get
        Set(ByVal Value As String)
            _PathWaveFile = Value
        End Set
    End Property

    'Method Start
    'Opens the device "waveaudio" and sets the wave format
    'from the properties SampleRate, BitperSample and Channels
    'Start Recording

    Public Sub Start()
        Dim ByteperSec As Integer
        Dim BlockAlign As Integer

        Dim lngL As Long
        Dim s1 As String
        Dim G As String
        Dim H As String

        ' Worked example for the defaults: 16 * 1 * 44100 / 8 = 88200 bytes per second, and 16 * 1
        ' / 8 = 2 bytes per block.
        ByteperSec = BitperSample * Channels * SampleRate / 8
        ' The "/" operator gives a Double, which is rounded when stored into the Integer.
        BlockAlign = BitperSample * (Channels) / 8

        ' The MCI device reads these keywords as one command, so each value needs a trailing space
        ' before the next keyword.
        s1 = "set file time format milliseconds channels " & Channels & " "   'with "channel 2" incorrect
        s1 = s1 & "samplespersec " & SampleRate & " "
        s1 = s1 & "bytespersec " & ByteperSec & " "
        s1 = s1 & "alignment " & BlockAlign & " "
        s1 = s1 & "bitspersample " & BitperSample

        ' The alias "file" is the name that every later command uses for this device, so all of
        ' them must use the same alias.
        G = "open new type waveaudio alias file"
        H = ""
        'Open device
        lngL = mciSendString(G, H, 0, 0)

        'set wave format
        H = ""
        ' The format must be set after the device is opened and before recording starts.
        lngL = mciSendString(s1, H, 0, 0)

        'Record
        G = "record file"
        H = ""
        lngL = mciSendString(G, H, 0, 0)
    End Sub

    Public Sub [Stop]()
        'Stops the recording, SaveFile and Close Device

        Dim lngL As Long
        Dim G, H As String
        'Stops the recording process
        G = "stop file"
        H = ""
        lngL = mciSendString(G, H, 0, 0)
        'Save file
        H = "save file " & Chr(34) & _PathWaveFile & Chr(34)
        G = ""
        lngL = mciSendString(H, G, 0, 0)
        'Close Device
        H = "close file"
        G = ""
        lngL = mciSendString(H, G, 0, 0)
    End Sub
End Class
