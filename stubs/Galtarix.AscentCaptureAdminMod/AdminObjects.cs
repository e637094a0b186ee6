// Stand-in for the Administration module's object model (COM Galtarix.AscentCaptureAdminMod),
// through which the module hands its setup objects to the suite's plug-ins. The module is not
// here: its host (or a test) makes the objects and fills in what the plug-ins read.
using System.Collections.ObjectModel;

namespace Galtarix.AscentCaptureAdminMod
{
    /// <summary>A document class with its index fields.</summary>
    public class DocumentClass
    {
        private readonly IndexFields m_oIndexFields = new IndexFields();

        public string Name { get; set; }

        public IndexFields IndexFields
        {
            get { return m_oIndexFields; }
        }
    }

    /// <summary>A folder class with its index fields.</summary>
    public class FolderClass
    {
        private readonly IndexFields m_oIndexFields = new IndexFields();

        public string Name { get; set; }

        public IndexFields IndexFields
        {
            get { return m_oIndexFields; }
        }
    }

    /// <summary>A recognition profile.</summary>
    public class RecognitionProf
    {
        public string Name { get; set; }
    }

    /// <summary>The index fields of a class, in their order.</summary>
    public class IndexFields : Collection<IndexField>
    {
    }

    public class IndexField
    {
        public string Name { get; set; }
    }
}
