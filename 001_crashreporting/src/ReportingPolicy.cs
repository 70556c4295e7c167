namespace crashreporting
{
    /// <summary>
    /// What happens with an error report once an error occurred.
    /// </summary>
    public enum ReportingPolicy
    {
        /// <summary>The user is asked whether the report is sent.</summary>
        Ask,

        /// <summary>The report is sent without asking.</summary>
        AlwaysSend,

        /// <summary>The report is neither sent nor stored.</summary>
        NeverSend
    }
}
