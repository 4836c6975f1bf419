using System;
using System.Text.RegularExpressions;
using System.Windows.Forms;

[assembly: System.Runtime.CompilerServices.InternalsVisibleTo("ServiceTools.Tests")]

namespace PELMEVEL.Healthcare.Solrato.ServiceTools.ThermAirCalib
{
    internal static class Program
    {
        /// <summary>
        /// Starts the calibration window on the instrument port given as COMn: (COM1: when none is given).
        /// </summary>
        [STAThread]
        private static void Main(string[] args)
        {
            short comPort = 1;
            foreach (var arg in args)
            {
                var match = Regex.Match(arg, @"^COM(\d+):?$", RegexOptions.IgnoreCase);
                if (match.Success)
                    comPort = short.Parse(match.Groups[1].Value);
            }
            Application.EnableVisualStyles();
            Application.Run(new MainForm(comPort));
        }
    }
}
