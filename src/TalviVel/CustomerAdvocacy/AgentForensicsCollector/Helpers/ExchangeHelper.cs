/*
 * Tells whether Exchange is installed and its major version from the local machine registry. It
 * also runs Exchange cmdlets in a powershell process, with the output written to a file. Cmdlet
 * text is put inside a script that first loads the Exchange 2010 management snap-in. Database
 * commands take GlobalCache's server name and add the public-folder query only for versions up to
 * 14.
 */
using Microsoft.Win32;

using System.Security.AccessControl;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Management;
using System.Text.RegularExpressions;
using TalviVel.CustomerAdvocacy.AgentForensicsCollector.Data_Objects;

namespace TalviVel.CustomerAdvocacy.AgentForensicsCollector.Helpers
{
    public class ExchangeHelper
    {
        private static readonly string exchangeServerRegistryKey_ = @"SOFTWARE\Microsoft\ExchangeServer";
        private static readonly string powershell_ = "powershell";
        /// <summary>
        /// The doubled braces produce literal braces after string.Format. For example, the cmdlet
        /// "Get-ExchangeServer | Format-List" becomes -command "&amp; {Add-PSSnapin
        /// Microsoft.Exchange.Management.PowerShell.E2010; Get-ExchangeServer | Format-List}".
        /// </summary>
        private static readonly string powershellArgs_ = @"-command ""& {{Add-PSSnapin Microsoft.Exchange.Management.PowerShell.E2010; {0}}}""";
        private static readonly string powershellGetMailboxDatabase_ = @"Get-MailboxDatabase -Server {0} -Status | Format-List Identity,Guid,mounted,AllowFileRestore";
        private static readonly string powershellGetMailboxDatabaseCopyStatus_ = @"Get-MailboxDatabaseCopyStatus -Server {0} | Format-List identity,status,ContentIndexState,ActiveCopy,ErrorMessage";
        private static readonly string powershellGetPublicFolderDatabaseStatus_ = @"Get-PublicFolderDatabase -Server {0} -Status | Format-List Identity,Guid,mounted,CircularLoggingEnabled";

        public static bool IsExchangeInstalled()
        {
            using (RegistryKey key = Registry.LocalMachine.OpenSubKey(exchangeServerRegistryKey_))
                return key != null;
        }

        public static int? GetExchangeVersion()
        {
            // Matches a subkey named "v" plus one or two digits, ignoring case. "v14" gives 14 and
            // "V8" gives 8, while "v100" and "v14a" do not match.
            Regex regex = new Regex(@"^v\d\d?$", RegexOptions.IgnoreCase);
            string versionKey;
            using (RegistryKey key = Registry.LocalMachine.OpenSubKey(exchangeServerRegistryKey_))
                versionKey = key.GetSubKeyNames().FirstOrDefault(k => regex.IsMatch(k));
            if (!string.IsNullOrEmpty(versionKey))
            {
                string v = versionKey.Substring(1, versionKey.Length - 1);
                if (!string.IsNullOrEmpty(v))
                {
                    int version;
                    if (int.TryParse(v, out version))
                    {
                        return version;
                    }
                }
            }

            return null;
        }

        public static void CollectExchangeServerInfo(string output_file)
        {
            RunCmdLet("Get-ExchangeServer | Format-List", output_file);
        }

        public static void CollectDatabaseStatuses(string output_file)
        {
            // The cmdlets are joined with semicolons into one script, so they run in one
            // powershell process and their output goes to one file.
            string cmdlet = string.Format("{0};{1}", string.Format(powershellGetMailboxDatabase_, GlobalCache.Instance.ServerName),
                                                     string.Format(powershellGetMailboxDatabaseCopyStatus_, GlobalCache.Instance.ServerName));

            // for 2007 and 2010 version
            if (GlobalCache.Instance.ExchangeVersion.HasValue && GlobalCache.Instance.ExchangeVersion.Value <= 14)
            {
                cmdlet = string.Format("{0};{1}", cmdlet, string.Format(powershellGetPublicFolderDatabaseStatus_, GlobalCache.Instance.ServerName));
            }

            RunCmdLet(cmdlet, output_file);
        }

        private static void RunCmdLet(string cmdlet, string output_file)
        {
            string arguments = string.Format(powershellArgs_, cmdlet);
            EnvHelper.RunProcess(powershell_, arguments, output_file);
        }
    }
}
