''' <summary>
''' Log window for FTP runs: the OK button closes it with an OK result. On load it stays on top and
''' centres itself on its screen, for example at a top of (768 - 300) / 2 = 234 on a screen 768
''' pixels high.
''' </summary>
Public Class fFtpLog

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub RichTextBox1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtFtpLog.TextChanged

    End Sub


    Private Sub fFtpLog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.TopMost = True

        Me.Top = CInt((System.Windows.Forms.Screen.GetBounds(Me).Height - Me.Height) / 2)
        Me.Left = CInt((System.Windows.Forms.Screen.GetBounds(Me).Width - Me.Width) / 2)

    End Sub
End Class
