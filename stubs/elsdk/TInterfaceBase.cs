// Stand-in for the scale maker's SDK (namespace elsdk), which no registry serves: only the members
// that BriraFen calls. It sends the PLU records over TCP to the scale at Host on port ScalePort.
using System.Collections.Generic;
using System.IO;
using System.Net.Sockets;
using System.Text;

namespace elsdk
{
    public class TInterfaceBase
    {
        /// <summary>The one TCP port the stand-in scale listens on.</summary>
        public const int ScalePort = 5001;

        readonly List<string> devices = new List<string>();
        public bool Multithreading;
        public string Host;
        public int Mode;
        public int RetryCnt;

        /// <summary>Resets the device side: the devices, the host and the transfer settings.</summary>
        public void Clear()
        {
            devices.Clear();
            Multithreading = false;
            Host = null;
            Mode = 0;
            RetryCnt = 0;
        }

        public void AddDevice(string device)
        {
            devices.Add(device);
        }

        /// <summary>
        /// Sends one line naming the transfer, then one line per record, to the scale at Host. Tries
        /// RetryCnt times (at least once); false when no scale answers.
        /// </summary>
        protected bool Send(string transfer, IEnumerable<string> records)
        {
            for (int i = 0; i < RetryCnt || i == 0; i++)
            {
                try
                {
                    using (var client = new TcpClient(Host, ScalePort))
                    using (var writer = new StreamWriter(client.GetStream(), new UTF8Encoding(false)))
                    {
                        writer.NewLine = "\n";
                        writer.WriteLine(transfer);
                        foreach (string record in records)
                            writer.WriteLine(record);
                    }
                    return true;
                }
                catch (SocketException)
                {
                }
            }
            return false;
        }
    }
}
