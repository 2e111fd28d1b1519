<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MidiGridControl
    Inherits System.Windows.Forms.UserControl

    'UserControl は Dispose をオーバーライドしてコンポーネントの一覧をクリーンアップします。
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
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.LineTimeHead = New System.Windows.Forms.PictureBox()
        Me.picGridHead = New System.Windows.Forms.PictureBox()
        Me.Panel2 = New MidiViewer.PanelCus()
        Me.LineTimeBody = New System.Windows.Forms.PictureBox()
        Me.picGrid = New System.Windows.Forms.PictureBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.picPiano = New System.Windows.Forms.PictureBox()
        Me.VScrollBar1 = New System.Windows.Forms.VScrollBar()
        Me.picPianoHead = New System.Windows.Forms.PictureBox()
        Me.HScrollBar1 = New System.Windows.Forms.HScrollBar()
        Me.Panel3.SuspendLayout()
        CType(Me.LineTimeHead, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picGridHead, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel2.SuspendLayout()
        CType(Me.LineTimeBody, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        CType(Me.picPiano, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picPianoHead, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel3
        '
        Me.Panel3.BackColor = System.Drawing.Color.Transparent
        Me.Panel3.Controls.Add(Me.LineTimeHead)
        Me.Panel3.Controls.Add(Me.picGridHead)
        Me.Panel3.Location = New System.Drawing.Point(107, 3)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(439, 15)
        Me.Panel3.TabIndex = 13
        '
        'LineTimeHead
        '
        Me.LineTimeHead.BackColor = System.Drawing.Color.Navy
        Me.LineTimeHead.Location = New System.Drawing.Point(219, -1)
        Me.LineTimeHead.Name = "LineTimeHead"
        Me.LineTimeHead.Size = New System.Drawing.Size(1, 16)
        Me.LineTimeHead.TabIndex = 17
        Me.LineTimeHead.TabStop = False
        '
        'picGridHead
        '
        Me.picGridHead.BackColor = System.Drawing.Color.Transparent
        Me.picGridHead.Location = New System.Drawing.Point(0, 0)
        Me.picGridHead.Name = "picGridHead"
        Me.picGridHead.Size = New System.Drawing.Size(444, 15)
        Me.picGridHead.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picGridHead.TabIndex = 7
        Me.picGridHead.TabStop = False
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.LineTimeBody)
        Me.Panel2.Controls.Add(Me.picGrid)
        Me.Panel2.Location = New System.Drawing.Point(105, 20)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(444, 319)
        Me.Panel2.TabIndex = 11
        '
        'LineTimeBody
        '
        Me.LineTimeBody.BackColor = System.Drawing.Color.Navy
        Me.LineTimeBody.Location = New System.Drawing.Point(222, -11)
        Me.LineTimeBody.Name = "LineTimeBody"
        Me.LineTimeBody.Size = New System.Drawing.Size(1, 341)
        Me.LineTimeBody.TabIndex = 16
        Me.LineTimeBody.TabStop = False
        '
        'picGrid
        '
        Me.picGrid.BackColor = System.Drawing.Color.White
        Me.picGrid.Location = New System.Drawing.Point(0, 0)
        Me.picGrid.Name = "picGrid"
        Me.picGrid.Size = New System.Drawing.Size(1366, 1202)
        Me.picGrid.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picGrid.TabIndex = 1
        Me.picGrid.TabStop = False
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.picPiano)
        Me.Panel1.Location = New System.Drawing.Point(2, 20)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(102, 318)
        Me.Panel1.TabIndex = 10
        '
        'picPiano
        '
        Me.picPiano.Image = My.Resources.Resources.pianoroll1
        Me.picPiano.Location = New System.Drawing.Point(0, 0)
        Me.picPiano.Name = "picPiano"
        Me.picPiano.Size = New System.Drawing.Size(102, 1202)
        Me.picPiano.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picPiano.TabIndex = 1
        Me.picPiano.TabStop = False
        '
        'VScrollBar1
        '
        Me.VScrollBar1.Location = New System.Drawing.Point(575, 3)
        Me.VScrollBar1.Name = "VScrollBar1"
        Me.VScrollBar1.Size = New System.Drawing.Size(18, 333)
        Me.VScrollBar1.TabIndex = 9
        '
        'picPianoHead
        '
        Me.picPianoHead.Location = New System.Drawing.Point(2, 3)
        Me.picPianoHead.Name = "picPianoHead"
        Me.picPianoHead.Size = New System.Drawing.Size(102, 15)
        Me.picPianoHead.TabIndex = 12
        Me.picPianoHead.TabStop = False
        '
        'HScrollBar1
        '
        Me.HScrollBar1.Location = New System.Drawing.Point(0, 375)
        Me.HScrollBar1.Name = "HScrollBar1"
        Me.HScrollBar1.Size = New System.Drawing.Size(430, 18)
        Me.HScrollBar1.TabIndex = 14
        '
        'MidiGridControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.HScrollBar1)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.picPianoHead)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.VScrollBar1)
        Me.Name = "MidiGridControl"
        Me.Size = New System.Drawing.Size(605, 394)
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        CType(Me.LineTimeHead, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picGridHead, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        CType(Me.LineTimeBody, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.picPiano, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picPianoHead, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents picGridHead As System.Windows.Forms.PictureBox
    Friend WithEvents picPianoHead As System.Windows.Forms.PictureBox
    Friend WithEvents Panel2 As PanelCus
    Friend WithEvents picGrid As System.Windows.Forms.PictureBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents picPiano As System.Windows.Forms.PictureBox
    Friend WithEvents VScrollBar1 As System.Windows.Forms.VScrollBar
    Friend WithEvents LineTimeHead As System.Windows.Forms.PictureBox
    Friend WithEvents LineTimeBody As System.Windows.Forms.PictureBox
    Friend WithEvents HScrollBar1 As System.Windows.Forms.HScrollBar

End Class
