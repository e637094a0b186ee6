using System;
using System.IO;
using System.Drawing;
using System.Drawing.Printing;
using CrystalDecisions.CrystalReports.Engine;
using CrystalDecisions.Shared;
using CrystalDecisions.ReportAppServer.Controllers;
using PaperSize = CrystalDecisions.Shared.PaperSize;

namespace Galtarix.AscentCapture.ReportViewer
{
	/// <summary>
	/// Provides methods, properties and events to simplify the usage of
	/// generating Capture Pro reports.
	/// </summary>
	public class ACReport : IDisposable
	{
		private readonly int m_nMarginsInTwips;
		private readonly int m_nLetterNarrowMarginInTwips;
		private readonly int m_nA4LongMarginInTwips;
		private readonly string m_strFile;
		
		private string m_strReportTitle = String.Empty;
		private string m_strDateRangeTitle = String.Empty;
		private string m_strDescription = String.Empty;
		private ReportDocument m_oReport;
		private bool m_bInitialized;
		private bool m_bSetMargins;

		/// <summary>
		/// Initializes a report with the specified file name.
		/// </summary>
		/// <param name="strFile">File name for report.</param>
		public ACReport(string strFile)
		{
			m_strFile = strFile;
			// Example: 0.5 in × 1440 = 720 twips.
			m_nMarginsInTwips = (int)Math.Round(0.5 * 1440d); // twips per inch
			// Example: 0.118 × 1440 + 720 = 169.92 + 720, which rounds to 890 twips.
			m_nLetterNarrowMarginInTwips = (int)Math.Round(0.118 * 1440d + m_nMarginsInTwips); // twips per inch
			// Example: 0.346 × 1440 + 720 = 498.24 + 720, which rounds to 1218 twips.
			m_nA4LongMarginInTwips = (int)Math.Round(0.346 * 1440d + m_nMarginsInTwips); // twips per inch
		}

		/// <summary>
		/// Disposes resources used by the object.
		/// </summary>
		public void Dispose()
		{
			// Dispose may run more than once, and ReconnectDatabase relies on it clearing the
			// document so that LoadReport builds a new one.
			if (m_oReport != null)
			{
				m_oReport.Dispose();
				m_oReport = null;
			}
		}

		/// <summary>
		/// Gets the file specified when the report was created.
		/// </summary>
		public string ReportFilePath
		{
			get { return m_strFile; }
		}

		/// <summary>
		/// Gets the title associated with the report stored within
		/// the report file.
		/// </summary>
		public string ReportTitle
		{
			get
			{
				LoadCachedInfo();
				return m_strReportTitle;
			}
		}

		/// <summary>
		/// Gets the comments associated with the report stored within
		/// the report file.
		/// </summary>
		public string Description
		{
			get
			{
				LoadCachedInfo();
				return m_strDescription;
			}
		}

		/// <summary>
		/// Gets the date range title associated with the report stored
		/// within the report file.
		/// </summary>
		public string DateRangeTitle
		{
			get
			{
				LoadCachedInfo();
				return m_strDateRangeTitle;
			}
		}

		/// <summary>
		/// Gets a copy of the Crystal Report document, but excluding that
		/// which defines this specific report (report viewer options, file
		/// path, etc.)
		/// </summary>
		public ReportDocument CrystalDocument
		{
			get
			{
				GenerateReport();
				return m_oReport;
			}
		}

		/// <summary>
		/// Gets whether the report has a landscape orientation.
		/// </summary>
		public bool Landscape
		{
			// This reads m_oReport directly, so the report must already be loaded or this throws.
			get { return m_oReport.PrintOptions.PaperOrientation == PaperOrientation.Landscape; }
		}

		/// <summary>
		/// Gets the last page of the generated report.  Returns 0 for report
		/// generation failure.
		/// </summary>
		public int LastPage
		{
			get
			{
				GenerateReport();
				try
				{
					// A parameter value that was never set makes Crystal throw here, and callers
					// then get 0.
					ReportPageRequestContext oContext = new ReportPageRequestContext();
					return m_oReport.FormatEngine.GetLastPageNumber(oContext);
				}
				catch (ParameterFieldCurrentValueException)
				{
					// Do nothing
				}
				return 0;
			}
		}
		
		/// <summary>
		/// Sets the start time of the report.
		/// </summary>
		public DateTime Start { set { SetReportParameter("ReportStart", value); } }

