/*
 * Static helpers for a forensics collection: finding job files, copying folders with each file
 * scrubbed, running console tools, writing embedded library DLLs to disk and watching free disk
 * space. They share state through GlobalCache.Instance. ForensicsFolderPath and MinFreeSpace feed
 * the space checks, the space checks write CancelReason, and copyDirectory reads it before each
 * file, so a cancel stops further copying. Errors on single files go to the same cache's Logger
 * instead of ending the copy.
 */
using TalviVel.CustomerAdvocacy.AgentForensicsCollector.Data_Objects;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Security.AccessControl;
using System.Security.Principal;
using TalviVel.CustomerAdvocacy.AgentForensicsCollector.Helpers;
using TalviVel.CustomerAdvocacy.AgentForensicsCollector.Properties;
using Renci.SshNet;
using Ionic.Zip;
using System.Net;

namespace TalviVel.CustomerAdvocacy.AgentForensicsCollector
{
    class EnvHelper
    {
        /// <summary>
        /// In some cases .NET can't cast localhost string, we need to avoid not needed exception
        /// </summary>
        public static string getHostName()
        {
            string hostname = "";
            try
            {
                // Resolving "localhost" through DNS yields the machine's name; any failure falls
                // back to the local host name call, so the first lookup never throws out of this
                // method.
                hostname = Dns.GetHostEntry("localhost").HostName;
            }
            catch
            {
                hostname = Dns.GetHostName();
            }
            return hostname;
        }
        
        /// <summary>
        /// By default forensics folder has restricted premissions, but diskshadow can't create and delete vssbalc.vss there,
        /// so we need to manually allow there premissions to diskshadow to remove that file. Diskshadow runs under this
        /// program's account, so only that account is allowed.
        /// </summary>
        /// <param name="folder"></param>
        public static void allowAccountOnFolder(string folder)
        {
            // Grants full control to the user the process runs as; the three-argument constructor
            // sets no inheritance flags, so the rule covers the folder itself, not files or
            // subfolders created under it.
            var account = WindowsIdentity.GetCurrent().User;
            var fsRule = new FileSystemAccessRule(account, FileSystemRights.FullControl, AccessControlType.Allow);
            var dirInfo = new DirectoryInfo(folder);
            var directorySecurity = dirInfo.GetAccessControl();
            // AddAccessRule merges the rule into the folder's existing ACL entries, and nothing
            // changes on disk until SetAccessControl writes it back.
            directorySecurity.AddAccessRule(fsRule);
            dirInfo.SetAccessControl(directorySecurity);
        }
               
        public static IEnumerable<Job> GetJobs()
        {
            var folder = new DirectoryInfo(GlobalCache.Instance.AgentDir);
            // Jobs in the agent folder carry only a name: "Nightly.vvc" becomes Name "Nightly";
            // Global.vvc is skipped in any letter case.
            FileInfo[] _info = folder.GetFiles("*.VVC");
            var _jobList = _info.Where(f => !string.Equals(f.Name, "Global.vvc", StringComparison.InvariantCultureIgnoreCase))
                                .Select(f => new Job()
                                    {
                                        Name = Path.GetFileNameWithoutExtension(f.Name)
                                    }).ToList();

            var _drives = DriveInfo.GetDrives();
            foreach (DriveInfo drive in _drives)
            {
                if (string.Equals("fixed", drive.DriveType.ToString(), StringComparison.InvariantCultureIgnoreCase))
                {
                    if (System.IO.Directory.Exists(System.IO.Path.Combine(drive.Name, "TalviVel_Shared")))
                    {
                        var _sharedFolder = new DirectoryInfo(Path.Combine(drive.Name, "TalviVel_Shared"));
                        FileInfo[] _foundFiles = _sharedFolder.GetFiles("*.VVC");
                        // Jobs from a fixed drive's shared folder also record that drive's root,
                        // so a Daily.vvc found there on D: gets VirtualVolume "D:\"; a name found
                        // in several places yields several jobs, since nothing removes duplicates.
                        _jobList.AddRange(_foundFiles.Where(f => !string.Equals(f.Name, "Global.vvc", StringComparison.InvariantCultureIgnoreCase))
                                                  .Select(f => new Job()
                                                      {
                                                          Name = Path.GetFileNameWithoutExtension(f.Name),
                                                          VirtualVolume = drive.Name
                                                      }));
                    }
                }
            }
            return _jobList;
        }

