using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Ionic.Zip;
using Microsoft.Win32;
using TalviVel.CustomerAdvocacy.AgentForensicsCollector.Data_Objects;
using TalviVel.CustomerAdvocacy.AgentForensicsCollector.Dialogs;
using VELDANIA;
using Xunit;

namespace Collector.Tests
{
    /// <summary>
    /// A temporary agent folder with the jobs Daily and Weekly, registered as the agent's
    /// ClientDataDir for the test run, and two SQL Server instances; the former registry values
    /// are put back when the run ends.
    /// </summary>
    internal static class Agent
    {
        public const string Key = @"HKEY_LOCAL_MACHINE\SOFTWARE\TalviVel\InfoStage\Agent";
        public const string Email = "ops.admin@example.com";
        public static readonly string VvcHash = new string('A', 64);
        public static readonly string CfgHash = new string('b', 309);
        public const string SqlKey = @"HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Microsoft SQL Server\";
        public static string SqlErrorLog;
        public static readonly string Dir = Create();

        private static string Create()
        {
            string dir = Driver.Temp();
            Driver.Write(dir, "Global.VVC", "[Global]");
            Driver.Write(dir, "Daily.VVC", "Notify = " + Email + "\nEnc_Password = " + VvcHash);
            Driver.Write(dir, "Daily.CFG", "\"Password$\": \"" + CfgHash + "\"");
            Driver.Write(dir, "Daily/Daily.XLOG", "Daily task log");
            Driver.Write(dir, "Weekly.VVC", "Weekly");
            Driver.Write(dir, "Weekly/Weekly.XLOG", "Weekly task log");
            Driver.Write(dir, "BUAgent.XLOG", "service log");
            Driver.Write(dir, "Schedule.ran", "ran");
            // Two SQL Server instances, one of them with an error log.
            SqlErrorLog = Driver.Write(Driver.Temp(), "ERRORLOG", "SQL Server is starting");
            Driver.Write(Path.GetDirectoryName(SqlErrorLog), "ERRORLOG.1", "SQL Server was stopped");
            Registry.SetValue(SqlKey + @"Instance Names\SQL", "VELDANIA", "MSSQL15.VELDANIA");
            Registry.SetValue(SqlKey + @"Instance Names\SQL", "VELDANIANOLOG", "MSSQL15.VELDANIANOLOG");
            Registry.SetValue(SqlKey + @"MSSQL15.VELDANIA\MSSQLServer\Parameters", "SQLArg0", "-dmaster.mdf");
            Registry.SetValue(SqlKey + @"MSSQL15.VELDANIA\MSSQLServer\Parameters", "SQLArg1", "-E" + SqlErrorLog);
            Registry.SetValue(SqlKey + @"MSSQL15.VELDANIANOLOG\MSSQLServer\Parameters", "SQLArg0", "-dmaster.mdf");
            object former = Registry.GetValue(Key, "ClientDataDir", null);
            Registry.SetValue(Key, "ClientDataDir", dir);
            AppDomain.CurrentDomain.DomainUnload += (s, e) =>
            {
                Registry.SetValue(Key, "ClientDataDir", former ?? string.Empty);
                using (RegistryKey sql = Registry.LocalMachine.OpenSubKey(@"SOFTWARE\Microsoft\Microsoft SQL Server", true))
                {
                    sql.OpenSubKey(@"Instance Names\SQL", true).DeleteValue("VELDANIA");
                    sql.OpenSubKey(@"Instance Names\SQL", true).DeleteValue("VELDANIANOLOG");
                    sql.DeleteSubKeyTree("MSSQL15.VELDANIA");
                    sql.DeleteSubKeyTree("MSSQL15.VELDANIANOLOG");
                }
            };
            return dir;
        }
    }

    /// <summary>
    /// Runs the main window as Program does and drives it from two timers: one answers each
    /// message box with OK, noting its text, the other runs the steps, each until it returns
    /// true. Once the steps are done, or after 60 seconds, the open windows are closed.
    /// </summary>
    internal static class Driver
    {
        public static readonly List<string> Messages = new List<string>();
        public static string LastZip;

        public static string Temp()
        {
            string dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            return dir;
        }

        public static string Write(string dir, string name, string text)
        {
            string file = Path.Combine(dir, name);
            Directory.CreateDirectory(Path.GetDirectoryName(file));
            File.WriteAllText(file, text);
            return file;
        }