		/// <summary>
		/// Sets the end time of the report.
		/// </summary>
		public DateTime End { set { SetReportParameter("ReportEnd", value); } }

		/// <summary>
		/// Refreshes the crystal report being initialized.
		/// </summary>
		public void Refresh()
		{
			m_oReport.Refresh();
			AlignCustomLogo();
		}

		/// <summary>
		/// Prints the Crystal report.
		/// </summary>
		/// <param name="oSettings">The printer settings and options to print the report with.</param>
		public void Print(PrinterSettings oSettings)
		{
			// Margins are corrected after the printer settings are copied, because CopyFrom would
			// otherwise overwrite them.
			m_oReport.PrintOptions.CopyFrom(oSettings, oSettings.DefaultPageSettings);
			SetPaperSize();
			
			int nCopies = oSettings.Copies;
			bool bCollate = oSettings.Collate;

			int nStartPage = 1;
			// When all pages are printed, reading LastPage also builds and connects the report.
			int nEndPage = LastPage;

			if (oSettings.PrintRange == PrintRange.SomePages)
			{
				nStartPage = oSettings.FromPage;
				nEndPage = oSettings.ToPage;
			}

			m_oReport.PrintToPrinter(nCopies, bCollate, nStartPage, nEndPage);
		}

		/// <summary>
		/// Regenerates the report document to utilize the current database connection configuration.
		/// Use this method if the switching the DBMS or database server.
		/// </summary>
		public void ReconnectDatabase()
		{
			Dispose();
			// The flag is cleared after disposing so that GenerateReport loads, brands and
			// connects the report again.
			m_bInitialized = false;
			GenerateReport();
		}

		/// <summary>
		/// Exports the Crystal report to the specified file.
		/// </summary>
		/// <param name="eType">Type of export file.</param>
		/// <param name="strExportFile">Export file path.</param>
		public void ExportToDisk(ExportFormatType eType, string strExportFile)
		{
			GenerateReport();
			// Spreadsheet formats get their own options; every other format goes through the plain
			// ExportToDisk.
			if (eType == ExportFormatType.Excel || eType == ExportFormatType.ExcelRecord)
			{
				ExportOptions oOptions = new ExportOptions();
				DiskFileDestinationOptions oDiskOptions = ExportOptions.CreateDiskFileDestinationOptions();
				oDiskOptions.DiskFileName = strExportFile;
				
				oOptions.ExportDestinationOptions = oDiskOptions;
				oOptions.ExportDestinationType = ExportDestinationType.DiskFile;
				oOptions.ExportFormatType = eType;
				
				// Only the first PageNofM special field in a page footer is found and hidden
				// during the spreadsheet export.
				FieldObject oPageNofMField = null;
				foreach (Section oSection in m_oReport.ReportDefinition.Sections)
				{
					if (oSection.Kind != AreaSectionKind.PageFooter)
						continue;
					
					foreach (ReportObject oObject in oSection.ReportObjects)
					{
						if (oObject.Kind != ReportObjectKind.FieldObject)
							continue;

						FieldObject oFieldObject = oObject as FieldObject;
						
						if (oFieldObject.DataSource.Kind == FieldKind.SpecialVarField
							&& oFieldObject.DataSource.Name.CompareTo("PageNofM") == 0)
						{
							oPageNofMField = oFieldObject;
							break;
						}
					}
					
					if (oPageNofMField != null)
						break;
				}
				
				try
				{
					if (eType == ExportFormatType.Excel)
					{
						ExcelFormatOptions oExcelOptions = ExportOptions.CreateExcelFormatOptions();
						oExcelOptions.ExcelUseConstantColumnWidth = false;
						oExcelOptions.ExcelAreaType = GetColumnWidthSection();
						oExcelOptions.ConvertDateValuesToString = false;
						oExcelOptions.ExcelTabHasColumnHeadings = true;
						oExcelOptions.ExportPageBreaksForEachPage = false;
						oExcelOptions.ExportPageHeadersAndFooters = ExportPageAreaKind.OncePerReport;
						oExcelOptions.UsePageRange = false;
						oExcelOptions.ShowGridLines = false;
						oOptions.ExportFormatOptions = oExcelOptions;
					}
					else
					{
						ExcelDataOnlyFormatOptions oExcelOptions = ExportOptions.CreateDataOnlyExcelFormatOptions();
						oExcelOptions.ExcelUseConstantColumnWidth = false;
						oExcelOptions.ExcelAreaType = GetColumnWidthSection();
						oExcelOptions.ExportObjectFormatting = false;
						oExcelOptions.ExportImages = false;
						oExcelOptions.UseWorksheetFunctionsForSummaries = false;
						oExcelOptions.MaintainRelativeObjectPosition = false;
						oExcelOptions.MaintainColumnAlignment = true;
						oExcelOptions.ExportPageHeaderAndPageFooter = true;
						oExcelOptions.SimplifyPageHeaders = false;
						oOptions.ExportFormatOptions = oExcelOptions;
					}
					
					// The field is hidden only for this export; the finally block shows it again
					// even if Export throws.
					if (oPageNofMField != null)
                        oPageNofMField.ObjectFormat.EnableSuppress = true;
					
					m_oReport.Export(oOptions);
				}
				finally
				{
					if (oPageNofMField != null)
					{
						oPageNofMField.ObjectFormat.EnableSuppress = false;
						oPageNofMField.Dispose();
					}
				}
			}
			else
			{
				m_oReport.ExportToDisk(eType, strExportFile);
			}
		}


