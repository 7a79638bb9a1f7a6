/*
 * Reads the cluster's resources from WMI and turns each into a ClusterResource. It also saves the
 * output of PowerShell cluster cmdlets to text files. GetClusterResources catches every exception
 * and returns what it has collected so far: an empty list when the MSCluster namespace cannot be
 * reached, or only the resources read before an error. Small converters turn null or unparseable
 * property values into an empty string, false, 0 or null, so a missing property does not stop the
 * mapping.
 */
using System.Collections.Generic;
using System.Management;
using System.IO;
using System;
using TalviVel.CustomerAdvocacy.AgentForensicsCollector.Data_Objects;

namespace TalviVel.CustomerAdvocacy.AgentForensicsCollector.Helpers
{
    public class ClusterHelper
    {
        public static IEnumerable<ClusterResource> GetClusterResources()
        {
            List<ClusterResource> list = new List<ClusterResource>();

            try
            {
                // Connects to the root\MSCluster namespace on the local machine; on a machine
                // without it, Connect throws and the outer catch returns the empty list.
                ManagementScope scope = new ManagementScope(String.Format(@"\root\{0}", "MSCluster"));
                scope.Connect();
                using (ManagementClass managementClass = new ManagementClass(scope, new ManagementPath("MSCluster_Resource"), null))
                {
                    managementClass.Get();
                    using (ManagementObjectCollection instances = managementClass.GetInstances())
                    {
                        foreach (ManagementBaseObject resource in instances)
                        {
                            ClusterResource res = new ClusterResource();
                            foreach (PropertyData property in resource.Properties)
                            {
                                // Property names are lowercased so they match whatever case WMI
                                // uses; properties not named below are ignored.
                                switch (property.Name.ToLower())
                                {
                                    case "caption":
                                        res.Caption = GetStrValue(property.Value);
                                        break;
                                    case "coreresource":
                                        res.CoreResource = GetBoolValue(property.Value);
                                        break;
                                    case "description":
                                        res.Description = GetStrValue(property.Value);
                                        break;
                                    case "flags":
                                        res.Flags = GetIntValue(property.Value);
                                        break;
                                    case "id":
                                        res.Id = GetStrValue(property.Value);
                                        break;
                                    case "isclustersharedvolume":
                                        res.IsClusterSharedVolume = GetBoolValue(property.Value);
                                        break;
                                    case "name":
                                        res.Name = GetStrValue(property.Value);
                                        break;
                                    case "ownergroup":
                                        res.OwnerGroup=GetStrValue(property.Value);
                                        break;
                                    case "ownernode":
                                        res.OwnerNode = GetStrValue(property.Value);
                                        break;
                                    case "quorumcapable":
                                        res.QuorumCapable = GetBoolValue(property.Value);
                                        break;
                                    case "registrycheckpoints":
                                        res.RegistryCheckpoints = GetStrArrayValue(property.Value);
                                        break;
                                    case "resourceclass":
                                        // Starts as Unknown. A value that fails to parse becomes 0
                                        // in GetIntValue, and that 0 is what is cast to the enum.
                                        EnumHelper.Cluster.ResourceClassEnum resourceClass = EnumHelper.Cluster.ResourceClassEnum.Unknown;
                                        try
                                        {
                                            resourceClass = (EnumHelper.Cluster.ResourceClassEnum)GetIntValue(property.Value);
                                        }
                                        catch { }
                                        res.ResourceClass = resourceClass;
                                        break;
                                    case "status":
                                        res.Status = GetStrValue(property.Value);
                                        break;
                                    case "state":
                                        // Same handling as ResourceClass: unparseable text becomes
                                        // 0 before the cast.
                                        EnumHelper.Cluster.StateEnum state = EnumHelper.Cluster.StateEnum.Unknown;
                                        try
                                        {
                                            state = (EnumHelper.Cluster.StateEnum)GetIntValue(property.Value);
                                        }
                                        catch { }
                                        res.State = state;
                                        break;
                                    case "type":
                                        res.Type = GetStrValue(property.Value);
                                        break;
                                }
                            }

                            // Each resource is added after all its properties are mapped, so
                            // properties WMI did not supply keep their default values.
                            list.Add(res);
                        }
                    }
                }
            }
            catch { }

            return list;
        }

        /// <summary>
        /// Each cmdlet runs in its own powershell process, one after another in the order listed.
        /// Each writes to its own file in targetFolder, for example Get-ClusterNode to
        /// ClusterNode.txt.
        /// </summary>
        public static void CollectClusterInfoFromPowershell(string targetFolder)
        {
            EnvHelper.RunProcess("powershell", "Get-Cluster", Path.Combine(targetFolder, "Cluster.txt"));
            EnvHelper.RunProcess("powershell", "Get-ClusterAccess", Path.Combine(targetFolder, "ClusterAccess.txt"));
            EnvHelper.RunProcess("powershell", "Get-ClusterGroup", Path.Combine(targetFolder, "ClusterGroup.txt"));
            EnvHelper.RunProcess("powershell", "Get-ClusterNetwork", Path.Combine(targetFolder, "ClusterNetwork.txt"));
            EnvHelper.RunProcess("powershell", "Get-ClusterNetworkInterface", Path.Combine(targetFolder, "ClusterNetworkInterface.txt"));
            EnvHelper.RunProcess("powershell", "Get-ClusterNode", Path.Combine(targetFolder, "ClusterNode.txt"));
            EnvHelper.RunProcess("powershell", "Get-ClusterQuorum", Path.Combine(targetFolder, "ClusterQuorum.txt"));
            // Pipes every resource into Get-ClusterParameter, so ClusterResource.txt holds the
            // parameters of all resources rather than the resource list.
            EnvHelper.RunProcess("powershell", "Get-ClusterResource | Get-ClusterParameter", Path.Combine(targetFolder, "ClusterResource.txt"));
            EnvHelper.RunProcess("powershell", "Get-ClusterResourceType", Path.Combine(targetFolder, "ClusterResourceType.txt"));
            EnvHelper.RunProcess("powershell", "Get-ClusterSharedVolume", Path.Combine(targetFolder, "ClusterSharedVolume.txt"));
        }

        private static string GetStrValue(object obj)
        {
            return obj != null ? obj.ToString() : string.Empty;
        }

        /// <summary>
        /// Gives null when the value is not a string sequence; a WMI string array qualifies.
        /// </summary>
        private static IEnumerable<string> GetStrArrayValue(object obj)
        {
            return obj as IEnumerable<string>;
        }

        /// <summary>
        /// bool.TryParse ignores case, so the WMI value true prints as "True" and parses to true;
        /// null becomes "" and gives false.
        /// </summary>
        private static bool GetBoolValue(object obj)
        {
            string strValue = GetStrValue(obj);

            bool bValue = false;
            if (!bool.TryParse(strValue, out bValue))
            {
                bValue = false;
            }

            return bValue;
        }

        /// <summary>
        /// Values that do not fit in int fail to parse and become 0. For example, 3000000000
        /// becomes 0, and so does an empty value.
        /// </summary>
        private static int GetIntValue(object obj)
        {
            string strValue = GetStrValue(obj);

            int nValue = 0;
            if (!int.TryParse(strValue, out nValue))
            {
                nValue = 0;
            }

            return nValue;
        }
    }
}
