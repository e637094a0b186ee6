// Stand-in for the report engine's shared types (CrystalDecisions.Shared): the enumerations and
// option classes that the report viewer (046) sets. Only the export format and the disk file name
// are read by the stand-in engine; the other options are kept and change nothing.
namespace CrystalDecisions.Shared
{
    /// <summary>
    /// This stub declares only these ten export formats, unlike the library, whose enumeration also
    /// has others such as Text and CharacterSeparatedValues.
    /// </summary>
    public enum ExportFormatType { NoFormat, CrystalReport, RichText, WordForWindows, Excel, PortableDocFormat, HTML32, HTML40, ExcelRecord, EditableRTF }
    /// <summary>
    /// This stub offers only NoDestination and DiskFile, unlike the library, which also has
    /// ExchangeFolder and MicrosoftMail destinations.
    /// </summary>
    public enum ExportDestinationType { NoDestination, DiskFile }
    public enum ExportPageAreaKind { OncePerReport, OnEachPage }
    public enum AreaSectionKind { ReportHeader = 1, PageHeader, GroupHeader, Detail, GroupFooter, PageFooter = 7, ReportFooter }
    public enum ReportObjectKind { FieldObject = 1, TextObject = 2 }
    public enum FieldKind { DatabaseField = 1, SpecialVarField = 6 }
    public enum PaperOrientation { DefaultPaperOrientation, Portrait, Landscape }
    public enum PaperSize { DefaultPaperSize, PaperLetter = 1, PaperA4 = 9 }

    /// <summary>Page margins in twips.</summary>
    public struct PageMargins
    {
        public int leftMargin, topMargin, rightMargin, bottomMargin;

        public PageMargins(int left, int top, int right, int bottom)
        {
            leftMargin = left; topMargin = top; rightMargin = right; bottomMargin = bottom;
        }
    }

    public class ReportPageRequestContext { }

    public class ExportFormatOptions { }

    public class ExportDestinationOptions { }

    public class DiskFileDestinationOptions : ExportDestinationOptions
    {
        public string DiskFileName { get; set; }
    }

    public class ExcelFormatOptions : ExportFormatOptions
    {
        public bool ExcelUseConstantColumnWidth { get; set; }
        public AreaSectionKind ExcelAreaType { get; set; }
        public bool ConvertDateValuesToString { get; set; }
        public bool ExcelTabHasColumnHeadings { get; set; }
        public bool ExportPageBreaksForEachPage { get; set; }
        public ExportPageAreaKind ExportPageHeadersAndFooters { get; set; }
        public bool UsePageRange { get; set; }
        public bool ShowGridLines { get; set; }
    }

    public class ExcelDataOnlyFormatOptions : ExportFormatOptions
    {
        public bool ExcelUseConstantColumnWidth { get; set; }
        public AreaSectionKind ExcelAreaType { get; set; }
        public bool ExportObjectFormatting { get; set; }
        public bool ExportImages { get; set; }
        public bool UseWorksheetFunctionsForSummaries { get; set; }
        public bool MaintainRelativeObjectPosition { get; set; }
        public bool MaintainColumnAlignment { get; set; }
        public bool ExportPageHeaderAndPageFooter { get; set; }
        public bool SimplifyPageHeaders { get; set; }
    }

    public class ExportOptions
    {
        public ExportDestinationOptions ExportDestinationOptions { get; set; }
        public ExportDestinationType ExportDestinationType { get; set; }
        public ExportFormatType ExportFormatType { get; set; }
        public ExportFormatOptions ExportFormatOptions { get; set; }

        public static DiskFileDestinationOptions CreateDiskFileDestinationOptions() { return new DiskFileDestinationOptions(); }
        public static ExcelFormatOptions CreateExcelFormatOptions() { return new ExcelFormatOptions(); }
        public static ExcelDataOnlyFormatOptions CreateDataOnlyExcelFormatOptions() { return new ExcelDataOnlyFormatOptions(); }
    }
}
