' Runs the real MelviDor.exe under Mono through stubs/start.sh, with the stand-ins from stubs/, as a
' user does, or as start.sh runs it with the test's own download host. Needs a DISPLAY (the README's
' test command runs under xvfb-run), where xdotool answers the launcher's message boxes.
Public Class LauncherTests
    Implements IDisposable

    ' The repository's root, four folders above tests/bin/Debug/net48.
    Private Shared ReadOnly root As String = IO.Path.GetFullPath(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", ".."))
    ' Holds a connection to the X server while the tests run: Xvfb resets when its last client leaves,
    ' and a launcher that connects during the reset can't open the display.
    Private Shared ReadOnly screen As Global.System.Windows.Forms.Screen = Global.System.Windows.Forms.Screen.PrimaryScreen
    ' Under Mono a finalizer that deletes a Graphics left undisposed now and then crashes the launcher
    ' (libgdiplus, in cairo_destroy); a nursery that a run seldom fills leaves fewer such finalizers.
    Private Const gcParams As String = "nursery-size=128m"
    Private ReadOnly dir As String = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())).FullName
    Private ReadOnly app As String = IO.Path.Combine(dir, "app")
    Private ReadOnly started As New List(Of Process)
    Private ReadOnly listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
    Private ReadOnly held As New List(Of Net.Sockets.TcpClient)
    Private ReadOnly requests As New List(Of String)

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each p In started.Where(Function(s) Not s.HasExited)
            p.Kill()
            p.WaitForExit()
        Next
        listener.Stop()
        held.ForEach(Sub(c) c.Close())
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
        info.EnvironmentVariables("MONO_GC_PARAMS") = gcParams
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

    ' The test's own download host, which can hold the answers that the stand-in gives at once. Each
    ' https URL comes as CONNECT, answered, then over TLS with stubs/certs.sh's certificate: the .NET 4
    ' installer's URL gets the installer stand-in's Content-Length and its first sent bytes, and the
    ' connection is closed once all are sent; any other request, and a part sent, is held.
    Private Sub Host(Optional ByVal sent As Integer = Integer.MaxValue)
        Dim installer = IO.File.ReadAllBytes(IO.Path.Combine(root, "stubs/DotNet4Installer/bin/Debug/net48/dotNetFx40_Client_x86_x64.exe"))
        Process.Start("bash", String.Format("""{0}/stubs/certs.sh"" ""{1}""", root, dir)).WaitForExit()
        Dim certificate As New Security.Cryptography.X509Certificates.X509Certificate2(IO.Path.Combine(dir, "host.pfx"), "")
        Dim request = Function(stream As IO.Stream)
                          Dim reader As New IO.StreamReader(stream, Text.Encoding.ASCII)
                          Dim line = reader.ReadLine()
                          Do Until String.IsNullOrEmpty(reader.ReadLine())
                          Loop
                          Return line.Split(" "c)(1)
                      End Function
        listener.Start()
        Dim t As New Threading.Thread(
            Sub()
                Try
                    Do
                        Dim client = listener.AcceptTcpClient()
                        held.Add(client)
                        request(client.GetStream())
                        Dim established = Text.Encoding.ASCII.GetBytes("HTTP/1.1 200 Connection established" & vbCrLf & vbCrLf)
                        client.GetStream().Write(established, 0, established.Length)
                        Dim tls As New Net.Security.SslStream(client.GetStream())
                        tls.AuthenticateAsServer(certificate)
                        Dim url = request(tls)
                        requests.Add(url)
                        If url.EndsWith("/dotNetFx40_Client_x86_x64.exe") Then
                            Dim head = Text.Encoding.ASCII.GetBytes(String.Format("HTTP/1.1 200 OK{0}Content-Length: {1}{0}{0}", vbCrLf, installer.Length))
                            tls.Write(head, 0, head.Length)
                            tls.Write(installer, 0, Math.Min(sent, installer.Length))
                            tls.Flush()
                            If sent >= installer.Length Then client.Close()
                        End If
                    Loop
                Catch ex As Exception
                    ' The listener was stopped at the test's end.
                End Try
            End Sub)
        t.IsBackground = True
        t.Start()
    End Sub

    ' Runs the built MelviDor.exe from app as start.sh runs it, reaching the test's own download host.
    Private Function Start() As Process
        If Not IO.Directory.Exists(app) Then
            IO.Directory.CreateDirectory(app)
            ' The program's files alone, as start.sh copies them: a start.sh run leaves its log there.
            For Each file In IO.Directory.GetFiles(IO.Path.Combine(root, "src/bin/Debug/net48")).Where(Function(f) f.EndsWith(".dll") OrElse f.Contains("MelviDor.exe"))
                IO.File.Copy(file, IO.Path.Combine(app, IO.Path.GetFileName(file)))
            Next
        End If
        Dim info As New ProcessStartInfo("mono", String.Format("""{0}/MelviDor.exe""", app))
        info.UseShellExecute = False
        info.WorkingDirectory = IO.Path.Combine(root, "stubs/Shutdown/bin/Debug/net48")
        Dim temp = IO.Directory.CreateDirectory(IO.Path.Combine(dir, "temp")).FullName
        info.EnvironmentVariables("TEMP") = temp
        info.EnvironmentVariables("TMPDIR") = temp
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        info.EnvironmentVariables("MONO_GC_PARAMS") = gcParams
        info.EnvironmentVariables("MONO_REGISTRY_PATH") = IO.Path.Combine(root, "stubs/registry")
        info.EnvironmentVariables("XDG_CONFIG_HOME") = IO.Path.Combine(dir, "config")
        info.EnvironmentVariables("http_proxy") = "http://" & listener.LocalEndpoint.ToString()
        started.Add(Process.Start(info))
        Return started.Last()
    End Function

    ' The exit code of a program that Start ran, once it has ended.
    Private Function Ended(ByVal launcher As Process) As Integer
        Assert.True(launcher.WaitForExit(20000), "The launcher did not exit.")
        Return launcher.ExitCode
    End Function

    Private Sub WaitUntil(ByVal condition As Func(Of Boolean), ByVal what As String)
        Dim deadline = DateTime.Now.AddMinutes(1)
        Do Until condition()
            Assert.True(DateTime.Now < deadline, "Waited in vain for " & what)
            Threading.Thread.Sleep(300)
        Loop
    End Sub

    ' The shown X windows named text: Mono gives each form, control and message box button one.
    Private Function Windows(ByVal text As String) As String()
        Dim info As New ProcessStartInfo("xdotool", String.Format("search --onlyvisible --name ""^{0}$""", text))
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        Using p = Process.Start(info)
            Return p.StandardOutput.ReadToEnd().Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
        End Using
    End Function

    ' Clicks the window named text, again each second, until a window named shown is shown or, with
    ' no shown, until the clicked window is gone: a window just shown may not take a click yet.
    Private Sub Click(ByVal text As String, Optional ByVal shown As String = Nothing)
        Dim id As String = Nothing
        WaitUntil(Function()
                      id = Windows(text).FirstOrDefault()
                      Return id IsNot Nothing
                  End Function, text)
        WaitUntil(Function()
                      Process.Start("xdotool", String.Format("mousemove --window {0} 5 5 click 1", id)).WaitForExit()
                      Threading.Thread.Sleep(1000)
                      Return If(shown Is Nothing, Not Windows(text).Contains(id), Windows(shown).Any())
                  End Function, "an answer to " & text)
    End Sub

    <Fact>
    Public Sub MainWindowCancelEndsTheRunAndASecondStartEndsAtOnce()
        Host()
        Dim launcher = Start()
        WaitUntil(Function() AppFile("MelviDor.log").Contains("downloading installer hash..."), "the .kwh request")
        Assert.Equal(0, Ended(Start()))
        Assert.Single(Text.RegularExpressions.Regex.Matches(AppFile("MelviDor.log"), "Application Started"))

        Click("Cancel", "No")
        Click("No")
        Threading.Thread.Sleep(2000)
        Assert.False(launcher.HasExited)
        Click("Cancel", "Yes")
        Click("Yes")
        Assert.Equal(0, Ended(launcher))
        Assert.DoesNotContain("Downloading Installer", AppFile("MelviDor.log"))
    End Sub

    <Fact>
    Public Sub CancelDownloadEndsTheRunWithoutTheDotNet4Installer()
        Host(sent:=4096)
        Dim launcher = Start()
        WaitUntil(Function() Windows("Downloading Microsoft .NET Framework 4 Installation").Any() AndAlso requests.Count > 0, "the .NET 4 download")
        Click("Cancel Download", "Yes")
        Click("Yes")
        Click("OK")
        WaitUntil(Function() AppFile("MelviDor.log").Contains("user cancelled .NET 4 download"), "the cancel")
        Click("OK")
        Assert.Equal(1, Ended(launcher))
        Assert.DoesNotContain("attempting to start .NET 4 installation", AppFile("MelviDor.log"))
    End Sub

    <Fact>
    Public Sub RunningInstallerEndsTheRunBeforeAnyWork()
        ' Mono names a native program by its file: a copy of sleep is a running DTISQLInstaller.
        Process.Start("cp", String.Format("/bin/sleep ""{0}/DTISQLInstaller""", dir)).WaitForExit()
        Dim info As New ProcessStartInfo(IO.Path.Combine(dir, "DTISQLInstaller"), "600")
        info.UseShellExecute = False
        started.Add(Process.Start(info))

        ' The message comes before anything is logged, so Return is pressed until the launcher ends.
        Assert.Equal(0, Launch(answerAfter:=""))
        Assert.DoesNotContain("Application Started", AppFile("MelviDor.log"))
    End Sub

    <Fact>
    Public Sub FullRunInstallsThenSecondRunUsesTheVerifiedCopy()
        Assert.Equal(0, Launch())
        ' Both hosts are reached over TLS only: an http URL would come as "GET http://...".
        Assert.Contains("CONNECT download.microsoft.com:443", AppFile("DownloadServer.log"))
        Assert.Contains("CONNECT downloads.example:443", AppFile("DownloadServer.log"))
        Assert.DoesNotContain("GET http:", AppFile("DownloadServer.log"))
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
        Assert.Contains("GET /programs/DTISQLInstaller.exe HTTP", AppFile("DownloadServer.log"))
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
        ' The launcher exits right after it starts shutdown.exe, which may not have written yet.
        WaitUntil(Function() IO.File.Exists(shutdownLog), "the shutdown stand-in")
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
