/*
 * Finds SQL Server error log locations from the local machine registry. GetSqlInstances reads the
 * instance ids stored as value data under the instance-names key. GetSqlErrorLogPaths then
 * searches each id's startup parameters for the value that begins with -e.
 */
using System.Collections.Generic;
using System.Linq;
using Microsoft.Win32;

namespace TalviVel.CustomerAdvocacy.AgentForensicsCollector.Helpers
{
    public class SqlServerHelper
    {
        private static readonly string sqlInstancesRegistryKey_ = @"SOFTWARE\Microsoft\Microsoft SQL Server\Instance Names\SQL";
        private static readonly string sqlErrorLogRegistryKey_  = @"SOFTWARE\Microsoft\Microsoft SQL Server\{0}\MSSQLServer\Parameters";
        private static readonly string sqlErrorLogPathAttribute = @"-e";

        public static IEnumerable<string> GetSqlInstances()
        {

             var values = new List<object>();
             using (RegistryKey key = Registry.LocalMachine.OpenSubKey(sqlInstancesRegistryKey_))
             {
                 string[] valueNames = key.GetValueNames();
                 values = valueNames.Select(name => key.GetValue(name)).ToList();
             }
             // Values that are not strings, or are empty, are dropped.
             var result = values.Select(o => o as string).Where(s => !string.IsNullOrEmpty(s));
            return result;
        }

        public static Dictionary<string, string> GetSqlErrorLogPaths(IEnumerable<string> instances)
        {
            var result = new Dictionary<string, string>();
            foreach (var instance in instances)
            {
                // The instance id fills the {0} placeholder in the parameters key path.
                using (RegistryKey key = Registry.LocalMachine.OpenSubKey(string.Format(sqlErrorLogRegistryKey_, instance)))
                {
                    string[] valueNames = key.GetValueNames();
                    foreach (var valueName in valueNames)
                    {
                        var value = key.GetValue(valueName) as string;
                        // The prefix test ignores case, so -E also matches; because of the break,
                        // only the first matching value per instance is used.
                        if (!string.IsNullOrEmpty(value) && value.StartsWith(sqlErrorLogPathAttribute, System.StringComparison.InvariantCultureIgnoreCase))
                        {
                            // Stripping the two-character prefix turns "-eD:\Logs\ERRORLOG" into
                            // "D:\Logs\ERRORLOG"; a repeated instance in the input makes
                            // Dictionary.Add throw.
                            result.Add(instance, value.Substring(sqlErrorLogPathAttribute.Length, value.Length - sqlErrorLogPathAttribute.Length));
                            break;
                        }
                    }
                }
            }
            return result;
        }
    }
}
