/*
 * A command-line tool that loads product (PLU) records from a tab-separated text file and sends
 * them to one device at a given host. Main reads the flags and then configures the device on the
 * same TPLU object that later holds the records. ParseFileAndWrite picks the file's text encoding,
 * maps each data column to a TPLU field by its header name, and adds one record per data line.
 * Finally Write or UpDate sends the collected records, and the process exit code reports the
 * result.
 */
using System;
using System.Text;
using System.IO;
using elsdk;

namespace BriraFen
{
    class Program
    {
        /// <summary>
        /// Configures the connection on the given object. Clear runs first so that each call starts
        /// again from a single device entry "0000", and then the host and retry count are set.
        /// </summary>
        static void SetDevice(TInterfaceBase dev, string host)
        {
            dev.Clear();
            dev.AddDevice("0000");
            dev.Multithreading = false;
            dev.Host = host;
            dev.Mode = 0x0000;
            dev.RetryCnt = 3;
        }

        /// <summary>
        /// Chooses the encoding from the first two bytes of the file. EF BB gives UTF-8, FE FF
        /// gives big-endian UTF-16 and FF FE gives little-endian UTF-16. Any other pair, for
        /// example 41 42, falls back to Encoding.Default. A file with fewer than two bytes makes
        /// the buffer indexing throw, and Main's catch reports that error.
        /// </summary>
        static Encoding GetFileEncodeType(string filename)
        {
            FileStream fs = new FileStream(filename, FileMode.Open, FileAccess.Read);
            BinaryReader br = new BinaryReader(fs);
            Byte[] buffer = br.ReadBytes(2);
            // Closing the BinaryReader also closes the FileStream under it, so the file is free
            // again when the StreamReader opens it.
            br.Close();

            // All three byte order mark starts (EF, FE and FF) are at least 0xEF, so a smaller
            // first byte goes straight to the default.
            if (buffer[0] >= 0xEF)
            {
                if (buffer[0] == 0xEF && buffer[1] == 0xBB)
                {
                    return Encoding.UTF8;
                }
                else if (buffer[0] == 0xFE && buffer[1] == 0xFF)
                {
                    return Encoding.BigEndianUnicode;
                }
                else if (buffer[0] == 0xFF && buffer[1] == 0xFE)
                {
                    return Encoding.Unicode;
                }
                else
                    return Encoding.Default;
            }
            else
                return Encoding.Default;
        }

        /// <summary>
        /// Maps one header name to the matching TPLU field. Names are case-sensitive, and a name
        /// with no case is ignored. Number fields use Int32.Parse or Double.Parse with the current
        /// culture. A blank or malformed value throws to the caller, so the field keeps its prior
        /// value. For example, header "price" with "12.50" sets price to 12.5.
        /// </summary>
        static void ParsePara(TPLU tplu, string head_arg, string str) 
        {
            switch(head_arg)
            {
            case "lfCode":
                tplu.lfCode = Int32.Parse(str);
                break;
            case "code":
                tplu.code = str;
                break;
            case "barcode":
                tplu.barcode = str;
                break;
            case "dept":
                tplu.dept = Int32.Parse(str);
                break;
            case "group":
                tplu.group = Int32.Parse(str);
                break;
            case "name1":
                tplu.name1 = str;
                break;
            case "name2":
                tplu.name2 = str;
                break;
            case "price":
                tplu.price = Double.Parse(str);
                break;
            case "orgprice":
                tplu.orgprice = Double.Parse(str);
                break;
            case "pricetype":
                tplu.pricetype = Int32.Parse(str);
                break;
            case "barcode1":
                tplu.barcode1 = Int32.Parse(str);
                break;
            case "barcode2":
                tplu.barcode2 = Int32.Parse(str);
                break;
            case "packagedate":
                tplu.packagedate = Int32.Parse(str);
                break;
            case "vailddate":
                tplu.vailddate = Int32.Parse(str);
                break;
            case "saledate":
                tplu.saledate = Int32.Parse(str);
                break;
            case "label1":
                tplu.label1 = Int32.Parse(str);
                break;
            case "label2":
                tplu.label2 = Int32.Parse(str);
                break;
            case "unitweight":
                tplu.unitweight = Int32.Parse(str);
                break;
            case "Overprice":
                tplu.Overprice = Int32.Parse(str);
                break;
            case "Ingredients":
                tplu.Ingredients = Int32.Parse(str);
                break;
            case "OtherMsg":
                tplu.OtherMsg = Int32.Parse(str);
                break;
            case "Tracemsg":
                tplu.Tracemsg = Int32.Parse(str);
                break;
            case "Discount":   
                tplu.Discount = Int32.Parse(str);
                break;
            case "tareweight":
                tplu.tareweight = Double.Parse(str);
                break; 
            case "icetbl":
                tplu.icetbl = Double.Parse(str);
                break;
            case "tax1":
                tplu.tax1 = Int32.Parse(str);
                break;
            case "tax2":
                tplu.tax2 = Int32.Parse(str);
                break;
            case "tax3":
                tplu.tax3 = Int32.Parse(str);
                break;
            case "tax4":
                tplu.tax4 = Int32.Parse(str);
                break;
            case "limtMaxPrice":
                tplu.limtMaxPrice = Double.Parse(str);
                break;
            case "OverDiscountCheck":
                tplu.OverDiscountCheck = Int32.Parse(str);
                break;
            case "FixWeight":
                tplu.FixWeight = Double.Parse(str);
                break;
            case "tareidx":
                tplu.tareidx = Int32.Parse(str);
                break;
            case "tarechk":
                tplu.tarechk = Int32.Parse(str);
                break;
            case "FixPrice":
                tplu.FixPrice = Double.Parse(str);
                break;
                
            }
        }

