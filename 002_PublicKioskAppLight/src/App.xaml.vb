Imports System.Globalization
Imports System.Windows
Imports PublicKioskApp_Light.MicrosoftEx.Shell

Public Class App
    Inherits Application
    Implements ISingleInstanceApp
    Public Sub New()
        ' The current culture is cloned because the culture object it returns can be read-only, so
        ' the clone gives a writable copy. Forcing "." as the decimal separator makes number
        ' formatting and parsing on this thread the same on every machine, whatever its regional
        ' settings.
        Dim TmpCulture As CultureInfo = DirectCast(CultureInfo.CurrentCulture.Clone(), CultureInfo)
        TmpCulture.NumberFormat.NumberDecimalSeparator = "."

        System.Threading.Thread.CurrentThread.CurrentCulture = TmpCulture
        System.Threading.Thread.CurrentThread.CurrentUICulture = TmpCulture

        ' The crash reporter is hooked up here, before InitializeComponent and Run, so it is
        ' already in place when the main window loads.
        InitCrashReporter()
    End Sub
    ''' <summary>
    ''' Identifier given to SingleInstance. Every launch that passes the same string counts as the
    ''' same application.
    ''' </summary>
    Private Const Unique As String = "SynoRia_PublicKioskApp_Light_By_Jon_IxdaLor"


    <STAThread()> _
    <System.Diagnostics.DebuggerStepThrough()> _
    Public Shared Sub Main()
        ' Only the first process gets True and starts the UI. A later launch gets False and leaves
        ' Main without opening a window.
        If SingleInstance(Of App).InitializeAsFirstInstance(Unique) Then
            Dim application As New App()

            application.InitializeComponent()
            ' With OnLastWindowClose the process keeps running while any window is open. This lets
            ' DownloadUpdateWindow close the main window and still finish its download.
            application.ShutdownMode = System.Windows.ShutdownMode.OnLastWindowClose
            application.Run()

            ' Allow single instance code to perform cleanup operations
            SingleInstance(Of App).Cleanup()
        End If
    End Sub

    Protected Overrides Sub OnStartup(ByVal e As StartupEventArgs)
        MyBase.OnStartup(e)
    End Sub

    ''' <summary>
    ''' The incoming arguments are ignored. A minimized main window is restored first, because
    ''' Activate alone does not un-minimize it. The method returns True whether or not a main window
    ''' exists.
    ''' </summary>
    Public Function SignalExternalCommandLineArgs(ByVal args As IList(Of String)) As Boolean Implements ISingleInstanceApp.SignalExternalCommandLineArgs
        ' Bring window to foreground
        If Not IsNothing(Application.Current) AndAlso Not IsNothing(Application.Current.MainWindow) Then

            If Application.Current.MainWindow.WindowState = WindowState.Minimized Then
                Application.Current.MainWindow.WindowState = WindowState.Normal
            End If
            Application.Current.MainWindow.Activate()
            Application.Current.MainWindow.BringIntoView()
        End If
        Return True
    End Function

    ''' <summary>
    ''' Reports go to the URL from the application settings, and the AlwaysSend policy sends them
    ''' without asking the user.
    ''' </summary>
    Private Sub InitCrashReporter()
        Dim destination As New crashreporting.WebReportDestination(My.Settings.CrashReportUrl, "YOUR_CRASHREPORTER_API_KEY")
        crashreporting.CrashReporter.Initialize(destination, crashreporting.ReportingPolicy.AlwaysSend)

        AddHandler crashreporting.CrashReporter.UnhandledException, AddressOf CrashReporter_UnhandledException
    End Sub

    ''' <summary>
    ''' On an unhandled exception, the kiosk GUI's connection-monitor timer is stopped and disposed
    ''' so it does not keep firing while the process goes down. Any error here is swallowed so the
    ''' crash handler cannot throw on its own.
    ''' </summary>
    Private Sub CrashReporter_UnhandledException(sender As Object, e As crashreporting.UnhandledExceptionEventArgs)
        Try
            Dim tmrConnMon As Timers.Timer = PublicKioskGui.KioskGUI.Instance.GetTmrConnMon

            If Not IsNothing(tmrConnMon) Then
                If tmrConnMon.Enabled Then
                    tmrConnMon.Stop()
                    tmrConnMon.Dispose()
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    Public Sub InitializeComponent()
        Me.StartupUri = New System.Uri("MainWindow.xaml", System.UriKind.Relative)
    End Sub

    ''' <summary>
    ''' Runs the same timer shutdown on a normal exit. A timer that is already disabled is left as
    ''' it is.
    ''' </summary>
    Private Sub App_Exit(sender As Object, e As ExitEventArgs) Handles Me.Exit
        Try
            Dim tmrConnMon As Timers.Timer = PublicKioskGui.KioskGUI.Instance.GetTmrConnMon
            If Not IsNothing(tmrConnMon) Then
                If tmrConnMon.Enabled Then
                    tmrConnMon.Stop()
                    tmrConnMon.Dispose()
                End If
            End If
        Catch ex As Exception
        End Try

    End Sub
End Class
