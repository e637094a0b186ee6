/*
 * Hosts a Crystal Reports viewer inside a menu-and-toolbar window and drives it from those
 * controls instead of the viewer's own toolbar. Reports are registered through AddReport before
 * the form loads, and each one becomes a Reports menu item and an entry in the selection dialog.
 * Opening a report goes through PromptAndShowReport, then PromptDateRange, then ShowReport, which
 * runs WaitForAllPages under a WaitForm and then binds the document to the viewer. Each menu and
 * toolbar action goes through EnableDisableControls, which uses m_nLastPageNumber, with 0 meaning
 * not loaded, to decide which commands are available. Zoom state is kept consistent across the
 * View > Zoom submenu, the zoom combo box and the viewer, and is written to ReportViewerInfo.
 */
using System;
using System.Collections.Specialized;
using System.Data;
using System.Drawing;
using System.Drawing.Printing;
using System.Globalization;
using System.IO;
using System.Resources;
using System.Runtime.InteropServices;
using System.Threading;
using System.Windows.Forms;

using Galtarix.RENLETEC;
using Galtarix.RENLETEC.Configuration;
using Galtarix.RENLETEC.Database;
using Galtarix.RENLETEC.Error;
using Galtarix.RENLETEC.Forms;
using Galtarix.AscentCapture.UserInterface;
using CrystalDecisions.Windows.Forms;

namespace Galtarix.AscentCapture.ReportViewer
{
	/// <summary>
	/// Summary description for ReportViewerForm.
	/// </summary>
	public class ReportViewerForm : Galtarix.AscentCapture.UserInterface.HelpForm
	{
		#region Protected and Private Data Members
		private System.Windows.Forms.MainMenu menuMain;
		private System.Windows.Forms.MenuItem menuReports;
		private System.Windows.Forms.ImageList imgToolbar;
		private System.Windows.Forms.ToolBarButton toolBarButtonRefresh;
		private System.Windows.Forms.ToolBarButton toolBarButtonFirst;
		private System.Windows.Forms.ToolBarButton toolBarButtonPrev;
		private System.Windows.Forms.ToolBarButton toolBarButtonNext;
		private System.Windows.Forms.ToolBarButton toolBarButtonLast;
		private System.Windows.Forms.ToolBarButton toolBarButtonFind;
		private System.Windows.Forms.ToolBarButton toolBarButtonHelp;
		private System.Windows.Forms.ToolBarButton toolBarSeparator1;
		private System.Windows.Forms.ToolBarButton toolBarSeparator2;
		private System.Windows.Forms.ToolBarButton toolBarSeparator3;
		private System.Windows.Forms.ToolBar toolBarMain;
		private System.Windows.Forms.ToolBarButton toolBarButtonPrint;
		private System.Windows.Forms.ToolBarButton toolBarButtonExport;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Label labelElapsedTime;
		private System.Windows.Forms.ToolBarButton toolBarButtonZoomIn;
		private System.Windows.Forms.ToolBarButton toolBarButtonZoomOut;
		private System.ComponentModel.IContainer components;
		private System.Windows.Forms.ComboBox cboZoom;
		private System.Windows.Forms.MenuItem menuSelectReport;
		private System.Windows.Forms.Timer tmrApplicationStart;
		private System.Windows.Forms.MenuItem menuFile;
		private System.Windows.Forms.MenuItem menuFileExport;
		private System.Windows.Forms.MenuItem menuFilePrint;
		private System.Windows.Forms.MenuItem menuFileSeparator;
		private System.Windows.Forms.MenuItem menuFileExit;
		private System.Windows.Forms.MenuItem menuView;
		private System.Windows.Forms.MenuItem menuViewShowGroup;
		private System.Windows.Forms.MenuItem menuViewSeparator1;
		private System.Windows.Forms.MenuItem menuViewZoomIn;
		private System.Windows.Forms.MenuItem menuViewZoomOut;
		private System.Windows.Forms.MenuItem menuViewZoom;
		private System.Windows.Forms.MenuItem menuViewZoomWidth;
		private System.Windows.Forms.MenuItem menuViewZoomWholePage;
		private System.Windows.Forms.MenuItem menuViewZoomSeparator;
		private System.Windows.Forms.MenuItem menuViewZoomSeparator2;
		private System.Windows.Forms.MenuItem menuViewZoomCustom;
		private System.Windows.Forms.MenuItem menuViewSeparator2;
		private System.Windows.Forms.MenuItem menuViewFirst;
		private System.Windows.Forms.MenuItem menuViewPrevious;
		private System.Windows.Forms.MenuItem menuViewNext;
		private System.Windows.Forms.MenuItem menuViewLast;
		private System.Windows.Forms.MenuItem menuViewGoToPage;
		private System.Windows.Forms.MenuItem menuViewSeparator3;
		private System.Windows.Forms.MenuItem menuViewFindText;
		private System.Windows.Forms.MenuItem menuViewRefresh;
		private System.Windows.Forms.MenuItem menuTools;
		private System.Windows.Forms.MenuItem menuToolsDeleteStats;
		private System.Windows.Forms.MenuItem menuHelp;
		private System.Windows.Forms.MenuItem menuHelpTopics;
		private System.Windows.Forms.MenuItem menuHelpSeparator;
		private System.Windows.Forms.Timer tmrReportPending;
		private System.Windows.Forms.MenuItem menuHelpAbout;

		/// <summary>
		/// Only read by Tools &gt; Delete Stats; the owner sets it through HasAdminRights.
		/// </summary>
		private bool m_bHasAdminRights = false;
		/// <summary>
		/// Set by the first AddReport call and cleared in Load if the viewer cannot be created;
		/// when false, report commands offer installation instead of opening a report.
		/// </summary>
		private bool m_bCrystalInstalled = false;

		/// <summary>
		/// Held as object and cast through CrystalViewer, so the rest of the form sees null until
		/// InitializeViewer creates the control.
		/// </summary>
		private object m_oViewer = null;
		/// <summary>
		/// The report currently bound to the viewer; replaced only after a new report's date prompt
		/// is accepted, and disposed when replaced or when the viewer is reset.
		/// </summary>
		private ACReport m_oACReport = null;
        private SelectReportForm m_frmSelect = new SelectReportForm();
		/// <summary>
		/// Maps a Reports menu item's Index, as a string, to the report file path given to
		/// AddReport.
		/// </summary>
		private StringDictionary m_oReportMenuItems = new StringDictionary();
        /// <summary>
        /// Shared by every report, so the last accepted date range pre-fills the next date prompt.
        /// </summary>
        private DateRangeItem m_oRange = new DateRangeItem(DateRangeItem.Default);

		/// <summary>
		/// Page count of the loaded report; 0 means no report is ready, which disables every report
		/// command in EnableDisableControls.
		/// </summary>
		private int m_nLastPageNumber = 0;
		/// <summary>
		/// Remembered so the next Find dialog opens pre-filled with the previous search text.
		/// </summary>
		private string m_strLastFind = "";

		/// <summary>
		/// Fixed percentages added to the Zoom submenu and the combo in this descending order by
		/// the constructor.
		/// </summary>
		private readonly int[] m_nZoomMenuValues = new int[]{400, 300, 200, 150, 100, 75, 50, 25};
		/// <summary>
		/// Hands an exception from WaitForAllPages back to ShowReport, which rethrows it on the
		/// form's side; a non-null value also makes the next WaitForAllPages reconnect the database
		/// first.
		/// </summary>
		private System.Exception m_oBackgroundException = null;
		/// <summary>
		/// One dialog reused for every print, so printer choices carry over between prints during a
		/// session.
		/// </summary>
		private PrintDialog m_oPrintDialog = new PrintDialog();
		#endregion

		#region Constructor and Destructor

		public ReportViewerForm() : base(56263)
		{
			InitializeComponent();

			//Replace tokens in resources (menu)
			DorvolinFormResourceManager.ReplaceProductTokens(menuMain);
			// Must run before any print, because menuFilePrint_Click reads the dialog's Document
			// and its page settings without checking for null.
			InitializePrintDialog();
			// Replace the entire "title in windows" by Resource instead of individual
			this.Text	= ReportViewerRes.ApplicationTitle;
			this.Text	= DorvolinResourceManager.ReplaceProductTokens(this.Text );
			
			// Each item is inserted at the current index of menuViewZoomSeparator2, and that index
			// moves down by one after each insert. The items therefore keep the array order (400%
			// first, 25% last) between the two zoom separators. The combo gets the same texts
			// after its two designer items.
			foreach (int nZoom in m_nZoomMenuValues)
			{
				MenuItem menuItem = new MenuItem(GetZoomPercentString(nZoom), new EventHandler(menuViewZoom_Click));
				menuViewZoom.MenuItems.Add(menuViewZoomSeparator2.Index, menuItem);
				cboZoom.Items.Add(menuItem.Text);
			}
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// Window state is assigned to a new ReportViewerInfo, and Load later reads these
			// values back from a fresh ReportViewerInfo.
			if( disposing )
			{
				ReportViewerInfo oInfo	= new ReportViewerInfo();
				
				oInfo.MainWindowState	= this.WindowState;
				// Size and location are only taken from a normal window, so closing while
				// maximized or minimized leaves the last normal bounds untouched.
				if(this.WindowState		== FormWindowState.Normal)
				{
					oInfo.MainWindowSize		= this.Size;
					oInfo.MainWindowLocation	= this.Location;
				}
				if(components 			!= null)
				{
					components.Dispose();
				}

				if(m_frmSelect			!= null)
				{
					m_frmSelect.Dispose();
					m_frmSelect				= null;
				}
			}
			base.Dispose( disposing );
		}

