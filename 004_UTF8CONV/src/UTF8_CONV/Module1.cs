/*
 * Converts a text file read in the system's default code page into UTF-8, taking the input and
 * output names from the command line as slash-prefixed arguments. Main parses the raw command line
 * character by character, checks the names, and creates the output folder if needed. It then
 * passes the text through a temporary UTF-8 file before writing the result. Both names are
 * resolved against the current directory. The usage text is printed on every path that doesn't
 * exit early, including after a successful conversion, and the process then ends with code 0.
 */
using System;
using Microsoft.VisualBasic.CompilerServices;
using Microsoft.VisualBasic;
using System.Text;
using System.IO;

namespace UTF8_CONV
{
	[StandardModule]
	internal sealed class Module1
	{
		[STAThread]
		public static void Main()
		{
			string commandLine = Interaction.Command();
			string outputFolder = null;
			string inputFile = string.Empty;
			string outputFile = string.Empty;
			int argumentNumber = 1;
			bool syntaxError = false;
			// CompareString treats null as an empty string, so an empty command line or "/?" skips
			// straight to the usage text.
			if (Operators.CompareString(commandLine, null, false) != 0 & Operators.CompareString(commandLine, "/?", false) != 0)
			{
				// The appended slash ends the scan of the last argument, so the inner loop can't
				// run past the string, and it sits at position Len, which ends the outer loop;
				// "/in.txt /out\a.txt" yields "in.txt " and "out\a.txt ", trimmed later.
				commandLine += " /";
				int position = 1;
				while (position < Strings.Len(commandLine))
				{
					// Mid is 1-based, and any character other than a slash at the start of an
					// argument, such as a leading space, ends parsing as a syntax error.
					if (Operators.CompareString(Strings.Mid(commandLine, position, 1), "/", false) == 0)
					{
						position++;
						while (Operators.CompareString(Strings.Mid(commandLine, position, 1), "/", false) != 0)
						{
							if (argumentNumber == 1)
							{
								inputFile += Strings.Mid(commandLine, position, 1);
								position++;
							}
							else
							{
								if (argumentNumber == 2)
								{
									outputFile += Strings.Mid(commandLine, position, 1);
									position++;
								}
								else
								{
									// Arguments after the second are scanned but dropped.
									position++;
								}
							}
						}
						argumentNumber++;
					}
					else
					{
						Console.WriteLine("");
						Console.WriteLine("SYNTAX ERROR...");
						Console.WriteLine("");
						syntaxError = true;
						break;
					}
				}
				if (!syntaxError)
				{
					inputFile = Strings.Trim(inputFile);
					outputFile = Strings.Trim(outputFile);
					// This comparison is case-sensitive, so names differing only in case pass.
					if (Operators.CompareString(outputFile, inputFile, false) == 0)
					{
						Console.WriteLine("");
						Console.WriteLine("Your output file must not have name same as the input file...");
					}
					else if (Operators.CompareString(inputFile, null, false) != 0 & Operators.CompareString(outputFile, null, false) != 0)
					{
						if (!File.Exists(FileSystem.CurDir() + "\\" + inputFile))
						{
							Console.WriteLine("Text file not found");
							Environment.Exit(1);
							ProjectData.EndApp();
						}
						// The folder keeps everything up to and including the last backslash, so
						// "out\a.txt" gives "out\"; a name without a backslash gives an empty
						// folder, which skips creation.
						outputFolder = Strings.Left(outputFile, Strings.InStrRev(outputFile, "\\", -1, CompareMethod.Binary));
						if (Operators.CompareString(outputFolder, null, false) != 0 && !Directory.Exists(FileSystem.CurDir() + "\\" + outputFolder))
						{
							try
							{
								Directory.CreateDirectory(FileSystem.CurDir() + "\\" + outputFolder);
							}
							catch (Exception ex)
							{
								Console.WriteLine(ex.Message);
								Environment.Exit(1);
							}
						}
						StreamReader streamReader = new StreamReader(FileSystem.CurDir() + "\\" + inputFile, Encoding.Default);
						string content = streamReader.ReadToEnd();
						streamReader.Close();
						// The text is routed through a new temporary file, so no file of the user's
						// is overwritten or deleted.
						string dummy = Path.GetTempFileName();
						// Encoding.UTF8 writes a byte order mark, and WriteLine adds a line
						// terminator after the text.
						StreamWriter streamWriter = new StreamWriter(dummy, false, Encoding.UTF8);
						streamWriter.WriteLine(content);
						streamWriter.Close();
						// The second argument makes the reader detect the UTF-8 mark and drop it
						// from the content.
						streamReader = new StreamReader(dummy, true);
						content = streamReader.ReadToEnd();
						streamReader.Close();
						// This overwrites any existing output file and writes UTF-8 without a byte
						// order mark, adding a second trailing line terminator.
						streamWriter = new StreamWriter(FileSystem.CurDir() + "\\" + outputFile);
						streamWriter.WriteLine(content);
						streamWriter.Close();
						File.Delete(dummy);
					}
				}
			}
			Console.WriteLine("");
			Console.WriteLine("UTF8_CONV     version " + My.MyProject.Application.Info.Version.ToString());
			Console.WriteLine("");
			Console.WriteLine("Copyright (c) Sample Signage Ltd 2008");
			Console.WriteLine("");
			Console.WriteLine("Usage:  UTF8_CONV /InputFile /OutputFile");
			Console.WriteLine("Parameters:");
			Console.WriteLine("     /InputFile:  textfile name");
			Console.WriteLine("         filename of textfile(source) to be extracted");
			Console.WriteLine("         NOTE:  textfile must be in same directory with UTF8_CONV");
			Console.WriteLine("");
			Console.WriteLine("     /OutputFile:  textfile name");
			Console.WriteLine("         filename of converted PLU TEXT textfile(destination 1)");
			Console.WriteLine("");
			Console.WriteLine("Copyright (c) Sample Signage Ltd 2008");
			Console.WriteLine("");
			Environment.Exit(0);
		}
	}
}
