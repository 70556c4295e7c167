using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Diagnostics;
using System.Diagnostics.CodeAnalysis;
using System.IO;
using System.Reflection;
using System.Threading;
using System.Windows;
using JetBrains.Annotations;
using crashreporting.logging;
using crashreporting.prompts;
using crashreporting.utils;

namespace crashreporting
{
    /// <summary>
    /// Crash Reporter Framework.
    /// </summary>
    [SuppressMessage("ReSharper", "LocalizableElement")]
    public static partial class CrashReporter
    {
        [PublicAPI]
        public const ReportingPolicy DEFAULT_REPORTING_POLICY = ReportingPolicy.Ask;
        private static readonly object LOCK = new object();
        private static IErrorReportDestination        m_destination;
        private static IReportingPolicyPrompt         m_reportingPolicyPrompt;
        private static IReportStore                   m_unsentReportsStore;
        private static readonly ThreadSafeEvent<UnhandledExceptionEventArgs> m_unhandledExceptionEvent = new ThreadSafeEvent<UnhandledExceptionEventArgs>();
        private static bool m_osIsLoggingExceptionAutomatically;

        /// <summary>
        /// Maximum number of unsent report files, we will save.
        /// </summary>
        private const int MAX_UNSENT_REPORT_FILES = 100;



        /// <summary>
        /// Gets a value indicating if the crash reporting has been initialized.
        /// </summary>
        [PublicAPI]
        public static bool IsInitialized { get; private set; }

        /// <summary>
        /// Key for the CrashReporter.NET project.
        /// </summary>
        [PublicAPI]
        public static string ProjectKey { get; private set; }

        /// <summary>
        /// Sets the project-key.
        /// </summary>
        /// <param name="pKey">The the given project-key.</param>
        public static void SetProjectKey(string pKey)
        {
            ProjectKey = pKey;
        }

        /// <summary>
        /// Description of the operating system.
        /// </summary>
        [PublicAPI]
        public static string OSVersionString { get; private set; }
        
        /// <summary>
        /// Name of the application that is crashing.
        /// </summary>
        [PublicAPI]
        public static string AppName { get; set; }

        /// <summary>
        /// Version of the application that is crashing.
        /// </summary>
        [PublicAPI]
        public static string AppVersion { get; set; }

        /// <summary>
        /// The main thread of the crashing application.
        /// </summary>
        [PublicAPI]
        public static Thread MainThread { get; private set; }

        /// <summary>
        /// The directory in which the application's solution resides.
        /// </summary>
        /// <remarks>The path is stripped for security reasons.</remarks>
        [CanBeNull, PublicAPI]
        public static string SolutionDir { get; set; }

        /// <summary>
        /// Tries to get the build-time source-file path of the directory of the calling function... and sets SolutionDir to that.
        /// </summary>
        /// <remarks>Use with caution! Tested on Windows 7 only. Gettig the file-path is highly dependent on Debug/Release
        /// settings and target-platform architecture (x86 or x64)! Runs slowly.</remarks>
        [PublicAPI]
        public static void SetSolutionDirViaStackTrace(int stripDirectories = 1, int skipStackFrames = 0)
        {
            StackFrame frame = new StackFrame(skipStackFrames, true);

            // If this function has been called from another member, go one frame further.
            if (frame.GetMethod().Name == "SetSolutionDirViaStackTrace")
                frame = new StackFrame(1 + skipStackFrames, true);

            string srcPath = frame.GetFileName();
            if (string.IsNullOrEmpty(srcPath))
                return;  // Reading the file name will only work if the projects debug settings was written in debug-info.)

            // Get rid of the actual file name, leaving the directory name.
            bool convertedPathChars = false;

            string dirPath = Path.GetDirectoryName(srcPath);  // "bin/Debug/Main.cs" >>> "bin/Debug/"
            if (dirPath == "")
            {
                // Convert PathSeparators alreayd to the ones used by the current system...
                char cur  = Path.DirectorySeparatorChar;    // if cur == "\" alt is "/"
                char alt  = cur == '\\' ? '/' : '\\';
                srcPath   = srcPath.Replace(alt, cur);

                // ...and try getting the dir-path again.
                dirPath = Path.GetDirectoryName(srcPath);  // "bin/Debug/Main.cs" >>> "bin/Debug/"
                if (dirPath == "")
                    return;  // Seems, there isn't any directory at top-level.

                convertedPathChars = true;
            }

            // Check depth requested by user (fully qualified or not).
            while (!string.IsNullOrEmpty(dirPath) && stripDirectories != 0)  // while dirPath != ""
            {
                dirPath = Path.GetDirectoryName(dirPath);  // "bin/Debug/" >>> "bin/" and so on...
                stripDirectories--;
            }

            if (string.IsNullOrEmpty(dirPath))
                return;

            if (convertedPathChars)  // Convert PathSeparators back to OS default.
            {
                char cur = Path.DirectorySeparatorChar;    // if cur == "/" alt is "\"
                char alt = cur == '\\' ? '/' : '\\';
                dirPath  = dirPath.Replace(Path.DirectorySeparatorChar, alt);
            }

            // And store them.
            SolutionDir = dirPath;
        }
        
