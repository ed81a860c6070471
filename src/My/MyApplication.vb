' Handles two application events: unhandled exceptions are logged in full and shown in a modal
' dialog, and a later launch brings the running instance forward.
Imports Microsoft.VisualBasic.ApplicationServices

Namespace My
    Partial Class MyApplication
        Dim nl As String = Environment.NewLine()
        Public Overloads Sub OnUnhandledException(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.UnhandledExceptionEventArgs) Handles Me.UnhandledException
            modLog.Log("Unhandled Exception in Application")
            modLog.Log(e.Exception.ToString)
            Using f = New FormUnhandledException()
                f.ExMessage = e.Exception.Message
                ' Only the first inner exception's message is added, after a blank line; deeper
                ' ones reach only the log via ToString.
                If Not IsNothing(e.Exception.InnerException) Then
                    f.ExMessage = f.ExMessage + nl + nl + "Inner Exception: " + e.Exception.InnerException.Message
                End If
                f.ShowDialog()
            End Using
        End Sub

        Public Overloads Sub OnStartupNextInstance(ByVal sender As Object, ByVal e As StartupNextInstanceEventArgs) Handles Me.StartupNextInstance
            e.BringToForeground = True
        End Sub
    End Class

End Namespace
