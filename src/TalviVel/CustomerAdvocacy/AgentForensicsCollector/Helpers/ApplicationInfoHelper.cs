/*
 * Reads the running assembly, its version and its link time, and caches each one in a static field
 * after the first read. The link time comes from the timestamp in the assembly file's PE header,
 * turned into local time.
 */
using System;
using System.Reflection;
using System.IO;

namespace TalviVel.CustomerAdvocacy.AgentForensicsCollector.Helpers
{
    /// <summary>
    /// Utilities for dynamically retrieving information about the executing
    /// application.
    /// </summary>
    public static class ApplicationInfoHelper
    {
        #region Member Fields
        static Assembly executingAssembly;
        static Version executingAssemblyVersion;
        static DateTime? compileDate;
        #endregion
        #region Properties
        #region ExecutingAssembly
        public static Assembly ExecutingAssembly
        {
            get
            {
                // The ?? assignment caches the assembly on the first read; later reads reuse it.
                return executingAssembly
                    ?? (executingAssembly = Assembly.GetExecutingAssembly());
            }
        }
        #endregion
        #region ExecutingAssemblyVersion
        public static Version ExecutingAssemblyVersion
        {
            get
            {
                return executingAssemblyVersion
                    ?? (executingAssemblyVersion
                        = ExecutingAssembly.GetName().Version);
            }
        }
        #endregion
        #region CompileDate
        public static DateTime CompileDate
        {
            get
            {
                if (!compileDate.HasValue)
                {
                    // RetrieveLinkerTimestamp reads the assembly file from disk once; its result
                    // is kept for later reads.
                    compileDate = RetrieveLinkerTimestamp(ExecutingAssembly.Location);
                }
                return compileDate ?? default(DateTime);
            }
        }
        #endregion
        #endregion

        #region Utilities
        /// <summary>
        /// By the PE format, the 4 bytes at offset 60 hold the position of the "PE\0\0" signature.
        /// The link timestamp sits 8 bytes after that, following the 4-byte signature, 2-byte
        /// Machine and 2-byte section count. The timestamp counts seconds since 1970-01-01 UTC. The
        /// header must lie within the first 2048 bytes read.
        /// </summary>
        private static DateTime RetrieveLinkerTimestamp(string filePath)
        {
            const int PeHeaderOffset = 60;
            const int LinkerTimestampOffset = 8;

            byte[] buffer = new byte[2048];
            using (FileStream stream =
                new FileStream(filePath, FileMode.Open, FileAccess.Read))
            {
                stream.Read(buffer, 0, buffer.Length);
            }

            int location = BitConverter.ToInt32(buffer, PeHeaderOffset);
            int secondsSince1970 = BitConverter.ToInt32(buffer,
                location + LinkerTimestampOffset);
            DateTime retValue = new DateTime(1970, 1, 1, 0, 0, 0)
                .AddSeconds(secondsSince1970);

            // Adds the local UTC offset in force at that date, turning the UTC value into local
            // time.
            TimeSpan offsetFromUtc = TimeZone.CurrentTimeZone.GetUtcOffset(retValue);
            return retValue.Add(offsetFromUtc);
        }
        #endregion
    }
}
