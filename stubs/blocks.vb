' Stand-in for the larger program's blocks library: its command-line parser and its two windows,
' the editor (main) and the single window (singleexe); the editor here only lists the files named.
Namespace blocks
    Public Enum ParseResult
        pr_default
        pr_single
    End Enum

    Public Class globals
        Public Shared files As New System.ComponentModel.BindingList(Of String)

        ' args(0) is the program's path; "/single" asks for the single window, any other argument names a file.
        Public Shared Function parseCommandLine(args As String(), later As Boolean) As ParseResult
            Dim result = ParseResult.pr_default
            For Each arg In args.Skip(1)
                If arg = "/single" Then
                    result = ParseResult.pr_single
                Else
                    files.Add(arg)
                End If
            Next
            Return result
        End Function
    End Class

    Public Class main
        Inherits Form

        Public Sub New()
            Text = vpwidget.globals.extd.name
            Controls.Add(New ListBox With {.Dock = DockStyle.Fill, .DataSource = globals.files})
        End Sub
    End Class

    Public Class singleexe
        Inherits Form

        Public Sub New()
            Text = vpwidget.globals.extd.name & " single"
        End Sub
    End Class
End Namespace
