// Stand-in for the kiosk's web services: the HTTP side (SOAP endpoint, images, update feed, installer, crash reports).
using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Threading;
using System.Web;
using System.Xml.Linq;

namespace KioskServices
{
    public sealed class KioskServer : IDisposable
    {
        private readonly HttpListener m_listener = new HttpListener();
        private readonly ProjectData m_data;
        private readonly string m_dataDir;
        private readonly string m_reportsDir;

        public string BaseUrl { get; private set; }

        public KioskServer(int port, string dataDir, string reportsDir)
        {
            BaseUrl = "http://localhost:" + port + "/";
            m_listener.Prefixes.Add(BaseUrl);
            m_dataDir = dataDir;
            m_reportsDir = reportsDir;
            m_data = ProjectData.Load(Path.Combine(dataDir, "project.json"));
        }

        public void Start()
        {
            m_listener.Start();
            new Thread(Serve) { IsBackground = true, Name = "Kiosk services" }.Start();
        }

        public void Dispose()
        {
            m_listener.Close();
        }

        private void Serve()
        {
            try
            {
                while (true)
                {
                    HttpListenerContext context = m_listener.GetContext();
                    ThreadPool.QueueUserWorkItem(_ => Handle(context));
                }
            }
            catch (HttpListenerException) { }
            catch (ObjectDisposedException) { }
        }

        private void Handle(HttpListenerContext context)
        {
            HttpListenerRequest request = context.Request;
            string path = request.Url.AbsolutePath;
            try
            {
                if (request.HttpMethod == "POST" && path.EndsWith(".asmx", StringComparison.OrdinalIgnoreCase))
                {
                    int status;
                    string xml = SoapService.Handle(m_data, m_dataDir, Read(request), out status);
                    Reply(context, status, "text/xml; charset=utf-8", Encoding.UTF8.GetBytes(xml));
                }
                else if (request.HttpMethod == "POST" && path == "/crashreporter/report.php")
                {
                    SaveCrashReport(Read(request));
                    Reply(context, 200, "text/plain", Encoding.UTF8.GetBytes("OK"));
                }
                else if (path == "/DesktopApps/KioskV2Updates.php")
                {
                    Reply(context, 200, "text/xml; charset=utf-8", Encoding.UTF8.GetBytes(UpdateFeed(request).ToString()));
                }
                else if (path == "/downloads/" + m_data.update.file)
                {
                    Reply(context, 200, "application/octet-stream", File.ReadAllBytes(Path.Combine(m_dataDir, m_data.update.file)));
                }
                else if (path.StartsWith("/maps/"))
                {
                    // /maps/{project}/{floor}.png
                    string[] parts = path.Split('/');
                    ProjectData.Floor floor = m_data.FloorImage(parts[2], Path.GetFileNameWithoutExtension(parts[3]));
                    if (floor == null)
                        Reply(context, 404, "text/plain", Encoding.UTF8.GetBytes("No such map"));
                    else
                        Reply(context, 200, "image/png", File.ReadAllBytes(Path.Combine(m_dataDir, floor.image)));
                }
                else
                {
                    Reply(context, 404, "text/plain", Encoding.UTF8.GetBytes("Not found"));
                }
            }
            catch (Exception ex)
            {
                Console.WriteLine(request.HttpMethod + " " + path + " failed: " + ex.Message);
                Reply(context, 500, "text/plain", Encoding.UTF8.GetBytes(ex.Message));
            }
        }

        private static string Read(HttpListenerRequest request)
        {
            using (var reader = new StreamReader(request.InputStream, Encoding.UTF8))
                return reader.ReadToEnd();
        }

        private static void Reply(HttpListenerContext context, int status, string contentType, byte[] body)
        {
            context.Response.StatusCode = status;
            context.Response.ContentType = contentType;
            context.Response.ContentLength64 = body.Length;
            context.Response.OutputStream.Write(body, 0, body.Length);
            context.Response.Close();
        }

        /// <summary>
        /// update, version, url, date and required, as the kiosk's update check reads them.
        /// </summary>
        private XDocument UpdateFeed(HttpListenerRequest request)
        {
            string url = "http://" + request.Url.Authority + "/downloads/" + m_data.update.file;
            return new XDocument(new XElement("updates", new XElement("update",
                new XElement("version", m_data.update.version),
                new XElement("url", url),
                new XElement("date", m_data.update.date),
                new XElement("required", m_data.update.required ? "1" : "0"))));
        }

        /// <summary>
        /// Keeps each posted report as a file of its own and logs it.
        /// </summary>
        private void SaveCrashReport(string form)
        {
            var fields = HttpUtility.ParseQueryString(form);
            Directory.CreateDirectory(m_reportsDir);
            string file = Path.Combine(m_reportsDir, DateTime.Now.ToString("yyyyMMdd-HHmmss-fff") + "-" + Guid.NewGuid().ToString("N").Substring(0, 8) + ".txt");
            File.WriteAllText(file, "API key: " + fields["apikey"] + "\nTimestamp: " + fields["timestamp"] + "\n\n" + fields["report"]);
            string firstLine = (fields["report"] ?? "").Split('\n').FirstOrDefault();
            Console.WriteLine("Crash report saved to " + file + ": " + firstLine);
        }
    }
}
