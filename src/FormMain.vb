''' <summary>
''' A Windows Forms launcher that checks .NET Framework prerequisites, then downloads and starts a
''' separate installer. When the form is shown it quits if a DTISQLInstaller process is already
''' running, and otherwise starts Main on a background STA thread. Main reads the framework setup
''' keys under HKLM and exits if 2.0, 3.0 or 3.5 is missing; if 4 is missing it downloads and runs
''' the 4.0 client installer. It then fetches a hash file and the installer, compares them through
''' KWHash, launches the installer and ends the process with Environment.Exit. Feedback and
''' UpdateProgressBar hop to the UI thread so the worker can call them.
''' </summary>
Public Class FormMain

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Holds the latest status text so the same string goes to both Feedback and Log; both the UI
    ''' thread (in Shown) and the worker thread in Main write it.
    ''' </summary>
    Dim logMsg As String = ""

    Public Sub Feedback(ByVal Message As String)

        ' When called from the worker thread, BeginInvoke queues the same call on the UI thread
        ' and returns at once, so the worker never waits for the list box to update.
        If Me.InvokeRequired Then
            Me.BeginInvoke(New MethodInvoker(Sub() Feedback(Message)))
            Return
        End If

        ' Each entry is prefixed with the current local time in the default DateTime format.
        lbFeedback.Items.Add(String.Format("{0}: {1}", DateTime.Now, Message))
        ' Setting TopIndex to the last index scrolls the list so the newest message stays visible.
        lbFeedback.TopIndex = lbFeedback.Items.Count - 1
    End Sub

    ''' <summary>
    ''' Value must lie inside the bar's Minimum..Maximum range, or ProgressBar throws; passing
    ''' NewMax 0 keeps the current maximum, so this method cannot set a maximum of zero.
    ''' </summary>
    Public Sub UpdateProgressBar(ByVal Value As Integer, Optional ByVal NewMax As Integer = 0)

        If Me.InvokeRequired Then
            Me.BeginInvoke(New MethodInvoker(Sub() UpdateProgressBar(Value, NewMax)))
            Return
        End If

        ' For example, UpdateProgressBar(2) leaves the maximum of 4 set in Shown and fills the bar
        ' halfway.
        If Not NewMax = 0 Then ProgressBar.Maximum = NewMax
        ProgressBar.Value = Value

    End Sub

    Private Sub FormMain_Shown(sender As Object, e As System.EventArgs) Handles Me.Shown

        ' Quits with exit code 0 if any process by that name is running, so the launcher never
        ' runs alongside the installer it starts.
        For Each myProc As Process In Process.GetProcessesByName("DTISQLInstaller")
            If myProc.ProcessName = "DTISQLInstaller" Then
                MsgBox("An instance of the Installer is already running. The Launcher will now quit.")
                Environment.Exit(0)
            End If
        Next

        'start the work
        ProgressBar.Maximum = 4

        logMsg = "Application Started"
        Feedback(logMsg)
        Log(logMsg)

        'continue work function on a new background thread
        Dim t As New Threading.Thread(New Threading.ThreadStart(AddressOf Main))
        t.Name = "Main Worker Thread"
        ' A background thread does not keep the process alive if the form closes first.
        t.IsBackground = True
        ' The worker shows a FolderBrowserDialog and modal forms, which need a single-threaded
        ' apartment; the state must be set before Start.
        t.SetApartmentState(Threading.ApartmentState.STA)
        t.Start()

    End Sub

    ''' <summary>
    ''' Runs on the worker thread. Progress steps 1 to 4 mark the registry read, the version check,
    ''' the .NET 4 handling and the installer download. Each blocking error shows a message box and
    ''' exits with code 1.
    ''' </summary>
    Private Sub Main()

        logMsg = "Checking Installed Microsoft .NET versions ..."
        Feedback(logMsg)
        Log(logMsg)

        Dim DotNet2_Installed As Boolean
        Dim DotNet3_Installed As Boolean
        Dim DotNet35_Installed As Boolean
        Dim DotNet4_Installed As Boolean

        Dim versionname As String
        Dim subkey As String
        Dim versionText As String
        Dim SPValue As String
        Dim InstallValue As String
        Dim objRegKey As Microsoft.Win32.RegistryKey
        Dim objRegSubKey As Microsoft.Win32.RegistryKey
        Dim frameworkVersions As List(Of String) = New List(Of String)
        ' Each child key whose name starts with "v" holds one framework version's Version, SP and
        ' Install values.
        Const mainKey As String = "SOFTWARE\Microsoft\NET Framework Setup\NDP\"
        Try
            ' OpenSubKey returns Nothing when the key is absent; GetSubKeyNames then throws, and
            ' the Catch below turns that into an exit.
            Using pRegKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(mainKey)

                'this code scans for all registry key folders who's name begins with 'v'
                'for each such folder (i.e. v2.0.50727) it will open it check for different possible registry values
                'if any of the registry values are found the Frameworks data will be added to our frameworkVersions list
                For Each subkey In pRegKey.GetSubKeyNames()
                    ' StartsWith is case-sensitive here, so only lowercase "v" names are scanned.
                    If subkey.StartsWith("v") Then
                        objRegKey = pRegKey.OpenSubKey(subkey)
                        versionText = DirectCast(objRegKey.GetValue("Version", ""), String)
                        ' SP and Install go through ToString, so DWORD values compare as text such
                        ' as "1".
                        SPValue = objRegKey.GetValue("SP", "").ToString
                        InstallValue = objRegKey.GetValue("Install", "").ToString
                        'if build no and SP no are available
                        If InstallValue = "" Then   'no install info, must be later
                            ' For example, key "v2.0.50727" with Version "2.0.50727.5420", SP 2
                            ' and Install 1 skips this branch and produces "v2.0.50727
                            ' 2.0.50727.5420  SP2" in the next one.
                            frameworkVersions.Add(subkey & "  " & versionText)
                        ElseIf SPValue <> "" AndAlso InstallValue = "1" Then
                            frameworkVersions.Add(subkey & "  " & versionText & "  SP" + SPValue)
                        End If
                        ' A key with no Version value, such as a v4 container, is searched one
                        ' level deeper. SP is re-read only when the subkey has a Version;
                        ' otherwise the value read earlier carries over.
                        If versionText = "" Then 'if no build no, take registry key name as build no and look deeper
                            For Each versionname In objRegKey.GetSubKeyNames()
                                objRegSubKey = objRegKey.OpenSubKey(versionname)
                                versionText = DirectCast(objRegSubKey.GetValue("Version", ""), String)
                                If versionText <> "" Then
                                    SPValue = objRegSubKey.GetValue("SP", "").ToString
                                End If
                                InstallValue = objRegSubKey.GetValue("Install", "").ToString
                                If InstallValue = "" Then  'no install info, must be later
                                    frameworkVersions.Add(subkey & "  " & versionText)
                                Else
                                    If SPValue <> "" AndAlso InstallValue = "1" Then
                                        'if there is a Service Pack, take the version no. and SP
                                        frameworkVersions.Add("  " & versionname & "  " & versionText & "  SP" + SPValue)
                                    ElseIf InstallValue = "1" Then
                                        'if there is no SP, take the version no. only
                                        frameworkVersions.Add("  " & versionname & "  " & versionText)
                                    End If
                                End If
                                ' Each key opened in the loop is closed before the next one is
                                ' opened.
                                objRegSubKey.Close()
                            Next
                        End If
                        objRegKey.Close()
                    End If
                Next

            End Using
        Catch ex As Exception
            ' Any registry failure is logged and ends the process with code 1.
            Log("Exception occurred while reading registry for .NET versions.")
            log(ex.ToString)
            MessageBox.Show("Failure reading the Registry. This application must exit. Error: " & ex.Message, "DRARITEC Installer")
            Environment.Exit(1)
        End Try

        UpdateProgressBar(1)

        'if no frameworks were detected, exit program
        With frameworkVersions
            If .Count > 0 Then
                Dim count = 0
                Try
                    For Each i As String In frameworkVersions
                        ' The two leading characters are matched after lowercasing. Subkey entries
                        ' begin with two spaces, trim to an empty string and match no case.
                        Select Case i.Substring(0, 2).ToLower.Trim
                            Case "v2"
                                DotNet2_Installed = True
                            Case "v3"
                                ' A v3 entry is split into 3.0 and 3.5 by its first four
                                ' characters; every top-level entry has at least four characters
                                ' because the name is followed by two spaces.
                                Select Case i.Substring(0, 4).ToLower.Trim
                                    Case "v3.0"
                                        DotNet3_Installed = True
                                    Case "v3.5"
                                        DotNet35_Installed = True
                                End Select
                            ' Scans ahead by list position: if either of the next two entries,
                            ' trimmed, starts with "Client" or "Full", .NET 4 counts as installed.
                            ' For example, the list ["v4  ", "  Client  4.0.30319  SP0"] sets the
                            ' flag when count is 0.
                            Case "v4"

                                'a v4 folder only acts as a container for subfolders ("Client", "Full")
                                'the folders do not denote a completed installation on their own
                                'the existence of the subfolders denotes an actual installation
                                '
                                'thus, in order to be installed a full or client sub-folder must appear
                                'immediately after the v4 folder in the unsorted list

                                'if another v4 ("Client") folder exists after the one found above
                                If count + 1 >= frameworkVersions.Count Then Continue For

                                'and if it is not empty
                                If Not frameworkVersions(count + 1) Is Nothing Then

                                    'and if it's package title starts out as "Client"
                                    If frameworkVersions(count + 1).Trim.StartsWith("Client") Then

                                        'then .Net 4 is installed
                                        DotNet4_Installed = True

                                    End If

                                    'and if it's title starts out as "Full"
                                    If frameworkVersions(count + 1).Trim.StartsWith("Full") Then

                                        'then .Net 4 is installed
                                        DotNet4_Installed = True

                                    End If

                                End If

                                'if another v4 ("Full") folder exists after the ones found above
                                If count + 2 >= frameworkVersions.Count Then Continue For

                                'and if it is not empty
                                If Not frameworkVersions(count + 2) Is Nothing Then

                                    'and if it's package title starts out as "Client"
                                    If frameworkVersions(count + 2).Trim.StartsWith("Client") Then

                                        'then .Net 4 is installed
                                        DotNet4_Installed = True

                                    End If

                                    'and if it's title starts out as "Full"
                                    If frameworkVersions(count + 2).Trim.StartsWith("Full") Then

                                        'then .Net 4 is installed
                                        DotNet4_Installed = True

                                    End If

                                End If

                        End Select
                        ' count is the position used for the look-ahead above. The Continue For
                        ' statements in the v4 case jump past this increment.
                        count += 1
                    Next
                Catch ex As Exception
                    ' Any failure during the scan is logged and ends the process with code 1.
                    Log("Exception occurred while scanning for .NET versions.")
                    log(ex.ToString)
                    MessageBox.Show("Internal failure. Please contact Selvavo Tech Support. This program must now exit. Error: " & ex.Message, "DRARITEC Installer")
                    Environment.Exit(1)
                End Try
            Else
                'couldn't log and release the exception info here for I had no exception object
                Log("Unexpected failure while detecting installed Microsoft .NET versions.")
                ' An empty list means no "v" key produced an entry, so no version can be
                ' confirmed.
                MessageBox.Show("Failure detecting installed Microsoft .NET Framework versions. This application will now exit.", "DRARITEC Installer")
                Environment.Exit(1)
            End If
        End With

        UpdateProgressBar(2)

        ' Only .NET 4 is installed automatically; a missing 2.0, 3.0 or 3.5 ends the run with
        ' instructions to the user.
        If Not DotNet2_Installed Then
            Log(".NET 2.0 is missing")
            MessageBox.Show("Microsoft .NET 2.0 is not present. Please enable/install .NET Framework 2.0", "DRARITEC Installer")
            Environment.Exit(1)
        End If

        If Not DotNet3_Installed Then
            Log(".NET 3.0 is missing")
            MessageBox.Show("Microsoft .NET 3.0 is not present. Please enable/install .NET Framework 3.0", "DRARITEC Installer")
            Environment.Exit(1)
        End If

        If Not DotNet35_Installed Then
            Log(".NET 3.5 is missing")
            MessageBox.Show("Microsoft .NET 3.5 is not present. Please enable/install .NET Framework 3.5", "DRARITEC Installer")
            Environment.Exit(1)
        End If

        If Not DotNet4_Installed Then

            logMsg = "Microsoft .NET 4.0 is not present and will be automatically downloaded."
            Feedback(logMsg)
            Log(logMsg)

            'download and launch .net 4 installer if it doesn't exist

            Dim URL As String, LocalPath As String, LocalLogPath As String
            ' Fixed download address of the .NET Framework 4 client installer.
            URL = "https://download.microsoft.com/download/5/6/2/562A10F9-C9F4-4313-A044-9C94E0A8FAC8/dotNetFx40_Client_x86_x64.exe"
            ' If TEMP is not set, ExpandEnvironmentVariables leaves the text unchanged, the
            ' directory test fails and the user is asked for a folder.
            Dim selectedDownloadPath = Environment.ExpandEnvironmentVariables("%TEMP%")

            ' Loops until the chosen path exists; Cancel on the prompt is the only way out without
            ' a valid folder.
            While Not IO.Directory.Exists(selectedDownloadPath)
                Log(selectedDownloadPath & " does not exist, prompting user for new directory.")
                If MessageBox.Show(String.Format("The directory ""{0}"" does not exist. " & _
                               "Click OK to enter new location.", selectedDownloadPath), _
                               "Directory Not Found", MessageBoxButtons.OKCancel, _
                               MessageBoxIcon.Error) = DialogResult.Cancel Then
                    log("User clicked cancel")
                    MessageBox.Show("User clicked Cancel. This application will now exit.", "DRARITEC Installer")
                    Environment.Exit(1)
                End If
                Using frm As New FolderBrowserDialog
                    frm.Description = "Select a temporary file download location."
                    frm.ShowNewFolderButton = True
                    ' The dialog result is not checked; the loop condition tests whatever
                    ' SelectedPath holds.
                    frm.ShowDialog()

                    selectedDownloadPath = frm.SelectedPath
                End Using
            End While

            Log(".net 4 will be downloaded to: " & selectedDownloadPath)

            LocalPath = selectedDownloadPath & "\" & URL.Substring(URL.LastIndexOf("/"c))
            ' The result check below reads this path with ".html" appended.
            LocalLogPath = LocalPath & "_Install.log"

            Try
                ' FormDownloadFile receives the source URL and the destination path; a Cancel
                ' result ends the process, and any exception from the form is caught below.
                Using frm As New FormDownloadFile(URL, LocalPath)
                    frm.Text = "Downloading Microsoft .NET Framework 4 Installation"

                    If frm.ShowDialog = DialogResult.Cancel Then
                        Log("user cancelled .NET 4 download")
                        MessageBox.Show("Download cancelled. This application will exit.", "DRARITEC Installer")
                        Environment.Exit(1)
                    End If
                End Using
            Catch ex As Exception

                logMsg = "Exception occurred while downloading file."
                log(logMsg)
                Feedback(logMsg)

                log(ex.ToString)

                ' Shows the exception type, message and inner message in a box after it has been
                ' logged.
                DisplayException(ex)

                MessageBox.Show("This application will now exit.", "DRARITEC Installer")
                Environment.Exit(1)

            End Try

            ' The download form can close without Cancel even though no file was written, so the
            ' file's presence is checked before running it.
            If Not IO.File.Exists(LocalPath) Then
                Log("Expected file missing: " & LocalPath)
                Dim message = String.Format("The file: ""{0}"" does not exist. " & _
                                            "Installation cannot continue. This " & _
                                            "application will now exit.", LocalPath)

                MessageBox.Show(message, "File Not Found", _
                                                          MessageBoxButtons.OK, MessageBoxIcon.Error)
                Environment.Exit(1)

            End If

            Try

                Log("attempting to start .NET 4 installation ...")
                Dim pStartInfo As New ProcessStartInfo()
                With pStartInfo
                    .FileName = LocalPath
                    ' /passive shows progress without asking for input, /promptrestart asks before
                    ' restarting, and /log writes the setup report; the log path is quoted in case
                    ' it contains spaces.
                    .Arguments = "/passive /promptrestart /log """ & LocalLogPath & """"
                End With

                Using pProcess As New Process()
                    pProcess.StartInfo = pStartInfo
                    pProcess.Start()
                    ' Blocks the worker until setup finishes, so the log is complete before it is
                    ' read. The exit code is not read; success is taken from the log.
                    pProcess.WaitForExit()
                End Using

            Catch ex As Exception

                Log("Exception occurred while launching .NET 4 installer")
                Log(ex.ToString)

                DisplayException(ex)

                MessageBox.Show("This application will exit.", "DRARITEC Installer")
                Environment.Exit(1)
            End Try


            Dim wasSuccessful = False
            Dim rebootRequired = False

            Try
                ' If the HTML log is absent, both flags stay False and the run counts as failed.
                If IO.File.Exists(LocalLogPath & ".html") Then
                    Using r As New IO.StreamReader(LocalLogPath & ".html")

                        Dim line = ""
                        While Not r.EndOfStream
                            line = r.ReadLine()
                            ' Every line is scanned, so the last "Final Result:" line sets both
                            ' flags.
                            If line.Contains("Final Result:") Then
                                wasSuccessful = line.Contains("Installation completed successfully")
                                rebootRequired = line.Contains("Changes will not be effective until the system is rebooted.")
                            End If
                        End While

                    End Using
                End If

            Catch ex As Exception

                Log("Exception occurred while reading .NET 4 installation log file")
                Log(ex.ToString)

                DisplayException(ex)

                MessageBox.Show("This application will exit.", "DRARITEC Installer")
                Environment.Exit(1)

            End Try

            ' On failure rebootRequired is forced True, so the user is always offered a reboot and
            ' the process then exits with code 1.
            If Not wasSuccessful Then
                Log(".NET 4 installation failed or the installation log could not be read.")

                MessageBox.Show("Could not verify installation. Try rebooting the machine and " & _
                                "re-running this application.", "Failed", MessageBoxButtons.OK, MessageBoxIcon.Error)

                'rebootRequired is a consolation prize -- we skip exiting to force the user to reboot
                rebootRequired = True

            Else

                ' On success with no reboot needed, Main goes on to fetch the installer.
                logMsg = ".NET 4.0 installation was successful."
                log(logMsg)
                Feedback(logMsg)

            End If

            If rebootRequired Then
                Log("Reboot is required")
                If MessageBox.Show("Reboot now?", "Reboot Required", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = Windows.Forms.DialogResult.Yes Then
                    Log("User selected to reboot")
                    ' Restarts Windows after one second; the Exit call below runs immediately
                    ' either way.
                    Process.Start("shutdown.exe", "/r /t 1")
                Else
                    Log("User selected to not reboot")
                End If

                ' IIf returns Object, so CInt gives 0 on success and 1 otherwise.
                Environment.Exit(CInt(IIf(wasSuccessful, 0, 1)))
            End If

        End If

        UpdateProgressBar(3)

        'download Selvavo's installer from the network

        Dim installerURL As String = "https://downloads.example/programs/DTISQLInstaller.exe"
        ' The installer is stored beside the launcher's own executable.
        Dim localPath_Installer As String = Application.StartupPath & "\DTISQLInstaller.exe"

        log("Installer URL: " & installerURL)
        log("Local Path: " & localPath_Installer)

        ' Cleared only when an existing local copy matches the published hash.
        Dim bShouldDownloadInstaller As Boolean = True

        'get the approved hash for the installer file from network
        log("downloading installer hash...")
        ' Declared outside the Try blocks so both hashes can be disposed at the end of Main.
        Dim networkHash As KWHash = Nothing
        Dim localHash As KWHash = Nothing
        Try
            Dim hashBytes As Byte()
            Using server As New Net.WebClient
                ' A failed hash download is only logged, and networkHash stays Nothing.
                hashBytes = server.DownloadData("https://downloads.example/programs/DTISQLInstaller.exe.kwh")
                log("download successful")
            End Using
            ' Builds the expected hash from the downloaded .kwh bytes.
            networkHash = KWHash.LoadFromKWHBytes(hashBytes)
        Catch ex As Exception
            log("download failed - " & ex.GetType.ToString & ":")
            log(ex.Message)
        End Try


        'if file already exists locally, compare its hash key with the approved key from the network
        'if they donot match, then the file will be downloaded, otherwise, skipped
        If System.IO.File.Exists(localPath_Installer) Then
            log("local path already exists. Running hash check...")
            ' The local hash is computed from the file on disk, and KWHash's = operator compares
            ' it with the published one.
            localHash = New KWHash(localPath_Installer)
            localHash.GenerateHash()
            If localHash = networkHash Then
                bShouldDownloadInstaller = False
                log("hash is verified, the file is valid")
            Else
                log("hash is invalid, the file will be downloaded")
            End If
        End If

        If bShouldDownloadInstaller Then
            logMsg = "Downloading Installer ..."
            log(logMsg)
            Feedback(logMsg)

            Using form As New FormDownloadFile(installerURL, localPath_Installer)

                form.Text = "Downloading Installer"

                ' Cancelling the download ends the process with code 1.
                If form.ShowDialog = DialogResult.Cancel Then
                    log("user cancelled download")
                    MessageBox.Show("Download was cancelled. This application will now exit.")
                    Environment.Exit(1)
                End If

            End Using
        End If

        UpdateProgressBar(4)

        'launch selvavo's installer
        Dim pProcess_Successful As Boolean = False
        If System.IO.File.Exists(localPath_Installer) Then

            ' A freshly downloaded file is checked again. A copy whose download was skipped
            ' already matched before.
            If bShouldDownloadInstaller Then
                log("running hash check on downloader...")
                localHash = New KWHash(localPath_Installer)
                localHash.GenerateHash()
                If Not localHash = networkHash Then
                    log("file is invalid")
                    MessageBox.Show("Failure downloading Installer file: the file is corrupted. This application will now exit.")
                    ' The bad file is deleted so the next run downloads it again instead of
                    ' reusing it.
                    IO.File.Delete(localPath_Installer)
                    Environment.Exit(1)
                Else
                    log("file is valid")
                End If
            End If

            Try
                ' Process.Start does not wait, so pProcess_Successful only means the installer
                ' started without an exception.
                Process.Start(localPath_Installer)
                pProcess_Successful = True
            Catch ex As Exception
                MessageBox.Show("Failed to start DRARITEC Installer: " & ex.Message, "DRARITEC Installer")
            End Try

            If pProcess_Successful Then
                log("process completed successfully")
            Else
                log("process failed")
            End If
        Else
            log(localPath_Installer & " does not exist in file system, was expected to be there.")
            ' pProcess_Successful stays False, so the final Exit returns code 1.
            MessageBox.Show("Failure downloading Installer file: the file is missing. This application will now exit.")
        End If

        ' Both hashes are disposed before Exit, which ends the process without running finalizers.
        If localHash IsNot Nothing Then localHash.Dispose()
        If networkHash IsNot Nothing Then networkHash.Dispose()


        ' Exit code 0 means the installer was started, 1 means it was not.
        Environment.Exit(CInt(IIf(pProcess_Successful, 0, 1)))
    End Sub

    ''' <summary>
    ''' Convenience overload that always uses an OK button and ignores the dialog result.
    ''' </summary>
    Public Sub DisplayException(ByVal ex As Exception, Optional Message As String = "", Optional Title As String = "An Exception Occurred")
        DisplayException(ex, MessageBoxButtons.OK, Message, Title)
    End Sub

    ''' <summary>
    ''' Builds a one-box report. For example, a System.InvalidOperationException with message "x"
    ''' gives "A System.InvalidOperationException was thrown: x". Inner-exception and extra-message
    ''' lines are appended only when they are not empty.
    ''' </summary>
    Public Function DisplayException(ByRef ex As Exception, Buttons As MessageBoxButtons, Optional Message As String = "", Optional Title As String = "An Exception Occurred") As DialogResult

        Dim exceptionType = ex.GetType.ToString
        Dim innerException = ""
        If ex.InnerException IsNot Nothing Then innerException = ex.InnerException.Message

        ' exceptionType(0) is a single Char, so the article depends only on the first letter of
        ' the namespace-qualified type name.
        Dim msg As String = String.Format("{0} {1} was thrown: {2}{3}{4}", _
                                          IIf(HasVowels(exceptionType(0)), "An", "A"), _
                                          exceptionType, ex.Message, _
                                          IIf(Not String.IsNullOrEmpty(innerException), vbCrLf & "Inner Exception: " & innerException, ""), _
                                          IIf(Not String.IsNullOrEmpty(Message), vbCrLf & "Additional Message: " & Message, ""))

        Return MessageBox.Show(msg, Title, Buttons, MessageBoxIcon.Error)

    End Function

    ''' <summary>
    ''' Returns True as soon as any character is an ASCII vowel of either case, and False for an
    ''' empty or null input; "y" does not count.
    ''' </summary>
    Function HasVowels(ByVal input As String) As Boolean

        If String.IsNullOrEmpty(input) Then Return False

        For x = 0 To input.Length - 1
            Select Case input(x)
                Case "a"c, "A"c, "e"c, "E"c, "i"c, "I"c, "o"c, "O"c, "u"c, "U"c
                    Return True
                Case Else
                    'Do nothing
            End Select
        Next
        Return False
    End Function

    Private Function CompareBytes(ByVal array1() As Byte, ByVal array2() As Byte) As Boolean

        ' Arrays of different lengths never match, so the loop below can index both safely.
        If array1.Length <> array2.Length Then Return False

        ' GetUpperBound(0) is Length - 1; two empty arrays skip the loop and compare equal.
        For x = 0 To array1.GetUpperBound(0)
            If array1(x) <> array2(x) Then
                Return False
            End If
        Next

        Return True

    End Function

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Exit ends every thread, including the worker and any download dialog it has open, and
        ' returns code 0.
        If MessageBox.Show("Really cancel?", "Cancel", MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then
            Environment.Exit(0)
        End If
    End Sub

End Class
