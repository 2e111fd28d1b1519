<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ProgressBarSlim
    Inherits System.Windows.Forms.UserControl

    'UserControl chồng phương thức Dispose để dọn dẹp danh sách thành phần.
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

    'Được yêu cầu bởi Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'CHÚ Ý: thủ tục sau đây được yêu cầu bởi Windows Form Designer
    'Có thể được sửa đổi bằng sử dụng Windows Form Designer.  
    'Không sửa đổi nó bằng bộ soạn thảo mã.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.PicBar = New System.Windows.Forms.PictureBox
        Me.PicBackBar = New System.Windows.Forms.PictureBox
        CType(Me.PicBar, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PicBackBar, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.Transparent
        Me.Panel1.Location = New System.Drawing.Point(2, 1)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(286, 10)
        Me.Panel1.TabIndex = 2
        '
        'PicBar
        '
        Me.PicBar.Image = My.Resources.Resources.Bar_Blue
        Me.PicBar.Location = New System.Drawing.Point(2, 4)
        Me.PicBar.Name = "PicBar"
        Me.PicBar.Size = New System.Drawing.Size(19, 3)
        Me.PicBar.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PicBar.TabIndex = 1
        Me.PicBar.TabStop = False
        '
        'PicBackBar
        '
        Me.PicBackBar.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.PicBackBar.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PicBackBar.Location = New System.Drawing.Point(0, 0)
        Me.PicBackBar.Name = "PicBackBar"
        Me.PicBackBar.Size = New System.Drawing.Size(288, 11)
        Me.PicBackBar.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PicBackBar.TabIndex = 0
        Me.PicBackBar.TabStop = False
        '
        'ProgressBarSlim
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.PicBar)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.PicBackBar)
        Me.Name = "ProgressBarSlim"
        Me.Size = New System.Drawing.Size(288, 11)
        CType(Me.PicBar, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PicBackBar, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PicBackBar As System.Windows.Forms.PictureBox
    Friend WithEvents PicBar As System.Windows.Forms.PictureBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel

End Class
