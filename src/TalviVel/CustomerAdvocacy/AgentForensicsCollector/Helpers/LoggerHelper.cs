/*
 * Writes the run's log narrative through the shared GlobalCache logger: a version header, a tree
 * of the chosen collection options, one result line per collected target, and a closing message.
 * LogSelection only reads StartupOptions flags, printing a group heading when at least one of its
 * items is set and indented item lines beneath it. LogCollectionResult and Finish take no outcome
 * argument. Both read GlobalCache.Instance.CancelReason, so their wording depends on whatever
 * cancel reason other code has stored before the call.
 */
using System.Linq;
using TalviVel.CustomerAdvocacy.AgentForensicsCollector.Data_Objects;
namespace TalviVel.CustomerAdvocacy.AgentForensicsCollector.Helpers
{
    public static class LoggerHelper
    {
        public static void Start()
        {
            // The blank Info line separates the version header from the start message in the log.
            GlobalCache.Instance.Logger.Info($"VELDANIA version {ApplicationInfoHelper.ExecutingAssemblyVersion}");
            GlobalCache.Instance.Logger.Info(string.Empty);
            GlobalCache.Instance.Logger.Info($"Starting forensics collection... ");
        }

        public static void LogSelection(StartupOptions so)
        {
            // The job list is printed only when neither Hyper-V host nor Hyper-V management is
            // installed, and only for a partial collection with at least one selected job; an
            // empty selectedJobs prints no heading.
            if (!GlobalCache.Instance.IsHyperVHostInstalled && !GlobalCache.Instance.IsHyperVManagementInstalled)
            {
                if (!so.collectEntireAgentFolder && so.selectedJobs.Any())
                {
                    GlobalCache.Instance.Logger.Info("The following jobs have been selected: ");
                    foreach (Job job in so.selectedJobs)
                        GlobalCache.Instance.Logger.Info("    {0}", job.Name);
                }
            }

            // This heading is written unconditionally, so it appears even when none of the groups
            // below has anything set.
            GlobalCache.Instance.Logger.Info("The following options have been selected: ");

            // When collectEntireAgentFolder is set, this whole group is skipped even if individual
            // standard flags are set; otherwise the heading needs at least one of the eight flags
            // listed.
            if (!so.collectEntireAgentFolder && (so.collectCFG || so.collectVVC || so.collectVPR || so.collectVPB || so.collectALT || so.collectAgentServiceLog || so.collectTaskLog || so.collectScheduleRan))
            {
                GlobalCache.Instance.Logger.Info("    Standard Agent Forensics: ");
                if (so.collectCFG) GlobalCache.Instance.Logger.Info("        CFG Files");
                if (so.collectVVC) GlobalCache.Instance.Logger.Info("        VVC Files");
                if (so.collectVPR) GlobalCache.Instance.Logger.Info("        VPR Files");
                if (so.collectVPB) GlobalCache.Instance.Logger.Info("        VPB Files");
                if (so.collectALT) GlobalCache.Instance.Logger.Info("        ALT Files");
                if (so.collectAgentServiceLog) GlobalCache.Instance.Logger.Info("        BUAgent/VVAgent services logs");
                if (so.collectTaskLog) GlobalCache.Instance.Logger.Info("        Task logs");
                if (so.collectScheduleRan) GlobalCache.Instance.Logger.Info("        Schedule.ran");
            }

            // The negated AND chain is true when any one of these flags is set, or when
            // collectWinccForensics is. For example, with only collectReg set, the outer
            // expression is true and the heading plus the Registry line are printed.
            // collectEntireAgentFolder is part of the chain, so choosing it alone still opens this
            // group.
            if (!(
                   !so.collectEvtApp &&
                   !so.collectEvtSec &&
                   !so.collectEvtSys &&
                   !so.collectEvtSmbClient &&
                   !so.collectMsinfo &&
                   !so.collectReg &&
                   !so.collectInstallUpgradeLog &&
                   !so.collectCat &&
                   !so.collectDta &&
                   !so.collectXml &&
                   !so.collectMountVol &&
                   !so.collectSynch &&
                   !so.collectDumps &&
                   !so.collectScheduleScripts &&
                   !so.collectBinaries &&
                   !so.collectVss &&
                   !so.collectPartitionInfo &&
                   !so.collectVShadow &&
                   !so.collectEntireAgentFolder &&
                   !so.collectInstalledApps &&
                   !so.collectScheduledTasks) ||
                 so.collectWinccForensics)
            {
                GlobalCache.Instance.Logger.Info("    Additional Agent Forensics: ");
                if (so.collectEvtApp) GlobalCache.Instance.Logger.Info("        Windows Application Log");
                if (so.collectEvtSec) GlobalCache.Instance.Logger.Info("        Windows Security Log");
                if (so.collectEvtSys) GlobalCache.Instance.Logger.Info("        Windows System Log");
                if (so.collectEvtSmbClient) GlobalCache.Instance.Logger.Info("        Windows SMBClient Logs");
                if (so.collectMsinfo) GlobalCache.Instance.Logger.Info("        MSinfo");
                if (so.collectReg) GlobalCache.Instance.Logger.Info("        Registry");

                // With the entire agent folder chosen, the eight folder-based items are replaced
                // by a single Entire Agent Folder line, whatever their own flags say.
                if (!so.collectEntireAgentFolder)
                {
                    if (so.collectInstallUpgradeLog) GlobalCache.Instance.Logger.Info("        Install/Upgrade logs");
                    if (so.collectCat) GlobalCache.Instance.Logger.Info("        CAT Files");
                    if (so.collectDta) GlobalCache.Instance.Logger.Info("        DTA Files");
                    if (so.collectXml) GlobalCache.Instance.Logger.Info("        XML Files");
                    if (so.collectSynch) GlobalCache.Instance.Logger.Info("        Synch files");
                    if (so.collectDumps) GlobalCache.Instance.Logger.Info("        Dump Files");
                    if (so.collectScheduleScripts) GlobalCache.Instance.Logger.Info("        Schedule Script Folder");
                    if (so.collectBinaries) GlobalCache.Instance.Logger.Info("        Binaries");
                }
                else
                    GlobalCache.Instance.Logger.Info("        Entire Agent Folder");

                if (so.collectMountVol) GlobalCache.Instance.Logger.Info("        Mountvol output");
                if (so.collectVss) GlobalCache.Instance.Logger.Info("        VSS info");
                if (so.collectPartitionInfo) GlobalCache.Instance.Logger.Info("        Partition info");
                if (so.collectVShadow) GlobalCache.Instance.Logger.Info("        VShadow output");
                if (so.collectInstalledApps) GlobalCache.Instance.Logger.Info("        Installed applications");
                if (so.collectScheduledTasks) GlobalCache.Instance.Logger.Info("        Scheduled Tasks");
                if (so.collectWinccForensics) GlobalCache.Instance.Logger.Info("        WinCC forensics");
            }

            // Any of the five plugin flags opens this group; the item lines print in a different
            // order from the condition, with cluster info last.
            if (so.collectSqlErrorLog || so.collectExchangeRoles || so.collectClusterInfo || so.collectHyperVhost || so.collectHyperVmanagement)
            {
                GlobalCache.Instance.Logger.Info("    Plugin Specific Forensics: ");
                if (so.collectSqlErrorLog) GlobalCache.Instance.Logger.Info("        SQL Error Logs");
                if (so.collectExchangeRoles) GlobalCache.Instance.Logger.Info("        Exchange Server Info");
                if (so.collectHyperVhost) GlobalCache.Instance.Logger.Info("        Hyper-V host");
                if (so.collectHyperVmanagement) GlobalCache.Instance.Logger.Info("        Hyper-V management");
                if (so.collectClusterInfo) GlobalCache.Instance.Logger.Info("        Cluster Info");
            }

            // Each custom folder entry is printed as given, one per line; an empty list prints no
            // heading.
            if (so.customFolders.Any())
            {
                GlobalCache.Instance.Logger.Info("    Custom Folders:");
                foreach (var dir in so.customFolders)
                {
                    GlobalCache.Instance.Logger.Info($"        {dir}");
                }
            }
        }