        public static void copyDirectory(string sourceDir, string destDir, bool copySubDirs, params string[] searchPatterns)
        {
            // Get the subdirectories for the specified directory.
            var dir = new DirectoryInfo(sourceDir);

            // A missing source throws, unlike the per-file copy errors below, which are only
            // logged; in a recursive call this ends the parent's subfolder loop.
            if (!dir.Exists)
                throw new Exception(string.Format("Source directory \"{0}\" does not exist.", sourceDir));
            // If the destination directory doesn't exist then create it
            if (Directory.Exists(destDir) == false)
                Directory.CreateDirectory(destDir);

            FileInfo[] files = new FileInfo[0];
            // Each pattern adds the files it matches; a null or empty pattern list copies every
            // file in the folder.
            if (searchPatterns != null && searchPatterns.Length > 0)
            {
                foreach (string searchPattern in searchPatterns)
                {
                    files = files.Union(dir.GetFiles(searchPattern)).ToArray();
                }
            }
            else
            {
                files = dir.GetFiles();
            }
            // Get the files in the directory and copy them to the new location.
            foreach (FileInfo file in files)
            {
                string temppath = Path.Combine(destDir, file.Name);

                try
                {
                    // Once CancelReason leaves None, the remaining files are skipped, though the
                    // loop and the subfolder recursion still run and create empty target folders.
                    if (GlobalCache.Instance.CancelReason == VELDANIAEnum.CancelReason.None)
                    {
                        CopyTo(file, temppath, true);
                    }
                }
                catch (PathTooLongException)
                {
                    GlobalCache.Instance.Logger.Error(string.Format("Unable to copy file (Path is too long): {0}", temppath));
                }
                catch (Exception ex)
                {
                    GlobalCache.Instance.Logger.Error(string.Format("Unable to copy file {0}: {1}", temppath, ex.ToString()));
                }
            }
            // If copying subdirectories, copy them and their contents to new location.
            if (copySubDirs)
            {
                // Get the subdirectories for the specified directory.
                DirectoryInfo[] dirs = new DirectoryInfo(sourceDir).GetDirectories();
                foreach (DirectoryInfo subdir in dirs)
                {
                    // Subfolders are recreated under the target and copied with the same patterns,
                    // so patterns filter files at every level but never skip a folder.
                    string temppath = Path.Combine(destDir, subdir.Name);
                    Directory.CreateDirectory(temppath);
                    copyDirectory(subdir.FullName, temppath, copySubDirs, searchPatterns);
                }
            }
        }

        public static void CopyTo(FileInfo sourceFile, string targetFileName, bool overwrite = false)
        {
            // Copy exceptions propagate to the caller; copyDirectory catches and logs them.
            sourceFile.CopyTo(targetFileName, overwrite);

            // A copy that cannot be scrubbed is deleted, so the collection keeps only scrubbed
            // files; the source stays untouched.
            if (!ScrubHelper.ScrubFileInfo(targetFileName))
            {
                GlobalCache.Instance.Logger.Warn(string.Format("Couldn't scrub the file '{0}', removing it from collection...", sourceFile.FullName));
                File.Delete(targetFileName);
            }
        }
        
        /// <summary>
        /// Starts console process and waits for exit
        /// </summary>
        /// <param name="appName"></param>
        /// <param name="args"></param>
        public static void RunProcess(string appName, string args, string output = "")
        {
            // The forensics folder's ACL gains a rule for this account before every start,
            // whatever tool is launched.
            EnvHelper.allowAccountOnFolder(GlobalCache.Instance.ForensicsFolderPath);

            var pi = new ProcessStartInfo(appName, args);
            pi.CreateNoWindow = true;
            pi.WindowStyle = ProcessWindowStyle.Hidden;
            pi.UseShellExecute = false;
            // An empty output path leaves the child's standard output unredirected, and no file is
            // written.
            pi.RedirectStandardOutput = !string.IsNullOrEmpty(output);// should we need to retrieve standard output?

            using (Process proc = Process.Start(pi))
            {
                if (pi.RedirectStandardOutput)
                {
                    using (StreamWriter sw = new StreamWriter(output))
                    {
                        // Reading all output before WaitForExit matters: waiting first could hang
                        // once the child fills the redirected pipe buffer. The output file is
                        // overwritten, not appended.
                        sw.Write(proc.StandardOutput.ReadToEnd());
                    }
                }
                proc.WaitForExit();
            }
        }
       
        /// <summary>
        /// Make it public in case we decide to distribute application inpackage somewhere separatnsly
        /// </summary>
        public static void ExtractNLog()
        {
            // Written to the working directory, not the executable's folder, and only when no file
            // of that name exists, so an existing DLL is kept as is; the two methods below work
            // the same way.
            var curDir = System.IO.Directory.GetCurrentDirectory();
            string file = Path.Combine(curDir, "NLog.dll");
            if (!File.Exists(file))
            {
                File.WriteAllBytes(file, Resources.NLog);
            }
        }

