<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fMain
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(fMain))
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.TimerRec = New System.Windows.Forms.Timer(Me.components)
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.btnNew = New System.Windows.Forms.ToolStripButton()
        Me.btnOpen = New System.Windows.Forms.ToolStripButton()
        Me.btnSave = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnPlay = New System.Windows.Forms.ToolStripButton()
        Me.btnStop = New System.Windows.Forms.ToolStripButton()
        Me.btnRec = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnTimer = New System.Windows.Forms.ToolStripSplitButton()
        Me.chkTimerOn = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnMetoro = New System.Windows.Forms.ToolStripSplitButton()
        Me.chkMetoro = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnVolumePlay = New System.Windows.Forms.ToolStripDropDownButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnMidiViewer = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnInit = New System.Windows.Forms.ToolStripSplitButton()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnHelp = New System.Windows.Forms.ToolStripSplitButton()
        Me.バージョン情報ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TimerPlayer = New System.Windows.Forms.Timer(Me.components)
        Me.TimerRecState = New System.Windows.Forms.Timer(Me.components)
        Me.TimerTemp = New System.Windows.Forms.Timer(Me.components)
        Me.ProgressBarSlim1 = New ObveTo.ProgressBarSlim()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.picFooter = New System.Windows.Forms.PictureBox()
        Me.lblPlayTime = New System.Windows.Forms.Label()
        Me.lblWavName = New System.Windows.Forms.Label()
        Me.lblRecTime = New System.Windows.Forms.Label()
        Me.ToolStrip1.SuspendLayout()
        CType(Me.picFooter, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'SaveFileDialog1
        '
        '
        'TimerRec
        '
        Me.TimerRec.Interval = 1000
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'ToolStrip1
        '
        Me.ToolStrip1.ImageScalingSize = New System.Drawing.Size(26, 26)
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnNew, Me.btnOpen, Me.btnSave, Me.ToolStripSeparator2, Me.btnPlay, Me.btnStop, Me.btnRec, Me.ToolStripSeparator6, Me.btnTimer, Me.btnMetoro, Me.btnVolumePlay, Me.ToolStripSeparator3, Me.btnMidiViewer, Me.ToolStripSeparator5, Me.btnInit, Me.ToolStripSeparator4, Me.btnHelp})
        Me.ToolStrip1.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Padding = New System.Windows.Forms.Padding(0, 5, 1, 0)
        Me.ToolStrip1.Size = New System.Drawing.Size(382, 33)
        Me.ToolStrip1.TabIndex = 0
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'btnNew
        '
        Me.btnNew.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnNew.Image = My.Resources.Resources.NewDoc
        Me.btnNew.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnNew.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnNew.Name = "btnNew"
        Me.btnNew.Size = New System.Drawing.Size(23, 25)
        Me.btnNew.Text = "新規録音"
        '
        'btnOpen
        '
        Me.btnOpen.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnOpen.Image = My.Resources.Resources.openfolderHS
        Me.btnOpen.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnOpen.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnOpen.Name = "btnOpen"
        Me.btnOpen.Size = New System.Drawing.Size(23, 25)
        Me.btnOpen.Text = "Wavファイルを開く"
        '
        'btnSave
        '
        Me.btnSave.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnSave.Image = My.Resources.Resources.saveHS
        Me.btnSave.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnSave.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(23, 25)
        Me.btnSave.Text = "保存"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 28)
        '
        'btnPlay
        '
        Me.btnPlay.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnPlay.Image = My.Resources.Resources.Play1
        Me.btnPlay.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnPlay.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnPlay.Name = "btnPlay"
        Me.btnPlay.Size = New System.Drawing.Size(23, 25)
        Me.btnPlay.Text = "再生"
        '
        'btnStop
        '
        Me.btnStop.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnStop.Image = CType(resources.GetObject("btnStop.Image"), System.Drawing.Image)
        Me.btnStop.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnStop.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnStop.Name = "btnStop"
        Me.btnStop.Size = New System.Drawing.Size(23, 25)
        Me.btnStop.Text = "停止"
        '
        'btnRec
        '
        Me.btnRec.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnRec.Image = My.Resources.Resources.Rec1
        Me.btnRec.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnRec.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnRec.Name = "btnRec"
        Me.btnRec.Size = New System.Drawing.Size(23, 25)
        Me.btnRec.Text = "録音開始"
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(6, 28)
        '
        'btnTimer
        '
        Me.btnTimer.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnTimer.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.chkTimerOn})
        Me.btnTimer.Image = My.Resources.Resources.timer_Black
        Me.btnTimer.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnTimer.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnTimer.Name = "btnTimer"
        Me.btnTimer.Size = New System.Drawing.Size(32, 25)
        Me.btnTimer.Text = "タイマー"
        '
        'chkTimerOn
        '
        Me.chkTimerOn.CheckOnClick = True
        Me.chkTimerOn.Name = "chkTimerOn"
        Me.chkTimerOn.Size = New System.Drawing.Size(159, 22)
        Me.chkTimerOn.Text = "タイマーをONにする"
        '
        'btnMetoro
        '
        Me.btnMetoro.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnMetoro.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.chkMetoro})
        Me.btnMetoro.Image = My.Resources.Resources.MetronomPlay
        Me.btnMetoro.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnMetoro.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnMetoro.Name = "btnMetoro"
        Me.btnMetoro.Size = New System.Drawing.Size(37, 25)
        Me.btnMetoro.Text = "メトロノーム"
        '
        'chkMetoro
        '
        Me.chkMetoro.CheckOnClick = True
        Me.chkMetoro.Margin = New System.Windows.Forms.Padding(0, 5, 0, 0)
        Me.chkMetoro.Name = "chkMetoro"
        Me.chkMetoro.Padding = New System.Windows.Forms.Padding(0, 2, 0, 1)
        Me.chkMetoro.Size = New System.Drawing.Size(147, 23)
        Me.chkMetoro.Text = "メトロノーム演奏"
        '
        'btnVolumePlay
        '
        Me.btnVolumePlay.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnVolumePlay.Image = My.Resources.Resources.VolumeIcon8
        Me.btnVolumePlay.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnVolumePlay.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnVolumePlay.Name = "btnVolumePlay"
        Me.btnVolumePlay.Size = New System.Drawing.Size(34, 25)
        Me.btnVolumePlay.Text = "Player Volume"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 28)
        '
        'btnMidiViewer
        '
        Me.btnMidiViewer.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnMidiViewer.Image = My.Resources.Resources.MidiViewer
        Me.btnMidiViewer.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnMidiViewer.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnMidiViewer.Name = "btnMidiViewer"
        Me.btnMidiViewer.Size = New System.Drawing.Size(23, 25)
        Me.btnMidiViewer.Text = "Midi Viewer"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(6, 28)
        '
        'btnInit
        '
        Me.btnInit.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnInit.Image = My.Resources.Resources.init
        Me.btnInit.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnInit.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnInit.Name = "btnInit"
        Me.btnInit.Size = New System.Drawing.Size(32, 25)
        Me.btnInit.Text = "設定"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 28)
        '
        'btnHelp
        '
        Me.btnHelp.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnHelp.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.バージョン情報ToolStripMenuItem})
        Me.btnHelp.Image = My.Resources.Resources.Help
        Me.btnHelp.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnHelp.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.Size = New System.Drawing.Size(32, 20)
        '
        'バージョン情報ToolStripMenuItem
        '
        Me.バージョン情報ToolStripMenuItem.Name = "バージョン情報ToolStripMenuItem"
        Me.バージョン情報ToolStripMenuItem.Size = New System.Drawing.Size(139, 22)
        Me.バージョン情報ToolStripMenuItem.Text = "バージョン情報"
        '
        'TimerPlayer
        '
        Me.TimerPlayer.Interval = 200
        '
        'TimerRecState
        '
        Me.TimerRecState.Interval = 500
        '
        'TimerTemp
        '
        '
        'ProgressBarSlim1
        '
        Me.ProgressBarSlim1.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.ProgressBarSlim1.BarColor = ObveTo.ProgressBarSlim.eBarColor.StepColor
        Me.ProgressBarSlim1.Location = New System.Drawing.Point(0, 36)
        Me.ProgressBarSlim1.Maximum = 100
        Me.ProgressBarSlim1.Minimum = 0
        Me.ProgressBarSlim1.Name = "ProgressBarSlim1"
        Me.ProgressBarSlim1.Size = New System.Drawing.Size(382, 11)
        Me.ProgressBarSlim1.StateMove = ObveTo.ProgressBarSlim.eStateMove.UpToDown
        Me.ProgressBarSlim1.TabIndex = 1
        Me.ProgressBarSlim1.Value = 0.0R
        '
        'picFooter
        '
        Me.picFooter.BackColor = System.Drawing.Color.DimGray
        Me.picFooter.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.picFooter.Location = New System.Drawing.Point(0, 48)
        Me.picFooter.Name = "picFooter"
        Me.picFooter.Size = New System.Drawing.Size(382, 20)
        Me.picFooter.TabIndex = 2
        Me.picFooter.TabStop = False
        '
        'lblPlayTime
        '
        Me.lblPlayTime.BackColor = System.Drawing.Color.Gray
        Me.lblPlayTime.ForeColor = System.Drawing.Color.White
        Me.lblPlayTime.Location = New System.Drawing.Point(262, 51)
        Me.lblPlayTime.Name = "lblPlayTime"
        Me.lblPlayTime.Padding = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblPlayTime.Size = New System.Drawing.Size(117, 15)
        Me.lblPlayTime.TabIndex = 4
        Me.lblPlayTime.Text = "00:00:00 / 00:00:00"
        Me.lblPlayTime.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblWavName
        '
        Me.lblWavName.BackColor = System.Drawing.Color.Gray
        Me.lblWavName.ForeColor = System.Drawing.Color.White
        Me.lblWavName.Location = New System.Drawing.Point(3, 51)
        Me.lblWavName.Name = "lblWavName"
        Me.lblWavName.Padding = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblWavName.Size = New System.Drawing.Size(268, 15)
        Me.lblWavName.TabIndex = 5
        Me.lblWavName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblRecTime
        '
        Me.lblRecTime.BackColor = System.Drawing.Color.Transparent
        Me.lblRecTime.Location = New System.Drawing.Point(329, 51)
        Me.lblRecTime.Name = "lblRecTime"
        Me.lblRecTime.Size = New System.Drawing.Size(50, 15)
        Me.lblRecTime.TabIndex = 6
        Me.lblRecTime.Text = " "
        Me.lblRecTime.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'fMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(382, 68)
        Me.Controls.Add(Me.lblPlayTime)
        Me.Controls.Add(Me.lblRecTime)
        Me.Controls.Add(Me.lblWavName)
        Me.Controls.Add(Me.picFooter)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.ProgressBarSlim1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "fMain"
        Me.Text = "Pocket Recorder"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        CType(Me.picFooter, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnNew As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnRec As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnSave As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnPlay As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnStop As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents TimerRec As System.Windows.Forms.Timer
    Friend WithEvents btnOpen As System.Windows.Forms.ToolStripButton
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents TimerPlayer As System.Windows.Forms.Timer
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents TimerRecState As System.Windows.Forms.Timer
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnVolumePlay As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents ProgressBarSlim1 As ObveTo.ProgressBarSlim
    Friend WithEvents btnMetoro As System.Windows.Forms.ToolStripSplitButton
    Friend WithEvents TimerTemp As System.Windows.Forms.Timer
    Friend WithEvents chkMetoro As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents btnMidiViewer As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnInit As System.Windows.Forms.ToolStripSplitButton
    Friend WithEvents picFooter As System.Windows.Forms.PictureBox
    Friend WithEvents lblPlayTime As System.Windows.Forms.Label
    Friend WithEvents lblWavName As System.Windows.Forms.Label
    Friend WithEvents btnTimer As System.Windows.Forms.ToolStripSplitButton
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents chkTimerOn As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lblRecTime As System.Windows.Forms.Label
    Friend WithEvents btnHelp As System.Windows.Forms.ToolStripSplitButton
    Friend WithEvents バージョン情報ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

End Class
