/*
 * Runs each registered scrubber that claims the file and reports whether every applied scrub
 * succeeded; the list holds only EmailScrubber.
 */
using System.Collections.Generic;
using TalviVel.CustomerAdvocacy.AgentForensicsCollector.Helpers.Scrubbers;

namespace TalviVel.CustomerAdvocacy.AgentForensicsCollector.Helpers
{
    public static class ScrubHelper
    {
        private static readonly List<IScrubber> scrubbers = new List<IScrubber>
        {
            new EmailScrubber()
        };

        public static bool ScrubFileInfo(string fileName)
        {
            var success = true;
            foreach (var scrubber in scrubbers)
            {
                // After the first failed scrub, success stays false and later scrubbers are
                // skipped; a file that no scrubber claims returns true.
                if (success && scrubber.NeedsScrubbing(fileName))
                {
                    success &= scrubber.Scrub(fileName);
                }
            }
            return success;
        }
    }
}
