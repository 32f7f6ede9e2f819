/*
 * Drives the real Form1 through controls looked up by name, as a user would click them. Every test
 * first writes Scale_CL3000.ini and then builds the form, which fills dgScaleInfo with one row per
 * scale. Clicking btnSendPLU sends PLU.txt to each row's IP and port. ScaleListener captures the
 * bytes, and the ListBoxResult log is compared line by line.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using TestSupport;
using Xunit;

namespace FileTrans_Csharp.Tests
{
    // The real Form1 under X (xvfb-run), in a temporary working directory, with the stand-in
    // FileTrans library and a TcpListener on 127.0.0.1:20304 as the scale.
    public class Form1Tests : IDisposable
    {
        /// <summary>
        /// These are the first five of the record's 44 comma-separated fields.
        /// </summary>
        const string Record = "1,12,350,苹果,Apple";
        readonly string dir = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName;
        readonly string startDir = Environment.CurrentDirectory;
        Form1 form;

        public Form1Tests()
        {
            // 44 fields: the 44th and last is padded to 54 bytes of code page 936.
            string fields = string.Join(",", Enumerable.Repeat("0", 38));
            // The file has a "1" line and one record line, both ending in CRLF. The expected data
            // has neither the CRLFs nor the commas.
            File.WriteAllText(Path.Combine(dir, "PLU.txt"), "1\r\n" + Record + "," + fields + ",香蕉\r\n");
            // The current directory is process-wide, so Dispose must restore it or later tests
            // would run in this folder.
            Environment.CurrentDirectory = dir;
        }

        public void Dispose()
        {
            // form stays null if Start was never reached.
            form?.Dispose();
            Environment.CurrentDirectory = startDir;
        }

        Form1 Start(string ini)
        {
            // The ini must exist before the constructor runs, because the grid is already filled
            // when Start returns.
            File.WriteAllText(Path.Combine(dir, "Scale_CL3000.ini"), ini);
            form = new Form1();
            form.Show();
            return form;
        }

        string[] Log => ((ListBox)form.Controls["ListBoxResult"]).Items.Cast<string>().ToArray();

        // Clicks 传输数据 while the scale listens on port; returns what the scale received.
        string SendToScale(int port = 20304)
        {
            return ScaleListener.Receive(port, () => ((Button)form.Controls["btnSendPLU"]).PerformClick());
        }

        [Fact]
        public void SendsThePluFileToEachListedScale()
        {
            Start("Scale_Ip=127.0.0.1\r\nScale_Port=20304\r\nScale_File=PLU.txt\r\n");
            var grid = (DataGridView)form.Controls["dgScaleInfo"];
            Assert.Equal(new object[] { "127.0.0.1", "20304", "PLU.txt" }, new[] { grid.Rows[0].Cells[0].Value, grid.Rows[0].Cells[1].Value, grid.Rows[0].Cells[2].Value });

            string received = SendToScale();

            // "香蕉" takes 4 bytes in code page 936, so 50 spaces bring the last field to 54 bytes.
            // The 38 zeros arrive without their commas.
            string expected = "1000012350苹果Apple" + new string('0', 38) + "香蕉" + new string(' ', 50) + "\n";
            Assert.Equal(expected, received);
            Assert.Equal(1, ((NumericUpDown)form.Controls["nudPluCount"]).Value);
            Assert.Equal(new[] { "State: Connected    IP:127.0.0.1", "Send PLU- IP:127.0.0.1  Completed" }, Log);
        }

        [Fact]
        public void SendsToThePortOfTheIni()
        {
            Start("Scale_Ip=127.0.0.1\r\nScale_Port=20305\r\nScale_File=PLU.txt\r\n");

            // The listener is on 20305, so data arriving here shows the port comes from the ini
            // and is not fixed at 20304.
            Assert.StartsWith("1000012350", SendToScale(20305));
        }

        [Fact]
        public void LogsConnectionErrorAndFailureWhenNoScaleListens()
        {
            Start("Scale_Ip=127.0.0.1\r\nScale_Port=20304\r\nScale_File=PLU.txt\r\n");

            ((Button)form.Controls["btnSendPLU"]).PerformClick();

            // With no listener, one click logs these three lines in this order.
            Assert.Equal(new[] { "State: Connection error    IP:127.0.0.1", "连接  IP:127.0.0.1", "Fail  IP:127.0.0.1" }, Log);
        }

        [Fact]
        public void ClearEmptiesTheLog()
        {
            Start("Scale_Ip=127.0.0.1\r\nScale_Port=20304\r\nScale_File=PLU.txt\r\n");
            ((Button)form.Controls["btnSendPLU"]).PerformClick();

            ((Button)form.Controls["btnClearState"]).PerformClick();

            Assert.Empty(Log);
        }

        [Fact]
        public void ShortLineAfterScaleIpIsLoggedAndItsRowIsNotSent()
        {
            string message = null;
            // "Scale_Port=" is 11 characters and "Port=2" only 6, so Substring(11, -5) throws.
            // Taking the message from the runtime avoids hard-coding its wording.
            try { "Port=2".Substring(11, "Port=2".Length - 11); }
            catch (ArgumentOutOfRangeException e) { message = e.Message; }
            Start("Scale_Ip=127.0.0.1\r\nScale_Port=20304\r\nScale_File=PLU.txt\r\nScale_Ip=127.0.0.2\r\nPort=2\r\n");
            Assert.Equal(new[] { message }, Log);

            SendToScale();

            Assert.Equal(new[] { message, "State: Connected    IP:127.0.0.1", "Send PLU- IP:127.0.0.1  Completed" }, Log);
        }
    }
}
