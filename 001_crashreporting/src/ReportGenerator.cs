using System;
using System.Collections.Generic;
using System.Text;
using JetBrains.Annotations;

namespace crashreporting
{
    /// <summary>
    /// Turns an exception into report text.
    /// </summary>
    public interface IReportGenerator
    {
        [NotNull]
        string GenerateReport([NotNull] Exception exception);
    }

    /// <summary>
    /// Application, operating system, extra data, then the exception with its inner exceptions and stack traces.
    /// </summary>
    public class DefaultReportGenerator : IReportGenerator
    {
        public string GenerateReport(Exception exception)
        {
            var text = new StringBuilder();
            text.AppendLine("Application: " + CrashReporter.AppName + " " + CrashReporter.AppVersion);
            text.AppendLine("Date: " + DateTime.Now.ToString("u"));
            text.AppendLine("OS: " + CrashReporter.OSVersionString);
            foreach (KeyValuePair<string, string> pair in CrashReporter.ExtraData)
                text.AppendLine(pair.Key + ": " + pair.Value);

            for (Exception ex = exception; ex != null; ex = ex.InnerException)
            {
                text.AppendLine();
                text.AppendLine(ex == exception ? "Exception:" : "Inner exception:");
                text.AppendLine(ex.GetType().FullName + ": " + ex.Message);
                text.AppendLine(ex.StackTrace);
            }

            // The solution's own path is stripped for security reasons.
            string report = text.ToString();
            return string.IsNullOrEmpty(CrashReporter.SolutionDir) ? report : report.Replace(CrashReporter.SolutionDir, "");
        }
    }
}
