using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.ComponentModel;
using System.Drawing;
using System.Xml.Serialization;
using System.Threading;
using System.Collections;
using Galtarix.RENLETEC.Configuration;
using Galtarix.BatchFilter.Properties;

namespace Galtarix.BatchFilter
{
   /// <summary>
   /// The FilterCriteriaRowControl displays a single filter criteria row.  Each criteria
   /// row consists of at a minimum of five controls.
   /// 
   ///     primaryCriteriaBtn - Button containing criteria name and right-facing arrow
   ///                          Displays filter criteria context menu on mouse click or enter keypress
   ///     
   ///     batchFieldComboBox - Combo box of batch fields.  This control only appears if the
   ///                          filter criteria is set to BatchField.
   ///                          
   ///     operatorComboBox   - Combo box containing filter operators
   ///     
   ///     valueTextBox       - Text box containing filter criteria's value.
   ///     
   ///     valueComboBox      - Combo box containing values.  This control only appears when
   ///                          the filter criteria is Queue, Status, HasError,
   ///                          or Priority.
   ///     
   ///     dateTimePicker     - Date picker control.  This control only appears when the
   ///                          filter is set to DateTime
   ///     
   /// </summary>
   /// 
   /// <remarks>
   /// Every FilterCriteriaRowControl wraps a FilterCriteria.  This class acts
   /// like the glue between the Custom Entry Page User Control and the filter criteria
   /// codebase.
   /// </remarks>
   /// 
   /// <seealso cref="FilterCriteria"/>
   /// <seealso cref="Galtarix.BatchFilter.BatchFilterControl"/>
   /// 
   [Serializable]
   public class FilterCriteriaRowControl : UserControl
   {
      #region [Delegates-Events-EventArgs delegates]
      /// <summary>
      /// Fired when the user clicks the Remove button.
      /// </summary>
      public delegate void RemoveEventHandler(Object sender, FilterCriteriaRowEventArgs e);
      public event RemoveEventHandler OnRemoveEventHandler;

      /// <summary>
      /// Provides data to the RemoveEventHandler.
      /// </summary>
      public class FilterCriteriaRowEventArgs : EventArgs
      {
         /// <summary>
         /// Carries the row's criteria so the subscriber can tell which row to remove.
         /// </summary>
         private FilterCriteria m_oCriteria;
         public FilterCriteria FilterCriteria
         {
            get
            {
               return m_oCriteria;
            }
         }

         public FilterCriteriaRowEventArgs( FilterCriteria oCriteria )
         {
            m_oCriteria = oCriteria;
         }
      }

      /// <summary>
      /// With no subscriber the removal request is dropped.
      /// </summary>
      private void OnRemove( FilterCriteriaRowEventArgs e )
      {
         if (OnRemoveEventHandler != null)
         {
            OnRemoveEventHandler(this, e);
         }
      }
      #endregion

      /// <summary>
      /// A name/value pair whose string representation is its name.
      /// </summary>
      public class ItemNameValue
      {
         public string name;
         public int value;

         public ItemNameValue( string name, int value )
         {
            this.name = name;
            this.value = value;
         }

         /// <summary>
         /// A ComboBox holding these items displays the name.
         /// </summary>
         public override string ToString()
         {
            return name;
         }

         public int Value
         {
            get
            {
               return value;
            }
         }

         public string Name
         {
            get
            {
               return name;
            }
         }
      }

      #region [Variables and Constants]
      /// <summary>
      /// The minimum with of the combo box in pixels.
      /// </summary>
      private const int MIN_COMBOBOX_WIDTH_IN_PIXELS = 151;

      /// <summary>
      /// The width, in pixels, to add to the widest item in the combobox to 
      /// ensure no truncation of the text when the mouse hovers over the control.
      /// </summary>
      private const int COMBOBOX_PADDING_PIXELS = 25;

      /// <summary>
      /// Reference to the filter criteria
      /// </summary>
      public FilterCriteria FilterCriteria
      {
         get
         {
            return m_oCriteria;
         }
         set
         {
            // Assigning a criteria rebinds the controls to it; see SetCriteria.
            SetCriteria(value);
         }
      }

      /// <summary>
      /// The name of the filter criteria.
      /// </summary>
      [XmlIgnore]
      public string PrimaryCriteria
      {
         get
         {
            // Derived from the criteria and excluded from XML serialization.
            return m_oCriteria.NameLocalized;
         }
      }

      private FilterCriteria m_oCriteria;
      /// <summary>
      /// Set by the load checks and by a removal from the Select Classes dialog; nothing in this
      /// class clears it. While it is set, a new BatchClass row does not open the Select Classes
      /// dialog on its own.
      /// </summary>
      private bool m_bErrorLoadingCriteria = false;

      // used by primaryCriteriaBtn_Click and primaryCriteriaMenuStrip_Closing to toggle
      // the menu when the button is clicked.
      private Font m_comboBoxOriginalFont;
      private bool m_bCriteriaBtnEntered = false;
      private bool m_bCriteriaBtnClickedWhenNotEntered = false;
      private bool m_bSuppressChangeNotifications = false;
      private static BatchFilterControl m_batchFilterControlRef;

      /// <summary>
      /// Shared by every row. The setters below replace the list reference rather than editing the
      /// list, so a row keeps showing the list it last bound until it rebinds. volatile makes a
      /// newly assigned reference visible to other threads; it does not guard the list contents.
      /// </summary>
      private static volatile List<KeyValuePair<string, int>> s_HasErrorComboList = new List<KeyValuePair<string, int>>();
      private static volatile List<KeyValuePair<string, int>> s_PriorityComboList = new List<KeyValuePair<string, int>>();
      private static volatile List<KeyValuePair<string, int>> s_StatusComboList = new List<KeyValuePair<string, int>>();
      private static volatile List<KeyValuePair<string, int>> s_QueueComboList = new List<KeyValuePair<string, int>>();
      private static volatile List<string> s_BatchFieldNameList = new List<string>();
      /// <summary>
      /// The list instance this row last bound, compared by reference in
      /// batchFieldComboBox_DropDown.
      /// </summary>
      private volatile List<string> m_LastBatchFieldNameList;
      private static volatile List<string> s_BatchClassNameList = new List<string>();

      // NOTE: must match c# DateTimePicker.CustomFormat
      private static string dateTimeDateOnlyFormat = "yyyy-MM-dd";
      /// <summary>
      /// Format used for the greater-than and less-than operators. It is kept in step with
      /// DateTimePicker.CustomFormat like the date-only format above.
      /// </summary>
      private static string dateTimeDateFormat = "yyyy-MM-dd HH:mm:ss";

      /// <summary>
      /// Required designer variable.
      /// </summary>
      private IContainer components = null;
      #endregion

      #region [Designer controls]
      private TableLayoutPanel criteriaTableLayoutPanel;
      private ComboBox batchFieldComboBox;
      private ComboBox operatorComboBox;
      private Button primaryCriteriaBtn;
      private ContextMenuStrip primaryCriteriaMenuStrip;
      private ToolStripSeparator toolStripSeparator;
      private ToolStripMenuItem removeToolStripMenuItem;
      private ToolStripMenuItem batchnameToolStripMenuItem;
      private ToolStripMenuItem batchclassToolStripMenuItem;
      private ToolStripMenuItem queueToolStripMenuItem;
      private ToolStripMenuItem statusToolStripMenuItem;
      private ToolStripMenuItem priorityToolStripMenuItem;
      private ToolStripMenuItem hasErrorToolStripMenuItem;
      private ToolStripMenuItem stationIDToolStripMenuItem;
      private ToolStripMenuItem batchCreationdatetimeToolStripMenuItem;
      private ToolStripMenuItem batchfieldToolStripMenuItem;
      private TextBox valueTextBox;
      private ComboBox valueComboBox;
      private DateTimePicker dateTimePicker;
      private ToolStripMenuItem scanStationIDToolStripMenuItem;
      private ToolStripMenuItem scanUserToolStripMenuItem;
      private Button buttonSelectClasses;
      private Button buttonValues;
      #endregion

