/*
 * Identifies a job by its Name and VirtualVolume, both compared without regard to case, with a
 * null and an empty VirtualVolume counted as the same. GetHashCode follows the same rule, so Jobs
 * behave consistently as dictionary keys or set members.
 */
using System;

namespace TalviVel.CustomerAdvocacy.AgentForensicsCollector.Data_Objects
{
    public class Job
    {
        public string Name { get; set; }
        public string VirtualVolume { get; set; }

        public override bool Equals(object obj)
        {
            Job other = obj as Job;
            if (other != null)
            {
                // For example, Name "Daily" with a null VirtualVolume equals Name "DAILY" with
                // VirtualVolume "".
                return string.Equals(other.Name, this.Name, StringComparison.InvariantCultureIgnoreCase) &&
                    (string.IsNullOrEmpty(other.VirtualVolume) && string.IsNullOrEmpty(this.VirtualVolume) ||
                    string.Equals(other.VirtualVolume, this.VirtualVolume, StringComparison.InvariantCultureIgnoreCase));
            }
            // Null and any object that is not a Job are never equal.
            return false;
        }

        /// <summary>
        /// Hashes what Equals compares, so two Jobs that are Equal hash alike.
        /// </summary>
        public override int GetHashCode()
        {
            return StringComparer.InvariantCultureIgnoreCase.GetHashCode(this.Name ?? string.Empty) ^
                StringComparer.InvariantCultureIgnoreCase.GetHashCode(this.VirtualVolume ?? string.Empty);
        }
    }
}
