/*
 * End-to-end tests that open the collector's main window through Driver, which runs the form on a
 * message loop and feeds it steps, then check the zip it writes, the log inside it and the message
 * boxes noted along the way. Most tests depend on Agent's static setup, a temporary agent folder
 * plus SQL Server registry entries made once per app domain, which the constructor forces before
 * any window exists. One test starts the program as its own process. Another runs in a fresh app
 * domain so that a new GlobalCache sees registry values written just before. A third swaps a
 * private static field by reflection and puts it back in a finally block.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text.RegularExpressions;
using System.Threading;
using System.Windows.Forms;
using Microsoft.Win32;
using TalviVel.CustomerAdvocacy.AgentForensicsCollector;
using VELDANIA;
using Xunit;

namespace Collector.Tests
{
    public class CollectorTests
    {
        /// <summary>
        /// Reading Agent.Dir runs Agent's static initializer, so the agent folder and registry
        /// values exist before a test creates a window that reads them.
        /// </summary>
        public CollectorTests()
        {
            Assert.NotNull(Agent.Dir);
        }

        [Fact]
        public void Started_Alone_The_Program_Writes_Its_Libraries_Beside_Itself_And_Opens()
        {
            // Copies the program's assembly into an empty folder under the exe name, so any of the
            // three DLLs found there later can only have come from the program.
            string dir = Driver.Temp();
            File.Copy(typeof(TalviVelAgentForensicsCollector).Assembly.Location, Path.Combine(dir, "VELDANIA.exe"));
            // Under Mono the exe is started through the mono launcher, and the working directory
            // lets the relative name resolve. Elsewhere the exe is started directly.
            var start = Type.GetType("Mono.Runtime") == null ? new ProcessStartInfo(Path.Combine(dir, "VELDANIA.exe")) : new ProcessStartInfo("mono", "VELDANIA.exe");
            start.WorkingDirectory = dir;
            start.UseShellExecute = false;
            string[] libraries = { "NLog", "DotNetZip", "Renci.SshNet" };
            using (var program = Process.Start(start))
            {
                try
                {
                    // Polls every 100 ms for at most 600 rounds, about 60 seconds, and stops early
                    // if the process exits or all three DLLs exist.
                    for (int i = 0; i < 600 && !program.HasExited && !libraries.All(l => File.Exists(Path.Combine(dir, l + ".dll"))); i++)
                    {
                        Thread.Sleep(100);
                    }
                    // Still running once they are written: its window is open.
                    Thread.Sleep(3000);
                    // A process that exited during the wait fails here, whether it quit before
                    // writing the libraries or after.
                    Assert.False(program.HasExited);
                    foreach (string library in libraries)
                    {
                        // Each written DLL must match, byte for byte, the file the test process
                        // itself loads under the same assembly name.
                        Assert.Equal(File.ReadAllBytes(Assembly.Load(library).Location), File.ReadAllBytes(Path.Combine(dir, library + ".dll")));
                    }
                }
                finally
                {
                    // Kills the program whether the asserts passed or not, so its window does not
                    // outlive the test.
                    if (!program.HasExited)
                    {
                        program.Kill();
                    }
                }
            }
        }

        [Fact]
        public void Select_Jobs_Offers_The_Agent_Jobs_Keeps_Picks_Ticked_And_Cancel_Picks_None()
        {
            var window = new TalviVelAgentForensicsCollector();
            var offered = new List<string>();
            var counts = new List<string>();
            // Reads the label once and returns true, so the driver moves past it after a single
            // tick.
            Func<bool> count = () => { counts.Add(Driver.Find<Label>(window, "lblJobs").Text); return true; };
            // Two Select Jobs rounds run on one window: the first ticks Daily and confirms, the
            // second ticks nothing and cancels, and the job count is read after each.
            Driver.Run(window, Driver.PickJobs(window, offered, "btnOK", "Daily").Concat(new[] { count })
                .Concat(Driver.PickJobs(window, offered, "btnCancel")).Concat(new[] { count }).ToArray());
            // Global.VVC is no job.
            Assert.Equal(new[] { "Daily", "Weekly", "Daily+", "Weekly" }, offered);
            // Cancel leaves no job selected rather than keeping Daily, so the count falls from 1
            // to 0.
            Assert.Equal(new[] { "1 job(s) selected", "0 job(s) selected" }, counts);
        }

        [Fact]
        public void A_Picked_Job_Is_Collected_Scrubbed_Logged_And_Zipped()
        {
            // A custom folder with one file, expected back under Custom/ plus the folder's own
            // name.
            string custom = Driver.Temp();
            Driver.Write(custom, "notes.txt", "custom notes");
            var entries = Driver.Collect(new[] { "Daily" }, new[] { "cbCFG", "cbVVC", "cbTaskLog", "cbAgentServiceLog", "cbScheduleRan" }, custom);

            // Exactly one entry ends in .log, the collection log; every other entry is a collected
            // file.
            string log = entries.Single(e => e.Key.EndsWith(".log")).Value;
            // Only Daily's files appear. Daily.CFG and Daily.VVC sit at the agent root but are
            // stored under the job's folder beside its task log. Weekly's files and Global.VVC are
            // left out.
            Assert.Equal(new[] { "Agent/BUAgent.XLOG", "Agent/Daily/Daily.CFG", "Agent/Daily/Daily.VVC", "Agent/Daily/Daily.XLOG", "Agent/Schedule.ran", "Custom/" + Path.GetFileName(custom) + "/notes.txt" },
                entries.Keys.Where(k => !k.EndsWith(".log")).OrderBy(k => k, StringComparer.Ordinal));
            // The key and its quotes stay, and only the 309-character hash is replaced.
            Assert.Equal("\"Password$\": \"This string was removed by VELDANIA\"", entries["Agent/Daily/Daily.CFG"].Trim());
            // Carriage returns are dropped before comparing, so the check holds whichever line
            // endings the scrubbers write.
            Assert.Equal("Notify = \"This email address was removed by VELDANIA\"\nEnc_Password = This password was removed by VELDANIA\"", entries["Agent/Daily/Daily.VVC"].Trim().Replace("\r", ""));
            // The log names the job at four spaces of indent and its items, including the custom
            // folder path, at eight.
            Assert.Contains("    Daily", log);
            Assert.Contains("        CFG Files", log);
            Assert.Contains("        " + custom, log);
            Assert.Contains("'Job Daily files' collected successfully", log);
            Assert.Contains("Forensics collection completed!", log);
            // The single message box names the same zip that Collect found in the zip folder.
            Assert.Equal("Forensics collected to " + Driver.LastZip, Driver.Messages.Single());
            // The name is the fixed prefix, the ticket T1, the host name, a four-digit year, five
            // two-digit parts and three millisecond digits.
            Assert.Matches(@"^VELDANIA-T1-.+-\d{4}(-\d\d){5}-\d{3}\.zip$", Path.GetFileName(Driver.LastZip));
        }

        [Fact]
        public void The_Entire_Agent_Folder_Is_Collected()
        {
            // No jobs are picked, and the entire-folder option is ticked together with cbCFG.
            var entries = Driver.Collect(new string[0], new[] { "cbEntireAgentFolder", "cbCFG" });
            // Weekly's files arrive though no job was picked, because the whole folder is copied
            // with its layout.
            Assert.Equal("Weekly task log", entries["Agent/Weekly/Weekly.XLOG"].Trim());
            // Global.VVC, which a job collection leaves out, is included here.
            Assert.Contains("Agent/Global.VVC", entries.Keys);
            // Files copied as part of the whole folder are still scrubbed, so the CFG hash is
            // gone.
            Assert.DoesNotContain(Agent.CfgHash, entries["Agent/Daily.CFG"]);
            // With the entire folder ticked, the log has no CFG Files item even though cbCFG was
            // ticked.
            Assert.DoesNotContain("CFG Files", entries.Single(e => e.Key.EndsWith(".log")).Value);
        }

        [Fact]
        public void A_Cancelled_Collection_Logs_The_Cancel_And_Still_Zips()
        {
            // Cancel is pressed in the same step as Start, before the collection can finish.
            var entries = Driver.Collect(new[] { "Daily" }, new[] { "cbEntireAgentFolder" }, cancel: true);
            Assert.Contains("Forensics collection has been cancelled.", entries.Single(e => e.Key.EndsWith(".log")).Value);
            // The only message box reports the stop instead of a zip path, yet Collect still found
            // exactly one zip.
            Assert.StartsWith("The collection was stopped", Driver.Messages.Single());
        }

        [Fact]
        public void Sql_Error_Logs_Of_Registered_Instances_Are_Collected()
        {
            // Agent registered a -E error log path for MSSQL15.VELDANIA. Both ERRORLOG and
            // ERRORLOG.1 from that folder are collected under the instance id.
            var entries = Driver.Collect(new string[0], new[] { "cbSqlErrorLog" });
            Assert.Equal("SQL Server is starting", entries["Plugins/SQL/MSSQL15.VELDANIA/ERRORLOG"]);
            Assert.Equal("SQL Server was stopped", entries["Plugins/SQL/MSSQL15.VELDANIA/ERRORLOG.1"]);
        }

        [Fact]
        public void A_Hyper_V_Host_Has_No_Jobs_Takes_The_Short_Folder_Name_And_Collects_Its_Folder()
        {
            string hostDir = Driver.Temp();
            Driver.Write(hostDir, "HyperVAgent.XLOG", "host log");
            // Registers the host folder as the Hyper-V Agent Host install directory.
            using (RegistryKey key = Registry.LocalMachine.CreateSubKey(@"SOFTWARE\TalviVel\InfoStage\Hyper-V Agent Host"))
                key.SetValue("InstallDir", hostDir);
            // A new domain has a new GlobalCache, which finds the Hyper-V host.
            AppDomain domain = AppDomain.CreateDomain("Hyper-V host", null, AppDomain.CurrentDomain.SetupInformation);
            try
            {
                // The collection runs inside the new domain, which reuses the current setup
                // information.
                domain.DoCallBack(CollectOnHyperVHost);
            }
            finally
            {
                AppDomain.Unload(domain);
                // The host key is removed after the domain is gone, so GlobalCache instances built
                // later do not find a Hyper-V host.
                Registry.LocalMachine.DeleteSubKeyTree(@"SOFTWARE\TalviVel\InfoStage\Hyper-V Agent Host");
            }
        }

        private static void CollectOnHyperVHost()
        {
            // On a host the freshly built cache holds null rather than an empty job list.
            Assert.Null(GlobalCache.Instance.AllJobs);
            var entries = Driver.Collect(new string[0], new[] { "cbHyperVhost" });
            Assert.Equal("host log", entries["Plugins/HyperVHost/HyperVAgent.XLOG"].Trim());
            // The name has only the first DNS label of the host followed by five two-digit parts,
            // without the four-digit year or millisecond digits of an agent zip.
            Assert.Matches(@"^VELDANIA-T1-" + Regex.Escape(EnvHelper.getHostName().Split('.')[0]) + @"(-\d\d){5}\.zip$", Path.GetFileName(Driver.LastZip));
        }

        [Fact]
        public void The_Zip_Arrives_On_The_Upload_Server()
        {
            // The upload runs after the zip is written, so the local zip stays in the zip folder
            // for the comparison.
            Driver.Collect(new[] { "Weekly" }, new[] { "cbVVC", "cbUpload" });
            Assert.EndsWith("The zip was uploaded to TalviVel.", Driver.Messages.Single());
            // The stand-in's account sees /srv/forensics-upload as its root.
            Assert.Equal(File.ReadAllBytes(Driver.LastZip), File.ReadAllBytes("/srv/forensics-upload/TalviVelVELDANIA/" + Path.GetFileName(Driver.LastZip)));

            // A server that shows another host key gets nothing.
            FieldInfo hostKey = typeof(FtpHelper).GetField("ftpServerHostKey", BindingFlags.NonPublic | BindingFlags.Static);
            // Saves the pinned key so the finally block can restore it for any later upload in
            // this process.
            object pinned = hostKey.GetValue(null);
            // A new GUID name ensures no earlier upload left a file with this name on the server.
            string other = Driver.Write(Driver.Temp(), Guid.NewGuid() + ".zip", "zip");
            // A value in the same SHA256: form that differs from the key the server presents, so
            // the host key check has to refuse the connection.
            hostKey.SetValue(null, "SHA256:" + new string('A', 43));
            try
            {
                // Any exception type passes; the test only requires that the upload fails.
                Assert.ThrowsAny<Exception>(() => FtpHelper.uploadToTalviVel(other));
            }
            finally
            {
                hostKey.SetValue(null, pinned);
            }
            // The refused upload must not have left the file on the server.
            Assert.False(File.Exists("/srv/forensics-upload/TalviVelVELDANIA/" + Path.GetFileName(other)));
        }
    }
}