      /// <summary>
      /// Delegate and event handler used when the user presses the batch field values button
      /// </summary>
      public delegate string[] RetrieveBatchValuesEventHandler( Object sender, RetrieveBatchValuesEventArgs e );
      public class RetrieveBatchValuesEventArgs : EventArgs
      {
         public RetrieveBatchValuesEventArgs( )
         {
         }
      }
      public event RetrieveBatchValuesEventHandler OnRetrieveBatchValuesEventHandler;

      private string[] OnRetrieveBatchValues( RetrieveBatchValuesEventArgs e )
      {
         // With no subscriber an empty array is returned, and the values dialog lists nothing.
         if (OnRetrieveBatchValuesEventHandler != null)
         {
            return OnRetrieveBatchValuesEventHandler(this, e);
         }
         return new string[] {};
      }

      /// <summary>
      /// Returns a pointer to the underlying filter criteria
      /// </summary>
      /// <returns>Filter criteria</returns>
      private FilterCriteria GetFilterCriteria()
      {
         // Once the bindings are cleared, later edits in these controls no longer reach the
         // returned criteria.
         operatorComboBox.DataBindings.Clear();
         valueTextBox.DataBindings.Clear();
         return m_oCriteria;
      }

      /// <summary>
      /// Adds a name and PCD to the list of PCD queue name keys.  This key is used
      /// by the valueComboBox.
      /// </summary>
      /// <param name="name">The name of the queue</param>
      /// <param name="processID">The PCD of the queue</param>
      /// <remarks>
      /// The list is static so that an update to it will update all criteria.
      /// </remarks>
      public static void AddQueueNameKey( string name, int processID )
      {
         // Appends to the current queue list. Duplicate names or IDs are not rejected.
         KeyValuePair<string, int> kv = new KeyValuePair<string, int>(name, processID);
         s_QueueComboList.Add(kv);
      }

      /// <summary>
      /// Sets a new list of status (i.e., remove transaction types) items that are to
      /// be put in the valueComboBox.
      /// </summary>
      /// <param name="items">List of statuses</param>
      /// <remarks>The list is static so that an update
      /// to it will update all criteria.</remarks>
      public static void SetStatusItems( List<KeyValuePair<string, int>> items )
      {
         s_StatusComboList = items;
      }

      /// <summary>
      /// Sets a new list of queue items that are to be put in the valueComboBox.
      /// </summary>
      /// <param name="items"></param>
      /// <remarks>The list is static so that an update
      /// to it will update all criteria.</remarks>
      public static void SetQueueItems( List<KeyValuePair<string, int>> items )
      {
         s_QueueComboList = items;
      }

      /// <summary>
      /// Sets a new list of batch fields that are available for appearing after the primaryCriteriaBtn
      /// if the primaryCriteriaBtn is a batch field type.
      /// </summary>
      /// <param name="items">A list of batch field names</param>
      /// <remarks>The list is static so that an update to it will update all criteria.</remarks>
      public static void SetBatchFieldNameItems(List<string> items)
      {
         s_BatchFieldNameList = items;

         // Disable batch field criteria if there are no available fields
         CriteriaMgr.Instance.BatchFieldsEnabled = (items.Count == 0 ? false : true);
      }


      /// <summary>
      /// Sets the list of batch classes available for the BatchClass filter.
      /// </summary>
      /// <param name="items">List of batch class names</param>
      /// <remarks>The list is static so that an update to it will update all criteria.</remarks>
      public static void SetBatchClassNameItems( List<string> items )
      {
         s_BatchClassNameList = items;
      }

      /// <summary>
      /// Sets up the valueTextBox for a text value.
      /// </summary>
      private void SetupTextAsValue()
      {
         valueTextBox.Visible = true;
         valueTextBox.ReadOnly = false;
         valueComboBox.Visible = false;
      }

      /// <summary>
      /// Sets up the valueComboBox with a key/value pair list.
      /// </summary>
      /// <param name="comboList">List of key/values</param>
      private void SetupComboAsValue( List<KeyValuePair<string, int>> comboList )
      {
         valueTextBox.Visible = false;
         valueComboBox.Visible = true;
         // Wrapping the shared static list in a new BindingSource gives each row its own position.
         // Binding the same list directly to several combo boxes on one form would make them all
         // show the same selection.
         valueComboBox.DataSource = new BindingSource(comboList, null);
         valueComboBox.DisplayMember = "Key";
         valueComboBox.ValueMember = "Value";
         // Two-way binding. The selected pair's int (ValueMember "Value") is written to ValueInt
         // as soon as the selection changes, and a stored ValueInt selects the matching pair.
         valueComboBox.DataBindings.Add("SelectedValue", m_oCriteria, "ValueInt", false, DataSourceUpdateMode.OnPropertyChanged);
         UpdateKeyValueComboBoxWidth();
      }

      /// <summary>
      /// Sets up the dataTimePicker with a date value.
      /// </summary>
      private void SetupDateAsValue()
      {
         valueTextBox.Visible = false;
         valueComboBox.Visible = false;
         dateTimePicker.Visible = true;
         DateTime date = DateTime.Now;
         // If the stored value cannot be parsed, or lies outside the range the picker accepts, the
         // current time replaces it before binding.
         if (DateTime.TryParse(m_oCriteria.Value, out date))
         {
            // min/max supported by c# DateTimePicker - note the product supports datetimes 1 day off the min/max
            if (date < DateTime.Parse("1900-01-01") || date > DateTime.Parse("9998-01-01"))
            {
               m_oCriteria.Value = DateTime.Now.ToString();
            }
         }
         else
         {
            m_oCriteria.Value = DateTime.Now.ToString();
         }
         // The binding sets the picker from Value. Reading Text back below stores the value in the
         // picker's current format instead of the culture-dependent format of DateTime.ToString.
         dateTimePicker.DataBindings.Add("Text", m_oCriteria, "Value", false, DataSourceUpdateMode.OnPropertyChanged);
         m_oCriteria.Value = dateTimePicker.Text;
      }

      /// <summary>
      /// Calculates the width needed by the batchFieldComboBox to ensure no
      /// truncation and sets it.  If a batch field name is wider than the control,
      /// a tooltip will appear with the full name when the mouse hovers over the control.
      /// </summary>
      private void UpdateBatchFieldComboBoxWidth()
      {
         int iWidestItemSize = 0;
         batchFieldComboBox.CreateGraphics();

         foreach (string oItem in batchFieldComboBox.Items)
         {
            if (oItem != null)
            {
               // Trailing spaces are trimmed so they do not widen the combo. For example, a widest
               // item of 100 pixels gives 125 after padding, which is raised to the 151-pixel
               // minimum; a widest item of 200 pixels gives 225.
               iWidestItemSize = Math.Max(iWidestItemSize, TextRenderer.MeasureText(oItem.TrimEnd(), m_comboBoxOriginalFont).Width);
            }
         }
         iWidestItemSize += COMBOBOX_PADDING_PIXELS;
         iWidestItemSize = Math.Max(iWidestItemSize, MIN_COMBOBOX_WIDTH_IN_PIXELS);
         batchFieldComboBox.Width = iWidestItemSize;
      }


