<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class VScrollBar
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
        Me.VScrollBackBar1 = New VScrollBackBar()
        Me.SuspendLayout()
        '
        'VScrollBackBar1
        '
        Me.VScrollBackBar1.BackColor = System.Drawing.Color.Transparent
        Me.VScrollBackBar1.BarColor = System.Drawing.Color.White
        Me.VScrollBackBar1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.VScrollBackBar1.Location = New System.Drawing.Point(0, 0)
        Me.VScrollBackBar1.Name = "VScrollBackBar1"
        Me.VScrollBackBar1.Size = New System.Drawing.Size(25, 267)
        Me.VScrollBackBar1.TabIndex = 0
        '
        'VScrollBar
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Controls.Add(Me.VScrollBackBar1)
        Me.Name = "VScrollBar"
        Me.Size = New System.Drawing.Size(25, 267)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents VScrollBackBar1 As VScrollBackBar
End Class
