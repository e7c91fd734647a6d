' Stand-in for the outside library that asks Windows to end the session (no registry serves it),
' compiled into 006's project. It only reports the request, one line on standard error: it never
' logs off, shuts down, restarts, suspends or hibernates the machine.

Namespace Org.Mentalis.Utilities

    Public Enum RestartOptions
        LogOff
        ShutDown
        Reboot
        Hibernate
        Suspend
    End Enum

    Public Class WindowsController
        ''' <summary>The requests made so far, newest last.</summary>
        Public Shared ReadOnly Requests As New ArrayList

        Public Shared Sub ExitWindows(ByVal how As RestartOptions, ByVal force As Boolean)
            Requests.Add(how)
            Console.Error.WriteLine("WindowsController.ExitWindows(" & how.ToString() & ", force=" & force.ToString() & ") requested; not carried out")
        End Sub
    End Class

End Namespace