      /// <summary>
      /// Calculates the width needed by the valueComboBox to ensure no
      /// truncation and sets it.  If a name is wider than the control,
      /// a tooltip will appear with the full name when the mouse hovers over the control.
      /// </summary>
      private void UpdateKeyValueComboBoxWidth()
      {
         int iWidestItemSize = 0;
         valueComboBox.CreateGraphics();

         foreach (KeyValuePair<string, int> kvItem in valueComboBox.Items)
         {
            if (kvItem.Key != null)
            {
               // Same calculation as UpdateBatchFieldComboBoxWidth, applied to the Key shown for
               // each pair. Null keys are skipped.
               iWidestItemSize = Math.Max(iWidestItemSize, TextRenderer.MeasureText(kvItem.Key.TrimEnd(), m_comboBoxOriginalFont).Width);
            }
         }
         iWidestItemSize += COMBOBOX_PADDING_PIXELS;
         iWidestItemSize = Math.Max(iWidestItemSize, MIN_COMBOBOX_WIDTH_IN_PIXELS);
         valueComboBox.Width = iWidestItemSize;
      }

      /// <summary>
      /// Sets the items in the batchFieldComboBox
      /// </summary>
      /// <param name="comboList">The list of items to be displayed</param>
      /// <remarks>The batch fields are indirectly set by ValidatePage of AdvBatchFilter because at that point, all fields
      /// of the workflow filter are set.</remarks>
      private void SetupBatchFieldNameComboList( List<string> comboList )
      {
         batchFieldComboBox.DataBindings.Clear();
         // For the same reason, a fresh BindingList per row keeps rows that share
         // s_BatchFieldNameList from sharing a selected field.
         batchFieldComboBox.DataSource = new BindingList<string>(comboList);
         batchFieldComboBox.DataBindings.Add("Text", m_oCriteria, "BatchField", false, DataSourceUpdateMode.OnPropertyChanged);

         // remember this list of batch fields in order to see if it was updated the next time it
         // is dropped down.
         m_LastBatchFieldNameList = comboList;

         UpdateBatchFieldComboBoxWidth();
      }

      private void SetupBatchClassNameItems( List<string> nameList )
      {
      }

      /// <summary>
      /// Sets up the textbox and OnEdit button for a batch class value.
      /// </summary>
      private void SetupBatchClassValue()
      {
         // Batch class names are changed only through the Select Classes dialog, so the text box
         // is read-only.
         valueTextBox.ReadOnly = true;
         valueTextBox.Visible = true;
         valueComboBox.Visible = false;
         buttonSelectClasses.Visible = true;
         // Shows the selected names joined by the criteria's separator. An empty selection shows
         // an empty box.
         valueTextBox.Text = String.Join(m_oCriteria.BatchClassNameSeparator,
            m_oCriteria.SelectedBatchClassNames);
      }

      /// <summary>
      /// Helper method to display/hide the appropriate controls forr the value
      /// of a criteria row.
      /// </summary>
      private void InitializeValues()
      {
         // Every type change starts from a neutral state. The old bindings, data source, items and
         // date picker are removed before the per-type setup below, so nothing left from the
         // previous type keeps writing into m_oCriteria. Bindings go first so the clearing does
         // not push empty values into the criteria. DataSource is nulled before Items.Clear
         // because items cannot be changed while a data source is set.
         valueComboBox.DataBindings.Clear();
         valueComboBox.DataSource = null;
         valueComboBox.Items.Clear();
         dateTimePicker.Visible = false;
         dateTimePicker.DataBindings.Clear();
         buttonValues.Visible = false;
         buttonSelectClasses.Visible = false;

         switch (m_oCriteria.Type)
         {
            case FilterCriteria.CriteriaType.BatchClass:
               SetupBatchClassValue();
               break;

            case FilterCriteria.CriteriaType.BatchName:
            case FilterCriteria.CriteriaType.StationID:
            case FilterCriteria.CriteriaType.ScanStationID:
            case FilterCriteria.CriteriaType.ScanUser:
               SetupTextAsValue();
               break;
            case FilterCriteria.CriteriaType.BatchField:
               SetupTextAsValue();
               buttonValues.Visible = true;
               break;
            case FilterCriteria.CriteriaType.Queue:
               SetupComboAsValue(s_QueueComboList);
               break;

            case FilterCriteria.CriteriaType.Status:
               SetupComboAsValue(s_StatusComboList);
               break;

            case FilterCriteria.CriteriaType.HasError:
               SetupComboAsValue(s_HasErrorComboList);
               break;

            case FilterCriteria.CriteriaType.Priority:
               SetupComboAsValue(s_PriorityComboList);
               break;

            case FilterCriteria.CriteriaType.BatchCreationDateTime:
               SetupDateAsValue();
               break;

            default:
               break;
         }

         // SelectedIndex stays negative when the stored ValueInt matches no item. An empty Value
         // means a new criteria and is not an error; any other unmatched value sets
         // ErrorLoadingCriteria. Selecting index 0 then writes the first item's value into
         // ValueInt through the binding.
         if (valueComboBox.Visible == true && valueComboBox.SelectedIndex < 0 && valueComboBox.Items.Count > 0)
         {  // If workflow or batch class has been removed, the value may be gibberish, so select the first item in the list.
            if (FilterCriteria.Value != "") // blank means use first item
            {
               ErrorLoadingCriteria = true;
            }
            valueComboBox.SelectedIndex = 0;
         }
      }

      /// <summary>
      /// Initializes the operator combo list with the appropriate string
      /// representations.
      /// </summary>
      private void InitializeOperators()
      {
         operatorComboBox.Items.Clear();

         switch (m_oCriteria.Type)
         {
            case FilterCriteria.CriteriaType.BatchName:
            case FilterCriteria.CriteriaType.StationID:
            case FilterCriteria.CriteriaType.BatchField:
            case FilterCriteria.CriteriaType.ScanStationID:
            case FilterCriteria.CriteriaType.ScanUser:
               operatorComboBox.Items.Add(Resources.Contains);
               operatorComboBox.Items.Add(Resources.EqualTo);
               operatorComboBox.Items.Add(Resources.NotEqualTo);
               operatorComboBox.Items.Add(Resources.GreaterThan);
               operatorComboBox.Items.Add(Resources.LessThan);
               operatorComboBox.Items.Add(Resources.StartsWith);
               // In a DropDownList combo, setting Text selects the matching item, so this default
               // becomes the selection.
               operatorComboBox.Text = Resources.Contains;
               break;

            case FilterCriteria.CriteriaType.BatchClass:
               operatorComboBox.Items.Add(Resources.EqualTo);
               operatorComboBox.Text = Resources.EqualTo;
               break;

            case FilterCriteria.CriteriaType.Queue:
               operatorComboBox.Items.Add(Resources.EqualTo);
               operatorComboBox.Items.Add(Resources.NotEqualTo);
               operatorComboBox.Text = Resources.EqualTo;
               break;

            case FilterCriteria.CriteriaType.Status:
               operatorComboBox.Items.Add(Resources.EqualTo);
               operatorComboBox.Text = Resources.EqualTo;
               break;

            case FilterCriteria.CriteriaType.HasError:
               operatorComboBox.Items.Add(Resources.EqualTo);
               operatorComboBox.Text = Resources.EqualTo;
               break;

            case FilterCriteria.CriteriaType.Priority:
               operatorComboBox.Items.Add(Resources.EqualTo);
               operatorComboBox.Items.Add(Resources.NotEqualTo);
               operatorComboBox.Items.Add(Resources.GreaterThan);
               operatorComboBox.Items.Add(Resources.LessThan);
               operatorComboBox.Text = Resources.EqualTo;
               break;

            case FilterCriteria.CriteriaType.BatchCreationDateTime:
               operatorComboBox.Items.Add(Resources.GreaterThan);
               operatorComboBox.Items.Add(Resources.LessThan);
               operatorComboBox.Items.Add(Resources.SameDateAs);
               operatorComboBox.Text = Resources.GreaterThan;
               break;

            default:
               break;
         }

         // An operator already stored, for example from a loaded filter, is kept. Only an empty
         // operator takes the type's default set above.
         if (m_oCriteria.OperatorLocalized == "")
         {
            m_oCriteria.OperatorLocalized = operatorComboBox.Text;
         }
      }

