/*
 * A Windows Forms user control, also exposed to COM as an ActiveX control, in which the user
 * builds a list of filter criteria rows. Its state can be read and written as XML. Each row claims
 * a criteria type from the shared CriteriaMgr singleton and gives it back when the row is removed,
 * so the Add menu shows only types that are still free. Rows are stacked in a scrolling panel and
 * laid out again after a removal. Edits raise FilterChanged and enable Apply, except while
 * Initialize loads XML. Batch field values come from the host: it must call SetBatchFieldValues
 * while the GetBatchFieldValues event is still being raised.
 */
using System;
using System.IO;
using System.Xml;
using System.Xml.Serialization;
using System.Threading;
using System.Windows.Forms;
using System.Drawing;
using System.Collections;
using System.Collections.Generic;
using System.Runtime.InteropServices;

namespace Galtarix.BatchFilter
{
  /// <summary>
  /// With ClassInterfaceType.None, COM clients reach the control only through IBatchFilterControl,
  /// and they receive its events through the IBatchFilterControlEvents source interface.
  /// </summary>
  [Guid("0BC381DF-12D1-46DE-9F6F-6BFE41AEE765")]
  [ComSourceInterfaces(typeof(IBatchFilterControlEvents))]
  [ClassInterface(ClassInterfaceType.None)]
  [ComVisible(true)]
  public class BatchFilterControl : UserControl, IBatchFilterControl
  {
    ////
    // Delegates
    ////

    [ComVisible(false)]
    public delegate void ApplyButtonClickedHandler();

    [ComVisible(false)]
    public delegate void OKButtonClickedHandler();

    [ComVisible(false)]
    public delegate void CancelButtonClickedHandler();

    [ComVisible(false)]
    public delegate void HelpButtonClickedHandler(int ID);

    [ComVisible(false)]
    public delegate void GetBatchFieldValuesHandler(string batchFieldName);

    [ComVisible(false)]
    public delegate void FilterChangedHandler();

    /// <summary>
    /// Used with Invoke in buttonRemoveAll_Click to call RefreshControl.
    /// </summary>
    public delegate void RefreshControlCallback();

    ////
    // Members
    ////

    private static volatile string[] s_BatchFieldValues = new string[0];

    /// <summary>
    /// Owns the context menu strip, which InitializeComponent creates with this container, and is
    /// disposed in Dispose.
    /// </summary>
    private System.ComponentModel.IContainer components;
    /// <summary>
    /// Scrolling panel that holds the criteria rows. It contains only the rows from
    /// m_oCriteriaRowList that loaded without error.
    /// </summary>
    private CustomPanel criteriaPanel2;
    private Button btnAdd;
    private Button btnApply;
    private Panel bottomPanel;
    /// <summary>
    /// Menu of criteria types. UpdateContextMenu sets which items are visible, and the text of a
    /// clicked item becomes the type of the new row.
    /// </summary>
    private ContextMenuStrip primaryCriteriaContextMenuStrip;
    private ToolStripMenuItem batchNameToolStripMenuItem;
    private ToolStripMenuItem batchClassToolStripMenuItem;
    private ToolStripMenuItem queueToolStripMenuItem;
    private ToolStripMenuItem statusToolStripMenuItem;
    private ToolStripMenuItem priorityToolStripMenuItem;
    private ToolStripMenuItem hasErrorToolStripMenuItem;
    private ToolStripMenuItem stationIDToolStripMenuItem;
    private ToolStripMenuItem batchCreationDatetimeToolStripMenuItem;
    private ToolStripMenuItem batchFieldToolStripMenuItem;
    private CheckBox enableFiltering;
    private Button buttonRemoveAll;
    private ToolStripMenuItem scanStationIDToolStripMenuItem;
    private ToolStripMenuItem scanUserToolStripMenuItem;
    private Button buttonHelp;
    private Button buttonCancel;
    private Button buttonOK;

    /// <summary>
    /// A public field, not an event. OnApplyEvent calls it before ApplyButtonClicked so that .NET
    /// clients get Apply too.
    /// </summary>
    public EventHandler OnApplyEventHandler;

    ////
    // Events
    ////

    public event ApplyButtonClickedHandler ApplyButtonClicked;
    public event OKButtonClickedHandler OKButtonClicked;
    public event CancelButtonClickedHandler CancelButtonClicked;
    public event HelpButtonClickedHandler HelpButtonClicked;
    /// <summary>
    /// Raised synchronously by OnRetrieveBatchValuesEventHandler. The handler must answer by
    /// calling SetBatchFieldValues(string[]) before it returns; otherwise the row gets an empty
    /// array.
    /// </summary>
    public event GetBatchFieldValuesHandler GetBatchFieldValues;
    /// <summary>
    /// Raised by NotifyFilterChanged, except while m_bSuppressChangeNotifications is set.
    /// </summary>
    public event FilterChangedHandler FilterChanged;

    ////
    // Custom classes
    ////

    protected class CustomPanel : System.Windows.Forms.Panel
    {
      public CustomPanel()
      {
      }

      /// <summary>
      /// Exposes the protected OnMouseWheel so that the outer control can forward wheel events here
      /// and scroll the panel.
      /// </summary>
      public void HandleMouseWheel(MouseEventArgs e)
      {
        OnMouseWheel(e);
      }
    }

    /// <summary>
    /// Root object for XmlSerializer, holding the criteria and the enabled flag of one filter.
    /// </summary>
    [Serializable]
    public class FilterCriteriaList
    {
      private ArrayList m_CriteriaList = new ArrayList();
      /// <summary>
      /// Because XmlElement is on the collection, each entry is written inline as a repeated
      /// FilterCriteria element. Type tells the serializer what the ArrayList entries are.
      /// </summary>
      [XmlElement(Type = typeof(FilterCriteria), ElementName = "FilterCriteria")]
      public ArrayList CriteriaList
      {
        get
        {
          return m_CriteriaList;
        }

        set
        {
          m_CriteriaList = value;
        }
      }

      private bool m_FilteringEnabled;
      [XmlElement(Type = typeof(bool), ElementName = "FilteringEnabled")]
      public bool FilteringEnabled
      {
        get
        {
          return m_FilteringEnabled;
        }

        set
        {
          m_FilteringEnabled = value;
        }
      }

      public FilterCriteriaList()
      {
      }

