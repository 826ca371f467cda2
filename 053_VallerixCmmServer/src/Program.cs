/*
 * Entry point that sets up WinForms visual styles and text rendering, then passes the command-line
 * arguments to ExeCOMServer to run the application.
 */
using System;
using System.Windows.Forms;
using System.Windows;

namespace Vallerix.Cmm.Server
{
    internal struct POINT
    {
        public int X;
        public int Y;

        public POINT(int x, int y)
        {
            this.X = x;
            this.Y = y;
        }
    }

    internal static class Program
    {
        /// <summary>
        /// Windows Forms and COM need the main thread in a single-threaded apartment.
        /// </summary>
        [STAThread]
        static void Main(string[] args)
        {
            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);

            ExeCOMServer.Instance.Run(args);
        }
    }
}
