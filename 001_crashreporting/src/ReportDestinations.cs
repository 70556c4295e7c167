using System;
using System.Collections.Specialized;
using System.Net;
using JetBrains.Annotations;

namespace crashreporting
{
    /// <summary>
    /// Where error reports are sent to.
    /// </summary>
    public interface IErrorReportDestination
    {
        /// <summary>
        /// Throws when reports can't be sent to this destination.
        /// </summary>
        void CheckPermissions();

        /// <summary>
        /// Sends the report; throws when that failed.
        /// </summary>
        void SendReport([NotNull] ErrorReport report);

        /// <summary>
        /// Whether unsent reports are tried again after <see cref="RetryLaterTimeout"/>.
        /// </summary>
        bool RetryLaterInCaseOfError { get; }

        TimeSpan RetryLaterTimeout { get; }
    }

    /// <summary>
    /// Posts reports with the API key to the crash-report server over HTTP.
    /// </summary>
    public class WebReportDestination : IErrorReportDestination
    {
        private readonly string m_url;
        private readonly string m_apiKey;

        public WebReportDestination(string url, string apiKey)
        {
            m_url    = url;
            m_apiKey = apiKey;
        }

        public bool RetryLaterInCaseOfError { get { return true; } }

        public TimeSpan RetryLaterTimeout { get { return TimeSpan.FromMinutes(5); } }

        public void CheckPermissions()
        {
            Uri uri;
            if (!Uri.TryCreate(m_url, UriKind.Absolute, out uri) || (uri.Scheme != Uri.UriSchemeHttp && uri.Scheme != Uri.UriSchemeHttps))
                throw new ArgumentException("Not an HTTP address: " + m_url);
        }

        public void SendReport(ErrorReport report)
        {
            using (var client = new WebClient())
            {
                client.UploadValues(m_url, new NameValueCollection
                {
                    { "apikey", m_apiKey },
                    { "timestamp", report.Timestamp.ToString("o") },
                    { "report", report.ReportText }
                });
            }
        }
    }
}
