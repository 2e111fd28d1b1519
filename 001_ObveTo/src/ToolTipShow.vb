''' <summary>
''' ToolTip.Show for the controls' value tips. Under Mono it throws InvalidCastException for a
''' control hosted in a ToolStripDropDown; the tip is then left out and the control goes on.
''' </summary>
Friend Module ToolTipShow
    <System.Runtime.CompilerServices.Extension>
    Friend Sub ShowTip(ByVal pToolTip As ToolTip, ByVal pText As String, ByVal pControl As Control)
        Try
            pToolTip.Show(pText, pControl)
        Catch ex As InvalidCastException
        End Try
    End Sub
End Module