        /// <summary>
        /// Because CancelReason is global, once any cancel reason is stored, every later target is
        /// reported as not or partially collected, whatever happened with that target itself.
        /// </summary>
        public static void LogCollectionResult(string collectionTarget)
        {
            if (GlobalCache.Instance.CancelReason == VELDANIAEnum.CancelReason.None)
                GlobalCache.Instance.Logger.Info($"\'{collectionTarget}\' collected successfully");
            else
                GlobalCache.Instance.Logger.Info($"\'{collectionTarget}\' isn\'t collected or partially collected");
        }

        public static void Finish()
        {
            // Each listed reason maps to one line: only None logs at Info level, the interruptions
            // log as warnings, and a value matched by no case writes nothing.
            switch (GlobalCache.Instance.CancelReason)
            {
                case VELDANIAEnum.CancelReason.None:
                    GlobalCache.Instance.Logger.Info("Forensics collection completed!");
                    break;
                case VELDANIAEnum.CancelReason.Cancel:
                    GlobalCache.Instance.Logger.Warn("Forensics collection has been cancelled. Resulted zip may contain not all selected forensics.");
                    break;
                case VELDANIAEnum.CancelReason.LackOfFreeSpace:
                    // The quoted threshold comes from GlobalCache.MinFreeSpaceGB, so the message
                    // shows whatever value the cache holds when Finish runs.
                    GlobalCache.Instance.Logger.Warn($"Forensics collection interrupted due to a lack of free space, current amount of free space is less than {GlobalCache.Instance.MinFreeSpaceGB} GB. Resulted zip may contain not all selected forensics.");
                    break;
                case VELDANIAEnum.CancelReason.NotAvailableSpaceToCompress:
                    GlobalCache.Instance.Logger.Warn($"Forensics collection interrupted: not enough free space to compress forensics.");
                    break;
            }
        }
    }
}
