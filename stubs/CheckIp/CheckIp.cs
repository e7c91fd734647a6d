// Stand-in for the external address service that 009 asks (http://checkip.dyndns.org), which these
// machines cannot reach: an HTTP responder on 127.0.0.1 that answers any GET with the caller's
// address. Runs point Mono's http_proxy at it:  mono bin/CheckIp.exe [port]  (default 8079), then
// http_proxy=http://127.0.0.1:8079 for the sidebar.
using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;

namespace CheckIp
{
    public static class Responder
    {
        public static void Main(string[] args)
        {
            Serve(Start(args.Length > 0 ? int.Parse(args[0]) : 8079));
        }

        public static TcpListener Start(int port)
        {
            TcpListener listener = new TcpListener(IPAddress.Loopback, port);
            listener.Start();
            return listener;
        }

        /// <summary>Answers each request in turn until the listener is stopped.</summary>
        public static void Serve(TcpListener listener)
        {
            while (true)
            {
                TcpClient client;
                try { client = listener.AcceptTcpClient(); }
                catch (SocketException) { return; }
                catch (ObjectDisposedException) { return; }
                using (client)
                using (NetworkStream stream = client.GetStream())
                {
                    StreamReader reader = new StreamReader(stream, Encoding.ASCII);
                    string line;
                    while (!string.IsNullOrEmpty(line = reader.ReadLine())) { }
                    string caller = ((IPEndPoint)client.Client.RemoteEndPoint).Address.ToString();
                    string body = "<html><head><title>Current IP Check</title></head><body>Current IP Address: " + caller + "</body></html>";
                    byte[] answer = Encoding.ASCII.GetBytes("HTTP/1.0 200 OK\r\nContent-Type: text/html\r\nContent-Length: " + body.Length +
                        "\r\nConnection: close\r\n\r\n" + body);
                    stream.Write(answer, 0, answer.Length);
                }
            }
        }

        /// <summary>Serves on a background thread; returns the listener (stop it to end).</summary>
        public static TcpListener Background(int port)
        {
            TcpListener listener = Start(port);
            new Thread(() => Serve(listener)) { IsBackground = true }.Start();
            return listener;
        }
    }
}