        /// <summary>
        /// All available extra data.
        /// </summary>
        [PublicAPI]
        public static ConcurrentDictionary<string, string> ExtraData { get; private set; }

        /// <summary>
        /// The current policy used to decide the automatic error report settings for this application.
        /// </summary>
        [PublicAPI]
        public static ReportingPolicy AppReportingPolicy { get; private set; }

        /// <summary>
        /// The current formatter being used to format crash reports.
        /// </summary>
        [PublicAPI]
        public static IReportGenerator ReportGenerator { get; set; }

        /// <summary>
        /// The destination where error reports are sent off to.
        /// </summary>
        [PublicAPI]
        public static IErrorReportDestination ReportDestination
        {
            get
            {
                return m_destination;
            }
            set
            {
                lock (LOCK)
                {
                    if (value == null)
                        throw new ArgumentNullException("value");

                    string errorMessage = null;

                    try
                    {
                        value.CheckPermissions();
                    }
                    catch (Exception ex)
                    {
                        errorMessage = ex.Message;
                    }

                    if (!String.IsNullOrEmpty(errorMessage))
                    {
                        m_destination = null;
                        ShowMessageBox("Crash reporter destination is invalid:\n\n" + errorMessage +
                            "\n\nError reporting will be disabled.");
                    }
                    else
                    {
                        m_destination = value;
                    }
                }
            }
        }

        /// <summary>
        /// The current prompting object.
        /// </summary>
        [PublicAPI]
        public static IReportingPolicyPrompt ReportingPolicyPrompt
        {
            get
            {
                return m_reportingPolicyPrompt;
            }
            set
            {
                if (value == null)
                    throw new ArgumentNullException("value");
                m_reportingPolicyPrompt = value;
            }
        }

        /// <summary>
        /// Reporsitory used to save reports that couldn't be sent.
        /// </summary>
        [PublicAPI]
        public static IReportStore UnsentReportsStore
        {
            get
            {
                return m_unsentReportsStore;
            }
            set
            {
                if (value == null)
                    throw new ArgumentNullException("value");
                if (IsInitialized)
                    throw new InvalidOperationException("CrashReporter has already been initialized.");

                m_unsentReportsStore = value;
            }
        }

        /// <summary>
        /// The logger Crash Reporter uses to log messages.
        /// </summary>
        [PublicAPI, CanBeNull]
        public static ILogger Logger
        {
            get { return m_logger; }
            set
            {
                if (value == null)
                    throw new ArgumentNullException("value");
                if (IsInitialized)
                    throw new InvalidOperationException("CrashReporter has already been initialized.");

                m_logger = value;
            }
        }
        [CanBeNull]
        private static ILogger m_logger = null;

        /// <summary>
        /// Fires whenever an exception occurs.
        /// </summary>
        /// <remarks>Handled by the event <see cref="ReportDestination"/>.ReportSent</remarks>
        [PublicAPI]
        public static event EventHandler<UnhandledExceptionEventArgs> UnhandledException
        {
            add { m_unhandledExceptionEvent.AddHandler(value); }
            remove { m_unhandledExceptionEvent.RemoveHandler(value); }
        }



        static CrashReporter()
        {
            IsInitialized = false;
            ExtraData     = new ConcurrentDictionary<string, string>(StringComparer.InvariantCultureIgnoreCase);
        }

