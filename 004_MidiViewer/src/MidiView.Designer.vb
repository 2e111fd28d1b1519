<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MidiView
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MidiView))
        Me.TimerPlayer = New System.Windows.Forms.Timer(Me.components)
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip
        Me.btnSaveMidi = New System.Windows.Forms.ToolStripButton
        Me.btnMidiEditer = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.btnPlay = New System.Windows.Forms.ToolStripButton
        Me.btnStop = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.btnZoomIn = New System.Windows.Forms.ToolStripButton
        Me.btnZoomOut = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator
        Me.btnRedNoteVisible = New System.Windows.Forms.ToolStripSplitButton
        Me.chkRedNoteView = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripButton1 = New System.Windows.Forms.ToolStripButton
        Me.lblpowerlabelname = New System.Windows.Forms.ToolStripLabel
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog
        Me.MidiGridControl1 = New MidiViewer.MidiGridControl
        Me.ToolStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TimerPlayer
        '
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnSaveMidi, Me.btnMidiEditer, Me.ToolStripSeparator2, Me.btnPlay, Me.btnStop, Me.ToolStripSeparator1, Me.btnZoomIn, Me.btnZoomOut, Me.ToolStripSeparator3, Me.btnRedNoteVisible, Me.ToolStripButton1, Me.lblpowerlabelname})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(756, 33)
        Me.ToolStrip1.TabIndex = 1
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'btnSaveMidi
        '
        Me.btnSaveMidi.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnSaveMidi.Image = Global.MidiViewer.My.Resources.Resources.saveMid
        Me.btnSaveMidi.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnSaveMidi.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnSaveMidi.Name = "btnSaveMidi"
        Me.btnSaveMidi.Size = New System.Drawing.Size(26, 30)
        Me.btnSaveMidi.Text = "Midiファイルへ保存"
        Me.btnSaveMidi.ToolTipText = "Midiファイルへ保存します。" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "・「感度」の設定も保存します。" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "・「音程の範囲設定」は、このプログラム起動中の" & _
            "み有効です。" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'btnMidiEditer
        '
        Me.btnMidiEditer.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnMidiEditer.Image = Global.MidiViewer.My.Resources.Resources.Domino
        Me.btnMidiEditer.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnMidiEditer.Name = "btnMidiEditer"
        Me.btnMidiEditer.Size = New System.Drawing.Size(23, 30)
        Me.btnMidiEditer.Text = "Midi Editer"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 33)
        '
        'btnPlay
        '
        Me.btnPlay.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnPlay.Image = Global.MidiViewer.My.Resources.Resources.PlayMidi
        Me.btnPlay.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnPlay.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnPlay.Name = "btnPlay"
        Me.btnPlay.Size = New System.Drawing.Size(30, 30)
        Me.btnPlay.Text = "再生"
        '
        'btnStop
        '
        Me.btnStop.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnStop.Image = Global.MidiViewer.My.Resources.Resources._Stop
        Me.btnStop.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnStop.Name = "btnStop"
        Me.btnStop.Size = New System.Drawing.Size(23, 30)
        Me.btnStop.Text = "再生停止"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 33)
        '
        'btnZoomIn
        '
        Me.btnZoomIn.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnZoomIn.Image = Global.MidiViewer.My.Resources.Resources.ZoomIn
        Me.btnZoomIn.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnZoomIn.Name = "btnZoomIn"
        Me.btnZoomIn.Size = New System.Drawing.Size(23, 30)
        Me.btnZoomIn.Text = "拡大表示する"
        '
        'btnZoomOut
        '
        Me.btnZoomOut.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnZoomOut.Image = Global.MidiViewer.My.Resources.Resources.ZoomOut
        Me.btnZoomOut.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnZoomOut.Name = "btnZoomOut"
        Me.btnZoomOut.Size = New System.Drawing.Size(23, 30)
        Me.btnZoomOut.Text = "縮小表示する"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 33)
        '
        'btnRedNoteVisible
        '
        Me.btnRedNoteVisible.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnRedNoteVisible.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.chkRedNoteView})
        Me.btnRedNoteVisible.Image = Global.MidiViewer.My.Resources.Resources.NoteRed
        Me.btnRedNoteVisible.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnRedNoteVisible.Name = "btnRedNoteVisible"
        Me.btnRedNoteVisible.Size = New System.Drawing.Size(32, 30)
        Me.btnRedNoteVisible.Text = "赤色バー（除外音符）表示有無"
        '
        'chkRedNoteView
        '
        Me.chkRedNoteView.Checked = True
        Me.chkRedNoteView.CheckOnClick = True
        Me.chkRedNoteView.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkRedNoteView.Name = "chkRedNoteView"
        Me.chkRedNoteView.Size = New System.Drawing.Size(157, 22)
        Me.chkRedNoteView.Text = "赤色バー表示する"
        '
        'ToolStripButton1
        '
        Me.ToolStripButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton1.Image = Global.MidiViewer.My.Resources.Resources.Help
        Me.ToolStripButton1.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton1.Name = "ToolStripButton1"
        Me.ToolStripButton1.Size = New System.Drawing.Size(23, 30)
        Me.ToolStripButton1.Text = "感度の説明"
        Me.ToolStripButton1.ToolTipText = "感度を調整して不要な音を除去できます。" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "バーをスライドすると、指定感度を超える" & _
            "る音は赤色表示に変わり、" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "再生（保存）されません。" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "数" & _
            "値を大きくすると、より多くの音を拾います。但し、不要な低音や高音の音を拾うこ" & _
            "とが多くなります。" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "逆に、数値を小さくすると、パワーの強い音だけ拾います。但し、音が抜け易くなります。" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "（100" & _
            "～300ぐらいの間で調整すると良いです。）"
        '
        'lblpowerlabelname
        '
        Me.lblpowerlabelname.Name = "lblpowerlabelname"
        Me.lblpowerlabelname.Size = New System.Drawing.Size(35, 30)
        Me.lblpowerlabelname.Text = "感度："
        '
        'MidiGridControl1
        '
        Me.MidiGridControl1.CurrentTick = 0
        Me.MidiGridControl1.Location = New System.Drawing.Point(0, 76)
        Me.MidiGridControl1.MaxiMidiNum = 127
        Me.MidiGridControl1.MiniMidiNum = 13
        Me.MidiGridControl1.Name = "MidiGridControl1"
        Me.MidiGridControl1.PowerLimit = 200
        Me.MidiGridControl1.Size = New System.Drawing.Size(674, 332)
        Me.MidiGridControl1.TabIndex = 0
        Me.MidiGridControl1.Tempo = 100
        '
        'MidiView
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(756, 486)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.MidiGridControl1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Name = "MidiView"
        Me.Text = "MidiViewer"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MidiGridControl1 As MidiViewer.MidiGridControl
    Friend WithEvents TimerPlayer As System.Windows.Forms.Timer
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents btnPlay As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnStop As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripButton1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents btnRedNoteVisible As System.Windows.Forms.ToolStripSplitButton
    Friend WithEvents chkRedNoteView As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnSaveMidi As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnZoomIn As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnZoomOut As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lblpowerlabelname As System.Windows.Forms.ToolStripLabel
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents btnMidiEditer As System.Windows.Forms.ToolStripButton
End Class
