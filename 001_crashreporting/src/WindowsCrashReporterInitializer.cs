using System.Collections.Generic;
using Microsoft.Win32;

namespace crashreporting
{
    public static partial class CrashReporter
    {
        private partial class WindowsCrashReporterInitializer
        {
            private const string NDP_KEY = @"SOFTWARE\Microsoft\NET Framework Setup\NDP";

            /// <summary>
            /// The .NET Framework versions the registry lists, e.g. "v2.0.50727 2.0.50727.5420, v4 Full 4.8.04084";
            /// empty where there are none.
            /// </summary>
            public static string GetInstalledFrameworkVersions()
            {
                var versions = new List<string>();
                try
                {
                    using (RegistryKey ndp = Registry.LocalMachine.OpenSubKey(NDP_KEY))
                    {
                        if (ndp != null)
                        {
                            foreach (string name in ndp.GetSubKeyNames())
                            {
                                if (!name.StartsWith("v"))
                                    continue;
                                using (RegistryKey key = ndp.OpenSubKey(name))
                                    AddVersions(versions, name, key);
                            }
                        }
                    }
                }
                catch (System.Exception ex)
                {
                    CrashReporter.LogWarn("Could not read the installed .NET Frameworks: " + ex.Message);
                }
                return string.Join(", ", versions);
            }

            private static void AddVersions(List<string> versions, string name, RegistryKey key)
            {
                object version = key.GetValue("Version");
                if (version != null)
                {
                    versions.Add(name + " " + version);
                    return;
                }

                // v4 keeps its versions one level down ("Client", "Full").
                foreach (string subName in key.GetSubKeyNames())
                {
                    using (RegistryKey sub = key.OpenSubKey(subName))
                    {
                        if (sub != null && sub.GetValue("Version") != null)
                            versions.Add(name + " " + subName + " " + sub.GetValue("Version"));
                    }
                }
            }
        }
    }
}
