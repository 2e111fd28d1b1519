' Settings panel hosted in a split button's drop-down that copies recording and MIDI settings
' between shared fields on fMain and its controls. LoadConf fills the controls from those fields
' whenever the panel loads or its visibility changes. WriteConf, run from OK, writes the control
' values back to the fields and saves most of them through _Conf under "PRec"/"conf". Cancel only
' closes the drop-down, so unsaved edits are replaced at the next LoadConf. ParentControl and
' _Conf must be assigned before OK or Cancel is clicked.
Option Strict Off
Option Explicit On

Public Class InitTab
    ''' <summary>
    ''' Drop-down that hosts this panel; OK and Cancel both close it through this reference.
    ''' </summary>
    Public ParentControl As System.Windows.Forms.ToolStripSplitButton

    ''' <summary>
    ''' Settings store that WriteConf writes to; nothing in this class reads from it.
    ''' </summary>
    Public _Conf As JalvaNex.Xml.XmlIni

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ParentControl.HideDropDown()
    End Sub

    Private Sub InitTab_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        LoadConf()
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' Settings are written first, then _CreateMid is cleared, then the drop-down closes.
        WriteConf()

        '--------------------------------------------------------
        fMain._CreateMid = False
        '--------------------------------------------------------
        ParentControl.HideDropDown()
    End Sub

    Public Sub LoadConf()
        ' If _Hz matches none of the three rates, no option is set here and the previously checked
        ' one stays, so WriteConf saves that rate instead.
        If fMain._Hz = 44100 Then
            opt44100hz.Checked = True
        ElseIf fMain._Hz = 22050 Then
            opt22050hz.Checked = True
        ElseIf fMain._Hz = 11025 Then
            opt11025hz.Checked = True
        End If
        If fMain._Bits = 8 Then
            opt8bit.Checked = True
        ElseIf fMain._Bits = 16 Then
            opt16bit.Checked = True
        End If
        ' NumericUpDown throws when a value is outside Minimum..Maximum. The limits are 30–300 for
        ' tempo, 10–800 for sensitivity and 0–100 for FF_RR_Sec.
        txtTempo.Value = CDec(fMain._Tempo)
        chkKeyCChange.Checked = fMain._KeyCC

        txtPowerLimit.Value = CDec(fMain._PowerLimit)
        '--------------------------------------------------------
        Dim piano As New HummingMidi.MusicalVoice.KeyInterval()
        ' MIDI note numbers are shown as note names; WriteConf turns the names back into numbers
        ' with MidiIndex.
        cmbMiniNum.Text = piano.MnemonicFromMidiIdx(CShort(fMain._MiniMidiNum))
        cmbMaxiNum.Text = piano.MnemonicFromMidiIdx(CShort(fMain._MaxiMidiNum))
        piano = Nothing
        ' -------------------------------------------------------
        txtFF_RR_Sec.Value = CDec(fMain._FF_RR_Sec)
    End Sub

    Public Sub WriteConf()
        If opt44100hz.Checked Then
            fMain._Hz = 44100
        ElseIf opt22050hz.Checked Then
            fMain._Hz = 22050
        ElseIf opt11025hz.Checked Then
            fMain._Hz = 11025
        End If

        If opt8bit.Checked Then
            fMain._Bits = 8
        ElseIf opt16bit.Checked Then
            fMain._Bits = 16
        End If

        fMain._Tempo = CInt(txtTempo.Value)
        fMain._KeyCC = chkKeyCChange.Checked
        ' Value is Decimal, and CInt and CShort round to the nearest integer with halves going to
        ' even, so 120.5 becomes 120.
        fMain._PowerLimit = CType(txtPowerLimit.Value, Short)

        '--------------------------------------------------------
        Dim piano As New HummingMidi.MusicalVoice.KeyInterval()
        fMain._MiniMidiNum = piano.MidiIndex(cmbMiniNum.Text)
        ' The note range is stored only in fMain's fields; unlike the other settings, it is not
        ' written to _Conf.
        fMain._MaxiMidiNum = piano.MidiIndex(cmbMaxiNum.Text)
        ' -------------------------------------------------------
        _Conf.WrtXml("PRec", "conf", "Hz", CStr(fMain._Hz))
        _Conf.WrtXml("PRec", "conf", "Bits", CStr(fMain._Bits))
        _Conf.WrtXml("PRec", "conf", "Tempo", CStr(fMain._Tempo))
        _Conf.WrtXml("PRec", "conf", "PowerLimit", CStr(fMain._PowerLimit))
        ' CStr of a Boolean stores "True" or "False".
        _Conf.WrtXml("PRec", "conf", "KeyCC", CStr(fMain._KeyCC))

        ' FF_RR_Sec is copied and saved separately, after the other settings.
        fMain._FF_RR_Sec = CShort(txtFF_RR_Sec.Value)
        _Conf.WrtXml("PRec", "conf", "FF_RR_Sec", CStr(fMain._FF_RR_Sec))
    End Sub


    ''' <summary>
    ''' VisibleChanged fires when the panel is shown and again when it is hidden, so LoadConf also
    ''' runs on hide and the MIDI tab is selected each time.
    ''' </summary>
    Private Sub InitTab_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged
        LoadConf()
        TabCon.SelectedTab = TabMidi
    End Sub

    Private Sub btnPowerLimitInit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPowerLimitInit.Click
        ' 150 falls inside the 10–800 range of this control.
        txtPowerLimit.Value = 150
        txtPowerLimit.Focus()
    End Sub


    Private Sub picPowerLimit_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picPowerLimit.MouseDown
        ' Each picture handler shows its control's designer tooltip text through ShowTip when the
        ' mouse button is pressed.
        Dim msg As String = Me.ToolTip1.GetToolTip(picPowerLimit)
        ObveTo.ToolTipShow.ShowTip(Me.ToolTip1, msg, picPowerLimit)
    End Sub

    Private Sub picTempo_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picTempo.MouseDown
        Dim msg As String = Me.ToolTip1.GetToolTip(picTempo)
        ObveTo.ToolTipShow.ShowTip(Me.ToolTip1, msg, picTempo)
    End Sub

    Private Sub picMidiNumRange_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picMidiNumRange.MouseDown
        Dim msg As String = Me.ToolTip1.GetToolTip(picMidiNumRange)
        ObveTo.ToolTipShow.ShowTip(Me.ToolTip1, msg, picMidiNumRange)
    End Sub

    Private Sub picFF_RR_Sec_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picFF_RR_Sec.MouseDown
        Dim msg As String = Me.ToolTip1.GetToolTip(picFF_RR_Sec)
        ObveTo.ToolTipShow.ShowTip(Me.ToolTip1, msg, picFF_RR_Sec)
    End Sub

    Private Sub picSpeed_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picSpeed.MouseDown
        Dim msg As String = Me.ToolTip1.GetToolTip(picSpeed)
        ObveTo.ToolTipShow.ShowTip(Me.ToolTip1, msg, picSpeed)
    End Sub


End Class
