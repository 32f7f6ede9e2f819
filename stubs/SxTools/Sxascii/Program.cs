// Stand-in for the scale maker's Sxascii.exe, which converts a file by a format file:
// "Sxascii /in1IN /out1OUT FORMAT" or "Sxascii /iIN /oOUT FORMAT", names relative to the current
// directory. The maker's conversion language would outgrow every caller, so this copies the input
// to the output when the format file exists. A failure writes swc_err.log and exits 1.
using System;
using System.IO;

namespace Sxascii
{
    static class Program
    {
        static int Main(string[] args)
        {
            string input = null, output = null, format = null;
            foreach (string arg in args)
            {
                if (arg.StartsWith("/in1")) input = arg.Substring(4);
                else if (arg.StartsWith("/out1")) output = arg.Substring(5);
                else if (arg.StartsWith("/i")) input = arg.Substring(2);
                else if (arg.StartsWith("/o")) output = arg.Substring(2);
                else format = arg;
            }
            try
            {
                if (format == null || !File.Exists(format))
                    throw new FileNotFoundException("Format file not found: " + format);
                File.Copy(input, output, true);
                return 0;
            }
            catch (Exception e)
            {
                File.AppendAllText("swc_err.log", e.Message + Environment.NewLine);
                return 1;
            }
        }
    }
}
