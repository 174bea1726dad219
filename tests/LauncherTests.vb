''' <summary>
''' Tests for the launcher that drive it through the App subclass. Start builds the main window, and
''' NextInstance plays a second launch into the running one. The file list in blocks.globals is
''' shared static state, so files added by one test stay visible to later tests.
''' </summary>
Public Class LauncherTests
    ' Opens the launcher's protected steps to the tests.
    Private Class App
        Inherits starter.Singlecon

        Public Function Start() As Form
            OnCreateMainForm()
            Return Window
        End Function

        Public ReadOnly Property Window As Form
            Get
                Return MainForm
            End Get
        End Property

        Public Sub NextInstance(ParamArray args As String())
            ' The first argument fills the program-path slot that parseCommandLine skips.
            OnStartupNextInstance(New Microsoft.VisualBasic.ApplicationServices.StartupNextInstanceEventArgs(
                New System.Collections.ObjectModel.ReadOnlyCollection(Of String)(args), True))
        End Sub
    End Class

    <Fact>
    Public Sub StartOpensTheEditorCaptionedWithTheProgramName()
        Dim form = New App().Start()
        Assert.IsType(Of blocks.main)(form)
        Assert.Equal(vpwidget.globals.extd.name, form.Text)
    End Sub

    <Fact>
    Public Sub LaterLaunchListsItsFileInTheOpenWindow()
        Dim app As New App
        Dim form = app.Start()
        app.NextInstance("starter.exe", "later.txt")
        ' A later launch must reuse the open window instead of creating a new one.
        Assert.Same(form, app.Window)
        form.Show()
        Assert.Contains("later.txt", form.Controls.OfType(Of ListBox).Single().Items.Cast(Of String)())
        app.NextInstance()
        form.Close()
    End Sub

    <Fact>
    Public Sub UIThreadProblemShowsTheErrorDialog()
        Dim texts As New List(Of String)
        ' Every 100 ms the timer looks for an open error dialog, copies its control texts and
        ' closes it, so a dialog that waits for the user cannot hold up the test.
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick,
            Sub()
                For Each dialog In Application.OpenForms.OfType(Of vpwidget.ErrMsg)().ToList()
                    timer.Stop()
                    texts.AddRange(dialog.Controls.Cast(Of Control).Select(Function(c) c.Text))
                    dialog.Close()
                Next
            End Sub
        timer.Start()
        starter.Launcher.MYThreadHandler(Nothing, New System.Threading.ThreadExceptionEventArgs(New Exception("outer", New Exception("cause"))))
        Assert.Contains("UI Thread Problem", texts)
        ' Both messages must appear in one control, with the cause tagged inner=.
        Assert.Contains(texts, Function(t) t.Contains("outer") AndAlso t.Contains("inner=cause"))
    End Sub
End Class
