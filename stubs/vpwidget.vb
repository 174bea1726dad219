' Stand-in for the larger program's vpwidget library: the program's own settings and its error dialog.
Namespace vpwidget
    Public Class globals
        Public Shared extd As New extdata
    End Class

    Public Class extdata
        Public mode, mode2 As Integer
        Public weburl, path, name As String

        Public Sub initfirm(path As String, name As String)
            Me.path = path
            Me.name = name
        End Sub
    End Class

    Public Class ErrMsg
        Inherits Form

        ' Lays the given controls into the dialog: the label on top, the link at the bottom, the text in between.
        Public Sub upd(lb As Label, ll As LinkLabel, tb As RichTextBox, caption As String)
            tb.Dock = DockStyle.Fill
            lb.Dock = DockStyle.Top
            ll.Dock = DockStyle.Bottom
            Controls.AddRange({tb, lb, ll})
            Text = caption
        End Sub
    End Class
End Namespace
