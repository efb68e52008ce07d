/*
 * Runs a Windows Forms wizard that collects the inputs for revoking permission entries from shared
 * folders and files: a revoke option, folders, accounts, permissions and an optional template
 * name. Load checks the database tables for the active backend, sets up the list views and starts
 * at step 1. Next (cmdCancel_Click) validates the step held in _currentFrame and then advances it,
 * up to _finalFrame. frmRevokePermissionWizard_ActivateJob picks the banner and help text from
 * _currentFrame, RevokeMode and the numeric report ID. _permissionManagerInfo is shared by Load,
 * Close and FormClosing, and its IsDialogCancelled flag decides whether closing asks for
 * confirmation.
 */
using System;
using System.Collections.Generic;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using Microsoft.VisualBasic.Compatibility.VB6;
using System.Windows.Forms;
using SuiteModules;
using static SuiteModules.mMain;
using NTFSSecurityManagementSuiteCommon;
using System.Runtime.CompilerServices;
using System.ComponentModel;
 
namespace NTFSSECURITYMANAGEMENTSUITE
{
    public partial class frmRevokePermissionWizard : Form
    {
        #region properties

        /// <summary>
        /// This and most properties below only read or write a private backing field, with no
        /// checks or events, so callers can set them in any order before the form is shown. The
        /// exceptions are the write-only ManagerSelectionInfoObject and IsInputFromProgram, which
        /// converts its input.
        /// </summary>
        public bool IncludeLevels
        {
            get { return _IncludeLevels; }
            set { _IncludeLevels = value; }
        }

        public bool ApplyonNlevel
        {
            get { return _ApplyonNlevel; }
            set { _ApplyonNlevel = value; }
        }

        public bool ApplyUptoNlevel
        {
            get { return _ApplyUptoNlevel; }
            set { _ApplyUptoNlevel = value; }
        }

        public bool ApplyafterNlevel
        {
            get { return _ApplyafterNlevel; }
            set { _ApplyafterNlevel = value; }
        }

        public bool ApplyLeafNodes
        {
            get { return _ApplyLeafNodes; }
            set { _ApplyLeafNodes = value; }
        }
        
        /// <summary>
        /// The code branches only on 0 and 1. Mode 0 uses the 3-step wording and skips the mode-1
        /// checks on steps 3 and 4. With any other value no step text is set for steps 2 to 6, and
        /// those checks are skipped.
        /// </summary>
        public int RevokeMode
        {
            get { return _RevokeMode; }
            set { _RevokeMode = value; }
        }

        public int DCOption
        {
            get { return _DCOption; }
            set { _DCOption = value; }
        }

        public Dictionary<string, string> SelectedDC
        {
            get { return _SelectedDC; }
            set { _SelectedDC = value; }
        }
        /// <summary>
        /// Keyed by name like SelectedDC; nothing in this form reads or writes it beyond the
        /// property.
        /// </summary>
        public Dictionary<string, string> SelectedWk
        {
            get { return _SelectedWk; }
            set { _SelectedWk = value; }
        }

        public Dictionary<int, string> SelectedServerUserEnumMode
        {
            get { return _SelectedServerUserEnumMode; }
            set { _SelectedServerUserEnumMode = value; }
        }

        public Dictionary<int, string> SelectedUserEnumMode
        {
            get { return _SelectedUserEnumMode; }
            set { _SelectedUserEnumMode = value; }
        }

        public bool IsUser
        {
            get { return _IsUser; }
            set { _IsUser = value; }
        }

        public bool IsLocalGroup
        {
            get { return _IsLocalGroup; }
            set { _IsLocalGroup = value; }
        }

        public bool IsGlobalGroup
        {
            get { return _IsGlobalGroup; }
            set { _IsGlobalGroup = value; }
        }

        public List<string> ApplyPermissionList
        {
            get { return _ApplyPermissionList; }
            set { _ApplyPermissionList = value; }
        }

        public List<string> BasicPermissions
        {
            get { return _BasicPermissions; }
            set { _BasicPermissions = value; }
        }

        public List<string> CommonPermissions
        {
            get { return _CommonPermissions; }
            set { _CommonPermissions = value; }
        }

        public List<string> AdvancedPermissions
        {
            get { return _AdvancedPermissions; }
            set { _AdvancedPermissions = value; }
        }

        public string SearchReportName
        {
            get { return _SearchReportName; }
            set { _SearchReportName = value; }
        }

        /// <summary>
        /// When true at Load, LoadExistingSearch(SearchReportName) fills the wizard. Step 6 then
        /// skips the duplicate template-name check.
        /// </summary>
        public bool IsSearchLoaded
        {
            get { return _IsSearchLoaded; }
            set { _IsSearchLoaded = value; }
        }

        /// <summary>
        /// Load overwrites this with a timestamp, so any value set before the form loads is
        /// replaced.
        /// </summary>
        public string TempReportName
        {
            get { return _TempReportName; }
            set { _TempReportName = value; }
        }

