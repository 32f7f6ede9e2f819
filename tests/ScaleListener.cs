using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;

namespace TestSupport
{
    /// <summary>A TcpListener on 127.0.0.1 standing in for the scale.</summary>
    static class ScaleListener
    {
        /// <summary>Runs send while the scale listens on port; returns what the scale received.</summary>
        public static string Receive(int port, Action send)
        {
            var scale = new TcpListener(IPAddress.Loopback, port);
            scale.Start();
            try
            {
                send();
                // The connection waits in the listener's backlog; the sender has closed it.
                if (!scale.Pending())
                    return "";
                using (TcpClient client = scale.AcceptTcpClient())
                    return new StreamReader(client.GetStream(), Encoding.UTF8).ReadToEnd();
            }
            finally
            {
                scale.Stop();
            }
        }
    }
}
