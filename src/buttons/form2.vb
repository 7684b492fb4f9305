' Dialog handlers: OK closes the form, recchk controls whether logchk and iptchk can be changed,
' and nmechk and logchk make labels on the default Form1 instance repaint.
Namespace buttons
Public Class Form2

    Private Sub okbtn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles okbtn.Click
        Me.Close()
    End Sub

    Private Sub recchk_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles recchk.CheckedChanged
        ' Disabling leaves logchk and iptchk checked or unchecked as they were; only whether the
        ' user can change them follows recchk.
        If recchk.Checked Then
            logchk.Enabled = True
            iptchk.Enabled = True
        Else
            logchk.Enabled = False
            iptchk.Enabled = False
        End If
    End Sub

    Private Sub nmechk_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles nmechk.CheckedChanged
        Form1.namelbl.Invalidate()
    End Sub

    Private Sub logchk_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles logchk.CheckedChanged
        Form1.loglbl.Invalidate()
    End Sub
End Class
End Namespace