        /// <summary>
        /// Write-only. The form reads and updates _permissionManagerInfo directly, so it must be set before the form
        /// loads or Load and closing will fail.
        /// </summary>
        public PermissionManagerinfo ManagerSelectionInfoObject
        {
            set { _permissionManagerInfo = value; }
        }

        public bool IsInputFromActionPane
        {
            get { return _IsInputFromActionPane; }
            set { _IsInputFromActionPane = value; }
        }

        /// <summary>
        /// Typed as object but stored as a Boolean through Conversions.ToBoolean, so "True"/"False"
        /// strings and numbers (nonzero is true) are accepted. A value that cannot be converted
        /// throws InvalidCastException in the setter.
        /// </summary>
        public object IsInputFromProgram
        {
            get { return _IsInputFromProgram; }
            // The conversion happens here, on assignment, so the getter hands back a Boolean
            // whatever form the caller passed in.
            set { _IsInputFromProgram = Conversions.ToBoolean(value); }
        }
                
        public string Statusbarmsg
        {
            get { return _Statusbarmsg; }
            set { _Statusbarmsg = value; }
        }

        public List<string> SearchStartStringlist
        {
            get { return _SearchStartStringlist; }
            set { _SearchStartStringlist = value; }
        }

        public List<string> SearchEndStringlist
        {
            get { return _SearchEndStringlist; }
            set { _SearchEndStringlist = value; }
        }
        #endregion

        #region events

        private void frmRevokePermissionWizard_FormClosed(object eventSender, FormClosedEventArgs eventArgs)
        {
            // Runs only after a close has really happened, whether confirmed, finished or
            // cancelled, and always clears this static flag on GrpAccessTabControl.
            GrpAccessTabControl.IsInputAlreadyGiven = false;
        }


        private void frmRevokePermissionWizard_FormClosing(object eventSender, FormClosingEventArgs eventArgs)
        {

            // Only a close that set IsDialogCancelled (cmdClose_Click does) asks for confirmation.
            // Any close that leaves the flag false goes through without a prompt.
            if (_permissionManagerInfo.IsDialogCancelled)
            {
                DialogResult vntReply;
                vntReply = MessageBox.Show("Are you sure you want to close the Revoke Permissions wizard?", mVariables.GStr_MsgCap, MessageBoxButtons.YesNo, MessageBoxIcon.Question);
                if (vntReply == DialogResult.No)
                {
                    // Setting Cancel keeps the form open. The flag stays true, so the next close
                    // attempt prompts again.
                    eventArgs.Cancel = true;
                    _permissionManagerInfo.IsDialogCancelled = true;
                    DialogResult = DialogResult.Cancel;
                    return;
                }
            }
        }

