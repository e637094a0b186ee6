// Stand-in for the report engine (CrystalDecisions.CrystalReports.Engine) under the report viewer
// (046). No report rendering: a report file here is plain XML,
//   <Report Title="..." Comments="..." PaperSize="PaperLetter|PaperA4"
//           PaperOrientation="Portrait|Landscape" Margins="left,top,right,bottom (twips)">
//     <Text Name="DateRangeTitle">text</Text>      (text objects, shown in the page header)
//     <Command>SELECT ... {?ReportStart} ...</Command>
//   </Report>
// The command runs on the database the document is connected to (the connection's
// QE_DatabaseName, an SQLite file), with {?Name} taken from the parameter values set. The rows are
// laid out as text pages: header, column headings, rows, "Page n of m" footer (the PageNofM field).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Printing;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;
using System.Text.RegularExpressions;
using System.Xml;
using CrystalDecisions.ReportAppServer.ClientDoc;
using CrystalDecisions.Shared;
using Mono.Data.Sqlite;
using PaperSize = CrystalDecisions.Shared.PaperSize;

namespace CrystalDecisions.CrystalReports.Engine
{
    public class ParameterFieldCurrentValueException : Exception
    {
        public ParameterFieldCurrentValueException(string strMessage) : base(strMessage) { }
    }

    public class ObjectFormat
    {
        public bool EnableSuppress { get; set; }
    }

    public class SectionFormat
    {
        public bool EnableSuppress { get; set; }
    }

    public class ReportObject : IDisposable
    {
        public string Name { get; internal set; }
        public ReportObjectKind Kind { get; internal set; }
        public int Left { get; set; }
        public int Width { get; set; }
        public ObjectFormat ObjectFormat { get; } = new ObjectFormat();
        public void Dispose() { }
    }

    public class TextObject : ReportObject
    {
        public string Text { get; set; }
    }

    public class FieldDefinition
    {
        public FieldKind Kind { get; internal set; }
        public string Name { get; internal set; }
    }

    public class FieldObject : ReportObject
    {
        public FieldDefinition DataSource { get; internal set; }
    }

    /// <summary>Report objects by name; a name the report lacks throws IndexOutOfRangeException.</summary>
    public class ReportObjects : IEnumerable
    {
        internal readonly List<ReportObject> List = new List<ReportObject>();

        public ReportObject this[string strName]
        {
            get
            {
                ReportObject o = List.FirstOrDefault(x => x.Name == strName);
                if (o == null) throw new IndexOutOfRangeException("Invalid report object name: " + strName);
                return o;
            }
        }

        public IEnumerator GetEnumerator() { return List.GetEnumerator(); }
    }

    public class Section
    {
        public AreaSectionKind Kind { get; internal set; }
        public ReportObjects ReportObjects { get; } = new ReportObjects();
        public SectionFormat SectionFormat { get; } = new SectionFormat();
    }

    public class ReportDefinition
    {
        public readonly List<Section> Sections = new List<Section>();
        public ReportObjects ReportObjects { get; } = new ReportObjects();
    }

    public class SummaryInfo
    {
        public string ReportTitle { get; set; }
        public string ReportComments { get; set; }
    }

    public class FormulaFieldDefinition
    {
        public string Text { get; set; }
    }

    /// <summary>The stand-in's reports have no formulas: every name throws IndexOutOfRangeException.</summary>
    public class FormulaFieldDefinitions
    {
        public FormulaFieldDefinition this[string strName]
        {
            get { throw new IndexOutOfRangeException("Invalid formula name: " + strName); }
        }
    }

    public class DataDefinition
    {
        public FormulaFieldDefinitions FormulaFields { get; } = new FormulaFieldDefinitions();
    }

    public class PrintOptions
    {
        public PaperSize PaperSize { get; set; }
        public PaperOrientation PaperOrientation { get; set; }
        public PageMargins PageMargins { get; private set; }
        public string PrinterName { get; set; }

        public void ApplyPageMargins(PageMargins oMargins) { PageMargins = oMargins; }

        /// <summary>Takes the printer, orientation and margins (hundredths of an inch) of the settings.</summary>
        public void CopyFrom(PrinterSettings oPrinter, PageSettings oPage)
        {
            PrinterName = oPrinter.PrinterName;
            PaperOrientation = oPage.Landscape ? PaperOrientation.Landscape : PaperOrientation.Portrait;
            Func<int, int> twips = n => (int)Math.Round(n * 14.4);
            PageMargins = new PageMargins(twips(oPage.Margins.Left), twips(oPage.Margins.Top), twips(oPage.Margins.Right), twips(oPage.Margins.Bottom));
        }
    }

    public class FormatEngine
    {
        private readonly ReportDocument m_oReport;
        internal FormatEngine(ReportDocument oReport) { m_oReport = oReport; }

        /// <summary>
        /// The context is ignored in this stub. The count is of its text pages, 30 rows each and at
        /// least one, not of a rendered report's pages as in Crystal Reports.
        /// </summary>
        public int GetLastPageNumber(ReportPageRequestContext oContext) { return m_oReport.PageCount; }
    }