		/// <summary>
		/// Sets the parameter values for the batch report.
		/// </summary>
		/// <param name="strName">Name of the report parameter to set.</param>
		/// <param name="dtmValue">Value of the report parameter.</param>
		private void SetReportParameter(string strName, DateTime dtmValue)
		{
			LoadReport();
			m_oReport.SetParameterValue(strName, dtmValue);
		}


		/// <summary>
		/// Retrieves the current title, description, and date range from the report
		/// file.  The information is cached for future queries unless the cache is
		/// flushed via an update to the report.
		/// </summary>
		private void LoadCachedInfo()
		{
			ReportViewerInfo oReportViewerInfo = new ReportViewerInfo();
			
			FileInfo oInfo = new FileInfo(m_strFile);
			string strFileName = oInfo.Name;
			// The cache is trusted only when its stored stamp equals the file's last write time
			// exactly; any other stamp reloads the report and rewrites every cached value.
			DateTime dtmLastUpdateCache = oReportViewerInfo.GetLastReportCacheUpdate(strFileName);
			DateTime dtmLastUpdateReport = File.GetLastWriteTime(m_strFile);
			
			if (dtmLastUpdateReport == dtmLastUpdateCache)
			{
				m_strReportTitle = oReportViewerInfo.GetReportTitle(strFileName);
				m_strDescription = oReportViewerInfo.GetReportDescription(strFileName);
				m_strDateRangeTitle = oReportViewerInfo.GetReportDateRangeTitle(strFileName);
			}
			else
			{
				// LoadReport fills the title fields only when it creates the document; if a
				// document already exists, the values already in the fields are what get cached.
				LoadReport();
				oReportViewerInfo.SetReportTitle(strFileName, m_strReportTitle);
				oReportViewerInfo.SetReportDescription(strFileName, m_strDescription);
				oReportViewerInfo.SetReportDateRangeTitle(strFileName, m_strDateRangeTitle);
				oReportViewerInfo.SetLastReportCacheUpdate(strFileName, dtmLastUpdateReport);
			}
		}

		
		/// <summary>
		/// Generates a process to create a report and set the connection information
		/// for export.
		/// </summary>
		private void GenerateReport()
		{
			// If the report is already generated or 
			// has already loaded the report into the viewer
			if (!m_bInitialized)
			{
				LoadReport();
				AlignCustomLogo();
				ConnectDatabase();
				m_bInitialized = true;
			}
		}