        public static void Run(Form window, params Func<bool>[] steps)
        {
            int n = 0;
            bool busy = false;
            Exception failure = null;
            DateTime deadline = DateTime.Now.AddSeconds(60);
            Messages.Clear();
            var answers = new Timer { Interval = 50 };
            answers.Tick += (s, e) =>
            {
                Form box = Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.GetType().Name == "MessageBoxForm");
                if (box != null)
                {
                    Messages.Add((string)box.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(box));
                    box.Controls.OfType<Button>().First(b => b.Text == "OK").PerformClick();
                }
            };
            var stepper = new Timer { Interval = 50 };
            stepper.Tick += (s, e) =>
            {
                if (busy)
                    return;
                if (failure == null && n < steps.Length && DateTime.Now < deadline)
                {
                    busy = true;
                    try
                    {
                        if (steps[n]())
                            n++;
                    }
                    catch (Exception ex)
                    {
                        failure = ex;
                    }
                    busy = false;
                }
                else if (Application.OpenForms.Count > 0)
                {
                    // Mono's loop may not see the main window close while timers still run.
                    if (Application.OpenForms.Count == 1)
                    {
                        stepper.Stop();
                        answers.Stop();
                    }
                    Application.OpenForms[Application.OpenForms.Count - 1].Close();
                }
            };
            answers.Start();
            stepper.Start();
            Application.Run(window);
            answers.Dispose();
            stepper.Dispose();
            if (failure != null)
                throw new Exception("Step " + n + " failed", failure);
            Assert.Equal(steps.Length, n);
        }

        public static T Find<T>(Control parent, string name) where T : Control
        {
            return (T)parent.Controls.Find(name, true).Single();
        }

        /// <summary>
        /// Steps that open Select Jobs, note the jobs offered (ticked ones with a "+"), tick the
        /// named ones and press the given button.
        /// </summary>
        public static Func<bool>[] PickJobs(Form window, List<string> offered, string button, params string[] jobs)
        {
            return new Func<bool>[]
            {
                () => { window.BeginInvoke(new Action(() => Find<Button>(window, "btnSelectJobs").PerformClick())); return true; },
                () =>
                {
                    AgentDialog dialog = Application.OpenForms.OfType<AgentDialog>().FirstOrDefault();
                    if (dialog == null)
                        return false;
                    foreach (TreeNode node in Find<TreeView>(dialog, "JobsTreeView").Nodes[0].Nodes)
                    {
                        string name = ((Job)node.Tag).Name;
                        offered.Add(name + (node.Checked ? "+" : ""));
                        if (jobs.Contains(name))
                            node.Checked = true;
                    }
                    Find<Button>(dialog, button).PerformClick();
                    return true;
                }
            };
        }

        /// <summary>
        /// Picks the jobs, ticks the options, adds the custom folder, starts a collection into a
        /// new zip folder (cancelling it at once when asked), checks that the zip is all that is
        /// left there and returns its entries by their path inside the collection folder.
        /// </summary>
        public static Dictionary<string, string> Collect(string[] jobs, string[] options, string customFolder = null, bool cancel = false)
        {
            string zipFolder = Driver.Temp();
            var window = new TalviVelAgentForensicsCollector();
            Run(window, (jobs.Any() ? PickJobs(window, new List<string>(), "btnOK", jobs) : new Func<bool>[0]).Concat(new Func<bool>[]
            {
                () =>
                {
                    foreach (string option in options)
                        Find<CheckBox>(window, option).Checked = true;
                    if (customFolder != null)
                        Find<ListBox>(window, "lstCustomFolders").Items.Add(customFolder);
                    Find<TextBox>(window, "txtTicket").Text = "T1";
                    Find<TextBox>(window, "txtZipFolder").Text = zipFolder;
                    Find<Button>(window, "btnStart").PerformClick();
                    if (cancel)
                        Find<Button>(window, "btnCancel").PerformClick();
                    return true;
                },
                () => Messages.Any()
            }).ToArray());

            LastZip = Directory.GetFiles(zipFolder, "*.zip").Single();
            Assert.Equal(new[] { LastZip }, Directory.GetFileSystemEntries(zipFolder));
            using (ZipFile zip = ZipFile.Read(LastZip))
            {
                return zip.Entries.Where(e => !e.IsDirectory).ToDictionary(
                    e => e.FileName.Substring(e.FileName.IndexOf('/') + 1),
                    e => new StreamReader(e.OpenReader()).ReadToEnd());
            }
        }
    }
}
