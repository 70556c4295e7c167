using System;
using System.Diagnostics;

namespace crashreporting.logging
{
    /// <summary>
    /// Where Crash Reporter logs its messages.
    /// </summary>
    public interface ILogger
    {
        void Debug(string msg);
        void Info(string msg);
        void Warn(string msg);
        void Error(string msg);
    }

    /// <summary>
    /// Logs to the Windows event log, under the given source, each entry headed by the application's name.
    /// </summary>
    public class WindowsEventLogLogger : ILogger
    {
        private readonly string m_applicationName;
        private readonly string m_source;
        private readonly bool   m_exceptionLogsDisabled;

        /// <summary>
        /// Whether this machine has a Windows event log.
        /// </summary>
        public static bool IsSupported
        {
            get { return Environment.OSVersion.Platform == PlatformID.Win32NT; }
        }

        /// <param name="exceptionLogsDisabled">Leaves out error entries, which carry the exception reports.</param>
        public WindowsEventLogLogger(string applicationName, string source, bool exceptionLogsDisabled)
        {
            m_applicationName       = applicationName;
            m_source                = source;
            m_exceptionLogsDisabled = exceptionLogsDisabled;
        }

        public void Debug(string msg)
        {
            System.Diagnostics.Debug.WriteLine(m_applicationName + ": " + msg);
        }

        public void Info(string msg)
        {
            Write(msg, EventLogEntryType.Information);
        }

        public void Warn(string msg)
        {
            Write(msg, EventLogEntryType.Warning);
        }

        public void Error(string msg)
        {
            if (!m_exceptionLogsDisabled)
                Write(msg, EventLogEntryType.Error);
        }

        private void Write(string msg, EventLogEntryType type)
        {
            EventLog.WriteEntry(m_source, m_applicationName + ": " + msg, type);
        }
    }
}
