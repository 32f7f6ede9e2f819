/*
 * Runs UTF8_CONV.exe through ExeRunner in a fresh temp folder, with file names given as "/name"
 * arguments. The tests check that UTF-16 text comes out as UTF-8, that a subfolder in the output
 * path is created, and the exit code and message of each error case.
 */
using System;
using System.IO;
using System.Text;
using TestSupport;
using Xunit;

namespace UTF8_CONV.Tests
{
    public class Utf8ConvTests
    {
        readonly string dir = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName;

        int Run(string arguments, out string output)
        {
            return ExeRunner.Run("UTF8_CONV.exe", arguments, dir, out output);
        }

        [Fact]
        public void ConvertsUtf16InputToUtf8AndPrintsUsage()
        {
            // Encoding.Unicode writes UTF-16LE with a BOM. The umlauts, ß and Chinese characters
            // show that real conversion takes place.
            File.WriteAllText(Path.Combine(dir, "in.txt"), "Grüße\r\n价格", Encoding.Unicode);

            Assert.Equal(0, Run("/in.txt /out.txt", out string output));

            byte[] written = File.ReadAllBytes(Path.Combine(dir, "out.txt"));
            // The UTF-8 BOM begins with 0xEF, so this shows none was written. GetString below does
            // not drop a BOM, so it could not show this.
            Assert.NotEqual(0xEF, written[0]);
            // Two newlines follow the converted text.
            Assert.Equal("Grüße\r\n价格" + Environment.NewLine + Environment.NewLine, Encoding.UTF8.GetString(written));
            Assert.False(File.Exists(Path.Combine(dir, "dummy.txt")));
            Assert.Contains("UTF8_CONV     version 1.0.0.0", output);

            // A subfolder, then the same into the existing folder; Mono splits the arguments as a
            // shell does, so the quotes keep the backslash.
            for (int run = 0; run < 2; run++)
            {
                Assert.Equal(0, Run("/in.txt '/sub\\out.txt'", out output));
                // The second run writes into an existing folder and must give the same bytes as
                // the first.
                Assert.Equal(written, File.ReadAllBytes(Path.Combine(dir, "sub", "out.txt")));
                Assert.Contains("Usage:", output);
            }
        }

        [Fact]
        public void SameNameMissingInputAndSyntaxErrorAreReported()
        {
            File.WriteAllText(Path.Combine(dir, "a.txt"), "text");

            Assert.Equal(0, Run("/a.txt /a.txt", out string output));
            Assert.Contains("Your output file must not have name same as the input file...", output);
            // Only a.txt remains, so no output or temporary file is left behind.
            Assert.Equal(new[] { Path.Combine(dir, "a.txt") }, Directory.GetFiles(dir));

            // A missing input exits with 1 and prints no usage text.
            Assert.Equal(1, Run("/missing.txt /out.txt", out output));
            Assert.Contains("Text file not found", output);
            Assert.DoesNotContain("Usage:", output);

            // An input name without a leading slash is a syntax error, yet the exit code is 0 and
            // nothing is written.
            Assert.Equal(0, Run("a.txt /out.txt", out output));
            Assert.Contains("SYNTAX ERROR...", output);
            Assert.False(File.Exists(Path.Combine(dir, "out.txt")));
        }
    }
}