        /// <summary>
        /// Initialize the crash reporter (using the non-virtual methods).
        /// </summary>
        private static void InternalInitialize(CrashReporterInitializer initializer, IErrorReportDestination destination, ReportingPolicy appReportingPolicy, bool handleUnsentReportsNow)
        {
            lock (LOCK)
            {
                if (IsInitialized)
                    return;

                /* Initialize properties with default values. */
                OSVersionString = initializer.GetOSDescription();
                MainThread      = Thread.CurrentThread;

                if (ProjectKey == null)
                    ProjectKey = "NULL";

                if (AppName == null)
                    AppName = initializer.DefaultAppName;

                if (AppVersion == null)
                    AppVersion = initializer.DefaultAppVersion;

                foreach (KeyValuePair<string, string> pair in initializer.GetDefaultExtraData())
                {
                    if (!ExtraData.ContainsKey(pair.Key))
                        ExtraData[pair.Key] = pair.Value;
                }

                if (!ExtraData.ContainsKey("Locale (Formats)"))
                    ExtraData["Locale (Formats)"] = System.Threading.Thread.CurrentThread.CurrentCulture.ToString();  // CultureInfo.CurrentCulture

                if (!ExtraData.ContainsKey("Locale (UI)"))
                    ExtraData["Locale (UI)"] = System.Threading.Thread.CurrentThread.CurrentUICulture.ToString();  // CultureInfo.CurrentUICulture

                if (m_unsentReportsStore == null)
                    m_unsentReportsStore = initializer.CreateDefaultUnsentReportsStore();

                if (m_logger == null)
                    m_logger = initializer.CreateDefaultLogger();

                m_osIsLoggingExceptionAutomatically = initializer.OsIsLoggingExceptionAutomatically;
                
                if (m_reportingPolicyPrompt == null)
                    m_reportingPolicyPrompt = initializer.CreateDefaultReportingPrompt();

                AppReportingPolicy = appReportingPolicy;

                if (ReportGenerator == null)
                    ReportGenerator = initializer.CreateDefaultReportGenerator();

                /* Now apply the values given to the initialize-function, */
                ReportDestination = destination;

                /* and register unhandled exception handlers. */
                if (!Debugger.IsAttached || initializer.RegisterHandlerEvenWhenDebuggerIsAttached)
                    initializer.RegisterUnhandledExceptionHandlers();

                IsInitialized = true;

                if (handleUnsentReportsNow)
                    HandleUnsentReports();
            }
        }


        #region Public members
        [PublicAPI]
        public static  void LogDebug(string msg)  { if (m_logger != null) { try { m_logger.Debug(msg); } catch { /* Ignore. */ } } }
        [PublicAPI]
        public static  void LogInfo(string msg)   { if (m_logger != null) { try { m_logger.Info(msg); } catch { /* Ignore. */ } } }
        [PublicAPI]
        public static  void LogWarn(string msg)   { if (m_logger != null) { try { m_logger.Warn(msg); } catch { /* Ignore. */ } } }
        [PublicAPI]
        public static  void LogError(string msg)  { if (m_logger != null) { try { m_logger.Error(msg); } catch { /* Ignore. */ } } }
        #endregion

        #region Public API
        /// <summary>
        /// Create but do not send an error report for the given exception.
        /// </summary>
        [PublicAPI]
        public static ErrorReport CreateReport(Exception e, bool confirmed = false)
        {
            string reportMessage = GenerateReportMessage(e);
            return new ErrorReport(reportMessage, DateTime.Now, e, confirmed);
        }

        /// <summary>
        /// Report an exception manually.
        /// </summary>
        [PublicAPI]
        public static void ReportException(Exception excpt, string errorDesc = null, bool alwaysShowDialog = true)
        {
            if (errorDesc == null)
                errorDesc = AppName + " has encountered an error";

            bool isUnhandledException = false;
            ReportExceptionImpl(excpt, errorDesc, isUnhandledException);

            if (alwaysShowDialog)
            {
                switch (AppReportingPolicy)
                {
                    case ReportingPolicy.AlwaysSend:
                        ShowMessageBox(errorDesc + "\n\n(An error report was sent automatically.)");
                        break;

                    case ReportingPolicy.NeverSend:
                        ShowMessageBox(errorDesc);
                        break;
                }
            }
        }




