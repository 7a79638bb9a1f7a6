using System.IO;

namespace TalviVel.CustomerAdvocacy.AgentForensicsCollector.Properties
{
    /// <summary>
    /// The bundled libraries' DLLs, embedded at build time from the restored packages
    /// (see VELDANIA.csproj) under these names.
    /// </summary>
    internal static class Resources
    {
        internal static byte[] NLog { get { return Read("NLog"); } }

        internal static byte[] DotNetZip { get { return Read("DotNetZip"); } }

        internal static byte[] Renci_SshNet { get { return Read("Renci_SshNet"); } }

        private static byte[] Read(string name)
        {
            using (Stream stream = typeof(Resources).Assembly.GetManifestResourceStream(name))
            using (var buffer = new MemoryStream())
            {
                stream.CopyTo(buffer);
                return buffer.ToArray();
            }
        }
    }
}
