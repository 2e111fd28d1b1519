''' <summary>Test data and helpers shared by the tests.</summary>
Public Module Helpers
    Public ReadOnly StartupPath As String = Application.StartupPath

    ''' <summary>Writes a PCM WAV of tones (Hz, seconds; 0 Hz is silence).</summary>
    Public Function MakeWav(ByVal pPath As String, ByVal pRate As Integer, ByVal pBits As Integer, ByVal pChannels As Integer, ParamArray pTones As Double()) As String
        Dim lBytes As New List(Of Byte)
        For i As Integer = 0 To pTones.Length - 1 Step 2
            Dim lCount As Integer = CInt(pTones(i + 1) * pRate)
            For n As Integer = 0 To lCount - 1
                Dim v As Double = If(pTones(i) = 0, 0, 0.6 * Math.Sin(2 * Math.PI * pTones(i) * n / pRate))
                For c As Integer = 1 To pChannels
                    If pBits = 8 Then lBytes.Add(CByte(128 + Math.Round(v * 127))) Else lBytes.AddRange(BitConverter.GetBytes(CShort(Math.Round(v * 32767))))
                Next
            Next
        Next
        Using w As New BinaryWriter(File.Create(pPath))
            w.Write("RIFF".ToCharArray) : w.Write(36 + lBytes.Count) : w.Write("WAVEfmt ".ToCharArray) : w.Write(16)
            w.Write(CShort(1)) : w.Write(CShort(pChannels)) : w.Write(pRate) : w.Write(pRate * pChannels * pBits \ 8)
            w.Write(CShort(pChannels * pBits \ 8)) : w.Write(CShort(pBits)) : w.Write("data".ToCharArray) : w.Write(lBytes.Count)
            w.Write(lBytes.ToArray)
        End Using
        Return pPath
    End Function

    ''' <summary>Rewrites a WAV of MakeWav with an 18-byte "fmt " chunk and a "LIST" chunk of 5513 bytes (and its pad byte) before "data".</summary>
    Public Function WithExtraChunks(ByVal pPath As String) As String
        Dim b As Byte() = File.ReadAllBytes(pPath)
        Using w As New BinaryWriter(File.Create(pPath))
            w.Write(b, 0, 4) : w.Write(b.Length - 8 + 2 + 8 + 5514) : w.Write(b, 8, 8) : w.Write(18) : w.Write(b, 20, 16) : w.Write(CShort(0))
            w.Write("LIST".ToCharArray) : w.Write(5513) : w.Write("INFO".ToCharArray) : w.Write(New Byte(5509) {})
            w.Write(b, 36, b.Length - 36)
        End Using
        Return pPath
    End Function

    ''' <summary>The note numbers of a MIDI file's note-on events, in order.</summary>
    Public Function MidiNotes(ByVal pPath As String) As List(Of Integer)
        Dim b As Byte() = File.ReadAllBytes(pPath)
        Dim lNotes As New List(Of Integer)
        For i As Integer = 0 To b.Length - 3
            If b(i) = &H90 AndAlso b(i + 2) > 0 Then lNotes.Add(b(i + 1))
        Next
        Return lNotes
    End Function
End Module