        private static void ReportExceptionImpl(Exception excpt, string errorDesc, bool isUnhandledException)
        {
            var report = CreateReport(excpt, AppReportingPolicy == ReportingPolicy.AlwaysSend);

            // Log message, unless the OS is doing it automatically...
            if (!m_osIsLoggingExceptionAutomatically)
                CrashReporter.LogError(report.ReportText);

            if (AppReportingPolicy == ReportingPolicy.NeverSend)
            {
                RaiseUnhandledExceptionEvent(report);
                return;
            }
            
            if (m_destination == null)
            {
                StoreReportForRetry(report);
                RaiseUnhandledExceptionEvent(report);
            }
            else if (AppReportingPolicy == ReportingPolicy.Ask)
            {
                if (!m_reportingPolicyPrompt.CanShowPrompt(isUnhandledException))
                {
                    StoreReportForRetry(report);
                    RaiseUnhandledExceptionEvent(report);
                    ShowSimpleCrashedDialog();
                }
                else
                {
                    RaiseUnhandledExceptionEvent(report);
                    // An unhandled exception ends the program once this returns, so its prompt is answered first.
                    m_reportingPolicyPrompt.ShowPrompt(report, errorDesc, isModal: isUnhandledException, callback: send => { if (send) SendReport(report); });
                }
            }
            else
            {
                SendReport(report);
                RaiseUnhandledExceptionEvent(report);
            }
        }



        private static void RaiseUnhandledExceptionEvent(ErrorReport report)
        {
            // Now raise the event.
            m_unhandledExceptionEvent.RaiseEvent(null, new UnhandledExceptionEventArgs(report));
        }

        private static string GenerateReportMessage(Exception unhandledException)
        {
            try
            {
                return ReportGenerator.GenerateReport(unhandledException);
            }
            catch (Exception exceptionFormatterException)
            {
                // catch if something is seriously wrong with the formatter, but still send out the original exception
                return "[Exception formatter throw exception:\n" + exceptionFormatterException + "\n]\n\n" + unhandledException;
            }
        }

        private static void SendReport(ErrorReport report)
        {
            report.Confirmed = true;   // That is, the user presses "[ok] Yes" often named "send report".
            try
            {
                m_destination.SendReport(report);
            }
            catch
            {
                StoreReportForRetry(report);
            }
        }

        private static void StoreReportForRetry(ErrorReport report)
        {
            m_unsentReportsStore.StoreReport(report);
        }




        private static void HandleUnsentReports()
        {
            if (m_destination == null)
                return;

            var unconfirmedReports = new List<IReportFile>();
            List<IReportFile> unsentReportFiles;

            try
            {
                if (!m_unsentReportsStore.HasReports)
                {
                    CrashReporter.LogDebug("No unsent crash reports found. Have a nice day.");
                    return;
                }

                if (CrashReporter.AppReportingPolicy == ReportingPolicy.NeverSend)
                {
                    /* We have AppReportingPolicy set to NeverSend, meaning, we should silently drop all unsend-crash-reports.
                       No one wants to see a stale dialog-box, asking to send reports we have dropped earlier. */
                    m_unsentReportsStore.ClearStore();
                    return;
                }

                unsentReportFiles = new List<IReportFile>(m_unsentReportsStore.EnumerateReports());

                foreach (IReportFile reportFile in unsentReportFiles)
                {
                    if (!reportFile.Report.Confirmed)
                        unconfirmedReports.Add(reportFile);
                }
            }
            catch (IOException ex)
            {
                CrashReporter.LogError("Error (" + ex.GetType().Name + ") while loading unsent reports: " + ex.Message);
                return;
            }
            catch (UnauthorizedAccessException ex)
            {
                // NOTE: Use FullTrust; permission must be checked in Initialize(), such that an invalid access permission becomes apparent as soon as possible...
                CrashReporter.LogError("Error (" + ex.GetType().Name + ") while loading unsent reports: " + ex.Message);
                return;
            }

            CrashReporter.LogInfo("Found " + unsentReportFiles.Count + " unsent crash reports (" +
                                  unconfirmedReports.Count + " unconfirmed)");

            if (unconfirmedReports.Count == 0 || AppReportingPolicy != ReportingPolicy.Ask)
            {
                // Proceed without asking the user what to do...
                UnsentReportsHandlerThread.Run(unsentReportFiles);
            }
            else
            {
                // The user needs to confirm the sending of reports...
                ErrorReport topmostReport = unconfirmedReports[0].Report;
                string errorDesc          = CrashReporter.AppName + " encountered an error when it ran the last time.";

                m_reportingPolicyPrompt.ShowPrompt(
                    topmostReport, errorDesc, isModal: true,
                    callback: send =>
                    {
                        if (!send)
                        {
                            // User has chosen not to send reports...
                            foreach (IReportFile unconfirmedReportFile in unconfirmedReports)
                            {
                                CrashReporter.LogInfo("Deleting unsent (unconfirmed) report file: " + unconfirmedReportFile.Name);
                                DeleteReport(unconfirmedReportFile);
                            }
                        }
                        else
                        {
                            // User has chosen to send reports...
                            UnsentReportsHandlerThread.Run(unsentReportFiles);
                        }

                    });
            }
        }

