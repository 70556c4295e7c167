using System;
using JetBrains.Annotations;

namespace crashreporting
{
    /// <summary>
    /// An error report: the generated report text, when it was made, and the exception behind it.
    /// </summary>
    [Serializable]
    public class ErrorReport
    {
        [PublicAPI]
        public string ReportText { get; private set; }

        [PublicAPI]
        public DateTime Timestamp { get; private set; }

        /// <summary>
        /// The exception, or null once it turned out not to be serializable (the report text still holds its message).
        /// </summary>
        [CanBeNull, PublicAPI]
        public Exception Exception { get; private set; }

        /// <summary>
        /// Whether sending the report was confirmed (by the user or by the policy).
        /// </summary>
        [PublicAPI]
        public bool Confirmed { get; set; }

        public ErrorReport(string reportText, DateTime timestamp, Exception exception, bool confirmed)
        {
            ReportText = reportText;
            Timestamp  = timestamp;
            Exception  = exception;
            Confirmed  = confirmed;
        }

        /// <summary>
        /// Drops the exception, so the report can be serialized without it.
        /// </summary>
        public void SetExceptionNotSerializable()
        {
            Exception = null;
        }
    }
}
