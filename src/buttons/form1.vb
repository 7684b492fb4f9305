Namespace buttons
Public Class Form1

    ''' <summary>
    ''' Shows the player's name and opens the settings window beside the main window.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        namelbl.Text = My.User.Name
        Form2.Location = New Point(Me.Right, Me.Top)
        Form2.Show()
    End Sub

    ''' <summary>
    ''' KeyPreview is on, so every key pressed while Form1 is active reaches the input log.
    ''' </summary>
    Private Sub Form1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        loglbl.Text = loglbl.Text & e.KeyCode.ToString() & " "
    End Sub

    ''' <summary>
    ''' The label's text stays on screen only while the settings window's "player name" is checked.
    ''' </summary>
    Private Sub namelbl_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles namelbl.Paint
        If Not Form2.nmechk.Checked Then
            e.Graphics.Clear(namelbl.BackColor)
        End If
    End Sub

    Private Sub loglbl_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles loglbl.Paint
        If Not Form2.logchk.Checked Then
            e.Graphics.Clear(loglbl.BackColor)
        End If
    End Sub
End Class
End Namespace
