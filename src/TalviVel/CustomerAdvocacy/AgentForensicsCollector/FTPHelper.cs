using System;
using System.IO;
using System.Security.Cryptography;
using Renci.SshNet;

namespace TalviVel.CustomerAdvocacy.AgentForensicsCollector
{
    internal class FtpHelper
    {
        /// <summary>
        /// The remote host, its host key, account and folder are fixed here; uploadToTalviVel takes
        /// no overrides, so a different server needs a change to these fields.
        /// </summary>
        private static string ftpServer = "sftp.forensics-upload.example";
        /// <summary>
        /// SHA256 fingerprint of the server's host key, as ssh-keygen -l shows it. A server with
        /// another key is refused before the account's password is sent.
        /// </summary>
        private static string ftpServerHostKey = "SHA256:pz4r993MWV8mdj1SqZGkMBXSal/NfITw+j6t+K7TRY8";
        private static string ftpServerUserName = "<SFTP_USER>";
        private static string ftpServerPassword = "<SFTP_PASSWORD>";
        private static int defaultSftpPort = 22;                    
        private static string ftpForensicsPath = "/TalviVelVELDANIA";
        /// <summary>
        /// Used as the SSH connection timeout, so a stalled connect can block the caller for up to
        /// a day.
        /// </summary>
        private static int timeoutHours = 24;

        public static void uploadToTalviVel(string fileFullPath)
        {
            var connectionInfo = new PasswordConnectionInfo(ftpServer, defaultSftpPort, ftpServerUserName, ftpServerPassword)
            {
                Timeout = System.TimeSpan.FromHours(timeoutHours)
            };

            using (var sftp = new SftpClient(connectionInfo))
            using (var sha256 = SHA256.Create())
            {
                sftp.HostKeyReceived += (sender, e) => e.CanTrust = ftpServerHostKey == "SHA256:" + Convert.ToBase64String(sha256.ComputeHash(e.HostKey)).TrimEnd('=');
                sftp.Connect();


                // If Connect returns without a live session, the upload is skipped silently and no
                // error reaches the caller.
                if (sftp.IsConnected)
                {
                    // The upload folder is created on first use so the first upload to a new
                    // account does not fail.
                    if (!sftp.Exists(ftpForensicsPath))
                    {
                        sftp.CreateDirectory(ftpForensicsPath);
                    }

                    using (var fileStream = System.IO.File.OpenRead(fileFullPath))
                    {
                        sftp.ChangeDirectory(ftpForensicsPath);

                        var fileName = Path.GetFileName(fileFullPath);
                        // The remote name is the bare local file name, so uploading the same name
                        // twice targets the same remote file.
                        sftp.UploadFile(fileStream, fileName);
                    }
                }

                sftp.Disconnect();
            }
        }
    }
}
