/*
 * Starts the application with visual styles and default text rendering, then runs Form1's message
 * loop until that window closes.
 */
using System;
using System.Windows.Forms;

namespace FileTrans_Csharp
{
    static class Program
    {
        /// <summary>
        /// 해당 응용 프로그램의 주 진입점입니다.
        /// </summary>
        [STAThread]
        static void Main()
        {
            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);
            Application.Run(new Form1());
        }
    }
}
