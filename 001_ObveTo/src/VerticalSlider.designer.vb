<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class VerticalSlider
    Inherits System.Windows.Forms.UserControl

    'UserControl は Dispose をオーバーライドしてコンポーネント一覧をクリーンアップします。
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
        Me.PicSlider = New System.Windows.Forms.PictureBox
        Me.picBar = New System.Windows.Forms.PictureBox
        Me.ToolTipVal = New System.Windows.Forms.ToolTip(Me.components)
        Me.lblDummy = New System.Windows.Forms.Label
        Me.PicTipDmy = New System.Windows.Forms.PictureBox
        CType(Me.PicSlider, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picBar, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PicTipDmy, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PicSlider
        '
        Me.PicSlider.BackColor = System.Drawing.Color.Transparent
        Me.PicSlider.Image = My.Resources.Resources.Srider
        Me.PicSlider.Location = New System.Drawing.Point(8, 126)
        Me.PicSlider.Name = "PicSlider"
        Me.PicSlider.Size = New System.Drawing.Size(24, 14)
        Me.PicSlider.TabIndex = 0
        Me.PicSlider.TabStop = False
        '
        'picBar
        '
        Me.picBar.BackColor = System.Drawing.Color.Transparent
        Me.picBar.Location = New System.Drawing.Point(17, 16)
        Me.picBar.Name = "picBar"
        Me.picBar.Size = New System.Drawing.Size(28, 113)
        Me.picBar.TabIndex = 1
        Me.picBar.TabStop = False
        '
        'ToolTipVal
        '
        Me.ToolTipVal.UseAnimation = False
        Me.ToolTipVal.UseFading = False
        '
        'lblDummy
        '
        Me.lblDummy.AutoSize = True
        Me.lblDummy.Location = New System.Drawing.Point(3, 143)
        Me.lblDummy.Name = "lblDummy"
        Me.lblDummy.Size = New System.Drawing.Size(13, 12)
        Me.lblDummy.TabIndex = 2
        Me.lblDummy.Text = "　"
        '
        'PicTipDmy
        '
        Me.PicTipDmy.BackColor = System.Drawing.Color.Transparent
        Me.PicTipDmy.Location = New System.Drawing.Point(0, 126)
        Me.PicTipDmy.Name = "PicTipDmy"
        Me.PicTipDmy.Size = New System.Drawing.Size(2, 15)
        Me.PicTipDmy.TabIndex = 3
        Me.PicTipDmy.TabStop = False
        '
        'VerticalSlider
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.BackgroundImage = My.Resources.Resources.BackSrider
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.Controls.Add(Me.PicTipDmy)
        Me.Controls.Add(Me.lblDummy)
        Me.Controls.Add(Me.PicSlider)
        Me.Controls.Add(Me.picBar)
        Me.DoubleBuffered = True
        Me.Name = "VerticalSlider"
        Me.Size = New System.Drawing.Size(59, 147)
        CType(Me.PicSlider, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picBar, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PicTipDmy, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents PicSlider As System.Windows.Forms.PictureBox
    Friend WithEvents picBar As System.Windows.Forms.PictureBox
    Friend WithEvents ToolTipVal As System.Windows.Forms.ToolTip
    Friend WithEvents lblDummy As System.Windows.Forms.Label
    Friend WithEvents PicTipDmy As System.Windows.Forms.PictureBox
End Class
