/*
 * Removes email-like text from files whose extension is in a fixed list: NeedsScrubbing checks the
 * extension, and Scrub rewrites the file in place, replacing each match with a fixed quoted
 * notice.
 */
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;

namespace TalviVel.CustomerAdvocacy.AgentForensicsCollector.Helpers.Scrubbers
{
    public class EmailScrubber : IScrubber
    {
        public bool NeedsScrubbing(string fileName)
        {
            // The comparison ignores case, so "App.LOG" qualifies; a name without an extension
            // returns false.
            var extensions = new[] { ".log", ".xlog", ".cfg", ".vvc", ".vpb", ".vpr", ".vpo" };
            var currentFileExtension = Path.GetExtension(fileName);
            return !string.IsNullOrEmpty(currentFileExtension) && extensions.Any(e => string.Equals(e, currentFileExtension, System.StringComparison.InvariantCultureIgnoreCase));
        }

        public bool Scrub(string fileName)
        {
            bool replaced = false;
            if (File.Exists(fileName))
            {
                try
                {
                    string[] fileContent = File.ReadAllLines(fileName);
                    var newContent = new List<string>();
                    foreach (var content in fileContent)
                    {
                        // Matching is done line by line, so an address split across a line break
                        // is left as is; IgnoreCase lets the lower-case classes match upper-case
                        // letters too.
                        newContent.Add(Regex.Replace(content,
                            @"(?!\.)(""([^""\r\\]|\\[""\r\\])*""|([-a-z0-9!#$%&'*+/=?^_`{|}~]|[a-zA-Z\x7f-\xff]|(?<!\.)\.)*)(?<!\.)@[a-z0-9][\w\.-]*[a-z0-9]\.([a-z]|[a-zA-Z\x7f-\xff]*)[a-z\.]*([a-z]|[a-zA-Z\x7f-\xff]*)",
                            "\"This email address was removed by VELDANIA\"",
                            RegexOptions.IgnoreCase));
                    }
                    // WriteAllLines ends every line with the system newline, so the original line
                    // endings may change; a missing file or any read or write exception yields
                    // false.
                    File.WriteAllLines(fileName, newContent);
                    replaced = true;
                }
                catch 
                {
                    replaced = false;
                }
            }
            return replaced;
        }
    }
}
