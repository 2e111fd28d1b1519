<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TrackBarAddOnVal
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
        Me.lblValue = New System.Windows.Forms.Label
        Me.lbldmy = New System.Windows.Forms.Label
        CType(Me.picBackBar, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picSlider, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picTipDmy, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'picBackBar
        '
        Me.picBackBar.BackgroundImage = My.Resources.Resources.BackHSriderBlack
        Me.picBackBar.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.picBackBar.Location = New System.Drawing.Point(41, 6)
        Me.picBackBar.Name = "picBackBar"
        Me.picBackBar.Size = New System.Drawing.Size(200, 6)
        Me.picBackBar.TabIndex = 0
        Me.picBackBar.TabStop = False
        '
        'picSlider
        '
        Me.picSlider.Image = My.Resources.Resources.BarBlue
        Me.picSlider.Location = New System.Drawing.Point(57, 1)
        Me.picSlider.Name = "picSlider"
        Me.picSlider.Size = New System.Drawing.Size(12, 17)
        Me.picSlider.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picSlider.TabIndex = 1
        Me.picSlider.TabStop = False
        '
        'picTipDmy
        '
        Me.picTipDmy.Location = New System.Drawing.Point(51, 0)
        Me.picTipDmy.Name = "picTipDmy"
        Me.picTipDmy.Size = New System.Drawing.Size(3, 3)
        Me.picTipDmy.TabIndex = 2
        Me.picTipDmy.TabStop = False
        '
        'lblValue
        '
        Me.lblValue.Location = New System.Drawing.Point(0, 1)
        Me.lblValue.Name = "lblValue"
        Me.lblValue.Padding = New System.Windows.Forms.Padding(0, 0, 3, 0)
        Me.lblValue.Size = New System.Drawing.Size(40, 18)
        Me.lblValue.TabIndex = 3
        Me.lblValue.Text = "000"
        Me.lblValue.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lbldmy
        '
        Me.lbldmy.AutoSize = True
        Me.lbldmy.Location = New System.Drawing.Point(240, 3)
        Me.lbldmy.Name = "lbldmy"
        Me.lbldmy.Size = New System.Drawing.Size(13, 12)
        Me.lbldmy.TabIndex = 4
        Me.lbldmy.Text = "  "
        '
        'TrackBarAddOnVal
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Controls.Add(Me.lbldmy)
        Me.Controls.Add(Me.lblValue)
        Me.Controls.Add(Me.picTipDmy)
        Me.Controls.Add(Me.picSlider)
        Me.Controls.Add(Me.picBackBar)
        Me.Name = "TrackBarAddOnVal"
        Me.Size = New System.Drawing.Size(254, 22)
        CType(Me.picBackBar, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picSlider, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picTipDmy, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents picBackBar As System.Windows.Forms.PictureBox
    Friend WithEvents picSlider As System.Windows.Forms.PictureBox
    Friend WithEvents ToolTipVal As System.Windows.Forms.ToolTip
    Friend WithEvents picTipDmy As System.Windows.Forms.PictureBox
    Friend WithEvents lblValue As System.Windows.Forms.Label
    Friend WithEvents lbldmy As System.Windows.Forms.Label
End Class