      /// <summary>
      /// Sets up the batchFieldComboBox.
      /// </summary>
      private void InitializeBatchFieldCombo()
      {
         SetupBatchFieldNameComboList(s_BatchFieldNameList);
      }

      private void InitializeBatchClassItems()
      {
         SetupBatchClassNameItems(s_BatchClassNameList);
      }

      /// <summary>
      /// Set the batch field name in the filter criteria to the contents
      /// of the current selection in the batchFieldComboBox.
      /// </summary>
      private void UpdateBatchFieldName()
      {
         // Selecting index 0 resets any earlier choice to the first field.
         if (m_oCriteria.IsBatchField && batchFieldComboBox.Items.Count > 0)
         {
            batchFieldComboBox.SelectedIndex = 0;
            m_oCriteria.BatchField = batchFieldComboBox.SelectedItem.ToString();
         }
      }

      /// <summary>
      /// Constructor where the parent container is passed with
      /// the criteria.
      /// </summary>
      /// <param name="oCriteria">Criteria we are creating a control for</param>
      public FilterCriteriaRowControl( FilterCriteria oCriteria )
      {
         // Must be assigned before the Initialize calls below, which all read it. The operator and
         // value text box bindings are not created here; they are added when the FilterCriteria
         // property is set.
         m_oCriteria = oCriteria;

         // 6.0 minimal thread support - set ui thread language to current culture
         AscentInfo.SetThreadUILanguage(Thread.CurrentThread);

         InitializeComponent();

         // Captured right after InitializeComponent. Both width calculations measure with this
         // font.
         m_comboBoxOriginalFont = batchFieldComboBox.Font;

         InitializeOperators();
         InitializeValues();
         InitializeBatchFieldCombo();
         InitializeBatchClassItems();

         // Only a fresh BatchClass row opens the dialog. A row that failed to load, or already has
         // class names, does not. Inside the constructor no RemoveEventHandler subscriber can
         // exist yet, so choosing remove in that dialog only sets ErrorLoadingCriteria.
         if (!m_bErrorLoadingCriteria &&
             m_oCriteria.Type == FilterCriteria.CriteriaType.BatchClass && m_oCriteria.SelectedBatchClassNames.Length == 0)
         {  // new batch class criteria, show select classes dialog to prompt user
            ShowSelectClassesDialog();
         }
      }

      /// <summary>
      /// create combo box values for those lists that have static values.
      /// </summary>
      static FilterCriteriaRowControl()
      {
         // These strings are resolved once, at type initialization, in the UI culture of the
         // thread that first uses the type. That happens before any instance constructor sets the
         // thread UI language. HasError maps False to 0 and True to 1.
         s_HasErrorComboList.Add(new KeyValuePair<string, int>(Resources.False, 0));
         s_HasErrorComboList.Add(new KeyValuePair<string, int>(Resources.True, 1));

         // Priorities 1 through 10, each displayed as its own number.
         for (int i = 1; i <= 10; i++)
         {
            s_PriorityComboList.Add(new KeyValuePair<string, int>(i.ToString(), i));
         }
      }

      /// <summary>
      /// Sets the underlying filter criteria and refreshes the controls.
      /// </summary>
      /// <param name="oCriteria"></param>
      /// <remarks>Used for loading filter with settings and copying existing criteria </remarks>
      private void SetCriteria( FilterCriteria oCriteria )
      {
         m_oCriteria = oCriteria;

         operatorComboBox.DataBindings.Clear();
         valueTextBox.DataBindings.Clear();
         valueTextBox.DataBindings.Clear();

         // The bindings are re-created against the new criteria. Edits in the operator combo and
         // value text box are written back as soon as they change.
         operatorComboBox.DataBindings.Add("Text", m_oCriteria, "OperatorLocalized", false, DataSourceUpdateMode.OnPropertyChanged);
         valueTextBox.DataBindings.Add("Text", m_oCriteria, "Value", false, DataSourceUpdateMode.OnPropertyChanged);
         valueComboBox.ValueMember = "Value";
         valueComboBox.DisplayMember = "Key";

         primaryCriteriaBtn.Text = oCriteria.NameLocalized;

         string batchField = oCriteria.BatchField;
         // In a DropDownList combo, assigning Text selects the matching item only if one exists.
         // Otherwise SelectedItem stays unset or keeps another item, which the check below treats
         // as a load error.
         batchFieldComboBox.Text = oCriteria.BatchField; //add for showing batch field name in loading
         // If a batch field criteria's batch field's work flow or batch class or just batch field
         // has been removed, and the criteria is reset, indicate there is a problem loading the filter.
         if (m_oCriteria.IsBatchField && batchField != "")
         {
            if (batchFieldComboBox.SelectedItem == null || batchField != batchFieldComboBox.SelectedItem.ToString())
            {
               this.ErrorLoadingCriteria = true;
            }
         }

         operatorComboBox.Text = oCriteria.OperatorLocalized;
         valueTextBox.Text = oCriteria.Value;
         // The batch field combo is shown only for batch field criteria.
         batchFieldComboBox.Visible = oCriteria.IsBatchField;
      }

      /// <summary>
      /// Shows the context menu strip just below the button.
      /// </summary>
      private void ShowCriteriaMenuStrip()
      {
         UpdateContextMenu();
         // Positioned at the button's bottom-left corner so the menu opens directly below it.
         // UpdateContextMenu runs first so item visibility reflects the types in use now.
         primaryCriteriaMenuStrip.Show(primaryCriteriaBtn, new Point(primaryCriteriaBtn.ClientRectangle.Left, primaryCriteriaBtn.ClientRectangle.Bottom));
      }

      /// <summary>
      /// Called when the user toggles the context menu.
      /// 
      /// If the user is currently in the button, then toggle the menu.
      /// 
      /// If the user is not in the button, the menu will close and
      /// this event will be fired, however the m_bCriteriaBtnClickedWhenNotEntered
      /// flag will be left in a false state.  See primaryCriteriaMenuStrip_Closing.
      /// </summary>
      /// <param name="sender">Not used.</param>
      /// <param name="e">Not used.</param>
      private void primaryCriteriaBtn_Click( object sender, EventArgs e )
      {
         // Together with the Closing handler this gives the button a combo-box-like toggle: a
         // click shows a hidden menu and closes a visible one.
         if (!m_bCriteriaBtnClickedWhenNotEntered)
         {
            // If the user is already in the control, toggle it.
            if (primaryCriteriaMenuStrip.Visible)
            {
               primaryCriteriaMenuStrip.Close();
            }
            else
            {
               ShowCriteriaMenuStrip();
            }
         }
      }