        /// <summary>
        /// Make it public in case we decide to distribute application inpackage somewhere separatnsly
        /// </summary>
        public static void ExtractDotNetZip()
        {
            var curDir = System.IO.Directory.GetCurrentDirectory();
            string file = Path.Combine(curDir, "DotNetZip.dll");
            if (!File.Exists(file))
            {
                File.WriteAllBytes(file, Resources.DotNetZip);
            }
        }

        /// <summary>
        /// Make it public in case we decide to distribute application inpackage somewhere separatnsly
        /// </summary>
        public static void ExtractSshNet()
        {
            var curDir = System.IO.Directory.GetCurrentDirectory();
            string file = Path.Combine(curDir, "Renci.SshNet.dll");
            if (!File.Exists(file))
            {
                File.WriteAllBytes(file, Resources.Renci_SshNet);
            }
        }

        /// <summary>
        /// Checks every second whether there is enough free space on the forensics folder's drive
        /// until the collection is cancelled.
        /// </summary>
        public static void CheckAvailableSpaceAsync()
        {
            // GetPathRoot gives "C:\" for C:\Forensics\Run1, which matches DriveInfo.Name; a UNC
            // path matches no drive, so the method returns at once.
            var root = Path.GetPathRoot(GlobalCache.Instance.ForensicsFolderPath);
            var drives = DriveInfo.GetDrives();
            foreach (var drive in drives)
            {
                if (drive.IsReady && string.Equals(drive.Name, root, StringComparison.InvariantCultureIgnoreCase))
                {
                    // This loop blocks until CancelReason leaves None, whether set here or
                    // elsewhere, so the caller has to run it on its own thread.
                    while (GlobalCache.Instance.CancelReason == VELDANIAEnum.CancelReason.None)
                    {
                        // AvailableFreeSpace is queried anew on each read. With MinFreeSpace at
                        // 500 MB and 400 MB free, a 300 MB forensics folder gives LackOfFreeSpace,
                        // while a 600 MB one gives NotAvailableSpaceToCompress.
                        if (drive.AvailableFreeSpace < GlobalCache.Instance.MinFreeSpace)
                        {
                            GlobalCache.Instance.CancelReason = VELDANIAEnum.CancelReason.LackOfFreeSpace;
                            if (drive.AvailableFreeSpace < GetDirectorySize(GlobalCache.Instance.ForensicsFolderPath))
                            {
                                GlobalCache.Instance.CancelReason = VELDANIAEnum.CancelReason.NotAvailableSpaceToCompress;
                            }
                        }
                        else
                            System.Threading.Thread.Sleep(1000);
                    }
                    // The loop ends only once a reason is set, and the break stops the drive
                    // search there.
                    break;
                }
            }
        }

        /// <summary>
        /// Only checks if there is enough space to collect logs
        /// </summary>
        /// <returns></returns>
        public static bool CanStartCollection()
        {
            // The first ready drive whose name equals the folder's root decides the result.
            var root = Path.GetPathRoot(GlobalCache.Instance.ForensicsFolderPath);
            var drives = DriveInfo.GetDrives();
            foreach (var drive in drives)
            {
                if (drive.IsReady && string.Equals(drive.Name, root, StringComparison.InvariantCultureIgnoreCase))
                {
                    if (drive.AvailableFreeSpace < GlobalCache.Instance.MinFreeSpace)
                    {
                        // Only the low-space case records a reason; a missing drive returns false
                        // with CancelReason unchanged.
                        GlobalCache.Instance.CancelReason = VELDANIAEnum.CancelReason.LackOfFreeSpace;
                        return false;
                    }
                    else
                        return true;
                }
            }
            GlobalCache.Instance.Logger.Info("Unable to find the drive");
            return false;
        }

        public static bool DiskShadowAvailable()
        {
            var curDir = Environment.SystemDirectory;
            string diskShadow = Path.Combine(curDir, "diskshadow.exe");
            return File.Exists(diskShadow);
        }

        private static long GetDirectorySize(string directory)
        {
            long size = 0;
            // Sums every file under the folder and its subfolders; an unreadable subfolder makes
            // GetFiles throw, and the exception escapes to CheckAvailableSpaceAsync.
            string[] filePaths = Directory.GetFiles(directory, "*.*", SearchOption.AllDirectories);
            foreach (string item in filePaths)
            {
                FileInfo fi = new FileInfo(item);
                size += fi.Length;
            }
            return size;
        }
    }
}