    public class ReportDocument : IDisposable
    {
        internal const int RowsPerPage = 30;

        private string m_strCommand = "";
        private readonly Dictionary<string, object> m_oParameters = new Dictionary<string, object>();
        private List<string> m_oColumns;
        private List<string[]> m_oRows;
        private FieldObject m_oPageNofM;

        public SummaryInfo SummaryInfo { get; } = new SummaryInfo();
        public ReportDefinition ReportDefinition { get; } = new ReportDefinition();
        public DataDefinition DataDefinition { get; } = new DataDefinition();
        public PrintOptions PrintOptions { get; } = new PrintOptions();
        public FormatEngine FormatEngine { get; }
        public ISCDReportClientDocument ReportClientDocument { get; } = new ReportClientDocument();

        public ReportDocument()
        {
            FormatEngine = new FormatEngine(this);
        }

        public void Load(string strFile)
        {
            XmlDocument oDoc = new XmlDocument();
            oDoc.Load(strFile);
            XmlElement eReport = oDoc.DocumentElement;
            SummaryInfo.ReportTitle = eReport.GetAttribute("Title");
            SummaryInfo.ReportComments = eReport.GetAttribute("Comments");
            PrintOptions.PaperSize = eReport.HasAttribute("PaperSize") ? (PaperSize)Enum.Parse(typeof(PaperSize), eReport.GetAttribute("PaperSize")) : PaperSize.PaperLetter;
            PrintOptions.PaperOrientation = eReport.HasAttribute("PaperOrientation") ? (PaperOrientation)Enum.Parse(typeof(PaperOrientation), eReport.GetAttribute("PaperOrientation")) : PaperOrientation.Portrait;
            int[] anMargins = eReport.HasAttribute("Margins") ? eReport.GetAttribute("Margins").Split(',').Select(int.Parse).ToArray() : new[] { 720, 720, 720, 720 };
            PrintOptions.ApplyPageMargins(new PageMargins(anMargins[0], anMargins[1], anMargins[2], anMargins[3]));

            Section oHeader = new Section { Kind = AreaSectionKind.PageHeader };
            foreach (XmlElement eText in eReport.SelectNodes("Text"))
            {
                TextObject oText = new TextObject { Name = eText.GetAttribute("Name"), Kind = ReportObjectKind.TextObject, Text = eText.InnerText };
                oHeader.ReportObjects.List.Add(oText);
                ReportDefinition.ReportObjects.List.Add(oText);
            }
            m_oPageNofM = new FieldObject { Name = "PageNofM1", Kind = ReportObjectKind.FieldObject, DataSource = new FieldDefinition { Kind = FieldKind.SpecialVarField, Name = "PageNofM" } };
            Section oFooter = new Section { Kind = AreaSectionKind.PageFooter };
            oFooter.ReportObjects.List.Add(m_oPageNofM);
            ReportDefinition.ReportObjects.List.Add(m_oPageNofM);
            ReportDefinition.Sections.AddRange(new[] { oHeader, new Section { Kind = AreaSectionKind.Detail }, oFooter });

            XmlNode nCommand = eReport.SelectSingleNode("Command");
            m_strCommand = nCommand == null ? "" : nCommand.InnerText;
        }

        private IEnumerable<string> ParameterNames
        {
            get { return Regex.Matches(m_strCommand, @"\{\?(\w+)\}").Cast<Match>().Select(m => m.Groups[1].Value).Distinct(); }
        }

        /// <summary>Sets a parameter of the report's command; a name the command lacks throws a COMException.</summary>
        public void SetParameterValue(string strName, object oValue)
        {
            if (!ParameterNames.Contains(strName))
                throw new COMException("Invalid parameter field name: " + strName);
            m_oParameters[strName] = oValue;
            m_oRows = null;
        }

        /// <summary>Drops the rows read, so that the next use reads them again.</summary>
        public void Refresh() { m_oRows = null; }

        public void Dispose() { m_oRows = null; }

        private void Fetch()
        {
            if (m_oRows != null) return;
            foreach (string strName in ParameterNames)
            {
                if (!m_oParameters.ContainsKey(strName))
                    throw new ParameterFieldCurrentValueException("Missing parameter values: " + strName);
            }
            var oInfos = ReportClientDocument.DatabaseController.ConnectionInfos;
            if (oInfos == null || oInfos.Count == 0)
                throw new InvalidOperationException("Database logon failed: the report is not connected.");
            string strDatabase = (string)oInfos[0].Attributes["QE_DatabaseName"];
            List<string> oColumns = new List<string>();
            List<string[]> oRows = new List<string[]>();
            using (SqliteConnection oConn = new SqliteConnection("Data Source=" + strDatabase + ";FailIfMissing=True;Read Only=True"))
            {
                oConn.Open();
                using (SqliteCommand oCmd = oConn.CreateCommand())
                {
                    oCmd.CommandText = Regex.Replace(m_strCommand, @"\{\?(\w+)\}", "@$1");
                    foreach (KeyValuePair<string, object> o in m_oParameters)
                        oCmd.Parameters.AddWithValue("@" + o.Key, o.Value is DateTime ? ((DateTime)o.Value).ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) : o.Value);
                    using (SqliteDataReader oReader = oCmd.ExecuteReader())
                    {
                        for (int i = 0; i < oReader.FieldCount; i++)
                            oColumns.Add(oReader.GetName(i));
                        while (oReader.Read())
                        {
                            string[] astr = new string[oReader.FieldCount];
                            for (int i = 0; i < astr.Length; i++)
                                astr[i] = Convert.ToString(oReader.GetValue(i), CultureInfo.CurrentCulture);
                            oRows.Add(astr);
                        }
                    }
                }
            }
            m_oColumns = oColumns;
            m_oRows = oRows;
        }

