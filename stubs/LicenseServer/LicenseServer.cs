// Stand-in for the licence server: it answers each request line of 004's LicenseClient with a refusal
// ("DENIED ..."), offers no products, and so never grants a licence.
using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Threading;

namespace LicenseServer
{
    public sealed class RefusingLicenseServer : IDisposable
    {
        private readonly TcpListener listener;
        private readonly Thread worker;

        /// <summary>Listens on localhost; port 0 takes a free port.</summary>
        public RefusingLicenseServer(int port)
        {
            listener = new TcpListener(IPAddress.Loopback, port);
            listener.Start();
            worker = new Thread(Serve) { IsBackground = true };
            worker.Start();
        }

        public int Port => ((IPEndPoint)listener.LocalEndpoint).Port;

        private void Serve()
        {
            try
            {
                while (true)
                {
                    using (TcpClient c = listener.AcceptTcpClient())
                    using (var r = new StreamReader(c.GetStream()))
                    using (var w = new StreamWriter(c.GetStream()))
                    {
                        string request = r.ReadLine() ?? "";
                        w.WriteLine(request.StartsWith("PRODUCTS") ? "AVAILABLE " : "DENIED no licence is available");
                        w.Flush();
                    }
                }
            }
            catch (SocketException) { }
            catch (ObjectDisposedException) { }
        }

        public void Dispose() => listener.Stop();

        /// <summary>Runs the server on the port given (default 27010) until Enter is pressed.</summary>
        public static void Main(string[] args)
        {
            using (var s = new RefusingLicenseServer(args.Length > 0 ? int.Parse(args[0]) : 27010))
            {
                Console.WriteLine("Licence server stand-in on localhost:" + s.Port + " refuses every licence. Enter stops it.");
                Console.ReadLine();
            }
        }
    }
}
