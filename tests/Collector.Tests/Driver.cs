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
    /// ClientDataDir for the test run; the former value is put back when the run ends.
    /// </summary>
    internal static class Agent
    {
        public const string Key = @"HKEY_LOCAL_MACHINE\SOFTWARE\TalviVel\InfoStage\Agent";
        public const string Email = "ops.admin@example.com";
        public static readonly string VvcHash = new string('A', 64);
        public static readonly string CfgHash = new string('b', 309);
        public static readonly string Dir = Create();

        private static string Create()
        {
            string dir = Temp();
            Write(dir, "Global.VVC", "[Global]");
            Write(dir, "Daily.VVC", "Notify = " + Email + "\nEnc_Password = " + VvcHash);
            Write(dir, "Daily.CFG", "\"Password$\": \"" + CfgHash + "\"");
            Write(dir, "Daily/Daily.XLOG", "Daily task log");
            Write(dir, "Weekly.VVC", "Weekly");
            Write(dir, "Weekly/Weekly.XLOG", "Weekly task log");
            Write(dir, "BUAgent.XLOG", "service log");
            Write(dir, "Schedule.ran", "ran");
            object former = Registry.GetValue(Key, "ClientDataDir", null);
            Registry.SetValue(Key, "ClientDataDir", dir);
            AppDomain.CurrentDomain.DomainUnload += (s, e) => Registry.SetValue(Key, "ClientDataDir", former ?? string.Empty);
            return dir;
        }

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
    }

    /// <summary>
    /// Runs the main window as Program does and drives it from two timers: one answers each
    /// message box with OK, noting its text, the other runs the steps, each until it returns
    /// true. Once the steps are done, or after 60 seconds, the open windows are closed.
    /// </summary>
    internal static class Driver
    {
        public static readonly List<string> Messages = new List<string>();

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
        /// new zip folder (cancelling it at once when asked) and returns the zip's entries by
        /// their path inside the collection folder.
        /// </summary>
        public static Dictionary<string, string> Collect(string[] jobs, string[] options, string customFolder = null, bool cancel = false)
        {
            string zipFolder = Agent.Temp();
            var window = new TalviVelAgentForensicsCollector();
            Run(window, PickJobs(window, new List<string>(), "btnOK", jobs).Concat(new Func<bool>[]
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

            string zipPath = Directory.GetFiles(zipFolder, "*.zip").Single();
            Assert.Equal(new[] { zipPath }, Directory.GetFileSystemEntries(zipFolder));
            Assert.Matches(@"^VELDANIA-T1-.+-\d{4}(-\d\d){5}-\d{3}\.zip$", Path.GetFileName(zipPath));
            using (ZipFile zip = ZipFile.Read(zipPath))
            {
                return zip.Entries.Where(e => !e.IsDirectory).ToDictionary(
                    e => e.FileName.Substring(e.FileName.IndexOf('/') + 1),
                    e => new StreamReader(e.OpenReader()).ReadToEnd());
            }
        }
    }
}
