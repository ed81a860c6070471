' Runs the real MelviDor.exe under Mono through stubs/start.sh, with the stand-ins from stubs/, as a
' user does. Needs a DISPLAY (the README's test command runs under xvfb-run), where xdotool answers
' the launcher's message boxes.
Public Class LauncherTests
    Implements IDisposable

    ' The repository's root, four folders above tests/bin/Debug/net48.
    Private Shared ReadOnly root As String = IO.Path.GetFullPath(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", ".."))
    Private ReadOnly dir As String = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())).FullName
    Private ReadOnly app As String = IO.Path.Combine(dir, "app")

    Public Sub Dispose() Implements IDisposable.Dispose
        IO.Directory.Delete(dir, True)
    End Sub

    Private Function AppFile(ByVal name As String) As String
        Dim path = IO.Path.Combine(app, name)
        Return If(IO.File.Exists(path), IO.File.ReadAllText(path), "")
    End Function

    ' Runs the start command with APP_DIR app, pressing Return while the launcher's log holds answerAfter.
    Private Function Launch(Optional ByVal registry As String = "", Optional ByVal served As String = "", Optional ByVal answerAfter As String = Nothing) As Integer
        Dim info As New ProcessStartInfo("bash", String.Format("""{0}/stubs/start.sh"" ""{1}"" ""{2}"" ""{3}""", root, registry, served, app))
        info.UseShellExecute = False
        info.EnvironmentVariables("SKIP_BUILD") = "1"
        Dim deadline = DateTime.Now.AddMinutes(2)
        Using p = Process.Start(info)
            Do Until p.WaitForExit(1000)
                If answerAfter IsNot Nothing AndAlso AppFile("MelviDor.log").Contains(answerAfter) Then Process.Start("xdotool", "key Return").WaitForExit()
                Assert.True(DateTime.Now < deadline, "The launcher did not exit.")
            Loop
            Return p.ExitCode
        End Using
    End Function

    ' Puts a built program of the repository at the .NET 4 installer's URL path under served.
    Private Sub ServeAsDotNet4Installer(ByVal served As String, ByVal program As String)
        Dim folder = IO.Directory.CreateDirectory(IO.Path.Combine(served, "download/5/6/2/562A10F9-C9F4-4313-A044-9C94E0A8FAC8")).FullName
        IO.File.Copy(IO.Path.Combine(root, program), IO.Path.Combine(folder, "dotNetFx40_Client_x86_x64.exe"))
    End Sub

    <Fact>
    Public Sub FullRunInstallsThenSecondRunUsesTheVerifiedCopy()
        Assert.Equal(0, Launch())
        Dim log = AppFile("MelviDor.log")
        Assert.Contains("Checking Installed Microsoft .NET versions ...", log)
        Assert.Contains(".NET 4.0 installation was successful.", log)
        Assert.Contains("Downloading Installer ...", log)
        Assert.Contains("file is valid", log)
        For i = 1 To 20
            If AppFile("DTISQLInstaller.started.log") <> "" Then Exit For
            Threading.Thread.Sleep(500)
        Next
        Assert.Contains("DTISQLInstaller started", AppFile("DTISQLInstaller.started.log"))

        IO.File.Delete(IO.Path.Combine(app, "MelviDor.log"))
        Assert.Equal(0, Launch())
        Assert.Contains("hash is verified", AppFile("MelviDor.log"))
        Assert.DoesNotContain("Downloading Installer", AppFile("MelviDor.log"))
        Assert.DoesNotContain("DTISQLInstaller.exe HTTP", AppFile("DownloadServer.log"))
    End Sub

    <Fact>
    Public Sub InstallerThatFailsItsHashIsDeleted()
        Dim served = IO.Path.Combine(dir, "served")
        ServeAsDotNet4Installer(served, "stubs/DotNet4Installer/bin/Debug/net48/dotNetFx40_Client_x86_x64.exe")
        Dim programs = IO.Directory.CreateDirectory(IO.Path.Combine(served, "programs")).FullName
        IO.File.WriteAllBytes(IO.Path.Combine(programs, "DTISQLInstaller.exe"), {1, 2, 3})
        Dim approved As New KWHash(New Byte() {1, 2, 4})
        approved.GenerateHash()
        approved.SaveToFile(IO.Path.Combine(programs, "DTISQLInstaller.exe.kwh"))

        Assert.Equal(1, Launch(served:=served, answerAfter:="file is invalid"))
        Assert.Contains("GET http://downloads.example/programs/DTISQLInstaller.exe HTTP", AppFile("DownloadServer.log"))
        Assert.False(IO.File.Exists(IO.Path.Combine(app, "DTISQLInstaller.exe")))
    End Sub

    <Fact>
    Public Sub FailedDotNet4InstallOffersTheReboot()
        ' A served program that writes no installation log stands for an installer that failed.
        ServeAsDotNet4Installer(IO.Path.Combine(dir, "served"), "stubs/DTISQLInstaller/bin/Debug/net48/DTISQLInstaller.exe")
        Dim shutdownLog = IO.Path.Combine(root, "stubs/Shutdown/bin/Debug/net48/shutdown.log")
        IO.File.Delete(shutdownLog)

        Assert.Equal(1, Launch(served:=IO.Path.Combine(dir, "served"), answerAfter:=".NET 4 installation failed"))
        Assert.Contains("User selected to reboot", AppFile("MelviDor.log"))
        Assert.Contains("shutdown /r /t 1", IO.File.ReadAllText(shutdownLog))
    End Sub

    <Fact>
    Public Sub MissingDotNet2EndsTheRun()
        Dim registry = IO.Path.Combine(dir, "registry")
        Process.Start("cp", String.Format("-r ""{0}/stubs/registry"" ""{1}""", root, registry)).WaitForExit()
        IO.Directory.Delete(IO.Path.Combine(registry, "LocalMachine/software/microsoft/net framework setup/ndp/v2.0.50727"), True)

        Assert.Equal(1, Launch(registry, answerAfter:=".NET 2.0 is missing"))
        Assert.Contains(".NET 2.0 is missing", AppFile("MelviDor.log"))
        Assert.DoesNotContain(".NET 4.0", AppFile("MelviDor.log"))
    End Sub

End Class