		#endregion

		#region Windows Form Designer Generated Code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.components			= new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = 
				new System.ComponentModel.ComponentResourceManager(typeof(ReportViewerForm));
			
			this.menuMain			= new System.Windows.Forms.MainMenu(this.components);
			this.menuFile			= new System.Windows.Forms.MenuItem();
			this.menuFileExport		= new System.Windows.Forms.MenuItem();
			this.menuFilePrint		= new System.Windows.Forms.MenuItem();
			this.menuFileSeparator	= new System.Windows.Forms.MenuItem();
			this.menuFileExit		= new System.Windows.Forms.MenuItem();
			this.menuReports		= new System.Windows.Forms.MenuItem();
			this.menuSelectReport	= new System.Windows.Forms.MenuItem();
			this.menuView			= new System.Windows.Forms.MenuItem();
			this.menuViewShowGroup	= new System.Windows.Forms.MenuItem();
			this.menuViewSeparator1	= new System.Windows.Forms.MenuItem();
			this.menuViewZoomIn		= new System.Windows.Forms.MenuItem();
			this.menuViewZoomOut	= new System.Windows.Forms.MenuItem();
			this.menuViewZoom		= new System.Windows.Forms.MenuItem();
			this.menuViewZoomWidth	= new System.Windows.Forms.MenuItem();
			this.menuViewZoomWholePage	= new System.Windows.Forms.MenuItem();
			this.menuViewZoomSeparator	= new System.Windows.Forms.MenuItem();
			this.menuViewZoomSeparator2 = new System.Windows.Forms.MenuItem();
			this.menuViewZoomCustom		= new System.Windows.Forms.MenuItem();
			this.menuViewSeparator2		= new System.Windows.Forms.MenuItem();
			this.menuViewFirst			= new System.Windows.Forms.MenuItem();
			this.menuViewPrevious		= new System.Windows.Forms.MenuItem();
			this.menuViewNext			= new System.Windows.Forms.MenuItem();
			this.menuViewLast			= new System.Windows.Forms.MenuItem();
			this.menuViewGoToPage		= new System.Windows.Forms.MenuItem();
			this.menuViewSeparator3		= new System.Windows.Forms.MenuItem();
			this.menuViewFindText		= new System.Windows.Forms.MenuItem();
			this.menuViewRefresh		= new System.Windows.Forms.MenuItem();
			this.menuTools				= new System.Windows.Forms.MenuItem();
			this.menuToolsDeleteStats	= new System.Windows.Forms.MenuItem();
			this.menuHelp				= new System.Windows.Forms.MenuItem();
			this.menuHelpTopics			= new System.Windows.Forms.MenuItem();
			this.menuHelpSeparator		= new System.Windows.Forms.MenuItem();
			this.menuHelpAbout			= new System.Windows.Forms.MenuItem();
			this.imgToolbar				= new System.Windows.Forms.ImageList(this.components);
			this.toolBarMain			= new System.Windows.Forms.ToolBar();
			this.toolBarButtonExport	= new System.Windows.Forms.ToolBarButton();
			this.toolBarButtonPrint		= new System.Windows.Forms.ToolBarButton();
			this.toolBarButtonRefresh	= new System.Windows.Forms.ToolBarButton();
			this.toolBarButtonFind		= new System.Windows.Forms.ToolBarButton();
			this.toolBarSeparator1		= new System.Windows.Forms.ToolBarButton();
			this.toolBarButtonFirst		= new System.Windows.Forms.ToolBarButton();
			this.toolBarButtonPrev		= new System.Windows.Forms.ToolBarButton();
			this.toolBarButtonNext		= new System.Windows.Forms.ToolBarButton();
			this.toolBarButtonLast		= new System.Windows.Forms.ToolBarButton();
			this.toolBarSeparator2		= new System.Windows.Forms.ToolBarButton();
			this.toolBarButtonZoomIn	= new System.Windows.Forms.ToolBarButton();
			this.toolBarButtonZoomOut	= new System.Windows.Forms.ToolBarButton();
			this.toolBarSeparator3		= new System.Windows.Forms.ToolBarButton();
			this.toolBarButtonHelp		= new System.Windows.Forms.ToolBarButton();
			this.cboZoom				= new System.Windows.Forms.ComboBox();
			this.label1					= new System.Windows.Forms.Label();
			this.labelElapsedTime		= new System.Windows.Forms.Label();
			this.tmrApplicationStart	= new System.Windows.Forms.Timer(this.components);
			this.tmrReportPending		= new System.Windows.Forms.Timer(this.components);
			this.SuspendLayout();
			// 
			// menuMain
			// 
			this.menuMain.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					  this.menuFile,
																					  this.menuReports,
																					  this.menuView,
																					  this.menuTools,
																					  this.menuHelp});
			resources.ApplyResources(this.menuMain, "menuMain");
			// 
			// menuFile
			// 
			this.menuFile.Index = 0;
			this.menuFile.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					 this.menuFileExport,
																					 this.menuFilePrint,
																					 this.menuFileSeparator,
																					 this.menuFileExit});
			resources.ApplyResources(this.menuFile, "menuFile");
			// 
			// menuFileExport
			// 
			this.menuFileExport.Index = 0;
			resources.ApplyResources(this.menuFileExport, "menuFileExport");
			this.menuFileExport.Click += new System.EventHandler(this.menuFileExport_Click);
			// 
			// menuFilePrint
			// 
			this.menuFilePrint.Index = 1;
			resources.ApplyResources(this.menuFilePrint, "menuFilePrint");
			this.menuFilePrint.Click += new System.EventHandler(this.menuFilePrint_Click);
			// 
			// menuFileSeparator
			// 
			this.menuFileSeparator.Index = 2;
			resources.ApplyResources(this.menuFileSeparator, "menuFileSeparator");
			// 
			// menuFileExit
			// 
			this.menuFileExit.Index = 3;
			resources.ApplyResources(this.menuFileExit, "menuFileExit");
			this.menuFileExit.Click += new System.EventHandler(this.menuFileExit_Click);
			// 
			// menuReports
			// 
			this.menuReports.Index = 1;
			this.menuReports.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																						this.menuSelectReport});
			resources.ApplyResources(this.menuReports, "menuReports");
			// 
			// menuSelectReport
			// 
			this.menuSelectReport.Index = 0;
			resources.ApplyResources(this.menuSelectReport, "menuSelectReport");
			this.menuSelectReport.Click += new System.EventHandler(this.menuSelectReport_Click);
			// 
			// menuView
			// 
			this.menuView.Index = 2;
			this.menuView.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					 this.menuViewShowGroup,
																					 this.menuViewSeparator1,
																					 this.menuViewZoomIn,
																					 this.menuViewZoomOut,
																					 this.menuViewZoom,
																					 this.menuViewSeparator2,
																					 this.menuViewFirst,
																					 this.menuViewPrevious,
																					 this.menuViewNext,
																					 this.menuViewLast,
																					 this.menuViewGoToPage,
																					 this.menuViewSeparator3,
																					 this.menuViewFindText,
																					 this.menuViewRefresh});
			resources.ApplyResources(this.menuView, "menuView");
			// 
			// menuViewShowGroup
			// 
			this.menuViewShowGroup.Index = 0;
			resources.ApplyResources(this.menuViewShowGroup, "menuViewShowGroup");
			this.menuViewShowGroup.Click += new System.EventHandler(this.menuViewShowGroup_Click);
			// 
			// menuViewSeparator1
			// 
			this.menuViewSeparator1.Index = 1;
			resources.ApplyResources(this.menuViewSeparator1, "menuViewSeparator1");
			// 
			// menuViewZoomIn
			// 
			this.menuViewZoomIn.Index = 2;
			resources.ApplyResources(this.menuViewZoomIn, "menuViewZoomIn");
			this.menuViewZoomIn.Click += new System.EventHandler(this.menuViewZoomIn_Click);
			// 
			// menuViewZoomOut
			// 
			this.menuViewZoomOut.Index = 3;
			resources.ApplyResources(this.menuViewZoomOut, "menuViewZoomOut");
			this.menuViewZoomOut.Click += new System.EventHandler(this.menuViewZoomOut_Click);
			// 
			// menuViewZoom
			// 
			this.menuViewZoom.Index = 4;
			this.menuViewZoom.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																						 this.menuViewZoomWidth,
																						 this.menuViewZoomWholePage,
																						 this.menuViewZoomSeparator,
																						 this.menuViewZoomSeparator2,
																						 this.menuViewZoomCustom});
			resources.ApplyResources(this.menuViewZoom, "menuViewZoom");
			// 
			// menuViewZoomWidth
			// 
			this.menuViewZoomWidth.Index = 0;
			resources.ApplyResources(this.menuViewZoomWidth, "menuViewZoomWidth");
			this.menuViewZoomWidth.Click += new System.EventHandler(this.menuViewZoomWidth_Click);
			// 
			// menuViewZoomWholePage
			// 
			this.menuViewZoomWholePage.Index = 1;
			resources.ApplyResources(this.menuViewZoomWholePage, "menuViewZoomWholePage");
			this.menuViewZoomWholePage.Click += new System.EventHandler(this.menuViewZoomWholePage_Click);
			// 
			// menuViewZoomSeparator
			// 
			this.menuViewZoomSeparator.Index = 2;
			resources.ApplyResources(this.menuViewZoomSeparator, "menuViewZoomSeparator");
			// 
			// menuViewZoomSeparator2
			// 
			this.menuViewZoomSeparator2.Index = 3;
			resources.ApplyResources(this.menuViewZoomSeparator2, "menuViewZoomSeparator2");
			// 
			// menuViewZoomCustom
			// 
			this.menuViewZoomCustom.Index = 4;
			resources.ApplyResources(this.menuViewZoomCustom, "menuViewZoomCustom");
			this.menuViewZoomCustom.Click += new System.EventHandler(this.menuViewZoomCustom_Click);
			// 
			// menuViewSeparator2
			// 
			this.menuViewSeparator2.Index = 5;
			resources.ApplyResources(this.menuViewSeparator2, "menuViewSeparator2");
			// 
			// menuViewFirst
			// 
			this.menuViewFirst.Index = 6;
			resources.ApplyResources(this.menuViewFirst, "menuViewFirst");
			this.menuViewFirst.Click += new System.EventHandler(this.menuViewFirst_Click);
			// 
			// menuViewPrevious
			// 
			this.menuViewPrevious.Index = 7;
			resources.ApplyResources(this.menuViewPrevious, "menuViewPrevious");
			this.menuViewPrevious.Click += new System.EventHandler(this.menuViewPrevious_Click);
			// 
			// menuViewNext
			// 
			this.menuViewNext.Index = 8;
			resources.ApplyResources(this.menuViewNext, "menuViewNext");
			this.menuViewNext.Click += new System.EventHandler(this.menuViewNext_Click);
			// 
			// menuViewLast
			// 
			this.menuViewLast.Index = 9;
			resources.ApplyResources(this.menuViewLast, "menuViewLast");
			this.menuViewLast.Click += new System.EventHandler(this.menuViewLast_Click);
			// 
			// menuViewGoToPage
			// 
			this.menuViewGoToPage.Index = 10;
			resources.ApplyResources(this.menuViewGoToPage, "menuViewGoToPage");
			this.menuViewGoToPage.Click += new System.EventHandler(this.menuViewGoToPage_Click);
			// 
			// menuViewSeparator3
			// 
			this.menuViewSeparator3.Index = 11;
			resources.ApplyResources(this.menuViewSeparator3, "menuViewSeparator3");
			// 
			// menuViewFindText
			// 
			this.menuViewFindText.Index = 12;
			resources.ApplyResources(this.menuViewFindText, "menuViewFindText");
			this.menuViewFindText.Click += new System.EventHandler(this.menuViewFindText_Click);
			// 
			// menuViewRefresh
			// 
			this.menuViewRefresh.Index = 13;
			resources.ApplyResources(this.menuViewRefresh, "menuViewRefresh");
			this.menuViewRefresh.Click += new System.EventHandler(this.menuViewRefresh_Click);
			// 
			// menuTools
			// 
			this.menuTools.Index = 3;
			this.menuTools.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					  this.menuToolsDeleteStats});
			resources.ApplyResources(this.menuTools, "menuTools");
			// 
			// menuToolsDeleteStats
			// 
			this.menuToolsDeleteStats.Index = 0;
			resources.ApplyResources(this.menuToolsDeleteStats, "menuToolsDeleteStats");
			this.menuToolsDeleteStats.Click += new System.EventHandler(this.menuToolsDeleteStats_Click);
			// 
			// menuHelp
			// 
			this.menuHelp.Index = 4;
			this.menuHelp.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					  this.menuHelpTopics,
																					  this.menuHelpSeparator,
																					  this.menuHelpAbout});
			resources.ApplyResources(this.menuHelp, "menuHelp");
			// 
			// menuHelpTopics
			// 
			this.menuHelpTopics.Index = 0;
			resources.ApplyResources(this.menuHelpTopics, "menuHelpTopics");
			this.menuHelpTopics.Click += new System.EventHandler(this.menuHelpTopics_Click);
			// 
			// menuHelpSeparator
			// 
			this.menuHelpSeparator.Index = 1;
			resources.ApplyResources(this.menuHelpSeparator, "menuHelpSeparator");
			// 
			// menuHelpAbout
			// 
			this.menuHelpAbout.Index = 2;
			resources.ApplyResources(this.menuHelpAbout, "menuHelpAbout");
			this.menuHelpAbout.Click += new System.EventHandler(this.menuHelpAbout_Click);
			// 
			// imgToolbar
			// 
			this.imgToolbar.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imgToolbar.ImageStream")));
			this.imgToolbar.TransparentColor = System.Drawing.Color.Transparent;
			this.imgToolbar.Images.SetKeyName(0, "");
			this.imgToolbar.Images.SetKeyName(1, "");
			this.imgToolbar.Images.SetKeyName(2, "");
			this.imgToolbar.Images.SetKeyName(3, "");
			this.imgToolbar.Images.SetKeyName(4, "");
			this.imgToolbar.Images.SetKeyName(5, "");
			this.imgToolbar.Images.SetKeyName(6, "");
			this.imgToolbar.Images.SetKeyName(7, "");
			this.imgToolbar.Images.SetKeyName(8, "");
			this.imgToolbar.Images.SetKeyName(9, "");
			this.imgToolbar.Images.SetKeyName(10, "");
			this.imgToolbar.Images.SetKeyName(11, "");
			this.imgToolbar.Images.SetKeyName(12, "");
			this.imgToolbar.Images.SetKeyName(13, "");
			this.imgToolbar.Images.SetKeyName(14, "");
			this.imgToolbar.Images.SetKeyName(15, "");
			this.imgToolbar.Images.SetKeyName(16, "");
			this.imgToolbar.Images.SetKeyName(17, "");
			this.imgToolbar.Images.SetKeyName(18, "");
			this.imgToolbar.Images.SetKeyName(19, "");
			this.imgToolbar.Images.SetKeyName(20, "");
			this.imgToolbar.Images.SetKeyName(21, "");
			// 
			// toolBarMain
			// 
			resources.ApplyResources(this.toolBarMain, "toolBarMain");
			this.toolBarMain.Buttons.AddRange(new System.Windows.Forms.ToolBarButton[] {
																							this.toolBarButtonExport,
																							this.toolBarButtonPrint,
																							this.toolBarButtonRefresh,
																							this.toolBarButtonFind,
																							this.toolBarSeparator1,
																							this.toolBarButtonFirst,
																							this.toolBarButtonPrev,
																							this.toolBarButtonNext,
																							this.toolBarButtonLast,
																							this.toolBarSeparator2,
																							this.toolBarButtonZoomIn,
																							this.toolBarButtonZoomOut,
																							this.toolBarSeparator3,
																							this.toolBarButtonHelp});
			this.toolBarMain.ImageList = this.imgToolbar;
			this.toolBarMain.Name = "toolBarMain";
			this.toolBarMain.ButtonClick += new System.Windows.Forms.ToolBarButtonClickEventHandler(this.toolBarMain_ButtonClick);
			// 
			// toolBarButtonExport
			// 
			resources.ApplyResources(this.toolBarButtonExport, "toolBarButtonExport");
			this.toolBarButtonExport.Name = "toolBarButtonExport";
			// 
			// toolBarButtonPrint
			// 
			resources.ApplyResources(this.toolBarButtonPrint, "toolBarButtonPrint");
			this.toolBarButtonPrint.Name = "toolBarButtonPrint";
			// 
			// toolBarButtonRefresh
			// 
			resources.ApplyResources(this.toolBarButtonRefresh, "toolBarButtonRefresh");
			this.toolBarButtonRefresh.Name = "toolBarButtonRefresh";
			// 
			// toolBarButtonFind
			// 
			resources.ApplyResources(this.toolBarButtonFind, "toolBarButtonFind");
			this.toolBarButtonFind.Name = "toolBarButtonFind";
			// 
			// toolBarSeparator1
			// 
			this.toolBarSeparator1.Name = "toolBarSeparator1";
			this.toolBarSeparator1.Style = System.Windows.Forms.ToolBarButtonStyle.Separator;
			// 
			// toolBarButtonFirst
			// 
			resources.ApplyResources(this.toolBarButtonFirst, "toolBarButtonFirst");
			this.toolBarButtonFirst.Name = "toolBarButtonFirst";
			// 
			// toolBarButtonPrev
			// 
			resources.ApplyResources(this.toolBarButtonPrev, "toolBarButtonPrev");
			this.toolBarButtonPrev.Name = "toolBarButtonPrev";
			// 
			// toolBarButtonNext
			// 
			resources.ApplyResources(this.toolBarButtonNext, "toolBarButtonNext");
			this.toolBarButtonNext.Name = "toolBarButtonNext";
			// 
			// toolBarButtonLast
			// 
			resources.ApplyResources(this.toolBarButtonLast, "toolBarButtonLast");
			this.toolBarButtonLast.Name = "toolBarButtonLast";
			// 
			// toolBarSeparator2
			// 
			this.toolBarSeparator2.Name = "toolBarSeparator2";
			this.toolBarSeparator2.Style = System.Windows.Forms.ToolBarButtonStyle.Separator;
			// 
			// toolBarButtonZoomIn
			// 
			resources.ApplyResources(this.toolBarButtonZoomIn, "toolBarButtonZoomIn");
			this.toolBarButtonZoomIn.Name = "toolBarButtonZoomIn";
			// 
			// toolBarButtonZoomOut
			// 
			resources.ApplyResources(this.toolBarButtonZoomOut, "toolBarButtonZoomOut");
			this.toolBarButtonZoomOut.Name = "toolBarButtonZoomOut";
			// 
			// toolBarSeparator3
			// 
			this.toolBarSeparator3.Name = "toolBarSeparator3";
			this.toolBarSeparator3.Style = System.Windows.Forms.ToolBarButtonStyle.Separator;
			// 
			// toolBarButtonHelp
			// 
			resources.ApplyResources(this.toolBarButtonHelp, "toolBarButtonHelp");
			this.toolBarButtonHelp.Name = "toolBarButtonHelp";
			// 
			// cboZoom
			// 
			resources.ApplyResources(this.cboZoom, "cboZoom");
			this.cboZoom.Items.AddRange(new object[] {
														 resources.GetString("cboZoom.Items"),
														 resources.GetString("cboZoom.Items1")});
			this.cboZoom.Name = "cboZoom";
			this.cboZoom.SelectionChangeCommitted += new System.EventHandler(this.cboZoom_SelectionChangeCommitted);
			this.cboZoom.SelectedValueChanged += new System.EventHandler(this.cboZoom_SelectionChangeCommitted);
			this.cboZoom.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.cboZoom_KeyPress);
			this.cboZoom.Leave += new System.EventHandler(this.cboZoom_SelectionChangeCommitted);
			// 
			// label1
			// 
			resources.ApplyResources(this.label1, "label1");
			this.label1.Name = "label1";
			// 
			// labelElapsedTime
			// 
			resources.ApplyResources(this.labelElapsedTime, "labelElapsedTime");
			this.labelElapsedTime.Name = "labelElapsedTime";
			// 
			// tmrApplicationStart
			// 
			this.tmrApplicationStart.Tick += new System.EventHandler(this.tmrApplicationStart_Tick);
			// 
			// tmrReportPending
			// 
			this.tmrReportPending.Tick += new System.EventHandler(this.tmrReportPending_Tick);
			// 
			// ReportViewerForm
			// 
			resources.ApplyResources(this, "$this");
			this.Controls.AddRange(new System.Windows.Forms.Control[] {
																		  this.labelElapsedTime,
																		  this.cboZoom,
																		  this.toolBarMain,
																		  this.label1});
			this.Menu = this.menuMain;
			this.Name = "ReportViewerForm";
			this.WindowState = System.Windows.Forms.FormWindowState.Maximized;
			this.Load += new System.EventHandler(this.ReportViewerForm_Load);
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion
		#region Public Methods
		/// <summary>
		/// Gets/sets a value that indicates whether user has admin rights.
		/// </summary>
		public bool HasAdminRights
		{
			get { return m_bHasAdminRights; }
			set { m_bHasAdminRights = value; }
		}

        /// <summary>
        /// This method adds report in viewer.
        /// </summary>
        public void AddReport(string strFilePath, string strMenuTitle, string strTitle, string strDescription, string strDateRangeTitle)
        {
            // The first registered report adds a separator at the top of the Reports menu and
            // marks Crystal as available, so Load will try to create the viewer.
            if (!m_bCrystalInstalled)
            {
                m_bCrystalInstalled = true;
                MenuItem oItem = new MenuItem("-");
                menuReports.MenuItems.Add(0, oItem);
            }

            // Reports with a date range title open a date prompt first, so their menu text ends
            // with "...".
            if (strDateRangeTitle.Length > 0)
            {
                strMenuTitle += "...";
            }

            MenuItem menuItem = new MenuItem(strMenuTitle, new EventHandler(menuReportItem_Click));
            // Inserting at Count - 2 places each report after earlier reports and before the
            // separator and the Select item. For example, Reports holds [Select]; the first call
            // gives [-, Select], then [R1, -, Select]; the second call inserts at 1, giving [R1,
            // R2, -, Select]. Because later reports never shift earlier ones, the stored index
            // keys stay valid.
            menuReports.MenuItems.Add(menuReports.MenuItems.Count - 2, menuItem);
            m_oReportMenuItems.Add(menuItem.Index.ToString(), strFilePath);
            m_frmSelect.AddReport(strFilePath, strTitle, strDescription);
        }
		#endregion
		#region Form Event Handlers
        /// <summary>
        /// This method is invoked when the form loads.
        /// </summary>
        private void ReportViewerForm_Load(object sender, EventArgs e)
        {
            try
            {
                ReportViewerInfo oInfo = new ReportViewerInfo();

                // Window bounds and options come from values stored in ReportViewerInfo, such as
                // those assigned in Dispose and the View menu handlers.
                this.Size       = oInfo.MainWindowSize;
                this.Location   = oInfo.MainWindowLocation;
                this.WindowState = oInfo.MainWindowState;

                this.MinimumSize        = new Size(this.cboZoom.Right, cboZoom.Right);
                this.labelElapsedTime.Visible = oInfo.ShowTiming;

                menuViewShowGroup.Checked = oInfo.ShowGroup;

                // Called before the viewer exists so every report command starts disabled; called
                // again after the viewer setup below.
                EnableDisableControls();

                // Only tries to build the viewer when AddReport has registered at least one report
                // before the form loaded.
                if (m_bCrystalInstalled)
                {
                    try
                    {
                        InitializeViewer();
                    }
                    catch (System.IO.IOException oException)
                    {
                        // An IOException whose message names the Crystal Windows Forms assembly
                        // means the viewer assembly could not be loaded; any other IOException is
                        // rethrown to the outer catch and shown as an application error.
                        m_bCrystalInstalled = false;
                        if (oException.Message.IndexOf("CrystalDecisions.Windows.Forms") >= 0)
                        {
                            // Crystal is not installed. Swallow the exception.  
                        }
                        else
                        {
                            // Crystal IS installed, but there's a problem w/ the Cr V6 reporter.  
                            throw;
                        }
                    }
                }
                if (!m_bCrystalInstalled)
                {
                    PromptToInstall();
                }

                EnableDisableControls();

                m_frmSelect.ShowSelectFormAtAppStart = oInfo.ShowSelectFormAtAppStart;
                if (m_bCrystalInstalled)
                {
                    if (oInfo.ShowSelectFormAtAppStart)
                    {
                        // Setting Enabled starts the timer, so the select dialog opens from its
                        // Tick after Load has finished rather than from inside it.
                        tmrApplicationStart.Enabled = true;
                    }
                }
            }
            catch (Exception oException)
            {
                ReportViewerRes.ShowApplicationError(oException);
            }
        }

        private void tmrApplicationStart_Tick(object sender, EventArgs e)
        {
            try
            {
                // Disabled before showing the dialog, so a modal dialog that keeps the message
                // loop running does not get a second Tick.
                tmrApplicationStart.Enabled = false;    //	show the dialog only once at app start
                ShowSelectReportDialog();
            }
            catch (Exception oException)
            {
                ReportViewerRes.ShowApplicationError(oException);
            }
        }

        /// <summary>
        /// Each button only acts when its matching menu item is enabled. On systems where
        /// EnableDisableToolbarButton only swaps the image, the button stays clickable, and this
        /// check blocks it.
        /// </summary>
        private void toolBarMain_ButtonClick(object sender, ToolBarButtonClickEventArgs e)
        {
            if (e.Button == toolBarButtonExport && menuFileExport.Enabled)
            {
                menuFileExport_Click(sender, e);
            }
            else if (e.Button == toolBarButtonPrint && menuFilePrint.Enabled)
            {
                menuFilePrint_Click(sender, e);
            }
            else if (e.Button == toolBarButtonRefresh && menuViewRefresh.Enabled)
            {
                menuViewRefresh_Click(sender, e);
            }
            else if (e.Button == toolBarButtonFind && menuViewFindText.Enabled)
            {
                menuViewFindText_Click(sender, e);
            }
            else if (e.Button == toolBarButtonFirst && menuViewFirst.Enabled)
            {
                menuViewFirst_Click(sender, e);
            }
            else if (e.Button == toolBarButtonPrev && menuViewPrevious.Enabled)
            {
                menuViewPrevious_Click(sender, e);
            }
            else if (e.Button == toolBarButtonNext && menuViewNext.Enabled)
            {
                menuViewNext_Click(sender, e);
            }
            else if (e.Button == toolBarButtonLast && menuViewLast.Enabled)
            {
                menuViewLast_Click(sender, e);
            }
            else if (e.Button == toolBarButtonZoomIn && menuViewZoomIn.Enabled)
            {
                menuViewZoomIn_Click(sender, e);
            }
            else if (e.Button == toolBarButtonZoomOut && menuViewZoomOut.Enabled)
            {
                menuViewZoomOut_Click(sender, e);
            }
            else if (e.Button == toolBarButtonHelp)
            {
                menuHelpTopics_Click(sender, e);
            }
        }

        /// <summary>
        /// Hooked to SelectionChangeCommitted, SelectedValueChanged and Leave, so a picked item, a
        /// programmatic change or leaving after typing all apply the combo text as the zoom.
        /// </summary>
        private void cboZoom_SelectionChangeCommitted(object sender, EventArgs e)
        {
            try
            {
                SetZoomFromCombo();
            }
            catch (Exception oException)
            {
                ReportViewerRes.ShowApplicationError(oException);
            }
        }

        private void cboZoom_KeyPress(object sender, KeyPressEventArgs e)
        {
            // Enter applies typed text right away; marking the key handled stops the combo from
            // processing it further.
            if (e.KeyChar == '\r')
            {
                SetZoomFromCombo();
                e.Handled = true;
            }
        }

        private void m_oViewer_Navigate(object sender, CrystalDecisions.Windows.Forms.NavigateEventArgs e)
        {
            try
            {
                // Uses the page number from the navigation event, so First/Previous/Next/Last
                // reflect the page being moved to.
                EnableDisableControls(e.NewPageNumber);
            }
            catch (System.Exception oException)
            {
                ReportViewerRes.ShowApplicationError(oException);
            }
        }

        #endregion

        #region Menus Event Handlers

        private void menuFilePrint_Click(object sender, EventArgs e)
        {
            try
            {
                PrintDocument printDoc  = m_oPrintDialog.Document;
                PageSettings pageSet    = printDoc.DefaultPageSettings;
                // Orientation and document name come from the current report; this handler is only
                // reachable when a report is loaded, since EnableDisableControls disables Print
                // otherwise.
                pageSet.Landscape       = m_oACReport.Landscape;
                printDoc.DocumentName   = m_oACReport.ReportTitle;

                PrinterSettings printSet = printDoc.PrinterSettings;
                printSet.MinimumPage    = 1;
                printSet.MaximumPage    = m_nLastPageNumber;

                // Limits the dialog's page range to 1 through the known page count and pre-selects
                // the whole report, for example 1 to 12 for a 12-page report.
                m_oPrintDialog.PrinterSettings.MinimumPage = 1;
                m_oPrintDialog.PrinterSettings.MaximumPage = m_nLastPageNumber;
                m_oPrintDialog.PrinterSettings.FromPage = 1;
                m_oPrintDialog.PrinterSettings.ToPage = m_nLastPageNumber;

                if (m_oPrintDialog.ShowDialog(this) == DialogResult.OK)
                {
                    m_oACReport.Print(m_oPrintDialog.PrinterSettings);
                }
            }
            catch (System.Exception oException)
            {
                ReportViewerRes.ShowApplicationError(oException);
            }
        }

        private void menuFileExport_Click(object sender, EventArgs e)
        {
            try
            {
                using (ExportDialog oDlg = new ExportDialog())
                {
                    if (DialogResult.OK == oDlg.ShowForm(this))
                    {
                        // Export writes the current report to the type and file chosen in the
                        // dialog; the completion message only shows when no exception was thrown.
                        m_oACReport.ExportToDisk(oDlg.Type, oDlg.FileName);
                        ReportViewerRes.ShowExportComplete();
                    }
                }
            }
            catch (System.Exception oException)
            {
                ReportViewerRes.ShowApplicationError(oException);
            }
        }

        private void menuFileExit_Click(object sender, EventArgs e)
        {
            this.Close();
        }

        private void menuReportItem_Click(object sender, EventArgs e)
        {
            try
            {
                // When the viewer is unavailable, a report item offers installation instead of
                // opening anything.
                if (m_bCrystalInstalled)
                {
                    MenuItem mnuItem = sender as MenuItem;
                    // The sender's position in the Reports menu is the key AddReport stored with
                    // the file path.
                    string strFilename = m_oReportMenuItems[mnuItem.Index.ToString()];
                    PromptAndShowReport(strFilename);
                }
                else
                {
                    PromptToInstall();
                }
            }
            catch (System.Exception oException)
            {
                ReportViewerRes.ShowApplicationError(oException);
            }
        }

        private void menuSelectReport_Click(object sender, EventArgs e)
        {
            try
            {
                if (m_bCrystalInstalled)
                {
                    ShowSelectReportDialog();
                }
                else
                {
                    PromptToInstall();
                }
            }
            catch (System.Exception oException)
            {
                ReportViewerRes.ShowApplicationError(oException);
            }
        }

        private void menuViewFindText_Click(object sender, EventArgs e)
        {
            try
            {
                using (FindForm frmFind = new FindForm())
                {
                    frmFind.FindWhat = m_strLastFind;
                    // FindForm raises FindEvent for each search request; the handler below runs
                    // the search and reports the result back through the event args.
                    frmFind.FindEvent += new FindForm.FindEventHandler(frmFind_FindText);
                    frmFind.ShowDialog(this);
                }
            }
            catch (System.Exception oException)
            {
                ReportViewerRes.ShowApplicationError(oException);
            }
        }

        private void frmFind_FindText(object sender, FindForm.FindEventArgs e)
        {
            try
            {
                m_strLastFind = e.FindText;
                // The typed text is saved before searching, so even a failed search pre-fills the
                // next Find dialog.
                e.Found = CrystalViewer.SearchForText(m_strLastFind);
                if (!e.Found)
                {
                    ReportViewerRes.ShowSearchTextNotFoundWarning();
                }
            }
            catch (System.Exception oException)
            {
                ReportViewerRes.ShowApplicationError(oException);
            }
        }

        private void menuViewRefresh_Click(object sender, EventArgs e)
        {
            try
            {
                // The count is reset so that while the report reloads, EnableDisableControls
                // treats it as not loaded. A cancelled date prompt leaves the report as shown.
                if (PromptDateRange(m_oACReport))
                {
                    m_nLastPageNumber = 0;
                    m_oACReport.Refresh();
                    ShowReport();
                }
            }
            catch (System.Exception oException)
            {
                ReportViewerRes.ShowApplicationError(oException);
            }
        }

        private void menuViewShowGroup_Click(object sender, EventArgs e)
        {
            try
            {
                // Toggles the viewer's tool panel between the group tree and none;
                // DisplayGroupTree reads the state back from the viewer, so the menu check always
                // follows the viewer.
                DisplayGroupTree = !DisplayGroupTree;
                menuViewShowGroup.Checked = DisplayGroupTree;

                // The choice is assigned to ReportViewerInfo, and Load reads ShowGroup back to set
                // this menu check before InitializeViewer applies it.
                ReportViewerInfo oInfo = new ReportViewerInfo();
                oInfo.ShowGroup = DisplayGroupTree;
            }
            catch (System.Exception oException)
            {
                ReportViewerRes.ShowApplicationError(oException);
            }
        }

        /// <summary>
        /// Maps a boolean onto the viewer's tool panel: true shows the group tree, false hides the
        /// panel; any other panel type reads back as false.
        /// </summary>
        private bool DisplayGroupTree
        {
            get
            {
                return CrystalViewer.ToolPanelView == ToolPanelViewType.GroupTree;
            }
            set
            {
                if (value)
                {
                    CrystalViewer.ToolPanelView = ToolPanelViewType.GroupTree;
                }
                else
                {
                    CrystalViewer.ToolPanelView = ToolPanelViewType.None;
                }
            }
        }

        private void menuViewZoom_Click(object sender, EventArgs e)
        {
            try
            {
                // Zoom items created in the constructor carry their percentage only in their text,
                // so it is parsed back, for example "150%" gives 150.
                MenuItem menuItem = sender as MenuItem;
                int nZoom = ParseZoomPercent(menuItem.Text);
                SetZoom(nZoom);
            }
            catch (System.Exception oException)
            {
                ReportViewerRes.ShowApplicationError(oException);
            }
        }

        private void menuViewFirst_Click(object sender, EventArgs e)
        {
            try
            {
                CrystalViewer.ShowFirstPage();
            }
            catch (System.Exception oException)
            {
                ReportViewerRes.ShowApplicationError(oException);
            }
        }

        private void menuViewPrevious_Click(object sender, EventArgs e)
        {
            try
            {
                CrystalViewer.ShowPreviousPage();
            }
            catch (System.Exception oException)
            {
                ReportViewerRes.ShowApplicationError(oException);
            }
        }

        private void menuViewNext_Click(object sender, EventArgs e)
        {
            this.CrystalViewer.ShowNextPage();
        }

        private void menuViewLast_Click(object sender, EventArgs e)
        {
            this.CrystalViewer.ShowLastPage();
        }

        private void menuViewGoToPage_Click(object sender, EventArgs e)
        {
            using (SetValueForm frmSetValue = new SetValueForm(ReportViewerRes.GoToFormTitle,
                ReportViewerRes.GoToFormLabel, ReportViewerRes.HelpIDs.GoToForm))
            {
                // The dialog starts on the current page and accepts values from 1 to the loaded
                // page count.
                frmSetValue.Value = CrystalViewer.GetCurrentPageNumber();
                frmSetValue.MinimumValue = 1;
                frmSetValue.MaximumValue = m_nLastPageNumber;

                if (DialogResult.OK == frmSetValue.ShowDialog(this))
                {
                    this.CrystalViewer.ShowNthPage(frmSetValue.Value);
                }
            }
        }

        private void menuViewZoomIn_Click(object sender, EventArgs e)
        {
            try
            {
                // Doubles the current zoom and clamps it to 400. For example 300 becomes 600 and
                // is clamped to 400. Page Width or Whole Page read as 100 here, so zooming in from
                // them gives 200.
                int nZoom = GetAdjustedZoomFromCombo();
                nZoom *= 2;
                if (nZoom > (int)CrystalZoomValues.Maximum)
                {
                    nZoom = (int)CrystalZoomValues.Maximum;
                }
                SetZoom(nZoom);
            }
            catch (System.Exception oException)
            {
                ReportViewerRes.ShowApplicationError(oException);
            }
        }

        private void menuViewZoomOut_Click(object sender, EventArgs e)
        {
            try
            {
                int nZoom = GetAdjustedZoomFromCombo();
                // Halves with rounding and clamps at 25: 75 gives 37.5, which rounds to 38; 25
                // gives 12.5, which rounds to 12 and is raised to 25.
                nZoom = (int)Math.Round(nZoom / 2.0);
                if (nZoom < (int)CrystalZoomValues.Minimum)
                {
                    nZoom = (int)CrystalZoomValues.Minimum;
                }
                SetZoom(nZoom);
            }
            catch (System.Exception oException)
            {
                ReportViewerRes.ShowApplicationError(oException);
            }
        }

        private void menuViewZoomWidth_Click(object sender, EventArgs e)
        {
            try
            {
                // PageWidth and WholePage are passed as the special zoom values 1 and 2 rather
                // than as percentages.
                SetZoom((int)CrystalZoomValues.PageWidth);
            }
            catch (System.Exception oException)
            {
                ReportViewerRes.ShowApplicationError(oException);
            }
        }

        private void menuViewZoomWholePage_Click(object sender, EventArgs e)
        {
            try
            {
                SetZoom((int)CrystalZoomValues.WholePage);
            }
            catch (System.Exception oException)
            {
                ReportViewerRes.ShowApplicationError(oException);
            }
        }

        private void menuViewZoomCustom_Click(object sender, EventArgs e)
        {
            try
            {
                using (SetValueForm frmSetValue = new SetValueForm(ReportViewerRes.ZoomFormTitle,
                    ReportViewerRes.ZoomFormLabel, ReportViewerRes.HelpIDs.ZoomForm))
                {
                    frmSetValue.ForceInvalidValue = true;
                    // The dialog is limited to 25 to 400 and starts from the combo's zoom, with
                    // Page Width or Whole Page shown as 100.
                    frmSetValue.MinimumValue = (int)CrystalZoomValues.Minimum;
                    frmSetValue.MaximumValue = (int)CrystalZoomValues.Maximum;
                    frmSetValue.Value = GetAdjustedZoomFromCombo();
                    if (DialogResult.OK == frmSetValue.ShowDialog(this))
                    {
                        SetZoom(frmSetValue.Value);
                    }
                }
            }
            catch (System.Exception oException)
            {
                ReportViewerRes.ShowApplicationError(oException);
            }
        }

        private void menuToolsDeleteStats_Click(object sender, EventArgs e)
        {
            try
            {
                // Only users flagged through HasAdminRights may delete statistics; others get an
                // error and no dialog.
                if (!this.m_bHasAdminRights)
                {
                    ReportViewerRes.ShowNoAdminRightsError();
                }
                else
                {
                    using (DeleteStatsForm frmDelete = new DeleteStatsForm())
                    {
                        if (DialogResult.OK == frmDelete.ShowDialog(this))
                        {
                            // The dialog either deletes all statistics or those up to a chosen
                            // date; each path logs what was deleted and shows the operation's
                            // elapsed time in the timing label.
                            if (frmDelete.DeleteAll)
                            {
                                StatsData oStats = new StatsData();
                                oStats.DeleteAll(this);
                                ReportViewerRes.LogStatsDeleted();
                                this.labelElapsedTime.Text = oStats.ElapsedTime.ToString();
                            }
                            else
                            {
                                DateTime dateThrough = frmDelete.DeleteThrough;
                                StatsData oStats = new StatsData();
                                oStats.DeleteThrough(this, dateThrough);
                                ReportViewerRes.LogStatsDeletedThrough(dateThrough);
                                this.labelElapsedTime.Text = oStats.ElapsedTime.ToString();
                            }
                        }
                    }
                }
            }
            catch (System.Exception oException)
            {
                ReportViewerRes.ShowApplicationError(oException);
            }
        }

        private void menuHelpTopics_Click(object sender, EventArgs e)
        {
            try
            {
                base.ShowHelp();
            }
            catch (Exception oException)
            {
                ReportViewerRes.ShowApplicationError(oException);
            }
        }

		private void menuHelpAbout_Click(object sender, EventArgs e)
		{
			try
			{
                // The numeric argument is passed through unchanged to AboutBoxForm.
                using (AboutBoxForm oAbout = new AboutBoxForm(56256))
				{
					oAbout.ShowDialog();
				}
			}
			catch (Exception oException)
			{
				ReportViewerRes.ShowApplicationError( oException );
			}
		}
		#endregion
		#region Private Methods
		private CrystalReportViewer CrystalViewer
		{
			// Null until InitializeViewer has run, or if m_oViewer holds anything other than a
			// CrystalReportViewer.
			get { return m_oViewer as CrystalReportViewer; }
		}

		private int CurrentPageNumber
		{
			// Queries the viewer each time; EnableDisableControls only reads it once m_oViewer
			// exists.
			get { return CrystalViewer.GetCurrentPageNumber(); }
		}

		private void InitializeViewer()
		{
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(ReportViewerForm));
			// A new viewer is created each time this runs, including from ReinitializeViewer after
			// a failed report.
			m_oViewer = new CrystalReportViewer();
			CrystalViewer.AccessibleDescription = resources.GetString("crView.AccessibleDescription");
			CrystalViewer.AccessibleName = resources.GetString("crView.AccessibleName");
			// The viewer's built-in toolbar and close button are hidden because the form's menu,
			// toolbar and zoom combo drive the viewer instead.
			CrystalViewer.DisplayToolbar = false;
			CrystalViewer.ShowCloseButton = false;
			CrystalViewer.Font = ((System.Drawing.Font)(resources.GetObject("crView.Font")));
			CrystalViewer.Name = "crView";
			CrystalViewer.RightToLeft = this.RightToLeft;
			CrystalViewer.Dock = System.Windows.Forms.DockStyle.Fill;
			// Applies the View > Show Group check, which Load has already set from
			// ReportViewerInfo.
			DisplayGroupTree = menuViewShowGroup.Checked;
			CrystalViewer.Navigate += new CrystalDecisions.Windows.Forms.NavigateEventHandler(m_oViewer_Navigate);
			this.Controls.Add(CrystalViewer);
			// Docked controls lay out in reverse z-order, so bringing the fill-docked viewer to
			// the front makes it take only the space left by the toolbar.
			CrystalViewer.BringToFront();

			ReportViewerInfo oInfo = new ReportViewerInfo();
			// Restores the zoom last assigned to ReportViewerInfo, updating the menu, the combo
			// and the viewer together.
			SetZoom(oInfo.Zoom);
		}

		//	prompt for date range if necessary
		//	after prompting for date range,
		//	initialize the public CrystalDocument member data
		//	on success, show the report
		private void PromptAndShowReport(string strFileName)
		{
			// The file name serves as the error title until the report has loaded far enough to
			// give its own title.
			string strTitle = strFileName;
			ACReport oACReport = null;
			m_nLastPageNumber = 0;
			try
			{
				oACReport = new ACReport(strFileName);
				strTitle = oACReport.ReportTitle;

				// The new report replaces the current one only if its date prompt is accepted.
				if (PromptDateRange(oACReport))
				{
					if (m_oACReport != null) { m_oACReport.Dispose(); m_oACReport = null; }
					m_oACReport = oACReport;
					// Clearing the local reference passes ownership to m_oACReport, so the catch
					// below cannot dispose the report now shown.
					oACReport = null;
					ShowReport();
				}
			}
			catch (Exception oException)
			{
				// Only a report that never became current is disposed here; m_oACReport is left to
				// ShowReport's own error handling.
				if (oACReport != null) { oACReport.Dispose(); oACReport = null; }
				ReportViewerRes.ShowReportError(strTitle, oException, MessageBoxButtons.OK);
			}
		}

		private bool PromptDateRange(ACReport oACReport)
		{
			// Reports with an empty date range title need no prompt and always return true.
			if (oACReport.DateRangeTitle.Length > 0)
			{
				using (ReportParametersForm frmDateRange = new ReportParametersForm(
						   oACReport.ReportTitle, oACReport.DateRangeTitle, m_oRange))
				{
					// Cancel returns false and leaves m_oRange unchanged; any other result stores
					// the chosen type and dates for this and later reports.
					if (DialogResult.Cancel == frmDateRange.ShowDialog(this))
					{
						return false;
					}
					else
					{
						m_oRange = new DateRangeItem(frmDateRange.DateRangeType,
							frmDateRange.StartDateTime, frmDateRange.EndDateTime);
					}
				}
			}
			return true;
		}

		private void SetReportDateRange()
		{
			// Only reports with a date range title get Start and End values.
			if (m_oACReport.DateRangeTitle.Length > 0)
			{
				// Tracks which assignment is running, so a failure on Start logs the start
				// parameter and a failure on End logs the end parameter.
				string strParamName = "ReportStart";
				try
				{
					m_oACReport.Start = m_oRange.Start;
					strParamName = "ReportEnd";
					m_oACReport.End = m_oRange.End;
				}
				catch (COMException)
				{
					// A COMException is logged and swallowed, so the report still runs; if Start
					// fails, End is not attempted.
					ReportViewerRes.LogParameterMissing(m_oACReport.ReportTitle, strParamName);
				}
			}
		}

		private void ShowReport()
		{
			using (WaitForm oWait = new WaitForm())
			{
				string strReportName = m_oACReport.ReportTitle;
				// Repeats until the report is shown or the user gives up: a DbmsException ends
				// after one message, and any other error offers Retry or Cancel.
				while (true)
				{
					try
					{
						// m_nLastPageNumber is 0 at this point, so report commands stay disabled
						// while the pages are prepared.
						EnableDisableControls();

						oWait.ShowTiming = this.labelElapsedTime.Visible;
						// The WaitForm runs WaitForAllPages. Any exception it raised is stored in
						// m_oBackgroundException and thrown here, so the retry handling below
						// deals with it.
						oWait.ShowDialog(this, new ThreadStart(WaitForAllPages));
						if (m_oBackgroundException != null) throw m_oBackgroundException;

						CrystalViewer.ReportSource = m_oACReport.CrystalDocument;
						// Applies the combo's zoom to the newly bound document.
						SetZoomFromCombo();

						// The viewer may not have a current page yet, so the timer keeps polling
						// and updates the page count and controls once it does.
						this.tmrReportPending.Enabled = true;
						this.labelElapsedTime.Text = oWait.ElapsedTime.ToString();
						break;
					}
					catch (DbmsException oException)
					{
						ReportViewerRes.ShowReportError(strReportName, oException, MessageBoxButtons.OK);
						ReinitializeViewer();
						break;
					}
					catch (Exception oException)
					{
						// After Retry the loop runs again, and because m_oBackgroundException is
						// still set, WaitForAllPages first reconnects the database.
						if (DialogResult.Cancel == ReportViewerRes.ShowReportError(
								strReportName, oException, MessageBoxButtons.RetryCancel))
						{
							ReinitializeViewer();
							break;
						}
					}
				}
			}
		}

		private void ReinitializeViewer()
		{
			// The failed viewer is replaced with a fresh one, which also reapplies the stored zoom
			// and group setting.
			this.Controls.Remove(CrystalViewer);
			InitializeViewer();
			ACReport oACReport = m_oACReport;
			// The report is cleared before EnableDisableControls so every report command is
			// disabled, and it is disposed only afterwards.
			m_oACReport = null;
			m_nLastPageNumber = 0;
			EnableDisableControls();
			if (oACReport != null)
			{
				oACReport.Dispose();
				oACReport = null;
			}
		}

		private void WaitForAllPages()
		{
			try
			{
				// A leftover exception from the previous attempt is the signal to reconnect the
				// database before trying again.
				if (m_oBackgroundException != null)
				{
					m_oACReport.ReconnectDatabase();
				}
				SetReportDateRange();
				// Reading LastPage gives the page count used for navigation limits and print
				// ranges; a success clears any earlier exception.
				m_nLastPageNumber = m_oACReport.LastPage;
				m_oBackgroundException = null;
			}
			catch (Exception oException)
			{
				m_oBackgroundException = oException;
			}
		}

        private void tmrReportPending_Tick(object sender, EventArgs e)
        {
            // Waits until the viewer reports a real current page, then re-reads the page count and
            // updates the controls once.
            if (this.CurrentPageNumber > 0)
            {
                this.tmrReportPending.Enabled = false;
                m_nLastPageNumber = m_oACReport.LastPage;
                EnableDisableControls();
            }
        }

        private void InitializePrintDialog()
        {
            // Gives the shared dialog its own PrinterSettings and allows page ranges but not
            // selection or print-to-file.
            PrinterSettings printSettings = new PrinterSettings();
            m_oPrintDialog.PrinterSettings = printSettings;
            m_oPrintDialog.AllowSelection = false;
            m_oPrintDialog.AllowSomePages = true;
            m_oPrintDialog.AllowPrintToFile = false;

            PrintDocument printDoc = m_oPrintDialog.Document;
            // Creates the print document and its page settings when missing, so
            // menuFilePrint_Click can use them directly.
            if (printDoc == null)
            {
                printDoc = new PrintDocument();
                m_oPrintDialog.Document = printDoc;
            }

            PageSettings pageSet = printDoc.DefaultPageSettings;
            if (pageSet == null)
            {
                pageSet = new PageSettings();
                m_oPrintDialog.Document.DefaultPageSettings = pageSet;
            }

            pageSet.Color = true;
        }

		private void EnableDisableControls()
		{
			// Uses page 1 when no viewer exists, so the overload below can run before a report or
			// viewer is available.
			int nCurrentPageNumber = 1;
			if (m_bCrystalInstalled && m_oViewer != null)
			{
				nCurrentPageNumber = CurrentPageNumber;
			}
			EnableDisableControls(nCurrentPageNumber);
		}

		private void EnableDisableControls(int nCurrentPageNumber)
		{
			// Report commands need an available viewer, a loaded report and a known page count. On
			// page 3 of 5 every command is enabled. On page 1 of 5 First and Previous are
			// disabled. In a one-page report every navigation command, including Go To Page, is
			// disabled.
			bool bEnableDisable = m_bCrystalInstalled && m_oACReport != null && m_nLastPageNumber != 0;
			bool bFirstPage = bEnableDisable && (nCurrentPageNumber == 1);
			bool bLastPage = bEnableDisable && (nCurrentPageNumber == m_nLastPageNumber);

			menuFileExport.Enabled			= bEnableDisable;
			menuFilePrint.Enabled			= bEnableDisable;
			menuViewRefresh.Enabled			= bEnableDisable;
			menuViewShowGroup.Enabled		= bEnableDisable;
			menuViewFirst.Enabled			= bEnableDisable && !bFirstPage;
			menuViewPrevious.Enabled		= bEnableDisable && !bFirstPage;
			menuViewNext.Enabled			= bEnableDisable && !bLastPage;
			menuViewLast.Enabled			= bEnableDisable && !bLastPage;
			menuViewFindText.Enabled		= bEnableDisable;
			menuViewGoToPage.Enabled		= bEnableDisable && !(bFirstPage && bLastPage);
			menuViewZoomIn.Enabled			= bEnableDisable;
			menuViewZoomOut.Enabled			= bEnableDisable;
			// Every item in the Zoom submenu, including the width, whole-page and percentage
			// items, follows the same loaded-report rule.
			foreach (MenuItem menuItem in menuViewZoom.MenuItems)
			{
				menuItem.Enabled = bEnableDisable;
			}

			// Toolbar buttons copy the state of their menu items, so both always agree.
			EnableDisableToolbarButton(toolBarButtonExport, menuFileExport.Enabled);
			EnableDisableToolbarButton(toolBarButtonPrint, menuFilePrint.Enabled);
			EnableDisableToolbarButton(toolBarButtonRefresh, menuViewRefresh.Enabled);
			EnableDisableToolbarButton(toolBarButtonFind, menuViewFindText.Enabled);
			EnableDisableToolbarButton(toolBarButtonFirst, menuViewFirst.Enabled);
			EnableDisableToolbarButton(toolBarButtonPrev, menuViewPrevious.Enabled);
			EnableDisableToolbarButton(toolBarButtonNext, menuViewNext.Enabled);
			EnableDisableToolbarButton(toolBarButtonLast, menuViewLast.Enabled);
			EnableDisableToolbarButton(toolBarButtonZoomIn, menuViewZoomIn.Enabled);
			EnableDisableToolbarButton(toolBarButtonZoomOut, menuViewZoomOut.Enabled);

			// The combo follows the Custom zoom item, which the loop above has just set.
			cboZoom.Enabled = menuViewZoomCustom.Enabled;
		}

		private static void EnableDisableToolbarButton(ToolBarButton button, bool enable)
		{
			// Windows XP
			if ((Environment.OSVersion.Version.Major >= 5) &&
				(Environment.OSVersion.Version.Minor >= 1))
			{
				// On systems that pass this version check, the button is simply enabled or
				// disabled.
				button.Enabled = enable;
			}
			// Backward compatibility
			else
			{
				// Otherwise the disabled look comes from the image list: even indexes are the
				// enabled images and the next odd index is the disabled one. For example,
				// disabling a button on image 4 moves it to 5, and enabling it moves it back to 4.
				// The button still accepts clicks, which toolBarMain_ButtonClick filters out.
				if (!enable && (button.ImageIndex % 2 == 0))
				{
					button.ImageIndex = button.ImageIndex + 1;
				}
				else if (enable && (button.ImageIndex % 2 == 1))
				{
					button.ImageIndex = button.ImageIndex - 1;
				}
			}
		}

        private void ShowSelectReportDialog()
        {
            if (m_frmSelect != null)
            {
                if (m_oACReport != null)
                {
                    // Preselects the report that is already open, so the dialog shows what is
                    // currently displayed.
                    m_frmSelect.SelectedReport = m_oACReport.ReportFilePath;
                }
                DialogResult dlgResult = m_frmSelect.ShowDialog(this);
                ReportViewerInfo oInfo = new ReportViewerInfo();
                // The dialog's "show at start" choice is saved whatever button closed it; only OK
                // opens the selected report.
                oInfo.ShowSelectFormAtAppStart = m_frmSelect.ShowSelectFormAtAppStart;
                if (DialogResult.OK == dlgResult)
                {
                    PromptAndShowReport(m_frmSelect.SelectedReport);
                }
            }
        }

		private int GetAdjustedZoomFromCombo()
		{
			int nZoom = GetZoomFromCombo();
			// Page Width (1) and Whole Page (2) fall below the minimum and become 100, so zoom in,
			// zoom out and custom zoom start from a real percentage.
			if (nZoom < (int)CrystalZoomValues.Minimum)
			{
				nZoom = (int)CrystalZoomValues.InvalidDefault;
			}
			return nZoom;
		}

		private static int GetZoomWithinMinMax(int nZoom)
		{
			// Page Width and Whole Page pass through unchanged; percentages are clamped to 25 to
			// 400, for example 900 gives 400 and 10 gives 25.
			switch (nZoom)
			{
				case (int)CrystalZoomValues.PageWidth:
				case (int)CrystalZoomValues.WholePage:
					break;
				default:
				{
					// Set nZoom within min/max
					if (nZoom > (int)CrystalZoomValues.Maximum)
					{
						nZoom = (int)CrystalZoomValues.Maximum;
					}
					else if (nZoom < (int)CrystalZoomValues.Minimum)
					{
						nZoom = (int)CrystalZoomValues.Minimum;
					}
					break;
				}
			}

			return nZoom;
		}

        private void SetZoomFromCombo()
        {
            // Applies the combo's zoom to the menu and viewer only; GetZoomFromCombo has already
            // corrected the combo text if it was invalid.
            int nZoom = GetZoomFromCombo();
            SetZoomOnMenuAndViewer(nZoom);
        }

		private int GetZoomFromCombo()
		{
			string strZoom = cboZoom.Text;
			int nZoom = (int)CrystalZoomValues.PageWidth;
			bool bInvalid = false;
			try
			{
				// The combo text is compared with the menu captions without their "&" markers or
				// anything from "(" onward, so the width and whole-page entries match their menu
				// items.
				if (strZoom.Equals(TextWithoutAccelerator(menuViewZoomWidth)))
				{
					nZoom = (int)CrystalZoomValues.PageWidth;
				}
				else if (strZoom.Equals(TextWithoutAccelerator(menuViewZoomWholePage)))
				{
					nZoom = (int)CrystalZoomValues.WholePage;
				}
				else
				{
					// A typed 1 or 2 would collide with the Page Width and Whole Page codes, so it
					// is treated as invalid and replaced by 25.
					nZoom = ParseZoomPercent(strZoom);
					if (nZoom == (int)CrystalZoomValues.PageWidth ||
						nZoom == (int)CrystalZoomValues.WholePage)
					{
						nZoom = (int)CrystalZoomValues.Minimum;
						bInvalid = true;
					}
				}
			}
			catch (System.FormatException)
			{
				// Text that is not a number, or is too large for an int, keeps the Page Width
				// default and marks the value invalid.
				bInvalid = true;
			}
			catch (System.OverflowException)
			{
				bInvalid = true;
			}

			// Invalid or out-of-range values are corrected and written back to the combo. For
			// example, "900%" becomes 400 and shows "400%"; unparsable text stays Page Width and
			// shows the width caption.
			if (bInvalid || (nZoom != GetZoomWithinMinMax(nZoom)))
			{
				nZoom = GetZoomWithinMinMax(nZoom);
				// update value in combo
				SetZoomInCombo(nZoom);
			}
			return nZoom;
		}

		private string TextWithoutAccelerator(MenuItem oMenu)
		{
			// Drops everything from the first "(" and then removes every "&", so a caption like
			// "Page &Width (x)" becomes "Page Width ".
			if (oMenu.Text.Contains("("))
			{
				return TextWithoutAccelerator(oMenu.Text.Substring(0, oMenu.Text.IndexOf("(")));
			}
			else
			{
				return TextWithoutAccelerator(oMenu.Text);
			}
		}

		private string TextWithoutAccelerator(string strText)
		{
			return strText.Replace("&", string.Empty);
		}

		/// <summary>
		/// Use this when the zoom comes from somewhere other than the combo, so the menu, the
		/// viewer and the combo text all change together.
		/// </summary>
		private void SetZoom(int nZoom)
		{
			SetZoomOnMenuAndViewer(nZoom);
			SetZoomInCombo(nZoom);
		}

		private void SetZoomOnMenuAndViewer(int nZoom)
		{
			// uncheck all menuItem check boxes
			foreach (MenuItem menu in menuViewZoom.MenuItems)
            {
                // Clears every check in the Zoom submenu so exactly one item ends up checked
                // below.
                menu.Checked = false;
            }

            switch (nZoom)
			{
				case (int)ReportViewerForm.CrystalZoomValues.WholePage:
				{
					menuViewZoomWholePage.Checked = true;
					break;
				}
				case (int)ReportViewerForm.CrystalZoomValues.PageWidth:
				{
					menuViewZoomWidth.Checked = true;
					break;
				}
				default:
				{
					// A percentage starts as Custom and moves its check to a fixed item if one has
					// the same text. For example, 150 checks "150%", while 120 stays on Custom.
					menuViewZoomCustom.Checked = true;

					string strZoom = GetZoomPercentString(nZoom);
					foreach (MenuItem menu in menuViewZoom.MenuItems)
					{
						if (strZoom.CompareTo(menu.Text) == 0)
						{
							menu.Checked = true;
							menuViewZoomCustom.Checked = false;
							break;
						}
					}
					break;
				}
			}
			// The viewer receives the value as-is: 1 and 2 for the fit modes, or the percentage.
			CrystalViewer.Zoom(nZoom);

			ReportViewerInfo oInfo = new ReportViewerInfo();
			// Stored in ReportViewerInfo so InitializeViewer can restore it next time.
			oInfo.Zoom = nZoom;
		}

		private static string GetZoomPercentString(int nZoom)
		{
			// Pattern 2 puts the symbol before the number, for example "%150"; every other pattern
			// appends it with no space, for example "150%".
			if ((int)(NumberFormatInfo.CurrentInfo.PercentPositivePattern) == 2)
			{
				// the percent symbol is placed before the number
				return NumberFormatInfo.CurrentInfo.PercentSymbol + nZoom.ToString();
			}

			// the percent symbol is placed after the number
			return nZoom.ToString() + NumberFormatInfo.CurrentInfo.PercentSymbol;
		}

		private static int ParseZoomPercent(string strZoomPercent)
		{
			char[] rgPercent = NumberFormatInfo.CurrentInfo.PercentSymbol.ToCharArray();
			// Strips whitespace and then percent-symbol characters from both ends; int.Parse
			// throws FormatException or OverflowException on anything else, which GetZoomFromCombo
			// catches.
			string strNumber = strZoomPercent.Trim().Trim(rgPercent);
			return int.Parse(strNumber);
		}

		private void SetZoomInCombo(int nZoom)
		{
			string strZoom;
			// The fit modes show their menu captions without accelerators; percentages use the
			// same format as the menu items, so SetZoomOnMenuAndViewer's text comparison matches.
			switch (nZoom)
			{
				case (int)ReportViewerForm.CrystalZoomValues.WholePage:
				{
					cboZoom.Text = TextWithoutAccelerator(menuViewZoomWholePage);
					break;
				}
				case (int)ReportViewerForm.CrystalZoomValues.PageWidth:
				{
					cboZoom.Text = TextWithoutAccelerator(menuViewZoomWidth);
					break;
				}
				default:
				{
					strZoom = GetZoomPercentString(nZoom);
					cboZoom.Text = strZoom;
					break;
				}
			}
		}

		private void PromptToInstall()
		{
			if (DialogResult.Yes == ReportViewerRes.ShowMissingComponentsQuestion())
			{
				using (InsertInstallMediaForm frmInsert = new InsertInstallMediaForm(
					ReportViewerRes.InsertCDTitle, ReportViewerRes.InsertCDMessage))
				{
					string strPath = "";
					// Each pass searches the current candidates for the installer. If it is found,
					// the installer is started and the application told to exit; otherwise the
					// insert-media dialog is shown, and Retry searches again with any new volume.
					do
					{
						strPath = GetInstallPath(frmInsert.NewVolume, frmInsert.GetCDDrives());
						if (strPath.Length > 0)
						{
							System.Diagnostics.Process.Start(strPath);
							System.Windows.Forms.Application.Exit();
						}
					} while (DialogResult.Retry == frmInsert.ShowDialog(this));
				}
			}
		}

		private string GetInstallPath(string strNewVolume, string[] strCDDrives)
		{
			// Fill drives[0] with location specified in registry
			int nDrives = strCDDrives.GetLength(0) + 2;
			string[] drives = new string[nDrives];
			int i = 0;
			// Candidates are searched in this order: the WrkInst folder under the server path, the
			// requested volume, then each CD drive.
			drives[i++] = Path.Combine(AscentInfo.ServerPath, "WrkInst");

			// Fill drives[1] with requested install path
			if (strNewVolume.Length > 0)
			{
				drives[i++] = strNewVolume;
			}

			// Fill remaining drives with cd drives
			foreach (string strDrive in strCDDrives)
			{
				// A CD drive equal to the requested volume is skipped because it is already in the
				// list. For example, drives {D:\, E:\} with volume E:\ give [server WrkInst, E:\,
				// D:\].
				if (strDrive.CompareTo(strNewVolume) != 0)
				{
					drives[i++] = strDrive;
				}
			}
			Array.Resize(ref drives, i);

			// Search for Reports\setup.exe
			foreach (string strDrive in drives)
			{
				// Returns the first location containing Reports\Setup.exe, or an empty string when
				// none does, which PromptToInstall treats as not found.
				string strSetup = Path.Combine(strDrive, @"Reports\Setup.exe");
				if (File.Exists(strSetup))
				{
					return strSetup;
				}
			}

			return string.Empty;
		}

		#endregion

		#region Zoom Enumerations

        /// <summary>
        /// PageWidth and WholePage are special codes below Minimum, so they cannot clash with real
        /// percentages in the 25 to 400 range; InvalidDefault is the 100 used when a fit mode must
        /// be read as a percentage.
        /// </summary>
        public enum CrystalZoomValues : int
        {
            PageWidth = 1,
            WholePage = 2,
            InvalidDefault = 100,
            Minimum = 25,
            Maximum = 400
        }
		#endregion
	}
}
