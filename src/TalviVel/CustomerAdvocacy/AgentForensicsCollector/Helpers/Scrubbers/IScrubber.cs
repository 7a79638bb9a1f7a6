namespace TalviVel.CustomerAdvocacy.AgentForensicsCollector.Helpers.Scrubbers
{
    /// <summary>
    /// Scrubs a given file to not include sensitive data.
    /// </summary>
    public interface IScrubber
    {
        /// <summary>
        /// Removes specified sensitive data from given file.
        /// </summary>
        /// <param name="fileName">File to be scrubbed of sensitive data.</param>
        /// <returns>True if the file is scrubbed; otherwise, false.</returns>
        bool Scrub(string fileName);

        /// <summary>
        /// Returns a boolean value that states whether or not the given file needs to be scrubbed.
        /// </summary>
        /// <param name="fileName">File to determine whether or not it needs scrubbing.</param>
        /// <returns>True if the file needs scrubbing; otherwise, false.</returns>
        bool NeedsScrubbing(string fileName);
    }
}
