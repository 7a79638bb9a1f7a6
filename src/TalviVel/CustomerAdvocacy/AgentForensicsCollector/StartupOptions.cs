/*
 * Gathers the collection choices as public fields of a struct: a zip folder path, one bool per
 * item to collect, the selected jobs and the custom folders. As a value type it is copied on
 * assignment, yet the two lists stay shared between copies.
 */
using System.Collections.Generic;
using System.Windows.Forms;

using TalviVel.CustomerAdvocacy.AgentForensicsCollector.Helpers;
using TalviVel.CustomerAdvocacy.AgentForensicsCollector.Data_Objects;

namespace TalviVel.CustomerAdvocacy.AgentForensicsCollector
{
    public struct StartupOptions
    {
        /// <summary>
        /// In a default instance this path and both lists are null and every flag is false.
        /// </summary>
        public string zipFileFolderPath;
        public bool collectVVC;
        public bool collectCFG;
        public bool collectVPR;
        public bool collectVPB;
        public bool collectALT;
        public bool collectXml;
        public bool collectSynch;
        public bool collectScheduleRan;
        public bool collectScheduleScripts;
        public bool collectAgentServiceLog;
        public bool collectTaskLog;
        public bool collectInstallUpgradeLog;
        public bool collectEvtApp;
        public bool collectEvtSec;
        public bool collectEvtSys;
        public bool collectEvtSmbClient;
        public bool collectCat;
        public bool collectDta;
        public bool collectMsinfo;
        public bool collectReg;
        public bool collectPartitionInfo;
        public bool collectVss;
        public bool collectVShadow;
        public bool collectDumps;
        public bool collectBinaries;
        public bool ftpToTalvivel;
        public bool collectEntireAgentFolder;
        public bool collectInstalledApps;
        public bool collectScheduledTasks;
        public bool collectMountVol;
        /// <summary>
        /// List lookups such as Contains use Job.Equals, so jobs match by Name and VirtualVolume
        /// regardless of case.
        /// </summary>
        public List<Job> selectedJobs;
        public bool collectSqlErrorLog;
        public bool collectExchangeRoles;
        public bool collectHyperVhost;
        public bool collectHyperVmanagement;
        public bool collectClusterInfo;
        public bool collectWinccForensics;
        public List<string> customFolders;

    }
}