        /// <summary>
        /// A worker class to send collected reports in a seperate thread.
        /// </summary>
        private class UnsentReportsHandlerThread
        {
            private readonly Thread             m_thread;
            private readonly List<IReportFile>  m_unsentReports;

            private UnsentReportsHandlerThread(List<IReportFile> unsentReports)
            {
                m_thread        = new Thread(RunOnThread) { Name = "Crash Reporter Sender Thread" };
                m_unsentReports = unsentReports;
                m_unsentReports.Sort((IReportFile a, IReportFile b) => a.Report.Timestamp.CompareTo(b.Report.Timestamp));
            }

            public static void Run(List<IReportFile> unsentReports)
            {
                UnsentReportsHandlerThread task = new UnsentReportsHandlerThread(unsentReports);
                task.m_thread.Start();
            }

            private void RunOnThread()
            {
                // firstly mark all as confirmed, so that if crashing again, we won't try to send the same reports again...
                foreach (IReportFile fileReport in m_unsentReports)
                {
                    var report = fileReport.Report;
                    if (!report.Confirmed)
                    {
                        report.Confirmed = true;
                        CrashReporter.m_unsentReportsStore.SaveModifiedReport(fileReport);
                    }
                }

                // Then send away.
                while (true)
                {
                    IErrorReportDestination destination = CrashReporter.ReportDestination;

                    bool completed = ResentReports(destination);
                    if (completed)
                        break;

                    if (!destination.RetryLaterInCaseOfError)
                        break;

                    if (Application.Current == null)
                    {
                        CrashReporter.LogInfo("The Application Has Closed.  Stop Trying!");
                        break;
                    }

                    Thread.Sleep(destination.RetryLaterTimeout);
                    CrashReporter.LogInfo("Attempting to resend unsent crash reports");
                }
            }

            private bool ResentReports(IErrorReportDestination destination)
            {
                var resendFail = new List<IReportFile>();

                CrashReporter.LogInfo("Sending remaining " + m_unsentReports.Count + " crash report(s)");
                if (destination != null)
                {
                    foreach (IReportFile reportFile in m_unsentReports)
                    {
                        if (!ResendReport(destination, reportFile))
                            resendFail.Add(reportFile);
                        else
                            CrashReporter.LogInfo("Successfully sent crash report: " + reportFile.Name);
                    }

                    // Only the reports that failed are tried again.
                    m_unsentReports.Clear();
                    m_unsentReports.AddRange(resendFail);
                }
                else
                {
                    resendFail = new List<IReportFile>(m_unsentReports);
                }

                // make sure we don't have too much left
                if (resendFail.Count == 0)
                {
                    CrashReporter.LogInfo("Successfully sent all remaining crash reports.");
                }
                else
                {
                    CrashReporter.LogWarn("Could not resend all remaining unsent crash reports. " +
                                          resendFail.Count + " unsent reports remaining.");
                }

                // If we have too many unsent reports left, start deleting the oldest ones...
                if (resendFail.Count > MAX_UNSENT_REPORT_FILES)
                {
                    int deleteCount = resendFail.Count - MAX_UNSENT_REPORT_FILES;
                    m_unsentReports.Clear();

                    foreach (IReportFile reportFile in resendFail)
                    {
                        if (deleteCount > 0)
                        {
                            CrashReporter.LogInfo("Removing unsent crash report (too many): " + reportFile.Name);
                            CrashReporter.DeleteReport(reportFile);
                            deleteCount--;
                        }
                        else
                        {
                            m_unsentReports.Add(reportFile);
                        }
                    }
                }

                return (resendFail.Count == 0);
            }