      /// <summary>
      /// Insures the context menu strip has the correct selection
      /// and only the 'other' items showing.
      /// </summary>
      private void UpdateContextMenu()
      {
         ToolStripItemCollection oItems = primaryCriteriaMenuStrip.Items;
         String[] availableTypeNames = CriteriaMgr.Instance.AvailableTypeNames;
         foreach (ToolStripItem oItem in oItems)
         {
            if (oItem == removeToolStripMenuItem)
            {
               oItem.Visible = true;
            }
            else if (oItem == toolStripSeparator)
            {
               // With no available type names the separator is hidden and only Remove remains.
               oItem.Visible = (availableTypeNames.Length == 0 ? false : true);
            }
            else
            {
               // Menu texts carry '&' mnemonic markers and localized accelerator text. Both are
               // stripped so the text matches the names in AvailableTypeNames.
               string keyForAvailableNamesList = oItem.Text.Replace("&","");
               keyForAvailableNamesList = BatchFilterUtility.ReplaceLocalizedAccelerator(keyForAvailableNamesList);
               oItem.Visible = (((IList)availableTypeNames).Contains(keyForAvailableNamesList));
            }
         }
      }

      /// <summary>
      /// Handles all logic for what happens when a particular context menu item
      /// is selected.
      /// </summary>
      /// <param name="sender">Not used.</param>
      /// <param name="e">The clicked item.</param>
      private void primaryCriteriaMenuStrip_ItemClicked( object sender, ToolStripItemClickedEventArgs e )
      {
         if (e != null)
         {
            // Stripped the same way as in UpdateContextMenu so the text compares with
            // NameLocalized and Resources.Remove.
            string itemName = e.ClickedItem.Text.Replace("&","");
            itemName = BatchFilterUtility.ReplaceLocalizedAccelerator(itemName);

            // Choosing the type the row already has does nothing, so its operator and value are
            // kept.
            if (itemName != m_oCriteria.NameLocalized)
            {
               if( itemName == Resources.Remove )
               {
                  FilterCriteriaRowEventArgs args = new FilterCriteriaRowEventArgs( m_oCriteria );
                  OnRemove( args );
               }
               else
               {
                  // Order matters here. The previous type is released before the type changes, and
                  // Value, BatchField and SelectedBatchClassNames are cleared before the new type
                  // is set up. Because Value is empty, InitializeValues selects the first combo
                  // item without setting ErrorLoadingCriteria. Likewise a new BatchClass row has
                  // no names, so the dialog below opens.
                  CriteriaMgr.Instance.FreeCriteriaType(m_oCriteria.Type);  // done with previous type, free to criteria types list
                  m_oCriteria.Value = ""; // reset any value from previous type
                  m_oCriteria.BatchField = "";
                  m_oCriteria.SelectedBatchClassNames = new string[0];   // clear any previous batch class type filter choice(s)

                  m_oCriteria.SetTypeFromNameLocalized(itemName);
                  // Setting the text raises primaryCriteriaBtn_TextChanged, which shows and
                  // enables the batch field combo only for batch field types. If the text is
                  // unchanged, no event is raised.
                  primaryCriteriaBtn.Text = m_oCriteria.NameLocalized;
                  InitializeOperators();
                  InitializeValues();

                  // The new type is marked as used only after the row has been set up for it.
                  CriteriaMgr.Instance.UseCriteriaType(m_oCriteria.Type);

                  // Must run after InitializeValues. For a batch field type with at least one
                  // field, the first field is selected and stored. With no fields BatchField stays
                  // empty.
                  UpdateBatchFieldName();

                  if( !m_bErrorLoadingCriteria &&
                      m_oCriteria.Type == FilterCriteria.CriteriaType.BatchClass && m_oCriteria.SelectedBatchClassNames.Length == 0 )
                  {  // new batch class criteria, show select classes dialog to prompt user
                     ShowSelectClassesDialog();
                  }
               }    // end else not remove, some other type chosen
            }    // end if criteria changed
         }    // end if item clicked not null
      }

      /// <summary>
      /// Update the visible status of the batch field combo c boox
      /// when the criteria type is changed.
      /// </summary>
      /// <param name="sender">Not used</param>
      /// <param name="e">Not used</param>
      /// <remarks>Handles the TextChanged event of the primaryCriteriaBtn.</remarks>
      private void primaryCriteriaBtn_TextChanged( object sender, EventArgs e )
      {
         batchFieldComboBox.Enabled = m_oCriteria.IsBatchField;
         batchFieldComboBox.Visible = m_oCriteria.IsBatchField;
      }

      /// <summary>
      /// Allows the user to control the menu strip while it is showing
      /// by toggling the menu on keypress of the enter key.
      /// </summary>
      /// <param name="sender">Not used</param>
      /// <param name="e">Not used</param>
      private void primaryCriteriaBtn_KeyDown( object sender, KeyEventArgs e )
      {
         if (e.KeyCode == Keys.Return)
         {
            // Return always shows the menu; it does not close an open one.
            ShowCriteriaMenuStrip();
         }
      }

      /// <summary>
      /// Handles logic for when the operator combo box changes.
      /// </summary>
      /// <param name="sender">Not used</param>
      /// <param name="e">Not used</param>
      private void operatorComboBox_SelectedIndexChanged( object sender, EventArgs e )
      {
         if (dateTimePicker.Visible)
         {
            if (operatorComboBox.Text == Resources.SameDateAs)
            {
               // SameDateAs compares whole days, so only the date part is shown and edited. The
               // other operators use date and time.
               dateTimePicker.CustomFormat = dateTimeDateOnlyFormat;
            }
            else
            {
               dateTimePicker.CustomFormat = dateTimeDateFormat;
            }
         }

         NotifyFilterChanged();
      }

      /// <summary>
      /// Update the batch field name list when dropdown is accessed, since the available batch fields
      /// may have changed if other criteria were changed (batch class changed or batch field
      /// was deleted - from AdvBatchFilter or a next page in the Ascentix setup).
      /// </summary>
      /// <param name="sender">not used</param>
      /// <param name="e">not used</param>
      private void batchFieldComboBox_DropDown(object sender, EventArgs e)
      {
         // List<string> does not override Equals, so this is a reference comparison. The combo is
         // rebuilt only after SetBatchFieldNameItems has stored a different list object than the
         // one this row last bound. Items added to or removed from the same list object are not
         // detected here.
         if (!(s_BatchFieldNameList.Equals(m_LastBatchFieldNameList)))
         {
            // Rebinding raises SelectedIndexChanged, which would otherwise notify the owner for
            // each intermediate selection.
            m_bSuppressChangeNotifications = true;
            string previousSelectedField = "";
            if (batchFieldComboBox.SelectedItem != null)
            {
               previousSelectedField = batchFieldComboBox.SelectedItem.ToString();
            }
            InitializeBatchFieldCombo();
            m_bSuppressChangeNotifications = false;    // clear before possible notify

            string nowSelectedField = "";
            if (batchFieldComboBox.SelectedItem != null)
            {
               nowSelectedField = batchFieldComboBox.SelectedItem.ToString();
            }
            // Notifies once, and only when the rebuild changed the selected field, for example
            // when the previously selected field is missing from the new list.
            if (previousSelectedField != nowSelectedField)
            {
               NotifyFilterChanged();
            }
         }
      }

