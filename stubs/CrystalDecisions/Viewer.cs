// Stand-in for the report engine's Windows Forms viewer (CrystalDecisions.Windows.Forms) under the
// report viewer (046): shows the pages of its report source as plain text, one at a time, with a
// list of the pages as its tool panel.
using System;
using System.Drawing;
using System.Windows.Forms;
using CrystalDecisions.CrystalReports.Engine;

namespace CrystalDecisions.Windows.Forms
{
    public enum ToolPanelViewType { None, GroupTree, ParameterPanel }

    public class NavigateEventArgs : EventArgs
    {
        public NavigateEventArgs(int nCurrent, int nNew) { CurrentPageNumber = nCurrent; NewPageNumber = nNew; }
        public int CurrentPageNumber { get; private set; }
        public int NewPageNumber { get; private set; }
    }

    public delegate void NavigateEventHandler(object source, NavigateEventArgs e);

    public class CrystalReportViewer : UserControl
    {
        private readonly TextBox m_txtPage = new TextBox { Name = "txtPage", Multiline = true, ReadOnly = true, HideSelection = false, WordWrap = false, ScrollBars = ScrollBars.Both, Dock = DockStyle.Fill, BackColor = SystemColors.Window };
        private readonly ListBox m_lstPages = new ListBox { Name = "lstPages", Dock = DockStyle.Left, Width = 120, Visible = false };
        private ReportDocument m_oReport;
        private int m_nPage;
        private int m_nFindPage, m_nFindEnd;
        private ToolPanelViewType m_eToolPanel = ToolPanelViewType.GroupTree;

        public event NavigateEventHandler Navigate;

        public bool DisplayToolbar { get; set; }
        public bool ShowCloseButton { get; set; }

        public CrystalReportViewer()
        {
            Controls.Add(m_txtPage);
            Controls.Add(m_lstPages);
            m_lstPages.SelectedIndexChanged += delegate { if (m_lstPages.SelectedIndex >= 0) ShowNthPage(m_lstPages.SelectedIndex + 1); };
            Zoom(100);
        }

        public ToolPanelViewType ToolPanelView
        {
            get { return m_eToolPanel; }
            set { m_eToolPanel = value; m_lstPages.Visible = value == ToolPanelViewType.GroupTree; }
        }

        /// <summary>The report document shown; setting it shows its first page.</summary>
        public object ReportSource
        {
            get { return m_oReport; }
            set
            {
                m_oReport = (ReportDocument)value;
                m_lstPages.Items.Clear();
                for (int i = 1; i <= m_oReport.PageCount; i++)
                    m_lstPages.Items.Add("Page " + i);
                m_nPage = 0;
                m_nFindPage = 0;
                ShowNthPage(1);
            }
        }

        /// <summary>The page shown, from 1; 0 while no report is shown.</summary>
        public int GetCurrentPageNumber() { return m_nPage; }

        public void ShowFirstPage() { ShowNthPage(1); }
        public void ShowPreviousPage() { ShowNthPage(m_nPage - 1); }
        public void ShowNextPage() { ShowNthPage(m_nPage + 1); }
        public void ShowLastPage() { ShowNthPage(m_oReport.PageCount); }

        public void ShowNthPage(int nPage)
        {
            nPage = Math.Max(1, Math.Min(nPage, m_oReport.PageCount));
            if (nPage == m_nPage) return;
            Navigate?.Invoke(this, new NavigateEventArgs(m_nPage, nPage));
            m_nPage = nPage;
            m_txtPage.Text = m_oReport.PageText(nPage);
            m_lstPages.SelectedIndex = nPage - 1;
        }

        /// <summary>Zoom in percent; 1 (page width) and 2 (whole page) show the text at 100%.</summary>
        public void Zoom(int nZoom)
        {
            float fPercent = nZoom <= 2 ? 100f : nZoom;
            m_txtPage.Font = new Font(FontFamily.GenericMonospace, 9f * fPercent / 100f);
            PerformLayout();    // Mono gives a text box one line's height on a new font
        }

        /// <summary>Finds the text after the last match (or from the page shown), going on to later pages; selects it.</summary>
        public bool SearchForText(string strText)
        {
            if (m_oReport == null || strText.Length == 0) return false;
            int nPage = m_nPage;
            int nStart = m_nFindPage == m_nPage ? m_nFindEnd : 0;
            for (; nPage <= m_oReport.PageCount; nPage++, nStart = 0)
            {
                int nAt = m_oReport.PageText(nPage).IndexOf(strText, nStart, StringComparison.CurrentCultureIgnoreCase);
                if (nAt >= 0)
                {
                    ShowNthPage(nPage);
                    m_txtPage.Select(nAt, strText.Length);
                    m_txtPage.ScrollToCaret();
                    m_nFindPage = nPage;
                    m_nFindEnd = nAt + strText.Length;
                    return true;
                }
            }
            return false;
        }
    }
}
