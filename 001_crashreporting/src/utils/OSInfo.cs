using System;

namespace crashreporting.utils
{
    /// <summary>
    /// Describes the operating system.
    /// </summary>
    public static class OSInfo
    {
        /// <summary>
        /// For example "Microsoft Windows NT 6.1.7601 Service Pack 1 (64-bit)".
        /// </summary>
        public static string VersionString
        {
            get { return Environment.OSVersion.VersionString + (Environment.Is64BitOperatingSystem ? " (64-bit)" : " (32-bit)"); }
        }
    }
}
