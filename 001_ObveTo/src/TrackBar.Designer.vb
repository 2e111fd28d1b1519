<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TrackBar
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

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.picBackBar = New System.Windows.Forms.PictureBox
        Me.picSlider = New System.Windows.Forms.PictureBox
        Me.ToolTipVal = New System.Windows.Forms.ToolTip(Me.components)
        Me.picTipDmy = New System.Windows.Forms.PictureBox
        CType(Me.picBackBar, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picSlider, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picTipDmy, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'picBackBar
        '
        Me.picBackBar.BackgroundImage = My.Resources.Resources.BackHSriderBlack
        Me.picBackBar.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.picBackBar.Location = New System.Drawing.Point(0, 11)
        Me.picBackBar.Name = "picBackBar"
        Me.picBackBar.Size = New System.Drawing.Size(328, 6)
        Me.picBackBar.TabIndex = 0
        Me.picBackBar.TabStop = False
        '
        'picSlider
        '
        Me.picSlider.Image = My.Resources.Resources.BarBlue
        Me.picSlider.Location = New System.Drawing.Point(15, 6)
        Me.picSlider.Name = "picSlider"
        Me.picSlider.Size = New System.Drawing.Size(12, 17)
        Me.picSlider.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picSlider.TabIndex = 1
        Me.picSlider.TabStop = False
        '
        'picTipDmy
        '
        Me.picTipDmy.Location = New System.Drawing.Point(4, 0)
        Me.picTipDmy.Name = "picTipDmy"
        Me.picTipDmy.Size = New System.Drawing.Size(3, 3)
        Me.picTipDmy.TabIndex = 2
        Me.picTipDmy.TabStop = False
        '
        'TrackBar
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Controls.Add(Me.picTipDmy)
        Me.Controls.Add(Me.picSlider)
        Me.Controls.Add(Me.picBackBar)
        Me.Name = "TrackBar"
        Me.Size = New System.Drawing.Size(330, 26)
        CType(Me.picBackBar, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picSlider, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picTipDmy, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents picBackBar As System.Windows.Forms.PictureBox
    Friend WithEvents picSlider As System.Windows.Forms.PictureBox
    Friend WithEvents ToolTipVal As System.Windows.Forms.ToolTip
    Friend WithEvents picTipDmy As System.Windows.Forms.PictureBox
End Class