      /// <summary>
      /// Handles case when user has opened a queue type value dropdown list and has possibly
      /// changed something.  Reinitialize the queue names.
      /// </summary>
      /// <param name="sender"></param>
      /// <param name="e"></param>
      private void valueComboBox_DropDown(object sender, EventArgs e)
      {
         if (m_oCriteria.Type == FilterCriteria.CriteriaType.Queue)
         {
            m_bSuppressChangeNotifications = true;
            string previousSelectedValue = valueComboBox.Text;
            BindingSource dataSource = (BindingSource)valueComboBox.DataSource;
            // Reference comparison against the current static list. A rebuild happens only when no
            // source is bound or when SetQueueItems has replaced the list since this row bound it.
            if (dataSource == null || !dataSource.DataSource.Equals(s_QueueComboList))
            {
               // Bindings are cleared before the data source is removed so the intermediate empty
               // selection is not written into ValueInt. DataSource must be null before
               // Items.Clear, because the item collection cannot be changed while a data source is
               // set.
               valueComboBox.DataBindings.Clear();
               valueComboBox.DataSource = null;
               valueComboBox.Items.Clear();
               SetupComboAsValue(s_QueueComboList);
            }
            m_bSuppressChangeNotifications = false;    // clear before possible notify
            // Compares the displayed text, so a rebind that keeps the same queue name selected
            // sends no notification.
            if (previousSelectedValue != valueComboBox.Text)
            {
               NotifyFilterChanged();
            }
         }
      }

      /// <summary>
      /// Clear m_bCriteriaBtnClickedWhenNotEntered in case the user clicks on the
      /// menu, but doesn't leave the menu (in this case, the mouse doesn't  move and
      /// m_bCriteriaBtnClickedWhenNotEntered will be cleared because the mouse was over the
      /// control when the click occurred.)
      /// </summary>
      /// <param name="sender">Not used.  </param>
      /// <param name="e">Not used.</param>
      private void primaryCriteriaBtn_MouseDown( object sender, MouseEventArgs e )
      {
         // Records whether the press began while the pointer was outside the button.
         // primaryCriteriaBtn_Click ignores such a press. MouseEnter and MouseLeave keep
         // m_bCriteriaBtnEntered current.
         m_bCriteriaBtnClickedWhenNotEntered = !m_bCriteriaBtnEntered;
      }

      /// <summary>
      /// Used to mimic combo box toggle behavior - see primaryCriteriaBtn_Click.
      /// </summary>
      /// <param name="sender">Not used.</param>
      /// <param name="e">Not used.</param>
      private void primaryCriteriaMenuStrip_Closing( object sender, ToolStripDropDownClosingEventArgs e )
      {
         // User clicked on the button to close the menu
         if (m_bCriteriaBtnEntered && e.CloseReason == ToolStripDropDownCloseReason.AppClicked)
         {
            // With the menu open, a click on the button first tries to close the menu as an
            // application click. Cancelling that close keeps the menu visible, so the Click
            // handler that follows sees Visible true and closes it. Without the cancel the menu
            // would close here and the Click would reopen it.
            e.Cancel = true;
         }
      }

      #region [mouse enter and exit]
      /// <summary>
      /// Sets the m_bCriteriaBtnEntered flag to true so that the handler to the primaryCriteriaBtn_Click
      /// event knows whether or not the user is currently in the control.
      /// </summary>
      /// <param name="sender">Not used.</param>
      /// <param name="e">Not used.</param>
      private void primaryCriteriaBtn_MouseEnter( object sender, EventArgs e )
      {
         m_bCriteriaBtnEntered = true;
      }

      /// <summary>
      /// Sets the m_bCriteriaBtnEntered flag to false so that the handler to the primaryCriteriaBtn_Click
      /// event knows whether or not the user is currently in the control.
      /// </summary>
      /// <param name="sender">Not used.</param>
      /// <param name="e">Not used.</param>
      private void primaryCriteriaBtn_MouseLeave( object sender, EventArgs e )
      {
         m_bCriteriaBtnEntered = false;
      }
      #endregion

      /// <summary>
      /// If the mouse has clicked anywhere on the user control, set the focus to the user control.
      /// </summary>
      /// <param name="sender">Not used, contains reference to object that fired the event, which is this object.  </param>
      /// <param name="e">Mouse event arguments</param>
      private void FilterCriteriaRowControl_MouseClick(object sender, MouseEventArgs e)
      {
         this.Focus();
      }


      /// <summary>
      /// Clicking on criteria table layout panel moves focus away from any text fields that had focus.
      /// </summary>
      /// <param name="sender">Not used, contains reference to object that fired the event, which is this object.</param>
      /// <param name="e">Mouse event arguments</param>
      private void criteriaTableLayoutPanel_MouseClick(object sender, MouseEventArgs e)
      {
         this.Focus();
      }


      private void UpdateBatchClassTextBox()
      {
      }

      /// <summary>
      /// Shows the Select Classes dialog, which allows the user to all batch classes or
      /// to select individual ones.
      /// </summary>
      private void ShowSelectClassesDialog()
      {
         // The dialog gets a snapshot of the current class names, so later replacements of the
         // static list do not affect an open dialog.
         string[] batchClassNames = s_BatchClassNameList.ToArray();

         BatchClassForm oForm = new BatchClassForm(batchClassNames, m_oCriteria.SelectedBatchClassNames);
         oForm.ShowDialog();

         // Removal is checked before the dialog result. After a removal request
         // ErrorLoadingCriteria is set, which stops the constructor and the type-change path from
         // opening this dialog automatically for the row.
         if( oForm.RemoveCriteria )
         {
            FilterCriteriaRowEventArgs args = new FilterCriteriaRowEventArgs( m_oCriteria );
            OnRemove( args );
            ErrorLoadingCriteria = true;
         }
         else if( oForm.DialogResult.Equals(DialogResult.OK) )
         {
            m_oCriteria.SelectedBatchClassNames = oForm.GetSelectedClassNames();

            // 2011-08-16 TFS FP:219222; error when selecting multiple batch classes.
            m_oCriteria.Value = String.Join(m_oCriteria.BatchClassNameSeparator, m_oCriteria.SelectedBatchClassNames);
            // Setting the text also raises TextChanged, which notifies the owner.
            valueTextBox.Text = m_oCriteria.Value;
         }
         this.Focus();
      }

      /// <summary>
      /// Click handler for the select new class(s) button
      /// </summary>
      /// <param name="sender">Not used, contains reference to object that fired the event.</param>
      /// <param name="e">Event arguments</param>
      private void buttonSelectClasses_Click(object sender, EventArgs e)
      {
         ShowSelectClassesDialog();
      }

      /// <summary>
      /// Shows a list of batch field values for the currently-selected batch field.
      /// </summary>
      private void ShowBatchFieldValuesDialog()
      {
         // request the available batch field values - this invokes the handler subscribed to
         // OnRetrieveBatchValuesEventHandler.
         // Show the value of each batch field in filtered batches found in the Batch Repository
         RetrieveBatchValuesEventArgs args = new RetrieveBatchValuesEventArgs();
         // The wait cursor covers the call to the subscriber. With no subscriber the list is
         // empty.
         Cursor.Current = Cursors.WaitCursor;
         string[] batchFieldValueList = OnRetrieveBatchValues( args );
         Cursor.Current = Cursors.Default;

         object selItem = batchFieldComboBox.SelectedItem;
         // No dialog is shown without a selected batch field.
         if( selItem != null )
         {
            // show dialog to ask user for a batch field value, with value autofilled in value text box
            // if user chooses it
            BatchFieldValuesForm oForm = new BatchFieldValuesForm(batchFieldComboBox.SelectedItem.ToString(), batchFieldValueList);
            oForm.ShowDialog();

            if (oForm.DialogResult.Equals(DialogResult.OK))
            {
               // Through the value binding the chosen text reaches Value, and TextChanged notifies
               // the owner.
               valueTextBox.Text = oForm.SelectedValue;
            }
            this.Focus();
         }
      }

      /// <summary>
      /// Click handler for the batch field values button
      /// </summary>
      /// <param name="sender">Not used, contains reference to object that fired the event.</param>
      /// <param name="e">Event arguments</param>
      private void buttonValues_Click(object sender, EventArgs e)
      {
         ShowBatchFieldValuesDialog();
      }

