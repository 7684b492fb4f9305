Namespace My
    ''' <summary>
    ''' The program starts with Form1 as its main window.
    ''' </summary>
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.buttons.Form1
        End Sub
    End Class
End Namespace
