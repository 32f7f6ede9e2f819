// Stand-in for the scale maker's Swc_Bat.exe, which talks to the scales. The scale is a folder per
// channel inside the current directory: scales/<IP address> for Ethernet and FTP, scales/COM<n> for
// Serial and Modem; a missing folder means no scale answers there. It runs the commands of the
// answer file named by its argument (the "D ..." line names the channel):
//   N NAME [/PAR=X] [> target]  copy the scale's X (NAME without /PAR=) to target (NAME without >)
//   H TABLE [/PARA=P]           copy the scale's TABLE here; remove it there when P ends in 1
//   HX TABLE                    copy the scale's TABLE here and remove it there
//   S TABLE                     copy TABLE here to the scale
// A failure writes swc_err.log and exits 1.
using System;
using System.IO;
using System.Linq;

namespace Swc_Bat
{
    static class Program
    {
        static int Main(string[] args)
        {
            try
            {
                // Windows matches the answer file's name without regard to case.
                string answerFile = Directory.GetFiles(".").FirstOrDefault(f => string.Equals(Path.GetFileName(f), args[0], StringComparison.OrdinalIgnoreCase));
                if (answerFile == null)
                    throw new FileNotFoundException("Answer file not found: " + args[0]);
                string scale = null;
                foreach (string line in File.ReadAllLines(answerFile).Select(l => l.Trim()))
                {
                    if (line == "" || line.StartsWith("/*"))
                        continue;
                    string[] words = line.Split((char[])null, StringSplitOptions.RemoveEmptyEntries);
                    if (words[0] == "D")
                    {
                        string[] channel = line.Substring(2).Split(',');
                        scale = Path.Combine("scales", channel[0].Trim() == "1" || channel[0].Trim() == "4" ? channel[8] : "COM" + channel[2]);
                        if (!Directory.Exists(scale))
                            throw new IOException("No scale answers at " + scale);
                        continue;
                    }
                    if (scale == null)
                        throw new InvalidDataException("No D line before: " + line);
                    Run(scale, words);
                }
                return 0;
            }
            catch (Exception e)
            {
                File.AppendAllText("swc_err.log", e.Message + Environment.NewLine);
                return 1;
            }
        }

        static void Run(string scale, string[] words)
        {
            string table = words[1];
            string option = words.Skip(2).FirstOrDefault(w => w.StartsWith("/"));
            string optionValue = option == null ? null : option.Substring(option.IndexOf('=') + 1);
            switch (words[0])
            {
                case "N":
                    int arrow = Array.IndexOf(words, ">");
                    string target = arrow < 0 ? table : words[arrow + 1].Replace('\\', '/');
                    File.Copy(Path.Combine(scale, optionValue ?? table), target, true);
                    break;
                case "H":
                    File.Copy(Path.Combine(scale, table), table, true);
                    if (optionValue != null && File.ReadAllText(optionValue).Trim().EndsWith("1"))
                        File.Delete(Path.Combine(scale, table));
                    break;
                case "HX":
                    File.Copy(Path.Combine(scale, table), table, true);
                    File.Delete(Path.Combine(scale, table));
                    break;
                case "S":
                    File.Copy(table, Path.Combine(scale, table), true);
                    break;
                default:
                    throw new InvalidDataException("Unknown command: " + string.Join(" ", words));
            }
        }
    }
}