      /// <summary>
      /// Handler for change of the selected item in the batch field combo box
      /// </summary>
      /// <param name="sender">not used</param>
      /// <param name="e">not used</param>
      private void batchFieldComboBox_SelectedIndexChanged(object sender, EventArgs e)
      {
         NotifyFilterChanged();
      }

      /// <summary>
      /// Handler for change of the selected item in the value combo box
      /// </summary>
      /// <param name="sender">not used</param>
      /// <param name="e">not used</param>
      private void valueComboBox_SelectedIndexChanged(object sender, EventArgs e)
      {
         NotifyFilterChanged();
      }

      /// <summary>
      /// Handler for change of the selected date time picker value
      /// </summary>
      /// <param name="sender">not used</param>
      /// <param name="e">not used</param>
      private void dateTimePicker_ValueChanged(object sender, EventArgs e)
      {
         NotifyFilterChanged();
      }

      /// <summary>
      /// Handler for text change in the batch criteria value text box
      /// </summary>
      /// <param name="sender">Not used</param>
      /// <param name="e">Not used</param>
      private void valueTextBox_TextChanged(object sender, EventArgs e)
      {
         NotifyFilterChanged();
      }

      /// <summary>
      /// If any filter changes are made, and the control is set to handle notifications,
      /// notify the containing Batch Filter control to update its filter.
      /// </summary>
      private void NotifyFilterChanged()
      {
         // The owner is not notified while a rebind is in progress. BatchFilterControlRef is
         // static and must be set before any control in a row can change, or this call throws
         // NullReferenceException.
         if (!m_bSuppressChangeNotifications)
         {
            BatchFilterControlRef.NotifyFilterChanged();   // tell main control that filter needs to be recalculated
         }
      }

      /// <summary>
      /// Clean up any resources being used.
      ///
      /// @param disposing true if managed resources should be disposed; otherwise, false.
      /// </summary>
      protected override void Dispose(bool disposing)
      {
         if (disposing && (components != null))
         {
            components.Dispose();
         }
         base.Dispose(disposing);
      }

