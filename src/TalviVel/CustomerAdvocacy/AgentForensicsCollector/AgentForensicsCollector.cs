/*
 * Turns command-line switches into eight collection flags, runs a ForensicsCollector built from
 * them, then waits for a key press before calling cleanup on it. Each token after a slash selects
 * one flag, and with no arguments a fixed default set is used. Exceptions from construction or
 * from the run are printed to the console and do not stop the key prompt or the cleanup. A failure
 * inside cleanup is printed on its own.
 */
using TalviVel.CustomerAdvocacy.AgentForensicsCollector.Data_Objects;
using System;
using System.Diagnostics;
using TalviVel.CustomerAdvocacy.AgentForensicsCollector.Helpers;

namespace TalviVel.CustomerAdvocacy.AgentForensicsCollector
{
    class AgentForensicsCollector
    {        
        /// <summary>
        /// Not used anymore since UI was added.
        /// Might be used in case there might be no possibility to use UI
        /// </summary>
        /// <param name="args"></param>
        static void Main1(string[] args)
        {
            // Declared outside the try so the cleanup block after the catch can reach it; it stays
            // null if the constructor throws, and cleanup is then skipped.
            ForensicsCollector webForensicsCollector = null;
            try
            {
                if (args.Length > 0)
                {
                    bool blnCAT = false;
                    bool blnDTA = false;
                    bool blnREG = false;
                    bool blnMSINFO = false;
                    bool blnAPP = false;
                    bool blnSEC = false;
                    bool blnSYS = false;
                    bool blnSMB = false;

                    string argumentString = "";
                    foreach (string argument in args)
                    {
                        argumentString = argumentString + argument;
                    }
                    // Arguments are joined with no separator before splitting on '/', so tokens
                    // part only at slashes: {"/cat", "/reg"} gives "", "cat" and "reg", but
                    // {"cat", "reg"} gives "catreg", which matches nothing.
                    string[] parameters_array = argumentString.Split('/');
                    foreach (string s in parameters_array)
                    {
                        // Matching is exact after trimming and case-sensitive, so "CAT" sets no
                        // flag, and unknown tokens are ignored.
                        if (s.Trim() == "cat")
                            blnCAT = true;
                        if (s.Trim() == "dta")
                            blnDTA = true;
                        if (s.Trim() == "reg")
                            blnREG = true;
                        if (s.Trim() == "msinfo")
                            blnMSINFO = true;
                        if (s.Trim() == "app")
                            blnAPP = true;
                        if (s.Trim() == "sec")
                            blnSEC = true;
                        if (s.Trim() == "sys")
                            blnSYS = true;
                        if (s.Trim() == "smb")
                            blnSMB = true;
                    }
                    webForensicsCollector = new ForensicsCollector(blnCAT, blnDTA, blnREG,
                        blnMSINFO, blnAPP, blnSEC, blnSYS, blnSMB);
                }
                else
                {
                    // By position this turns on only the msinfo, app and sys flags.
                    webForensicsCollector = new ForensicsCollector(false, false, false, true, true, false, true, false);
                }
                webForensicsCollector.run();
            }
            catch (Exception ex)
            {
                Console.WriteLine(ex.Message);
                Console.WriteLine(ex.StackTrace);
            } 
            Console.WriteLine("Press any key to continue...");
            Console.ReadKey(true);
            try
            {
                if (webForensicsCollector != null)
                {
                    webForensicsCollector.cleanup();
                }
            }
            catch (Exception ex)
            {
                Console.WriteLine("Error: {0}", ex.Message);
            } 
        }
    }
}
