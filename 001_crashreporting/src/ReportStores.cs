using System;
using System.Collections.Generic;
using System.IO;
using System.IO.IsolatedStorage;
using JetBrains.Annotations;

namespace crashreporting
{
    /// <summary>
    /// A stored error report.
    /// </summary>
    public interface IReportFile
    {
        [NotNull]
        ErrorReport Report { get; }

        [NotNull]
        string Name { get; }
    }

    /// <summary>
    /// Keeps error reports that could not be sent yet.
    /// </summary>
    public interface IReportStore
    {
        bool HasReports { get; }
        IEnumerable<IReportFile> EnumerateReports();
        void StoreReport(ErrorReport report);
        void SaveModifiedReport(IReportFile reportFile);
        void DeleteReport(IReportFile report);
        void ClearStore();
    }

    /// <summary>
    /// Stores each report as a file of its own in the user's isolated storage.
    /// </summary>
    public class IsolatedStorageReportStore : AbstractReportStore
    {
        private const string DIRECTORY = "UnsentCrashReports";
        private const string PATTERN   = DIRECTORY + "/*.report";

        private class ReportFile : IReportFile
        {
            public ErrorReport Report { get; set; }
            public string Name { get; set; }
        }

        private static IsolatedStorageFile OpenStorage()
        {
            IsolatedStorageFile storage = IsolatedStorageFile.GetUserStoreForAssembly();
            storage.CreateDirectory(DIRECTORY);
            return storage;
        }

        public override bool HasReports
        {
            get
            {
                using (IsolatedStorageFile storage = OpenStorage())
                    return storage.GetFileNames(PATTERN).Length > 0;
            }
        }

        public override IEnumerable<IReportFile> EnumerateReports()
        {
            var reports = new List<IReportFile>();
            using (IsolatedStorageFile storage = OpenStorage())
            {
                foreach (string name in storage.GetFileNames(PATTERN))
                {
                    ErrorReport report = LoadReport(storage.OpenFile(DIRECTORY + "/" + name, FileMode.Open, FileAccess.Read));
                    if (report != null)
                        reports.Add(new ReportFile { Report = report, Name = name });
                }
            }
            return reports;
        }

        public override void StoreReport(ErrorReport report)
        {
            string name = report.Timestamp.ToString("yyyyMMdd-HHmmss-fff") + "-" + Guid.NewGuid().ToString("N") + ".report";
            using (IsolatedStorageFile storage = OpenStorage())
                StoreReport(report, storage.CreateFile(DIRECTORY + "/" + name));
        }

        public override void SaveModifiedReport(IReportFile reportFile)
        {
            using (IsolatedStorageFile storage = OpenStorage())
                StoreReport(reportFile.Report, storage.OpenFile(DIRECTORY + "/" + reportFile.Name, FileMode.Create, FileAccess.Write));
        }

        public override void DeleteReport(IReportFile report)
        {
            using (IsolatedStorageFile storage = OpenStorage())
                storage.DeleteFile(DIRECTORY + "/" + report.Name);
        }

        public override void ClearStore()
        {
            using (IsolatedStorageFile storage = OpenStorage())
            {
                foreach (string name in storage.GetFileNames(PATTERN))
                    storage.DeleteFile(DIRECTORY + "/" + name);
            }
        }
    }
}
