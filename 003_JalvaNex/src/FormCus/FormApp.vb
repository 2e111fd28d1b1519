' Thin wrappers over Windows Forms and threading calls for message pumping, pauses, cursors, the
' clipboard and screen size. A private method searches a form for its first focusable control.
Namespace FormCus
Public Class FormApp


    Public Sub DoEvents()
        ' Processes pending window messages, so the UI can repaint and respond during a long loop
        ' on the UI thread.
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Sleep　ミリ秒単位
    ''' </summary>
    ''' <param name="Stopミリ秒"></param>
    ''' <remarks></remarks>
    Public Sub Sleep(ByVal Stopミリ秒 As Integer)
        ' Blocks the calling thread; on the UI thread the window does not respond until it
        ' returns.
        System.Threading.Thread.Sleep(Stopミリ秒)
    End Sub
    Public Sub Cursors(ByVal pForm As Form, ByVal pCursors As System.Windows.Forms.Cursor)
        pForm.Cursor = pCursors
    End Sub
    Public Sub SetClicpBord(ByVal pVal As String)
        ' True keeps the text on the clipboard after the application exits.
        System.Windows.Forms.Clipboard.SetDataObject(pVal, True)
    End Sub
    Public Function GetClipBoard()
        ' Returns only text, and "" when the clipboard holds no text.
        Return System.Windows.Forms.Clipboard.GetText()
    End Function
    Public Function ScreenWith(ByVal pForm As Form) As Integer
        ' Gives the bounds of the whole screen that shows the form, not its working area.
        Return System.Windows.Forms.Screen.GetBounds(pForm).Width
    End Function
    Public Function ScreenHeight(ByVal pForm As Form) As Integer
        Return System.Windows.Forms.Screen.GetBounds(pForm).Height
    End Function

    ''' <summary>
    ''' フォーカスを受取可能な一番上のコントロールを取得する
    ''' </summary>
    ''' <param name="pBase"></param>
    ''' <param name="pFirstCtl"></param>
    Private Sub GetFirstFocusControl(ByVal pBase As Object, ByRef pFirstCtl As System.Windows.Forms.Control)
        ' pFirstCtl is both the result and the stop flag: callers pass Nothing, and once it is
        ' set, further recursive calls return at once. The search goes depth first through
        ' Controls in collection order and takes the first visible tab-stop control whose TabIndex
        ' is 0.
        Try
            If Not pFirstCtl Is Nothing Then Exit Sub

            Dim ctl As System.Windows.Forms.Control = Nothing
            Dim c As Object
            For Each c In pBase.Controls
                ctl = CType(c, System.Windows.Forms.Control)
                If ctl.Visible = True And _
                    ctl.TabStop = True And _
                    ctl.TabIndex = 0 Then
                    pFirstCtl = ctl
                    Exit Sub
                End If
                If ctl.Controls.Count > 0 Then Me.GetFirstFocusControl(ctl, pFirstCtl)
            Next
        Catch ex As System.Exception
            Dim myExp As New JalvaNex.ExceptionCus.MyException(Nothing, ex)
        End Try
    End Sub
End Class
End Namespace
