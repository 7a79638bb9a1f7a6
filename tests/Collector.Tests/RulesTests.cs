/*
 * Unit tests of single rules in the collector, with no window: job equality, the text dump of a
 * cluster resource, the email scrubber, the CFG and VVC password hash removers, and SQL Server
 * error log lookup in the registry. Only the SQL test depends on shared setup, reading Agent.Dir
 * so that Agent registers its two instances first.
 */
using System.IO;
using TalviVel.CustomerAdvocacy.AgentForensicsCollector;
using TalviVel.CustomerAdvocacy.AgentForensicsCollector.Data_Objects;
using TalviVel.CustomerAdvocacy.AgentForensicsCollector.Helpers;
using TalviVel.CustomerAdvocacy.AgentForensicsCollector.Helpers.EnumHelper.Cluster;
using TalviVel.CustomerAdvocacy.AgentForensicsCollector.Helpers.Scrubbers;
using Xunit;

namespace Collector.Tests
{
    public class RulesTests
    {
        [Fact]
        public void Jobs_Match_By_Name_Ignoring_Case_And_An_Empty_Volume_Matches_None()
        {
            // Names compare without case, and a null volume equals an empty one.
            Assert.True(new Job { Name = "Daily" }.Equals(new Job { Name = "DAILY", VirtualVolume = "" }));
            // Volumes are also compared without case.
            Assert.True(new Job { Name = "Daily", VirtualVolume = "e:\\" }.Equals(new Job { Name = "daily", VirtualVolume = "E:\\" }));
            // A set volume never equals a missing one.
            Assert.False(new Job { Name = "Daily", VirtualVolume = "E:\\" }.Equals(new Job { Name = "Daily" }));
            // A string with the same name is not equal, so Equals checks the type.
            Assert.False(new Job { Name = "Daily" }.Equals("Daily"));
        }

        [Fact]
        public void Cluster_Resource_Dump_Lines_Up_Checkpoints_And_Leaves_A_Missing_Flags_Empty()
        {
            string nl = System.Environment.NewLine;
            // Id, Flags and Type are left unset and still get a line with nothing after the colon.
            var resource = new ClusterResource { Name = "Disk", RegistryCheckpoints = new[] { "a", "b" }, ResourceClass = ResourceClassEnum.Storage, State = StateEnum.Online };
            string dump = resource.ToString();
            Assert.StartsWith("Disk:" + nl + "    Id: " + nl, dump);
            Assert.Contains(nl + "    Flags: " + nl, dump);
            // Later checkpoints are indented 25 spaces, the four-space indent plus the 21
            // characters of "RegistryCheckpoints: ", so they line up under the first.
            Assert.Contains(nl + "    RegistryCheckpoints: a" + nl + new string(' ', 25) + "b" + nl, dump);
            Assert.Contains(nl + "    ResourceClass: Storage" + nl, dump);
            Assert.EndsWith(nl + "    State: Online" + nl + "    Type: " + nl, dump);
        }

        [Fact]
        public void Email_Scrubber_Takes_Settings_And_Logs_And_Replaces_Addresses()
        {
            var scrubber = new EmailScrubber();
            // Files are chosen by extension: .XLOG is scrubbed, while .zip and a name with no
            // extension are not.
            Assert.True(scrubber.NeedsScrubbing("job.XLOG"));
            Assert.False(scrubber.NeedsScrubbing("job.zip"));
            Assert.False(scrubber.NeedsScrubbing("Schedule"));
            string file = Driver.Write(Driver.Temp(), "job.vpr", "to jane.doe@mail.example.org ok\nnone here");
            // Scrub rewrites the file in place and returns true, and lines without an address stay
            // as they were.
            Assert.True(scrubber.Scrub(file));
            Assert.Equal(new[] { "to \"This email address was removed by VELDANIA\" ok", "none here" }, File.ReadAllLines(file));
            // A missing file gives false rather than an exception.
            Assert.False(scrubber.Scrub(file + ".missing"));
        }

        [Fact]
        public void Password_Hashes_Are_Removed_From_Cfg_And_Vvc_Files_Also_Across_Lines()
        {
            string dir = Driver.Temp();
            // The long hash under Enc_Password$ is replaced while the short value under Password$
            // is kept.
            string cfg = Driver.Write(dir, "a.cfg", "\"Enc_Password$\": \"" + Agent.CfgHash + "\",\n\"Password$\": \"short\"");
            CfgPwHashRemover.removePasswordHash(new FileInfo(cfg));
            Assert.Equal("\"Enc_Password$\": \"This string was removed by VELDANIA\",\n\"Password$\": \"short\"", File.ReadAllText(cfg));

            // The first hash is 63 c's, then a quote, a hyphen and CRLF, then a quote and one more
            // c on the next line. The remover treats all of it as one value, so the line break
            // goes with it. The short value 12 stays.
            string vvc = Driver.Write(dir, "a.vvc", "Password = " + new string('c', 63) + "\"-\r\n\"c\nEnc_Password=" + Agent.VvcHash + "\nPassword = 12");
            VvcPwHashRemover.removePasswordHash(new FileInfo(vvc));
            Assert.Equal("Password = This password was removed by VELDANIA\"\nEnc_Password=This password was removed by VELDANIA\"\nPassword = 12", File.ReadAllText(vvc));
        }

        [Fact]
        public void Sql_Error_Logs_Come_From_The_Minus_E_Parameter_Of_Each_Instance()
        {
            // Touches Agent.Dir so its static setup writes the SQL Server registry entries before
            // the lookup.
            Assert.NotNull(Agent.Dir);
            Assert.Contains("MSSQL15.VELDANIA", SqlServerHelper.GetSqlInstances());
            Assert.Contains("MSSQL15.VELDANIANOLOG", SqlServerHelper.GetSqlInstances());
            // Only VELDANIA has an SQLArg starting with -E. VELDANIANOLOG has just -d, so it gets
            // no key at all rather than an empty path.
            var paths = SqlServerHelper.GetSqlErrorLogPaths(new[] { "MSSQL15.VELDANIA", "MSSQL15.VELDANIANOLOG" });
            // The path is the argument text after the -E prefix.
            Assert.Equal(Agent.SqlErrorLog, paths["MSSQL15.VELDANIA"]);
            Assert.False(paths.ContainsKey("MSSQL15.VELDANIANOLOG"));
        }
    }
}
