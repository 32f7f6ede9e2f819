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
			string text = Interaction.Command();
			string text3 = null;
			string text4 = string.Empty;
			string text5 = string.Empty;
			int num3 = 1;
			bool syntaxError = false;
			// CompareString treats null and "" as equal, so an empty command line or "/?" skips
			// straight to the usage text.
			if (Operators.CompareString(text, null, false) != 0 & Operators.CompareString(text, "/?", false) != 0)
			{
				// The trailing " /" closes the last argument, so the inner scan always finds a
				// terminating slash and never runs past the end.
				text += " /";
				int num4 = 1;
				while (num4 < Strings.Len(text))
				{
					if (Operators.CompareString(Strings.Mid(text, num4, 1), "/", false) == 0)
					{
						num4++;
						while (Operators.CompareString(Strings.Mid(text, num4, 1), "/", false) != 0)
						{
							if (num3 == 1)
							{
								text4 += Strings.Mid(text, num4, 1);
								num4++;
							}
							else
							{
								if (num3 == 2)
								{
									text5 += Strings.Mid(text, num4, 1);
									num4++;
								}
								else
								{
									num4++;
								}
							}
						}
						// Argument 1 is the input name, argument 2 the output name; later
						// arguments are scanned but discarded.
						num3++;
					}
					else
					{
						// Any character outside a "/..." group, such as text before the first
						// slash, ends parsing here.
						Console.WriteLine("");
						Console.WriteLine("SYNTAX ERROR...");
						Console.WriteLine("");
						syntaxError = true;
						break;
					}
				}
				if (!syntaxError)
				{
					text4 = Strings.Trim(text4);
					text5 = Strings.Trim(text5);
					if (Operators.CompareString(text5, text4, false) == 0)
					{
						Console.WriteLine("");
						Console.WriteLine("Your output file must not have name same as the input file...");
					}
					else if (Operators.CompareString(text4, null, false) != 0 & Operators.CompareString(text5, null, false) != 0)
					{
						if (!File.Exists(FileSystem.CurDir() + "\\" + text4))
						{
							Console.WriteLine("Text file not found");
							Environment.Exit(1);
							ProjectData.EndApp();
						}
						string text6 = null;
						text3 = null;
						// InStrRev gives 0 when the output name has no backslash, so the folder
						// part becomes empty and no directory is created.
						text6 = Conversions.ToString(Strings.InStrRev(text5, "\\", -1, CompareMethod.Binary));
						text3 = Strings.Left(text5, Conversions.ToInteger(text6));
						if (Operators.CompareString(text3, null, false) != 0 && !Directory.Exists(FileSystem.CurDir() + "\\" + text3))
						{
							try
							{
								Directory.CreateDirectory(FileSystem.CurDir() + "\\" + text3);
							}
							catch (Exception ex)
							{
								ProjectData.SetProjectError(ex);
								Exception ex2 = ex;
								Console.WriteLine(ex2.Message.ToString());
								ProjectData.ClearProjectError();
								Environment.Exit(1);
							}
						}
						string text7 = null;
						StreamReader streamReader = new StreamReader(FileSystem.CurDir() + "\\" + text4, Encoding.Default);
						text7 = streamReader.ReadToEnd();
						streamReader.Close();
						// The text is routed through a new temporary file, so no file of the user's
						// is overwritten or deleted.
						string dummy = Path.GetTempFileName();
						StreamWriter streamWriter = new StreamWriter(dummy, false, Encoding.UTF8);
						streamWriter.WriteLine(text7);
						streamWriter.Close();
						// Passing true lets the BOM written by Encoding.UTF8 pick the decoding on
						// the read-back.
						streamReader = new StreamReader(dummy, true);
						text7 = streamReader.ReadToEnd();
						streamReader.Close();
						// StreamWriter without an encoding writes UTF-8, with no BOM.
						streamWriter = new StreamWriter(FileSystem.CurDir() + "\\" + text5);
						// WriteLine adds a line break on each pass, so the output ends with two
						// more than the input.
						streamWriter.WriteLine(text7);
						streamWriter.Close();
						File.Delete(dummy);
					}
				}
			}
			// Reached on every path that does not exit early, so usage is printed even after a
			// successful conversion.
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
