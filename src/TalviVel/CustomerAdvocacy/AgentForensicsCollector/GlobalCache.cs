/*
 * Keeps one shared object that works out and remembers facts about this machine and the current
 * collection run: paths read from the registry, the collection folder and its log, OS
 * architecture, SQL instances, Exchange, Hyper-V and cluster data. NewCollection must run before
 * TempLocation, ForensicsFolderPath or Logger are read. It sets the temp root and ticket number,
 * and it clears the cached folder and logger so the next read builds fresh ones. Logger depends on
 * ForensicsFolderPath, which depends on TempLocation and the Hyper-V checks, so the first Logger
 * read creates folders on disk. The other values are worked out on first read and are not cleared
 * by NewCollection.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using NLog;
using NLog.Config;
using NLog.Targets;
using System.Management;

namespace TalviVel.CustomerAdvocacy.AgentForensicsCollector
{
    using TalviVel.CustomerAdvocacy.AgentForensicsCollector.Data_Objects;
    using TalviVel.CustomerAdvocacy.AgentForensicsCollector.Helpers;

    using Microsoft.Win32;

    public sealed class GlobalCache
    {
        #region Constants
        /// <summary>
        /// Minimum free space, in GB.
        /// </summary>
        private readonly int kMinFreeSpace = 1;
        #endregion

        #region Singleton Pattern (and static constructor)
        /// <summary>
        /// An explicit static constructor stops the type from being marked beforefieldinit, so
        /// instance_ is built when the class is first used rather than at an earlier point the
        /// runtime chooses.
        /// </summary>
        static GlobalCache() { }

        /// <summary>
        /// Built once by the static initializer; every caller shares this object through Instance.
        /// </summary>
        private static readonly GlobalCache instance_ = new GlobalCache();

        private GlobalCache() { }

        public static GlobalCache Instance { get { return instance_; } }
        #endregion

        #region Path related
        /// <summary>
        /// Null until the first read after NewCollection, which clears it so that the next
        /// collection gets a new folder and timestamp.
        /// </summary>
        private string forensicsFolderPath_;
        private string agentDir_;
        private string HyperVHostDir_;
        private string HyperVManagementDir_;
        private string tempLocation_;
        /// <summary>
        /// Null means not yet read. Registry.GetValue gives the empty-string default when the key
        /// exists but the value does not, and that result is kept. A missing key gives null, so the
        /// read is tried again next time.
        /// </summary>
        private string winccLocation_= null;

        /// <summary>
        /// The folder path where forensic data will be collected,
        /// created under the temp location.
        /// </summary>
        public string ForensicsFolderPath
        {
            get
            {
                // The path is rebuilt only while it is empty, which means once per NewCollection,
                // so repeated reads return the same folder.
                if (string.IsNullOrEmpty(forensicsFolderPath_))
                {
                    // Hyper-V machines get a shorter name: the host name is cut at the first dot
                    // and the timestamp has no year and no milliseconds. For example,
                    // "node1.corp.local" becomes "VELDANIA-node1-03-14-09-05-07\".
                    if (this.IsHyperVHostInstalled || this.IsHyperVManagementInstalled)
                    {
                        // For example, ticket "123" on host "node1.corp.local" gives
                        // "<temp>\VELDANIA-123-node1-03-14-09-05-07\".
                        forensicsFolderPath_ = string.Format(
                            "{0}\\VELDANIA{1}-{2}-{3}\\",
                            this.TempLocation,
                            !string.IsNullOrEmpty(ticketNumber_) ? string.Format("-{0}", ticketNumber_) : string.Empty,
                            EnvHelper.getHostName().Split(new char[] { '.' })[0],
                            DateTime.Now.ToString("MM-dd-HH-mm-ss"));
                    }
                    else
                    {
                        // With no ticket number the "-ticket" part is left out, giving
                        // "VELDANIA-host-yyyy-MM-dd-HH-mm-ss-fff\". Milliseconds keep names apart when
                        // two runs start within the same second.
                        forensicsFolderPath_ = string.Format(
                            "{0}\\VELDANIA{1}-{2}-{3}\\",
                            this.TempLocation,
                            !string.IsNullOrEmpty(ticketNumber_) ? string.Format("-{0}", ticketNumber_) : string.Empty,
                            EnvHelper.getHostName(),
                            DateTime.Now.ToString("yyyy-MM-dd-HH-mm-ss-fff"));
                    }

                    // Reading TempLocation above has already made the parent folder, so this
                    // creates only the collection folder itself. Reading the property therefore
                    // has a side effect on disk.
                    if (!Directory.Exists(forensicsFolderPath_))
                    {
                        Directory.CreateDirectory(forensicsFolderPath_);
                    }
                }

                return forensicsFolderPath_;
            }
        }

        /// <summary>
        /// The agent's client data directory.
        /// </summary>
        public string AgentDir
        {
            get
            {
                // Only an empty or null value is looked up again, so a missing registry entry is
                // re-read on each access.
                if (string.IsNullOrEmpty(agentDir_))
                {
                    // Registry.GetValue returns null when the key is missing. In that case the
                    // as-cast leaves null and the check above retries on the next read.
                    agentDir_ = Registry.GetValue(this.AgentRegistryRoot, "ClientDataDir", string.Empty) as string;
                }

                return agentDir_;
            }
        }

        public string AgentRegistryRoot
        {
            get { return @"HKEY_LOCAL_MACHINE\SOFTWARE\TalviVel\InfoStage\Agent"; }
        }

        public string HyperVHostDir
        {
            get
            {
                if (string.IsNullOrEmpty(HyperVHostDir_))
                {
                    // Reads the same kind of install path as AgentDir, but from the Hyper-V host
                    // key and its "InstallDir" value.
                    HyperVHostDir_ = Registry.GetValue(this.HyperVHostRegistryRoot, "InstallDir", string.Empty) as string;
                }

                return HyperVHostDir_;
            }
        }

        public string HyperVHostRegistryRoot
        {
            get { return @"HKEY_LOCAL_MACHINE\SOFTWARE\TalviVel\InfoStage\Hyper-V Agent Host"; }
        }

        public string HyperVManagementDir
        {
            get
            {
                if (string.IsNullOrEmpty(HyperVManagementDir_))
                {
                    // Reads "ClientDataDir" under the Hyper-V management key. The empty-string
                    // default and the retry on a missing key work as in AgentDir.
                    HyperVManagementDir_ = Registry.GetValue(this.HyperVManagementRegistryRoot, "ClientDataDir", string.Empty) as string;
                }

                return HyperVManagementDir_;
            }
        }

        public string HyperVManagementRegistryRoot
        {
            get { return @"HKEY_LOCAL_MACHINE\SOFTWARE\TalviVel\InfoStage\Hyper-V Agent Management"; }
        }

        /// <summary>
        /// Gets general temp directory path. (without trailing backslash \)
        /// </summary>
        public string TempLocation
        {
            get
            {
                // tempLocation_ is set only by NewCollection. Before that it is null,
                // Directory.Exists returns false, and CreateDirectory throws
                // ArgumentNullException.
                if (!Directory.Exists(this.tempLocation_))
                {
                    DirectoryInfo info = Directory.CreateDirectory(this.tempLocation_);

                    // The hidden attribute is set only when this call creates the folder; an
                    // existing folder keeps its attributes.
                    info.Attributes = FileAttributes.Hidden | FileAttributes.Directory;
                }

                return tempLocation_;
            }
        }
        #endregion

        #region NLog logger
        /// <summary>
        /// When null or empty, the "-ticket" part of the folder name is left out.
        /// </summary>
        private string ticketNumber_;
        private Logger logger_;

        public Logger Logger
        {
            get
            {
                // Built once per collection. NewCollection sets it back to null so that the next
                // read points a new file target at the new folder.
                if (logger_ == null)
                {
                    LoggingConfiguration config = new LoggingConfiguration();
                    // The log file gets its own timestamp, taken when the logger is first built,
                    // so it can differ from the timestamp in the folder name.
                    FileTarget logfile = new FileTarget()
                    {
                        FileName = Path.Combine(this.ForensicsFolderPath, string.Format("VELDANIA_{0}_{1}.log", EnvHelper.getHostName(), DateTime.Now.ToString("yyyy-MM-dd HH-mm-ss"))),
                        Layout = "${longdate} ${uppercase:${level}} ${message}",
                    };
                    config.AddTarget("logfile", logfile);
                    // Every logger name ("*") at Trace level and above is written to the one file
                    // target.
                    LoggingRule rule = new LoggingRule("*", LogLevel.Trace, logfile);
                    config.LoggingRules.Add(rule);
                    // This replaces NLog's process-wide configuration, so loggers created anywhere
                    // else also write to this file from now on.
                    LogManager.Configuration = config;

                    logger_ = NLog.LogManager.GetCurrentClassLogger();
                }

                return logger_;
            }
        }
        #endregion

        /// <summary>
        /// Only resets per-run state; nothing is created here. OS, SQL, Exchange, Hyper-V, cluster
        /// and job values cached by an earlier run are kept.
        /// </summary>
        public void NewCollection(string ticketNumber, string zipPath)
        {
            this.logger_ = null;
            this.forensicsFolderPath_ = null;
            this.ticketNumber_ = ticketNumber;
            // For example, zipPath "D:\out" gives the temp root "D:\out\VELDANIATemp", and
            // collection folders are created inside it.
            this.tempLocation_ = Path.Combine(zipPath, "VELDANIATemp");
        }

        /// <summary>
        /// The operating system's processing architecture.
        /// </summary>
        public enum OSArchitectureType { X86, X64, UNKNOWN }
        private OSArchitectureType osArchitecture_ = OSArchitectureType.UNKNOWN;
        public OSArchitectureType OSArchitecture
        {
            get
            {
                // UNKNOWN is only a "not yet read" marker. The result is always X86 or X64, so WMI
                // is queried once.
                if (osArchitecture_ == OSArchitectureType.UNKNOWN)
                {
                    String addressWidth = null;
                    // The processor's AddressWidth is the width the operating system runs at: 32
                    // on a 32-bit system, even on a 64-bit processor. Anything else counts as X64.
                    using (var searcher = new ManagementObjectSearcher("SELECT AddressWidth FROM Win32_Processor"))
                    using (ManagementObjectCollection processors = searcher.Get())
                    {
                        // On a machine with several processor entries the last one read wins. With
                        // no entries addressWidth stays null and the result is X64.
                        foreach (ManagementBaseObject processor in processors)
                            addressWidth = Convert.ToString(processor["AddressWidth"]);
                    }
                    if (String.Equals("32", addressWidth, StringComparison.InvariantCultureIgnoreCase))
                    {
                        osArchitecture_ = OSArchitectureType.X86;
                    }
                    else
                    {
                        osArchitecture_ = OSArchitectureType.X64;
                    }
                }

                return osArchitecture_;
            }
        }

        /// <summary>
        /// List of SQL instances in the computer.
        /// </summary>
        private IEnumerable<string> sqlInstancesList_;
        public IEnumerable<string> SQLInstancesList
        {
            get
            {
                if (sqlInstancesList_ == null)
                {
                    try
                    {
                        // A failure caches an empty list, so the lookup is not retried and
                        // IsSqlServerInstalled reports false.
                        sqlInstancesList_ = SqlServerHelper.GetSqlInstances();
                    }
                    catch { sqlInstancesList_ = new List<string>(); }
                }

                return sqlInstancesList_;
            }
        }

        private Dictionary<string, string> sqlErrorLogPaths_;
        public Dictionary<string, string> SqlErrorLogPaths
        {
            get
            {
                if (sqlErrorLogPaths_ == null)
                {
                    try
                    {
                        // Reading SQLInstancesList here makes sure the instance lookup runs first.
                        // A failure caches an empty dictionary.
                        sqlErrorLogPaths_ = SqlServerHelper.GetSqlErrorLogPaths(SQLInstancesList);
                    }
                    catch { sqlErrorLogPaths_ = new Dictionary<string, string>(); }
                }

                return sqlErrorLogPaths_;
            }
        }

        public bool IsSqlServerInstalled
        {
            get { return SQLInstancesList.Any(); }
        }

        private List<Job> allJobs_;
        public List<Job> AllJobs
        {
            get
            {
                // Jobs are never loaded on a Hyper-V host or management machine, so there the
                // property returns null and callers must allow for it. A failed load caches an
                // empty list.
                if (allJobs_ == null && !this.IsHyperVManagementInstalled && !this.IsHyperVHostInstalled)
                {
                    try
                    {
                        allJobs_ = EnvHelper.GetJobs().ToList();
                    }
                    catch { allJobs_ = new List<Job>(); }
                }

                return allJobs_;
            }
        }

        #region Exchange
        private bool? isExchangeInstalled_;
        public bool IsExchangeInstalled
        {
            get
            {
                if (!isExchangeInstalled_.HasValue)
                {
                    // The result is true when the Exchange registry key exists; it is read once
                    // and kept.
                    isExchangeInstalled_ = ExchangeHelper.IsExchangeInstalled();
                }

                return isExchangeInstalled_.Value;
            }
        }
        #endregion

        #region Hyper-V
        private bool? isHyperVHostInstalled_;
        public bool IsHyperVHostInstalled
        {
            get
            {
                if (!isHyperVHostInstalled_.HasValue)
                {
                    isHyperVHostInstalled_ = HyperVHelper.IsHyperVHostInstalled();
                }

                return isHyperVHostInstalled_.Value;
            }
        }
        #endregion

        #region Hyper-V
        private bool? isHyperVManagementInstalled_;
        public bool IsHyperVManagementInstalled
        {
            get
            {
                if (!isHyperVManagementInstalled_.HasValue)
                {
                    isHyperVManagementInstalled_ = HyperVHelper.IsHyperVManagementInstalled();
                }

                return isHyperVManagementInstalled_.Value;
            }
        }
        #endregion

        #region Cluster
        public bool IsCluster
        {
            // Reading ClusterResources starts the WMI lookup. That lookup returns an empty list
            // when the query fails, so IsCluster is then false.
            get { return this.ClusterResources.Any(); }
        }

        private IEnumerable<ClusterResource> clusterResources_;
        public IEnumerable<ClusterResource> ClusterResources
        {
            get
            {
                if (clusterResources_ == null)
                {
                    // GetClusterResources always returns a list, even when empty, so the WMI query
                    // runs only once.
                    clusterResources_ = ClusterHelper.GetClusterResources();
                }

                return clusterResources_;
            }
        }

        private string serverName_;
        public string ServerName
        {
            get
            {
                if (string.IsNullOrEmpty(serverName_))
                {
                    // ExchangeHelper passes this name as the -Server argument of its cmdlets.
                    serverName_ = Environment.MachineName;
                }

                return serverName_;
            }
        }
        #endregion

        #region Exchange
        private int? exchangeVersion_;
        public int? ExchangeVersion
        {
            get
            {
                // When no version subkey is found the helper returns null, HasValue stays false,
                // and the registry is read again on the next access.
                if (!exchangeVersion_.HasValue)
                {
                    exchangeVersion_ = ExchangeHelper.GetExchangeVersion();
                }

                return exchangeVersion_;
            }
        }
        #endregion

        public VELDANIAEnum.CancelReason CancelReason { get; set; }
        /// <summary>
        /// 1 GB works out to 1 × 1024 × 1024 × 1024 = 1,073,741,824 bytes. The 1024L literals keep
        /// the multiplication in long arithmetic.
        /// </summary>
        public long MinFreeSpace { get { return kMinFreeSpace * 1024L * 1024L * 1024L; } }
        public long MinFreeSpaceGB { get { return kMinFreeSpace; } }
        /// <summary>
        /// The Central Control program directory.
        /// </summary>
        public string WinCCLocation
        {
            get
            {
                if(winccLocation_ == null)
                {
                    // Reads the 32-bit registry view explicitly through its WOW6432Node path. The
                    // null and empty-string caching rule works as for winccLocation_.
                    winccLocation_ = Registry.GetValue(@"HKEY_LOCAL_MACHINE\SOFTWARE\WOW6432Node\TalviVel\InfoStage\CentralControl", "AdminProgDir", string.Empty) as string;
                }
                
                return winccLocation_;
            }
        }

    }
}
