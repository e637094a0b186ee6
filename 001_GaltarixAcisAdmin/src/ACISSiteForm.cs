/*
 * Lists the remote sites known to the profile manager and lets an administrator give selected
 * sites a profile, edit profiles in a child dialog, remove sites, and choose the rule applied to
 * new sites. Init, run from the Load event and again after an edit, fills the list view and the
 * m_colSites hashtable. Both use the site GUID as the key: it is stored in each row's Tag and is
 * the hashtable key, so later edits and removals can find the matching AcisRemoteSiteInfo.
 * Changing the row selection sets the profile combo and the buttons. Committing a combo choice
 * runs a license check before the profile is assigned. Any change that reaches the profile manager
 * sets a flag, which the caller reads through ChangeNotified.
 */
namespace Galtarix.Acis.Admin
{
    using System;
    using System.Collections;
    using System.Drawing;
    using System.Windows.Forms;
    using Galtarix.ACIS.ACISConfiguration;
    using Galtarix.ACIS.Client.Base;

    /// <summary>
    /// Summary description for ACISSiteForm.
    /// </summary>
    public class ACISSiteForm : Form
    {
        /// <summary>
        /// Constructor for form.
        /// </summary>
        /// <param name="oProfileManager">The Profile Manager object</param>
        public ACISSiteForm( IAcisProfileManager oProfileManager )
        {
            // The manager is required up front because Init, run from the Load event, and every
            // event handler call into it.
            if ( null == oProfileManager )
            {
                throw new ArgumentNullException( "oProfileManager" );
            }

            // Handlers wired up here use m_oProfileManager and m_colSites, which are assigned just
            // below; none of them does real work before Load runs Init.
            InitializeComponent();

            m_oProfileManager = oProfileManager;

            // m_colProfiles gathers the profile names put into the combo, without the blank entry;
            // m_colSites maps a site GUID string (a row's Tag) to its AcisRemoteSiteInfo.
            m_colProfiles = new ArrayList();
            m_colSites = new Hashtable();

            m_oResource = new ACISCentralAdminRes();
            // Topic ID passed to ACISGuiUtility.ShowHelp by both the F1 handler and the Help
            // button.
            m_lHelpID = 61702;
            // Starts false and is set by each path that changes sites, profiles or the assignment
            // option.
            m_bNeedToNotifyServices = false;
            // Runs after InitializeComponent, so the controls handed over already carry the texts
            // applied from resources.
            RENLETEC.Forms.DorvolinFormResourceManager.ReplaceProductTokens( this );
        }

        #region Windows Form Designer generated code
        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose( bool disposing )
        {
            // The references are dropped whether or not disposing is true; the designer components
            // are disposed only when it is true.
            m_colSites = null;
            m_oResource = null;
            m_colProfiles = null;
            m_oProfileManager = null;
            if ( disposing )
            {
                if( components != null )
                    components.Dispose();
            }
            base.Dispose( disposing );
        }

		#endregion
        private System.Windows.Forms.ColumnHeader columnProfile;
        private System.Windows.Forms.ColumnHeader columnSite;
        private System.Windows.Forms.Label lblNewRemoteSiteBehavior;
        private System.Windows.Forms.ColumnHeader columnHeader1;
        private System.Windows.Forms.ColumnHeader columnHeader2;
        private System.Windows.Forms.GroupBox grpRemoteSite;
        private System.Windows.Forms.Label lblRemoteSiteProfile;
        private System.Windows.Forms.ComboBox cboSiteProfileName;
        private System.Windows.Forms.GroupBox grpAssignmentRules;
        private System.Windows.Forms.Button cmdEdit;
        private System.ComponentModel.Container components = null;
        private System.Windows.Forms.ListView lvwRemoteSites;
        private IAcisProfileManager m_oProfileManager;
        private System.Collections.ArrayList m_colProfiles;
        private System.Collections.Hashtable m_colSites;
        private ACISCentralAdminRes m_oResource;
        private int m_lHelpID;
        private bool m_bNeedToNotifyServices;
        private System.Windows.Forms.ColumnHeader columnHeader3;
        private System.Windows.Forms.ColumnHeader columnHeader4;
        private System.Windows.Forms.Button cmdClose;
        private System.Windows.Forms.Button cmdHelp;
        private System.Windows.Forms.Button cmdRemove;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel2;
        private System.Windows.Forms.ComboBox cboAssignmentRules;
        /// <summary>
        /// Only updated when a choice is committed, when the list selection changes, or by Init;
        /// differs from m_nNewSiteProfileIndex while a combo change is still uncommitted.
        /// </summary>
        private int m_nOldSiteProfileIndex;
        /// <summary>
        /// Follows every SelectedIndexChanged of the profile combo, whether the user or the code
        /// changed it.
        /// </summary>
        private int m_nNewSiteProfileIndex;

