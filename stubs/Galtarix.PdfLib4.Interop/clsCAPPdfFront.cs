// Stand-in for the PDF library's release setup object (COM clsCAPPdfFront of PdfLib4), which keeps
// the settings of a PDF release: it loads them from a release setup's custom properties ("PDF " and
// the property's name; an image format as its number) and its four document information links (by
// destination, "PDF Title Header Link" and so on), saves them back and checks them. The PDF engine
// is not here; the check asks only for what a release needs to reach it: the workgroup hub and the
// watched folder.
using System;
using System.ComponentModel;
using System.Reflection;
using System.Runtime.InteropServices;
using Galtarix.CapLib4.Interop;
using Galtarix.ReleaseLib;

namespace Galtarix.PdfLib4.Interop
{
    public class clsCAPPdfFront
    {
        private const string cm_strPrefix = "PDF ";
        private const int cm_nErrWorkgroupHub = unchecked((int)0x80040218);
        private const int cm_nErrWatchedFolder = unchecked((int)0x80040219);

        public clsCAPPdfFront()
        {
            RestoreDefaults();
        }

        public string AdobeVersion { get; set; }
        public string PageContent { get; set; }
        public string Languages { get; set; }
        public string Dictionary { get; set; }
        public string Workflow { get; set; }
        public short ConfidenceThreshold { get; set; }
        public bool LowOCRConfidence { get; set; }
        public bool LowFontConfidence { get; set; }
        public bool MixedAlphaNumeric { get; set; }
        public bool WordNotInDictionary { get; set; }
        public bool NumericOnly { get; set; }
        public bool CreateThumbnails { get; set; }
        public bool EmbedFonts { get; set; }
        public bool EnableLinks { get; set; }
        public bool EnableStructure { get; set; }
        public bool AutoPageRotate { get; set; }
        public string WorkgroupHub { get; set; }
        public string WatchedFolder { get; set; }
        public CAP_IMAGE_FORMAT InputImageType { get; set; }
        public bool DeleteHungDoc { get; set; }
        public bool WaitForPDFStatus { get; set; }
        public string OutputFolder { get; set; }
        public string OutputMachine { get; set; }
        public bool Enabled { get; set; }

        public HeaderLink TitleHeaderLink { get; private set; }
        public HeaderLink SubjectHeaderLink { get; private set; }
        public HeaderLink AuthorHeaderLink { get; private set; }
        public HeaderLink KeywordsHeaderLink { get; private set; }

        public void RestoreDefaults()
        {
            PageContent = "Searchable Image (Exact)";
            Languages = "English (US)";
            Dictionary = Workflow = WorkgroupHub = WatchedFolder = OutputFolder = OutputMachine = "";
            ConfidenceThreshold = 95;
            LowOCRConfidence = LowFontConfidence = MixedAlphaNumeric = WordNotInDictionary = NumericOnly = false;
            CreateThumbnails = EmbedFonts = EnableLinks = EnableStructure = AutoPageRotate = DeleteHungDoc = false;
            WaitForPDFStatus = Enabled = true;
            InputImageType = 0;
            TitleHeaderLink = new HeaderLink { Destination = "PDF Title Header Link" };
            SubjectHeaderLink = new HeaderLink { Destination = "PDF Subject Header Link" };
            AuthorHeaderLink = new HeaderLink { Destination = "PDF Author Header Link" };
            KeywordsHeaderLink = new HeaderLink { Destination = "PDF Keywords Header Link" };
        }

        /// <summary>Takes the settings that the release setup holds; the others keep their defaults.</summary>
        public void SetupLoad(CustomProperties oProperties, Links oLinks, object oUnused)
        {
            foreach (PropertyInfo oSetting in Settings())
            {
                string strValue;
                if (oProperties.TryGetValue(cm_strPrefix + oSetting.Name, out strValue))
                    oSetting.SetValue(this, oSetting.PropertyType.IsEnum ? Enum.ToObject(oSetting.PropertyType, int.Parse(strValue))
                        : TypeDescriptor.GetConverter(oSetting.PropertyType).ConvertFromInvariantString(strValue), null);
            }
            foreach (HeaderLink oHeader in HeaderLinks())
            {
                Link oLink = oLinks.Find(o => o.Destination == oHeader.Destination);
                if (oLink != null)
                {
                    oHeader.Source = oLink.Source;
                    oHeader.SourceType = oLink.SourceType;
                }
            }
        }

        /// <summary>Writes every setting to the release setup, and the links that have a source.</summary>
        public void SetupSave(CustomProperties oProperties, Links oLinks)
        {
            foreach (PropertyInfo oSetting in Settings())
            {
                object oValue = oSetting.GetValue(this, null);
                oProperties[cm_strPrefix + oSetting.Name] = oSetting.PropertyType.IsEnum ? Convert.ToInt32(oValue).ToString()
                    : TypeDescriptor.GetConverter(oSetting.PropertyType).ConvertToInvariantString(oValue) ?? "";
            }
            foreach (HeaderLink oHeader in HeaderLinks())
            {
                oLinks.RemoveAll(o => o.Destination == oHeader.Destination);
                if (!string.IsNullOrEmpty(oHeader.Source))
                    oLinks.Add(new Link { Source = oHeader.Source, SourceType = oHeader.SourceType, Destination = oHeader.Destination });
            }
        }

        /// <summary>Throws the COM error of the first setting that the release cannot work with.</summary>
        public void SetupValidate()
        {
            if (string.IsNullOrEmpty(WorkgroupHub))
                throw new COMException("The location of the workgroup hub is required.", cm_nErrWorkgroupHub);
            if (string.IsNullOrEmpty(WatchedFolder))
                throw new COMException("The watched folder is required.", cm_nErrWatchedFolder);
        }

        private PropertyInfo[] Settings()
        {
            return Array.FindAll(GetType().GetProperties(), o => o.PropertyType != typeof(HeaderLink));
        }

        private HeaderLink[] HeaderLinks()
        {
            return new[] { TitleHeaderLink, SubjectHeaderLink, AuthorHeaderLink, KeywordsHeaderLink };
        }
    }

    /// <summary>A document information entry of the PDF and what fills it.</summary>
    public class HeaderLink
    {
        public string Source { get; set; }
        public LinkSourceType SourceType { get; set; }
        public string Destination { get; set; }
    }
}
