' Stand-in for the larger program's vplib library: only the start-up options that the launcher sets.
Namespace vplib
    Public Class Globals
        Public Shared startupopt As StartupOptions

        Public Shared Sub init()
            startupopt = New StartupOptions
        End Sub
    End Class

    Public Class StartupOptions
        Public endsec As Date
    End Class
End Namespace
