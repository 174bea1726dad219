' Starts a single-instance Windows Forms application. Main installs handlers for unhandled and
' UI-thread exceptions, sets visual styles and the thread culture, then runs Singlecon.
' Singlecon's OnCreateMainForm initialises shared globals and picks the main form from the parsed
' command line. A later launch passes its arguments to the running instance instead of opening a
' second window. Errors that reach the handlers are shown in an ErrMsg dialog through showex.
Imports vplib
Imports System.Threading
Imports System.Globalization
Imports vpwidget
Imports System.AppDomain
Imports System.UnhandledExceptionEventArgs
Imports System.Threading.ThreadExceptionEventArgs


Public Class Singlecon
    Inherits Microsoft.VisualBasic.ApplicationServices.WindowsFormsApplicationBase

    ''' <summary>
    ''' The framework calls this during Run. An exception from init is only logged, so startup
    ''' continues. A failure while choosing the form is logged and rethrown to Main's catch.
    ''' </summary>
    Protected Overrides Sub OnCreateMainForm()

        WriteDebug("Creating main form")
        Try
            vplib.Globals.init()
        Catch e As Exception
            WriteDebug("An exception happend while creating form:")
            WriteDebug(e.Message + e.StackTrace)
        End Try

        vplib.Globals.startupopt.endsec = DateTime.Now.AddYears(100)
        With vpwidget.globals.extd
            .mode2 = 0
            .mode = 2
        
            Me.IsSingleInstance = True
            .initfirm(Application.StartupPath, "12Blocks")
            .weburl = "http://vendor.example/products/12blocks/{0}"
            Try
                ' The False argument marks a first launch. If the result matches neither case,
                ' MainForm stays unset.
                Select Case blocks.globals.parseCommandLine(Environment.GetCommandLineArgs, False)
                    Case blocks.ParseResult.pr_default
                        Me.MainForm = New blocks.main
                    Case blocks.ParseResult.pr_single
                        Me.MainForm = New blocks.singleexe
                End Select
            Catch ex As Exception
                WriteDebug("create main exception:" & ex.Message)
                Throw
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Runs in the first instance when the program is launched again. The args array gets an upper
    ''' bound of Count - 1, so three arguments give args(0) to args(2). They are then parsed with
    ''' True to mark them as forwarded.
    ''' </summary>
    Private Sub MyApplication_StartupNextInstance(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.StartupNextInstanceEventArgs) Handles Me.StartupNextInstance
        e.BringToForeground = True
        Dim args(e.CommandLine.Count - 1) As String
        e.CommandLine.CopyTo(args, 0)
        MainForm.Activate()
        blocks.globals.parseCommandLine(args, True)
    End Sub

    Public Sub New()
        MyBase.New()
        ' Run checks this flag before OnCreateMainForm is called, so it must already be set here.
        Me.IsSingleInstance = True
    End Sub
End Class


Public Module Launcher

    Public Sub WriteDebug(ByVal t As String)
        Console.Out.WriteLine(t)
    End Sub


    Sub Main()
        Try
            Dim cd As System.AppDomain = System.AppDomain.CurrentDomain
            AddHandler cd.UnhandledException, AddressOf MYExceptionHandler
            AddHandler Application.ThreadException, AddressOf MYThreadHandler
            Application.SetCompatibleTextRenderingDefault(False)
            Application.EnableVisualStyles()
            WriteDebug("Hi!")
            Dim app As New Singlecon
            Dim culture As New CultureInfo("en-US")
            ' The culture is set before Run, so form creation and command-line parsing run under
            ' en-US formatting.
            Thread.CurrentThread.CurrentCulture = culture
            WriteDebug("Running")
            app.Run(Environment.GetCommandLineArgs)
        Catch ex As Exception
            showex(ex, "Main Thread Problem")
        End Try
        ' Reached after Run returns or after the error dialog closes.
        Application.Exit()
    End Sub

    ''' <summary>
    ''' Runs the application without the handlers, visual styles or culture set up in Main.
    ''' </summary>
    Sub Main2()
        Dim app As New Singlecon
        app.Run(Environment.GetCommandLineArgs)
    End Sub
   

    ''' <summary>
    ''' Puts the message and stack trace in a text box and appends the inner exception's when one is
    ''' present. It hides the link label and shows the dialog modally; Using disposes the dialog
    ''' afterwards.
    ''' </summary>
    Private Sub showex(ByVal ex As Exception, ByVal title As String)
        Using ef As New vpwidget.ErrMsg
            Dim tb As New RichTextBox
            With tb
                .Text = ex.Message + " " + ex.StackTrace
                If (ex.InnerException IsNot Nothing) Then
                    .Text &= ("inner=" & ex.InnerException.Message & ex.InnerException.StackTrace)
                End If
            End With
            Dim ll As New LinkLabel
            ll.Visible = False
            Dim lb As New Label
            lb.Text = title
            ef.upd(lb, ll, tb, "")
            ef.ShowDialog()
        End Using

    End Sub

    ''' <summary>
    ''' Casts ExceptionObject to Exception and exits the application once the dialog closes.
    ''' </summary>
    Public Sub MYExceptionHandler(ByVal sender As Object, _
    ByVal e As System.UnhandledExceptionEventArgs)

        ' Show the user a custom message:
        showex(CType(e.ExceptionObject, System.Exception), "Unhandled Exception Problem- Will have to close")
        Application.Exit()
    End Sub
    ''' <summary>
    ''' Unlike the domain handler, this one does not call Application.Exit, so the UI keeps running
    ''' after the dialog.
    ''' </summary>
    Public Sub MYThreadHandler(ByVal sender As Object, _
        ByVal e As System.Threading.ThreadExceptionEventArgs)

        ' Show the user a custom message:
        showex(e.Exception, "UI Thread Problem")
    End Sub
End Module