        private void frmRevokePermissionWizard_Load(object eventSender, EventArgs eventArgs)
        {
            // Passed by reference to GetFolderPermBuiltinReportLevelOptions, which may set it;
            // strID goes in as an empty string.
            bool blnSQLServer = default;
            string strID = string.Empty;

            try
            {

                // Add Folder and both notes start disabled or hidden; other handlers are left to
                // enable them.
                cmdAddFolder.Enabled = false;
                PowerUserOnlyNoteLabel.Visible = false;
                ReadOnlyNoteLbl.Visible = false;


                // Access and SQL Server backends each get their own table check. Any other
                // StorageType value skips the checks.
                if (ADConnectionManager.BackEndDatabase == StorageType.MSAccessJET4)
                {
                    GObj_DataHandler.CheckDb("Enumerator");
                    GObj_DataHandler.CheckDb("ViewReport");
                }
                else if (ADConnectionManager.BackEndDatabase == StorageType.MSSQLServer)
                {
                    GObj_DataHandler.CheckSQLDBTables("Enumerator");
                    GObj_DataHandler.CheckSQLDBTables("ViewReport");
                }


                // ReportKey has to be set from REPORT_ID before any code reads _permissionManagerInfo.ReportKey.
                // SetMultilingualText parses that key into a number.
                _permissionManagerInfo.ReportKey = REPORT_ID.ToString();

                if (ADConnectionManager.BackEndDatabase == StorageType.MSAccessJET4)
                {
                    // This check runs after ReportKey is set, so the Permission Manager tables are
                    // checked last.
                    GObj_DataHandler.CheckDb("Permission Manager");
                }
                else if (ADConnectionManager.BackEndDatabase == StorageType.MSSQLServer)
                {
                    GObj_DataHandler.CheckSQLDBTables("Permission Manager");
                }

                // A ref parameter needs a variable of exactly the parameter's type. The control is
                // therefore copied into a ListView local, passed, and then assigned back; the
                // profile combo below is handled the same way.
                ListView objFolderList = lvwFolders;
                setFolderlistView(ref objFolderList);
                lvwFolders = objFolderList;
                // SetAccountsListView appends its columns, so it relies on Load calling it once on
                // a list with no columns.
                SetAccountsListView();
                SetCopyToAccountsListView();
                ComboBox objProfileCombo = cmbAccountProfiles;
                GrpAccessTabControl.LoadSavedAccountProfiles(ref objProfileCombo);
                cmbAccountProfiles = objProfileCombo;
                SetOrphanedSidListView();

                Text = "Revoke Permissions Wizard";

                // Interaction.IIf is an ordinary method, so both DbName and SingleSQLDbName are
                // evaluated whatever the backend. Only the chosen result is converted to a string
                // and passed on.
                GetFolderPermBuiltinReportLevelOptions(Conversions.ToString(RuntimeHelpers.GetObjectValue(Interaction.IIf(ADConnectionManager.BackEndDatabase == StorageType.MSAccessJET4, GObj_DataHandler.DbName("Power Search"), GObj_DataHandler.SingleSQLDbName("Power Search")))), strID, ref blnSQLServer, GObj_DataHandler.GetTableResName("Power Search"), "");

                // Today's date is formatted with the given pattern, then a space and the time of
                // day with every colon replaced by a dot. For example 12:30:05 becomes 12.30.05,
                // so the name holds no colons.
                TempReportName = Support.Format(DateAndTime.Today, "yyyy-mm-dd", FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + " " + Strings.Replace(Conversions.ToString(DateAndTime.TimeOfDay), ":", ".", 1, -1, CompareMethod.Binary);
                // The buttons are relabelled. cmdOK acts as Back and cmdCancel as Next, so
                // cmdCancel_Click is the forward handler.
                cmdOK.Text = "&Back";
                cmdCancel.Text = "&Next";

                // Back is disabled on step 1. The Next handler enables it after the first advance.
                cmdOK.Enabled = false;
                cmdCancel.Enabled = true;

                // _finalFrame is the last step number and _currentFrame is the current step. Next only moves forward
                // while _currentFrame < _finalFrame, so with _finalFrame = 6 the wizard stops at step 6 however often Next
                // is pressed.
                _finalFrame = 6;
                _currentFrame = 1;

                // The banner and help text are set for the initial step, so _currentFrame has to be assigned
                // before this call.
                frmRevokePermissionWizard_ActivateJob();

                // Only gpnlStep3 is shown at start. The folder panel, server label, tr1, pnlStep0
                // and adjBAndLvw1 are hidden until another step shows them.
                gpnlStep3.BringToFront();
                gpnlStep3.Visible = true;
                pnlFolders.Visible = false; 
                LabelSelectServer.Visible = false; 
                tr1.Visible = false; 
                pnlStep0.Visible = false;
                adjBAndLvw1.Visible = false; 
              

                if (IsSearchLoaded)
                {
                    // Runs after the list views are built, so a loaded search fills lists that
                    // already have their columns.
                    LoadExistingSearch(SearchReportName);
                }

                // Checked after any saved search has loaded, so folders brought in by
                // LoadExistingSearch enable Advance Settings. On a fresh start the list was just
                // cleared, so it stays disabled.
                CommandAdvanceSettings.Enabled = lvwFolders.Items.Count > 0;

            }
            catch (Exception exc)
            {
                // Any exception is logged through the VB Err object and swallowed. The form still
                // opens with only the steps completed before the failure.
                ProjectData.SetProjectError(exc);
                Exception exp = exc;
                mGlob.WriteToLog(Information.Err().Number, Information.Err().Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "frmPowerSearch_Load");
                ProjectData.ClearProjectError();
            }

        }

        /// <summary>
        /// Sets the banner and help text for the current step _currentFrame. The wording depends on
        /// RevokeMode: mode 0 is a 3-step flow and mode 1 is a 5-step flow. Text changes only when
        /// the numeric report ID is above 220 and below 300.
        /// </summary>
        private void frmRevokePermissionWizard_ActivateJob()
        {
            // Stays 0 unless parsed below. Every branch that tests for 201–299 then does nothing
            // and the labels keep their earlier text, because this method never clears them.
            short lngRptID = 0;

            // This parses REPORT_ID, and only when _currentFrame > 0. For example "Report250"
            // becomes 250 after "Report" is removed. Text that is not a number after removal makes
            // ToShort throw, and Load's catch logs it.
            if (_currentFrame > 0)
            {
                string argElmStr11 = REPORT_ID;
                lngRptID = Conversions.ToShort(Strings.Replace(argElmStr11, "Report", "", 1, -1, CompareMethod.Binary));
            }

            // Step 11 is the only branch that sets text without checking the report ID. Next only
            // produces steps 1 to 6.
            if (_currentFrame == 11)
            {
                lblBanner.Text = "Step 1 of 7: Select Report";
                SelectLabel.Text = "This window shows the list of Built-in reports available for the selected Built-in report category. Select any Report to proceed.";
            }
            else if (_currentFrame == 51) // server(s)/Scan Profile(s) for Users & Groups
            {
                // IDs 221–299 get the users-and-groups wording. IDs 201–220 get the shared-folders
                // wording with strSelectFoldersHelpText.
                if ((lngRptID > 200) & (lngRptID < 300))
                {
                    if (lngRptID > 220)
                    {
                        lblBanner.Text = "Step 1 of 7 : Select a server to view users and groups";
                        SelectLabel.Text = "Select a server or a Scan Profile (Computers) or a Scan Profile (Users/Groups) to retrieve available users and groups from.";
                    }
                    else 
                    {
                        lblBanner.Text = "Step 1 of 7: Select server(s) for Shared Folders-list";
                        SelectLabel.Text = strSelectFoldersHelpText;
                    }
                }
            }
            else if (_currentFrame == 3) // select user/group account(s)
            {
                // In mode 0, step 3 is the selection summary (2 of 3). In mode 1 it is account
                // selection (2 of 5).
                if (RevokeMode == 0)
                {
                    if ((lngRptID > 200) & (lngRptID < 300))
                    {
                        if (lngRptID > 220)
                        {
                            lblBanner.Text = "Step 2 of 3: Selection Summary";
                            SelectLabel.Text = "Shows the details of all inputs provided in the wizard. Click Export current permissions button to view and export the existing permissions.";
                        }
                        else
                        {
                            lblBanner.Text = "Step 2 of 7: Select Shared Folder(s)";
                            SelectLabel.Text = strSelectFoldersHelpText;
                        }
                    }
                }
                else if(RevokeMode == 1)
                {
                    if ((lngRptID > 200) & (lngRptID < 300))
                    {
                        if (lngRptID > 220)
                        {
                            lblBanner.Text = "Step 2 of 5: Select user/group account(s)";
                            SelectLabel.Text = "Select the user and/or group accounts for which you would like to revoke permissions on selected shared folder(s)/file(s).";
                        }
                        else
                        {
                            lblBanner.Text = "Step 2 of 7: Select Shared Folder(s)";
                            SelectLabel.Text = strSelectFoldersHelpText;
                        }
                    }                   
                }
            }
            else if (_currentFrame == 1)
            {
                // Step 1 clears the banner and keeps only the help text, for every RevokeMode.
                if ((lngRptID > 200) & (lngRptID < 300))
                {
                    if (lngRptID > 220)
                    {
                        lblBanner.Text = "";
                        SelectLabel.Text = "Select any one of the options to revoke permission entries from the shared folder(s)/file(s).";
                    }
                }
            }
            else if (_currentFrame == 44) // select shared folder(s)/files
            {
                if ((lngRptID > 200) & (lngRptID < 300))
                {
                    if (lngRptID > 220)
                    {
                        lblBanner.Text = "Step 4 of 7: Select Shared Folder(s)";
                        SelectLabel.Text = "Select the list of shared folders, for which you want the report to be generated, from the enumerated list using the checkboxes. You may also type the UNC path of a folder that is not in the list, such as a folder that is not shared, and then click Add, to add it to the list.";
                    }
                }
            }
            else if (_currentFrame == 2)
            {
                // Trace with ID 250 and RevokeMode 0: steps 2, 3 and 4 show "Step 1 of 3", "Step 2
                // of 3" and "Step 3 of 3". Steps 5 and 6 have no mode-0 branch, so after Next the
                // labels still read "Step 3 of 3".
                if (RevokeMode == 0)
                {
                    if ((lngRptID > 200) & (lngRptID < 300))
                    {
                        if (lngRptID > 220)
                        {
                            lblBanner.Text = "Step 1 of 3: Select shared folder(s)/file(s)";
                            SelectLabel.Text = strSelectFoldersHelpText;
                        }
                    }
                }
                else if (RevokeMode == 1)
                {
                    if ((lngRptID > 200) & (lngRptID < 300))
                    {
                        if (lngRptID > 220)
                        {
                            lblBanner.Text = "Step 1 of 5: Select shared folder(s)/file(s)";
                            SelectLabel.Text = strSelectFoldersHelpText;
                        }
                    }
                }
            }
            else if (_currentFrame == 41)
            {
                if ((lngRptID > 200) & (lngRptID < 300))
                {
                    if (lngRptID > 220)
                    {
                        lblBanner.Text = "Step 4 of 4: Select Permissions";
                        SelectLabel.Text = "Select the list of permissions, for which you want to search ACE list and reports to be generated. Click Advanced Permissions, to select advanced permissions for searching.";
                    }
                }
            }
            else if (_currentFrame == 5)
            {
                // Only mode 1 has text for steps 5 and 6: the summary (4 of 5) and the optional
                // template (5 of 5).
                if (RevokeMode == 1)
                {
                    if ((lngRptID > 200) & (lngRptID < 300))
                    {
                        if (lngRptID > 220)
                        {
                            lblBanner.Text = "Step 4 of 5: Selection Summary";
                            SelectLabel.Text = "Shows the details of all inputs provided in the wizard. Click Export Current Permissions button to view and export the existing permissions.";
                        }
                    }
                }
            }
            else if (_currentFrame == 6)
            {
                if (RevokeMode == 1)
                {
                    if ((lngRptID > 200) & (lngRptID < 300))
                    {
                        if (lngRptID > 220)
                        {
                            lblBanner.Text = "Step 5 of 5: Save as Template(Optional)";
                            SelectLabel.Text = "Enter a name and description to save the input settings as a template. You may reuse this template later.";
                        }
                    }
                }
            }
            else if (_currentFrame == 7)
            {
                if ((lngRptID > 200) & (lngRptID < 300))
                {
                    if (lngRptID > 220)
                    {
                        lblBanner.Text = "Step 7 of 7: Summary";
                        SelectLabel.Text = "Shows the details of the inputs selected for the report. Navigate through the tabs for changing the inputs.";
                    }
                }
            }
            else if (_currentFrame == 4)
            {
                // Step 4 means Save as Template in mode 0 but access control type and permissions
                // in mode 1. The same panel number carries different wording per mode.
                if (RevokeMode == 0)
                {
                    if ((lngRptID > 200) & (lngRptID < 300))
                    {
                        if (lngRptID > 220)
                        {
                            lblBanner.Text = "Step 3 of 3: Save as Template(Optional)";
                            SelectLabel.Text = "Enter a name and description to save the input settings as a template. You may reuse this template later.";
                        }
                    }
                }
                else if (RevokeMode == 1)
                {
                    if ((lngRptID > 200) & (lngRptID < 300))
                    {
                        if (lngRptID > 220)
                        {
                            lblBanner.Text = "Step 3 of 5: Select Access Control type and permissions";
                            SelectLabel.Text = "Select the access control type and permissions to revoke from selected shared folder(s)/file(s).";
                        }
                    }
                }
            }

        }

        /// <summary>
        /// Same report-ID parsing and range tests as frmRevokePermissionWizard_ActivateJob, but
        /// with one 4-step wording and no RevokeMode branches. Like that method it does not clear
        /// the labels first, so unmatched cases keep their previous text. Steps 5 and 6 have no
        /// branch.
        /// </summary>
        private void ApplyMultilingualSettings()
        {
            short lngRptID = 0;

            if (_currentFrame > 0)
            {
                string argElmStr11 = REPORT_ID;
                lngRptID = Conversions.ToShort(Strings.Replace(argElmStr11, "Report", "", 1, -1, CompareMethod.Binary));
            }

            // Step 11 sets text for any report ID, as in frmRevokePermissionWizard_ActivateJob.
            if (_currentFrame == 11)
            {
                lblBanner.Text = "Step 1 of 7: Select Report";
                SelectLabel.Text = "This window shows the list of Built-in reports available for the selected Built-in report category. Select any Report to proceed.";
            }
            else if (_currentFrame == 51) // server(s)/Scan Profile(s) for Users & Groups
            {
                if ((lngRptID > 200) & (lngRptID < 300))
                {
                    if (lngRptID > 220)
                    {
                        lblBanner.Text = "Step 1 of 7 : Select a server to view users and groups";
                        SelectLabel.Text = "Select a server or a Scan Profile (Computers) or a Scan Profile (Users/Groups) to retrieve available users and groups from.";
                    }
                    else
                    {
                        lblBanner.Text = "Step 1 of 7: Select server(s) for Shared Folders-list";
                        SelectLabel.Text = strSelectFoldersHelpText;
                    }
                }
            }
            else if (_currentFrame == 3) // select user/group account(s)
            {
                if ((lngRptID > 200) & (lngRptID < 300))
                {
                    if (lngRptID > 220)
                    {
                        lblBanner.Text = "Step 3 of 4: Select User/Group Account(s)";
                        SelectLabel.Text = "Select the user and/or group accounts for which you would like to view the permissions on files/folders.";
                    }
                    else
                    {
                        lblBanner.Text = "Step 2 of 7: Select Shared Folder(s)";
                        SelectLabel.Text = strSelectFoldersHelpText;
                    }
                }
            }
            else if (_currentFrame == 1) // select shared folder(s) / file
            {
                if ((lngRptID > 200) & (lngRptID < 300))
                {
                    if (lngRptID > 220)
                    {
                        lblBanner.Text = "Step 1 of 4: Select Shared Folder(s) / Files";
                        SelectLabel.Text = strSelectFoldersHelpText;
                    }
                }
            }
            else if (_currentFrame == 44) // select shared folder(s)/files
            {
                if ((lngRptID > 200) & (lngRptID < 300))
                {
                    if (lngRptID > 220)
                    {
                        lblBanner.Text = "Step 4 of 7: Select Shared Folder(s)";
                        SelectLabel.Text = "Select the list of shared folders, for which you want the report to be generated, from the enumerated list using the checkboxes. You may also type the UNC path of a folder that is not in the list, such as a folder that is not shared, and then click Add, to add it to the list.";
                    }
                }
            }
            else if (_currentFrame == 2)
            {
                // Step 2 here is access control type and permissions; the later steps follow the
                // same 4-step numbering.
                if ((lngRptID > 200) & (lngRptID < 300))
                {
                    if (lngRptID > 220)
                    {
                        lblBanner.Text = "Step 2 of 4: Select Access Control Type and Permissions";
                        SelectLabel.Text = "Select the access control type and permissions to search in ACE of the selected folder(s). ";
                    }
                }
            }
            else if (_currentFrame == 41)
            {
                if ((lngRptID > 200) & (lngRptID < 300))
                {
                    if (lngRptID > 220)
                    {
                        lblBanner.Text = "Step 4 of 4: Select Permissions";
                        SelectLabel.Text = "Select the list of permissions, for which you want to search ACE list and reports to be generated. Click Advanced Permissions, to select advanced permissions for searching.";
                    }
                }
            }
            else if (_currentFrame == 4)
            {
                if ((lngRptID > 200) & (lngRptID < 300))
                {
                    if (lngRptID > 220)
                    {
                        lblBanner.Text = "Step 4 of 4: Save Search";
                        SelectLabel.Text = "Enter a name and description for the search.";
                    }
                }
            }
            else if (_currentFrame == 7)
            {
                if ((lngRptID > 200) & (lngRptID < 300))
                {
                    if (lngRptID > 220)
                    {
                        lblBanner.Text = "Step 7 of 7: Summary";
                        SelectLabel.Text = "Shows the details of the inputs selected for the report. Navigate through the tabs for changing the inputs.";
                    }
                }
            }
        }

        /// <summary>
        /// This parses _permissionManagerInfo.ReportKey, not REPORT_ID, and only when _currentFrame &gt; 1. On step 1 the ID
        /// stays 0, and only the step-1 text can appear.
        /// </summary>
        private void SetMultilingualText()
        {
            // Load sets ReportKey from REPORT_ID, so this method parses the same number as the
            // others once Load has run.
            short lngRptID = 0;

            if (_currentFrame > 1)
            {
                string argElmStr11 = _permissionManagerInfo.ReportKey;
                lngRptID = Conversions.ToShort(Strings.Replace(argElmStr11, "Report", "", 1, -1, CompareMethod.Binary));
            }

            // Unlike the other two text methods, this one blanks both labels first. A step or ID
            // outside the cases below therefore shows empty labels instead of stale ones.
            lblBanner.Text = "";
            SelectLabel.Text = "";

            if (_currentFrame == 1)
            {
                lblBanner.Text = ":  Select Report";
                SelectLabel.Text = "This window shows the list of Built-in reports available for the selected Built-in report category. Select any Report to proceed.";
            }
            else if (_currentFrame == 2) // server(s) for users & groups
            {
                // The same 201–220 and 221–299 split as elsewhere. With ID 210 step 2 asks for
                // servers for a shared folder list, and with ID 250 it asks for a server to list
                // users and groups.
                if ((lngRptID > 200) & (lngRptID < 300))
                {
                    if (lngRptID > 220)
                    {
                        lblBanner.Text = ":  Select a server  to view users and groups";
                        SelectLabel.Text = "Select a server, to retrieve available users and groups from.";
                    }
                    else
                    {
                        lblBanner.Text = ":  Select server(s) for Shared Folders-list";
                        SelectLabel.Text = "Select a server, to retrieve available Shared Folders-list from.";
                    }
                }
            }
            else if (_currentFrame == 3) // select user/group account(s)
            {
                if ((lngRptID > 200) & (lngRptID < 300))
                {
                    if (lngRptID > 220)
                    {
                        lblBanner.Text = ":  Select User/Group Account(s)";
                        SelectLabel.Text = "Select the user and/or group accounts for which you would like to view the permissions on files/folders.";
                    }
                    else
                    {
                        lblBanner.Text = ": Select Shared Folder(s)";
                        SelectLabel.Text = "Select the list of shared folders, for which you want the report to be generated, from the enumerated list using the checkboxes. You may also type the UNC path of a folder that is not in the list, such as a folder that is not shared, and then click Add, to add it to the list.";
                    }
                }
            }
            else if (_currentFrame == 4) // select server(s) for Shared Folders-list
            {
                if ((lngRptID > 200) & (lngRptID < 300))
                {
                    if (lngRptID > 220)
                    {
                        lblBanner.Text = ":  Select server(s) for Shared Folders-list";
                        SelectLabel.Text = "Select one or more servers to retrieve available shares.";
                    }
                }
            }
            else if (_currentFrame == 5) // select shared folder(s)
            {
                if ((lngRptID > 200) & (lngRptID < 300))
                {
                    if (lngRptID > 220)
                    {
                        lblBanner.Text = ":  Select Shared Folder(s)";
                        SelectLabel.Text = "Select the list of shared folders, for which you want the report to be generated, from the enumerated list using the checkboxes. You may also type the UNC path of a folder that is not in the list, such as a folder that is not shared, and then click Add, to add it to the list.";
                    }
                }

            }
        }

        /// <summary>
        /// Resets the list to one full-width column. Items and columns are cleared first, so
        /// calling it again never duplicates columns.
        /// </summary>
        private void setFolderlistView(ref ListView lvwFolderList)
        {
            lvwFolderList.Refresh();
            // Sorting is set to Ascending, so items added later are kept in path order even though
            // Sort runs on items about to be cleared.
            lvwFolderList.Sorting = SortOrder.Ascending;
            lvwFolderList.Sort();
            lvwFolderList.LabelEdit = false;
            lvwFolderList.FullRowSelect = true;
            lvwFolderList.HideSelection = false;
            lvwFolderList.View = View.Details;
            lvwFolderList.Items.Clear();
            lvwFolderList.Columns.Clear();
            lvwFolderList.Columns.Add("Folder Path");
            // Converting pixels to twips and back with a factor of 1 gives the column the list's
            // own width, up to rounding. For example a 400-pixel list gets a 400-pixel column.
            lvwFolderList.Columns[0].Width = Conversions.ToInteger(Support.TwipsToPixelsX(Support.PixelsToTwipsX(lvwFolderList.Width) * 1));
        }

        /// <summary>
        /// Columns are appended, not replaced, so indexes 0 and 1 below are these columns only when
        /// the list starts with none.
        /// </summary>
        private void SetAccountsListView()
        {
            lvwSelectedAccounts.Sorting = SortOrder.Ascending;
            lvwSelectedAccounts.Sort();
            lvwSelectedAccounts.HideSelection = false;
            lvwSelectedAccounts.LabelEdit = false;
            lvwSelectedAccounts.FullRowSelect = true;
            lvwSelectedAccounts.View = View.Details;
            lvwSelectedAccounts.Columns.Add("Account Name");
            lvwSelectedAccounts.Columns.Add("Account Type");
            // The width is split 60/40 between name and type. For example a 500-pixel list gives
            // 300 and 200 pixels.
            lvwSelectedAccounts.Columns[0].Width = Conversions.ToInteger(Support.TwipsToPixelsX(Support.PixelsToTwipsX(lvwSelectedAccounts.Width) * 0.6));
            lvwSelectedAccounts.Columns[1].Width = Conversions.ToInteger(Support.TwipsToPixelsX(Support.PixelsToTwipsX(lvwSelectedAccounts.Width) * 0.4));
        }

        private void SetOrphanedSidListView()
        {
            // The orphaned-SID list starts disabled; this method only disables it.
            lvwOrphanedSids.Enabled = false;
        }

        /// <summary>
        /// Despite the name, this disables the permission tree, both access-type radio buttons and
        /// Advanced Permissions, so they start unusable until other code enables them.
        /// </summary>
        private void SetCopyToAccountsListView()
        {
            AdvanceSettingsViewOptionsTree.Enabled = false;
            AccessAllowedRadioButton.Enabled = false;
            AccessDeniedRadioBtn.Enabled = false;
            cmdAdvancedPermissions.Enabled = false;
        }

        /// <summary>
        /// Handles Next. It validates the current step and returns early with a message on failure,
        /// leaving _currentFrame unchanged. It advances only when the current step passes.
        /// </summary>
        private void cmdCancel_Click(object eventSender, EventArgs eventArgs)
        {
            // Resets the VB Err state so a logged error reflects this call and not an earlier one.
            ProjectData.ClearProjectError();

            try
            {
                object vntReportTypeInfo = null;
                // Runs on every press, before validation, so it is emptied even when the step then
                // fails its check.
                CheckExistingFolderOptions.RemoveAll();

                // The checks are keyed only by _currentFrame. Step 5 has no check, and step 6
                // checks only the template name.
                if (_currentFrame == 1)
                {
                    // The non-short-circuit | evaluates both Checked values. Neither has side
                    // effects, so the result is the same as ||.
                    if (!(RevokeSelectradiobtn.Checked | RevokeAllRadioBtn.Checked))
                    {
                        MessageBox.Show("Select a revoke option", mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information);
                        return;
                    }
                }
                else if (_currentFrame == 2)
                {
                    if (lvwFolders.Items.Count == 0)
                    {
                        MessageBox.Show("Add at least one shared folder/file", mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information);
                        return;
                    }
                }
                else if (_currentFrame == 3)
                {
                    // With Revoke All chosen, step 3 needs no account selection and passes at
                    // once.
                    if (RevokeSelectradiobtn.Checked)
                    {

                        // At least one of the three account options must be ticked. In mode 0 that
                        // is the whole check.
                        if (AccountCheckBox.Checked | AuthenticatedUsersCheckBox.Checked | CreatorOwnerCheckBox.Checked)
                        {

                            if (RevokeMode == 1)
                            {
                                // Because this is an if/else-if, the orphaned-SID check runs only
                                // when this account check passes. Either Account is unticked or
                                // the account list has items.
                                if (AccountCheckBox.Checked && lvwSelectedAccounts.Items.Count == 0)
                                {
                                    MessageBox.Show("Add at least one account for revoking permissions", mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information);
                                    return;
                                }
                                else if (CreatorOwnerCheckBox.Checked & SelectedOrphanedSID.Count == 0)
                                {
                                    MessageBox.Show("Select at least one orphaned SID for revoking permissions", mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information);
                                    return;
                                }
                            }
                        }
                        else
                        {
                            MessageBox.Show("Select an account selection option ", mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information);
                            return;
                        }
                    }
                }
                else if (_currentFrame == 4)
                {
                    // Either permission option passes in mode 0. Only mode 1 with the single
                    // option runs the detailed permission checks.
                    if (MultipleRadioBtn.Checked | SingleRadioBtn.Checked)
                    {
                        if (RevokeMode == 1)
                        {
                            if (SingleRadioBtn.Checked)
                            {
                                // Copied into a TreeView local because a ref argument must match
                                // the parameter type exactly, then cast back to
                                // Treeviewandcheckbox after the call. The returned bool says
                                // whether any permission was ticked.
                                TreeView objPermissionTree = AdvanceSettingsViewOptionsTree;
                                bool blnPermissionSelected = SetPermissionList1checkbox(ref objPermissionTree);
                                AdvanceSettingsViewOptionsTree = (Treeviewandcheckbox)objPermissionTree;
                                if (blnPermissionSelected)
                                {
                                    if (!(AccessAllowedRadioButton.Checked | AccessDeniedRadioBtn.Checked))
                                    {
                                        MessageBox.Show("Select at least one access control type", mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information);
                                        return;
                                    }
                                    // The failure case is advanced permissions chosen in the tree
                                    // with none actually added.
                                    if (IsAdvPermissionSelected(AdvanceSettingsViewOptionsTree) && !IsAdvPermissionsAdded(AdvanceSettingsViewOptionsTree))
                                    {
                                        MessageBox.Show("Select at least one advanced permission", mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information);
                                        return;
                                    }
                                }
                                else
                                {
                                    MessageBox.Show("Select at least one permission", mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information);
                                    return;
                                }
                            }
                        }
                    }
                    else
                    {
                        MessageBox.Show("Select a permission option", mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information);
                        return;
                    }
                }
                else if (_currentFrame == 6)
                {
                    // A loaded search skips this check. An empty or all-space name also skips it,
                    // since saving a template is optional.
                    if (!IsSearchLoaded)
                    {
                        if (!txtTemplateName.Text.Trim().Equals(""))
                        {
                            // ChkTemplate returning false is treated as the name already existing.
                            if (!ChkTemplate(txtTemplateName.Text.Trim()))
                            {
                                MessageBox.Show("Template already exists.", mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information);
                                return;
                            }
                        }
                    }
                }

                // If the folder-path box has focus and holds non-blank text, Next adds that path
                // as a folder and stays on the current step. The step does not advance and
                // ToggleFrames is not called.
                if (this.ActiveControl != null && Operators.CompareString(Strings.LCase(this.ActiveControl.Name), "txtfolderpath", false) == 0 && Strings.Len(Strings.Trim(txtFolderPath.Text)) != 0)
                {
                    cmdAddFolder_Click(cmdAddFolder, new EventArgs());
                }
                else
                {
                    // _finalFrame is 6, so the advance stops at 6. Step 6's check still runs on
                    // every press there.
                    if (_currentFrame < _finalFrame)
                    {
                        // _currentFrame is capped at _finalFrame. Later presses on the last step redraw that step
                        // without moving forward.
                        _currentFrame = Conversions.ToShort(_currentFrame + 1);
                    }
                    // Back becomes usable once any advance has been attempted past validation,
                    // including the repeat presses at the last step.
                    cmdOK.Enabled = true;
                    ToggleFrames();
                }
            }
            catch (Exception exc)
            {
                ProjectData.SetProjectError(exc);
                Exception exp = exc;
                mGlob.WriteToLog(Information.Err().Number, Information.Err().Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "cmdCancel_Click");
                ProjectData.ClearProjectError();
            }
        }

        /// <summary>
        /// Setting IsDialogCancelled before Close makes FormClosing ask for confirmation. If the
        /// user answers No, the flag stays set and the form stays open.
        /// </summary>
        private void cmdClose_Click(Object sender, EventArgs e)
        {
            _permissionManagerInfo.IsDialogCancelled = true;
            Close();
        }

        /// <summary>
        /// Rebuilds the tree with two root nodes whose key and text are both "shares" and "dc", so
        /// they can be found by those keys. Clearing first stops repeat calls from adding
        /// duplicates.
        /// </summary>
        private void setupTreeview(ref TreeView TextBoxControl1)
        {
            TextBoxControl1.Nodes.Clear();
            TextBoxControl1.Nodes.Add("shares", "shares");
            TextBoxControl1.Nodes.Add("dc", "dc");

        }

        #endregion
    }
}
