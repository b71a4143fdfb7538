using System;
using System.Windows.Forms;

namespace STATUS
{
    static class Program
    {
        /// <summary>STATUS.exe [data.csv]: the main window, with the data file loaded when one is given.</summary>
        [STAThread]
        static void Main(string[] args)
        {
            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);
            Application.Run(new MainForm(args.Length > 0 ? args[0] : null));
        }
    }
}
