// Stand-in for the release script library (COM Galtarix.ReleaseLib), through which the
// Administration module hands a release setup script a document class's release settings: its
// custom properties, its links (what each destination is filled with) and the index and batch
// fields that a link may take. The module is not here: its host fills in what the scripts read
// and keeps what they write.
using System.Collections.Generic;

namespace Galtarix.ReleaseLib
{
    public class ReleaseSetupData
    {
        private readonly CustomProperties m_oCustomProperties = new CustomProperties();
        private readonly Links m_oLinks = new Links();
        private readonly List<string> m_oIndexFields = new List<string>();
        private readonly List<string> m_oBatchFields = new List<string>();

        /// <summary>The script's own settings, by name.</summary>
        public CustomProperties CustomProperties
        {
            get { return m_oCustomProperties; }
        }

        public Links Links
        {
            get { return m_oLinks; }
        }

        /// <summary>The document class's index fields, by name.</summary>
        public List<string> IndexFields
        {
            get { return m_oIndexFields; }
        }

        /// <summary>The batch class's batch fields, by name.</summary>
        public List<string> BatchFields
        {
            get { return m_oBatchFields; }
        }
    }

    public class CustomProperties : Dictionary<string, string>
    {
    }

    public class Links : List<Link>
    {
    }

    /// <summary>What a destination of the release is filled with: a field of SourceType named Source.</summary>
    public class Link
    {
        public string Source { get; set; }
        public LinkSourceType SourceType { get; set; }
        public string Destination { get; set; }
    }

    public enum LinkSourceType
    {
        None = 0,
        IndexField = 1,
        BatchField = 2
    }
}
