Namespace buttons
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form2
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.iptchk = New System.Windows.Forms.CheckBox()
        Me.logchk = New System.Windows.Forms.CheckBox()
        Me.nmechk = New System.Windows.Forms.CheckBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.logtxt = New System.Windows.Forms.TextBox()
        Me.recchk = New System.Windows.Forms.CheckBox()
        Me.okbtn = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.iptchk)
        Me.GroupBox1.Controls.Add(Me.logchk)
        Me.GroupBox1.Controls.Add(Me.nmechk)
        Me.GroupBox1.Location = New System.Drawing.Point(3, 0)
        Me.GroupBox1.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(95, 88)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "display"
        '
        'iptchk
        '
        Me.iptchk.AutoSize = True
        Me.iptchk.Checked = True
        Me.iptchk.CheckState = System.Windows.Forms.CheckState.Checked
        Me.iptchk.Location = New System.Drawing.Point(6, 65)
        Me.iptchk.Name = "iptchk"
        Me.iptchk.Size = New System.Drawing.Size(68, 17)
        Me.iptchk.TabIndex = 2
        Me.iptchk.Text = "last input"
        Me.iptchk.UseVisualStyleBackColor = True
        '
        'logchk
        '
        Me.logchk.AutoSize = True
        Me.logchk.Checked = True
        Me.logchk.CheckState = System.Windows.Forms.CheckState.Checked
        Me.logchk.Location = New System.Drawing.Point(6, 42)
        Me.logchk.Name = "logchk"
        Me.logchk.Size = New System.Drawing.Size(66, 17)
        Me.logchk.TabIndex = 1
        Me.logchk.Text = "input log"
        Me.logchk.UseVisualStyleBackColor = True
        '
        'nmechk
        '
        Me.nmechk.AutoSize = True
        Me.nmechk.Checked = True
        Me.nmechk.CheckState = System.Windows.Forms.CheckState.Checked
        Me.nmechk.Location = New System.Drawing.Point(6, 19)
        Me.nmechk.Name = "nmechk"
        Me.nmechk.Size = New System.Drawing.Size(83, 17)
        Me.nmechk.TabIndex = 0
        Me.nmechk.Text = "player name"
        Me.nmechk.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.logtxt)
        Me.GroupBox2.Controls.Add(Me.recchk)
        Me.GroupBox2.Location = New System.Drawing.Point(100, 0)
        Me.GroupBox2.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(95, 63)
        Me.GroupBox2.TabIndex = 1
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "log"
        '
        'logtxt
        '
        Me.logtxt.BackColor = System.Drawing.SystemColors.Window
        Me.logtxt.Location = New System.Drawing.Point(6, 39)
        Me.logtxt.Name = "logtxt"
        Me.logtxt.ReadOnly = True
        Me.logtxt.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.logtxt.Size = New System.Drawing.Size(83, 20)
        Me.logtxt.TabIndex = 5
        Me.logtxt.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'recchk
        '
        Me.recchk.AutoSize = True
        Me.recchk.Checked = True
        Me.recchk.CheckState = System.Windows.Forms.CheckState.Checked
        Me.recchk.Location = New System.Drawing.Point(6, 19)
        Me.recchk.Name = "recchk"
        Me.recchk.Size = New System.Drawing.Size(73, 17)
        Me.recchk.TabIndex = 0
        Me.recchk.Text = "record log"
        Me.recchk.UseVisualStyleBackColor = True
        '
        'okbtn
        '
        Me.okbtn.Location = New System.Drawing.Point(100, 66)
        Me.okbtn.Name = "okbtn"
        Me.okbtn.Size = New System.Drawing.Size(95, 23)
        Me.okbtn.TabIndex = 2
        Me.okbtn.Text = "ok"
        Me.okbtn.UseVisualStyleBackColor = True
        '
        'Form2
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ClientSize = New System.Drawing.Size(198, 92)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.okbtn)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form2"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "settings"
        Me.TopMost = True
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents logchk As System.Windows.Forms.CheckBox
    Friend WithEvents nmechk As System.Windows.Forms.CheckBox
    Friend WithEvents iptchk As System.Windows.Forms.CheckBox
    Friend WithEvents recchk As System.Windows.Forms.CheckBox
    Friend WithEvents logtxt As System.Windows.Forms.TextBox
    Friend WithEvents okbtn As System.Windows.Forms.Button
End Class
End Namespace