        /// <summary>
        /// The first line must be the tab-separated header, and its names decide which field each
        /// column fills. The isClear argument is not read here; Main uses it after this returns.
        /// </summary>
        static void ParseFileAndWrite(TPLU tplu, string file, bool isClear) {
            int i = 0;
            String[] headline;
           
            StreamReader sr = new StreamReader(file, GetFileEncodeType(file));
            String head_line = sr.ReadLine();
            headline = head_line.Split('\t');

            // Clear empties the record list before the first Add, so the list holds only the
            // records from this file.
            tplu.Clear();
            
            //逐行读取  
            String input;  
            while ((input = sr.ReadLine()) != null)  
            {  
                // Only spaces are trimmed: a leading tab marks an empty first column. A line whose
                // "#" follows leading spaces is a comment too, and a blank line is no record.
                input = input.Trim(' ');
                if(input.StartsWith("#") || input.Length == 0)
                    continue;

                String[] split_line = input.Split('\t');
                // The column index restarts for each line, so column n always pairs with header
                // name n.
                i = 0;
              
                // A new PLU record is added for every data line before any field is parsed.
                tplu.Add();
               
                foreach (string str in split_line) 
                {
                    try
                    {
                        // A cell that fails to parse still advances i, which keeps later columns
                        // aligned. A line with more cells than the header hits an index error on
                        // headline[i], and that cell is skipped. With header "code\tprice" and
                        // line "A1\tabc\tx", code becomes "A1", price is left unset and "x" is
                        // ignored.
                        ParsePara(tplu, headline[i].Trim(), str.Trim());
                        i++;
                    }
                    catch
                    { i++; }
                }
            }
            sr.Close();  
        }

        static void Main(string[] args)
        {          
            string host = null;
            string filename = null;
            bool isClear = true;
                       
            TPLU tplu = new TPLU();
            // dev and tplu are the same object, so SetDevice sets the connection that tplu.Write
            // and tplu.UpDate later use.
            TInterfaceBase dev = (TInterfaceBase)tplu;
     
             // At least four arguments are needed, which means two flag-value pairs: host and
             // file. The -m flag is optional.
             if (args.Length < 4) 
             {
                Console.WriteLine("usage:\n\t-h -host:IP address\n\t-f -file:PLU file path\n\t-m:update or clear;update:增量下载,clear:删除原数据后再下载\n");
                Environment.Exit(-1);

             }

            // A flag takes the next argument as its value by pre-incrementing i, so the value is
            // not read again as a flag. Only the exact value "update" turns clearing off, and any
            // other -m value keeps the default.
            for (int i = 0; i < args.Length; i++)
            {
                if ((args[i].Equals("-h") || args[i].Equals("-H") || args[i].Equals("-host")) && (args.Length > i + 1))
                { host = args[++i]; }
                if ((args[i].Equals("-f") || args[i].Equals("-F") || args[i].Equals("-file")) && (args.Length > i + 1))
                { filename = args[++i]; }
                if ((args[i].Equals("-m") || args[i].Equals("-M")) && (args.Length > i + 1))
                { if (args[++i].Equals("update")) isClear = false; }
            }

            if (host == null) 
            {
                Console.WriteLine("请输入正确的IP地址");
                Environment.Exit(-1);
            }
            if (filename == null) 
            {
                Console.WriteLine("输入正确的PLU文件路径");
                Environment.Exit(-1);
            }

            Console.WriteLine("IP:" + host + "  file:"+filename+"  clear:" + isClear.ToString());
            // The connection is configured before any parsing, but nothing is sent until Write or
            // UpDate runs.
            SetDevice(dev, host);

            try 
            {
                // Failures in reading or decoding the file, such as a missing file, end the run
                // with exit code -1 before anything is sent.
                ParseFileAndWrite(tplu, filename, isClear);
            }
            catch(Exception get_exception) 
            {               
                Console.WriteLine(get_exception.Message);
                Environment.Exit(-1);
            }

            bool ret;
            // In clear mode Write is called and in update mode UpDate, which the usage text
            // describes as an incremental download. Either result maps to exit code 0 on success
            // and -1 on failure.
            if(isClear)
                ret = tplu.Write();
            else
                ret = tplu.UpDate();
          
            if (ret)
            {
                Console.WriteLine("Success");
                Environment.Exit(0);
            }           
            else
            {
                Console.WriteLine("Fail");
                Environment.Exit(-1);
            }
        }
    }
}
