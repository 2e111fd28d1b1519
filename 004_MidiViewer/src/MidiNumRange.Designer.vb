<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MidiNumRange
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtMiniMidiNum = New System.Windows.Forms.TextBox()
        Me.txtMaxiMidiNum = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(3, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(69, 12)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "音程の範囲："
        '
        'txtMiniMidiNum
        '
        Me.txtMiniMidiNum.BackColor = System.Drawing.Color.LightCyan
        Me.txtMiniMidiNum.Font = New System.Drawing.Font("HGPﾌﾞｰｹ", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txtMiniMidiNum.Location = New System.Drawing.Point(78, 5)
        Me.txtMiniMidiNum.Name = "txtMiniMidiNum"
        Me.txtMiniMidiNum.ReadOnly = True
        Me.txtMiniMidiNum.Size = New System.Drawing.Size(32, 20)
        Me.txtMiniMidiNum.TabIndex = 1
        Me.txtMiniMidiNum.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'txtMaxiMidiNum
        '
        Me.txtMaxiMidiNum.BackColor = System.Drawing.Color.LightCyan
        Me.txtMaxiMidiNum.Font = New System.Drawing.Font("HGPﾌﾞｰｹ", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txtMaxiMidiNum.Location = New System.Drawing.Point(138, 5)
        Me.txtMaxiMidiNum.Name = "txtMaxiMidiNum"
        Me.txtMaxiMidiNum.ReadOnly = True
        Me.txtMaxiMidiNum.Size = New System.Drawing.Size(32, 20)
        Me.txtMaxiMidiNum.TabIndex = 2
        Me.txtMaxiMidiNum.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(115, 8)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(17, 12)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "～"
        '
        'MidiNumRange
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtMaxiMidiNum)
        Me.Controls.Add(Me.txtMiniMidiNum)
        Me.Controls.Add(Me.Label1)
        Me.Name = "MidiNumRange"
        Me.Size = New System.Drawing.Size(183, 25)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtMiniMidiNum As System.Windows.Forms.TextBox
    Friend WithEvents txtMaxiMidiNum As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip

End Class
