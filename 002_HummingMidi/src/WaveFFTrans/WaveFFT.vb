' Estimates the pitch of a short block of two-channel audio. Both channels go through one complex
' FFT, and the absolute values of the two results are summed per array element. The sums are
' rescaled against their own spread and scanned upward from the start note's index for the first
' peak above the block's mean level. The constructor fixes the bin width and the search range, so
' it must run before GetFrequency; the parameterless constructor leaves them all zero.
' GetFrequency returns a frequency in Hz, 0 for silence, noise or no peak, or -1 after an error,
' and it stores the peak's level in decibels for GetMaxPower to read afterwards.
Imports System.Text
Imports System.IO

Namespace WaveFFTrans
    Friend Class WaveFFT
        ''' <summary>
        ''' Sign values for Four1's Isign argument: 1 runs the forward transform and -1 the reverse
        ''' one.
        ''' </summary>
        Public Const FFT_FORWARD As Integer = 1
        Public Const FFT_REVERSE As Integer = -1

        ''' <summary>
        ''' When set, GetFrequency writes a tab-separated dump of each analysed block to a dbgdata
        ''' folder beside the executable, except for calls whose pIdx is -1.
        ''' </summary>
        Public DebugDataTextOut_Detail As Boolean = False

        ''' <summary>
        ''' Array index where the peak search and the final range check start, set by the
        ''' constructor to the start note's value from scale divided by _Tick and truncated.
        ''' </summary>
        Private FFT_START As Integer 'フーリエ変換開始インデックス C2から
        Private FFT_STOP As Integer 'フーリエ変換停止インデックス B6まで

        ''' <summary>
        ''' Hz per array index, the sampling rate over FFtSampleSize, e.g. 44100 / 4096 ≈ 10.77;
        ''' GetFrequency multiplies the winning index by it.
        ''' </summary>
        Private _Tick As Double

        ''' <summary>
        ''' Edges of the searchable range in Hz, snapped down to whole indices: with _Tick 10.77 and
        ''' a start value of 110, FFT_START is Int(10.21) = 10 and minHz is 107.7.
        ''' </summary>
        Public ReadOnly minHz As Double
        Public ReadOnly maxHz As Double

        ''' <summary>
        ''' Level of the last accepted peak in decibels; GetFrequency resets it to -100 at the start
        ''' of each call and whenever it finds nothing, and GetMaxPower reads it.
        ''' </summary>
        Public _logPower As Double


        Sub New(samplingRate As Integer, FFtSampleSize As Integer)
            _Tick = samplingRate / FFtSampleSize

            'WaveFFTの初期値はC2から
            FFT_START = Int(mCommon.mi.scale(mCommon.mi.IndexFromMnemonic(START_NOTE_NAME)) / _Tick)
            'WaveFFTの初期値はB6まで
            FFT_STOP = Int(mCommon.mi.scale(mCommon.mi.IndexFromMnemonic("B6")) / _Tick)

            minHz = FFT_START * _Tick
            maxHz = FFT_STOP * _Tick
            _logPower = -100
        End Sub

        Sub New()
        End Sub

        ' FFTを行う
        '----------------------------------------------------------
        Function GetFrequency(s0() As Short, s1() As Short, pThreadNo As Integer, pNoteIdx As Short, pIdx As Integer) As Double
            ' s0 and s1 are the two channels. s0's length must be a power of two, at least 100 and
            ' more than FFT_STOP + 30, and s1 must be at least as long as s0. pThreadNo, pNoteIdx
            ' and pIdx only name the debug dump file.
            Dim fftData0() As Double        '左chのフーリエ変換時系列データ

            Dim nPowMax As Double
            Dim nIdxMax As Integer

            Dim powerMax As Integer
            Dim powerValue As Double
            Dim maxPower As Double

            Dim lowCutPos As Integer

            Dim powerData() As Double
            Dim powerAveData As Double

            Dim fftReal0() As Double             'fftRealの複素数　0ch
            Dim fftReal1() As Double             'fftRealの複素数　1ch

            Dim bMaxPowOver As Boolean
            Dim powerEVPA As Double
            Dim bNoise As Boolean

            '-----------------------------------------------
            ReDim fftReal0(s0.Length - 1)        '0chデータ（複素数のうち実数部）
            ReDim fftReal1(s1.Length - 1)        '1chデータ（複素数のうち実数部）

            ' TwoFft replaces both arrays through ByRef with new ones twice the sample count long,
            ' holding interleaved real and imaginary parts, so the ReDims above only give it a
            ' starting reference.
            TwoFft(s0, s1, fftReal0, fftReal1)      '複素数bufferのフーリエobjectを作成。sampleLength=2倍

            nPowMax = -1
            nIdxMax = 0
            maxPower = 0
            ' lowCutPos is the 30-index width of the first peak-search window, and it also pads
            ' the analysed range: FFT_STOP + 60 elements here, FFT_STOP + 30 for the threshold and
            ' the dump.
            lowCutPos = 30
            _logPower = -100

            '-----------------------------------
            ReDim fftData0(FFT_STOP + lowCutPos * 2)          'フーリエ変換後のデータを入れる配列

            'フーリエ変換後の絶対値(power)を算出。パワースーム値も算出する
            powerAveData = 0
            ' Index 0 stays 0 but is still counted in the average below, which divides by all
            ' FFT_STOP + 61 elements.
            For i As Integer = 1 To fftData0.Length - 1
                fftData0(i) = (Math.Abs(fftReal0(i)) + Math.Abs(fftReal1(i))) '左右chのパワーの総和で算出
                powerAveData += fftData0(i)       'パワー総和
            Next
            powerAveData /= fftData0.Length       'パワー総和/サンプル数＝パワー平均

            'パワー値が取れなかった場合プログラムから抜ける
            '-----------------------------------------
            If powerAveData = 0 Then
                Return (0)
            End If

            'powerデータが取れた後の処理--------------------
            powerData = GetEVPA(fftData0, powerAveData)   'パワーデータの中身はEVPAに変更している

            '高すぎるパワー値のpowerData(i)があった場合はノイズとみなし無視。(発掘データ値に影響が無いように追加705f)
            bMaxPowOver = False
            ' powerAveData is rounded to a Long when passed to GetEVPA. If the mean rescaled value
            ' of indices 0 to 39 exceeds 100, the low end stands out from the spectrum as a whole,
            ' and the block is later rejected as noise.
            powerEVPA = 0
            For i As Integer = 0 To 39
                powerEVPA += powerData(i)
            Next
            powerEVPA /= 40          'パワー総和/サンプル数＝パワー平均

            If powerEVPA > 100 Then
                bMaxPowOver = True
            End If

            'Black Hole対策追加 
            '------------------------------------
            bNoise = False
            Dim pow As Double = 0
            Dim ct As Integer = 0

            ' Mean absolute value of the last 100 samples of s0; below 2 the block is taken as
            ' having gone quiet and is rejected.
            For i As Integer = s0.Length - 1 To s0.Length - 100 Step -1
                Dim tgtData As Integer
                tgtData = s0(i)
                pow += Math.Abs(tgtData)
                ct += 1
            Next i
            If (pow / ct < 2) Then
                bNoise = True
            End If


            'モニター用 
            '-----------------------------------------------
            powerValue = 0
            ' Threshold for the peak search: the sum over FFT_STOP + 31 indices is divided by
            ' FFT_STOP + 30, then rounded to a whole number by assignment to the Integer powerMax.
            For i As Integer = 0 To FFT_STOP + lowCutPos
                powerValue += powerData(i)   'モニター用 power合計値を求める
            Next
            powerValue /= (FFT_STOP + lowCutPos)
            powerMax = powerValue

            Dim debugOut As Boolean = False

            If DebugDataTextOut_Detail Then
                If pIdx <> -1 Then debugOut = True
            End If

            ' The dump is written before the noise checks return, so rejected blocks still leave a
            ' file, tagged @1 for the low-end test and @2 for the quiet-tail test.
            If debugOut Then
                Dim sb As New StringBuilder
                Dim flag As String = ""
                If bMaxPowOver Then
                    flag += "@1"
                End If

                If bNoise Then
                    flag += "@2"
                End If


                For idx As Integer = 0 To FFT_STOP + lowCutPos    'Debug取得
                    sb.Append(idx & vbTab _
                            & CInt(s0(idx)) & vbTab _
                            & fftReal0(idx) & vbTab _
                            & fftReal1(idx) & vbTab _
                            & (Math.Abs(fftReal0(idx)) + Math.Abs(fftReal1(idx))) & vbTab _
                            & powerData(idx) & vbTab _
                            & CInt(powerMax) & vbCrLf)
                Next

                Dim outpath As String = GetExeAppPath() & "\dbgdata"
                If Not Directory.Exists(outpath) Then
                    Directory.CreateDirectory(outpath)
                End If
                File.WriteAllText(outpath & "\fftdata" & pThreadNo & "-" & pNoteIdx.ToString("000") & "-" & pIdx.ToString("000") & flag & ".txt", sb.ToString)
            End If


            If (bMaxPowOver Or bNoise) Then
                Return (0)
            End If

            Dim bPick As Boolean

            bPick = False
            Try
                ' The loop variable is reassigned to each window's peak, so the next pass starts
                ' just past it. The first window is 30 indices wide and later ones are half the
                ' current index wide; e.g. at index 40 the window covers 40 to 59.
                For i As Integer = FFT_START To FFT_STOP
                    If (i <> FFT_START) Then
                        lowCutPos = Int(i / 2)
                    End If
                    i = GetMaxValIdx(powerData, i, lowCutPos)

                    ' Once a peak is taken, the first later window whose maximum falls below the
                    ' threshold ends the search, so the lowest qualifying peak wins rather than
                    ' the largest one.
                    If bPick AndAlso powerData(i) < powerMax Then
                        Exit For
                    ElseIf powerData(i) >= powerMax Then
                        If Not bPick Then

                            ' The first qualifying peak is refined with a second window, half its
                            ' index wide and starting at the peak itself.
                            lowCutPos = Int(i / 2)
                            'primaly(2)-----------------------------------
                            i = GetMaxValIdx(powerData, i, lowCutPos)

                            nIdxMax = i
                            nPowMax = powerData(i)
                            maxPower = nPowMax
                            If maxPower >= 10 Then
                                ' Decibels relative to 2^30: a peak of 100 gives 10 × log10(10000
                                ' / 1073741824) ≈ -50.3, while values under 10 are floored at
                                ' -100.
                                maxPower = Math.Log10((maxPower ^ 2) / 1073741824.0) * 10.0
                            Else
                                maxPower = -100
                            End If

                            _logPower = maxPower
                            '-------------------------------------------
                            '可聴域程度だけとる
                            bPick = True

                            ' A refined peak past FFT_STOP ends the loop at once, so the returned
                            ' frequency may then lie above maxHz.
                            If i > FFT_STOP Then
                                Exit For
                            End If
                        End If
                    End If
                Next

                If Not bPick Then
                    _logPower = -100
                    Return (0)
                End If

                ' GetMaxValIdx returns either an index at or after its start or 0, so nIdxMax
                ' falls below FFT_START only when a window held nothing above 0.
                If nIdxMax < FFT_START Then
                    _logPower = -100
                    Return (0)
                End If
                ' Converts the index to Hz; e.g. index 22 with _Tick 10.77 returns about 236.9.
                Return (nIdxMax * _Tick)

            Catch ex As Exception
                ' After an exception the message is shown and control reaches Return -1 below, so
                ' -1 marks a failure, distinct from 0 for no pitch.
                MsgBox(ex.Message, , "GetFrequency")
            Finally
                fftReal0 = Nothing
                fftReal1 = Nothing
                fftData0 = Nothing            '/fftを解除
                powerData = Nothing
            End Try
            Return -1

        End Function

        ''' <summary>
        ''' Returns the decibel level stored by the most recent GetFrequency call, or -100 when that
        ''' call found no peak, so it is only meaningful after GetFrequency.
        ''' </summary>
        Function GetMaxPower() As Double
            Dim ans As Double
            Try
                ans = _logPower
            Catch ex As Exception
                MsgBox(ex.Message, , "GetMaxPower")
            End Try
            Return (ans)
        End Function

        ''' <summary>
        ''' Turns each element into its distance from the average as a percentage of the root mean
        ''' square distance. With values 0, 2 and 4 and an average of 2, the distances are 2, 0 and
        ''' 2, their RMS is 1.633, and the results are 122.5, 0 and 122.5. The average is held as a
        ''' Long, so fractions are rounded away. When every element equals the average the spread is
        ''' 0 and each result is 0/0, which is NaN.
        ''' </summary>
        Public Function GetEVPA(pFftData As Array, Optional pAverage As Long = Long.MaxValue) As Array
            Dim ave As Long
            Dim fftData As Double
            Dim ans() As Double


            Dim sig As Double = 0
            Dim sigData() As Double

            ReDim sigData(pFftData.Length - 1)

            ReDim ans(pFftData.Length - 1)
            ave = 0
            If pAverage = Long.MaxValue Then
                For i As Long = 0 To pFftData.Length - 1
                    ave += pFftData(i)
                Next i

                ave /= pFftData.Length
            Else
                ave = pAverage
            End If

            fftData = 0
            For i As Integer = 0 To pFftData.Length - 1
                fftData = pFftData(i) - ave
                sigData(i) = Math.Abs(fftData)
                sig += (sigData(i)) ^ 2
            Next i

            sig /= pFftData.Length
            sig = Math.Sqrt(sig)
            For i As Integer = 0 To pFftData.Length - 1
                ans(i) = (sigData(i) / sig) * 100
            Next
            Erase sigData
            Return ans
        End Function

        ''' <summary>
        ''' Returns the index of the largest element in the pLen slots starting at pStartPos, the
        ''' earliest one on ties, and stops at the array's end. If no element is above 0 it returns
        ''' 0, not pStartPos.
        ''' </summary>
        Public Function GetMaxValIdx(pArr As Array, pStartPos As Integer, pLen As Short) As Integer
            Dim pos As Integer = 0
            Dim peakVal As Double = 0
            For i As Integer = pStartPos To pStartPos + pLen - 1
                If (i > pArr.Length - 1) Then
                    Exit For

                End If
                If pArr(i) > peakVal Then
                    pos = i
                    peakVal = pArr(i)
                End If
            Next i
            Return pos
        End Function

        ''' <summary>
        ''' Same window scan as GetMaxValIdx, but it returns the peak value itself, or 0 when
        ''' nothing in the window is above 0.
        ''' </summary>
        Public Function GetMaxVal(pArr As Array, pStartPos As Long, pLen As Short) As Double
            Dim peakVal As Double = 0
            Dim currentVal As Double = 0
            For i As Integer = pStartPos To pStartPos + pLen - 1
                If (i > pArr.Length - 1) Then
                    Exit For

                End If
                currentVal = pArr(i)
                If (currentVal > peakVal) Then
                    peakVal = currentVal
                End If
            Next i
            Return peakVal
        End Function

        '----------------------------------------------------
        'freq計算
        '
        ' NOt responsible for preparing the Data array in verifying the sizes
        Private Sub Four1(ByVal Data() As Double, ByVal Isign As Integer)
            'Replaces data by its discrete Fourier transform if isign is input as 1; 
            'replaces data by its inverse discrete Fourier transform, multiplied by 
            'n, if isign is input as -1. data is a complex array of length n stored as a 
            'real array
            Dim NN As Integer = Data.Length

            ' THe following code does a "Bit Reversal Sorting Method" of reordering the Data array
            ' this algorithm is well known, so I'm not going to comment on it any, see numerical Recipes in C for details
            Dim j As Integer = 0
            ' Data holds NN / 2 complex points as real and imaginary pairs, and NN / 2 must be a
            ' power of two for j to walk the bit-reversed order. Each pair i is swapped with pair
            ' j only when j > i, so no swap is undone later.
            For i As Integer = 0 To NN - 2 Step 2
                Dim m As Integer
                If j > i Then
                    Dim Dtemp As Double = Data(j)
                    Data(j) = Data(i)
                    Data(i) = Dtemp
                    Dtemp = Data(j + 1)
                    Data(j + 1) = Data(i + 1)
                    Data(i + 1) = Dtemp
                End If

                m = NN >> 1
                ' Advances j by one in bit-reversed order: set bits are cleared from the top down
                ' until a clear one is found and set.
                While m >= 2 AndAlso j > m - 1
                    j -= m
                    m >>= 1
                End While

                j += m
            Next

            ' The basic Idea here is that a 1 point Transform of any signal equals that signal
            ' next Recursion is used to combine the 1's into 2's, the 2's into 4's, and so on...
            Dim mmax As Integer = 2
            ' Merges transforms of mmax / 2 complex points into ones twice as long until the whole
            ' array is a single transform.
            Do While NN > mmax
                Dim istep As Integer = mmax * 2
                Dim Theta As Double = Isign * (2 * Math.PI / mmax)
                Dim Wtemp As Double = System.Math.Sin(0.5 * Theta)
                ' wpr is cos(Theta) - 1 written as -2 sin²(Theta / 2), which keeps precision for
                ' small angles; wr and wi then step the twiddle factor by recurrence instead of
                ' calling Cos and Sin for every point.
                Dim wpr As Double = -2 * Wtemp * Wtemp
                Dim wpi As Double = System.Math.Sin(Theta)
                Dim wr As Double = 1
                Dim wi As Double = 0
                Dim m As Integer = 1

                Do While m < mmax
                    ' Indices are zero-based, so m - 1 is the real slot of the m-th complex
                    ' element; each butterfly combines element i with the one mmax doubles further
                    ' on.
                    For i As Integer = m - 1 To NN - 1 Step istep
                        j = i + mmax

                        Dim TempR As Double = wr * Data(j) - wi * Data(j + 1)
                        Dim TempI As Double = wr * Data(j + 1) + wi * Data(j)

                        Data(j) = Data(i) - TempR
                        Data(j + 1) = Data(i + 1) - TempI
                        Data(i) += TempR
                        Data(i + 1) += TempI
                    Next

                    Wtemp = wr
                    wr = Wtemp * wpr - wi * wpi + wr
                    wi = wi * wpr + Wtemp * wpi + wi

                    m += 2
                Loop

                mmax = istep
            Loop
        End Sub

        ' Takes two independant Real Data sets and does the fft on both of them simultaneously
        Private Sub TwoFft(ByVal Data1() As Short, ByVal Data2() As Short, ByRef Fft1() As Double, ByRef Fft2() As Double)
            ' Data1's length must be a power of two, and Data2 must be at least as long. Data1
            ' fills the real slots and Data2 the imaginary ones, so one complex transform covers
            ' both.
            Dim sDat As Integer = Data1.Length
            Dim NN As Integer = 2 * sDat

            ReDim Fft1(NN - 1)
            ReDim Fft2(NN - 1)

            ' pack Data into complex array for Fft
            Dim samp As Integer = 1
            For j As Integer = 0 To sDat - 1
                Fft1(samp - 1) = Data1(j)
                Fft1(samp) = Data2(j)

                samp += 2
            Next

            ' Fft the packed array
            Four1(Fft1, 1)

            ' separate into two Fft results
            Fft2(0) = Fft1(1)
            ' Both inputs are real, so each one's zero-frequency term is real: the packed term's
            ' real part belongs to Data1 and its imaginary part to Data2.
            Fft1(1) = 0
            Fft2(1) = 0

            Dim lHzMAX As Integer = sDat
            ' Hz is an array index stepping by two, one complex bin per step, paired with its
            ' mirror at NN - Hz. Half the sum and half the difference of the two bins recover each
            ' signal's spectrum, and the mirror slots get the complex conjugate, as real inputs
            ' require.
            For Hz As Integer = 2 To lHzMAX Step 2
                Dim N2plusRe As Double = 0.5 * (Fft1(Hz) + Fft1(NN - Hz))
                Dim N2minusRe As Double = 0.5 * (Fft1(Hz) - Fft1(NN - Hz))

                Dim N2plusIm As Double = 0.5 * (Fft1(Hz + 1) + Fft1(NN + 1 - Hz))
                Dim N2minusIm As Double = 0.5 * (Fft1(Hz + 1) - Fft1(NN + 1 - Hz))

                Fft1(Hz) = N2plusRe
                Fft1(Hz + 1) = N2minusIm
                Fft1(NN - Hz) = N2plusRe
                Fft1(NN + 1 - Hz) = -N2minusIm

                Fft2(Hz) = N2plusIm
                Fft2(Hz + 1) = -N2minusRe
                Fft2(NN - Hz) = N2plusIm
                Fft2(NN + 1 - Hz) = N2minusRe
            Next
        End Sub

        '-------------------------------------------------------------------
        Private Sub RealFt(ByVal Data() As Double, ByVal Isign As Integer)
            ' calculates the Fourier Transform of a set of 2N Real-valued Data points.
            ' Replaces this Data (which is stored in array Data[1..2N] by the positive 
            ' frequency half of its complex Fourier Transform. The real-valued first 
            ' and last components of the complex Transform are returned as elements 
            ' Data[1] and Data[2], respectively. N must be a power of 2. This routine 
            ' also calculates the inverse Transform of a complex Data array if it is then 
            ' Made available via the inverse FFT. Namely, isign is input as-1, and the routine 
            ' Thereby Performs an inverse Transform.
            Dim NN As Integer = Data.Length
            Dim wr As Double
            Dim wi As Double
            Dim wpr As Double
            Dim wpi As Double
            Dim Wtemp As Double
            Dim Theta As Double
            Dim C2 As Double
            Dim C1 As Double = 0.5

            ' Theta is the angle step for NN / 2 complex points, and its sign flips for the
            ' inverse. The forward case transforms first and then untangles, while the inverse
            ' untangles first and transforms last.
            Theta = Math.PI / (NN >> 1)

            If Isign = 1 Then
                C2 = -0.5
                Four1(Data, 1)
            Else
                C2 = 0.5
                Theta = -Theta
            End If

            Wtemp = System.Math.Sin(0.5 * Theta)
            wpr = -2 * Wtemp * Wtemp
            wpi = System.Math.Sin(Theta)

            ' The loop below starts at i = 1, so the twiddle factor starts one step in, at cos
            ' Theta and sin Theta.
            wr = 1 + wpr
            wi = wpi

            ' Each pass pairs element i with its mirror at NN - 2i, splits them into the two
            ' half-length spectra h1 and h2, and recombines them with the twiddle factor.
            For i As Integer = 1 To (NN >> 2) - 1
                Dim i1 As Integer = i + i
                Dim i2 As Integer = i1 + 1
                Dim i3 As Integer = NN - i1
                Dim i4 As Integer = i3 + 1

                Dim h1r As Double = C1 * (Data(i1) + Data(i3))
                Dim h1i As Double = C1 * (Data(i2) - Data(i4))
                Dim h2r As Double = -C2 * (Data(i2) + Data(i4))
                Dim h2i As Double = C2 * (Data(i1) - Data(i3))

                Data(i1) = h1r + wr * h2r - wi * h2i
                Data(i2) = h1i + wr * h2i + wi * h2r
                Data(i3) = h1r - wr * h2r + wi * h2i
                Data(i4) = -h1i + wr * h2i + wi * h2r

                Wtemp = wr

                wr = Wtemp * wpr - wi * wpi + wr
                wi = wi * wpr + Wtemp * wpi + wi
            Next

            If Isign = 1 Then
                Dim DataRec As Double = Data(0)
                Data(0) = DataRec + Data(1)
                Data(1) = DataRec - Data(1)
            Else
                Dim DataRec As Double = Data(0)
                Data(0) = C1 * (DataRec + Data(1))
                Data(1) = C1 * (DataRec - Data(1))
                Four1(Data, -1)
            End If
        End Sub
    End Class
End Namespace
