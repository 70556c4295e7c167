Imports System.Windows.Threading
Imports System.Windows


Public Class MainWindow
    Private Class Updates
        Public Property AppVersion As Version
        Public Property Url As String
        Public Property Updated As Date
        Public Required As Boolean = False

        Public Sub New(ver As Version, uri As String, uploaded As Date)
            AppVersion = ver
            Url = uri
            Updated = uploaded
        End Sub

        Public Sub New()
            AppVersion = My.Application.Info.Version
            Updated = Now
        End Sub
    End Class
    Public Shared Instance As MainWindow
    Private WithEvents tmrUpdateCheck As DispatcherTimer

    Private Sub MainWindow_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        KioskGUI1.StopAllTimers()
        tmrUpdateCheck.Stop()
    End Sub

    Private Sub KioskGUI1_CloseRequested() Handles KioskGUI1.CloseRequested
        Me.Close()
    End Sub

    Public Sub New()
        tmrUpdateCheck = New DispatcherTimer With {.Interval = TimeSpan.FromMinutes(15), .IsEnabled = True}
        InitializeComponent()
        Instance = Me
        If CheckForUpdates() Then
            Exit Sub
        End If
    End Sub

    Private Sub tmrUpdateCheck_Tick(sender As Object, e As EventArgs) Handles tmrUpdateCheck.Tick
        'Wait until we're not doing anything in kiosk before "re-launching" the app (this will avoid any active reports being closed before they can be saved)
        If KioskGUI1.IsIdle Then
            'This sub will detect if an update IS available, and dealing with auto-closing this app in the event of a required update (if user clicks "yes" to install it).
            CheckForUpdates()
        End If
    End Sub

    Public Function CheckForUpdates() As Boolean
        Dim xns As XNamespace = ""
        Dim xelmName As XName = xns + "update"
        Dim xelmVersion As XName = xns + "version"
        Dim xelmUrl As XName = xns + "url"
        Dim xelmDate As XName = xns + "date"
        Dim xelmRequired As XName = xns + "required"
        Dim found As Boolean = False

        Try
            Dim doc As XDocument = XDocument.Load(My.Settings.UpdateFeedUrl)

            Dim el = doc.Root.Elements(xelmName)

            Dim current As New Updates With {.AppVersion = Version.Parse(el.Elements(xelmVersion).Value), .Url = el.Elements(xelmUrl).Value,
                                              .Updated = Date.Parse(el.Elements(xelmDate).Value), .Required = strToBool(el.Elements(xelmRequired).Value)}
            Dim running As New Updates

            If running.AppVersion < current.AppVersion Then
                'Update available - Show message box notice
                Dim answer As MessageBoxResult = MessageBoxResult.Cancel
                If current.Required Then
                    answer = Xceed.Wpf.Toolkit.MessageBox.Show("Your SynoRia™ software requires a critical update.", "SynoRia™ Kiosk - Software Update Required", MessageBoxButton.YesNo, MessageBoxImage.Asterisk)
                    'Auto close down app if user chooses to NOT install the required update
                    If answer <> Windows.MessageBoxResult.Yes Then
                        KioskGUI1.StopAllTimers()
                        Me.Close()
                    End If
                Else
                    'Update optional - User gets to decide to install or not
                    answer = Xceed.Wpf.Toolkit.MessageBox.Show("A newer version of this application is available." + New String(vbCr, 2) + "Do you want to install this update now?", "SynoRia™ Kiosk - Software Update Available", MessageBoxButton.YesNo, MessageBoxImage.Question)
                End If
                If answer = Windows.MessageBoxResult.Yes Then
                    KioskGUI1.StopAllTimers()
                    tmrUpdateCheck.Stop()
                    Application.Current.Dispatcher.BeginInvoke(New OneVarDelegate(AddressOf OpenDownloader), current.Url)
                End If
                found = True
            End If
        Catch ex As Exception
            'no network or other issue
        End Try

        Return found
    End Function

    Delegate Sub OneVarDelegate(obj As Object)

    Public Sub OpenDownloader(URL As String)
        Dim downloader As New DownloadUpdateWindow(URL)
        downloader.Show()
        Instance.Close()
    End Sub

    Private Function strToBool(val As String) As Boolean
        'If val "True", "true", "1" result in the boolean "True", everything else (like 0, false, True1 etc.) "False"
        If val.Length > 1 Then
            If val.ToLower = "true" Then
                Return True
            End If
        Else
            Dim number As Integer
            If Integer.TryParse(val, number) AndAlso number > 0 Then
                Return True
            End If
        End If
        Return False
    End Function
End Class
