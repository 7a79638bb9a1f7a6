/*
 * Detects the Hyper-V agent host and management components by whether their registry keys exist
 * under HKLM. Each check opens its key only to test for existence and disposes it right away.
 */
using Microsoft.Win32;

using System.Security.AccessControl;
using System.Management;
using TalviVel.CustomerAdvocacy.AgentForensicsCollector.Data_Objects;

namespace TalviVel.CustomerAdvocacy.AgentForensicsCollector.Helpers
{
    public class HyperVHelper
    {
        private static readonly string HyperVHostRegistryKey_ = @"SOFTWARE\Talvivel\InfoStage\Hyper-V Agent Host";
        private static readonly string HyperVManagementRegistryKey_ = @"SOFTWARE\Talvivel\InfoStage\Hyper-V Agent Management";

        public static bool IsHyperVHostInstalled()
        {
            using (RegistryKey key = Registry.LocalMachine.OpenSubKey(HyperVHostRegistryKey_))
                return key != null;
        }

        public static bool IsHyperVManagementInstalled()
        {
            using (RegistryKey key = Registry.LocalMachine.OpenSubKey(HyperVManagementRegistryKey_))
                return key != null;
        }
    }
}