            private static bool ResendReport(IErrorReportDestination destination, IReportFile reportFile)
            {
                try
                {
                    destination.SendReport(reportFile.Report);
                    CrashReporter.m_unsentReportsStore.DeleteReport(reportFile);
                    return true;
                }
                catch (Exception ex)
                {
                    CrashReporter.LogError("Could not resend report: " + ex.Message);
                }

                return false;
            }
        }

        private static void DeleteReport(IReportFile reportFile)
        {
            try
            {
                CrashReporter.m_unsentReportsStore.DeleteReport(reportFile);
            }
            catch (Exception ex)  /* If something happens, try to ignore it and continue the startup process... */
            {
                // And try if something can be logged... (Breakpoint here to debug something)
                CrashReporter.LogError("Could not delete report '" + reportFile.Name + "': " + ex.Message);
            }
        }

        /// <summary>
        /// Initialize the crash reporter.
        /// </summary>
        [PublicAPI]
        public static void Initialize(IErrorReportDestination destination, ReportingPolicy appReportingPolicy = DEFAULT_REPORTING_POLICY)
        {
            System.Console.WriteLine("CrashReporter Initialized!");
            lock (LOCK)
            {
                if (IsInitialized)
                    return;

                var initter = new WindowsCrashReporterInitializer();
                bool handleUnsentReportsNow = true;

                InternalInitialize(initter, destination, appReportingPolicy, handleUnsentReportsNow);
            }
        }
        #endregion

        private static void ShowMessageBox(string msg)
        {

            MessageBox.Show(msg, "Crash Reporter", MessageBoxButton.OK);
        }

        private static void ShowSimpleCrashedDialog()
        {
            MessageBox.Show(CrashReporter.AppName + " has stopped working. The program will now close.", 
                "Error", MessageBoxButton.OK, MessageBoxImage.Error);
        }



        private abstract class CrashReporterInitializer
        {
            #region Fields for derived initializer classes

            [CanBeNull, PublicAPI]  // CanBeNull requires ReSharper 9.0
            public string DefaultAppName { get; protected set; }

            [CanBeNull, PublicAPI]  // CanBeNull requires ReSharper 9.0
            public string DefaultAppVersion { get; protected set; }

            public abstract bool OsIsLoggingExceptionAutomatically { get; }

            public abstract bool RegisterHandlerEvenWhenDebuggerIsAttached { get; }

            #endregion

            #region Virtual and abstract methods for derived initializer classes

            protected CrashReporterInitializer(Assembly mainAssembly = null)
            {
                Assembly assembly = mainAssembly ?? Assembly.GetEntryAssembly();
                if (assembly != null)
                {
                    AssemblyName assemblyInfo = assembly.GetName();
                    DefaultAppName            = assemblyInfo.Name;
                    DefaultAppVersion         = assemblyInfo.Version.ToString();
                }
            }

            [NotNull]
            public abstract string GetOSDescription();

            /// <exception cref="IOException"></exception>
            /// <exception cref="System.Security.SecurityException"></exception>
            [NotNull]  // '[NotNull]' in abstract classes requires ReSharper 9.0
            public virtual IReportGenerator CreateDefaultReportGenerator()
            {
                return new DefaultReportGenerator();
            }

            public abstract IEnumerable<KeyValuePair<string, string>> GetDefaultExtraData();

            [NotNull]
            public abstract IReportStore CreateDefaultUnsentReportsStore();

            [CanBeNull]
            public abstract ILogger CreateDefaultLogger();

            [NotNull]
            public abstract IReportingPolicyPrompt CreateDefaultReportingPrompt();

            public virtual void RegisterUnhandledExceptionHandlers()
            {
                AppDomain.CurrentDomain.UnhandledException += (s, e) =>
                {
                    if (e.ExceptionObject is Exception)
                    {
                        const bool isUnhandledException = true;
                        CrashReporter.ReportExceptionImpl(
                            (Exception) e.ExceptionObject, CrashReporter.AppName + " has stopped working.", isUnhandledException);
                        Environment.Exit(1);
                    }
                };
            }

            #endregion
        }

        private partial class WindowsCrashReporterInitializer : CrashReporterInitializer
        {
            public WindowsCrashReporterInitializer() : base()
            {
            }

            public override bool OsIsLoggingExceptionAutomatically
            {
                get
                {
                    return false;
                }
            }