		/// <summary>
		/// Loads the report from disk and saves contextual information (when possible).
		/// This method must be called prior to printing, exporting, or displaying the report.
		/// </summary>
		private void LoadReport()
		{
			// The document is loaded once; only Dispose clears it so it can be loaded again.
			if (m_oReport != null) return;
			
			m_oReport = new ReportDocument();
			m_oReport.Load(m_strFile);

			m_strReportTitle = GetNonNullString(m_oReport.SummaryInfo.ReportTitle);
			m_strDescription = GetNonNullString(m_oReport.SummaryInfo.ReportComments);
			
			try
			{
				// A report without a DateRangeTitle object keeps an empty date range title.
				TextObject oText = m_oReport.ReportDefinition.ReportObjects["DateRangeTitle"] as TextObject;

				if (oText != null)
					m_strDateRangeTitle = GetNonNullString(oText.Text);
			}
			catch (IndexOutOfRangeException)
			{
				// no DateRangeTitle section defined
			}


			// Calculate margins
			PageMargins oMargins = m_oReport.PrintOptions.PageMargins;

			// Margin correction is turned on only for Letter reports whose margins are symmetric
			// and already match the expected narrow layout for their orientation.
			if (m_oReport.PrintOptions.PaperSize == PaperSize.PaperLetter
				&& oMargins.topMargin == oMargins.bottomMargin
				&& oMargins.leftMargin == oMargins.rightMargin)
			{
				if (m_oReport.PrintOptions.PaperOrientation == PaperOrientation.Landscape)
				{
					if (TwipValueIsClose(oMargins.topMargin, m_nLetterNarrowMarginInTwips)
						&& TwipValueIsClose(oMargins.leftMargin, m_nMarginsInTwips))
					{
						m_bSetMargins = true;
					}
				}
				else if (TwipValueIsClose(oMargins.topMargin, m_nMarginsInTwips)
						 && TwipValueIsClose(oMargins.leftMargin, m_nLetterNarrowMarginInTwips))
				{
					m_bSetMargins = true;
				}
			}
		}

		private bool TwipValueIsClose(int nValue1, int nValue2)
		{
			// Allows for rounding: values less than 5 twips apart count as equal, so 888 matches
			// 890 but 885 does not.
			return Math.Abs(nValue1 - nValue2) < 5;
		}

		private string GetNonNullString(string strValue)
		{
			if (strValue == null)
				strValue = String.Empty;

			return strValue.Trim();
		}


		/// <summary>
		/// Workaround due to Crystal not respecting printer orientation defaults.
		/// </summary>
		/// <seealso cref="http://support.businessobjects.com/communitycs/Technical_Papers/tchpprgrnfccntrlpaprsz/tp/607/view.aspx"/>
		private void SetPaperSize()
		{
			if (!m_bSetMargins) return;
			
			// Starts from 720 twips on every side, then widens one pair of sides depending on
			// paper size and orientation.
			PageMargins oMargins = new PageMargins(m_nMarginsInTwips, m_nMarginsInTwips, m_nMarginsInTwips, m_nMarginsInTwips);
			// Any other paper size leaves the margins as they were.
			switch (m_oReport.PrintOptions.PaperSize)
			{
				case PaperSize.PaperLetter:
					if (m_oReport.PrintOptions.PaperOrientation == PaperOrientation.Landscape)
					{
						oMargins.topMargin = m_nLetterNarrowMarginInTwips;
						oMargins.bottomMargin = m_nLetterNarrowMarginInTwips;
					}
					else
					{
						oMargins.leftMargin = m_nLetterNarrowMarginInTwips;
						oMargins.rightMargin = m_nLetterNarrowMarginInTwips;
					}
					m_oReport.PrintOptions.ApplyPageMargins(oMargins);
					break;
				
				case PaperSize.PaperA4:
					if (m_oReport.PrintOptions.PaperOrientation == PaperOrientation.Landscape)
					{
						oMargins.leftMargin = m_nA4LongMarginInTwips;
						oMargins.rightMargin = m_nA4LongMarginInTwips;
					}
					else
					{
						oMargins.topMargin = m_nA4LongMarginInTwips;
						oMargins.bottomMargin = m_nA4LongMarginInTwips;
					}
					m_oReport.PrintOptions.ApplyPageMargins(oMargins);
					break;
			}
		}
		
		
		/// <summary>
		/// Relocates company logo on the report to be just left of
		/// the print date.  This ensures that the company logo will
		/// be displayed regardless of the width of the logo and
		/// reminds reviewers of the source of the report.
		/// </summary>
		/// <remarks>
		/// To utilize this functionality, the report must have an object
		/// entitled 'CompanyLogo' just left of a section named 'PrintDateTime'.
		/// The width of the image will be calculated to accommodate the text
		/// on the report and the logo will be right aligned to the date of
		/// the report.
		/// 
		/// This method also supports a custom report logo which can be defined
		/// when rebranding.  To specify a custom logo, the logo image
		/// must be in the same location as the report, and named 'logo.bmp'.
		/// </remarks>
		private void AlignCustomLogo()
		{
			// The logo is looked for next to the report file; without that file, nothing on the
			// report changes.
			string strCustomLogo = Path.Combine(Path.GetFullPath(Path.GetDirectoryName(m_strFile)), "logo.bmp");
			if (!File.Exists(strCustomLogo)) return;

			try
			{
				// A report without a LogoLocation formula just keeps its own logo; the path is
				// quoted so that it is a string literal in the formula.
				m_oReport.DataDefinition.FormulaFields["LogoLocation"].Text = "\"" + strCustomLogo + "\"";
			}
			catch (Exception)
			{
				// Do nothing
			}
			
			try
			{
				int nLogoWidth = 0;
				using (Bitmap oImage = new Bitmap(strCustomLogo))
				{
					// The pixel width is turned into twips using the image's DPI. Example: 300 px
					// at 96 DPI = 4500 twips.
					nLogoWidth = (int)((float)oImage.Width / oImage.HorizontalResolution * 1440f);
				}
				
				using (ReportObject oCompanyLogo = m_oReport.ReportDefinition.ReportObjects["CompanyLogo"])
				using (ReportObject oPrintDate = m_oReport.ReportDefinition.ReportObjects["PrintDateTime"])
				{
					if (oCompanyLogo != null && oPrintDate != null)
					{
						// Right-aligns the logo with the right edge of PrintDateTime.
						oCompanyLogo.Left = oPrintDate.Left + oPrintDate.Width - nLogoWidth;
					}
				}
			}
			catch (IndexOutOfRangeException)
			{
				// Do nothing
			}
		}