        internal int PageCount
        {
            get { Fetch(); return Math.Max(1, (m_oRows.Count + RowsPerPage - 1) / RowsPerPage); }
        }

        /// <summary>The text of page n (from 1): header, headings, rows, and the PageNofM footer unless suppressed.</summary>
        internal string PageText(int nPage)
        {
            Fetch();
            int[] anWidth = m_oColumns.Select((c, i) => m_oRows.Select(r => r[i].Length).Concat(new[] { c.Length }).Max()).ToArray();
            Func<string[], string> line = a => string.Join("  ", a.Select((s, i) => s.PadRight(anWidth[i]))).TrimEnd();
            StringBuilder sb = new StringBuilder();
            sb.AppendLine(SummaryInfo.ReportTitle);
            // Text objects and the header section are printed here even with EnableSuppress set.
            // Only the PageNofM field's suppress is read, whereas Crystal Reports hides any
            // suppressed object or section.
            foreach (TextObject oText in ReportDefinition.Sections[0].ReportObjects)
                sb.AppendLine(oText.Text);
            foreach (KeyValuePair<string, object> o in m_oParameters)
                sb.AppendLine(o.Key + ": " + Convert.ToString(o.Value, CultureInfo.CurrentCulture));
            sb.AppendLine(DateTime.Now.ToString("g", CultureInfo.CurrentCulture));
            sb.AppendLine();
            sb.AppendLine(line(m_oColumns.ToArray()));
            sb.AppendLine(line(anWidth.Select(n => new string('-', n)).ToArray()));
            foreach (string[] astr in m_oRows.Skip((nPage - 1) * RowsPerPage).Take(RowsPerPage))
                sb.AppendLine(line(astr));
            if (!m_oPageNofM.ObjectFormat.EnableSuppress)
                sb.AppendLine().AppendLine(string.Format("Page {0} of {1}", nPage, PageCount));
            return sb.ToString();
        }

        private string AllPages(int nFrom, int nTo)
        {
            return string.Join("\f" + Environment.NewLine, Enumerable.Range(nFrom, nTo - nFrom + 1).Select(PageText));
        }

        /// <summary>Writes the pages as text, whatever the format.</summary>
        public void ExportToDisk(ExportFormatType eType, string strFile)
        {
            File.WriteAllText(strFile, AllPages(1, PageCount));
        }

        public void Export(ExportOptions oOptions)
        {
            // Only a disk destination works in this stub: any other destination options fail this
            // cast with InvalidCastException. Crystal Reports can also export to mail and Exchange
            // destinations.
            ExportToDisk(oOptions.ExportFormatType, ((DiskFileDestinationOptions)oOptions.ExportDestinationOptions).DiskFileName);
        }

        /// <summary>Prints the text of the pages nStart..nEnd on the printer of the print options.</summary>
        public void PrintToPrinter(int nCopies, bool bCollate, int nStart, int nEnd)
        {
            using (PrintDocument oDoc = new PrintDocument())
            {
                if (!string.IsNullOrEmpty(PrintOptions.PrinterName))
                    oDoc.PrinterSettings.PrinterName = PrintOptions.PrinterName;
                oDoc.PrinterSettings.Copies = (short)nCopies;
                oDoc.PrinterSettings.Collate = bCollate;
                // Only the orientation and margins of the print options reach the printer here;
                // their PaperSize is not applied, unlike Crystal Reports, which prints on the
                // report's paper size.
                oDoc.DefaultPageSettings.Landscape = PrintOptions.PaperOrientation == PaperOrientation.Landscape;
                PageMargins m = PrintOptions.PageMargins;
                Func<int, int> hundredths = n => (int)Math.Round(n / 14.4);
                oDoc.DefaultPageSettings.Margins = new Margins(hundredths(m.leftMargin), hundredths(m.rightMargin), hundredths(m.topMargin), hundredths(m.bottomMargin));
                // In Crystal Reports, zero for both nStart and nEnd prints every page. In this
                // stub it prints a single page, numbered 0, holding the first 30 rows, because
                // Skip with a negative count skips nothing.
                int nPage = nStart;
                using (Font oFont = new Font(FontFamily.GenericMonospace, 9f))
                {
                    oDoc.PrintPage += (s, e) =>
                    {
                        e.Graphics.DrawString(PageText(nPage), oFont, Brushes.Black, e.MarginBounds.Location);
                        e.HasMorePages = ++nPage <= nEnd;
                    };
                    oDoc.Print();
                }
            }
        }
    }
}
