Imports System.Net
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Shell

Class DownloadUpdateWindow
    ''' <summary>
    ''' Set from each progress event. Together with the stopwatch, these values feed the rate and
    ''' time-remaining estimates.
    ''' </summary>
    Private totalBytes As Long = 0
    Private totalBytesTransferred As Long = 0
    ''' <summary>
    ''' Measures the time since the current download attempt began. It is reset only on Restart or
    ''' Retry, so an estimate covers one attempt.
    ''' </summary>
    Private sw As Stopwatch = New Stopwatch()
    Private _downloadURL As String = ""
    Private _tempPath As String = ""
    ''' <summary>
    ''' WithEvents binds the progress and completion handlers below. The same client is reused for
    ''' every restart.
    ''' </summary>
    Private WithEvents webClient As WebClient = New WebClient()
    Private WithEvents bw As System.ComponentModel.BackgroundWorker = New System.ComponentModel.BackgroundWorker()

    Private Sub DownloadUpdateWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        txtStatus.Text = ""
        txtTimeLeft.Text = ""
        ' Closing the main window does not end the app, because this window is still open (the
        ' ShutdownMode is OnLastWindowClose).
        MainWindow.Instance.Close()

        ' The download begins only after the worker's short delay, in RunWorkerCompleted.
        bw.RunWorkerAsync()
    End Sub
    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub New(ByVal DownloadURL As String)
        InitializeComponent()
        _downloadURL = DownloadURL
    End Sub

    Private Sub btnStop_Click(sender As Object, e As RoutedEventArgs) Handles btnStop.Click
        ' Content toggles the button's role. "Stop" cancels the download. "Restart", set here, and
        ' "Retry", set on error, both fall to the Else branch, which starts a fresh download.
        If btnStop.Content = "Stop" Then
            webClient.CancelAsync()
            btnStop.Content = "Restart"
        Else
            sw.Stop()
            sw.Reset()
            btnStop.Content = "Stop"
            txtBanner.Text = "Downloading Update..."
            ' Restores the green bar colour after the yellow (cancel) or red (error) colour.
            pBar.Foreground = New SolidColorBrush(Color.FromRgb(1, 211, 40))
            Dim DownloadUri As New Uri(_downloadURL)
            ' GetTempPath ends with a separator, so plain concatenation with the URL's last
            ' segment gives a full file path.
            _tempPath = String.Format("{0}{1}", System.IO.Path.GetTempPath, IO.Path.GetFileName(_downloadURL))
            sw.Start()
            webClient.DownloadFileAsync(DownloadUri, _tempPath)
        End If
    End Sub

    Private Sub bw_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles bw.DoWork
        ' Only a half-second pause. The work that matters runs afterwards in RunWorkerCompleted,
        ' which is raised on the UI thread.
        System.Threading.Thread.Sleep(500)
    End Sub

    Private Sub bw_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bw.RunWorkerCompleted
        Dim DownloadUri As New Uri(_downloadURL)
        _tempPath = String.Format("{0}{1}", System.IO.Path.GetTempPath, IO.Path.GetFileName(_downloadURL))
        sw.Start()
        webClient.DownloadFileAsync(DownloadUri, _tempPath)
    End Sub

    ''' <summary>
    ''' Example: 3725 s with showHours gives "1:02:05". With neither flag, 90061 s (1 d 1 h 1 m 1 s)
    ''' becomes (24 + 1) × 60 + 1 = 1501 minutes, giving "1501:01".
    ''' </summary>
    Private Function ConvertSecsToString(totalSeconds As Double, showDays As Boolean, showHours As Boolean) As String
        Dim strTime As String = ""
        ' NaN fails both comparisons and positive infinity exceeds MaxValue, so both give "N/A",
        ' as does any negative estimate.
        If totalSeconds >= 0 And totalSeconds <= Double.MaxValue Then
            Dim ts = TimeSpan.FromSeconds(totalSeconds)
            Dim intLeft As Integer
            Dim strDays As String = ""
            Dim strHours As String = ""
            Dim strMinutes As String = ""
            Dim strSeconds As String = ""

            If showDays Then
                strDays = ts.Days.ToString("f0")
                strHours = ts.Hours.ToString("00")
                strMinutes = ts.Minutes.ToString("00")
                strSeconds = ts.Seconds.ToString("00")
                strTime = strDays + ":" + strHours + ":" + strMinutes + ":" + strSeconds
            ElseIf showHours Then
                strHours = (ts.Days * 24 + ts.Hours).ToString("f0")
                strMinutes = ts.Minutes.ToString("00")
                strSeconds = ts.Seconds.ToString("00")
                strTime = strHours + ":" + strMinutes + ":" + strSeconds
            Else
                intLeft = (ts.Days * 24 + ts.Hours) * 60
                strMinutes = (ts.Minutes + intLeft).ToString("00")
                strSeconds = ts.Seconds.ToString("00")
                strTime = strMinutes + ":" + strSeconds
            End If
        Else
            strTime = "N/A"
        End If

        Return strTime
    End Function

    Private Function ShowTotalFileSize(bytes As Long) As String
        Dim strTotal As String = ""
        ' Negative input, such as -1 for an unknown length, also lands here, giving "-1.0 bytes".
        If bytes < 1024 Then
            strTotal = bytes.ToString("n1") + " bytes"
        ElseIf bytes < 1024 * 1024 Then
            ' Example: 3072 bytes is 3.0 and shows as "3 kB".
            strTotal = (bytes / 1024.0).ToString("n0") + " kB"
        ElseIf bytes >= 1024 * 1024 And bytes < 1024 * 1024 * 1024 Then
            strTotal = (bytes / (1024 * 1024.0)).ToString("n1") + " MB"
        ElseIf bytes >= 1024 * 1024 * 1024 Then
            strTotal = (bytes / (1024 * 1024 * 1024.0)).ToString("n2") + " GB"
        End If
        Return strTotal
    End Function

    Private Sub webClient_DownloadProgressChanged(ByVal sender As Object, ByVal e As System.Net.DownloadProgressChangedEventArgs) Handles webClient.DownloadProgressChanged
        Dim bytesRemaining As Long
        Dim secsRemaining As Double
        Dim strSecsRemaining As String
        Dim strTimeRemaining As String
        Dim strTransferred As String
        Dim strRate As String
        Dim transferRate As Double
        Dim percent As Double

        totalBytes = e.TotalBytesToReceive
        totalBytesTransferred = e.BytesReceived
        bytesRemaining = totalBytes - totalBytesTransferred
        ' This assumes the rest arrives at the average rate so far. Example: 10 MB total, 2 MB
        ' done in 4 s gives 8 MB × 4 / 2 MB = 16 s, shown as "0:00:16".
        secsRemaining = bytesRemaining * sw.Elapsed.TotalSeconds / totalBytesTransferred
        strSecsRemaining = ConvertSecsToString(secsRemaining, False, True)
        strTransferred = ShowTotalFileSize(totalBytesTransferred) + " of " + ShowTotalFileSize(totalBytes)
        ' Average rate over the whole attempt. In the same example, 2 MB / 4 s = 524288 bytes/s,
        ' shown as "512 kB/sec.".
        transferRate = totalBytesTransferred / sw.Elapsed.TotalSeconds
        strRate = ShowTotalFileSize(CLng(transferRate)) + "/sec."
        txtStatus.Text = strTransferred + " @ " + strRate
        strTimeRemaining = "Approximate Time Remaining: " + strSecsRemaining
        txtTimeLeft.Text = strTimeRemaining
        ' When the server sends no length, WebClient reports -1 as the total, the percent comes
        ' out at zero or below, and both bars below switch to indeterminate.
        percent = (totalBytesTransferred / totalBytes) * 100.0
        With pBar
            If percent > 0 Then
                .IsIndeterminate = False
                .Value = percent
            Else
                .IsIndeterminate = True
            End If
        End With
        With MyTaskbarItemInfo
            If percent > 0 Then
                .ProgressState = TaskbarItemProgressState.Normal
                ' The taskbar expects a fraction from 0 to 1, while the progress bar takes 0 to
                ' 100.
                .ProgressValue = percent / 100.0
            Else
                .ProgressState = TaskbarItemProgressState.Indeterminate
            End If
        End With
    End Sub

    Private Sub webClient_DownloadFileCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs) Handles webClient.DownloadFileCompleted
        sw.Stop()
        ' Cleared so a later attempt starts its byte count fresh.
        totalBytesTransferred = 0
        If e.Cancelled = False And IsNothing(e.Error) Then
            txtBanner.Text = "Download Complete. Installing Update..."
            ' The downloaded file is launched with silent installer switches. ShellExecute lets
            ' Windows run it as an executable directly from the temp path.
            Dim setupRunner As New ProcessStartInfo(_tempPath, "/SP- /silent /noicons /CLOSEAPPLICATIONS /RESTARTAPPLICATIONS")
            setupRunner.UseShellExecute = True
            Process.Start(setupRunner)
        Else
            ' On cancel, btnStop already reads "Restart" from the click handler. Only the error
            ' path needs to relabel the button.
            If e.Cancelled = True Then
                txtBanner.Text = "Download Canceled."
                pBar.IsIndeterminate = False
                pBar.Foreground = New SolidColorBrush(Colors.Yellow)
                MyTaskbarItemInfo.ProgressState = TaskbarItemProgressState.Paused
            Else
                txtBanner.Text = "Download Error."
                btnStop.Content = "Retry"
                pBar.IsIndeterminate = False
                pBar.Foreground = New SolidColorBrush(Color.FromRgb(211, 1, 40))
                MyTaskbarItemInfo.ProgressValue = 0.75
                MyTaskbarItemInfo.ProgressState = TaskbarItemProgressState.Error
            End If
        End If
    End Sub
End Class
