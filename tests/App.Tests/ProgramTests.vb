''' <summary>
''' One test a job of the Visual Basic program, through the default instances of Form1 and Form2
''' that the program itself starts and that form2.vb reaches.
''' </summary>
Public Class ProgramTests

    ''' <summary>
    ''' Touches My.Application, then shows the default Form1, whose Load handler fills the name
    ''' label and shows Form2 beside it; DoEvents lets the queued window messages run, so these
    ''' handlers have finished before any assertion.
    ''' </summary>
    Private Shared Function StartProgram() As buttons.Form1
        Dim program As Object = My.Application
        Dim main As buttons.Form1 = My.Forms.Form1
        main.Show()
        My.Forms.Form2.Show()
        Application.DoEvents()
        Return main
    End Function

    ''' <summary>
    ''' Pixels of the label's own painting that differ from its background.
    ''' </summary>
    Private Shared Function TextPixels(ByVal label As Label) As Integer
        Dim count As Integer = 0
        ' DrawToBitmap raises the label's Paint event, so the Form2 checkbox state at this moment
        ' decides whether the handler clears the picture.
        Using picture As New Bitmap(label.Width, label.Height)
            label.DrawToBitmap(picture, New Rectangle(0, 0, label.Width, label.Height))
            For x As Integer = 0 To picture.Width - 1
                For y As Integer = 0 To picture.Height - 1
                    ' When the paint handler clears to BackColor, no pixel differs from BackColor,
                    ' so a hidden label counts 0.
                    If picture.GetPixel(x, y).ToArgb() <> label.BackColor.ToArgb() Then count += 1
                Next
            Next
        End Using
        Return count
    End Function

    <Fact>
    Public Sub StartsWithForm1AndTheSettingsWindowBesideIt()
        Dim main As buttons.Form1 = StartProgram()

        Assert.True(main.Visible)
        Assert.True(My.Forms.Form2.Visible)
        Assert.NotEqual("", main.namelbl.Text)
        Assert.Equal(My.User.Name, main.namelbl.Text)
    End Sub

    <Fact>
    Public Sub PlayerNameUncheckedHidesTheNameAndCheckedShowsIt()
        Dim main As buttons.Form1 = StartProgram()

        My.Forms.Form2.nmechk.Checked = False
        Assert.Equal(0, TextPixels(main.namelbl))

        My.Forms.Form2.nmechk.Checked = True
        Assert.True(TextPixels(main.namelbl) > 0)
    End Sub

    <Fact>
    Public Sub KeysPressedInForm1FillTheInputLogThatInputLogHidesAndShows()
        Dim main As buttons.Form1 = StartProgram()
        ' The log is emptied so that one key press gives exactly one entry.
        main.loglbl.Text = ""

        ' OnKeyDown is protected on Control, so reflection calls it to raise KeyDown as a real key
        ' would; the Form1 handler then appends Keys.A.ToString() plus a space.
        GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance) _
            .Invoke(main, New Object() {New KeyEventArgs(Keys.A)})
        Assert.Equal("A ", main.loglbl.Text)

        My.Forms.Form2.logchk.Checked = False
        Assert.Equal(0, TextPixels(main.loglbl))
        My.Forms.Form2.logchk.Checked = True
        Assert.True(TextPixels(main.loglbl) > 0)
    End Sub

    <Fact>
    Public Sub RecordLogUncheckedDisablesInputLogAndLastInputKeepingTheirChecks()
        StartProgram()
        Dim settings As buttons.Form2 = My.Forms.Form2
        ' Unchecking this first shows that re-enabling leaves its check unchanged, while logchk
        ' stays checked.
        settings.iptchk.Checked = False

        settings.recchk.Checked = False
        Assert.False(settings.logchk.Enabled)
        Assert.False(settings.iptchk.Enabled)

        settings.recchk.Checked = True
        Assert.True(settings.logchk.Enabled)
        Assert.True(settings.iptchk.Enabled)
        Assert.True(settings.logchk.Checked)
        Assert.False(settings.iptchk.Checked)
    End Sub

    <Fact>
    Public Sub OkClosesTheSettingsWindow()
        StartProgram()
        Dim settings As buttons.Form2 = My.Forms.Form2

        ' A modeless form that is shown and then closed is disposed, so the test expects both
        ' hidden and disposed.
        settings.okbtn.PerformClick()

        Assert.False(settings.Visible)
        Assert.True(settings.IsDisposed)
    End Sub
End Class
