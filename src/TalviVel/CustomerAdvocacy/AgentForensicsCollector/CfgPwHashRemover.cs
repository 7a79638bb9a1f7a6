/*
 * Blanks password values in a configuration file in place by reading all its text, replacing
 * matches and writing it back. Null, nameless or missing files are skipped, and read or write
 * errors are logged, not thrown.
 */
using TalviVel.CustomerAdvocacy.AgentForensicsCollector.Helpers;
using System;
using System.IO;
using System.Text.RegularExpressions;

namespace TalviVel.CustomerAdvocacy.AgentForensicsCollector
{
    class CfgPwHashRemover
    {
        public static void removePasswordHash(FileInfo CfgFile)
        {
            if (CfgFile == null)
                return;
            if (string.IsNullOrEmpty(CfgFile.FullName))
                return;
            if (!CfgFile.Exists)
                return;
            try
            {
                string cfgContent = File.ReadAllText(CfgFile.FullName);
                // Only runs of exactly 310 characters from this set that directly follow a
                // Password$ or Enc_Password$ key and its quote, colon and space are replaced, each
                // with a fixed marker.
                string newContent = Regex.Replace(cfgContent, "(?<=((Enc_Password|Password)\\$\\\": \\\"))([0-9a-zA-Z\\/+=\",]{310})", "This string was removed by VELDANIA\"");
                File.WriteAllText(CfgFile.FullName, newContent);
            }
            catch (Exception ex)
            {
                GlobalCache.Instance.Logger.Error("Unexpected error during removing .cfg files' password");
                GlobalCache.Instance.Logger.Error(ex);
            }
        }
    }
}
