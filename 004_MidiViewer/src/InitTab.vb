' Settings panel, hosted in a drop-down, for the path of an external editor program. Load and each
' visibility change refill the text box from MidiView._Path_Editer. OK stores the box into that
' field and passes it to _Conf.WrtXml before closing. Cancel only closes, so unsaved edits vanish
' on the next reload. The owner must set ParentControl and _Conf before the buttons are used.
Imports JalvaNex.Xml

Public Class InitTab
    ''' <summary>
    ''' Drop-down button that hosts this panel; the buttons show and hide its drop-down through it.
    ''' </summary>
    Public ParentControl As System.Windows.Forms.ToolStripDropDownButton           '親コントロール    
    Public _Conf As XmlIni

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.ParentControl.HideDropDown()
    End Sub

    Private Sub InitTab_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LoadConf()
    End Sub
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click

        ' Saving comes before hiding because hiding fires VisibleChanged, whose LoadConf would
        ' otherwise put the old path back in the box.
        WriteConf()
        Me.ParentControl.HideDropDown()
    End Sub
    Public Sub LoadConf()
        txtPath_Editer.Text = MidiView._Path_Editer
    End Sub
    Public Sub WriteConf()
        MidiView._Path_Editer = txtPath_Editer.Text
        _Conf.WrtXml("Viewer", "Conf", "MidiEditer", txtPath_Editer.Text)
    End Sub

    Private Sub InitTab_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        Call LoadConf()
        TabCon.SelectedTab = TabMidiEditer
    End Sub
    Private Sub btnClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClear.Click
        txtPath_Editer.Text = ""
    End Sub

    Private Sub btnOpenForlder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOpenForlder.Click
        With OpenFileDialog1
            .FileName = ""
            .InitialDirectory = System.Environment.GetFolderPath( _
        System.Environment.SpecialFolder.Personal)
            .Filter = "exe files (*.exe)|*.exe"
            If .ShowDialog() = System.Windows.Forms.DialogResult.Cancel Then
                Return
            End If
            ' Under Mono the drop-down closes while the dialog is in use: it is shown again (reloading
            ' the box) before the picked file is put in, so OK saves it.
            Me.ParentControl.ShowDropDown()
            txtPath_Editer.Text = .FileName

        End With
    End Sub
End Class
