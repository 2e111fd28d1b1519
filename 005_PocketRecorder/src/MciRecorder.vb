''' <summary>
''' Records sound from the wave input device by sending MCI command strings to winmm.dll. Start
''' opens a new waveaudio device under the alias file, applies the format computed from the three
''' format properties and starts recording. Stop stops the recording, saves it to PathWaveFile and
''' closes that alias. Start must run before Stop, and format changes made after Start do not affect
''' the current take.
''' </summary>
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

        Dim lResult As Long
        Dim lFormat As String
        Dim lCommand As String
        Dim lReturn As String

        ' With the defaults this gives 16 * 1 * 44100 / 8 = 88200 bytes per second and a block
        ' alignment of 16 * 1 / 8 = 2 bytes per sample frame.
        ByteperSec = BitperSample * Channels * SampleRate / 8
        BlockAlign = BitperSample * (Channels) / 8

        ' A single set command on alias file applies the time format and all wave format fields,
        ' so it has to be sent after the open below.
        lFormat = "set file time format milliseconds channels " & Channels & " "   'with "channel 2" incorrect
        lFormat = lFormat & "samplespersec " & SampleRate & " "
        lFormat = lFormat & "bytespersec " & ByteperSec & " "
        lFormat = lFormat & "alignment " & BlockAlign & " "
        lFormat = lFormat & "bitspersample " & BitperSample

        lCommand = "open new type waveaudio alias file"
        ' Each call passes an empty return buffer of length 0, since none of these commands needs
        ' reply text.
        lReturn = ""
        'Open device
        lResult = mciSendString(lCommand, lReturn, 0, 0)

        'set wave format
        lReturn = ""
        lResult = mciSendString(lFormat, lReturn, 0, 0)

        'Record
        lCommand = "record file"
        lReturn = ""
        lResult = mciSendString(lCommand, lReturn, 0, 0)
    End Sub

    Public Sub [Stop]()
        'Stops the recording, SaveFile and Close Device

        Dim lResult As Long
        Dim lCommand, lReturn As String
        'Stops the recording process
        lCommand = "stop file"
        lReturn = ""
        lResult = mciSendString(lCommand, lReturn, 0, 0)
        'Save file
        lCommand = "save file " & Chr(34) & _PathWaveFile & Chr(34)
        lReturn = ""
        ' The path is wrapped in Chr(34) so that a path with spaces stays a single argument; the
        ' audio reaches the file only through this save.
        lResult = mciSendString(lCommand, lReturn, 0, 0)
        'Close Device
        lCommand = "close file"
        lReturn = ""
        lResult = mciSendString(lCommand, lReturn, 0, 0)
    End Sub
End Class