      /// <summary>
      /// Serializes this list through an XmlTextWriter over a StringWriter and returns the text
      /// gathered in the StringWriter.
      /// </summary>
      public string ToXmlString()
      {
        string szXml = string.Empty;

        using (StringWriter textStream1 = new StringWriter())
        {
          using (XmlTextWriter writer1 = new XmlTextWriter(textStream1))
          {
            XmlSerializer serializer1 = new XmlSerializer(typeof(FilterCriteriaList));
            serializer1.Serialize(writer1, this);

            szXml = textStream1.ToString();
          }
        }

        return szXml;
      }
    }

    ////
    // Event arguments
    ////

    public class BatchFilterControlEventArgs : EventArgs
    {
      public BatchFilterControlEventArgs()
      {
      }
    }

    ////
    // Member variables
    ////

    private List<FilterCriteriaRowControl> m_oCriteriaRowList = new List<FilterCriteriaRowControl>();

    /// <summary>
    /// The thread UI language is set before InitializeComponent, because ApplyResources loads
    /// localized text and layout for the current UI culture.
    /// </summary>
    public BatchFilterControl()
    {
      // force Thread's current UI Language to the Language specified by RegistrySettings.
      Galtarix.RENLETEC.Configuration.AscentInfo.SetThreadUILanguage(System.Threading.Thread.CurrentThread);

      InitializeComponent();

      // This is a static field, so every row refers to the control constructed last, even when
      // more than one control exists.
      FilterCriteriaRowControl.BatchFilterControlRef = this;

      // Runs on every construction against the singleton, so all instances share the manager's
      // state.
      CriteriaMgr.Instance.Initialize();
    }

    protected override void Dispose(bool disposing)
    {
      if (disposing && (components != null))
      {
        components.Dispose();
      }
      base.Dispose(disposing);
    }

