<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class HScrollBar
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
        Me.HScrollBackBar1 = New ObveTo.HScrollBackBar
        Me.SuspendLayout()
        '
        'HScrollBackBar1
        '
        Me.HScrollBackBar1.BackColor = System.Drawing.Color.Transparent
        Me.HScrollBackBar1.BarColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.HScrollBackBar1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.HScrollBackBar1.Location = New System.Drawing.Point(0, 0)
        Me.HScrollBackBar1.Name = "HScrollBackBar1"
        Me.HScrollBackBar1.Size = New System.Drawing.Size(364, 22)
        Me.HScrollBackBar1.TabIndex = 0
        '
        'HScrollBar
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Controls.Add(Me.HScrollBackBar1)
        Me.Name = "HScrollBar"
        Me.Size = New System.Drawing.Size(364, 22)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents HScrollBackBar1 As ObveTo.HScrollBackBar

End Class
