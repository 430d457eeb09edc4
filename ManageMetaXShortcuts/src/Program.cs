/*
 * Starts the program on an STA thread with visual styles and runs mainForm until it closes.
 */
using System;
using System.Windows.Forms;

namespace ManageMetaXShortcuts
{
    static class Program
    {
        [STAThread]
        static void Main()
        {
            Application.EnableVisualStyles();
            Application.Run(new mainForm());
        }
    }
}
