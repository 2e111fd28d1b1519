<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class InitTab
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

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.TabCon = New System.Windows.Forms.TabControl()
        Me.TabMidiEditer = New System.Windows.Forms.TabPage()
        Me.btnOpenForlder = New System.Windows.Forms.Button()
        Me.btnClear = New System.Windows.Forms.Button()
        Me.txtPath_Editer = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.TabCon.SuspendLayout()
        Me.TabMidiEditer.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabCon
        '
        Me.TabCon.Controls.Add(Me.TabMidiEditer)
        Me.TabCon.Location = New System.Drawing.Point(7, 5)
        Me.TabCon.Name = "TabCon"
        Me.TabCon.SelectedIndex = 0
        Me.TabCon.Size = New System.Drawing.Size(284, 144)
        Me.TabCon.TabIndex = 0
        '
        'TabMidiEditer
        '
        Me.TabMidiEditer.Controls.Add(Me.btnOpenForlder)
        Me.TabMidiEditer.Controls.Add(Me.btnClear)
        Me.TabMidiEditer.Controls.Add(Me.txtPath_Editer)
        Me.TabMidiEditer.Controls.Add(Me.Label1)
        Me.TabMidiEditer.Location = New System.Drawing.Point(4, 21)
        Me.TabMidiEditer.Name = "TabMidiEditer"
        Me.TabMidiEditer.Size = New System.Drawing.Size(276, 119)
        Me.TabMidiEditer.TabIndex = 2
        Me.TabMidiEditer.Text = "Midi Editer"
        Me.TabMidiEditer.UseVisualStyleBackColor = True
        '
        'btnOpenForlder
        '
        Me.btnOpenForlder.Location = New System.Drawing.Point(237, 64)
        Me.btnOpenForlder.Name = "btnOpenForlder"
        Me.btnOpenForlder.Size = New System.Drawing.Size(32, 28)
        Me.btnOpenForlder.TabIndex = 4
        Me.btnOpenForlder.Text = "..."
        Me.btnOpenForlder.UseVisualStyleBackColor = True
        '
        'btnClear
        '
        Me.btnClear.Font = New System.Drawing.Font("MS UI Gothic", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnClear.Location = New System.Drawing.Point(162, 14)
        Me.btnClear.Name = "btnClear"
        Me.btnClear.Size = New System.Drawing.Size(74, 19)
        Me.btnClear.TabIndex = 3
        Me.btnClear.Text = "設定クリア"
        Me.btnClear.UseVisualStyleBackColor = True
        '
        'txtPath_Editer
        '
        Me.txtPath_Editer.Location = New System.Drawing.Point(15, 34)
        Me.txtPath_Editer.Multiline = True
        Me.txtPath_Editer.Name = "txtPath_Editer"
        Me.txtPath_Editer.ReadOnly = True
        Me.txtPath_Editer.Size = New System.Drawing.Size(220, 58)
        Me.txtPath_Editer.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(14, 17)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(64, 12)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Midi Editer "
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(173, 151)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(55, 24)
        Me.btnOK.TabIndex = 1
        Me.btnOK.Text = "O K"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(234, 151)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(55, 24)
        Me.btnCancel.TabIndex = 2
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'InitTab
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.TabCon)
        Me.Name = "InitTab"
        Me.Size = New System.Drawing.Size(305, 178)
        Me.TabCon.ResumeLayout(False)
        Me.TabMidiEditer.ResumeLayout(False)
        Me.TabMidiEditer.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TabCon As System.Windows.Forms.TabControl
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents TabMidiEditer As System.Windows.Forms.TabPage
    Friend WithEvents btnClear As System.Windows.Forms.Button
    Friend WithEvents txtPath_Editer As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnOpenForlder As System.Windows.Forms.Button

End Class
