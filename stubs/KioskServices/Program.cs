// Stand-in for the kiosk's web services, which can't be had: the wayfinding SOAP service, the floor-map and banner
// images, the update feed with its installer, and the crash-report receiver, in one console server on loopback.
// Usage: KioskServices [--port 8700] [--data DIR] [--reports DIR]
using System;
using System.IO;
using System.Threading;

namespace KioskServices
{
    public static class Program
    {
        public static void Main(string[] args)
        {
            int port = 8700;
            string data = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data");
            string reports = "crash-reports";
            for (int i = 0; i + 1 < args.Length; i += 2)
            {
                switch (args[i])
                {
                    case "--port": port = int.Parse(args[i + 1]); break;
                    case "--data": data = args[i + 1]; break;
                    case "--reports": reports = args[i + 1]; break;
                    default: throw new ArgumentException("Unknown option " + args[i]);
                }
            }

            var server = new KioskServer(port, data, reports);
            server.Start();
            Console.WriteLine("Kiosk services on " + server.BaseUrl + " (Ctrl+C stops)");
            Thread.Sleep(Timeout.Infinite);
        }
    }
}