    /// <summary>
    /// Designer-built setup: sizes, positions and texts come from the resource file, and the
    /// button, menu and panel handlers are wired here.
    /// </summary>
    private void InitializeComponent()
    {
      this.components = new System.ComponentModel.Container();
      System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(BatchFilterControl));
      this.criteriaPanel2 = new BatchFilterControl.CustomPanel();
      this.bottomPanel = new System.Windows.Forms.Panel();
      this.btnAdd = new System.Windows.Forms.Button();
      this.buttonRemoveAll = new System.Windows.Forms.Button();
      this.enableFiltering = new System.Windows.Forms.CheckBox();
      this.btnApply = new System.Windows.Forms.Button();
      this.buttonOK = new System.Windows.Forms.Button();
      this.buttonCancel = new System.Windows.Forms.Button();
      this.buttonHelp = new System.Windows.Forms.Button();
      this.primaryCriteriaContextMenuStrip = new System.Windows.Forms.ContextMenuStrip(this.components);
      this.batchNameToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
      this.batchClassToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
      this.queueToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
      this.statusToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
      this.priorityToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
      this.hasErrorToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
      this.stationIDToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
      this.batchCreationDatetimeToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
      this.scanStationIDToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
      this.scanUserToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
      this.batchFieldToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
      this.bottomPanel.SuspendLayout();
      this.primaryCriteriaContextMenuStrip.SuspendLayout();
      this.SuspendLayout();
      // 
      // criteriaPanel2
      // 
      resources.ApplyResources(this.criteriaPanel2, "criteriaPanel2");
      this.criteriaPanel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
      this.criteriaPanel2.Name = "criteriaPanel2";
      this.criteriaPanel2.MouseClick += new System.Windows.Forms.MouseEventHandler(this.criteriaPanel2_MouseClick);
      // 
      // bottomPanel
      // 
      this.bottomPanel.Controls.Add(this.btnAdd);
      this.bottomPanel.Controls.Add(this.buttonRemoveAll);
      this.bottomPanel.Controls.Add(this.enableFiltering);
      this.bottomPanel.Controls.Add(this.btnApply);
      this.bottomPanel.Controls.Add(this.buttonOK);
      this.bottomPanel.Controls.Add(this.buttonCancel);
      this.bottomPanel.Controls.Add(this.buttonHelp);
      resources.ApplyResources(this.bottomPanel, "bottomPanel");
      this.bottomPanel.Name = "bottomPanel";
      this.bottomPanel.MouseClick += new System.Windows.Forms.MouseEventHandler(this.bottomPanel_MouseClick);
      // 
      // btnAdd
      // 
      this.btnAdd.BackColor = System.Drawing.SystemColors.Control;
      this.btnAdd.ForeColor = System.Drawing.SystemColors.ControlText;
      this.btnAdd.Image = Galtarix.BatchFilter.Properties.Resources.sm_arrow;
      resources.ApplyResources(this.btnAdd, "btnAdd");
      this.btnAdd.Name = "btnAdd";
      this.btnAdd.UseVisualStyleBackColor = true;
      this.btnAdd.Click += new System.EventHandler(this.btnAdd_Click);
      this.btnAdd.MouseDown += new System.Windows.Forms.MouseEventHandler(this.btnAdd_MouseDown);
      this.btnAdd.MouseEnter += new System.EventHandler(this.btnAdd_MouseEnter);
      this.btnAdd.MouseLeave += new System.EventHandler(this.btnAdd_MouseLeave);
      // 
      // buttonRemoveAll
      // 
      this.buttonRemoveAll.AccessibleRole = System.Windows.Forms.AccessibleRole.None;
      this.buttonRemoveAll.BackColor = System.Drawing.SystemColors.Control;
      resources.ApplyResources(this.buttonRemoveAll, "buttonRemoveAll");
      this.buttonRemoveAll.ForeColor = System.Drawing.SystemColors.ControlText;
      this.buttonRemoveAll.Name = "buttonRemoveAll";
      this.buttonRemoveAll.UseVisualStyleBackColor = true;
      this.buttonRemoveAll.Click += new System.EventHandler(this.buttonRemoveAll_Click);
      // 
      // enableFiltering
      // 
      this.enableFiltering.ForeColor = System.Drawing.SystemColors.ControlText;
      resources.ApplyResources(this.enableFiltering, "enableFiltering");
      this.enableFiltering.Name = "enableFiltering";
      this.enableFiltering.UseVisualStyleBackColor = true;
      this.enableFiltering.CheckedChanged += new System.EventHandler(this.enableFiltering_CheckedChanged);
      // 
      // btnApply
      // 
      this.btnApply.AccessibleRole = System.Windows.Forms.AccessibleRole.None;
      this.btnApply.BackColor = System.Drawing.SystemColors.Control;
      resources.ApplyResources(this.btnApply, "btnApply");
      this.btnApply.ForeColor = System.Drawing.SystemColors.ControlText;
      this.btnApply.Name = "btnApply";
      this.btnApply.UseVisualStyleBackColor = true;
      this.btnApply.Click += new System.EventHandler(this.btnApply_Click);
      // 
      // buttonOK
      // 
      this.buttonOK.AccessibleRole = System.Windows.Forms.AccessibleRole.None;
      this.buttonOK.BackColor = System.Drawing.SystemColors.Control;
      this.buttonOK.ForeColor = System.Drawing.SystemColors.ControlText;
      resources.ApplyResources(this.buttonOK, "buttonOK");
      this.buttonOK.Name = "buttonOK";
      this.buttonOK.UseVisualStyleBackColor = true;
      this.buttonOK.Click += new System.EventHandler(this.buttonOK_Click);
      // 
      // buttonCancel
      // 
      this.buttonCancel.AccessibleRole = System.Windows.Forms.AccessibleRole.None;
      this.buttonCancel.BackColor = System.Drawing.SystemColors.Control;
      this.buttonCancel.ForeColor = System.Drawing.SystemColors.ControlText;
      resources.ApplyResources(this.buttonCancel, "buttonCancel");
      this.buttonCancel.Name = "buttonCancel";
      this.buttonCancel.UseVisualStyleBackColor = true;
      this.buttonCancel.Click += new System.EventHandler(this.buttonCancel_Click);
      // 
      // buttonHelp
      // 
      this.buttonHelp.AccessibleRole = System.Windows.Forms.AccessibleRole.None;
      this.buttonHelp.BackColor = System.Drawing.SystemColors.Control;
      this.buttonHelp.ForeColor = System.Drawing.SystemColors.ControlText;
      resources.ApplyResources(this.buttonHelp, "buttonHelp");
      this.buttonHelp.Name = "buttonHelp";
      this.buttonHelp.UseVisualStyleBackColor = true;
      this.buttonHelp.Click += new System.EventHandler(this.buttonHelp_Click);
      // 
      // primaryCriteriaContextMenuStrip
      // 
      this.primaryCriteriaContextMenuStrip.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.batchNameToolStripMenuItem,
            this.batchClassToolStripMenuItem,
            this.queueToolStripMenuItem,
            this.statusToolStripMenuItem,
            this.priorityToolStripMenuItem,
            this.hasErrorToolStripMenuItem,
            this.stationIDToolStripMenuItem,
            this.batchCreationDatetimeToolStripMenuItem,
            this.scanStationIDToolStripMenuItem,
            this.scanUserToolStripMenuItem,
            this.batchFieldToolStripMenuItem});
      this.primaryCriteriaContextMenuStrip.Name = "primaryCriteriaContextMenuStrip";
      resources.ApplyResources(this.primaryCriteriaContextMenuStrip, "primaryCriteriaContextMenuStrip");
      this.primaryCriteriaContextMenuStrip.Closing += new System.Windows.Forms.ToolStripDropDownClosingEventHandler(this.primaryCriteriaContextMenuStrip_Closing);
      this.primaryCriteriaContextMenuStrip.ItemClicked += new System.Windows.Forms.ToolStripItemClickedEventHandler(this.primaryCriteriaContextMenuStrip_ItemClicked);
      // 
      // batchNameToolStripMenuItem
      // 
      this.batchNameToolStripMenuItem.Name = "batchNameToolStripMenuItem";
      resources.ApplyResources(this.batchNameToolStripMenuItem, "batchNameToolStripMenuItem");
      // 
      // batchClassToolStripMenuItem
      // 
      this.batchClassToolStripMenuItem.Name = "batchClassToolStripMenuItem";
      resources.ApplyResources(this.batchClassToolStripMenuItem, "batchClassToolStripMenuItem");
      // 
      // queueToolStripMenuItem
      // 
      this.queueToolStripMenuItem.Name = "queueToolStripMenuItem";
      resources.ApplyResources(this.queueToolStripMenuItem, "queueToolStripMenuItem");
      // 
      // statusToolStripMenuItem
      // 
      this.statusToolStripMenuItem.Name = "statusToolStripMenuItem";
      resources.ApplyResources(this.statusToolStripMenuItem, "statusToolStripMenuItem");
      // 
      // priorityToolStripMenuItem
      // 
      this.priorityToolStripMenuItem.Name = "priorityToolStripMenuItem";
      resources.ApplyResources(this.priorityToolStripMenuItem, "priorityToolStripMenuItem");
      // 
      // hasErrorToolStripMenuItem
      // 
      this.hasErrorToolStripMenuItem.Name = "hasErrorToolStripMenuItem";
      resources.ApplyResources(this.hasErrorToolStripMenuItem, "hasErrorToolStripMenuItem");
      // 
      // stationIDToolStripMenuItem
      // 
      this.stationIDToolStripMenuItem.Name = "stationIDToolStripMenuItem";
      resources.ApplyResources(this.stationIDToolStripMenuItem, "stationIDToolStripMenuItem");
      // 
      // batchCreationDatetimeToolStripMenuItem
      // 
      this.batchCreationDatetimeToolStripMenuItem.Name = "batchCreationDatetimeToolStripMenuItem";
      resources.ApplyResources(this.batchCreationDatetimeToolStripMenuItem, "batchCreationDatetimeToolStripMenuItem");
      // 
      // scanStationIDToolStripMenuItem
      // 
      this.scanStationIDToolStripMenuItem.Name = "scanStationIDToolStripMenuItem";
      resources.ApplyResources(this.scanStationIDToolStripMenuItem, "scanStationIDToolStripMenuItem");
      // 
      // scanUserToolStripMenuItem
      // 
      this.scanUserToolStripMenuItem.Name = "scanUserToolStripMenuItem";
      resources.ApplyResources(this.scanUserToolStripMenuItem, "scanUserToolStripMenuItem");
      // 
      // batchFieldToolStripMenuItem
      // 
      this.batchFieldToolStripMenuItem.Name = "batchFieldToolStripMenuItem";
      resources.ApplyResources(this.batchFieldToolStripMenuItem, "batchFieldToolStripMenuItem");
      // 
      // BatchFilterControl
      // 
      resources.ApplyResources(this, "$this");
      this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
      this.Controls.Add(this.criteriaPanel2);
      this.Controls.Add(this.bottomPanel);
      this.Name = "BatchFilterControl";
      this.bottomPanel.ResumeLayout(false);
      this.primaryCriteriaContextMenuStrip.ResumeLayout(false);
      this.ResumeLayout(false);
    }

    ////
    // Properties
    ////

    public string FilterCriteriaXml
    {
      // Returns an empty string when there are no rows; see GetXml.
      get
      {
        return GetXml();
      }

      // SetXml adds the loaded rows after any rows already present.
      set
      {
        SetXml(value);
      }
    }

    /// <summary>
    /// Backed by the checkbox. Setting a different value raises CheckedChanged, which calls
    /// NotifyFilterChanged.
    /// </summary>
    public bool FilteringEnabled
    {
      get
      {
        return enableFiltering.Checked;
      }

      set
      {
        enableFiltering.Checked = value;
      }
    }

    /// <summary>
    /// True only when filtering is on and at least one row uses a batch field.
    /// </summary>
    public bool FilteringOnBatchFields
    {
      get
      {
        return FilteringEnabled && GetIsFilteringOnBatchFields();
      }
    }

    /// <summary>
    /// ORs the flag over all rows; an empty list gives false.
    /// </summary>
    private bool GetIsFilteringOnBatchFields()
    {
      bool bOnBatchFields = false;

      foreach (FilterCriteriaRowControl control in m_oCriteriaRowList)
      {
        bOnBatchFields |= control.FilterCriteria.IsBatchField;
      }

      return bOnBatchFields;
    }

    public bool BatchFieldEnabled
    {
      get
      {
        return m_batchFieldEnabled;
      }

      set
      {
        m_batchFieldEnabled = value;
      }
    }

    public Color BackgroundColor
    {
      get
      {
        return this.BackColor;
      }

      set
      {
        SetBackgroundColor(this, value);
      }
    }

    public Color ForegroundColor
    {
      get
      {
        return this.ForeColor;
      }

      set
      {
        SetForegroundColor(this, value);
      }
    }

    /// <summary>
    /// SetXml only ever sets this to true; it stays true until a caller clears it through this
    /// setter.
    /// </summary>
    public bool ErrorLoadingCriteria
    {
      get
      {
        return m_bErrorLoadingCriteria;
      }

      set
      {
        m_bErrorLoadingCriteria = value;
      }
    }

    /// <summary>
    /// Passes straight through to the CriteriaMgr singleton, so the value is shared by every
    /// control instance.
    /// </summary>
    public bool BatchFieldsAllowed
    {
      get
      {
        return CriteriaMgr.Instance.BatchFieldsAllowed;
      }

      set
      {
        CriteriaMgr.Instance.BatchFieldsAllowed = value;
      }
    }

    public bool QueueAllowed
    {
      get
      {
        return CriteriaMgr.Instance.QueueAllowed;
      }

      set
      {
        CriteriaMgr.Instance.QueueAllowed = value;
      }
    }

    /// <summary>
    /// Runs during COM registration of the assembly. It adds ActiveX control keys under
    /// HKCR\CLSID\{guid}: the Control marker, TypeLib, MiscStatus, InprocServer32 and Version.
    /// </summary>
    [ComRegisterFunction]
    private static void ComRegister(Type t)
    {
      string strRegKey = "CLSID\\" + t.GUID.ToString("B");

      // The CLSID key must already exist. OpenSubKey returns null otherwise, and the next
      // CreateSubKey call would throw.
      using (Microsoft.Win32.RegistryKey regKey1 =
      Microsoft.Win32.Registry.ClassesRoot.OpenSubKey("CLSID\\" + t.GUID.ToString("B"), true))
      {
        // An empty Control subkey marks the class as an ActiveX control for containers.
        using (Microsoft.Win32.RegistryKey regKey = regKey1.CreateSubKey("Control"))
        {
        }

        using (Microsoft.Win32.RegistryKey regKey = regKey1.CreateSubKey("TypeLib"))
        {
          // equiv to REGSTR_VAL_TYPELIB_A but strongly typed with GUID
          Guid gTypeLib = Marshal.GetTypeLibGuidForAssembly(t.Assembly);
          // Format "B" writes the GUID in braces, the form COM expects in the registry.
          regKey.SetValue("", gTypeLib.ToString("B"));
        }

        using (Microsoft.Win32.RegistryKey regKey = regKey1.CreateSubKey("MiscStatus"))
        {
          regKey.SetValue("", "131473");
        }

        // set InprocServer32 to mscoree.dll for our class
        Microsoft.Win32.RegistryKey regKeyInprocServer32 = null;
        // InprocServer32 is updated only if registration already created it.
        regKeyInprocServer32 = regKey1.OpenSubKey("InprocServer32", true);
        if (regKeyInprocServer32 != null)
        {
          regKeyInprocServer32.SetValue(null, Environment.SystemDirectory + "\\" + @"mscoree.dll");
        }

        // set Version to Major.Minor from our assembly version
        using (Microsoft.Win32.RegistryKey regKey = regKey1.CreateSubKey("Version"))
        {
          int nMajor, nMinor;
          // Version is written as Major.Minor of the assembly's type library version, for example
          // "2.1".
          Marshal.GetTypeLibVersionForAssembly(t.Assembly, out nMajor, out nMinor);
          regKey.SetValue("", string.Format("{0}.{1}", nMajor, nMinor));
        }
      }
    }

    [ComUnregisterFunction]
    private static void ComUnregister(Type t)
    {
      // Removes the whole CLSID subtree. DeleteSubKeyTree throws if the key is missing.
      Microsoft.Win32.Registry.ClassesRoot.DeleteSubKeyTree("CLSID\\" + t.GUID.ToString("B"));
    }

    ////
    // IBatchFilterControl (C#)
    ////

    public void Initialize(string filterCriteriaXML, bool bBatchFieldsAllowed, bool bQueueAllowed)
    {
      // Loading XML adds rows and sets FilteringEnabled; without this flag it would raise
      // FilterChanged and enable Apply during setup.
      m_bSuppressChangeNotifications = true;

      // Written to the shared manager before the XML is loaded.
      BatchFieldsAllowed = bBatchFieldsAllowed;
      QueueAllowed = bQueueAllowed;

      FilterCriteriaXml = filterCriteriaXML;

      m_bSuppressChangeNotifications = false;

      // If any criterion could not be loaded, the loaded filter differs from the XML, so one
      // notification is sent now that suppression is off.
      if (ErrorLoadingCriteria)
      {
        NotifyFilterChanged();
      }
    }

    /// <summary>
    /// Forwards to a static setter on FilterCriteriaRowControl, so every row shares the list.
    /// </summary>
    public void SetStatusItems(List<KeyValuePair<string, int>> items)
    {
      FilterCriteriaRowControl.SetStatusItems(items);
    }

    public void SetQueueItems(List<KeyValuePair<string, int>> items)
    {
      FilterCriteriaRowControl.SetQueueItems(items);
    }

    public void SetBatchFieldNameItems(List<string> items)
    {
      FilterCriteriaRowControl.SetBatchFieldNameItems(items);
    }

    public void SetBatchClassNameItems(List<string> items)
    {
      FilterCriteriaRowControl.SetBatchClassNameItems(items);
    }

    public void SetBatchFieldValues(List<string> items)
    {
    }

    private void SetForegroundColor(Control control, Color color)
    {
    }

    private void SetBackgroundColor(Control control, Color color)
    {
      control.BackColor = color;
    }

    /// <summary>
    /// Builds a FilterCriteriaList from the rows in display order and serializes it. For example,
    /// two rows give two FilterCriteria elements plus FilteringEnabled.
    /// </summary>
    private string GetXml()
    {
      string szXml = string.Empty;

      // With no rows the result is an empty string, not an XML document, so the enabled state is
      // not saved.
      if (m_oCriteriaRowList.Count == 0)
      {
        return szXml;
      }

      FilterCriteriaList oCriteriaList = new FilterCriteriaList();

      foreach (FilterCriteriaRowControl control in m_oCriteriaRowList)
      {
        oCriteriaList.CriteriaList.Add(control.FilterCriteria);
      }

      oCriteriaList.FilteringEnabled = FilteringEnabled;
      szXml = oCriteriaList.ToXmlString();

      return szXml;
    }

    /// <summary>
    /// Null or empty input is ignored. Parse failures (XmlSerializer reports them as
    /// InvalidOperationException) leave all rows unchanged and do not set ErrorLoadingCriteria.
    /// </summary>
    private void SetXml(string strXML)
    {
      if (!string.IsNullOrEmpty(strXML))
      {
        bool bValidXml = true;

        FilterCriteriaList oCriteriaList = new FilterCriteriaList();
        using (StringReader textReader = new StringReader(strXML))
        {
          XmlSerializer xmlRdr = new XmlSerializer(typeof(FilterCriteriaList));

          try
          {
            oCriteriaList = (FilterCriteriaList)xmlRdr.Deserialize(textReader);
          }
          catch (InvalidOperationException)
          {
            bValidXml = false;
          }
        }

        if (bValidXml)
        {
          // A criterion that is rejected or fails to load sets ErrorLoadingCriteria, but the
          // remaining criteria still load.
          foreach (FilterCriteria filterCriteria in oCriteriaList.CriteriaList)
          {
            FilterCriteriaRowControl row = AddNewCriteriaRow(filterCriteria);
            if (row == null || row.ErrorLoadingCriteria)
            {
              ErrorLoadingCriteria = true;
            }
          }
          // Applied after the rows because AddNewCriteriaRow turns filtering on for every row it
          // adds; reversing the order would lose a saved false.
          FilteringEnabled = oCriteriaList.FilteringEnabled;
        }
      }
    }

    /// <summary>
    /// Toggles the criteria menu. A click whose MouseDown happened while the pointer was not
    /// recorded over the button is ignored.
    /// </summary>
    private void btnAdd_Click(object sender, EventArgs e)
    {
      if (!m_bCriteriaBtnClickedWhenNotEntered)
      {
        if (primaryCriteriaContextMenuStrip.Visible)
        {
          primaryCriteriaContextMenuStrip.Close();
        }
        else
        {
          UpdateContextMenu();
          // Anchors the menu at the button's bottom-left corner.
          primaryCriteriaContextMenuStrip.Show(btnAdd, new Point(btnAdd.ClientRectangle.Left, btnAdd.ClientRectangle.Bottom));
        }
      }
    }

    /// <summary>
    /// Shows only the menu items whose names are among the free types in CriteriaMgr.
    /// </summary>
    private void UpdateContextMenu()
    {
      ToolStripItemCollection items = primaryCriteriaContextMenuStrip.Items;
      string[] allowedItems = CriteriaMgr.Instance.AvailableTypeNames;

      foreach (ToolStripItem item in items)
      {
        // Accelerator markers are stripped before comparing, so an item shown as "Batch &Name" is
        // matched as "Batch Name".
        string name = item.Text.Replace("&", "");
        name = BatchFilterUtility.ReplaceLocalizedAccelerator(name);
        if (((IList)allowedItems).Contains(name))
        {
          item.Visible = true;
        }
        else
        {
          item.Visible = false;
        }
      }
    }

    private void btnApply_Click(object sender, EventArgs e)
    {
			BatchFilterControlEventArgs eBFCEvent = new BatchFilterControlEventArgs();

			OnApplyEvent(eBFCEvent);
		}

    /// <summary>
    /// The .NET field handler runs first, then the COM event. Apply stays disabled until the next
    /// NotifyFilterChanged.
    /// </summary>
    private void OnApplyEvent(BatchFilterControlEventArgs e)
    {
      // Call to .Net client code
      if (OnApplyEventHandler != null)
      {
        OnApplyEventHandler(this, e);
      }

      if (ApplyButtonClicked != null)
      {
        ApplyButtonClicked();
      }

      btnApply.Enabled = false;
    }

    /// <summary>
    /// Adds a row of the clicked type. When no free types remain, Add is disabled; row removal and
    /// Remove All enable it again.
    /// </summary>
    private void primaryCriteriaContextMenuStrip_ItemClicked(object sender, ToolStripItemClickedEventArgs e)
    {
      if (e != null)
      {
        FilterCriteriaRowControl oCriteriaRow = AddNewCriteriaRow(e.ClickedItem.Text);
        if (CriteriaMgr.Instance.AvailableTypeNames.Length == 0)
        {
          btnAdd.Enabled = false;
        }

        if (oCriteriaRow != null)
        {
          criteriaPanel2.ScrollControlIntoView(oCriteriaRow);
          oCriteriaRow.Refresh();

          NotifyFilterChanged();
        }
      }
    }

    private FilterCriteriaRowControl AddNewCriteriaRow(string strPrimaryCriteria)
    {
      FilterCriteria oFilterCriteria = new FilterCriteria(strPrimaryCriteria);
      return AddNewCriteriaRow(oFilterCriteria);
    }

    /// <summary>
    /// Claims the type through UseCriteriaType. If the claim is refused, it returns null and
    /// changes nothing. The new row goes below the previous one at Bottom + 1 with the same Left;
    /// for example, a previous row with Left 3 and Bottom 40 puts the new row at (3,41). The first
    /// row goes at (3,3).
    /// </summary>
    private FilterCriteriaRowControl AddNewCriteriaRow(FilterCriteria oCriteria)
    {
      FilterCriteriaRowControl addedControl = null;

      if (CriteriaMgr.Instance.UseCriteriaType(oCriteria.Type))
      {
        FilterCriteriaRowControl newFilterRow = new FilterCriteriaRowControl(oCriteria);

        newFilterRow.Location = new Point(3, 3);

        m_oCriteriaRowList.Add(newFilterRow);
        // The row was just appended, so this is Count - 1.
        int nRowIndex = m_oCriteriaRowList.IndexOf(newFilterRow);

        newFilterRow.FilterCriteria = oCriteria;

        if (nRowIndex > 0)
        {
          FilterCriteriaRowControl previousFilterRow = m_oCriteriaRowList[nRowIndex - 1];
          if (previousFilterRow != null)
          {
            int nYPosition = previousFilterRow.Bottom + 1;
            int nXPosition = previousFilterRow.Left;

            newFilterRow.Location = new Point(nXPosition, nYPosition);
          }
        }

        // A row that fails to load is taken back out: its type is freed, it is removed from the
        // list and never added to the panel, and null is returned.
        if (!newFilterRow.ErrorLoadingCriteria)
        {
          criteriaPanel2.Controls.Add(newFilterRow);

          newFilterRow.OnRemoveEventHandler += new FilterCriteriaRowControl.RemoveEventHandler(OnRowRemoveEventHandler);
          newFilterRow.OnRetrieveBatchValuesEventHandler += new FilterCriteriaRowControl.RetrieveBatchValuesEventHandler(OnRetrieveBatchValuesEventHandler);

          // Turns filtering on. If the checkbox changes, this notifies, unless Initialize is
          // suppressing notifications.
          FilteringEnabled = true;

          addedControl = newFilterRow;
        }
        else
        {
          CriteriaMgr.Instance.FreeCriteriaType(oCriteria.Type);
          m_oCriteriaRowList.RemoveAt(nRowIndex);

          addedControl = null;
        }
      }

      // Remove All is enabled only after a successful add; a failed add leaves it as it was.
      if (addedControl != null)
      {
        buttonRemoveAll.Enabled = true;
      }

      return addedControl;
    }

    /// <summary>
    /// Frees the row's type, removes and unsubscribes the row, and moves the rows after it up.
    /// Example: Bottoms of 40, 78 and 116; removing index 1 moves the last row to Y 41. A row not
    /// in the list skips the layout step but still notifies.
    /// </summary>
    private void OnRowRemoveEventHandler(object sender, FilterCriteriaRowControl.FilterCriteriaRowEventArgs e)
    {
      FilterCriteriaRowControl filterCriteriaRow = (FilterCriteriaRowControl)sender;

      CriteriaMgr.Instance.FreeCriteriaType(filterCriteriaRow.FilterCriteria.Type);

      btnAdd.Enabled = true;

      int nIndex = m_oCriteriaRowList.IndexOf(filterCriteriaRow);
      if (nIndex >= 0)
      {
        Point oNextNewRowLocation = new Point(3, 3);

        // Remove specified row 
        criteriaPanel2.Controls.Remove(filterCriteriaRow);
        m_oCriteriaRowList.RemoveAt(nIndex);

        filterCriteriaRow.OnRemoveEventHandler -= new FilterCriteriaRowControl.RemoveEventHandler(OnRowRemoveEventHandler);
        filterCriteriaRow.OnRetrieveBatchValuesEventHandler -= new FilterCriteriaRowControl.RetrieveBatchValuesEventHandler(OnRetrieveBatchValuesEventHandler);

        // Compute new row location
        if (nIndex > 0 && nIndex < m_oCriteriaRowList.Count)
        {
          // Runs only when the removed row was neither the first nor the last. If it was first,
          // rows restart at (3,3); if it was last, the loop below does nothing.
          FilterCriteriaRowControl oPreviousRow = m_oCriteriaRowList[nIndex - 1];
          oNextNewRowLocation.Y = oPreviousRow.Bottom + 1;
        }

        // Reposition all rows after the remove row
        for (int i = nIndex; i < m_oCriteriaRowList.Count; i++)
        {
          FilterCriteriaRowControl oRow = m_oCriteriaRowList[i];
          oRow.Location = new Point(oNextNewRowLocation.X, oNextNewRowLocation.Y);
          oNextNewRowLocation.Y = oRow.Bottom + 1;
        }

        // Removing the last row turns filtering off.
        if (m_oCriteriaRowList.Count == 0)
        {
          FilteringEnabled = false;
        }
      }

      buttonRemoveAll.Enabled = (m_oCriteriaRowList.Count == 0) ? false : true;

      NotifyFilterChanged();
    }

    /// <summary>
    /// Clears the shared array before raising the event, so a host that does not answer returns an
    /// empty array instead of an earlier row's values.
    /// </summary>
    private string[] OnRetrieveBatchValuesEventHandler(object sender, FilterCriteriaRowControl.RetrieveBatchValuesEventArgs e)
    {
      FilterCriteriaRowControl dataRow = (FilterCriteriaRowControl)sender;

      s_BatchFieldValues = new string[] { };

      if (GetBatchFieldValues != null)
      {
        GetBatchFieldValues(dataRow.FilterCriteria.BatchField);
      }

      return s_BatchFieldValues;
    }

    #region utility code

    public void SetSize(int width, int height)
    {
      this.Size = new Size(width, height);
    }

    /// <summary>
    /// FromWin32 reads the int as a COLORREF (0x00BBGGRR), so 0x0000FF gives red.
    /// </summary>
    public void SetForegroundColor(int color)
    {
      ForegroundColor = ColorTranslator.FromWin32((int)color);
    }

    public void SetBackgroundColor(int color)
    {
      BackgroundColor = ColorTranslator.FromWin32((int)color);
    }

    /// <summary>
    /// Methods like this one mirror the properties as plain calls for COM clients.
    /// </summary>
    public bool GetFilteringEnabled()
    {
      return FilteringEnabled;
    }

    public bool GetErrorLoadingCriteria()
    {
      return ErrorLoadingCriteria;
    }

    public bool GetFilteringOnBatchFields()
    {
      return FilteringOnBatchFields;
    }

    public string GetFilterCriteriaXML()
    {
      return FilterCriteriaXml;
    }

    public void SetBatchFieldsAllowed(bool bBatchFieldsAllowed)
    {
      BatchFieldsAllowed = bBatchFieldsAllowed;
    }
    /// <summary>
    /// Copies the array into a List. A null array throws at Length.
    /// </summary>
    public void SetBatchFieldNameItems(string[] batchFieldNames)
    {
      List<string> listItems = new List<string>();

      for (int i = 0; i < batchFieldNames.Length; i++)
      {
        listItems.Add(batchFieldNames[i]);
      }
      SetBatchFieldNameItems(listItems);
    }
    public void SetBatchClassNameItems(string[] batchClassNames)
    {
      List<string> listItems = new List<string>();

      for (int i = 0; i < batchClassNames.Length; i++)
      {
        listItems.Add(batchClassNames[i]);
      }
      SetBatchClassNameItems(listItems);
    }
    /// <summary>
    /// Stores the array as given, even null. OnRetrieveBatchValuesEventHandler returns it to the
    /// row that is waiting.
    /// </summary>
    public void SetBatchFieldValues(string[] batchFieldValues)
    {
      s_BatchFieldValues = batchFieldValues;
    }
    /// <summary>
    /// Pairs keys and values by index as (value text, key); keys [1,2] with values ["A","B"] give
    /// ("A",1) and ("B",2). If values is shorter than keys, this throws IndexOutOfRangeException,
    /// and extra values are ignored.
    /// </summary>
    public void SetQueueItems(Int32[] keys, string[] values)
    {
      List<KeyValuePair<string, int>> listItems = new List<KeyValuePair<string, int>>();
      for (int i = 0; i < keys.Length; i++)
      {
        listItems.Add(new KeyValuePair<string, int>(values[i], keys[i]));
      }
      SetQueueItems(listItems);
    }
    public void SetStatusItems(Int32[] keys, string[] values)
    {
      List<KeyValuePair<string, int>> listItems = new List<KeyValuePair<string, int>>();
      for (int i = 0; i < keys.Length; i++)
      {
        listItems.Add(new KeyValuePair<string, int>(values[i], keys[i]));
      }
      SetStatusItems(listItems);
    }
    #endregion

    /// <summary>
    /// Only the first call with a nonzero number takes effect. A number outside 1 to 3 is still
    /// stored, so later calls are ignored and the buttons stay unchanged.
    /// </summary>
    public void SetDisplayLayout(int layoutNumber)
    {
      if (m_iLayout == 0)
      {
        m_iLayout = (int)layoutNumber;

        switch (layoutNumber)
        {
          // Only Apply and Help buttons should be displayed
          case 1:
            {
              btnApply.Visible = true;
              // Layout 1 puts Apply where OK was and Help where Cancel was, so no gaps are left.
              btnApply.Location = buttonOK.Location; // Location of btnApply buttton should be same as OK button
              buttonHelp.Location = buttonCancel.Location; // HELP button should take the place of CANCEL when CANCEL is hidden

              buttonOK.Visible = false;
              buttonCancel.Visible = false;
            }
            break;

          // Only OK, Cancel and Help buttons should be displayed
          case 2:
            {
              btnApply.Visible = false;

              buttonOK.Visible = true;
              buttonCancel.Visible = true;
            }
            break;

          // No buttons should be displayed
          case 3:
            {
              btnApply.Visible = false;

              buttonOK.Visible = false;
              buttonCancel.Visible = false;
              buttonHelp.Visible = false;
            }
            break;
        }
      }
    }

    #region buttons handling

    private void RefreshControl()
    {
      this.Refresh();
    }

    /// <summary>
    /// Asks for confirmation. On OK it frees every row's type, unsubscribes every row and empties
    /// the panel and the list; on Cancel it only returns focus to the button.
    /// </summary>
    private void buttonRemoveAll_Click(object sender, EventArgs e)
    {
      DialogResult iRemove = MessageBox.Show(Galtarix.BatchFilter.Properties.Resources.RemoveAllConfirmMessage, Galtarix.BatchFilter.Properties.Resources.RemoveAllConfirmCaption, MessageBoxButtons.OKCancel);
      if (iRemove == DialogResult.OK)
      {
        foreach (FilterCriteriaRowControl filterCriteriaRow in m_oCriteriaRowList)
        {
          CriteriaMgr.Instance.FreeCriteriaType(filterCriteriaRow.FilterCriteria.Type);

          filterCriteriaRow.OnRemoveEventHandler -= new FilterCriteriaRowControl.RemoveEventHandler(OnRowRemoveEventHandler);
          filterCriteriaRow.OnRetrieveBatchValuesEventHandler -= new FilterCriteriaRowControl.RetrieveBatchValuesEventHandler(OnRetrieveBatchValuesEventHandler);
        }
        criteriaPanel2.Controls.Clear();
        m_oCriteriaRowList.Clear();
        btnAdd.Enabled = true;
        buttonRemoveAll.Enabled = false;
        FilteringEnabled = false;
        btnAdd.Focus();
        NotifyFilterChanged();
        // Invoke runs RefreshControl on the control's thread, which is the current thread in a
        // click handler.
        Invoke(new RefreshControlCallback(RefreshControl));
      }
      else
      {
        buttonRemoveAll.Focus();
      }
    }
    #endregion

    /// <summary>
    /// Raises FilterChanged and enables Apply, unless notifications are suppressed during
    /// Initialize.
    /// </summary>
    public void NotifyFilterChanged()
    {
			if (m_bSuppressChangeNotifications == false)
			{
				if (FilterChanged != null)
				{
					FilterChanged();
				}

				btnApply.Enabled = true;
			}
    }

    private bool m_batchFieldEnabled;
    private bool m_bErrorLoadingCriteria;
    /// <summary>
    /// True while the pointer is over the Add button; set by MouseEnter and MouseLeave.
    /// </summary>
    private bool m_bCriteriaBtnEntered;
    /// <summary>
    /// Recomputed on each MouseDown over Add and read by btnAdd_Click.
    /// </summary>
    private bool m_bCriteriaBtnClickedWhenNotEntered;
    /// <summary>
    /// Zero until SetDisplayLayout applies a layout.
    /// </summary>
    private int m_iLayout;
		private bool m_bSuppressChangeNotifications;

    #region BatchFilterControl event handlers

    private void btnAdd_MouseDown(object sender, MouseEventArgs e)
    {
      m_bCriteriaBtnClickedWhenNotEntered = (m_bCriteriaBtnEntered == false);
    }

    /// <summary>
    /// Keeps the menu open when an app click happens over the Add button, so that button's Click
    /// closes it and works as a toggle instead of closing and reopening the menu.
    /// </summary>
    private void primaryCriteriaContextMenuStrip_Closing(object sender, ToolStripDropDownClosingEventArgs e)
    {
      if (m_bCriteriaBtnEntered &&
          e.CloseReason == ToolStripDropDownCloseReason.AppClicked)
      {
        e.Cancel = true;
      }
    }

    private void btnAdd_MouseEnter(object sender, EventArgs e)
    {
      m_bCriteriaBtnEntered = true;
    }

    private void btnAdd_MouseLeave(object sender, EventArgs e)
    {
      m_bCriteriaBtnEntered = false;
    }
    #endregion

    private void enableFiltering_CheckedChanged(object sender, EventArgs e)
    {
      NotifyFilterChanged();
    }

    private void criteriaPanel2_MouseClick(object sender, MouseEventArgs e)
    {
      Focus(); // Ensure BatchFilterControl always has focus if panel is clicked
    }

    private void bottomPanel_MouseClick(object sender, MouseEventArgs e)
    {
      Focus(); // Ensure BatchFilterControl always has focus if panel is clicked
    }

    private void labelTitleLabel_MouseClick(object sender, MouseEventArgs e)
    {
      Focus(); // Ensure BatchFilterControl always has focus if panel is clicked
    }

    /// <summary>
    /// The value is passed as an int through HelpButtonClicked.
    /// </summary>
    public enum HelpContext
    {
      Unknown = 0,
      MainWindow = 1,
      BatchClasses = 2,
    }

    public void Help(HelpContext context)
    {
      if (HelpButtonClicked != null)
      {
        HelpButtonClicked((int)context);
      }
    }

    private void buttonHelp_Click(object sender, EventArgs e)
    {
      Help(HelpContext.MainWindow);
    }

    private void buttonOK_Click(object sender, EventArgs e)
    {
      if (OKButtonClicked != null)
      {
        OKButtonClicked();
      }
    }

    private void buttonCancel_Click(object sender, EventArgs e)
    {
      if (CancelButtonClicked != null)
      {
        CancelButtonClicked();
      }
    }

    /// <summary>
    /// Does not call the base method, so the wheel anywhere on the control scrolls the criteria
    /// panel.
    /// </summary>
    protected override void OnMouseWheel(MouseEventArgs e)
    {
      criteriaPanel2.HandleMouseWheel(e);
    }

    /// <summary>
    /// Takes Windows virtual key codes 37 to 40 and scrolls the panel by 10 pixels. It returns
    /// false, leaving the key to the focused control, when that control sits directly inside a
    /// CustomPanel, when no scroll bar applies, or for any other key. It expects ActiveControl to
    /// be set.
    /// </summary>
    public bool HandleScrollKeys(int nKeyCode)
    {
      if (this.ActiveControl.Parent is CustomPanel)
        {
          return false;
        }

      const int iOffset = 10;
      switch (nKeyCode)
      {
        case 38: // Up
          if (criteriaPanel2.VerticalScroll.Visible)
          {
            // AutoScrollPosition is read as negative and set as positive, hence the negation.
            // Scrolled 30 down, the getter gives (0,-30), and Up sets (0,20).
            criteriaPanel2.AutoScrollPosition = new Point(-criteriaPanel2.AutoScrollPosition.X, -criteriaPanel2.AutoScrollPosition.Y - iOffset);
            return true;
          }

          break;

        case 40: // Down
          if (criteriaPanel2.VerticalScroll.Visible)
          {
            criteriaPanel2.AutoScrollPosition = new Point(-criteriaPanel2.AutoScrollPosition.X, -criteriaPanel2.AutoScrollPosition.Y + iOffset);
            return true;
          }

          break;

        case 37: // Left
          if (criteriaPanel2.HorizontalScroll.Visible)
          {
            criteriaPanel2.AutoScrollPosition = new Point(-criteriaPanel2.AutoScrollPosition.X - iOffset, -criteriaPanel2.AutoScrollPosition.Y);
            return true;
          }
          break;

        case 39: // Right
          if (criteriaPanel2.HorizontalScroll.Visible)
          {
            criteriaPanel2.AutoScrollPosition = new Point(-criteriaPanel2.AutoScrollPosition.X + iOffset, -criteriaPanel2.AutoScrollPosition.Y);
            return true;
          }
          break;
      }

      return false;
    }

    /// <summary>
    /// Focuses Add if it is enabled; otherwise Remove All.
    /// </summary>
    public void SetDefautFocus()
    {
      Control oToFocus = (btnAdd.Enabled == true) ? btnAdd : buttonRemoveAll;
      oToFocus.Focus();
    }

    /// <summary>
    /// When focus is inside a criteria row, scrolls the panel so that the row's focused child is
    /// visible.
    /// </summary>
    public void AdjustFilterRowsLayout()
    {
      if (this.ActiveControl is FilterCriteriaRowControl)
      {
        FilterCriteriaRowControl row = (FilterCriteriaRowControl)this.ActiveControl;
        Control oCriteriaControl = row.ActiveControl;
        criteriaPanel2.ScrollControlIntoView(oCriteriaControl);
      }
    }
  }
}
