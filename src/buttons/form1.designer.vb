Namespace buttons
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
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
        Me.namelbl = New System.Windows.Forms.Label()
        Me.loglbl = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'namelbl
        '
        Me.namelbl.Location = New System.Drawing.Point(12, 9)
        Me.namelbl.Name = "namelbl"
        Me.namelbl.Size = New System.Drawing.Size(260, 20)
        Me.namelbl.TabIndex = 0
        '
        'loglbl
        '
        Me.loglbl.Location = New System.Drawing.Point(12, 36)
        Me.loglbl.Name = "loglbl"
        Me.loglbl.Size = New System.Drawing.Size(260, 120)
        Me.loglbl.TabIndex = 1
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(284, 166)
        Me.Controls.Add(Me.loglbl)
        Me.Controls.Add(Me.namelbl)
        Me.KeyPreview = True
        Me.Name = "Form1"
        Me.Text = "buttons"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents namelbl As System.Windows.Forms.Label
    Friend WithEvents loglbl As System.Windows.Forms.Label
End Class
End Namespace
