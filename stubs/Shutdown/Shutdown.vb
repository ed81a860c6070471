' Stand-in for Windows' shutdown.exe, which the launcher starts with "/r /t 1" when the user
' accepts a reboot. It reboots nothing: it records the request, as a time-stamped line with its
' arguments in shutdown.log in the current folder, and exits.
Module Shutdown

    Sub Main(ByVal args As String())
        IO.File.AppendAllText("shutdown.log", String.Format("{0}: shutdown {1}{2}", DateTime.Now, String.Join(" ", args), Environment.NewLine))
    End Sub

End Module
