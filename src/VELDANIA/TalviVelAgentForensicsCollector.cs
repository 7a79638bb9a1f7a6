/*
 * Hosts the collector's main window and the collection run it starts. The form gathers check box
 * choices, picked jobs and custom folders into a StartupOptions, checks the zip folder and free
 * space, and hands the options to RunCollection on a pool thread. The run's message comes back to
 * the UI thread through BeginInvoke. RunCollection runs a free-space check beside CollectAndZip,
 * which fills GlobalCache's forensics folder one Collect step at a time, strips password hashes,
 * zips the folder and may upload it. GlobalCache.Instance.CancelReason is the shared state: Cancel
 * and other code set it, and each step reads it before running.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Threading.Tasks;
using System.Windows.Forms;
using Ionic.Zip;
using TalviVel.CustomerAdvocacy.AgentForensicsCollector;
using TalviVel.CustomerAdvocacy.AgentForensicsCollector.Data_Objects;
using TalviVel.CustomerAdvocacy.AgentForensicsCollector.Dialogs;
using TalviVel.CustomerAdvocacy.AgentForensicsCollector.Extensions;
using TalviVel.CustomerAdvocacy.AgentForensicsCollector.Helpers;

namespace VELDANIA
{
    /// <summary>
    /// Main window: the options of a collection, the jobs it covers, the ticket number, the zip
    /// folder and custom folders. Start fills a StartupOptions and runs the collection off the UI
    /// thread; Cancel stops it.
    /// </summary>
    public class TalviVelAgentForensicsCollector : Form
    {
        private Label lblTicket;
        private TextBox txtTicket;
        private Label lblZipFolder;
        private TextBox txtZipFolder;
        private Button btnBrowseZipFolder;
        private Button btnSelectJobs;
        private Label lblJobs;
        private GroupBox grpStandard;
        private GroupBox grpAdditional;
        private GroupBox grpPlugins;
        private GroupBox grpCustomFolders;
        private ListBox lstCustomFolders;
        private Button btnAddFolder;
        private Button btnRemoveFolder;
        private CheckBox cbUpload;
        private Button btnStart;
        private Button btnCancel;
        private Label lblStatus;
        private Label lblVersion;
        private FolderBrowserDialog folderBrowserDialog;

        /// <summary>
        /// Each check box feeds the StartupOptions flag with the same suffix in btnStart_Click.
        /// These eight fill the standard group, the next declaration's boxes fill the additional
        /// group, and the last set fills the plugin group.
        /// </summary>
        private CheckBox cbCFG, cbVVC, cbVPR, cbVPB, cbALT, cbAgentServiceLog, cbTaskLog, cbScheduleRan;
        private CheckBox cbEvtApp, cbEvtSec, cbEvtSys, cbEvtSmbClient, cbMsinfo, cbReg, cbInstallUpgradeLog,
            cbCat, cbDta, cbXml, cbSynch, cbDumps, cbScheduleScripts, cbBinaries, cbEntireAgentFolder,
            cbMountVol, cbVss, cbPartitionInfo, cbVShadow, cbInstalledApps, cbScheduledTasks;
        private CheckBox cbSqlErrorLog, cbExchangeRoles, cbHyperVhost, cbHyperVmanagement, cbClusterInfo, cbWinccForensics;

        /// <summary>
        /// Nothing in this class assigns it, so the null check in Dispose skips it.
        /// </summary>
        private IContainer components = null;

        /// <summary>
        /// AgentDialog replaces this list wholesale rather than changing it. btnStart_Click copies
        /// it into StartupOptions, so the background run keeps its own list.
        /// </summary>
        private List<Job> selectedJobs_ = new List<Job>();

        public TalviVelAgentForensicsCollector()
        {
            InitializeComponent();

            // ApplicationInfoHelper supplies both values; CompileDate is formatted to the minute.
            lblVersion.Text = string.Format("Version {0}, built {1:yyyy-MM-dd HH:mm}", ApplicationInfoHelper.ExecutingAssemblyVersion, ApplicationInfoHelper.CompileDate);

            // Plugin forensics are offered only where the plugin is detected.
            cbSqlErrorLog.Enabled = GlobalCache.Instance.IsSqlServerInstalled;
            // A disabled box stays unchecked, so its StartupOptions flag is false and its Collect
            // step returns at once.
            cbExchangeRoles.Enabled = GlobalCache.Instance.IsExchangeInstalled;
            cbHyperVhost.Enabled = GlobalCache.Instance.IsHyperVHostInstalled;
            cbHyperVmanagement.Enabled = GlobalCache.Instance.IsHyperVManagementInstalled;
            cbClusterInfo.Enabled = GlobalCache.Instance.IsCluster;
            cbWinccForensics.Enabled = !string.IsNullOrEmpty(GlobalCache.Instance.WinCCLocation);

            // Hyper-V machines have no job list to pick from.
            btnSelectJobs.Enabled = GlobalCache.Instance.AllJobs != null;
            // Shows "0 job(s) selected" at start, since the list begins empty.
            ShowSelectedJobs();
        }

        private void ShowSelectedJobs()
        {
            lblJobs.Text = string.Format("{0} job(s) selected", selectedJobs_.Count);
        }

        private void btnSelectJobs_Click(object sender, EventArgs e)
        {
            // The dialog receives the current selection so it can show it again.
            using (var dialog = new AgentDialog(selectedJobs_))
            {
                dialog.ShowDialog(this);
                // The dialog's list stays empty unless OK is pressed, so Cancel picks no jobs.
                selectedJobs_ = dialog.SelectedJobs;
            }
            // The label is refreshed after every close of the dialog, whether or not the selection
            // changed.
            ShowSelectedJobs();
        }

        private void btnBrowseZipFolder_Click(object sender, EventArgs e)
        {
            if (folderBrowserDialog.ShowDialog(this) == DialogResult.OK)
            {
                txtZipFolder.Text = folderBrowserDialog.SelectedPath;
            }
        }

        private void btnAddFolder_Click(object sender, EventArgs e)
        {
            // The exact path string is compared, so a folder already listed is not added twice. A
            // cancelled browse adds nothing.
            if (folderBrowserDialog.ShowDialog(this) == DialogResult.OK && !lstCustomFolders.Items.Contains(folderBrowserDialog.SelectedPath))
            {
                lstCustomFolders.Items.Add(folderBrowserDialog.SelectedPath);
            }
        }

        private void btnRemoveFolder_Click(object sender, EventArgs e)
        {
            // With nothing selected the click does nothing.
            if (lstCustomFolders.SelectedItem != null)
            {
                lstCustomFolders.Items.Remove(lstCustomFolders.SelectedItem);
            }
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            // Only a flag is set; the step already running finishes, and each later Collect call
            // sees the reason and skips its work.
            GlobalCache.Instance.CancelReason = VELDANIAEnum.CancelReason.Cancel;
            lblStatus.Text = "Cancelling...";
        }

        private void btnStart_Click(object sender, EventArgs e)
        {
            // All control values are read here on the UI thread, because the background run must
            // not touch the form's controls.
            var so = new StartupOptions
            {
                zipFileFolderPath = txtZipFolder.Text.Trim(),
                collectCFG = cbCFG.Checked,
                collectVVC = cbVVC.Checked,
                collectVPR = cbVPR.Checked,
                collectVPB = cbVPB.Checked,
                collectALT = cbALT.Checked,
                collectAgentServiceLog = cbAgentServiceLog.Checked,
                collectTaskLog = cbTaskLog.Checked,
                collectScheduleRan = cbScheduleRan.Checked,
                collectEvtApp = cbEvtApp.Checked,
                collectEvtSec = cbEvtSec.Checked,
                collectEvtSys = cbEvtSys.Checked,
                collectEvtSmbClient = cbEvtSmbClient.Checked,
                collectMsinfo = cbMsinfo.Checked,
                collectReg = cbReg.Checked,
                collectInstallUpgradeLog = cbInstallUpgradeLog.Checked,
                collectCat = cbCat.Checked,
                collectDta = cbDta.Checked,
                collectXml = cbXml.Checked,
                collectSynch = cbSynch.Checked,
                collectDumps = cbDumps.Checked,
                collectScheduleScripts = cbScheduleScripts.Checked,
                collectBinaries = cbBinaries.Checked,
                collectEntireAgentFolder = cbEntireAgentFolder.Checked,
                collectMountVol = cbMountVol.Checked,
                collectVss = cbVss.Checked,
                collectPartitionInfo = cbPartitionInfo.Checked,
                collectVShadow = cbVShadow.Checked,
                collectInstalledApps = cbInstalledApps.Checked,
                collectScheduledTasks = cbScheduledTasks.Checked,
                collectSqlErrorLog = cbSqlErrorLog.Checked,
                collectExchangeRoles = cbExchangeRoles.Checked,
                collectHyperVhost = cbHyperVhost.Checked,
                collectHyperVmanagement = cbHyperVmanagement.Checked,
                collectClusterInfo = cbClusterInfo.Checked,
                collectWinccForensics = cbWinccForensics.Checked,
                ftpToTalvivel = cbUpload.Checked,
                selectedJobs = new List<Job>(selectedJobs_),
                customFolders = lstCustomFolders.Items.Cast<string>().ToList()
            };

            // An empty or whitespace-only box trims to "", which Directory.Exists rejects, so the
            // user must pick a real folder first.
            if (!Directory.Exists(so.zipFileFolderPath))
            {
                MessageBox.Show(this, "Choose an existing folder for the zip file.", Text);
                return;
            }

            // The collection is set up before the space check, and CancelReason is reset to None.
            // Collect runs nothing unless the reason is None, so a Cancel left over from the last
            // run would skip every step.
            GlobalCache.Instance.NewCollection(txtTicket.Text.Trim(), so.zipFileFolderPath);
            GlobalCache.Instance.CancelReason = VELDANIAEnum.CancelReason.None;
            if (!EnvHelper.CanStartCollection())
            {
                // A refused start deletes TempLocation recursively, just as a finished zip does,
                // so nothing is left behind.
                Directory.Delete(GlobalCache.Instance.TempLocation, true);
                MessageBox.Show(this, string.Format("There must be at least {0} GB of free space to start the collection.", GlobalCache.Instance.MinFreeSpaceGB), Text);
                return;
            }

            // Start stays disabled until the continuation below runs, so only one collection runs
            // at a time.
            btnStart.Enabled = false;
            btnCancel.Enabled = true;
            lblStatus.Text = "Collecting...";
            // ContinueWith fires whether RunCollection returned or threw, and BeginInvoke moves
            // the UI updates back to the form's thread. The Exception check comes first because
            // reading t.Result on a faulted task would throw. GetBaseException unwraps the
            // AggregateException to its inner message.
            Task.Run(() => RunCollection(so)).ContinueWith(t => BeginInvoke(new Action(() =>
            {
                btnStart.Enabled = true;
                btnCancel.Enabled = false;
                lblStatus.Text = string.Empty;
                MessageBox.Show(this, t.Exception == null ? t.Result : "The collection failed: " + t.Exception.GetBaseException().Message, Text);
            })));
        }

        /// <summary>
        /// Runs a collection with the free space checked beside it. Returns the message for the
        /// user.
        /// </summary>
        internal static string RunCollection(StartupOptions so)
        {
            // The space check starts before collecting so it can watch the disk during the whole
            // run.
            var spaceCheck = Task.Run(() => EnvHelper.CheckAvailableSpaceAsync());
            try
            {
                return CollectAndZip(so);
            }
            finally
            {
                // The space check runs until a cancel reason is set, so a run that ends without
                // one sets it to end the check; the next collection starts from None again.
                if (GlobalCache.Instance.CancelReason == VELDANIAEnum.CancelReason.None)
                    GlobalCache.Instance.CancelReason = VELDANIAEnum.CancelReason.Cancel;
                // Waiting here means the method returns only after the space check has ended. Any
                // exception from that task is rethrown into the ContinueWith in btnStart_Click.
                spaceCheck.Wait();
            }
        }

        /// <summary>
        /// Collects each chosen option into the forensics folder, zips it into the zip folder and
        /// uploads the zip when asked.
        /// </summary>
        private static string CollectAndZip(StartupOptions so)
        {
            var cache = GlobalCache.Instance;
            // Every collected item lands under this folder, in the Agent, System, Plugins and
            // Custom subfolders.
            string folder = cache.ForensicsFolderPath;
            LoggerHelper.Start();
            LoggerHelper.LogSelection(so);

            string agentDir = cache.AgentDir;
            string agentTarget = Path.Combine(folder, "Agent");
            string systemTarget = Path.Combine(folder, "System");
            string pluginTarget = Path.Combine(folder, "Plugins");

            // The entire-folder option replaces the whole per-job and per-type agent branch below,
            // so those choices are ignored when it is checked.
            if (so.collectEntireAgentFolder)
            {
                Collect("Entire Agent Folder", true, () => EnvHelper.copyDirectory(agentDir, agentTarget, true));
            }
            else
            {
                // The standard file types of each picked job: the option and the pattern of the
                // job's files in its folder, which is the agent folder or, for a job on a virtual
                // volume, that drive's TalviVel_Shared.
                var jobFiles = new TupleList<bool, string>
                {
                    { so.collectCFG, "{0}.CFG" },
                    { so.collectVVC, "{0}.VVC" },
                    { so.collectVPR, "{0}.VPR" },
                    { so.collectVPB, "{0}.VPB" },
                    { so.collectALT, "{0}.ALT" }
                };
                // Files in the job's own subfolder.
                var jobFolderFiles = new TupleList<bool, string>
                {
                    { so.collectTaskLog, "*.XLOG" },
                    { so.collectCat, "*.CAT" },
                    { so.collectDta, "*.DTA" },
                    { so.collectSynch, "*.SYN" }
                };
                // Folder patterns do not depend on the job, so they are built once. For example,
                // with only Task logs and CAT files checked they are "*.XLOG" and "*.CAT".
                string[] folderPatterns = jobFolderFiles.Where(f => f.Item1).Select(f => f.Item2).ToArray();
                foreach (Job job in so.selectedJobs)
                {
                    // A job with VirtualVolume "E:\" reads from E:\TalviVel_Shared; a job with
                    // none reads from agentDir.
                    string jobDir = string.IsNullOrEmpty(job.VirtualVolume) ? agentDir : Path.Combine(job.VirtualVolume, "TalviVel_Shared");
                    string jobTarget = Path.Combine(agentTarget, job.Name);
                    // Example: job "Daily" with CFG and VPR checked gives "Daily.CFG" and
                    // "Daily.VPR". With none checked the array is empty and the next step is
                    // skipped.
                    string[] patterns = jobFiles.Where(f => f.Item1).Select(f => string.Format(f.Item2, job.Name)).ToArray();
                    Collect(string.Format("Job {0} files", job.Name), patterns.Any(), () => EnvHelper.copyDirectory(jobDir, jobTarget, false, patterns));
                    // A job without its own subfolder skips this step, so no error is logged for
                    // it.
                    Collect(string.Format("Job {0} folder files", job.Name), folderPatterns.Any() && Directory.Exists(Path.Combine(jobDir, job.Name)),
                        () => EnvHelper.copyDirectory(Path.Combine(jobDir, job.Name), jobTarget, false, folderPatterns));
                }

                // These steps read only agentDir, never a job's virtual volume folder, and copy
                // into the shared Agent target.
                Collect("BUAgent/VVAgent services logs", so.collectAgentServiceLog, () => EnvHelper.copyDirectory(agentDir, agentTarget, false, "BUAgent*.XLOG", "VVAgent*.XLOG"));
                Collect("Schedule.ran", so.collectScheduleRan, () => EnvHelper.copyDirectory(agentDir, agentTarget, false, "Schedule.ran"));
                Collect("Install/Upgrade logs", so.collectInstallUpgradeLog, () => EnvHelper.copyDirectory(agentDir, agentTarget, false, "*.LOG"));
                Collect("XML Files", so.collectXml, () => EnvHelper.copyDirectory(agentDir, agentTarget, false, "*.XML"));
                Collect("Dump Files", so.collectDumps, () => EnvHelper.copyDirectory(agentDir, agentTarget, false, "*.DMP"));
                // Unlike the pattern copies, this copy passes true and takes the whole
                // ScheduleScripts folder into its own subfolder.
                Collect("Schedule Script Folder", so.collectScheduleScripts, () => EnvHelper.copyDirectory(Path.Combine(agentDir, "ScheduleScripts"), Path.Combine(agentTarget, "ScheduleScripts"), true));
                Collect("Binaries", so.collectBinaries, () => EnvHelper.copyDirectory(agentDir, agentTarget, false, "*.EXE", "*.DLL"));
            }

            // wevtutil epl exports the named log to an .evtx file. ExportLog builds the arguments
            // and creates the System folder.
            Collect("Windows Application Log", so.collectEvtApp, () => EnvHelper.RunProcess("wevtutil", ExportLog("Application", systemTarget)));
            Collect("Windows Security Log", so.collectEvtSec, () => EnvHelper.RunProcess("wevtutil", ExportLog("Security", systemTarget)));
            Collect("Windows System Log", so.collectEvtSys, () => EnvHelper.RunProcess("wevtutil", ExportLog("System", systemTarget)));
            Collect("Windows SMBClient Logs", so.collectEvtSmbClient, () =>
            {
                EnvHelper.RunProcess("wevtutil", ExportLog("Microsoft-Windows-SmbClient/Connectivity", systemTarget));
                EnvHelper.RunProcess("wevtutil", ExportLog("Microsoft-Windows-SMBClient/Operational", systemTarget));
            });
            // msinfo32 /nfo saves the system information report to the given file.
            Collect("MSinfo", so.collectMsinfo, () => EnvHelper.RunProcess("msinfo32", string.Format("/nfo \"{0}\"", Target(systemTarget, "msinfo.nfo"))));
            // reg export /y overwrites an existing Registry.reg without a prompt.
            Collect("Registry", so.collectReg, () => EnvHelper.RunProcess("reg", string.Format("export \"{0}\" \"{1}\" /y", cache.AgentRegistryRoot, Target(systemTarget, "Registry.reg"))));
            Collect("Mountvol output", so.collectMountVol, () => EnvHelper.RunProcess("mountvol", string.Empty, Target(systemTarget, "mountvol.txt")));
            Collect("VSS info", so.collectVss, () =>
            {
                EnvHelper.RunProcess("vssadmin", "list writers", Target(systemTarget, "vss_writers.txt"));
                EnvHelper.RunProcess("vssadmin", "list providers", Target(systemTarget, "vss_providers.txt"));
                EnvHelper.RunProcess("vssadmin", "list shadows", Target(systemTarget, "vss_shadows.txt"));
            });
            // One powershell call lists disks, partitions and volumes into a single text file.
            Collect("Partition info", so.collectPartitionInfo, () => EnvHelper.RunProcess("powershell", "Get-Disk | Format-List; Get-Partition | Format-List; Get-Volume | Format-List", Target(systemTarget, "partitions.txt")));
            Collect("VShadow output", so.collectVShadow, () =>
            {
                // Throwing makes Collect log the step as not collected instead of running a
                // missing tool.
                if (!EnvHelper.DiskShadowAvailable())
                    throw new FileNotFoundException("diskshadow.exe is not available");
                string script = Target(systemTarget, "diskshadow.txt");
                // The script file is written next to the output. diskshadow /s runs these three
                // list commands from it.
                File.WriteAllLines(script, new[] { "list writers status", "list shadows all", "list providers" });
                EnvHelper.RunProcess("diskshadow", string.Format("/s \"{0}\"", script), Target(systemTarget, "vshadow.txt"));
            });
            // Reads both the 64-bit and the WOW6432Node uninstall keys, so 32-bit applications are
            // listed too.
            Collect("Installed applications", so.collectInstalledApps, () => EnvHelper.RunProcess("powershell",
                @"""Get-ItemProperty HKLM:\Software\Microsoft\Windows\CurrentVersion\Uninstall\*, HKLM:\Software\WOW6432Node\Microsoft\Windows\CurrentVersion\Uninstall\* | Format-List DisplayName,DisplayVersion,Publisher,InstallDate""",
                Target(systemTarget, "installed_applications.txt")));
            Collect("Scheduled Tasks", so.collectScheduledTasks, () => EnvHelper.RunProcess("schtasks", "/query /fo LIST /v", Target(systemTarget, "scheduled_tasks.txt")));

            // Each plugin step copies into its own fixed subfolder under Plugins.
            Collect("WinCC forensics", so.collectWinccForensics, () => EnvHelper.copyDirectory(cache.WinCCLocation, Path.Combine(pluginTarget, "WinCC"), true));
            Collect("SQL Error Logs", so.collectSqlErrorLog, () =>
            {
                foreach (var errorLog in cache.SqlErrorLogPaths)
                {
                    // Each entry's Key names the SQL subfolder and its Value is a log path. For
                    // Value "C:\Logs\ERRORLOG" the pattern "ERRORLOG*" copies ERRORLOG, ERRORLOG.1
                    // and similar files from C:\Logs.
                    EnvHelper.copyDirectory(Path.GetDirectoryName(errorLog.Value), Path.Combine(pluginTarget, "SQL", errorLog.Key), false, Path.GetFileName(errorLog.Value) + "*");
                }
            });
            Collect("Exchange Server Info", so.collectExchangeRoles, () =>
            {
                ExchangeHelper.CollectExchangeServerInfo(Target(Path.Combine(pluginTarget, "Exchange"), "ExchangeServer.txt"));
                ExchangeHelper.CollectDatabaseStatuses(Target(Path.Combine(pluginTarget, "Exchange"), "DatabaseStatuses.txt"));
            });
            Collect("Hyper-V host", so.collectHyperVhost, () => EnvHelper.copyDirectory(cache.HyperVHostDir, Path.Combine(pluginTarget, "HyperVHost"), true));
            Collect("Hyper-V management", so.collectHyperVmanagement, () => EnvHelper.copyDirectory(cache.HyperVManagementDir, Path.Combine(pluginTarget, "HyperVManagement"), true));
            Collect("Cluster Info", so.collectClusterInfo, () =>
            {
                string clusterTarget = Path.Combine(pluginTarget, "Cluster");
                // The resources' ToString results are joined with no separator added between them.
                File.WriteAllText(Target(clusterTarget, "ClusterResources.txt"), string.Concat(cache.ClusterResources.Select(r => r.ToString())));
                ClusterHelper.CollectClusterInfoFromPowershell(clusterTarget);
            });

            // Each custom folder is copied whole into Custom under its own last name. Two folders
            // with the same last name copy into the same subfolder.
            foreach (string customFolder in so.customFolders)
            {
                Collect(customFolder, true, () => EnvHelper.copyDirectory(customFolder, Path.Combine(folder, "Custom", new DirectoryInfo(customFolder).Name), true));
            }

            // Copied settings keep no password hashes, wherever they were copied from.
            foreach (string file in Directory.GetFiles(folder, "*", SearchOption.AllDirectories))
            {
                if (file.EndsWith(".cfg", StringComparison.InvariantCultureIgnoreCase))
                    CfgPwHashRemover.removePasswordHash(new FileInfo(file));
                else if (file.EndsWith(".vvc", StringComparison.InvariantCultureIgnoreCase))
                    VvcPwHashRemover.removePasswordHash(new FileInfo(file));
            }

            LoggerHelper.Finish();
            // Buffered log entries are flushed before the folder is zipped and the temp location
            // is deleted.
            NLog.LogManager.Flush();

            // With this reason set, the method returns before zipping and deleting, so the
            // collected files stay where they are.
            if (cache.CancelReason == VELDANIAEnum.CancelReason.NotAvailableSpaceToCompress)
                return string.Format("Not enough free space to compress the forensics; they are left in {0}", folder);

            string fullFolder = Path.GetFullPath(folder);
            string folderName = new DirectoryInfo(fullFolder).Name;
            // The zip takes the forensics folder's name; for a folder named X the result is X.zip
            // in the chosen zip folder.
            string zipPath = Path.Combine(so.zipFileFolderPath, folderName + ".zip");
            using (var zip = new ZipFile())
            {
                // The files go under a top-level folder of the same name inside the zip.
                zip.AddDirectory(fullFolder, folderName);
                zip.Save(zipPath);
            }
            // The temp location is removed only after the zip is saved.
            Directory.Delete(cache.TempLocation, true);

            string message = string.Format("Forensics collected to {0}", zipPath);
            // RunCollection sets its own Cancel only after this method returns, so a non-None
            // reason here was set during the run.
            if (cache.CancelReason != VELDANIAEnum.CancelReason.None)
                message = "The collection was stopped, so the zip may not hold all selected forensics." + Environment.NewLine + message;
            if (so.ftpToTalvivel)
            {
                // An upload failure is reported in the message rather than thrown, so the user
                // still learns the zip path.
                try
                {
                    FtpHelper.uploadToTalviVel(zipPath);
                    message += Environment.NewLine + "The zip was uploaded to TalviVel.";
                }
                catch (Exception ex)
                {
                    message += Environment.NewLine + "The upload failed: " + ex.Message;
                }
            }
            return message;
        }

        /// <summary>
        /// Collects one option when it is chosen and no cancel reason is set, then logs the
        /// outcome; an error is logged in its place.
        /// </summary>
        private static void Collect(string target, bool chosen, Action collect)
        {
            // An option that was not chosen is neither run nor logged.
            if (!chosen)
                return;
            try
            {
                // Once any cancel reason is set, the action is skipped but
                // LoggerHelper.LogCollectionResult is still called for the target.
                if (GlobalCache.Instance.CancelReason == VELDANIAEnum.CancelReason.None)
                    collect();
                LoggerHelper.LogCollectionResult(target);
            }
            catch (Exception ex)
            {
                GlobalCache.Instance.Logger.Error(string.Format("'{0}' isn't collected: {1}", target, ex.Message));
            }
        }

        /// <summary>
        /// A file's path in the given folder, which is created when missing.
        /// </summary>
        private static string Target(string folder, string fileName)
        {
            // The folder is created before any file is written into it; CreateDirectory also
            // accepts a folder that already exists.
            Directory.CreateDirectory(folder);
            return Path.Combine(folder, fileName);
        }

        private static string ExportLog(string log, string folder)
        {
            // "/" cannot appear in a file name, so "Microsoft-Windows-SmbClient/Connectivity" is
            // saved as Microsoft-Windows-SmbClient_Connectivity.evtx.
            return string.Format("epl \"{0}\" \"{1}\"", log, Target(folder, log.Replace('/', '_') + ".evtx"));
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Adds an option to a group, filling its rows three at a time.
        /// </summary>
        private static CheckBox AddOption(GroupBox group, string name, string text)
        {
            // The index comes from the group's control count, so options must be added before any
            // other control in the group. Example: index 4 gives column 1 and row 1, at x 200 and
            // y 42. The 21 additional options fill 7 rows, the last at y 152 inside the group's
            // height of 180.
            int index = group.Controls.Count;
            var option = new CheckBox
            {
                Name = name,
                Text = text,
                Location = new Point(10 + (index % 3) * 190, 20 + (index / 3) * 22),
                Size = new Size(185, 20),
                TabIndex = index
            };
            group.Controls.Add(option);
            return option;
        }

        /// <summary>
        /// The controls are built by hand. Options go through AddOption, so their position and tab
        /// order follow the order of the calls below.
        /// </summary>
        private void InitializeComponent()
        {
            lblTicket = new Label();
            txtTicket = new TextBox();
            lblZipFolder = new Label();
            txtZipFolder = new TextBox();
            btnBrowseZipFolder = new Button();
            btnSelectJobs = new Button();
            lblJobs = new Label();
            grpStandard = new GroupBox();
            grpAdditional = new GroupBox();
            grpPlugins = new GroupBox();
            grpCustomFolders = new GroupBox();
            lstCustomFolders = new ListBox();
            btnAddFolder = new Button();
            btnRemoveFolder = new Button();
            cbUpload = new CheckBox();
            btnStart = new Button();
            btnCancel = new Button();
            lblStatus = new Label();
            lblVersion = new Label();
            folderBrowserDialog = new FolderBrowserDialog();
            SuspendLayout();
            // 
            // lblTicket, txtTicket
            // 
            lblTicket.Location = new Point(12, 15);
            lblTicket.Size = new Size(90, 20);
            lblTicket.Text = "Ticket number:";
            txtTicket.Location = new Point(105, 12);
            txtTicket.Name = "txtTicket";
            txtTicket.Size = new Size(150, 20);
            txtTicket.TabIndex = 0;
            // 
            // btnSelectJobs, lblJobs
            // 
            btnSelectJobs.Location = new Point(300, 10);
            btnSelectJobs.Name = "btnSelectJobs";
            btnSelectJobs.Size = new Size(118, 25);
            btnSelectJobs.TabIndex = 1;
            btnSelectJobs.Text = "Select Jobs...";
            btnSelectJobs.Click += new EventHandler(btnSelectJobs_Click);
            lblJobs.Location = new Point(425, 15);
            lblJobs.Name = "lblJobs";
            lblJobs.Size = new Size(160, 20);
            // 
            // lblZipFolder, txtZipFolder, btnBrowseZipFolder
            // 
            lblZipFolder.Location = new Point(12, 46);
            lblZipFolder.Size = new Size(90, 20);
            lblZipFolder.Text = "Zip folder:";
            txtZipFolder.Location = new Point(105, 43);
            txtZipFolder.Name = "txtZipFolder";
            txtZipFolder.Size = new Size(390, 20);
            txtZipFolder.TabIndex = 2;
            btnBrowseZipFolder.Location = new Point(500, 41);
            btnBrowseZipFolder.Name = "btnBrowseZipFolder";
            btnBrowseZipFolder.Size = new Size(85, 25);
            btnBrowseZipFolder.TabIndex = 3;
            btnBrowseZipFolder.Text = "Browse...";
            btnBrowseZipFolder.Click += new EventHandler(btnBrowseZipFolder_Click);
            // 
            // grpStandard
            // 
            grpStandard.Location = new Point(12, 75);
            grpStandard.Size = new Size(580, 90);
            grpStandard.TabIndex = 4;
            grpStandard.Text = "Standard Agent Forensics";
            cbCFG = AddOption(grpStandard, "cbCFG", "CFG files");
            cbVVC = AddOption(grpStandard, "cbVVC", "VVC files");
            cbVPR = AddOption(grpStandard, "cbVPR", "VPR files");
            cbVPB = AddOption(grpStandard, "cbVPB", "VPB files");
            cbALT = AddOption(grpStandard, "cbALT", "ALT files");
            cbAgentServiceLog = AddOption(grpStandard, "cbAgentServiceLog", "Agent services logs");
            cbTaskLog = AddOption(grpStandard, "cbTaskLog", "Task logs");
            cbScheduleRan = AddOption(grpStandard, "cbScheduleRan", "Schedule.ran");
            // 
            // grpAdditional
            // 
            grpAdditional.Location = new Point(12, 170);
            grpAdditional.Size = new Size(580, 180);
            grpAdditional.TabIndex = 5;
            grpAdditional.Text = "Additional Agent Forensics";
            cbEvtApp = AddOption(grpAdditional, "cbEvtApp", "Application event log");
            cbEvtSec = AddOption(grpAdditional, "cbEvtSec", "Security event log");
            cbEvtSys = AddOption(grpAdditional, "cbEvtSys", "System event log");
            cbEvtSmbClient = AddOption(grpAdditional, "cbEvtSmbClient", "SMB client event logs");
            cbMsinfo = AddOption(grpAdditional, "cbMsinfo", "MSinfo");
            cbReg = AddOption(grpAdditional, "cbReg", "Registry");
            cbInstallUpgradeLog = AddOption(grpAdditional, "cbInstallUpgradeLog", "Install/Upgrade logs");
            cbCat = AddOption(grpAdditional, "cbCat", "CAT files");
            cbDta = AddOption(grpAdditional, "cbDta", "DTA files");
            cbXml = AddOption(grpAdditional, "cbXml", "XML files");
            cbSynch = AddOption(grpAdditional, "cbSynch", "Synch files");
            cbDumps = AddOption(grpAdditional, "cbDumps", "Dump files");
            cbScheduleScripts = AddOption(grpAdditional, "cbScheduleScripts", "Schedule scripts");
            cbBinaries = AddOption(grpAdditional, "cbBinaries", "Binaries");
            cbEntireAgentFolder = AddOption(grpAdditional, "cbEntireAgentFolder", "Entire agent folder");
            cbMountVol = AddOption(grpAdditional, "cbMountVol", "Mountvol output");
            cbVss = AddOption(grpAdditional, "cbVss", "VSS info");
            cbPartitionInfo = AddOption(grpAdditional, "cbPartitionInfo", "Partition info");
            cbVShadow = AddOption(grpAdditional, "cbVShadow", "VShadow output");
            cbInstalledApps = AddOption(grpAdditional, "cbInstalledApps", "Installed applications");
            cbScheduledTasks = AddOption(grpAdditional, "cbScheduledTasks", "Scheduled tasks");
            // 
            // grpPlugins
            // 
            grpPlugins.Location = new Point(12, 355);
            grpPlugins.Size = new Size(580, 68);
            grpPlugins.TabIndex = 6;
            grpPlugins.Text = "Plugin Specific Forensics";
            cbSqlErrorLog = AddOption(grpPlugins, "cbSqlErrorLog", "SQL error logs");
            cbExchangeRoles = AddOption(grpPlugins, "cbExchangeRoles", "Exchange server info");
            cbHyperVhost = AddOption(grpPlugins, "cbHyperVhost", "Hyper-V host");
            cbHyperVmanagement = AddOption(grpPlugins, "cbHyperVmanagement", "Hyper-V management");
            cbClusterInfo = AddOption(grpPlugins, "cbClusterInfo", "Cluster info");
            cbWinccForensics = AddOption(grpPlugins, "cbWinccForensics", "WinCC forensics");
            // 
            // grpCustomFolders
            // 
            grpCustomFolders.Location = new Point(12, 428);
            grpCustomFolders.Size = new Size(580, 95);
            grpCustomFolders.TabIndex = 7;
            grpCustomFolders.Text = "Custom Folders";
            lstCustomFolders.Location = new Point(10, 20);
            lstCustomFolders.Name = "lstCustomFolders";
            lstCustomFolders.Size = new Size(470, 67);
            lstCustomFolders.TabIndex = 0;
            btnAddFolder.Location = new Point(490, 20);
            btnAddFolder.Name = "btnAddFolder";
            btnAddFolder.Size = new Size(80, 25);
            btnAddFolder.TabIndex = 1;
            btnAddFolder.Text = "Add...";
            btnAddFolder.Click += new EventHandler(btnAddFolder_Click);
            btnRemoveFolder.Location = new Point(490, 52);
            btnRemoveFolder.Name = "btnRemoveFolder";
            btnRemoveFolder.Size = new Size(80, 25);
            btnRemoveFolder.TabIndex = 2;
            btnRemoveFolder.Text = "Remove";
            btnRemoveFolder.Click += new EventHandler(btnRemoveFolder_Click);
            grpCustomFolders.Controls.Add(lstCustomFolders);
            grpCustomFolders.Controls.Add(btnAddFolder);
            grpCustomFolders.Controls.Add(btnRemoveFolder);
            // 
            // cbUpload
            // 
            cbUpload.Location = new Point(22, 530);
            cbUpload.Name = "cbUpload";
            cbUpload.Size = new Size(250, 20);
            cbUpload.TabIndex = 8;
            cbUpload.Text = "Upload the zip to TalviVel";
            // 
            // btnStart, btnCancel, lblStatus, lblVersion
            // 
            btnStart.Location = new Point(350, 560);
            btnStart.Name = "btnStart";
            btnStart.Size = new Size(118, 33);
            btnStart.TabIndex = 9;
            btnStart.Text = "Start";
            btnStart.Click += new EventHandler(btnStart_Click);
            btnCancel.Enabled = false;
            btnCancel.Location = new Point(474, 560);
            btnCancel.Name = "btnCancel";
            btnCancel.Size = new Size(118, 33);
            btnCancel.TabIndex = 10;
            btnCancel.Text = "Cancel";
            btnCancel.Click += new EventHandler(btnCancel_Click);
            lblStatus.Location = new Point(12, 558);
            lblStatus.Name = "lblStatus";
            lblStatus.Size = new Size(330, 20);
            lblVersion.Location = new Point(12, 580);
            lblVersion.Name = "lblVersion";
            lblVersion.Size = new Size(330, 20);
            // 
            // TalviVelAgentForensicsCollector
            // 
            AutoScaleDimensions = new SizeF(6F, 13F);
            AutoScaleMode = AutoScaleMode.Font;
            ClientSize = new Size(604, 605);
            Controls.AddRange(new Control[] { lblTicket, txtTicket, btnSelectJobs, lblJobs, lblZipFolder, txtZipFolder, btnBrowseZipFolder,
                grpStandard, grpAdditional, grpPlugins, grpCustomFolders, cbUpload, btnStart, btnCancel, lblStatus, lblVersion });
            FormBorderStyle = FormBorderStyle.FixedSingle;
            MaximizeBox = false;
            Name = "TalviVelAgentForensicsCollector";
            StartPosition = FormStartPosition.CenterScreen;
            Text = "VELDANIA - TalviVel Agent Forensics Collector";
            ResumeLayout(false);
        }
    }
}
