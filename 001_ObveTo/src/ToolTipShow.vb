''' <summary>
''' ToolTip.Show for the controls' value tips and PocketRecorder's help icons. Under Mono it throws
''' InvalidCastException for a control hosted in a ToolStripDropDown; the tip is then left out (a
''' hover still shows a set tooltip) and the control goes on.
''' </summary>
Public Module ToolTipShow
    <System.Runtime.CompilerServices.Extension>
    Public Sub ShowTip(ByVal pToolTip As ToolTip, ByVal pText As String, ByVal pControl As Control)
        Try
            pToolTip.Show(pText, pControl)
        Catch ex As InvalidCastException
        End Try
    End Sub
End Module
