namespace TalviVel.CustomerAdvocacy.AgentForensicsCollector
{
    public class VELDANIAEnum
    {
        public enum CancelReason
        {
            /// <summary>
            /// Work in progress or no errors encouneled
            /// </summary>
            None,
            /// <summary>
            /// Not enough disk space
            /// </summary>
            LackOfFreeSpace,
            /// <summary>
            /// Not enough disk space to pack logs to archive
            /// </summary>
            NotAvailableSpaceToCompress,
            /// <summary>
            /// Cancelled by user
            /// </summary>
            Cancel
        }

    }
}
