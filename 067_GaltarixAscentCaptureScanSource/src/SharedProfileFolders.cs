/*
 * XmlSerializer maps this class to a SharedProfileFolders root with one Folder element per entry,
 * holding Name, DateTime and TransferDateTime as attributes. Lookups go through Find. The setters
 * go through Add, which creates a missing entry, so setting one date for an unknown name adds the
 * folder with its other date at DateTime's default.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;

namespace Galtarix.AscentCapture.ScanSource
{
    /// <summary>
    /// The list of shared profile folders (SharedProfileMod.xml): each folder's path with the date
    /// its profiles were last published and the date they were last transferred. Paths compare
    /// without regard to case; dates are kept and given back in UTC (MinValue for a folder not
    /// listed).
    /// </summary>
    [XmlRoot("SharedProfileFolders")]
    public class SharedProfileFolders
    {
        private List<SharedFolderElement> m_oFolders = new List<SharedFolderElement>();

        [XmlElement("Folder")]
        public List<SharedFolderElement> FolderElements
        {
            get { return m_oFolders; }
            // A null list set here makes every lookup and setter throw.
            set { m_oFolders = value; }
        }

        public bool Exists(string strName)
        {
            return Find(strName, false) != null;
        }

        public DateTime GetDateTime(string strName)
        {
            SharedFolderElement oFolder = Find(strName, false);
            // ToUniversalTime leaves a Utc date as it is and converts a Local or Unspecified date
            // from local time.
            return oFolder == null ? DateTime.MinValue : oFolder.DateTime.ToUniversalTime();
        }

        public void SetDateTime(string strName, DateTime dtDateTime)
        {
            Add(strName).DateTime = dtDateTime.ToUniversalTime();
        }

        public DateTime GetTransferDateTime(string strName)
        {
            SharedFolderElement oFolder = Find(strName, false);
            return oFolder == null ? DateTime.MinValue : oFolder.TransferDateTime.ToUniversalTime();
        }

        public void SetTransferDateTime(string strName, DateTime dtDateTime)
        {
            Add(strName).TransferDateTime = dtDateTime.ToUniversalTime();
        }

        public void Remove(string strName, bool bCaseSensitive)
        {
            // Removes the first entry that matches the name under the chosen case rule. With no
            // match, Find gives null and List.Remove(null) just returns false.
            m_oFolders.Remove(Find(strName, bCaseSensitive));
        }

        private SharedFolderElement Find(string strName, bool bCaseSensitive)
        {
            // With bCaseSensitive false the comparison ignores case, so c:\Profiles and
            // C:\PROFILES match.
            return m_oFolders.Find(oFolder => string.Equals(oFolder.Name, strName,
                bCaseSensitive ? StringComparison.Ordinal : StringComparison.OrdinalIgnoreCase));
        }

        private SharedFolderElement Add(string strName)
        {
            SharedFolderElement oFolder = Find(strName, false);
            if (oFolder == null)
            {
                oFolder = new SharedFolderElement { Name = strName };
                m_oFolders.Add(oFolder);
            }
            return oFolder;
        }
    }

    public class SharedFolderElement
    {
        [XmlAttribute]
        public string Name { get; set; }

        [XmlAttribute]
        public DateTime DateTime { get; set; }

        [XmlAttribute]
        public DateTime TransferDateTime { get; set; }
    }
}
