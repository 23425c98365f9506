/*
 * Describes one part in the comparison between the application and local databases, with value
 * equality for Distinct.
 */
namespace AlleVia.SMAP.Utilities.UpgradeCommandN
{
    public class SimplePart
    {
        public string Guid { get; set; }
        public int Version { get; set; }
        public string SourceFilePath { get; set; }
        public string GuidCategory { get; set; }
        public bool Generated { get; set; }

        /// <summary>
        /// Hash and equality both use only Guid, Version and SourceFilePath, so GuidCategory and
        /// Generated don't affect Distinct; a null string hashes as 0.
        /// </summary>
        public override int GetHashCode()
        {
            return ((unchecked(17 * 23) + (Guid?.GetHashCode() ?? 0)) * 23 + Version.GetHashCode()) * 23 +
                   (SourceFilePath?.GetHashCode() ?? 0);
        }

        public override bool Equals(object obj)
        {
            var other = obj as SimplePart;
            return other != null &&
                   Guid == other.Guid &&
                   Version == other.Version &&
                   SourceFilePath == other.SourceFilePath;
        }
    }
}