      #region [Component Designer generated code]
      /// <summary>
      /// Required method for Designer support.
      /// </summary>
      private void InitializeComponent()
      {
         components = new Container();
         ComponentResourceManager resources = new ComponentResourceManager(typeof(FilterCriteriaRowControl));
         criteriaTableLayoutPanel = new TableLayoutPanel();
         primaryCriteriaBtn = new Button();
         batchFieldComboBox = new ComboBox();
         operatorComboBox = new ComboBox();
         valueTextBox = new TextBox();
         valueComboBox = new ComboBox();
         dateTimePicker = new DateTimePicker();
         buttonSelectClasses = new Button();
         buttonValues = new Button();
         primaryCriteriaMenuStrip = new ContextMenuStrip(components);
         batchnameToolStripMenuItem = new ToolStripMenuItem();
         batchclassToolStripMenuItem = new ToolStripMenuItem();
         queueToolStripMenuItem = new ToolStripMenuItem();
         statusToolStripMenuItem = new ToolStripMenuItem();
         priorityToolStripMenuItem = new ToolStripMenuItem();
         hasErrorToolStripMenuItem = new ToolStripMenuItem();
         stationIDToolStripMenuItem = new ToolStripMenuItem();
         batchCreationdatetimeToolStripMenuItem = new ToolStripMenuItem();
         scanStationIDToolStripMenuItem = new ToolStripMenuItem();
         scanUserToolStripMenuItem = new ToolStripMenuItem();
         batchfieldToolStripMenuItem = new ToolStripMenuItem();
         toolStripSeparator = new ToolStripSeparator();
         removeToolStripMenuItem = new ToolStripMenuItem();
         criteriaTableLayoutPanel.SuspendLayout();
         primaryCriteriaMenuStrip.SuspendLayout();
         this.SuspendLayout();
         // 
         // criteriaTableLayoutPanel
         // 
         resources.ApplyResources(criteriaTableLayoutPanel, "criteriaTableLayoutPanel");
         criteriaTableLayoutPanel.Controls.Add(primaryCriteriaBtn, 0, 0);
         criteriaTableLayoutPanel.Controls.Add(batchFieldComboBox, 1, 0);
         criteriaTableLayoutPanel.Controls.Add(operatorComboBox, 2, 0);
         criteriaTableLayoutPanel.Controls.Add(valueTextBox, 3, 0);
         criteriaTableLayoutPanel.Controls.Add(valueComboBox, 4, 0);
         criteriaTableLayoutPanel.Controls.Add(dateTimePicker, 5, 0);
         criteriaTableLayoutPanel.Controls.Add(buttonSelectClasses, 6, 0);
         criteriaTableLayoutPanel.Controls.Add(buttonValues, 7, 0);
         criteriaTableLayoutPanel.Name = "criteriaTableLayoutPanel";
         criteriaTableLayoutPanel.MouseClick += new MouseEventHandler(criteriaTableLayoutPanel_MouseClick);
         // 
         // primaryCriteriaBtn
         // 
         resources.ApplyResources(primaryCriteriaBtn, "primaryCriteriaBtn");
         primaryCriteriaBtn.BackColor = SystemColors.Control;
         primaryCriteriaBtn.FlatAppearance.BorderSize = 0;
         primaryCriteriaBtn.ForeColor = SystemColors.ControlText;
         primaryCriteriaBtn.Image = Resources.sm_arrow;
         primaryCriteriaBtn.Name = "primaryCriteriaBtn";
         primaryCriteriaBtn.UseVisualStyleBackColor = true;
         primaryCriteriaBtn.TextChanged += new EventHandler(primaryCriteriaBtn_TextChanged);
         primaryCriteriaBtn.Click += new EventHandler(primaryCriteriaBtn_Click);
         primaryCriteriaBtn.KeyDown += new KeyEventHandler(primaryCriteriaBtn_KeyDown);
         primaryCriteriaBtn.MouseDown += new MouseEventHandler(primaryCriteriaBtn_MouseDown);
         primaryCriteriaBtn.MouseEnter += new EventHandler(primaryCriteriaBtn_MouseEnter);
         primaryCriteriaBtn.MouseLeave += new EventHandler(primaryCriteriaBtn_MouseLeave);
         // 
         // batchFieldComboBox
         // 
         resources.ApplyResources(batchFieldComboBox, "batchFieldComboBox");
         batchFieldComboBox.DropDownStyle = ComboBoxStyle.DropDownList;
         batchFieldComboBox.FormattingEnabled = true;
         batchFieldComboBox.MinimumSize = new Size(MIN_COMBOBOX_WIDTH_IN_PIXELS, 0);
         batchFieldComboBox.Name = "batchFieldComboBox";
         batchFieldComboBox.DropDown += new EventHandler(batchFieldComboBox_DropDown);
         batchFieldComboBox.SelectedIndexChanged += new EventHandler(batchFieldComboBox_SelectedIndexChanged);
         // 
         // operatorComboBox
         // 
         resources.ApplyResources(operatorComboBox, "operatorComboBox");
         operatorComboBox.DropDownStyle = ComboBoxStyle.DropDownList;
         operatorComboBox.DropDownWidth = MIN_COMBOBOX_WIDTH_IN_PIXELS;
         operatorComboBox.FormattingEnabled = true;
         operatorComboBox.MinimumSize = new Size(MIN_COMBOBOX_WIDTH_IN_PIXELS, 0);
         operatorComboBox.Name = "operatorComboBox";
         operatorComboBox.SelectedIndexChanged += new EventHandler(operatorComboBox_SelectedIndexChanged);
         // 
         // valueTextBox
         // 
         resources.ApplyResources(valueTextBox, "valueTextBox");
         valueTextBox.Name = "valueTextBox";
         valueTextBox.TextChanged += new EventHandler(valueTextBox_TextChanged);
         // 
         // valueComboBox
         // 
         resources.ApplyResources(valueComboBox, "valueComboBox");
         valueComboBox.DropDownStyle = ComboBoxStyle.DropDownList;
         valueComboBox.FormattingEnabled = true;
         valueComboBox.Name = "valueComboBox";
         valueComboBox.DropDown += new EventHandler(valueComboBox_DropDown);
         valueComboBox.SelectedIndexChanged += new EventHandler(valueComboBox_SelectedIndexChanged);
         valueComboBox.TextUpdate += new EventHandler(primaryCriteriaBtn_TextChanged);
         // 
         // dateTimePicker
         // 
         resources.ApplyResources(dateTimePicker, "dateTimePicker");
         dateTimePicker.Format = DateTimePickerFormat.Custom;
         dateTimePicker.MinDate = new DateTime(1900, 1, 1, 0, 0, 0, 0);
         dateTimePicker.Name = "dateTimePicker";
         dateTimePicker.ValueChanged += new EventHandler(dateTimePicker_ValueChanged);
         // 
         // buttonSelectClasses
         // 
         buttonSelectClasses.BackColor = SystemColors.Control;
         buttonSelectClasses.ForeColor = SystemColors.ControlText;
         resources.ApplyResources(buttonSelectClasses, "buttonSelectClasses");
         buttonSelectClasses.Name = "buttonSelectClasses";
         buttonSelectClasses.UseVisualStyleBackColor = true;
         buttonSelectClasses.Click += new EventHandler(buttonSelectClasses_Click);
         // 
         // buttonValues
         // 
         buttonValues.BackColor = SystemColors.Control;
         buttonValues.ForeColor = SystemColors.ControlText;
         resources.ApplyResources(buttonValues, "buttonValues");
         buttonValues.Name = "buttonValues";
         buttonValues.UseVisualStyleBackColor = true;
         buttonValues.Click += new EventHandler(buttonValues_Click);
         // 
         // primaryCriteriaMenuStrip
         // 
         primaryCriteriaMenuStrip.Items.AddRange(new ToolStripItem[] {
            batchnameToolStripMenuItem,
            batchclassToolStripMenuItem,
            queueToolStripMenuItem,
            statusToolStripMenuItem,
            priorityToolStripMenuItem,
            hasErrorToolStripMenuItem,
            stationIDToolStripMenuItem,
            batchCreationdatetimeToolStripMenuItem,
            scanStationIDToolStripMenuItem,
            scanUserToolStripMenuItem,
            batchfieldToolStripMenuItem,
            toolStripSeparator,
            removeToolStripMenuItem});
         primaryCriteriaMenuStrip.Name = "primaryCriteriaMenuStrip";
         resources.ApplyResources(primaryCriteriaMenuStrip, "primaryCriteriaMenuStrip");
         primaryCriteriaMenuStrip.Closing += new ToolStripDropDownClosingEventHandler(primaryCriteriaMenuStrip_Closing);
         primaryCriteriaMenuStrip.ItemClicked += new ToolStripItemClickedEventHandler(primaryCriteriaMenuStrip_ItemClicked);
         // 
         // batchnameToolStripMenuItem
         // 
         batchnameToolStripMenuItem.Name = "batchnameToolStripMenuItem";
         resources.ApplyResources(batchnameToolStripMenuItem, "batchnameToolStripMenuItem");
         // 
         // batchclassToolStripMenuItem
         // 
         batchclassToolStripMenuItem.Name = "batchclassToolStripMenuItem";
         resources.ApplyResources(batchclassToolStripMenuItem, "batchclassToolStripMenuItem");
         // 
         // queueToolStripMenuItem
         // 
         queueToolStripMenuItem.Name = "queueToolStripMenuItem";
         resources.ApplyResources(queueToolStripMenuItem, "queueToolStripMenuItem");
         // 
         // statusToolStripMenuItem
         // 
         statusToolStripMenuItem.Name = "statusToolStripMenuItem";
         resources.ApplyResources(statusToolStripMenuItem, "statusToolStripMenuItem");
         // 
         // priorityToolStripMenuItem
         // 
         priorityToolStripMenuItem.Name = "priorityToolStripMenuItem";
         resources.ApplyResources(priorityToolStripMenuItem, "priorityToolStripMenuItem");
         // 
         // hasErrorToolStripMenuItem
         // 
         hasErrorToolStripMenuItem.Name = "hasErrorToolStripMenuItem";
         resources.ApplyResources(hasErrorToolStripMenuItem, "hasErrorToolStripMenuItem");
         // 
         // stationIDToolStripMenuItem
         // 
         stationIDToolStripMenuItem.Name = "stationIDToolStripMenuItem";
         resources.ApplyResources(stationIDToolStripMenuItem, "stationIDToolStripMenuItem");
         // 
         // batchCreationdatetimeToolStripMenuItem
         // 
         batchCreationdatetimeToolStripMenuItem.Name = "batchCreationdatetimeToolStripMenuItem";
         resources.ApplyResources(batchCreationdatetimeToolStripMenuItem, "batchCreationdatetimeToolStripMenuItem");
         // 
         // scanStationIDToolStripMenuItem
         // 
         scanStationIDToolStripMenuItem.Name = "scanStationIDToolStripMenuItem";
         resources.ApplyResources(scanStationIDToolStripMenuItem, "scanStationIDToolStripMenuItem");
         // 
         // scanUserToolStripMenuItem
         // 
         scanUserToolStripMenuItem.Name = "scanUserToolStripMenuItem";
         resources.ApplyResources(scanUserToolStripMenuItem, "scanUserToolStripMenuItem");
         // 
         // batchfieldToolStripMenuItem
         // 
         batchfieldToolStripMenuItem.Name = "batchfieldToolStripMenuItem";
         resources.ApplyResources(batchfieldToolStripMenuItem, "batchfieldToolStripMenuItem");
         // 
         // toolStripSeparator
         // 
         toolStripSeparator.Name = "toolStripSeparator";
         resources.ApplyResources(toolStripSeparator, "toolStripSeparator");
         // 
         // removeToolStripMenuItem
         // 
         removeToolStripMenuItem.Name = "removeToolStripMenuItem";
         resources.ApplyResources(removeToolStripMenuItem, "removeToolStripMenuItem");
         // 
         // FilterCriteriaRowControl
         // 
         resources.ApplyResources(this, "$this");
         this.AutoScaleMode = AutoScaleMode.Font;
         this.Controls.Add(criteriaTableLayoutPanel);
         this.Name = "FilterCriteriaRowControl";
         this.MouseClick += new MouseEventHandler(FilterCriteriaRowControl_MouseClick);
         criteriaTableLayoutPanel.ResumeLayout(false);
         criteriaTableLayoutPanel.PerformLayout();
         primaryCriteriaMenuStrip.ResumeLayout(false);
         this.ResumeLayout(false);
         this.PerformLayout();
      }
      #endregion

      #region[Public/ref and query methods]
      /// <summary>
      /// One reference shared by every row. The owner sets it before any row raises a notification.
      /// </summary>
      public static BatchFilterControl BatchFilterControlRef
      {
         get
         {
            return m_batchFilterControlRef;
         }
         set
         {
            m_batchFilterControlRef = value;
         }
      }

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
      #endregion
   }
}
