/*
 * Starts the application only when given exactly one existing .mcfunction file, showing a message
 * box and exiting otherwise. It loads the command structure before opening the main form on that
 * file.
 */
using MAP.Properties;
using System;
using System.IO;
using System.Windows.Forms;

namespace MAP
{
    internal static class Program
    {
        /// <summary>
        /// The main entry point for the application.
        /// </summary>
        [STAThread]
        static void Main(string[] arguments)
        {
            if (arguments.Length == 0)
            {
                MessageBox.Show("No arguments provided. Only 1 argument, a .mcfunction file is accepted.", "M.A.P. Error");
                return;
            }
            if (arguments.Length > 1)
            {
                MessageBox.Show("Too many arguments provided. Only 1 argument, a .mcfunction file is accepted.", "M.A.P. Error");
                return;
            }
            string filePath = arguments[0];
            // The extension comparison is case-sensitive, so "load.MCFUNCTION" is refused.
            if (!System.IO.File.Exists(filePath) || !Path.GetExtension(filePath).Equals(".mcfunction"))
            {
                MessageBox.Show("Tried to open M.A.P. with a file that is not a .mcfuntion file.", "M.A.P. Error");
                return;
            }
            // Init is called only after all argument checks pass, so a rejected file never loads
            // the command data.
            CommandStructure.Init();
            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);
            Application.Run(new Form1(filePath));
        }
    }
}
