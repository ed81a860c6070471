Module modLog

    ' The UI thread and the worker thread both log, so writes are serialized on this lock.
    Private ReadOnly logLock As New Object

    Private ReadOnly logPath As String = IO.Path.Combine(Application.StartupPath, "MelviDor.log")

    Public Sub Log(ByVal message As String)
        SyncLock logLock
            IO.File.AppendAllText(logPath, String.Format("{0}: {1}{2}", DateTime.Now, message, Environment.NewLine))
        End SyncLock
    End Sub

End Module
