/*
 * Holds one cluster resource's properties as settable values and renders them as an indented,
 * multi-line text block through ToString. Null values and empty sequences become empty text in
 * that block, so a resource prints cleanly whichever fields were filled in.
 */
using TalviVel.CustomerAdvocacy.AgentForensicsCollector.Helpers.EnumHelper.Cluster;
using System.Collections.Generic;
using System.Linq;

namespace TalviVel.CustomerAdvocacy.AgentForensicsCollector.Data_Objects
{
    public class ClusterResource
    {
        public string Caption { set; get; }

        public bool CoreResource { set; get; }

        public string Description { set; get; }

        /// <summary>
        /// Null means no flags value was set, and ToString prints it as empty text rather than a
        /// number.
        /// </summary>
        public int? Flags { set; get; }

        public string Id { set; get; }

        public bool IsClusterSharedVolume { set; get; }

        public string Name { set; get; }

        public string OwnerGroup { set; get; }

        public string OwnerNode { set; get; }

        public bool QuorumCapable { set; get; }

        /// <summary>
        /// Left null or empty, this prints as empty text; with several entries, each one after the
        /// first goes on its own indented line.
        /// </summary>
        public IEnumerable<string> RegistryCheckpoints { set; get; }

        public ResourceClassEnum ResourceClass { set; get; }

        public string Status { set; get; }

        public StateEnum State { set; get; }

        public string Type { set; get; }

        /// <summary>
        /// Argument 15 is Environment.NewLine, so the output starts with the Name and a colon, then
        /// gives one line per property indented four spaces, and ends with a newline. Booleans
        /// print as True or False, and the enums print as their member names when those are
        /// defined.
        /// </summary>
        public override string ToString()
        {
            // Checkpoints ["A", "B"] are folded by Aggregate into "A", a newline, a run of indent
            // spaces, then "B". A single entry is used as is, so Aggregate runs only on two or
            // more items.
            return string.Format("{0}:" +
                                 "{15}    Id: {1}" +
                                 "{15}    Caption: {2}" +
                                 "{15}    Description: {3}" +
                                 "{15}    CoreResource: {4}" +
                                 "{15}    Flags: {5}" +
                                 "{15}    IsClusterSharedVolume: {6}" +
                                 "{15}    OwnerGroup: {7}" +
                                 "{15}    OwnerNode: {8}" +
                                 "{15}    QuorumCapable: {9}" +
                                 "{15}    RegistryCheckpoints: {10}" +
                                 "{15}    ResourceClass: {11}" +
                                 "{15}    Status: {12}" +
                                 "{15}    State: {13}" +
                                 "{15}    Type: {14}" +
                                 "{15}",
                                 this.Name,
                                 this.Id,
                                 this.Caption,
                                 this.Description,
                                 this.CoreResource,
                                 this.Flags.HasValue ? this.Flags.ToString() : string.Empty,
                                 this.IsClusterSharedVolume,
                                 this.OwnerGroup,
                                 this.OwnerNode,
                                 this.QuorumCapable,
                                 (this.RegistryCheckpoints != null && this.RegistryCheckpoints.Any()) ? 
                                     (this.RegistryCheckpoints.Count() == 1) ? 
                                         this.RegistryCheckpoints.First() : 
                                         this.RegistryCheckpoints.Aggregate((i, j) => string.Format("{0}{2}                         {1}", i, j, System.Environment.NewLine)) : 
                                            string.Empty,
                                 this.ResourceClass,
                                 this.Status,
                                 this.State,
                                 this.Type,
                                 System.Environment.NewLine);
        }
    }
}