''' <summary>Driving forms as a user does: waiting with the message loop running, answering modal windows.</summary>
Public Module Ui
    ''' <summary>Lets the program's timers and messages run for pMs milliseconds.</summary>
    Public Sub Pump(ByVal pMs As Integer)
        Dim lEnd As DateTime = DateTime.Now.AddMilliseconds(pMs)
        Do While DateTime.Now < lEnd
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
    End Sub

    ''' <summary>Pumps in steps of 100 ms until pDone is true, for pSteps steps at most.</summary>
    Public Sub PumpUntil(ByVal pDone As Func(Of Boolean), ByVal pSteps As Integer)
        For i As Integer = 1 To pSteps
            Pump(100)
            If pDone() Then Exit For
        Next
    End Sub

    ''' <summary>
    ''' Runs pAction; the first modal window it opens (a MsgBox or a dialog) is handed to pAnswer.
    ''' Returns that window's text and message, or Nothing when none opened.
    ''' </summary>
    Public Function Answering(ByVal pAnswer As Action(Of Form), ByVal pAction As Action) As String
        Dim lSeen As String = Nothing
        Dim lTimer As New Timer With {.Interval = 300}
        AddHandler lTimer.Tick, Sub()
                                    Dim lForm As Form = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(f) f.Modal)
                                    If lForm Is Nothing Then Return
                                    lTimer.Stop()
                                    Dim lMessage = lForm.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                                    lSeen = lForm.Text & "|" & If(lMessage Is Nothing, "", lMessage.GetValue(lForm) & "|") & String.Join("|", AllControls(lForm).Select(Function(c) c.Text))
                                    pAnswer(lForm)
                                End Sub
        lTimer.Start()
        Try
            pAction()
            Pump(400)
        Finally
            lTimer.Stop()
        End Try
        Return lSeen
    End Function

    Public Function AllControls(ByVal pControl As Control) As IEnumerable(Of Control)
        Return pControl.Controls.Cast(Of Control).SelectMany(Function(c) {c}.Concat(AllControls(c)))
    End Function

    ''' <summary>Runs pAction in StartupPath/quiet, where a HisK2Lib.Config shows no MyException dialog and writes no file.</summary>
    Public Sub Quietly(ByVal pAction As Action)
        Dim lCurrent As String = Environment.CurrentDirectory
        Dim lDir As String = Directory.CreateDirectory(Path.Combine(StartupPath, "quiet")).FullName
        File.WriteAllText(Path.Combine(lDir, "HisK2Lib.Config"), "<r><MyExceptionUI><ShowDialog>False</ShowDialog><WriteErrorMsgText>False</WriteErrorMsgText></MyExceptionUI></r>")
        Try
            Environment.CurrentDirectory = lDir
            pAction()
        Finally
            Environment.CurrentDirectory = lCurrent
        End Try
    End Sub

    ''' <summary>Answers a MsgBox or dialog with pResult.</summary>
    Public Function Reply(ByVal pResult As DialogResult) As Action(Of Form)
        Return Sub(f) f.DialogResult = pResult
    End Function

    ''' <summary>Types pText as the file name of a file dialog and clicks its Open / Save button.</summary>
    Public Function TypeFileName(ByVal pText As String) As Action(Of Form)
        Return Sub(f)
                   AllControls(f).OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = pText
                   CType(f.AcceptButton, Button).PerformClick()
               End Sub
    End Function

    ''' <summary>A private member of the program (a field, or the property of a WithEvents field).</summary>
    Public Function Member(ByVal pObject As Object, ByVal pName As String) As Object
        Dim lFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance
        Dim lProperty = pObject.GetType.GetProperty(pName, lFlags)
        If lProperty IsNot Nothing Then Return lProperty.GetValue(pObject)
        Return pObject.GetType.GetField(pName, lFlags).GetValue(pObject)
    End Function

    ''' <summary>A left click at (pX, pY) on pControl, raised as the control raises it.</summary>
    Public Sub Click(ByVal pControl As Control, ByVal pX As Integer, ByVal pY As Integer, Optional ByVal pUp As Boolean = True)
        Dim lArgs As New MouseEventArgs(MouseButtons.Left, 1, pX, pY, 0)
        GetType(Control).GetMethod("OnMouseDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(pControl, {lArgs})
        If pUp Then GetType(Control).GetMethod("OnMouseUp", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(pControl, {lArgs})
    End Sub
End Module

Public Module StreamExtensions
    ''' <summary>The byte at pOffset of a resource stream.</summary>
    <Runtime.CompilerServices.Extension> Public Function ReadAndSkip(ByVal pStream As Stream, ByVal pOffset As Integer) As Integer
        pStream.Position = pOffset
        Return pStream.ReadByte
    End Function
End Module
