Imports System.Runtime.InteropServices

Namespace Sound

    ''' <summary>
    ''' Holds one SoundPlayer shared by the whole program, so starting a new sound stops and
    ''' releases the previous one.
    ''' </summary>
    Friend Module mPlaySound

        '再生中のSoundPlayer
        Public player As System.Media.SoundPlayer = Nothing

        ''' <summary>
        ''' 音声ファイルを再生する
        ''' </summary>
        ''' <param name="waveFile">再生するWAVEファイルのパス</param>
        Public Sub PlaySound(ByVal waveFile As String)

            '前に流したのがあるか調べる
            If player IsNot Nothing Then
                '前に流していた音を止める
                StopSound()
            End If

            'インスタンスを作成
            player = New System.Media.SoundPlayer(waveFile)
            '最後まで再生する
            player.Play()

        End Sub

        ''' <summary>
        ''' 音を止める
        ''' </summary>
        Public Sub StopSound()

            ' Stops, disposes and clears the player; calling again when nothing is playing does
            ' nothing.
            If player IsNot Nothing Then
                player.Stop()
                player.Dispose()

                ' Clearing the field lets PlaySound tell whether a player is still active.
                player = Nothing
            End If

        End Sub


    End Module


    ''' <summary>
    ''' Wave関連
    ''' </summary>
    ''' <remarks>
    ''' 検証済み!
    ''' </remarks>
    Public Class WaveReadWrite

        ''' <summary>
        ''' _wdb holds each header field as raw bytes and _wh holds the same fields as numbers and
        ''' strings; ReadWave replaces both.
        ''' </summary>
        Private _wdb As WaveDataByte = New WaveDataByte
        Private _wh As WaveHeader = New WaveHeader

        ''' <summary>
        ''' Exposes the header from the last ReadWave or WriteWave; WriteWave overwrites whatever is
        ''' assigned here with fixed values.
        ''' </summary>
        Public Property WaveHeaderInfo() As WaveHeader
            Get
                Return Me._wh
            End Get
            Set(ByVal value As WaveHeader)
                Me._wh = value
            End Set
        End Property

        ''' <remarks>
        ''' 検証済み!
        ''' </remarks>
        Public Sub WriteWave(ByVal pWavePath As String, ByVal pDataArray() As Short)
            ' Always writes 44100 Hz, 16-bit mono. For 1000 samples: DataSize 2000, RiffSize 2036,
            ' AvgBytesPerSec 44100×1×16/8 = 88200, BlockSize 2.
            _wdb.SetFix()
            _wh.SetFixValue(44100, 16, 1)
            ' Must follow SetFixValue, because SetVariable derives its sizes from Channels,
            ' SamplesPerSec and BitsPerSample.
            _wh.SetVariable(pDataArray.Length)

            _wdb.sRIFF = System.Text.Encoding.Default.GetBytes(_wh.sRIFF)
            ' 36 is the header length after the first 8 bytes: 4 for "WAVE", 24 for the fmt chunk
            ' and 8 for the data chunk header.
            _wdb.RiffSize = BitConverter.GetBytes(_wh.DataSize + 36)
            _wdb.sWAVE = System.Text.Encoding.Default.GetBytes(_wh.sWAVE)
            _wdb.sFmt = System.Text.Encoding.Default.GetBytes(_wh.sFmt)
            ' BitConverter yields 4 bytes for Integer and 2 for Short in machine byte order, the
            ' same lengths SetFix gives the receiving arrays.
            _wdb.FmtSize = BitConverter.GetBytes(_wh.FmtSize)
            _wdb.FormatID = BitConverter.GetBytes(_wh.FormatID)
            _wdb.Channels = BitConverter.GetBytes(_wh.Channels)
            _wdb.SamplesPerSec = BitConverter.GetBytes(_wh.SamplesPerSec)
            _wdb.AvgBytesPerSec = BitConverter.GetBytes(_wh.AvgBytesPerSec)
            _wdb.BlockSize = BitConverter.GetBytes(_wh.BlockSize)
            _wdb.BitsPerSample = BitConverter.GetBytes(_wh.BitsPerSample)
            _wdb.sData = System.Text.Encoding.Default.GetBytes(_wh.sData)
            _wdb.DataSize = BitConverter.GetBytes(_wh.DataSize)

            'ポインタ
            Dim ptr As IntPtr
            'メモリーストリーム
            Dim ms As New System.IO.MemoryStream()
            'メモリーストリームの設定
            ms.Position = 0
            ' i is never assigned, so it stays 0 and every Write below starts at the beginning of
            ' its array.
            Dim i As Integer
            'テンポラリ Long→Int
            Dim tmp As Integer
            'テンポラリバイトアレイ
            Dim tary() As Byte


            '最初から書き込み
            With ms
                ' The write order builds a 44-byte header: 4+4+4+4+4+2+2+4+4+2+2+4+4.
                .Write(_wdb.sRIFF, i, _wdb.sRIFF.Length)
                .Write(_wdb.RiffSize, i, _wdb.RiffSize.Length)
                .Write(_wdb.sWAVE, i, _wdb.sWAVE.Length)
                .Write(_wdb.sFmt, i, _wdb.sFmt.Length)
                .Write(_wdb.FmtSize, i, _wdb.FmtSize.Length)
                .Write(_wdb.FormatID, i, _wdb.FormatID.Length)
                .Write(_wdb.Channels, i, _wdb.Channels.Length)
                .Write(_wdb.SamplesPerSec, i, _wdb.SamplesPerSec.Length)
                .Write(_wdb.AvgBytesPerSec, i, _wdb.AvgBytesPerSec.Length)
                .Write(_wdb.BlockSize, i, _wdb.BlockSize.Length)
                .Write(_wdb.BitsPerSample, i, _wdb.BitsPerSample.Length)
                .Write(_wdb.sData, i, _wdb.sData.Length)
                ' After this last header field, the Short samples are copied into unmanaged memory
                ' and back out as DataSize bytes, two per sample in machine order, then appended
                ' after the header.
                .Write(_wdb.DataSize, i, _wdb.DataSize.Length)
            End With

            'Data部分の書き込み

            '容量取得
            tmp = CInt(_wh.DataSize)
            '容量を元にcom領域を確保
            ptr = Runtime.InteropServices.Marshal.AllocHGlobal(tmp)
            'com領域確保＾配列
            ReDim tary(_wh.DataSize - 1)

            '配列からcom領域にコピー
            Runtime.InteropServices.Marshal.Copy(pDataArray, 0, ptr, CInt(_wh.DataSize / 2))
            'com領域から配列にコピー
            Runtime.InteropServices.Marshal.Copy(ptr, tary, 0, tary.Length)
            'com領域の解放
            Runtime.InteropServices.Marshal.FreeHGlobal(ptr)
            'ストリームに配列を書き込み
            ms.Write(tary, i, tary.Length)

            'ファイルにストリームを書き込み
            System.IO.File.WriteAllBytes(pWavePath, ms.ToArray())


            'メモリストリームを閉じる
            ms.Dispose()
            ' The whole file is built in memory and written in one call to File.WriteAllBytes.
            ms = Nothing

        End Sub


        ''' <remarks>
        ''' 検証済み！
        ''' </remarks>
        Public Function ReadWave(ByVal pFileName As String, ByRef pArray() As Short) As Boolean

            ' Reads the entire file into memory, then parses it from a MemoryStream.
            Dim FileData() As Byte = IO.File.ReadAllBytes(pFileName)
            Dim ms As New IO.MemoryStream(FileData)

            ms.Seek(0, IO.SeekOrigin.Begin)


            ' w is filled from the raw bytes once parsing finishes; dw receives the bytes as they
            ' are read.
            Dim w As New WaveHeader
            Dim dw As New WaveDataByte
            ' SetFix sizes each array, so each Read below consumes exactly that field's byte
            ' count.
            dw.SetFix()

            Dim i As Integer = 0

            'ファイルから読み込む
            With ms
                ' Reads the fixed fields in header order, which requires the fmt chunk to follow
                ' "WAVE" directly.
                .Read(dw.sRIFF, i, dw.sRIFF.Length)
                .Read(dw.RiffSize, i, dw.RiffSize.Length)
                .Read(dw.sWAVE, i, dw.sWAVE.Length)
                .Read(dw.sFmt, i, dw.sFmt.Length)
                .Read(dw.FmtSize, i, dw.FmtSize.Length)
                .Read(dw.FormatID, i, dw.FormatID.Length)
                .Read(dw.Channels, i, dw.Channels.Length)
                .Read(dw.SamplesPerSec, i, dw.SamplesPerSec.Length)
                .Read(dw.AvgBytesPerSec, i, dw.AvgBytesPerSec.Length)
                .Read(dw.BlockSize, i, dw.BlockSize.Length)
                .Read(dw.BitsPerSample, i, dw.BitsPerSample.Length)
            End With
            ' Leaves the stream at the first sample and fills sData and DataSize from the data
            ' chunk header.
            SeekDataChunk(ms, dw.FmtSize, dw.sData, dw.DataSize)

            ' For one second of 16-bit mono at 44100 Hz, Size is 88200 bytes.
            Dim Size As Integer = BitConverter.ToInt32(dw.DataSize, 0)
            ReDim dw.Data(Size - 1)

            'ファイルから読み込み
            ms.Read(dw.Data, i, Size)

            ' All parsing is finished, so the stream can be closed here.
            ms.Close()
            ms.Dispose()

            ' Tags are decoded with UTF8 so they can be compared with "RIFF", "WAVE", "fmt " and
            ' "data".
            w.sRIFF = System.Text.Encoding.UTF8.GetString(dw.sRIFF)
            w.RiffSize = BitConverter.ToInt32(dw.RiffSize, 0)
            w.sWAVE = System.Text.Encoding.UTF8.GetString(dw.sWAVE)
            w.sFmt = System.Text.Encoding.UTF8.GetString(dw.sFmt)
            w.FmtSize = BitConverter.ToInt32(dw.FmtSize, 0)
            w.FormatID = BitConverter.ToInt16(dw.FormatID, 0)
            w.Channels = BitConverter.ToInt16(dw.Channels, 0)
            w.SamplesPerSec = BitConverter.ToInt32(dw.SamplesPerSec, 0)
            w.AvgBytesPerSec = BitConverter.ToInt32(dw.AvgBytesPerSec, 0)
            w.BlockSize = BitConverter.ToInt16(dw.BlockSize, 0)
            w.BitsPerSample = BitConverter.ToInt16(dw.BitsPerSample, 0)
            w.sData = System.Text.Encoding.UTF8.GetString(dw.sData)
            w.DataSize = BitConverter.ToInt32(dw.DataSize, 0)


            ' Only Channels = 2 is rejected; pArray, _wh and _wdb are left as they were and False
            ' is returned.
            If w.Channels = 2 Then
                MsgBox("ステレオ録音データはサポートしてません。モノラルのみです。", MsgBoxStyle.Critical)
                Return False
            End If


            i = 0
            Dim DataSize As Integer = 0

            ' DataSize is the last index of pArray: for 16-bit audio, 88200 bytes gives 44099. Bit
            ' depths other than 8 or 16 leave it at 0, so pArray gets one element.
            Select Case w.BitsPerSample
                Case 8
                    DataSize = CInt(w.DataSize - 1)

                Case 16
                    DataSize = CInt(w.DataSize / 2 - 1)

            End Select
            'サポート容量を超えている場合
            If DataSize > 12000000 Then
                ' Above this index limit the method shows a message and returns False without
                ' filling pArray.
                MsgBox("サポート容量を超えております。申し訳ございません。m(__)m", MsgBoxStyle.Critical)
                Return False
            End If


            'byte[]配列と配列の長さ
            Dim tary() As Byte
            tary = Nothing
            Dim byteCount As Integer
            Dim ptr As IntPtr

            'Byte[]の要素数
            byteCount = Runtime.InteropServices.Marshal.SizeOf(GetType(Byte)) * dw.Data.Length
            'com領域の確保
            ptr = Runtime.InteropServices.Marshal.AllocHGlobal(byteCount)
            'COM領域にByte[]をコピー
            Runtime.InteropServices.Marshal.Copy(dw.Data, 0, ptr, dw.Data.Length)

            ' ReDim uses an upper bound, so pArray gets DataSize + 1 elements.
            ReDim pArray(DataSize)
            If w.BitsPerSample = 8 Then
                ' Each 8-bit sample widens to one Short, keeping its unsigned value of 0 to 255.
                Array.Copy(dw.Data, pArray, pArray.Length)
            Else
                ' Marshal.Copy reads 2 × pArray.Length bytes from ptr and pairs them into Shorts
                ' in machine order.
                Runtime.InteropServices.Marshal.Copy(ptr, pArray, 0, pArray.Length)
            End If

            ' The header from this file replaces _wh and _wdb, so WaveHeaderInfo now describes it.
            _wh = w
            _wdb = dw

            ' _wdb is a structure copy made just above, so clearing dw.Data does not clear
            ' _wdb.Data.
            dw.Data = Nothing
            FileData = Nothing

            '解放処理
            Runtime.InteropServices.Marshal.FreeHGlobal(ptr)
            GC.Collect() 'マネージヒープ内の不要オブジェクトを削除

            ' True means pArray was filled and the stored header was updated.
            Return True

        End Function

        ''' <summary>
        ''' Skips the rest of a "fmt " chunk longer than 16 bytes and any chunk before "data", then
        ''' leaves the stream at the samples, with pChunkId and pChunkSize holding the data chunk's
        ''' header.
        ''' </summary>
        Public Shared Sub SeekDataChunk(ByVal pStream As IO.Stream, ByVal pFmtSize() As Byte, ByVal pChunkId() As Byte, ByVal pChunkSize() As Byte)
            ' Skips any fmt bytes beyond the 16 already read: FmtSize 18 skips 2, and 16 skips
            ' none.
            pStream.Seek(BitConverter.ToInt32(pFmtSize, 0) - 16, IO.SeekOrigin.Current)
            pStream.Read(pChunkId, 0, pChunkId.Length)
            pStream.Read(pChunkSize, 0, pChunkSize.Length)
            ' The loop ends at "data" or at the end of the stream; in the second case the arrays
            ' hold the last header read.
            Do Until System.Text.Encoding.ASCII.GetString(pChunkId) = "data" OrElse pStream.Position >= pStream.Length
                ' A chunk's size is padded to an even number of bytes.
                pStream.Seek((BitConverter.ToInt32(pChunkSize, 0) + 1) And Not 1, IO.SeekOrigin.Current)
                ' Each pass reads the next chunk's 4-byte id and 4-byte size into the caller's
                ' arrays.
                pStream.Read(pChunkId, 0, pChunkId.Length)
                pStream.Read(pChunkSize, 0, pChunkSize.Length)
            Loop
        End Sub

        ''' <summary>
        ''' Holds the header in readable form; WaveDataByte holds the same fields as bytes.
        ''' </summary>
        Public Structure WaveHeader
            Public sRIFF As String      ' "RIFF"文字列
            Public RiffSize As Integer  ' ファイルの大きさ-8
            Public sWAVE As String      ' "WAVE"文字列
            Public sFmt As String       ' "fmt"文字列
            Public FmtSize As Integer
            Public FormatID As Short
            Public Channels As Short
            Public SamplesPerSec As Integer
            Public AvgBytesPerSec As Integer
            Public BlockSize As Short
            Public BitsPerSample As Short
            Public sData As String
            Public DataSize As Integer

            ''' <summary>
            ''' Resets every field; AvgBytesPerSec, BlockSize, DataSize and RiffSize stay 0 until
            ''' SetVariable runs.
            ''' </summary>
            Public Sub SetFixValue(Optional ByVal pSamplesRate As Integer = 44100, Optional ByVal pBitsPerSample As Short = 16, Optional ByVal pChannels As Short = 1)
                Me.sRIFF = "RIFF"
                Me.RiffSize = 0
                Me.sWAVE = "WAVE"
                Me.sFmt = "fmt "
                Me.FmtSize = 16
                Me.FormatID = 1
                Me.Channels = pChannels
                Me.SamplesPerSec = pSamplesRate
                Me.AvgBytesPerSec = 0
                Me.BlockSize = 0
                Me.BitsPerSample = pBitsPerSample
                Me.sData = "data"
                Me.DataSize = 0
            End Sub

            ''' <summary>
            ''' pDataArrayLength counts samples. At 8 bits, 500 samples give DataSize 500 and
            ''' RiffSize 536.
            ''' </summary>
            Public Sub SetVariable(ByVal pDataArrayLength As Integer)
                '計算
                '1 byte あたり 1 で
                Me.AvgBytesPerSec = CInt(Me.Channels * Me.SamplesPerSec * Me.BitsPerSample / 8)


                ' Bit depths other than 8 or 16 leave BlockSize and DataSize unchanged.
                If Me.BitsPerSample = 16 Then
                    Me.BlockSize = CShort(2 * Me.Channels)
                    Me.DataSize = CInt(pDataArrayLength * 2)
                ElseIf Me.BitsPerSample = 8 Then
                    Me.BlockSize = CShort(1 * Me.Channels)
                    Me.DataSize = CInt(pDataArrayLength * 1)
                End If

                ' Matches the RiffSize WriteWave computes: DataSize plus the 36 header bytes after
                ' the first 8.
                Me.RiffSize = CInt(Me.DataSize + 36)

            End Sub


        End Structure

        ''' <summary>
        ''' Holds one byte array per header field, plus the sample bytes in Data.
        ''' </summary>
        Public Structure WaveDataByte
            Public sRIFF() As Byte
            Public RiffSize() As Byte
            Public sWAVE() As Byte
            Public sFmt() As Byte
            Public FmtSize() As Byte
            Public FormatID() As Byte
            Public Channels() As Byte
            Public SamplesPerSec() As Byte
            Public AvgBytesPerSec() As Byte
            Public BlockSize() As Byte
            Public BitsPerSample() As Byte
            Public sData() As Byte
            Public DataSize() As Byte
            Public Data() As Byte


            ''' <summary>
            ''' ReDim x(3) gives 4 bytes and x(1) gives 2, so the header arrays total 44 bytes;
            ''' ReadWave sizes Data separately.
            ''' </summary>
            Public Sub SetFix()

                ReDim Me.sRIFF(3)
                ReDim Me.RiffSize(3)
                ReDim Me.sWAVE(3)

                ReDim sFmt(3)
                ReDim FmtSize(3)
                ReDim FormatID(1)

                ReDim Channels(1)
                ReDim SamplesPerSec(3)
                ReDim AvgBytesPerSec(3)
                ReDim BlockSize(1)
                ReDim BitsPerSample(1)
                ReDim sData(3)
                ReDim DataSize(3)

            End Sub

        End Structure

    End Class

End Namespace