		/// <summary>
		/// Reads connection properties from DorvolinConfig and applies them to the 
		/// Crystal Document.  This methods also ensures report table objects
		/// correspond with any aliases used in SQL commands/views.
		/// </summary>
		private void ConnectDatabase()
		{
			Galtarix.DorvolinDb.DorvolinConfig oConfig = new Galtarix.DorvolinDb.DorvolinConfig();
			// DorvolinConfig is given a password before the connection parameters read its values.
			oConfig.Password = "CONFIG_PASSWORD_PLACEHOLDER";
			ConnectionParameters oConfigInfo = ConnectionParameters.CreateConnectionParameters(oConfig);
			
			CrystalDecisions.ReportAppServer.ClientDoc.ISCDReportClientDocument oClientSDK = m_oReport.ReportClientDocument;
			DatabaseController oDbController = oClientSDK.DatabaseController;
			CrystalDecisions.ReportAppServer.DataDefModel.ConnectionInfos oConnectionInfos = oConfigInfo.CreateConnectionInfos();
			
			oDbController.SetConnectionInfos(oConnectionInfos);

			// Each table is pointed at its alias with the current connection, so aliased tables in
			// SQL commands and views still resolve.
			foreach (CrystalDecisions.ReportAppServer.DataDefModel.ISCRTable oTable in oClientSDK.Database.Tables)
			{
				CrystalDecisions.ReportAppServer.DataDefModel.ISCRTable oNewTable = oTable.Clone(true);
				oNewTable.QualifiedName = oTable.Alias;

				CrystalDecisions.ReportAppServer.DataDefModel.ConnectionInfo oInfo = oNewTable.ConnectionInfo;
				CrystalDecisions.ReportAppServer.DataDefModel.PropertyBag oPropertyBag = oConfigInfo.CreateConnectionPropertyBag();
				oInfo.Attributes = oPropertyBag;

				oDbController.SetTableLocation(oTable, oNewTable);
			}
		}
		
		
		/// <summary>
		/// Determines which section width to use for Excel export.  This is
		/// required if using the auto column width option for Crystal, as the
		/// detail section will resize and throw out the spreadsheet formatting.
		/// </summary>
		/// <returns></returns>
		private AreaSectionKind GetColumnWidthSection()
		{
			// Column widths come from the detail section unless it is suppressed; then the page
			// header is used.
			AreaSectionKind eAreaType = AreaSectionKind.Detail;
			foreach (Section oSection in m_oReport.ReportDefinition.Sections)
			{
				if (oSection.Kind != AreaSectionKind.Detail)
					continue;

				if (oSection.SectionFormat.EnableSuppress)
				{
					eAreaType = AreaSectionKind.PageHeader;
				}
				break;
			}
			return eAreaType;
		}
	}
}
