using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using crashreporting;
using Xunit;

namespace crashreporting.Tests
{
    /// <summary>
    /// CrashReporter is static and initializes once a process, so each case runs in an AppDomain of its own.
    /// The resend thread names WPF's Application, which Mono lacks: the store is emptied before Initialize and after each case.
    /// </summary>
    public class CrashReporterTests
    {
        [Fact]
        public void AlwaysSendPostsTheReportWithTheKeyToTheServer()
        {
            using (var receiver = new Receiver())
            {
                RunIsolated(c => c.Report(receiver.Url, ReportingPolicy.AlwaysSend));

                string body = receiver.Posts.Single();
                Assert.Contains("apikey=KEY", body);
                Assert.Contains("System.InvalidOperationException: kiosk failed", WebUtility.UrlDecode(body));
                Assert.Contains("System.TimeoutException: service slow", WebUtility.UrlDecode(body));
                Assert.Equal(0, RunIsolated(c => c.StoredReportTexts().Length));
            }
        }

        [Fact]
        public void AReportThatCannotBeSentIsStoredForLater()
        {
            string[] stored = RunIsolated(c => { c.Report("http://127.0.0.1:" + Receiver.FreePort() + "/", ReportingPolicy.AlwaysSend); return c.StoredReportTexts(); });

            Assert.Contains("kiosk failed", Assert.Single(stored));
        }

        [Fact]
        public void NeverSendNeitherSendsNorStoresButRaisesTheEvent()
        {
            using (var receiver = new Receiver())
            {
                string[] stored = RunIsolated(c => { Assert.True(c.Report(receiver.Url, ReportingPolicy.NeverSend)); return c.StoredReportTexts(); });

                Assert.Empty(stored);
                Assert.Empty(receiver.Posts);
            }
        }

        [Fact]
        public void AReportWhoseExceptionCannotBeSerializedIsStoredWithoutIt()
        {
            ErrorReport loaded = RunIsolated(c => c.StoreAndLoad());

            Assert.Null(loaded.Exception);
            Assert.Equal("report text", loaded.ReportText);
        }

        [Fact]
        public void ADestinationThatIsNotAnHttpAddressIsRefused()
        {
            Assert.Throws<ArgumentException>(() => new WebReportDestination("ftp://127.0.0.1/report", "KEY").CheckPermissions());
            new WebReportDestination("http://127.0.0.1/report", "KEY").CheckPermissions();
        }

        private static T RunIsolated<T>(Func<Case, T> run)
        {
            string dir = Path.GetDirectoryName(typeof(Case).Assembly.Location);
            AppDomain domain = AppDomain.CreateDomain("case", null, new AppDomainSetup { ApplicationBase = dir });
            try
            {
                var c = (Case)domain.CreateInstanceAndUnwrap(typeof(Case).Assembly.FullName, typeof(Case).FullName);
                try { return run(c); }
                finally { c.ClearStore(); }
            }
            finally { AppDomain.Unload(domain); }
        }

        public class Case : MarshalByRefObject
        {
            private readonly IsolatedStorageReportStore m_store = new IsolatedStorageReportStore();

            public void ClearStore() { m_store.ClearStore(); }

            public string[] StoredReportTexts() { return m_store.EnumerateReports().Select(r => r.Report.ReportText).ToArray(); }

            /// <summary>Returns whether the UnhandledException event was raised.</summary>
            public bool Report(string url, ReportingPolicy policy)
            {
                m_store.ClearStore();
                bool raised = false;
                CrashReporter.UnhandledException += (s, e) => raised = e.Exception.Message == "kiosk failed";
                CrashReporter.Initialize(new WebReportDestination(url, "KEY"), policy);
                CrashReporter.ReportException(new InvalidOperationException("kiosk failed", new TimeoutException("service slow")), alwaysShowDialog: false);
                return raised;
            }

            public ErrorReport StoreAndLoad()
            {
                m_store.StoreReport(new ErrorReport("report text", DateTime.Now, new NotSerializableException(), false));
                return m_store.EnumerateReports().Single().Report;
            }
        }

        private class NotSerializableException : Exception
        {
        }

        /// <summary>A crash-report server on 127.0.0.1 that keeps the bodies posted to it.</summary>
        private sealed class Receiver : IDisposable
        {
            private readonly HttpListener m_listener = new HttpListener();
            public readonly System.Collections.Concurrent.ConcurrentQueue<string> Posts = new System.Collections.Concurrent.ConcurrentQueue<string>();
            public readonly string Url = "http://127.0.0.1:" + FreePort() + "/report/";

            public Receiver()
            {
                m_listener.Prefixes.Add(Url);
                m_listener.Start();
                new Thread(Serve) { IsBackground = true }.Start();
            }

            public static int FreePort()
            {
                var l = new TcpListener(IPAddress.Loopback, 0);
                l.Start();
                int port = ((IPEndPoint)l.LocalEndpoint).Port;
                l.Stop();
                return port;
            }

            private void Serve()
            {
                try
                {
                    while (true)
                    {
                        HttpListenerContext ctx = m_listener.GetContext();
                        using (var reader = new StreamReader(ctx.Request.InputStream))
                            Posts.Enqueue(reader.ReadToEnd());
                        ctx.Response.Close();
                    }
                }
                catch (HttpListenerException) { }
                catch (ObjectDisposedException) { }
            }

            public void Dispose() { m_listener.Close(); }
        }
    }
}
