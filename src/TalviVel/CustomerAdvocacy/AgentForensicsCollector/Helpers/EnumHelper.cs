namespace TalviVel.CustomerAdvocacy.AgentForensicsCollector.Helpers.EnumHelper.Cluster
{
    /// <summary>
    /// Values of the MSCluster_Resource ResourceClass property.
    /// </summary>
    public enum ResourceClassEnum
    {
        Unknown = 0,
        Storage = 1,
        Network = 2,
        User = 32768
    }

    /// <summary>
    /// Values of the MSCluster_Resource State property.
    /// </summary>
    public enum StateEnum
    {
        Unknown = -1,
        Inherited = 0,
        Initializing = 1,
        Online = 2,
        Offline = 3,
        Failed = 4,
        Pending = 128,
        OnlinePending = 129,
        OfflinePending = 130
    }
}
