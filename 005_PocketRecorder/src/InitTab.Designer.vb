<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class InitTab
    Inherits System.Windows.Forms.UserControl

    'UserControl はコンポーネント一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.TabCon = New System.Windows.Forms.TabControl
        Me.TabRecorder = New System.Windows.Forms.TabPage
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.opt16bit = New System.Windows.Forms.RadioButton
        Me.opt8bit = New System.Windows.Forms.RadioButton
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.opt11025hz = New System.Windows.Forms.RadioButton
        Me.opt22050hz = New System.Windows.Forms.RadioButton
        Me.opt44100hz = New System.Windows.Forms.RadioButton
        Me.TabMidi = New System.Windows.Forms.TabPage
        Me.picMidiNumRange = New System.Windows.Forms.PictureBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.cmbMaxiNum = New System.Windows.Forms.ComboBox
        Me.cmbMiniNum = New System.Windows.Forms.ComboBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.picTempo = New System.Windows.Forms.PictureBox
        Me.picPowerLimit = New System.Windows.Forms.PictureBox
        Me.btnPowerLimitInit = New System.Windows.Forms.Button
        Me.txtPowerLimit = New System.Windows.Forms.NumericUpDown
        Me.Label3 = New System.Windows.Forms.Label
        Me.chkKeyCChange = New System.Windows.Forms.CheckBox
        Me.txtTempo = New System.Windows.Forms.NumericUpDown
        Me.Label1 = New System.Windows.Forms.Label
        Me.TabPlayer = New System.Windows.Forms.TabPage
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.picSpeed = New System.Windows.Forms.PictureBox
        Me.Label16 = New System.Windows.Forms.Label
        Me.Label17 = New System.Windows.Forms.Label
        Me.Label15 = New System.Windows.Forms.Label
        Me.Label13 = New System.Windows.Forms.Label
        Me.Label14 = New System.Windows.Forms.Label
        Me.Label12 = New System.Windows.Forms.Label
        Me.Label11 = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.picFF_RR_Sec = New System.Windows.Forms.PictureBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.txtFF_RR_Sec = New System.Windows.Forms.NumericUpDown
        Me.Label5 = New System.Windows.Forms.Label
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.TabCon.SuspendLayout()
        Me.TabRecorder.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.TabMidi.SuspendLayout()
        CType(Me.picMidiNumRange, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picTempo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picPowerLimit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPowerLimit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTempo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPlayer.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        CType(Me.picSpeed, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picFF_RR_Sec, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtFF_RR_Sec, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TabCon
        '
        Me.TabCon.Controls.Add(Me.TabRecorder)
        Me.TabCon.Controls.Add(Me.TabMidi)
        Me.TabCon.Controls.Add(Me.TabPlayer)
        Me.TabCon.Location = New System.Drawing.Point(7, 5)
        Me.TabCon.Name = "TabCon"
        Me.TabCon.SelectedIndex = 0
        Me.TabCon.Size = New System.Drawing.Size(284, 150)
        Me.TabCon.TabIndex = 0
        '
        'TabRecorder
        '
        Me.TabRecorder.Controls.Add(Me.GroupBox2)
        Me.TabRecorder.Controls.Add(Me.GroupBox1)
        Me.TabRecorder.Location = New System.Drawing.Point(4, 21)
        Me.TabRecorder.Name = "TabRecorder"
        Me.TabRecorder.Padding = New System.Windows.Forms.Padding(3)
        Me.TabRecorder.Size = New System.Drawing.Size(276, 125)
        Me.TabRecorder.TabIndex = 0
        Me.TabRecorder.Text = "Recording"
        Me.TabRecorder.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.opt16bit)
        Me.GroupBox2.Controls.Add(Me.opt8bit)
        Me.GroupBox2.Location = New System.Drawing.Point(6, 60)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(260, 49)
        Me.GroupBox2.TabIndex = 1
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Bits"
        '
        'opt16bit
        '
        Me.opt16bit.AutoSize = True
        Me.opt16bit.Location = New System.Drawing.Point(102, 21)
        Me.opt16bit.Name = "opt16bit"
        Me.opt16bit.Size = New System.Drawing.Size(48, 16)
        Me.opt16bit.TabIndex = 1
        Me.opt16bit.TabStop = True
        Me.opt16bit.Text = "16bit"
        Me.opt16bit.UseVisualStyleBackColor = True
        '
        'opt8bit
        '
        Me.opt8bit.AutoSize = True
        Me.opt8bit.Location = New System.Drawing.Point(19, 21)
        Me.opt8bit.Name = "opt8bit"
        Me.opt8bit.Size = New System.Drawing.Size(42, 16)
        Me.opt8bit.TabIndex = 0
        Me.opt8bit.TabStop = True
        Me.opt8bit.Text = "8bit"
        Me.opt8bit.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.opt11025hz)
        Me.GroupBox1.Controls.Add(Me.opt22050hz)
        Me.GroupBox1.Controls.Add(Me.opt44100hz)
        Me.GroupBox1.Location = New System.Drawing.Point(6, 7)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(260, 49)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "SampleRate"
        '
        'opt11025hz
        '
        Me.opt11025hz.AutoSize = True
        Me.opt11025hz.Location = New System.Drawing.Point(181, 21)
        Me.opt11025hz.Name = "opt11025hz"
        Me.opt11025hz.Size = New System.Drawing.Size(64, 16)
        Me.opt11025hz.TabIndex = 2
        Me.opt11025hz.TabStop = True
        Me.opt11025hz.Text = "11025hz"
        Me.opt11025hz.UseVisualStyleBackColor = True
        '
        'opt22050hz
        '
        Me.opt22050hz.AutoSize = True
        Me.opt22050hz.Location = New System.Drawing.Point(102, 21)
        Me.opt22050hz.Name = "opt22050hz"
        Me.opt22050hz.Size = New System.Drawing.Size(64, 16)
        Me.opt22050hz.TabIndex = 1
        Me.opt22050hz.TabStop = True
        Me.opt22050hz.Text = "22050hz"
        Me.opt22050hz.UseVisualStyleBackColor = True
        '
        'opt44100hz
        '
        Me.opt44100hz.AutoSize = True
        Me.opt44100hz.Location = New System.Drawing.Point(19, 21)
        Me.opt44100hz.Name = "opt44100hz"
        Me.opt44100hz.Size = New System.Drawing.Size(64, 16)
        Me.opt44100hz.TabIndex = 0
        Me.opt44100hz.TabStop = True
        Me.opt44100hz.Text = "44100hz"
        Me.opt44100hz.UseVisualStyleBackColor = True
        '
        'TabMidi
        '
        Me.TabMidi.Controls.Add(Me.picMidiNumRange)
        Me.TabMidi.Controls.Add(Me.Label4)
        Me.TabMidi.Controls.Add(Me.cmbMaxiNum)
        Me.TabMidi.Controls.Add(Me.cmbMiniNum)
        Me.TabMidi.Controls.Add(Me.Label2)
        Me.TabMidi.Controls.Add(Me.picTempo)
        Me.TabMidi.Controls.Add(Me.picPowerLimit)
        Me.TabMidi.Controls.Add(Me.btnPowerLimitInit)
        Me.TabMidi.Controls.Add(Me.txtPowerLimit)
        Me.TabMidi.Controls.Add(Me.Label3)
        Me.TabMidi.Controls.Add(Me.chkKeyCChange)
        Me.TabMidi.Controls.Add(Me.txtTempo)
        Me.TabMidi.Controls.Add(Me.Label1)
        Me.TabMidi.Location = New System.Drawing.Point(4, 21)
        Me.TabMidi.Name = "TabMidi"
        Me.TabMidi.Padding = New System.Windows.Forms.Padding(3)
        Me.TabMidi.Size = New System.Drawing.Size(276, 125)
        Me.TabMidi.TabIndex = 1
        Me.TabMidi.Text = "MidiCreater"
        Me.TabMidi.UseVisualStyleBackColor = True
        '
        'picMidiNumRange
        '
        Me.picMidiNumRange.Image = My.Resources.Resources.Help
        Me.picMidiNumRange.Location = New System.Drawing.Point(76, 62)
        Me.picMidiNumRange.Name = "picMidiNumRange"
        Me.picMidiNumRange.Size = New System.Drawing.Size(22, 18)
        Me.picMidiNumRange.TabIndex = 12
        Me.picMidiNumRange.TabStop = False
        Me.ToolTip1.SetToolTip(Me.picMidiNumRange, "・音程範囲を指定すると、不要な音を除外することができます。" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "・MidiViewerで" & _
                "、画面を見ながら、赤い横線の移動で設定できる様にして" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "いま" & _
                "す。" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "・但し、この設定は、曲ごとに結構範囲が異" & _
                "なる為、設定を保存して" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "いません。")
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(166, 65)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(17, 12)
        Me.Label4.TabIndex = 11
        Me.Label4.Text = "～"
        '
        'cmbMaxiNum
        '
        Me.cmbMaxiNum.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbMaxiNum.FormattingEnabled = True
        Me.cmbMaxiNum.Items.AddRange(New Object() {"C4", "C4#", "D4", "D4#", "E4", "F4", "F4#", "G4", "G4#", "A4", "A4#", "B4", "C5", "C5#", "D5", "D5#", "E5", "F5", "F5#", "G5", "G5#", "A5", "A5#", "B5", "C6", "C6#", "D6", "D6#", "E6", "F6", "F6#", "G6", "G6#", "A6" & _
                    "", "A6#", "B6"})
        Me.cmbMaxiNum.Location = New System.Drawing.Point(189, 62)
        Me.cmbMaxiNum.Name = "cmbMaxiNum"
        Me.cmbMaxiNum.Size = New System.Drawing.Size(58, 20)
        Me.cmbMaxiNum.TabIndex = 10
        '
        'cmbMiniNum
        '
        Me.cmbMiniNum.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbMiniNum.FormattingEnabled = True
        Me.cmbMiniNum.Items.AddRange(New Object() {"D1", "D1#", "E1", "F1", "F1#", "G1", "G1#", "A1", "A1#", "B1", "C2", "C2#", "D2", "D2#", "E2", "F2", "F2#", "G2", "G2#", "A2", "A2#", "B2", "C3", "C3#", "D3", "D3#", "E3", "F3", "F3#", "G3", "G3#", "A3", "A3#"})
        Me.cmbMiniNum.Location = New System.Drawing.Point(101, 62)
        Me.cmbMiniNum.Name = "cmbMiniNum"
        Me.cmbMiniNum.Size = New System.Drawing.Size(58, 20)
        Me.cmbMiniNum.TabIndex = 9
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(18, 65)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(59, 12)
        Me.Label2.TabIndex = 8
        Me.Label2.Text = "音程範囲："
        '
        'picTempo
        '
        Me.picTempo.Image = My.Resources.Resources.Help
        Me.picTempo.Location = New System.Drawing.Point(76, 12)
        Me.picTempo.Name = "picTempo"
        Me.picTempo.Size = New System.Drawing.Size(22, 18)
        Me.picTempo.TabIndex = 7
        Me.picTempo.TabStop = False
        Me.ToolTip1.SetToolTip(Me.picTempo, "録音時のTempoを指定します。メトロノームを使って録音した直後は、" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "メトロノームのTempoが自動的" & _
                "に入力されています。" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "この値を録音時のTe" & _
                "mpoに合わせておくと、Midiでの再現率が高くなります。" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "逆に、違うとMidiの出来が悪くな" & _
                "ります。" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Midiの音の長さ" & _
                "は、Tempoをベースに計算されます。")
        '
        'picPowerLimit
        '
        Me.picPowerLimit.Image = My.Resources.Resources.Help
        Me.picPowerLimit.Location = New System.Drawing.Point(76, 37)
        Me.picPowerLimit.Name = "picPowerLimit"
        Me.picPowerLimit.Size = New System.Drawing.Size(22, 18)
        Me.picPowerLimit.TabIndex = 6
        Me.picPowerLimit.TabStop = False
        Me.ToolTip1.SetToolTip(Me.picPowerLimit, "数値を大きくすると、より多くの音を拾います。但し、不要な低音や高音の音を拾うこ" & _
                "とが多くなります。" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "逆に、数値を小さくすると、パワーの強い音だけ拾います" & _
                "。但し、音が抜け易くなります。" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "（100～300ぐらいの間で調整すると良いです。）")
        '
        'btnPowerLimitInit
        '
        Me.btnPowerLimitInit.Font = New System.Drawing.Font("MS UI Gothic", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnPowerLimitInit.Location = New System.Drawing.Point(163, 35)
        Me.btnPowerLimitInit.Name = "btnPowerLimitInit"
        Me.btnPowerLimitInit.Size = New System.Drawing.Size(52, 19)
        Me.btnPowerLimitInit.TabIndex = 5
        Me.btnPowerLimitInit.Text = "初期化"
        Me.btnPowerLimitInit.UseVisualStyleBackColor = True
        '
        'txtPowerLimit
        '
        Me.txtPowerLimit.Location = New System.Drawing.Point(102, 35)
        Me.txtPowerLimit.Maximum = New Decimal(New Integer() {800, 0, 0, 0})
        Me.txtPowerLimit.Minimum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.txtPowerLimit.Name = "txtPowerLimit"
        Me.txtPowerLimit.Size = New System.Drawing.Size(57, 19)
        Me.txtPowerLimit.TabIndex = 4
        Me.txtPowerLimit.Value = New Decimal(New Integer() {150, 0, 0, 0})
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(18, 37)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(35, 12)
        Me.Label3.TabIndex = 3
        Me.Label3.Text = "感度："
        '
        'chkKeyCChange
        '
        Me.chkKeyCChange.AutoSize = True
        Me.chkKeyCChange.Location = New System.Drawing.Point(19, 90)
        Me.chkKeyCChange.Name = "chkKeyCChange"
        Me.chkKeyCChange.Size = New System.Drawing.Size(133, 16)
        Me.chkKeyCChange.TabIndex = 2
        Me.chkKeyCChange.Text = "C調変換(#音を無くす）"
        Me.chkKeyCChange.UseVisualStyleBackColor = True
        '
        'txtTempo
        '
        Me.txtTempo.Location = New System.Drawing.Point(102, 9)
        Me.txtTempo.Maximum = New Decimal(New Integer() {300, 0, 0, 0})
        Me.txtTempo.Minimum = New Decimal(New Integer() {30, 0, 0, 0})
        Me.txtTempo.Name = "txtTempo"
        Me.txtTempo.Size = New System.Drawing.Size(57, 19)
        Me.txtTempo.TabIndex = 1
        Me.txtTempo.Value = New Decimal(New Integer() {100, 0, 0, 0})
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(17, 12)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(45, 12)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Tempo："
        '
        'TabPlayer
        '
        Me.TabPlayer.Controls.Add(Me.GroupBox3)
        Me.TabPlayer.Controls.Add(Me.picFF_RR_Sec)
        Me.TabPlayer.Controls.Add(Me.Label6)
        Me.TabPlayer.Controls.Add(Me.txtFF_RR_Sec)
        Me.TabPlayer.Controls.Add(Me.Label5)
        Me.TabPlayer.Location = New System.Drawing.Point(4, 21)
        Me.TabPlayer.Name = "TabPlayer"
        Me.TabPlayer.Size = New System.Drawing.Size(276, 125)
        Me.TabPlayer.TabIndex = 2
        Me.TabPlayer.Text = "Player"
        Me.TabPlayer.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.picSpeed)
        Me.GroupBox3.Controls.Add(Me.Label16)
        Me.GroupBox3.Controls.Add(Me.Label17)
        Me.GroupBox3.Controls.Add(Me.Label15)
        Me.GroupBox3.Controls.Add(Me.Label13)
        Me.GroupBox3.Controls.Add(Me.Label14)
        Me.GroupBox3.Controls.Add(Me.Label12)
        Me.GroupBox3.Controls.Add(Me.Label11)
        Me.GroupBox3.Controls.Add(Me.Label10)
        Me.GroupBox3.Controls.Add(Me.Label9)
        Me.GroupBox3.Controls.Add(Me.Label8)
        Me.GroupBox3.Controls.Add(Me.Label7)
        Me.GroupBox3.Location = New System.Drawing.Point(7, 28)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(260, 90)
        Me.GroupBox3.TabIndex = 9
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "HotKeys"
        '
        'picSpeed
        '
        Me.picSpeed.Image = My.Resources.Resources.Help
        Me.picSpeed.Location = New System.Drawing.Point(74, 69)
        Me.picSpeed.Name = "picSpeed"
        Me.picSpeed.Size = New System.Drawing.Size(22, 18)
        Me.picSpeed.TabIndex = 10
        Me.picSpeed.TabStop = False
        Me.ToolTip1.SetToolTip(Me.picSpeed, "再生速度を0.5～2の範囲で変更できます。")
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(186, 51)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(53, 12)
        Me.Label16.TabIndex = 24
        Me.Label16.Text = "加速 +0.1"
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(12, 70)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(59, 12)
        Me.Label17.TabIndex = 10
        Me.Label17.Text = "再生速度："
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(111, 51)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(53, 12)
        Me.Label15.TabIndex = 23
        Me.Label15.Text = "減速 -0.1"
        '
        'Label13
        '
        Me.Label13.BackColor = System.Drawing.Color.LightGray
        Me.Label13.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label13.Location = New System.Drawing.Point(99, 67)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(70, 19)
        Me.Label13.TabIndex = 22
        Me.Label13.Text = "Ctrl + F7"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label14
        '
        Me.Label14.BackColor = System.Drawing.Color.LightGray
        Me.Label14.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label14.Location = New System.Drawing.Point(176, 67)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(70, 19)
        Me.Label14.TabIndex = 21
        Me.Label14.Text = "Ctrl + F9"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(97, 11)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(79, 12)
        Me.Label12.TabIndex = 19
        Me.Label12.Text = "再生,一時停止"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(192, 12)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(37, 12)
        Me.Label11.TabIndex = 18
        Me.Label11.Text = "早送り"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(33, 11)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(47, 12)
        Me.Label10.TabIndex = 17
        Me.Label10.Text = "巻き戻し"
        '
        'Label9
        '
        Me.Label9.BackColor = System.Drawing.Color.LightGray
        Me.Label9.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label9.Location = New System.Drawing.Point(21, 27)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(70, 19)
        Me.Label9.TabIndex = 16
        Me.Label9.Text = "Shift + F7"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label8
        '
        Me.Label8.BackColor = System.Drawing.Color.LightGray
        Me.Label8.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label8.Location = New System.Drawing.Point(176, 27)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(70, 19)
        Me.Label8.TabIndex = 15
        Me.Label8.Text = "Shift + F9"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label7
        '
        Me.Label7.BackColor = System.Drawing.Color.LightGray
        Me.Label7.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label7.Location = New System.Drawing.Point(99, 27)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(70, 19)
        Me.Label7.TabIndex = 14
        Me.Label7.Text = "Shift + F8"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'picFF_RR_Sec
        '
        Me.picFF_RR_Sec.Image = My.Resources.Resources.Help
        Me.picFF_RR_Sec.Location = New System.Drawing.Point(107, 9)
        Me.picFF_RR_Sec.Name = "picFF_RR_Sec"
        Me.picFF_RR_Sec.Size = New System.Drawing.Size(22, 18)
        Me.picFF_RR_Sec.TabIndex = 8
        Me.picFF_RR_Sec.TabStop = False
        Me.ToolTip1.SetToolTip(Me.picFF_RR_Sec, "Hotキー押下、1回あたりの「早送り、巻き戻し」時の秒数を指定します。")
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(189, 13)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(17, 12)
        Me.Label6.TabIndex = 2
        Me.Label6.Text = "秒"
        '
        'txtFF_RR_Sec
        '
        Me.txtFF_RR_Sec.Location = New System.Drawing.Point(134, 7)
        Me.txtFF_RR_Sec.Name = "txtFF_RR_Sec"
        Me.txtFF_RR_Sec.Size = New System.Drawing.Size(50, 19)
        Me.txtFF_RR_Sec.TabIndex = 1
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(14, 11)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(91, 12)
        Me.Label5.TabIndex = 0
        Me.Label5.Text = "早送り・巻き戻し："
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(173, 157)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(55, 24)
        Me.btnOK.TabIndex = 1
        Me.btnOK.Text = "O K"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(234, 157)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(55, 24)
        Me.btnCancel.TabIndex = 2
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'InitTab
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.TabCon)
        Me.Name = "InitTab"
        Me.Size = New System.Drawing.Size(305, 191)
        Me.TabCon.ResumeLayout(False)
        Me.TabRecorder.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.TabMidi.ResumeLayout(False)
        Me.TabMidi.PerformLayout()
        CType(Me.picMidiNumRange, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picTempo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picPowerLimit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPowerLimit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTempo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPlayer.ResumeLayout(False)
        Me.TabPlayer.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        CType(Me.picSpeed, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picFF_RR_Sec, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtFF_RR_Sec, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TabCon As System.Windows.Forms.TabControl
    Friend WithEvents TabRecorder As System.Windows.Forms.TabPage
    Friend WithEvents TabMidi As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents opt11025hz As System.Windows.Forms.RadioButton
    Friend WithEvents opt22050hz As System.Windows.Forms.RadioButton
    Friend WithEvents opt44100hz As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents opt16bit As System.Windows.Forms.RadioButton
    Friend WithEvents opt8bit As System.Windows.Forms.RadioButton
    Friend WithEvents txtTempo As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents chkKeyCChange As System.Windows.Forms.CheckBox
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents btnPowerLimitInit As System.Windows.Forms.Button
    Friend WithEvents txtPowerLimit As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents picPowerLimit As System.Windows.Forms.PictureBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents picTempo As System.Windows.Forms.PictureBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents cmbMaxiNum As System.Windows.Forms.ComboBox
    Friend WithEvents cmbMiniNum As System.Windows.Forms.ComboBox
    Friend WithEvents picMidiNumRange As System.Windows.Forms.PictureBox
    Friend WithEvents TabPlayer As System.Windows.Forms.TabPage
    Friend WithEvents picFF_RR_Sec As System.Windows.Forms.PictureBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtFF_RR_Sec As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents picSpeed As System.Windows.Forms.PictureBox
    Friend WithEvents Label17 As System.Windows.Forms.Label

End Class
