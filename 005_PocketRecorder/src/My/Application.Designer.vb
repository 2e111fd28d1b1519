Namespace My

    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.PocketRecorder.fMain
        End Sub
    End Class
End Namespace
