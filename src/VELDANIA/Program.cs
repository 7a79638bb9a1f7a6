/*
 * Writes the embedded NLog, DotNetZip and SSH.NET library files to the working directory when
 * absent, before any form code runs, then starts the collector window.
 */
using System;
using System.Windows.Forms;
using TalviVel.CustomerAdvocacy.AgentForensicsCollector;

namespace VELDANIA
{
    static class Program
    {
        /// <summary>
        /// The main entry point for the application.
        /// </summary>
        [STAThread]
        static void Main()
        {
            EnvHelper.ExtractNLog();
            EnvHelper.ExtractDotNetZip();
            EnvHelper.ExtractSshNet();
            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);
            Application.Run(new TalviVelAgentForensicsCollector());
        }
    }
}
