using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using NTFSSecurityManagementSuiteCommon;
using Pelvera.Windows.Application.UI;
using VB6 = Microsoft.VisualBasic.Compatibility.VB6.Support;

namespace NTFSSECURITYMANAGEMENTSUITE
{
    public partial class frmGrantPermissionWizard : Form
    {
        internal virtual Button btnIncludeDescendantsInfo
        {
            get
            {
                return _btnIncludeDescendantsInfo;
            }

            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                EventHandler value2 = btnIncludeDescendantsInfo_Click;
                if (_btnIncludeDescendantsInfo != null)
                {
                    _btnIncludeDescendantsInfo.Click -= value2;
                }

                _btnIncludeDescendantsInfo = value;
                if (_btnIncludeDescendantsInfo != null)
                {
                    _btnIncludeDescendantsInfo.Click += value2;
                }
            }
        }

        internal virtual CheckBox ChkIncludeDescendants
        {
            get
            {
                return _ChkIncludeDescendants;
            }

            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                EventHandler value2 = ChkIncludeDescendants_CheckedChanged;
                if (_ChkIncludeDescendants != null)
                {
                    _ChkIncludeDescendants.CheckedChanged -= value2;
                }

                _ChkIncludeDescendants = value;
                if (_ChkIncludeDescendants != null)
                {
                    _ChkIncludeDescendants.CheckedChanged += value2;
                }
            }
        }

        private ProcessStatusUpdater objStatusUpdater
        {
            get
            {
                return _objStatusUpdater;
            }

            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                ProcessStatusDialog.ProcessStartEventHandler value2 = objStatusUpdater_ProcessStart;
                ProcessStatusDialog.ProcessCancelEventHandler value3 = objStatusUpdater_ProcessCancel;
                if (_objStatusUpdater is not null)
                {
                    _objStatusUpdater.ProcessStart -= value2;
                    _objStatusUpdater.ProcessCancel -= value3;
                }

                _objStatusUpdater = value;
                if (_objStatusUpdater is not null)
                {
                    _objStatusUpdater.ProcessStart += value2;
                    _objStatusUpdater.ProcessCancel += value3;
                }
            }
        }

        private frmProcessingDialog mobjProcessingDialog
        {
            get
            {
                return _mobjProcessingDialog;
            }

            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _mobjProcessingDialog = value;
            }
        }

        public int DCOption
        {
            get
            {
                return _DCOption;
            }

            set
            {
                _DCOption = value;
            }
        }

        public string Modifysharename
        {
            get
            {
                return _Modifysharename;
            }

            set
            {
                _Modifysharename = value;
            }
        }

        public bool IsLoadfromModify
        {
            get
            {
                return _IsLoadfromModify;
            }

            set
            {
                _IsLoadfromModify = value;
            }
        }

        public Dictionary<string, string> SelectedDC
        {
            get
            {
                return _SelectedDC;
            }

            set
            {
                _SelectedDC = value;
            }
        }

        public Dictionary<string, string> SelectedWk
        {
            get
            {
                return _SelectedWk;
            }

            set
            {
                _SelectedWk = value;
            }
        }

        public Dictionary<int, string> SelectedServerUserEnumMode
        {
            get
            {
                return _SelectedServerUserEnumMode;
            }

            set
            {
                _SelectedServerUserEnumMode = value;
            }
        }

        public Dictionary<int, string> SelectedUserEnumMode
        {
            get
            {
                return _SelectedUserEnumMode;
            }

            set
            {
                _SelectedUserEnumMode = value;
            }
        }

        public bool IsUser
        {
            get
            {
                return _IsUser;
            }

            set
            {
                _IsUser = value;
            }
        }

        public bool IsLocalGroup
        {
            get
            {
                return _IsLocalGroup;
            }

            set
            {
                _IsLocalGroup = value;
            }
        }

        public bool IsGlobalGroup
        {
            get
            {
                return _IsGlobalGroup;
            }

            set
            {
                _IsGlobalGroup = value;
            }
        }

        public List<string> ApplyPermissionList
        {
            get
            {
                return _ApplyPermissionList;
            }

            set
            {
                _ApplyPermissionList = value;
            }
        }

        public List<string> BasicPermissions
        {
            get
            {
                return _BasicPermissions;
            }

            set
            {
                _BasicPermissions = value;
            }
        }

        public List<string> CommonPermissions
        {
            get
            {
                return _CommonPermissions;
            }

            set
            {
                _CommonPermissions = value;
            }
        }

        public List<string> AdvancedPermissions
        {
            get
            {
                return _AdvancedPermissions;
            }

            set
            {
                _AdvancedPermissions = value;
            }
        }

        public string SearchReportName
        {
            get
            {
                return _SearchReportName;
            }

            set
            {
                _SearchReportName = value;
            }
        }

        public bool IsSearchLoaded
        {
            get
            {
                return _IsSearchLoaded;
            }

            set
            {
                _IsSearchLoaded = value;
            }
        }

        public string TempReportName
        {
            get
            {
                return _TempReportName;
            }

            set
            {
                _TempReportName = value;
            }
        }

        public PermissionManagerinfo ManagerSelectionInfoObject
        {
            set
            {
                _permissionInfo = value;
            }
        }

        // variable to disable message box when task is to be loaded
        public bool IsInputFromActionPane
        {
            get
            {
                bool IsInputFromActionPaneRet = default;
                IsInputFromActionPaneRet = _IsInputFromActionPane;
                return IsInputFromActionPaneRet;
            }

            set
            {
                _IsInputFromActionPane = value;
            }
        }

        public object IsInputFromProgram
        {
            get
            {
                return _IsInputFromProgram;
            }

            set
            {
                _IsInputFromProgram = Conversions.ToBoolean(value);
            }
        }

        public string Statusbarmsg
        {
            get
            {
                return _Statusbarmsg;
            }

            set
            {
                _Statusbarmsg = value;
            }
        }

        private void frmAuditWizard_FormClosed(object sender, FormClosedEventArgs e)
        {
            mGlobal.IsInputAlreadyGiven = false;
        }

        private void frmAuditWizard_FormClosing(object sender, FormClosingEventArgs e)
        {
            if (_permissionInfo.IsDialogCancelled)
            {
                DialogResult iResponse = MessageBox.Show("Are you sure you want to close the Grant Permissions wizard?", mVariables.GStr_MsgCap, MessageBoxButtons.YesNo, MessageBoxIcon.Question);
                if (iResponse == DialogResult.No)
                {
                    e.Cancel = true;
                    _permissionInfo.IsDialogCancelled = true;
                    DialogResult = DialogResult.Cancel;
                }
            }
        }

        private void frmPowerSearch_Load(object eventSender, EventArgs eventArgs)
        {
            bool IsValidreport = default;
            string tempcochildcoll = string.Empty;
            try
            {
                cmdAddFolder.Enabled = false;
                this.lblApplyTo.Text = "This folder, subfolders and files";
                this.chkApplyToAllDescendants.Checked = false;
                // Check the database
                if (ADConnectionManager.BackEndDatabase == ADConnectionManager.enumBackEndDatabase.MicrosoftAccess)
                {
                    // Enumerator table -for connections
                    mDataAccess.GObj_DataHandler.CheckDb("Enumerator");
                    // Check if ViewReport table exists
                    mDataAccess.GObj_DataHandler.CheckDb("ViewReport");
                }
                else if (ADConnectionManager.BackEndDatabase == ADConnectionManager.enumBackEndDatabase.SQLServer)
                {
                    mDataAccess.GObj_DataHandler.CheckSQLDBTables("Enumerator");
                    // Check if ViewReport table exists
                    mDataAccess.GObj_DataHandler.CheckSQLDBTables("ViewReport");
                }

                //assign reportkey
                _permissionInfo.ReportKey = REPORT_ID;
                if (ADConnectionManager.BackEndDatabase == ADConnectionManager.enumBackEndDatabase.MicrosoftAccess)
                {
                    mDataAccess.GObj_DataHandler.CheckDb("Permission Manager");
                }
                else if (ADConnectionManager.BackEndDatabase == ADConnectionManager.enumBackEndDatabase.SQLServer)
                {
                    mDataAccess.GObj_DataHandler.CheckSQLDBTables("Permission Manager");
                }

                // Clear the Listview items
                ListView folderList = lvwFolders;
                ClearListview(ref folderList);
                lvwFolders = folderList;
                // Load Account listview
                InitAccountListView();
                LoadDefaultChkBox();

                // load saved account profiles
                ComboBox accountProfiles = cboAccountProfiles;
                mGlobal.LoadSavedAccountProfiles(ref accountProfiles);
                cboAccountProfiles = accountProfiles;
                this.Text = "Grant Permissions Wizard";

                GetFolderPermBuiltinReportLevelOptions(Conversions.ToString(Interaction.IIf(ADConnectionManager.BackEndDatabase == ADConnectionManager.enumBackEndDatabase.MicrosoftAccess, mDataAccess.GObj_DataHandler.DbName("Power Search"), mDataAccess.GObj_DataHandler.SingleSQLDbName("Power Search"))), tempcochildcoll, ref IsValidreport, mDataAccess.GObj_DataHandler.GetTableResName("Power Search"), "");
                this.TempReportName = VB6.Format(DateAndTime.Today, "yyyy-mm-dd") + " " + Strings.Replace(Conversions.ToString(DateAndTime.TimeOfDay), ":", ".");
                // assign navigation button caption
                cmdOK.Text = "&Back";
                cmdCancel.Text = "&Next";
                // Disable the navigation buttons
                cmdOK.Enabled = false;
                cmdCancel.Enabled = false;

                // if called from modify from shared folder report
                if (IsLoadfromModify)
                {
                    lvwFolders.Items.Add(Modifysharename);
                    lvwFolders.Items[0].Checked = true;
                    cmdCancel.Enabled = true;
                    cmdAddFolder.Enabled = false;
                    cmdAddFrom.Enabled = false;
                    cmdRemoveFolder.Enabled = false;
                    cmdRemoveAllFolders.Enabled = false;
                    txtFolderPath.Enabled = false;
                    cmdImportFolderUNCPathFromFile.Enabled = false;
                }

                // Initialize the step and value
                this._finalStep = 6;
                // Start with first step
                this._currentStep = 1;
                // Initialize the banner title and navigation button title
                LoadBannerTitle();
                // Activate the first panel
                pnlFolders.BringToFront();
                pnlFolders.Visible = true;
                pnlAccountsSelection.Visible = false;

                pnlPermissions.Visible = false;
                pnlRules.Visible = false;
                pnlSaveTemplate.Visible = false;
                pnlSummary.Visible = false;

                if (!IsSearchLoaded)
                {
                    LoadDefaultAccessChkBox();
                }

                if (IsSearchLoaded)
                {
                    LoadExistingSearch(SearchReportName);
                }

                if (!IsLoadfromModify)
                {
                    cmdRemoveFolder.Enabled = lvwFolders.Items.Count > 0;
                }


            }
            catch (Exception excep)
            {
                ProjectData.SetProjectError(excep);
                var ex = excep;
                mGlob.WriteToLog(Information.Err().Number, Information.Err().Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "frmPowerSearch_Load");
                ProjectData.ClearProjectError();
            }
        }

        private void LoadBannerTitle()
        {
            short nReportId = 0;
            if (_currentStep > 0)
            {
                string withBlock = REPORT_ID;
                nReportId = Conversions.ToShort(Strings.Replace(withBlock, "Report", ""));
            }

            if (_currentStep == 11)
            {
                lblBanner.Text = "Step 1 of 7: Select Report";
                lblBannerDescription.Text = "This window shows the list of Built-in reports available for the selected Built-in report category. Select any Report to proceed.";
            }
            else if (_currentStep == 51)
            {
                if (nReportId > 200 & nReportId < 300)
                {
                    if (nReportId > 220)
                    {
                        lblBanner.Text = "Step 1 of 7 : Select a server to view users and groups";
                        lblBannerDescription.Text = "Select a server or a Scan Profile (Computers) or a Scan Profile (Users/Groups) to retrieve available users and groups from.";
                    }
                    else
                    {
                        lblBanner.Text = "Step 1 of 7: Select server(s) for Shared Folders-list";
                        lblBannerDescription.Text = "Enter the full path of a shared folder/file. Click Add From to load the list of shares, Import to import a list of UNC folder paths from a text file and CSV file.";
                    }
                }
            }
            else if (_currentStep == 3)
            {
                if (nReportId > 200 & nReportId < 300)
                {
                    if (nReportId > 220)
                    {
                        lblBanner.Text = "Step 3 of 6: Select Access Control type and permissions";
                        lblBannerDescription.Text = "Select the access control type and permissions to grant for the selected accounts on the selected shared folder(s)/file(s).";
                    }
                    else
                    {
                        lblBanner.Text = "Step 2 of 7: Select Shared Folder(s)";
                        lblBannerDescription.Text = "Enter the full path of a shared folder/file. Click Add From to load the list of shares, Import to import a list of UNC folder paths from a text file and CSV file.";
                    }
                }
            }
            else if (_currentStep == 1)
            {
                if (nReportId > 200 & nReportId < 300)
                {
                    if (nReportId > 220)
                    {
                        lblBanner.Text = "Step 1 of 6: Select shared folder(s)/file(s)";
                        lblBannerDescription.Text = "Enter the full path of a shared folder/file. Click Add From to load the list of shares, Import to import a list of UNC folder paths from a text file and CSV file.";
                    }
                }
            }
            else if (_currentStep == 44)
            {
                if (nReportId > 200 & nReportId < 300)
                {
                    if (nReportId > 220)
                    {
                        lblBanner.Text = "Step 4 of 7: Select Shared Folder(s)/File(s)";
                        lblBannerDescription.Text = "Select the list of shared folder(s)/file(s), for which you want the report to be generated, from the enumerated list using the checkboxes. You may also type the UNC path of a folder that is not in the list, such as a folder that is not shared, and then click Add, to add it to the list.";
                    }
                }
            }
            else if (_currentStep == 2)
            {
                if (nReportId > 200 & nReportId < 300)
                {
                    if (nReportId > 220)
                    {
                        lblBanner.Text = "Step 2 of 6: Select user/group account(s)";
                        lblBannerDescription.Text = "Select the user and/or group accounts for which you would like to grant permissions on shared folder(s)/file(s).";
                    }
                }
            }
            else if (_currentStep == 41)
            {
                if (nReportId > 200 & nReportId < 300)
                {
                    if (nReportId > 220)
                    {
                        lblBanner.Text = "Step 4 of 6: Select Permissions";
                        lblBannerDescription.Text = "Select the list of permissions, for which you want to search ACE list and reports to be generated. Click Advanced Permissions, to select advanced permissions for searching.";
                    }
                }
            }
            else if (_currentStep == 5)
            {
                if (nReportId > 200 & nReportId < 300)
                {
                    if (nReportId > 220)
                    {
                        lblBanner.Text = "Step 5 of 6: Save as Template(Optional)";
                        lblBannerDescription.Text = "Enter a name and description to save the input settings as a template. You may reuse this template later.";
                    }
                }
            }
            else if (_currentStep == 6)
            {
                if (nReportId > 200 & nReportId < 300)
                {
                    if (nReportId > 220)
                    {
                        lblBanner.Text = "Step 6 of 6: Summary";
                        lblBannerDescription.Text = "Shows the details of all inputs provided in the wizard.";

                    }
                }
            }
            else if (_currentStep == 7)
            {
                if (nReportId > 200 & nReportId < 300)
                {
                    if (nReportId > 220)
                    {
                        lblBanner.Text = "Step 7 of 7: Summary";
                        lblBannerDescription.Text = "Shows the details of the inputs selected for the report. Navigate through the tabs for changing the inputs.";
                    }
                }
            }
            else if (_currentStep == 4)
            {
                if (nReportId > 200 & nReportId < 300)
                {
                    if (nReportId > 220)
                    {
                        lblBanner.Text = "Step 4 of 6: Apply Rules";
                        lblBannerDescription.Text = "Select the rules using which you would like to add permissions to the selected shared folder(s)/file(s) permissions list.";
                    }
                }
            }
        }

        private void LoadBannerTitle_Backup()
        {
            short nReportId = 0;
            if (_currentStep > 0)
            {
                string withBlock = REPORT_ID;
                nReportId = Conversions.ToShort(Strings.Replace(withBlock, "Report", ""));
            }

            if (_currentStep == 11)
            {
                lblBanner.Text = "Step 1 of 7: Select Report";
                lblBannerDescription.Text = "This window shows the list of Built-in reports available for the selected Built-in report category. Select any Report to proceed.";
            }
            else if (_currentStep == 51)
            {
                if (nReportId > 200 & nReportId < 300)
                {
                    if (nReportId > 220)
                    {
                        lblBanner.Text = "Step 1 of 7 : Select a server to view users and groups";
                        lblBannerDescription.Text = "Select a server or a Scan Profile (Computers) or a Scan Profile (Users/Groups) to retrieve available users and groups from.";
                    }
                    else
                    {
                        lblBanner.Text = "Step 1 of 7: Select server(s) for Shared Folders-list";
                        lblBannerDescription.Text = "Enter the full path of a shared folder/file. Click Add From to load the list of shares, Import to import a list of UNC folder paths from a text file and CSV file.";
                    }
                }
            }
            else if (_currentStep == 3)
            {
                if (nReportId > 200 & nReportId < 300)
                {
                    if (nReportId > 220)
                    {
                        lblBanner.Text = "Step 3 of 4: Select User/Group Account(s)";
                        lblBannerDescription.Text = "Select the user and/or group accounts for which you would like to view the permissions on files/folders.";
                    }
                    else
                    {
                        lblBanner.Text = "Step 2 of 7: Select Shared Folder(s)";
                        lblBannerDescription.Text = "Enter the full path of a shared folder/file. Click Add From to load the list of shares, Import to import a list of UNC folder paths from a text file and CSV file.";
                    }
                }
            }
            else if (_currentStep == 1)
            {
                if (nReportId > 200 & nReportId < 300)
                {
                    if (nReportId > 220)
                    {
                        lblBanner.Text = "Step 1 of 4: Select Shared Folder(s) / Files";
                        lblBannerDescription.Text = "Enter the full path of a shared folder/file. Click Add From to load the list of shares, Import to import a list of UNC folder paths from a text file and CSV file.";
                    }
                }
            }
            else if (_currentStep == 44)
            {
                if (nReportId > 200 & nReportId < 300)
                {
                    if (nReportId > 220)
                    {
                        lblBanner.Text = "Step 4 of 7: Select Shared Folder(s)";
                        lblBannerDescription.Text = "Select the list of shared folders, for which you want the report to be generated, from the enumerated list using the checkboxes. You may also type the UNC path of a folder that is not in the list, such as a folder that is not shared, and then click Add, to add it to the list.";
                    }
                }
            }
            else if (_currentStep == 2)
            {
                if (nReportId > 200 & nReportId < 300)
                {
                    if (nReportId > 220)
                    {
                        lblBanner.Text = "Step 2 of 4: Select Access Control Type and Permissions";
                        lblBannerDescription.Text = "Select the access control type and permissions to search in ACE of the selected folder(s). ";
                    }
                }
            }
            else if (_currentStep == 41)
            {
                if (nReportId > 200 & nReportId < 300)
                {
                    if (nReportId > 220)
                    {
                        // Permissions
                        lblBanner.Text = "Step 4 of 4: Select Permissions";
                        lblBannerDescription.Text = "Select the list of permissions, for which you want to search ACE list and reports to be generated. Click Advanced Permissions, to select advanced permissions for searching.";
                    }
                }
            }
            else if (_currentStep == 4)
            {
                if (nReportId > 200 & nReportId < 300)
                {
                    if (nReportId > 220)
                    {
                        // Save Search
                        lblBanner.Text = "Step 4 of 4: Save Search";
                        lblBannerDescription.Text = "Enter a name and description for the search.";
                    }
                }
            }
            else if (_currentStep == 7)
            {
                if (nReportId > 200 & nReportId < 300)
                {
                    if (nReportId > 220)
                    {
                        lblBanner.Text = "Step 7 of 7: Summary";
                        lblBannerDescription.Text = "Shows the details of the inputs selected for the report. Navigate through the tabs for changing the inputs.";
                    }
                }
            }
        }

        private void LoadBannerTitle_old()
        {
            short nReportId = 0;
            // Check Report Id
            if (_currentStep > 1)
            {
                string withBlock = _permissionInfo.ReportKey;
                nReportId = Conversions.ToShort(Strings.Replace(withBlock, "Report", ""));
            }

            lblBanner.Text = "";
            lblBannerDescription.Text = "";
            if (_currentStep == 1)
            {
                lblBanner.Text = ":  Select Report";
                lblBannerDescription.Text = "This window shows the list of Built-in reports available for the selected Built-in report category. Select any Report to proceed.";
            }
            else if (_currentStep == 2)
            {
                if (nReportId > 200 & nReportId < 300)
                {
                    if (nReportId > 220)
                    {
                        lblBanner.Text = ":  Select a server  to view users and groups";
                        lblBannerDescription.Text = "Select a server, to retrieve available users and groups from.";
                    }
                    else
                    {
                        lblBanner.Text = ":  Select server(s) for Shared Folders-list";
                        lblBannerDescription.Text = "Select a server, to retrieve available Shared Folders-list from.";
                    }
                }
            }
            else if (_currentStep == 3)
            {
                if (nReportId > 200 & nReportId < 300)
                {
                    if (nReportId > 220)
                    {
                        lblBanner.Text = ":  Select User/Group Account(s)";
                        lblBannerDescription.Text = "Select the user and/or group accounts for which you would like to view the permissions on files/folders.";
                    }
                    else
                    {
                        lblBanner.Text = ": Select Shared Folder(s)";
                        lblBannerDescription.Text = "Select the list of shared folders, for which you want the report to be generated, from the enumerated list using the checkboxes. You may also type the UNC path of a folder that is not in the list, such as a folder that is not shared, and then click Add, to add it to the list.";
                    }
                }
            }
            else if (_currentStep == 4)
            {
                if (nReportId > 200 & nReportId < 300)
                {
                    if (nReportId > 220)
                    {
                        lblBanner.Text = ":  Select server(s) for Shared Folders-list";
                        lblBannerDescription.Text = "Select one or more servers to retrieve available shares.";
                    }
                }
            }
            else if (_currentStep == 5)
            {
                if (nReportId > 200 & nReportId < 300)
                {
                    if (nReportId > 220)
                    {
                        lblBanner.Text = ":  Select Shared Folder(s)";
                        lblBannerDescription.Text = "Select the list of shared folders, for which you want the report to be generated, from the enumerated list using the checkboxes. You may also type the UNC path of a folder that is not in the list, such as a folder that is not shared, and then click Add, to add it to the list.";
                    }
                }
            }
        }

        // Set default checked state
        private void LoadDefaultChkBox()
        {
            this.chkApplyToAllDescendants.CheckState = CheckState.Unchecked;
            this.cboSelectPermLevel.Enabled = false;
            LoadPermLevel();
        }

        private void LoadDefaultAccessChkBox()
        {
            chkAuditing.Checked = true;
            chkReplacePermissions.Checked = true;
            chkAllow.Checked = true;
        }

        // Clear List view
        private void ClearListview(ref ListView lwView)
        {
            {
                var withBlock = lwView;
                withBlock.Refresh();
                withBlock.Sorting = SortOrder.Ascending;
                withBlock.Sort();
                withBlock.LabelEdit = false;
                withBlock.FullRowSelect = true;
                withBlock.HideSelection = false;
                withBlock.View = View.Details;
                // Clear item and columns
                withBlock.Items.Clear();
                withBlock.Columns.Clear();
                // Add column width
                withBlock.Columns.Add("Folder Path");
                withBlock.Columns[0].Width = (int)Math.Round(VB6.TwipsToPixelsX(VB6.PixelsToTwipsX((double)withBlock.Width) * 1.0d));
            }
        }

        private void InitAccountListView()
        {
            var withBlock = lvwSelectedAccounts;
            // Initialize and sort
            withBlock.Sorting = SortOrder.Ascending;
            withBlock.Sort();
            withBlock.HideSelection = false;
            withBlock.LabelEdit = false;
            withBlock.FullRowSelect = true;
            withBlock.View = View.Details;            // Add Columns
            withBlock.Columns.Add("Account Name");
            withBlock.Columns.Add("Account Type");
            withBlock.Columns[0].Width = (int)Math.Round(VB6.TwipsToPixelsX(VB6.PixelsToTwipsX((double)withBlock.Width) * 0.6d));
            withBlock.Columns[1].Width = (int)Math.Round(VB6.TwipsToPixelsX(VB6.PixelsToTwipsX((double)withBlock.Width) * 0.4d));
        }

        private void cmdClose_Click(object eventSender, EventArgs eventArgs)
        {
            _permissionInfo.IsDialogCancelled = true;
            Close();
        }

        private void ClearTreeview(ref TreeView treeView)
        {
            treeView.Nodes.Clear();
            treeView.Nodes.Add("shares", "shares");
            treeView.Nodes.Add("dc", "dc");
        }

        private void Cmdok_Click(object eventSender, EventArgs eventArgs)
        {
            ProjectData.ClearProjectError();
            try
            {
                mGlobal.
                ConOjbs_Remove();
                // Check for the step count and page index for validation
                if (_currentStep == 2)
                {
                    if (lvwSelectedAccounts.Items.Count == 0)
                    {
                        Interaction.MsgBox("Add at least one account for granting permission", MsgBoxStyle.Information, mVariables.GStr_MsgCap);
                        return;
                    }
                }
                else if (_currentStep == 3)
                {
                    TreeView permTree = tvwPermList;
                    bool hasCheckedNodes = chkTreeViewNodes(ref permTree);
                    tvwPermList = (Treeviewandcheckbox)permTree;
                    if (hasCheckedNodes)
                    {
                        if (!(chkAllow.Checked | chkDeny.Checked))
                        {
                            Interaction.MsgBox("Select at least one access control type", MsgBoxStyle.Information, mVariables.GStr_MsgCap);
                            return;
                        }
                        // Check advanced permissions
                        if (chkAdvPermChecked(tvwPermList))
                        {
                            if (!chkChildNodes(tvwPermList))
                            {
                                Interaction.MsgBox("Select at least one advanced permission", MsgBoxStyle.Information, mVariables.GStr_MsgCap);
                                return;
                            }
                        }
                    }
                    else
                    {
                        Interaction.MsgBox("Select at least one permission for granting permission", MsgBoxStyle.Information, mVariables.GStr_MsgCap);
                        return;
                    }
                }
                else if (_currentStep == 4)
                {
                    if (!(chkDefaultRule.Checked | chkReplacePermissions.Checked | chkRemoveAndReplace.Checked))
                    {
                        Interaction.MsgBox("Select at least one assignment rule from the list", MsgBoxStyle.Information, mVariables.GStr_MsgCap);
                        return;
                    }
                    if (chkBlockInheritence.Checked)
                    {
                        if (!(addandcopytoselectedObj.Checked | addandremoveallothersObj.Checked))
                        {
                            Interaction.MsgBox("Select at least one option to block inheritance", MsgBoxStyle.Information, mVariables.GStr_MsgCap);
                            return;
                        }
                    }
                    if (chkApplyToAllDescendants.CheckState == CheckState.Checked && !(chkSubfolder.Checked | addandcopytoselectedObj.Checked | addandremoveallothersObj.Checked))
                    {
                        Interaction.MsgBox("Select at least one inheritance rule option", MsgBoxStyle.Information, mVariables.GStr_MsgCap);
                        return;
                    }
                }
                else if (_currentStep == 5 && !IsSearchLoaded && !string.IsNullOrEmpty(txtName.Text.Trim()) && IsExists(txtName.Text.Trim()))
                {
                    // Template Check
                    Interaction.MsgBox("Template already exists.", MsgBoxStyle.Information, mVariables.GStr_MsgCap);

                    return;
                }
                // Check the last textbox focus
               
                if(this.ActiveControl != null && Strings.LCase(this.ActiveControl.Name) == "txtfolderpath" && Strings.Len(Strings.Trim(txtFolderPath.Text)) != 0)
                {
                    cmdAddFolder_Click(cmdAddFolder, new EventArgs());
                    return;
                }
                
                if (_currentStep < _finalStep)
                {
                    _currentStep = (short)(_currentStep + 1);
                }

                cmdOK.Enabled = true;
                ToggleFrames();
            }
            catch (Exception excep)
            {
                ProjectData.SetProjectError(excep);
                mGlob.WriteToLog(Information.Err().Number, Information.Err().Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "cmdCancel_Click");
                ProjectData.ClearProjectError();
            }
        }
    }
}
