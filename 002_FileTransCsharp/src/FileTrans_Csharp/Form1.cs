/*
 * Reads a list of scales from an ini file into a grid, then on a button click sends each scale the
 * records from its data file through a native transfer library and logs the outcome. The
 * constructor fills the grid and registers two callbacks with the library. The click handler
 * connects to each listed scale, turns each data line into a fixed layout, queues it, then starts
 * the send. The library reports state and results through the callbacks. These may arrive on
 * another thread and are re-run on the UI thread before they write to the log list box. nRowCount,
 * set while loading, bounds the rows the send loop visits.
 */
using System;
using System.IO;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using System.Text;
using Microsoft.Win32;

namespace FileTrans_Csharp
{
    public partial class Form1 : Form
    {
        /// <summary>
        /// Number of grid rows filled from the ini file. The send loop visits only rows 0 to
        /// nRowCount-1, so rows typed into the grid by hand are not sent.
        /// </summary>
        int nRowCount = 0;

        public Form1()
        {
            InitializeComponent();
            // The process's working directory at startup; both the ini file and every scale's data
            // file are resolved against it.
            sdir = System.Environment.CurrentDirectory; 
            string strFilePath = sdir + "\\Scale_CL3000.ini";
            try
            {
                using (var sr = new StreamReader(strFilePath))
                {
                    var line = sr.ReadLine();
                    while (line != null)
                    {
                        // Each scale uses three consecutive lines: one containing Scale_Ip=, then
                        // the port, then the data file name. Each value is everything after a
                        // fixed prefix length, 9 characters for the first line and 11 for the next
                        // two, so a 20-character port line yields its last 9 characters. The
                        // Version column is not filled here.
                        if (line.IndexOf("Scale_Ip=") >= 0)
                        {
                            dgScaleInfo.Rows.Add();
                            dgScaleInfo.Rows[nRowCount].Cells[0].Value = line.Substring(9, line.Length - 9);
                            line = sr.ReadLine();
                            dgScaleInfo.Rows[nRowCount].Cells[1].Value = line.Substring(11, line.Length - 11);
                            line = sr.ReadLine();
                            dgScaleInfo.Rows[nRowCount].Cells[2].Value = line.Substring(11, line.Length - 11);

                            nRowCount++;
                        }

                        line = sr.ReadLine();
                    }
                }
            }
            catch (Exception exc)
            {
                // Any read or parse failure stops loading and logs the message. This includes a
                // missing file, or a null line when a group is cut short. Rows already counted
                // stay usable, and a partial row is not counted.
                ListBoxResult.Items.Add(exc.Message);
            }

            //Event MakeCallBack
            InvokedRecvEvent = new DelegateRecvEvent(CallBackRecvEvent);
            // These wrap the same handlers in delegate types used for Control.Invoke, so a
            // callback arriving on another thread can be re-run on the UI thread.
            InvokedStateEvent = new DelegateStateEvent(CallBackStateEvent);

            SetCallBackFunction();           
            // CHINA is index 2 in the designer's item list. Since the combo box is disabled and
            // hidden, this choice sets the encoding GetEncodeFromCountry returns.
            cmbCountry.SelectedIndex = 2;   //Default China
        }