        /// <summary>
        /// The profile combo is Sorted, and an empty string sorts ahead of any name, so the blank
        /// entry always ends up at index 0; the code elsewhere treats index 0 as "no profile
        /// chosen".
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ACISSiteForm));
            this.columnProfile = new System.Windows.Forms.ColumnHeader();
            this.cmdHelp = new System.Windows.Forms.Button();
            this.cmdClose = new System.Windows.Forms.Button();
            this.columnSite = new System.Windows.Forms.ColumnHeader();
            this.grpAssignmentRules = new System.Windows.Forms.GroupBox();
            this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.lblNewRemoteSiteBehavior = new System.Windows.Forms.Label();
            this.cboAssignmentRules = new System.Windows.Forms.ComboBox();
            this.grpRemoteSite = new System.Windows.Forms.GroupBox();
            this.tableLayoutPanel2 = new System.Windows.Forms.TableLayoutPanel();
            this.lblRemoteSiteProfile = new System.Windows.Forms.Label();
            this.cboSiteProfileName = new System.Windows.Forms.ComboBox();
            this.cmdEdit = new System.Windows.Forms.Button();
            this.cmdRemove = new System.Windows.Forms.Button();
            this.lvwRemoteSites = new System.Windows.Forms.ListView();
            this.columnHeader1 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader2 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader3 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader4 = new System.Windows.Forms.ColumnHeader();
            this.grpAssignmentRules.SuspendLayout();
            this.tableLayoutPanel1.SuspendLayout();
            this.grpRemoteSite.SuspendLayout();
            this.tableLayoutPanel2.SuspendLayout();
            this.SuspendLayout();
            // 
            // columnProfile
            // 
            resources.ApplyResources(this.columnProfile, "columnProfile");
            // 
            // cmdHelp
            // 
            resources.ApplyResources(this.cmdHelp, "cmdHelp");
            this.cmdHelp.Name = "cmdHelp";
            this.cmdHelp.Click += new System.EventHandler(this.cmdHelp_Click);
            // 
            // cmdClose
            // 
            this.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            resources.ApplyResources(this.cmdClose, "cmdClose");
            this.cmdClose.Name = "cmdClose";
            this.cmdClose.Click += new System.EventHandler(this.cmdClose_Click);
            // 
            // columnSite
            // 
            resources.ApplyResources(this.columnSite, "columnSite");
            // 
            // grpAssignmentRules
            // 
            this.grpAssignmentRules.Controls.Add(this.tableLayoutPanel1);
            resources.ApplyResources(this.grpAssignmentRules, "grpAssignmentRules");
            this.grpAssignmentRules.Name = "grpAssignmentRules";
            this.grpAssignmentRules.TabStop = false;
            // 
            // tableLayoutPanel1
            // 
            resources.ApplyResources(this.tableLayoutPanel1, "tableLayoutPanel1");
            this.tableLayoutPanel1.Controls.Add(this.lblNewRemoteSiteBehavior, 0, 0);
            this.tableLayoutPanel1.Controls.Add(this.cboAssignmentRules, 1, 0);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            // 
            // lblNewRemoteSiteBehavior
            // 
            resources.ApplyResources(this.lblNewRemoteSiteBehavior, "lblNewRemoteSiteBehavior");
            this.lblNewRemoteSiteBehavior.Name = "lblNewRemoteSiteBehavior";
            // 
            // cboAssignmentRules
            // 
            this.cboAssignmentRules.AllowDrop = true;
            resources.ApplyResources(this.cboAssignmentRules, "cboAssignmentRules");
            this.cboAssignmentRules.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboAssignmentRules.Name = "cboAssignmentRules";
            this.cboAssignmentRules.SelectedIndexChanged += new System.EventHandler(this.cboAssignmentRules_SelectedIndexChanged);
            // 
            // grpRemoteSite
            // 
            this.grpRemoteSite.Controls.Add(this.tableLayoutPanel2);
            this.grpRemoteSite.Controls.Add(this.cmdEdit);
            this.grpRemoteSite.Controls.Add(this.cmdRemove);
            this.grpRemoteSite.Controls.Add(this.lvwRemoteSites);
            resources.ApplyResources(this.grpRemoteSite, "grpRemoteSite");
            this.grpRemoteSite.Name = "grpRemoteSite";
            this.grpRemoteSite.TabStop = false;
            // 
            // tableLayoutPanel2
            // 
            resources.ApplyResources(this.tableLayoutPanel2, "tableLayoutPanel2");
            this.tableLayoutPanel2.Controls.Add(this.lblRemoteSiteProfile, 0, 0);
            this.tableLayoutPanel2.Controls.Add(this.cboSiteProfileName, 1, 0);
            this.tableLayoutPanel2.Name = "tableLayoutPanel2";
            // 
            // lblRemoteSiteProfile
            // 
            resources.ApplyResources(this.lblRemoteSiteProfile, "lblRemoteSiteProfile");
            this.lblRemoteSiteProfile.Name = "lblRemoteSiteProfile";
            // 
            // cboSiteProfileName
            // 
            resources.ApplyResources(this.cboSiteProfileName, "cboSiteProfileName");
            this.cboSiteProfileName.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboSiteProfileName.Name = "cboSiteProfileName";
            this.cboSiteProfileName.Sorted = true;
            this.cboSiteProfileName.SelectedIndexChanged += new System.EventHandler(this.cboSiteProfileName_SelectedIndexChanged);
            this.cboSiteProfileName.SelectionChangeCommitted += new System.EventHandler(this.cboSiteProfileName_SelectionChangeCommitted);
            this.cboSiteProfileName.Leave += new System.EventHandler(this.cboSiteProfileName_Leave);
            // 
            // cmdEdit
            // 
            resources.ApplyResources(this.cmdEdit, "cmdEdit");
            this.cmdEdit.Name = "cmdEdit";
            this.cmdEdit.Click += new System.EventHandler(this.cmdEdit_Click);
            // 
            // cmdRemove
            // 
            resources.ApplyResources(this.cmdRemove, "cmdRemove");
            this.cmdRemove.Name = "cmdRemove";
            this.cmdRemove.Click += new System.EventHandler(this.cmdRemove_Click);
            // 
            // lvwRemoteSites
            // 
            resources.ApplyResources(this.lvwRemoteSites, "lvwRemoteSites");
            this.lvwRemoteSites.AccessibleRole = System.Windows.Forms.AccessibleRole.List;
            this.lvwRemoteSites.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeader1,
            this.columnHeader2,
            this.columnHeader3,
            this.columnHeader4});
            this.lvwRemoteSites.FullRowSelect = true;
            this.lvwRemoteSites.HideSelection = false;
            this.lvwRemoteSites.Name = "lvwRemoteSites";
            this.lvwRemoteSites.Sorting = System.Windows.Forms.SortOrder.Ascending;
            this.lvwRemoteSites.UseCompatibleStateImageBehavior = false;
            this.lvwRemoteSites.View = System.Windows.Forms.View.Details;
            this.lvwRemoteSites.SelectedIndexChanged += new System.EventHandler(this.lvwRemoteSites_SelectedIndexChanged);
            this.lvwRemoteSites.Enter += new System.EventHandler(this.lvwRemoteSites_Enter);
            // 
            // columnHeader1
            // 
            resources.ApplyResources(this.columnHeader1, "columnHeader1");
            // 
            // columnHeader2
            // 
            resources.ApplyResources(this.columnHeader2, "columnHeader2");
            // 
            // columnHeader3
            // 
            resources.ApplyResources(this.columnHeader3, "columnHeader3");
            // 
            // columnHeader4
            // 
            resources.ApplyResources(this.columnHeader4, "columnHeader4");
            // 
            // ACISSiteForm
            // 
            this.AcceptButton = this.cmdClose;
            resources.ApplyResources(this, "$this");
            this.CancelButton = this.cmdClose;
            this.Controls.Add(this.grpAssignmentRules);
            this.Controls.Add(this.grpRemoteSite);
            this.Controls.Add(this.cmdHelp);
            this.Controls.Add(this.cmdClose);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.KeyPreview = true;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "ACISSiteForm";
            this.ShowInTaskbar = false;
            this.Load += new System.EventHandler(this.ACISSiteForm_Load);
            this.HelpRequested += new System.Windows.Forms.HelpEventHandler(this.ACISSiteForm_HelpRequested);
            this.grpAssignmentRules.ResumeLayout(false);
            this.tableLayoutPanel1.ResumeLayout(false);
            this.tableLayoutPanel1.PerformLayout();
            this.grpRemoteSite.ResumeLayout(false);
            this.tableLayoutPanel2.ResumeLayout(false);
            this.tableLayoutPanel2.PerformLayout();
            this.ResumeLayout(false);

        }

        /// <summary>
        /// Stores the given site objects in m_colSites under their GUIDs, then reselects their rows
        /// and writes each row's profile column from the stored object. For example, after sites A
        /// and B get profile P, both rows show P and are the only ones selected.
        /// </summary>
        private void RefreshListViewOfSites( ArrayList colAssignedSites )
        {
            // Update collection of AcisRemoteSiteInfos
            foreach ( AcisRemoteSiteInfo oUpdatedSiteInfo in colAssignedSites )
            {
                // The inner loop only checks that the GUID is still known to the manager; the
                // object written is the one passed in, so the row shows whatever ProfileName that
                // object carries.
                foreach ( AcisRemoteSiteInfo oSiteInfo in m_oProfileManager.GetSites() )
                {
                    if ( oUpdatedSiteInfo.SiteGUID == oSiteInfo.SiteGUID )
                    {
                        m_colSites[oSiteInfo.SiteGUID] = oUpdatedSiteInfo;
                    }
                }
            }
            // Clearing and then reselecting raises lvwRemoteSites_SelectedIndexChanged, so the
            // combo and buttons are worked out again for the final selection.
            this.lvwRemoteSites.SelectedItems.Clear();

            foreach ( AcisRemoteSiteInfo oSiteInfo in colAssignedSites )
            {
                foreach ( ListViewItem item in lvwRemoteSites.Items )
                {
                    if ( (string)item.Tag == oSiteInfo.SiteGUID )
                    {
                        // SubItems[1] is the profile column; the order set in Init is name,
                        // profile, last download, licenses.
                        item.SubItems[1].Text = ((AcisRemoteSiteInfo)m_colSites[item.Tag]).ProfileName;
                        item.Selected = true;
                    }
                }
            }
        }

        // GetSitesByName
        // Given an ArrayList of AcisRemoteSiteInfo, return the quoted site names.
        private string[] GetSitesByName( ArrayList oSites )
        {
            // Each name is wrapped in double quotes; sites Alpha and Beta give "Alpha" and "Beta"
            // with the quotes included, ready for the confirmation text.
            ArrayList colSiteNames = new ArrayList();
            foreach ( AcisRemoteSiteInfo oSite in oSites )
            {
                colSiteNames.Add( "\"" + oSite.SiteName + "\"" );
            }
            return (string[])colSiteNames.ToArray( typeof( string ) );
        }

        /// <summary>
        /// Returns one entry per site, in enumeration order and with duplicates kept; an empty
        /// collection gives null rather than an empty array.
        /// </summary>
        private string[] GetProfileNames( ICollection colSites )
        {
            if ( colSites.Count > 0 )
            {
                System.Collections.ArrayList oProfileNames = new System.Collections.ArrayList();
                foreach ( AcisRemoteSiteInfo si in colSites )
                {
                    oProfileNames.Add( si.ProfileName );
                }
                return (string [])oProfileNames.ToArray( typeof( string ) );
            }
            else
            {
                return null;
            }
        }

        /// <summary>
        /// Rebuilds the profile combo and m_colProfiles from the manager, with the blank entry
        /// first. It then selects strSelectedProfile if present and falls back to index 0, so a
        /// null or unknown name leaves the blank entry selected.
        /// </summary>
        private void RefreshProfileList( string strSelectedProfile )
        {
            cboSiteProfileName.Items.Clear();
            m_colProfiles.Clear();
            cboSiteProfileName.Items.Add( "" );
            ICollection colProfiles = m_oProfileManager.GetProfiles();
            if ( colProfiles.Count > 0 )
            {
                string strProfileName;
                foreach ( AcisSiteProfile oProfile in colProfiles )
            {
                // The system profile PROFILE_REMOTE_PROCESS_ALL_DOCS is never offered in the
                // combo.
                if ( oProfile.SystemProfile != ProfileEnum.PROFILE_REMOTE_PROCESS_ALL_DOCS )
                {
                    strProfileName = oProfile.Name;
                    cboSiteProfileName.Items.Add( strProfileName );
                    m_colProfiles.Add( strProfileName );
                }
            }
            }
            cboSiteProfileName.Sorted = true;
            // Items are all strings, so == compares by value; the first match wins and ends the
            // method.
            foreach ( string item in cboSiteProfileName.Items )
            {
                if ( item == strSelectedProfile )
                {
                    cboSiteProfileName.SelectedItem = item;
                    return;
                }
            }
            cboSiteProfileName.SelectedIndex = 0;
        }

        /// <summary>
        /// The Hashtable indexer returns null for an unknown GUID instead of throwing.
        /// </summary>
        private AcisRemoteSiteInfo GetSiteFromCollection( object oSiteGUID )
        {
            return (AcisRemoteSiteInfo)m_colSites[oSiteGUID];
        }

        /// <summary>
        /// Rebuilds the site rows, the site map, the profile combo and the option combo from the
        /// manager, then selects the first row.
        /// </summary>
        private void Init()
        {
            ArrayList colRemoteSites = new ArrayList();
            lvwRemoteSites.Items.Clear();
            m_colSites.Clear();
            foreach ( AcisRemoteSiteInfo oSiteInfo in m_oProfileManager.GetSites() )
            {
                // Only sites with licenses assigned show a last download time (converted to local
                // time) and the "true" license text; others show a blank time and the "false"
                // text.
                string strDatetime = "";
                string strHasLicenses = m_oResource.GetString( "HasLicenseFalse" );
                if ( oSiteInfo.HasLicensesAssigned )
                {
                    strDatetime = oSiteInfo.LastDownloadStart.ToLocalTime().ToString();
                    strHasLicenses = m_oResource.GetString( "HasLicenseTrue" );
                }

                // The first subitem carries an explicit font and colors; the index -1 means the
                // row gets no image.
                ListViewItem itemRemoteSite = new ListViewItem(
                    new ListViewItem.ListViewSubItem[] 
                    {
                        new ListViewItem.ListViewSubItem( null, oSiteInfo.SiteName,
                        System.Drawing.SystemColors.WindowText, System.Drawing.SystemColors.Window, 
                        new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)))),
                        new ListViewItem.ListViewSubItem( null, oSiteInfo.ProfileName ),
                        new ListViewItem.ListViewSubItem( null, strDatetime ),
                        new ListViewItem.ListViewSubItem( null, strHasLicenses )
                    }, 
                    -1);

                // The GUID in Tag is the only link from a row back to its entry in m_colSites.
                itemRemoteSite.Tag = oSiteInfo.SiteGUID;
                colRemoteSites.Add( itemRemoteSite );
                // Hashtable.Add throws ArgumentException if GetSites yields the same GUID twice.
                m_colSites.Add( itemRemoteSite.Tag, oSiteInfo );
            }
            // The rows are added in a single AddRange call; the list view then sorts them in
            // ascending order.
            if ( colRemoteSites.Count > 0 )
            {
                ListViewItem[] arrItems = new ListViewItem[colRemoteSites.Count];
                colRemoteSites.CopyTo( arrItems );
                lvwRemoteSites.Items.AddRange( arrItems );
            }

            // The blank entry added next becomes index 0 once Sorted is applied.
            cboSiteProfileName.Items.Clear();
            // Populate list of remote site profiles
            cboSiteProfileName.Items.Add( "" );
            {
                ICollection colProfiles = m_oProfileManager.GetProfiles();
                if ( colProfiles.Count > 0 )
                {
                    string strProfileName;
                    foreach ( AcisSiteProfile oProfile in colProfiles )
                    {
                        if ( oProfile.SystemProfile != ProfileEnum.PROFILE_REMOTE_PROCESS_ALL_DOCS )
                        {
                            strProfileName = oProfile.Name;
                            cboSiteProfileName.Items.Add( strProfileName );
                            m_colProfiles.Add( strProfileName );
                        }
                    }
                }
            }
            // Setting Sorted after the items are in sorts them, which places the blank entry
            // first.
            cboSiteProfileName.Sorted = true;

            // The four texts are added in a fixed order because the manager's option value is used
            // directly as the index; SaveOption casts the index back, so this order has to match
            // AcisOption.
            cboAssignmentRules.Items.Clear();
            cboAssignmentRules.Items.Add( m_oResource.GetString( "IDS_2001" ) );
            cboAssignmentRules.Items.Add( m_oResource.GetString( "IDS_2002" ) );
            cboAssignmentRules.Items.Add( m_oResource.GetString( "IDS_2003" ) );
            cboAssignmentRules.Items.Add( m_oResource.GetString( "IDS_2004" ) );
            // This raises SelectedIndexChanged, but its handler saves only when the combo has
            // focus, so loading never writes the option back.
            cboAssignmentRules.SelectedIndex = (int)m_oProfileManager.GetOption();

            // Selecting row 0, the first in sort order, raises the selection handler, which shows
            // that site's profile in the combo.
            if ( colRemoteSites.Count > 0 )
            {
                lvwRemoteSites.Focus();
                ListViewItem item = this.lvwRemoteSites.Items[0];
                item.Selected = true;
            }

            // With both indexes equal, a later Leave of the combo does not treat the loaded value
            // as an uncommitted change.
            m_nOldSiteProfileIndex = cboSiteProfileName.SelectedIndex;
            m_nNewSiteProfileIndex = cboSiteProfileName.SelectedIndex;
        }

        /// <summary>
        /// Replaces the manager used by all later calls; the lists on screen reflect it only after
        /// Init runs again.
        /// </summary>
        public void SetProfileManager( ref IAcisProfileManager oProfileManager )
        {
            m_oProfileManager = oProfileManager;
        }

        private void ACISSiteForm_Load(object sender, System.EventArgs e)
        {
            Init();
        }

        private void cmdClose_Click(object sender, System.EventArgs e)
        {
            Close();        
        }

        /// <summary>
        /// Gathers the selected sites and opens ACISProfileForm on the profile shown in the combo.
        /// If the dialog ends on a different profile, that profile goes through the license check
        /// and is then assigned to those sites. Afterwards the whole form is rebuilt and the same
        /// rows are reselected.
        /// </summary>
        private void cmdEdit_Click(object sender, EventArgs e)
        {
            try
            {
                ArrayList arrSites = new ArrayList();
                foreach ( ListViewItem item in this.lvwRemoteSites.SelectedItems )
                {
                    AcisRemoteSiteInfo oSite = GetSiteFromCollection( item.Tag.ToString() );
                    arrSites.Add( oSite );
                }

                // Launch the profile form
                string strCurrentProfileName = (string)this.cboSiteProfileName.SelectedItem;

                // The Edit button is enabled only when all selected rows share one profile that
                // appears in the combo, so the dialog opens on that common profile.
                using ( ACISProfileForm oProfileForm = new ACISProfileForm( m_oProfileManager, strCurrentProfileName ) )
                {
                    oProfileForm.ShowDialog( this );

                    if ( oProfileForm.ChangeNotified )
                    {
                        NeedToNotifyServices = true;
                    }

                    {
                        // check license
                        string strNewProfileName = oProfileForm.GetCurrentProfile();
                        // Only a change of current profile leads to a reassignment; edits inside
                        // the dialog just set the flag through ChangeNotified.
                        if ( strNewProfileName != strCurrentProfileName )
                        {
                            NeedToNotifyServices = true;

                            IAcisSiteProfile oProfile = m_oProfileManager.GetProfileByName( strNewProfileName );
                            int nLicIdx = m_oProfileManager.CheckForSufficientLicensing( arrSites, oProfile );
                            // CheckForSufficientLicensing returns -1 when the licensing is
                            // sufficient; any other value is an index that GetSystemLicenseName
                            // turns into the name shown in the warning.
                            if ( nLicIdx > -1 )
                            {
                                string sMsg = string.Format( m_oResource.GetString( "IDS_3001" ), oProfile.Name, m_oProfileManager.GetSystemLicenseName( nLicIdx ) );

                                // Yes assigns the system PROFILE_NODOCS profile instead; No leaves
                                // the sites' assignments unchanged.
                                if ( MessageBox.Show( this, sMsg, Galtarix.RENLETEC.Error.DorvolinResourceManager.ReplaceProductTokens( "{ProductName} Administration" ), System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxIcon.Warning ) == DialogResult.Yes )
                                {
                                    oProfile = m_oProfileManager.GetSystemProfile( ProfileEnum.PROFILE_NODOCS );
                                    m_oProfileManager.AssignProfileToSites( oProfile, arrSites );
                                    this.RefreshProfileList( oProfile.Name );
                                }
                            }
                            else
                            {
                                m_oProfileManager.AssignProfileToSites( oProfile, arrSites );
                                this.RefreshProfileList( strNewProfileName );
                            }
                        }

                        // Init replaces m_colSites with fresh objects from the manager;
                        // RefreshListViewOfSites then puts the objects captured before the dialog
                        // back for the edited sites and reselects them.
                        this.Init();
                        RefreshListViewOfSites( arrSites );
                        this.lvwRemoteSites.Focus();
                    }
                }
            }
            catch ( Exception exc )
            {
                // Any failure during the edit is reported through HandleException and the form is
                // closed.
                ACISGuiUtility.HandleException( this, this.Name + ".Edit", 5100, exc, false, m_oResource );
                Close();
            }
        }

        /// <summary>
        /// Resets the combo to blank and disables Edit, Remove and the combo, then enables Remove
        /// and the combo if any row is selected. Edit is enabled only when every selected row shows
        /// the same profile and that name is in the combo. For example, profiles "A" and "A" select
        /// A and enable Edit, while "A" and "B" leave the combo blank and Edit disabled.
        /// </summary>
        private void lvwRemoteSites_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            // Populate the dropdown list box and select correct profile
            this.cmdEdit.Enabled = false;
            this.cmdRemove.Enabled = false;
            this.cboSiteProfileName.Enabled = false;
            // This raises SelectedIndexChanged, which moves m_nNewSiteProfileIndex; both indexes
            // are set equal again at the end.
            cboSiteProfileName.SelectedIndex = 0;
            if ( this.lvwRemoteSites.SelectedIndices.Count > 0 )
            {
                this.cmdRemove.Enabled = true;
                this.cboSiteProfileName.Enabled = true;

                string strProfileName = "";
                bool bSameProfile = true;
                int nIndex = 0;
                foreach ( ListViewItem item in this.lvwRemoteSites.SelectedItems )
                {
                    nIndex++;
                    if ( nIndex == 1 )
                    {
                        strProfileName = item.SubItems[1].Text;
                    }
                    else
                    {
                        if ( strProfileName != item.SubItems[1].Text )
                        {
                            bSameProfile = false;
                            break;
                        }
                    }
                }
                // A site whose profile is hidden from the combo, such as the process-all-docs
                // system profile, finds no match, so the combo stays blank and Edit stays
                // disabled.
                if ( bSameProfile )
                {
                    foreach ( string item in cboSiteProfileName.Items )
                    {
                        if ( item == strProfileName )
                        {
                            cboSiteProfileName.SelectedItem = item;
                            this.cmdEdit.Enabled = true;
                            break;
                        }
                    }
                }
            }
            // Choices made by the code here are not meant to be committed later by the Leave
            // handler, so both indexes are synced.
            m_nOldSiteProfileIndex = cboSiteProfileName.SelectedIndex;
            m_nNewSiteProfileIndex = cboSiteProfileName.SelectedIndex;
        }

        /// <summary>
        /// Sites that some profile's batch routings still point to are refused with an error
        /// listing those profiles, and nothing is removed. Otherwise the user confirms, and the
        /// sites are removed while the form is disabled and shows a wait cursor.
        /// </summary>
        private void cmdRemove_Click(object sender, System.EventArgs e)
        {
            ArrayList oRemoveSites = GetRemoveSites();

            // Check to see if the site is used by any profile with a batchrouting
            string sUsedByProfiles = UsedByProfiles( oRemoveSites );
            // A non-empty message means at least one selected site is still referenced.
            if ( sUsedByProfiles.Length > 0 )
            {
                MessageBox.Show( this, sUsedByProfiles, Galtarix.RENLETEC.Error.DorvolinResourceManager.ReplaceProductTokens( "{ProductName} Administration" ), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error );
            }
            else
            {
                if ( WantToRemoveSites( oRemoveSites ) )
                {
                    this.Enabled = false;
                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
                    {
                        RemoveSelectedSites( oRemoveSites );
                    }

                    this.Enabled = true;
                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.AppStarting;

                    // The flag is set once the removal loop has finished.
                    NeedToNotifyServices = true;
                }
            }
        }

        /// <summary>
        /// Checks the array of Remote Sites to see if they are used in any Profile.BatchRoutings
        /// </summary>
        /// <returns>
        /// Error string used when a site is not removable.
        /// </returns>
        private string UsedByProfiles( ArrayList oSelectedSites )
        {
            // Collects each distinct profile name, across all selected sites, that has batch
            // routings to any of them. For example, site S1 used by P1 and P2 and site S2 used by
            // P2 give "P1,P2", formatted into IDS_2005; an empty string means the sites can be
            // removed.
            ArrayList colUniqueProfileNames = new ArrayList();
            string sResult = "";
            foreach ( AcisRemoteSiteInfo oSite in oSelectedSites )
            {
                foreach ( string sProfileName in m_oProfileManager.GetProfilesWithBatchRoutingsToSite( oSite.SiteGUID ) )
                {
                    if ( !colUniqueProfileNames.Contains( sProfileName ) )
                    {
                        colUniqueProfileNames.Add( sProfileName );
                        sResult = sResult + sProfileName + ",";
                    }
                }
            }

            if ( sResult.Length > 0 )
            {
                // Each name is added with a trailing comma, so exactly one comma is trimmed here.
                if ( sResult.EndsWith( "," ) )
                {
                    sResult = sResult.Remove( sResult.Length - 1, 1 );
                }
                return string.Format( m_oResource.GetString( "IDS_2005" ), sResult );
            }
            return string.Empty;
        }

        /// <summary>
        /// Asks the User to confirm the removal of the selected sites.
        /// </summary>
        /// <param name="oRemoveSites">An ArrayList of the selected remote sites to remove.</param>
        /// <returns>
        /// true: if the user wants to delete the sites
        /// false: otherwise
        /// </returns>
        private bool WantToRemoveSites( ArrayList oRemoveSites )
        {
            bool retValue = false;

            // confirm to remove
            string strSiteNames = string.Join( ", ", GetSitesByName( oRemoveSites ) ) + ".";
            // Sites Alpha and Beta give "Alpha", "Beta". (each name quoted, with a full stop at
            // the end), which is placed into IDS_3002.
            string strMessage = string.Format( m_oResource.GetString( "IDS_3002" ), strSiteNames );
            if ( MessageBox.Show( this, strMessage, Galtarix.RENLETEC.Error.DorvolinResourceManager.ReplaceProductTokens( "{ProductName} Administration" ), System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question ) == DialogResult.Yes )
            {
                retValue = true;
            }

            return retValue;
        }

        /// <summary>
        /// Loop thru the selected list of remote sites to be removed.
        /// </summary>
        private void RemoveSelectedSites( ArrayList oRemoveSites )
        {
            // Each site is handled in its own try block. The manager removal runs first, so if it
            // throws, the row and map entry for that site stay in place.
            foreach ( AcisRemoteSiteInfo oSite in oRemoveSites )
            {
                try
                {
                    m_oProfileManager.RemoveSite( oSite.SiteGUID );
                    foreach ( ListViewItem item in lvwRemoteSites.Items )
                    {
                        // Tag and SiteGUID are both strings, so Equals compares them by value.
                        if ( item.Tag.Equals( oSite.SiteGUID ) )
                        {
                            lvwRemoteSites.Items.Remove( item );
                            m_colSites.Remove( item.Tag );
                        }
                    }
                }
                catch ( Exception exc )
                {
                    // The failure is reported and the form is asked to close.
                    ACISGuiUtility.HandleException( this, this.Name + ".Remove", 5100, exc, false, m_oResource );
                    Close();
                }
            }
        }

        /// <summary>
        /// Assemble an ArrayList of remote sites to be removed. 
        /// The Remote Sites are represented by an AcisRemoteSiteInfo object.
        /// </summary>
        /// <returns>
        /// An ArrayList of remote sites to be removed.
        /// </returns>
        private ArrayList GetRemoveSites()
        {
            ArrayList oRemoveSites = new ArrayList();
            foreach ( ListViewItem item in this.lvwRemoteSites.SelectedItems )
            {
                // A row whose GUID is missing from m_colSites would add a null entry here.
                AcisRemoteSiteInfo oSite = this.GetSiteFromCollection( item.Tag );
                oRemoveSites.Add( oSite );
            }
            return oRemoveSites;
        }

        private void cboSiteProfileName_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            // The committed index is left alone here, so a gap between the two shows an
            // uncommitted change for the Leave handler.
            m_nNewSiteProfileIndex = cboSiteProfileName.SelectedIndex;
        }

        /// <summary>
        /// Syncs both indexes, then, when the combo has focus and a real profile (not the blank
        /// entry) is chosen, checks licensing and assigns it to the selected sites. Choosing the
        /// blank entry never assigns anything; it reruns the selection handler, which puts back the
        /// selected sites' current profile.
        /// </summary>
        private void cboSiteProfileName_SelectionChangeCommitted(object sender, System.EventArgs e)
        {
            m_nOldSiteProfileIndex = cboSiteProfileName.SelectedIndex;
            m_nNewSiteProfileIndex = cboSiteProfileName.SelectedIndex;

            if ( cboSiteProfileName.Focused && cboSiteProfileName.SelectedIndex != 0 )
            {
                try
                {
                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
                    ArrayList arrSites = new ArrayList();
                    foreach ( ListViewItem item in this.lvwRemoteSites.SelectedItems )
                    {
                        AcisRemoteSiteInfo oSite = GetSiteFromCollection( item.Tag.ToString() );
                        arrSites.Add( oSite );
                    }

                    // The license table is reloaded from the server next, so the check below uses
                    // current counts.
                    IAcisSiteProfile oProfile = m_oProfileManager.GetProfileByName( (string)this.cboSiteProfileName.SelectedItem );

                    // refresh license table before checking is done
                    m_oProfileManager.LoadLicenseFromServer();
                    // -1 means sufficient licensing, and the chosen profile is assigned directly.
                    int nLicIdx = m_oProfileManager.CheckForSufficientLicensing( arrSites, oProfile );
                    if ( nLicIdx == -1 )
                    {
                        m_oProfileManager.AssignProfileToSites( oProfile, arrSites );
                        NeedToNotifyServices = true;
                    }
                    else
                    {
                        string sMsg = string.Format( m_oResource.GetString( "IDS_3001" ), oProfile.Name, m_oProfileManager.GetSystemLicenseName( nLicIdx ) );
                        // On Yes the sites get PROFILE_NODOCS, and the combo is moved to that
                        // profile's entry if it is listed; on No nothing is assigned.
                        if ( MessageBox.Show( this, sMsg, Galtarix.RENLETEC.Error.DorvolinResourceManager.ReplaceProductTokens( "{ProductName} Administration" ), System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxIcon.Warning ) == DialogResult.Yes )
                        {
                            oProfile = m_oProfileManager.GetSystemProfile( ProfileEnum.PROFILE_NODOCS );
                            m_oProfileManager.AssignProfileToSites( oProfile, arrSites );
                            foreach ( string item in cboSiteProfileName.Items )
                            {
                                if ( item == oProfile.Name )
                                {
                                    // Yes, select the profile with the 'NO DOCS'.
                                    cboSiteProfileName.SelectedItem = item;
                                    break;
                                }
                            }
                            NeedToNotifyServices = true;
                        }
                    }
                    // Reselecting the rows reruns the selection handler, which sets the combo to
                    // the profile the sites now show.
                    RefreshListViewOfSites( arrSites );
                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.AppStarting;
                }
                catch ( Exception exc )
                {
                    ACISGuiUtility.HandleException( this, this.Name + ".cboSiteProfileName_SelectionChangeCommitted", 5100, exc, false, m_oResource );
                    Close();
                }
            }
            else
            {
                if ( cboSiteProfileName.SelectedIndex == 0 )
                {
                    lvwRemoteSites_SelectedIndexChanged( sender, e );
                }
            }

            // Focus is returned to the combo once any message box has closed.
            cboSiteProfileName.Focus();
        }

        private void cboSiteProfileName_Leave(object sender, System.EventArgs e)
        {
            // A mismatch means the index changed without SelectionChangeCommitted, so the change
            // is committed when focus leaves.
            if ( m_nOldSiteProfileIndex != m_nNewSiteProfileIndex )
            {
                cboSiteProfileName_SelectionChangeCommitted( sender, e );
            }
        }

        private void cboAssignmentRules_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            // Only a change made while the combo has focus is saved, which skips the SelectedIndex
            // set by Init.
            if ( this.cboAssignmentRules.Focused )
            {
                Cursor.Current = Cursors.WaitCursor;
                try
                {
                    // The selected index is cast directly to AcisOption, which relies on the item
                    // order set in Init.
                    m_oProfileManager.SaveOption( (Galtarix.ACIS.ACISConfiguration.AcisOption)this.cboAssignmentRules.SelectedIndex );
                }
                catch ( Exception exc )
                {
                    ACISGuiUtility.HandleException( this, this.Name + ".Load", 5100, exc, false, m_oResource );
                    Close();
                }

                Cursor.Current = Cursors.AppStarting;
                // The flag is set after the save attempt, including after a failure has been
                // reported.
                NeedToNotifyServices = true;
            }
        }

        private void ACISSiteForm_HelpRequested(object sender, System.Windows.Forms.HelpEventArgs hlpevent)
        {
            ACISGuiUtility.ShowHelp( m_lHelpID );
            // Marking the event handled stops it from going on to other handlers.
            hlpevent.Handled = true;
        }

        private void cmdHelp_Click(object sender, System.EventArgs e)
        {
            ACISGuiUtility.ShowHelp( m_lHelpID );
        }

        /// <summary>
        /// Private access to the change flag, used by every handler that changes sites, profiles or
        /// the option.
        /// </summary>
        private bool NeedToNotifyServices
        {
            get { return m_bNeedToNotifyServices; }
            set { m_bNeedToNotifyServices = value; }
        }

        /// <summary>
        /// Read-only view of the flag, for the code that showed this form to check whether a change
        /// happened.
        /// </summary>
        public bool ChangeNotified
        {
            get { return NeedToNotifyServices; }
        }

        private void lvwRemoteSites_Enter(object sender, EventArgs e)
        {
            ACISGuiUtility.ListViewEnter( lvwRemoteSites );
        }
    }
}
