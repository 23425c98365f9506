// Stand-in for the licence server: it answers each request line of 004's LicenseClient with a refusal
// ("DENIED ..."), so it offers no products and never grants a licence.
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
                        r.ReadLine();
                        w.WriteLine("DENIED no licence is available");
                        w.Flush();
                    }
                }
            }
            catch (SocketException) { }
            catch (ObjectDisposedException) { }
        }

        public void Dispose() => listener.Stop();
    }
}
