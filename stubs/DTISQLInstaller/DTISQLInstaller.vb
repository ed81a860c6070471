' Stand-in for DTISQLInstaller.exe, the installer that the launcher downloads, verifies and starts.
' It installs nothing: it records that it was started, as a time-stamped line in
' DTISQLInstaller.started.log beside itself, and exits.
Module DTISQLInstaller

    Sub Main()
        ' The launcher starts it by a path with a backslash before the file name, which is no
        ' separator under Mono.
        Dim location = Reflection.Assembly.GetEntryAssembly().Location.Replace("\"c, IO.Path.DirectorySeparatorChar)
        IO.File.AppendAllText(IO.Path.Combine(IO.Path.GetDirectoryName(location), "DTISQLInstaller.started.log"),
                              String.Format("{0}: DTISQLInstaller started{1}", DateTime.Now, Environment.NewLine))
    End Sub

End Module