        /// <summary>
        /// Imports from the native library using the Cdecl convention. Each signature must match
        /// the library's export exactly, or arguments and the stack are misread.
        /// </summary>
        [DllImport("FileTrans.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern bool SetRecvEvent(deleRecvEvent callbackRecvEvent);

        [DllImport("FileTrans.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern bool SetStateEvent(deleStateEvent callbackStateEvent);


        [DllImport("FileTrans.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int ConnectionEx(string strIP, int nPort, int nScaleID, int nModel, string strVersion);

        [DllImport("FileTrans.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int Open(string strIP, int nPort, int nScaleID, int nModel, string strVersion);      

        [DllImport("FileTrans.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int AddScaleData(int nDataType, string strData);

        [DllImport("FileTrans.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int ClearAddData();

        [DllImport("FileTrans.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int StartSendData(int nDataType);


        /// <summary>
        /// Private delegate types for Control.Invoke. Their parameter lists mirror the public
        /// callback types below, so the same handler methods fit both.
        /// </summary>
        private delegate int DelegateRecvEvent(string sScaleIP, int nScaleID, int nResult, int nTransType, int nDataType, int nScaleModel, string sData);
        private delegate int DelegateStateEvent(string sScaleIP, int ScaleID, int nState, string sData);
        private DelegateRecvEvent InvokedRecvEvent;
        private DelegateStateEvent InvokedStateEvent;


        /// <summary>
        /// Callback signatures handed to the native library, which calls them with a scale's IP,
        /// ID, codes and a data string.
        /// </summary>
        public delegate int deleRecvEvent(string ScaleIP, int ScaleID, int Result, int TransType, int DataType, int ScaleModel, string Data);
        public delegate int deleStateEvent(string ScaleIP, int ScaleID, int nState, string Data);

        /// <summary>
        /// Held in fields so the delegates stay reachable while the form lives. The garbage
        /// collector does not track the function pointer the native library keeps.
        /// </summary>
        private deleRecvEvent deleRecvCallBack;
        private deleStateEvent deleStateCallBack;
        private string sdir;        

        /// <summary>
        /// Registers each callback only while its field is null, so calling this again before every
        /// send does not register it twice.
        /// </summary>
        void SetCallBackFunction()
        {
            if (deleRecvCallBack == null)
            {
                deleRecvCallBack = new deleRecvEvent(CallBackRecvEvent);
                SetRecvEvent(deleRecvCallBack);
            }

            if (deleStateCallBack == null)
            {
                deleStateCallBack = new deleStateEvent(CallBackStateEvent);
                SetStateEvent(deleStateCallBack);
            }
        }


        /// <summary>
        /// Handles result reports. Called off the UI thread, it blocks in Invoke until the UI
        /// thread has run this same method, then returns that value. Only transfer type 3 is acted
        /// on; other types return 0.
        /// </summary>
        int CallBackRecvEvent(string sScaleIP, int nScaleID, int nResult, int nTransType, int nDataType, int nScaleModel, string sData)
        {
            int nReturn = 0;

            if (this.InvokeRequired)
            {
                nReturn = (int)this.Invoke(InvokedRecvEvent, sScaleIP, nScaleID, nResult, nTransType, nDataType, nScaleModel, sData);
                return nReturn;
            }

            switch (nTransType)
            {
                case 2:         //Upload
                    break;
                case 3:         //Download
                    DownloadProcess(sScaleIP, nScaleID, nResult, nDataType, nScaleModel, sData);                    
                    break;
                case 4:         //Deleted Data
                    break;
                case 5:         //CustomData
                    break;

            }

            return nReturn;
        }

        /// <summary>
        /// Turns state codes into log lines. Code 54 and any unlisted code are ignored, and 0 is
        /// returned in every case.
        /// </summary>
        int CallBackStateEvent(string sScaleIP, int ScaleID, int nState, string sData)
        {
            int nReturn = 0;
            string strState = "State: ";

            // As in CallBackRecvEvent, a call from the library's thread is run again on the UI
            // thread, which alone may touch the log.
            if (this.InvokeRequired)
            {
                nReturn = (int)this.Invoke(InvokedStateEvent, sScaleIP, ScaleID, nState, sData);
                return nReturn;
            }

            switch (nState)
            {
                case 1:                     //NTS_CONN
                    strState = strState + "Connected    IP:" + sScaleIP;
                    ListBoxResult.Items.Add(strState);
                    break;
                case 52:      //NTS_CONN_ERROR
                    strState = strState + "Connection error    IP:" + sScaleIP;
                    ListBoxResult.Items.Add(strState);
                    break;
                case 55:   //NTS_CONN_TIMEOVER
                    strState = strState + "Receive Time Over    IP:" + sScaleIP;
                    ListBoxResult.Items.Add(strState);
                    break;
                case 53:  //NTS_CONN_FULLRETRY
                    strState = strState + "Retry Count Over    IP:" + sScaleIP;
                    ListBoxResult.Items.Add(strState);
                    break;
                case 60:       //NTS_SEND_FAIL
                    strState = strState + "Send Fail    IP:" + sScaleIP;
                    ListBoxResult.Items.Add(strState);
                    break;
                case 54:      //NTD_STATE_RECV
                    break;
                default:
                    break;
            }

            return nReturn;
        }

        /// <summary>
        /// Handles results for data type 9, the type btnSendPLU_Click queues and starts. Result 1
        /// logs completion and result 2 logs a failure for that IP; other results and data types
        /// are ignored.
        /// </summary>
        int DownloadProcess(string sScaleIP, int nScaleID, int nResult, int nDataType, int nScaleModel, string sData)
        {
            int nReturn = 0;
            string strState = "";
            string strReturn = "";

            switch (nDataType)
            {
                case 9:
                    switch (nResult)
                    {
                        case 1:
                            strState = "Send PLU";
                            strReturn = strState + "- IP:" + sScaleIP + "  Completed";
                            ListBoxResult.Items.Add(strReturn);
                            break;
                        case 2:
                            FailProcess(sScaleIP, nScaleID);
                            break;
                    }

                    break;

            }

            return nReturn;
        }

        /// <summary>
        /// Writes one failure line naming the scale's IP to the log and returns 0.
        /// </summary>
        int FailProcess(string sIP, int nID)
        {
            int nReturn = 0;
            string strReturn = "";

            strReturn = "Fail  IP:" + sIP;
            ListBoxResult.Items.Add(strReturn);
            
            return nReturn;
        }

        /// <summary>
        /// Fields are joined without separators. The counter i is 1-based, so i == 2 is
        /// arrSplitData[1], a number zero-padded to six digits, and fields from the 44th onward
        /// are padded to 54 bytes each.
        /// </summary>
        private string MakePLUSampleData_V02(string str)
        {
            string sReturnData = "";
            string[] arrSplitData = null;

            int i = 1;
            // Input is one comma-separated data line with no quoting, so a comma inside a value
            // shifts every later field.
            arrSplitData = str.Split(',');
            foreach (string str_temp in arrSplitData)
            {
                if (i == 2)
                {
                    // For example, a second field of 42 becomes 000042. A value of seven or more
                    // digits is written in full, and a non-numeric value throws out through the
                    // click handler.
                    sReturnData += String.Format("{0:000000}", Convert.ToInt32(arrSplitData[1]));
                }
                else if (i >= 44)
                {
                    // Padding counts bytes in the encoding from GetEncodeFromCountry, not
                    // characters, so each such field fills 54 bytes once encoded.
                    sReturnData += GetEncodingBlankString(str_temp, 54);
                }
                else
                {
                    sReturnData += str_temp;
                }

                i++;
            }

            return sReturnData;
        }

        /// <summary>
        /// Appends one space per missing byte: with nCount 54, a value that encodes to 10 bytes
        /// gets 44 spaces. A value already at or over nCount bytes is returned unchanged, not cut.
        /// </summary>
        private string GetEncodingBlankString(string strData, int nCount)
        {
            string strResult = "";
            System.Text.Encoding encoding = GetEncodeFromCountry();

            byte[] buf = encoding.GetBytes(strData);
            strResult += strData;
            for (int i = 0; i < (nCount - buf.Length); i++)
            {
                strResult += " ";
            }

            return strResult;
        }

        /// <summary>
        /// Maps the combo text to a code page, 949 for KOREA and 936 for CHINA. Any other text,
        /// including UN, falls back to ASCII.
        /// </summary>
        private System.Text.Encoding GetEncodeFromCountry()
        {
            int nCountry = 0;
            System.Text.Encoding encoding = System.Text.Encoding.ASCII;

            switch (cmbCountry.Text)
            {
                case "KOREA":
                    nCountry = 949;
                    break;
                case "CHINA":
                    nCountry = 936;
                    break;
            }

            if (nCountry == 0)
                encoding = System.Text.Encoding.ASCII;
            else
                encoding = System.Text.Encoding.GetEncoding(nCountry);

            return encoding;
        }

        /// <summary>
        /// Picks the encoding from the last comma-separated number in the selected row's Version
        /// cell: 1 gives code page 949, any other number gives ASCII. It throws if no row is
        /// selected or that cell is empty or not numeric.
        /// </summary>
        private System.Text.Encoding GetEncodeFromVersion()
        {
            int nCountry = 0;
            System.Text.Encoding encoding = System.Text.Encoding.ASCII;

            //check version option
            int nScaleIndex = dgScaleInfo.SelectedRows[0].Index;
            string sVersion = (string)dgScaleInfo.Rows[nScaleIndex].Cells[3].Value;
            string[] arrVersion = sVersion.Split(',');
            int nVersionCount = arrVersion.Length;
            int nVersionValue = Convert.ToInt32(arrVersion[nVersionCount - 1]);

            switch (nVersionValue)
            {
                case 1:     //Korea
                    nCountry = 949;
                    break;
            }

            if (nCountry == 0)
                encoding = System.Text.Encoding.ASCII;
            else
                encoding = System.Text.Encoding.GetEncoding(nCountry);

            return encoding;
        }     

        /// <summary>
        /// Connects with scale ID -1 and returns the library's result. A value below 1 is logged
        /// with the IP, but the caller goes on to queue and send for that row anyway.
        /// </summary>
        private int ConnectScale(string sIP, int nPort, int nModel, string sVersion)
        {
            int nScaleId = 0;
            string strReturn = "";

            nScaleId = ConnectionEx(sIP, nPort, -1, nModel, sVersion);

            if (nScaleId < 1)
            {
                strReturn = "连接  IP:" + sIP;
                ListBoxResult.Items.Add(strReturn);
            }

            return nScaleId;
        }

        /// <summary>
        /// Runs once per loaded row: connect, call ClearAddData, queue the file's lines as type 9
        /// records, then start the send. The data file's first line is a count shown in nudPluCount
        /// and is not sent. Outcomes arrive later through the callbacks.
        /// </summary>
        private void btnSendPLU_Click(object sender, EventArgs e)
        {
            int nScaleID = 0;
            string sendData = "";

            for (int i = 0; i < nRowCount; i++)
            {
                string sInIp = (string)dgScaleInfo.Rows[i].Cells[0].Value;
                int nInPort = Convert.ToInt32(dgScaleInfo.Rows[i].Cells[1].Value);
                string sFileName = (string)dgScaleInfo.Rows[i].Cells[2].Value;
                string sVersion = (string)dgScaleInfo.Rows[i].Cells[3].Value;

                // The model argument is the same constant for every row; the ini file does not
                // supply it.
                nScaleID = ConnectScale(sInIp, nInPort, 0x1450, sVersion); //Direct Send CL5200
                ClearAddData();

                // A missing data file throws out of this handler, so rows after it are not sent.
                sFileName = sdir + "\\" + sFileName;
                using (var sr = new StreamReader(sFileName))
                {
                    int nLineCount = 0;
                    var pluline = sr.ReadLine();

                    while (pluline != null)
                    {
                        nLineCount++;

                        if (nLineCount == 1)   //Count plu
                        {
                            // Convert.ToDecimal throws on a non-numeric first line. A count above
                            // the control's maximum of 100000 throws ArgumentOutOfRangeException.
                            nudPluCount.Value = Convert.ToDecimal(pluline);
                        }
                        else
                        {
                            sendData = MakePLUSampleData_V02(pluline);
                            AddScaleData(9, sendData);
                        }

                        pluline = sr.ReadLine();  //Next Line
                    }
                }

                SetCallBackFunction();
                // Uses the same data type 9 that DownloadProcess checks when the result comes
                // back.
                StartSendData(9);       //Send PLU
            }
        }

        private void btnClearState_Click(object sender, EventArgs e)
        {
            // Clears only the log; grid rows and nRowCount stay as loaded.
            ListBoxResult.Items.Clear();

        }
        
    }
}
