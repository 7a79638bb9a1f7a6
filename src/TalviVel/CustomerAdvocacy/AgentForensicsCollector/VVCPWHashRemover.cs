using System;
using System.Text.RegularExpressions;
using System.IO;

namespace TalviVel.CustomerAdvocacy.AgentForensicsCollector
{
    class VvcPwHashRemover
    {
        public static void removePasswordHash(FileInfo VvcFile)
        {
            if (VvcFile == null) return;                        // File description was empty
            if (String.IsNullOrEmpty(VvcFile.FullName)) return; // No filename in FileInfo
            if (!VvcFile.Exists) return;                        // It's not a file or not exists

            try
            {
                // Read all the text of the file
                string strVvcFile = File.ReadAllText(VvcFile.FullName);
                // Since the line below can be a single line (with newline symbols) 
                // or a 2-lines long string, we must be prepared for both
                string strSanitized = Regex.Replace(strVvcFile, @"(?<=(Enc_Password|Password) *= *)([0-9a-fA-F]{64}|[0-9a-fA-F]{63}""-[\n\r]{1,2}""[0-9a-fA-F])", "This password was removed by VELDANIA\"");
                // File.WriteAllText will close the handle automatically
                File.WriteAllText(VvcFile.FullName, strSanitized);
            }
            catch (Exception ex)
            {
                // Failures are logged and swallowed, so the file may stay unchanged while
                // collection goes on.
                GlobalCache.Instance.Logger.Error("Unexpected error during removing .vvc files' password");
                GlobalCache.Instance.Logger.Error(ex);
            }

        }
    }
}
