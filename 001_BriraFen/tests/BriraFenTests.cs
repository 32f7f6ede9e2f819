/*
 * Runs BriraFen.exe as its own process in a temporary folder that holds a tab-separated PLU file,
 * while ScaleListener listens on the SDK's ScalePort as the scale. Each test checks what the scale
 * received, the exit code and the printed text. The constructor writes the same plu.txt for every
 * test, so the assertions depend on its exact rows.
 */
using System.IO;
using System.Text;
using elsdk;
using TestSupport;
using Xunit;

namespace BriraFen.Tests
{
    public class BriraFenTests
    {
        /// <summary>
        /// xUnit builds a new instance for each test, so each test gets its own random folder under
        /// the temp path.
        /// </summary>
        readonly string dir = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName;

        public BriraFenTests()
        {
            // The file is UTF-8 with a BOM. It has a header row, rows 1001 and 1002, a row
            // starting with "#" and a blank last line. Only 1001 and 1002 may reach the scale.
            File.WriteAllText(Path.Combine(dir, "plu.txt"),
                "code\tname1\tprice\tdept\n1001\t苹果\t12.5\t3\n#1003\tskipped\t1\t1\n1002\tPear\t0.99\t4\n\n", new UTF8Encoding(true));
        }

        // Runs BriraFen against the stand-in scale; returns what it received.
        string SendToScale(string arguments, out int exitCode, out string output)
        {
            int code = 0;
            string printed = null;
            // C# forbids using out parameters inside a lambda, so the exit code and the output are
            // caught in locals and copied out afterwards.
            string received = ScaleListener.Receive(TInterfaceBase.ScalePort, () => code = ExeRunner.Run("BriraFen.exe", arguments, dir, out printed));
            exitCode = code;
            output = printed;
            return received;
        }

        [Fact]
        public void ReplacesThePlusOfTheScale()
        {
            string received = SendToScale("-h 127.0.0.1 -f plu.txt", out int exitCode, out string output);

            Assert.Equal(0, exitCode);
            Assert.Contains("Success", output);
            // The last record also ends in "\n", so trimming it keeps Split from adding an empty
            // fourth element.
            string[] lines = received.TrimEnd('\n').Split('\n');
            Assert.Equal(3, lines.Length);
            Assert.Equal("replace", lines[0]);
            // StartsWith is used because more fields follow price. Unset fields appear as 0 or as
            // an empty value, such as barcode and name2.
            Assert.StartsWith("lfCode=0\tcode=1001\tbarcode=\tdept=3\tgroup=0\tname1=苹果\tname2=\tprice=12.5\t", lines[1]);
            Assert.StartsWith("lfCode=0\tcode=1002\tbarcode=\tdept=4\tgroup=0\tname1=Pear\tname2=\tprice=0.99\t", lines[2]);
        }

        [Fact]
        public void UpdateModeSendsAnIncrementalUpdate()
        {
            string received = SendToScale("-h 127.0.0.1 -f plu.txt -m update", out int exitCode, out string output);

            Assert.Equal(0, exitCode);
            Assert.StartsWith("update\nlfCode=0\tcode=1001\t", received);
        }

        [Fact]
        public void FailuresEndWithMinusOne()
        {
            // A process that exits with -1 ends with status 255, and -1 & 0xFF is also 255, so
            // both forms match. Nothing listens here, so the send fails.
            Assert.Equal(255, ExeRunner.Run("BriraFen.exe", "-h 127.0.0.1 -f plu.txt", dir, out string output) & 0xFF);
            Assert.Contains("Fail", output);

            Assert.Equal(255, ExeRunner.Run("BriraFen.exe", "-h 127.0.0.1", dir, out output) & 0xFF);
            Assert.StartsWith("usage:", output);

            Assert.Equal(255, ExeRunner.Run("BriraFen.exe", "-f plu.txt -m update", dir, out output) & 0xFF);
            Assert.Contains("请输入正确的IP地址", output);

            // An unknown switch leaves the file path unset.
            Assert.Equal(255, ExeRunner.Run("BriraFen.exe", "-h 127.0.0.1 -x plu.txt", dir, out output) & 0xFF);
            Assert.Contains("输入正确的PLU文件路径", output);

            Assert.Equal(255, ExeRunner.Run("BriraFen.exe", "-h 127.0.0.1 -f missing.txt", dir, out output) & 0xFF);
            Assert.DoesNotContain("Success", output);
        }
    }
}
