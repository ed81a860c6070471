Imports System.Net
Imports System.IO
Imports System.Threading

Public Class FormDownloadFile

    Private _RemoteUrl As String
    Private _DestinationPath As String

    Private _downloadCompleted As Boolean = False

    Private client As WebClient
    Private sw As Stopwatch   'keep track of how much time has elapsed
    Private refreshTimer As System.Windows.Forms.Timer  'refreshes screen every second with new information
    Private refreshPermitted As Boolean = False

    'define some public properties
    Public Property RemoteUrl() As String
        Get
            Return _RemoteUrl
        End Get
        Set(ByVal value As String)
            _RemoteUrl = value
        End Set
    End Property

    Public Property DestinationPath() As String
        Get
            Return _DestinationPath
        End Get
        Set(ByVal value As String)
            _DestinationPath = value
        End Set
    End Property

    Public ReadOnly Property IsWebClientBusy() As Boolean
        Get
            ' The client is created only in Load, so before the form is shown this returns False.
            Return If(client Is Nothing, False, client.IsBusy)
        End Get
    End Property

    Public ReadOnly Property DownloadCompleted() As Boolean
        Get
            Return _downloadCompleted
        End Get
    End Property


    Public Sub New(ByVal remoteURL As String, ByVal DownloadLocation As String)
        'the constructor sets up the form and the control to be used
        InitializeComponent()

        'place the properties into the form fields for easy access
        Me.RemoteUrl = remoteURL
        Me.DestinationPath = DownloadLocation

        'set up the stopwatch object
        sw = New Stopwatch

        refreshTimer = New System.Windows.Forms.Timer
        ' Sets how often the display is allowed to refresh.
        refreshTimer.Interval = 1000

    End Sub


    'first use the loading of the form
    Private Sub FormDownloadFile_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'setup the initial form starting conditions

        LabelDownloadProgressValue.Text = ""
        LabelDownloadSpeedValue.Text = ""
        ' Stays visible until the first tick permits a refresh.
        LabelPercentCompleteValue.Text = "Download Starting ..."
        LabelEstimatedTimeRemainingValue.Text = ""

        'create a new download request
        client = New WebClient()
        AddHandler client.DownloadProgressChanged, New DownloadProgressChangedEventHandler(AddressOf OnDownloadProgressChanged)
        AddHandler client.DownloadFileCompleted, New System.ComponentModel.AsyncCompletedEventHandler(AddressOf OnDownloadCompleted)

        'run the process on a separate thread, so the screen will update when appropriate
        Dim myThread As Thread
        myThread = New Thread(AddressOf Begin)
        ' A background thread does not keep the process alive after the form's thread exits.
        myThread.IsBackground = True
        myThread.Start()


        'start the forms refresh timer
        AddHandler refreshTimer.Tick, New EventHandler(AddressOf OnTick)
        refreshTimer.Enabled = True
    End Sub

    Private Sub Begin()
        Try
            'make sure the stopwatch is running
            sw.Start()

            'start the download here:
            client.DownloadFileAsync(New Uri(Me.RemoteUrl), Me.DestinationPath)
        Catch ex As Exception
            MsgBox(ex.ToString)
            Me.BeginInvoke(New MethodInvoker(
                           Sub()
                               Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
                               Me.Close()
                           End Sub))
            Exit Sub
        End Try

    End Sub

    Private Sub OnDownloadProgressChanged(ByVal sender As Object, ByVal e As DownloadProgressChangedEventArgs)
        ' Progress events are throttled: this flag is set only by the one-second timer, so the
        ' labels refresh at most once per tick and events in between are dropped.
        If refreshPermitted = False Then Exit Sub

        'V 1.1 modify behavior for cross thread communication
        If Me.InvokeRequired Then 'need to invoke, otherwise changes in gui elements will not work

            ' Re-runs this handler on the UI thread. Exit Sub skips the reset below, so the flag
            ' stays set until the marshalled call runs and clears it.
            Me.BeginInvoke(New MethodInvoker(
                           Sub()
                               OnDownloadProgressChanged(sender, e)
                           End Sub))
            Exit Sub

        Else
            'start here
            Dim bytesperSec As Double
            Dim bytesConverted As Double
            Dim Kilobytes As Double
            Dim DataRemaining As Double     'tracks remaining file size to download
            Dim TimeRemaining As Long 'Tracks time left for download

            Dim timeSpan As TimeSpan = sw.Elapsed
            Dim TimeNow As Double = timeSpan.TotalSeconds  'NOTE TotalSeconds is a Double.  TotalMinutes and TotalMilliseconds are also avail

            bytesperSec = e.BytesReceived / TimeNow
            bytesConverted = e.BytesReceived
            Kilobytes = bytesConverted / 1024 / TimeNow

            'display download speed
            If Kilobytes >= 1024 Then
                ' Kilobytes holds a rate in KB per second. Example: 2,097,152 bytes in 2 seconds
                ' gives 1024 KB/s, shown as 1.00 mb/s.
                LabelDownloadSpeedValue.Text = String.Format("{0} mb/s", (Kilobytes / 1024).ToString("0.00"))
            Else
                LabelDownloadSpeedValue.Text = String.Format("{0} kb/s", Kilobytes.ToString("0.00"))
            End If

            'display download progress
            ProgressBar.Value = e.ProgressPercentage
            LabelPercentCompleteValue.Text = e.ProgressPercentage.ToString & "%"
            LabelDownloadProgressValue.Text = String.Format("{0} MB / {1} MB", (e.BytesReceived / 1024 / 1024).ToString("0.00"), (e.TotalBytesToReceive / 1024 / 1024).ToString("0.00"))

            'determine estimated time remaining
            DataRemaining = e.TotalBytesToReceive - e.BytesReceived
            ' Guards the division below. A rate under 0.5 bytes/s rounds to zero, so the previous
            ' estimate stays on screen.
            If CType(bytesperSec, Long) > 0 Then
                ' Integer division truncates at each step. Example: 31,457,280 bytes left at
                ' 102,400 bytes/s gives 307 seconds, which becomes 5 minutes.
                TimeRemaining = CType(DataRemaining, Long) \ CType(bytesperSec, Long)  'figures the number of seconds left based on current download speed and remaining data
                TimeRemaining = TimeRemaining \ 60

                'display estimated time remaining
                Select Case TimeRemaining
                    ' Case order matters, because values over 60 would also match the next case.
                    ' The value is in minutes, so 150 shows as 2 hour(s).
                    Case Is > 60
                        LabelEstimatedTimeRemainingValue.Text = String.Concat((TimeRemaining \ 60).ToString("0"), " hour(s)")

                    Case Is >= 1
                        LabelEstimatedTimeRemainingValue.Text = TimeRemaining.ToString("0") & " minute(s)"

                    Case Is < 1
                        LabelEstimatedTimeRemainingValue.Text = "< 1 minute"

                End Select
            End If
        End If

        refreshPermitted = False
    End Sub

    Private Sub OnDownloadCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)

        If Me.InvokeRequired Then
            Me.BeginInvoke(New MethodInvoker(
                           Sub()
                               OnDownloadCompleted(sender, e)
                           End Sub))
            Exit Sub

        End If

        sw.Stop()
        client.Dispose()

        ' Success needs both no cancellation and no error. Only this path sets DownloadCompleted
        ' and returns OK.
        If (Not (e.Cancelled = True) And (e.Error Is Nothing)) Then
            _downloadCompleted = True
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        Else
            If e.Cancelled = True Then
                MessageBox.Show("Download has been cancelled.")
            End If
            ' An error is reported only when not cancelled, so a cancel shows a single message.
            If Not (e.Error Is Nothing) And Not (e.Cancelled = True) Then
                MessageBox.Show(e.Error.ToString, "Error in Download")
            End If

            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Close()
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        If Me.IsWebClientBusy Then
            If MessageBox.Show("Cancel download?", "Cancel", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = System.Windows.Forms.DialogResult.Yes Then
                ' Busy is checked again because the download can finish while the confirmation box
                ' is open. CancelAsync leads to OnDownloadCompleted with Cancelled set, and that
                ' closes the form.
                If Me.IsWebClientBusy Then
                    client.CancelAsync()
                Else
                    Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
                    Me.Close()
                End If
            End If
        Else
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Close()
        End If
    End Sub

    Private Sub OnTick(ByVal sender As Object, ByVal e As EventArgs)
        refreshPermitted = True
    End Sub

    Private Sub FormDownloadFile_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        refreshTimer.Dispose()
    End Sub

End Class