            public override bool RegisterHandlerEvenWhenDebuggerIsAttached
            {
                get
                {
                    return false;
                }
            }

            public override string GetOSDescription()
            {
                return OSInfo.VersionString;
            }

            public override IReportStore CreateDefaultUnsentReportsStore()
            {
                return new IsolatedStorageReportStore();
            }

            public override IEnumerable<KeyValuePair<string, string>> GetDefaultExtraData()
            {
                yield return new KeyValuePair<string, string>(
                    "Installed .NET Frameworks",
                    WindowsCrashReporterInitializer.GetInstalledFrameworkVersions());
            }

            public override ILogger CreateDefaultLogger()
            {
                if (!WindowsEventLogLogger.IsSupported)
                    return null;

                const bool exceptionLogsDisabled = false;

                string appName = CrashReporter.AppName ?? DefaultAppName;
                if (string.IsNullOrWhiteSpace(appName))
                    return null;

                // CrashReporter uses WindowsEventLogLogger for logging all unhandled exceptions to Windows EventLog.
                return new WindowsEventLogLogger(
                    applicationName: appName, source: "Application",
                    exceptionLogsDisabled: exceptionLogsDisabled);
            }

            public override IReportingPolicyPrompt CreateDefaultReportingPrompt()
            {
                return new WpfReportingPolicyPrompt.Factory();
            }
        }
    }

    /// <summary>
    /// Arguments of the unhandled exception eventhandler.
    /// </summary>
    public class UnhandledExceptionEventArgs : EventArgs
    {
        /// <summary>
        /// The occured exception.
        /// </summary>
        [PublicAPI]
        public Exception Exception { get { return Report.Exception; } }

        /// <summary>
        /// The occured error report.
        /// </summary>
        [PublicAPI]
        public ErrorReport Report { get; private set; }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="report">The according error report.</param>
        public UnhandledExceptionEventArgs(ErrorReport report)
        {
            Report = report;
        }
    }





    /// <summary>
    /// Base class for the various report stores.
    /// </summary>
    public abstract class AbstractReportStore : IReportStore
    {
        public abstract bool HasReports { get; }
        public abstract IEnumerable<IReportFile> EnumerateReports();
        public abstract void StoreReport(ErrorReport report);
        public abstract void SaveModifiedReport(IReportFile reportFile);
        public abstract void DeleteReport(IReportFile report);
        public abstract void ClearStore();

        protected static void StoreReport(ErrorReport report, Stream fileStream)
        {
            var serializer = new System.Runtime.Serialization.Formatters.Binary.BinaryFormatter();
            var mem        = new MemoryStream(3000);

            // Serialize...
            try
            {
                /*  ErrorReport.Exception usually won't be serializable without an explicit serialization constructor. */
                serializer.Serialize(mem, report);
            }
            catch (System.Runtime.Serialization.SerializationException)
            {
                /* By setting Exception = null, Exception.Message is used instead. */
                report.SetExceptionNotSerializable();
                mem.SetLength(0); //clear the error...

                serializer.Serialize(mem, report);
            }

            mem.Seek(0, SeekOrigin.Begin);

            // Copy serialized data to target file...
            using (fileStream)
            {
                mem.CopyTo(fileStream);
                mem.Dispose();
            }
        }

        protected static ErrorReport LoadReport(Stream fileStream)
        {
            Debug.Assert(fileStream != null);

            var mem = new MemoryStream();
            using (fileStream)
            {
                fileStream.CopyTo(mem);
            }

            mem.Seek(0, SeekOrigin.Begin);

            var serializer = new System.Runtime.Serialization.Formatters.Binary.BinaryFormatter();

            try
            {
                using (mem)
                {
                    return (ErrorReport)serializer.Deserialize(mem);
                }
            }
            catch (System.Runtime.Serialization.SerializationException ex)
            {
                var logger = CrashReporter.Logger;
                if (logger != null)
                    logger.Error("Could not deserialize error report: " + ex);
                return null;
            }
            catch (TargetInvocationException ex)
            {
                if (ex.InnerException is System.Runtime.Serialization.SerializationException)
                {
                    var logger = CrashReporter.Logger;
                    if (logger != null)
                        logger.Error("Could not deserialize error report: " + ex.InnerException);
                    return null;
                }

                throw;
            }
        }
    }
}
