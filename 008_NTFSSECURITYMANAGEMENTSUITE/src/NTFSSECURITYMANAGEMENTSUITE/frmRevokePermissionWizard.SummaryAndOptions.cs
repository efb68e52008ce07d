/*
 * Backs the summary, options and run steps of a wizard that revokes NTFS permissions from shared
 * folders and files. Explicit ACL entries on the listed paths fill the accounts list, and a
 * formatted summary of the chosen options is written to rtbSummary. Radio and check handlers keep
 * RevokeMode and the enabled state of the permission controls in step with the user's choices.
 * Share paths from a saved profile are added after each host's domain is resolved. On execute, the
 * form's fields and control states are copied into a new PermissionManagerinfo, passed to
 * PermissionAnalyser.Collect("RevokeReport"), and shown in a new report window.
 */
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Runtime.CompilerServices;
using System.Security.AccessControl;
using System.Security.Principal;
using System.Windows.Forms;
namespace NTFSSECURITYMANAGEMENTSUITE
{
    public partial class frmRevokePermissionWizard : System.Windows.Forms.Form
    {
        /// <summary>
        /// Rebuilds lvwSelectedAccounts with one row for each explicit access rule found on each
        /// path listed in objlistview. The row key is the path and the row text is the resolved
        /// account name, so an account that holds rules on several paths, or several rules on one
        /// path, appears once per rule. The ref parameter is only read.
        /// </summary>
        private void AddallAccountofSelectedSharetolist(ref ListView objlistview)
        {
            // Clearing first makes each call replace the list rather than add to it.
            lvwSelectedAccounts.Items.Clear();
            System.IO.DirectoryInfo objDirectoryInfo;
            System.IO.FileInfo objFileInfo;
            // Any exception, such as a path that cannot be read, is logged and ends the whole
            // loop. Rows already added stay in the list.
            try
            {
                int i;
                FileSystemAccessRule objAccessRule;

                // With an empty source list loopTo is -1 and the loop body never runs.
                int loopTo = objlistview.Items.Count - 1;
                for (i = 0; i <= loopTo; i++)
                {
                    // sPath and GStr_ServerName are form fields, so after the call they hold the
                    // values for the last path processed.
                    sPath = objlistview.Items[i].Text;
                    // The host name is passed to TranslateAccountSid so that SIDs are resolved
                    // against the machine that holds the share. A path without a leading \\ gives
                    // an empty string here.
                    GStr_ServerName = GetServerNameFromUNCPath(sPath);
                    // Anything that is not an existing directory is treated as a file. A path that
                    // is neither makes File.GetAccessControl throw, which the catch below handles.
                    if (System.IO.Directory.Exists(sPath))
                    {
                        objDirectoryInfo = new System.IO.DirectoryInfo(sPath);
                        // Only the Access section (the DACL) is read, which is all GetAccessRules
                        // needs.
                        objDirectorySecurity = System.IO.Directory.GetAccessControl(sPath, System.Security.AccessControl.AccessControlSections.Access);
                        // "is object" is a null test on the returned rule collection.
                        if (objDirectorySecurity.GetAccessRules(true, true, typeof(SecurityIdentifier)) is object)
                        {
                            // Rules are requested as SecurityIdentifier values, which makes the
                            // cast to SecurityIdentifier below valid. Both explicit and inherited
                            // rules are returned here.
                            foreach (FileSystemAccessRule currentLoopVariable in objDirectorySecurity.GetAccessRules(true, true, typeof(SecurityIdentifier)))
                            {
                                objAccessRule = currentLoopVariable;
                                // Inherited rules are filtered out, so only explicit entries reach
                                // the list.
                                if (objAccessRule.IsInherited == false)
                                {
                                    // sDomain and blnUpdateUnknownSDDLList are passed by ref, so
                                    // this call can change those form fields for every rule it
                                    // translates.
                                    sAccount = NTFSSecurityManagementSuiteCommon.mGlob.TranslateAccountSid((SecurityIdentifier)objAccessRule.IdentityReference, GStr_ServerName, ref sDomain, ref blnUpdateUnknownSDDLList);
                                    lvwSelectedAccounts.Items.Add(sPath, sAccount, " ");
                                }
                            }
                        }
                    }
                    else
                    {
                        objFileInfo = new System.IO.FileInfo(sPath);
                        oFileSecurity = System.IO.File.GetAccessControl(sPath, System.Security.AccessControl.AccessControlSections.Access);
                        if (oFileSecurity.GetAccessRules(true, true, typeof(SecurityIdentifier)) is object)
                        {
                            // This query passes false for includeInherited, so only explicit rules
                            // come back. The IsInherited test below therefore passes for every
                            // rule returned on this branch.
                            foreach (FileSystemAccessRule currentLoopVariable1 in oFileSecurity.GetAccessRules(true, false, typeof(SecurityIdentifier)))
                            {
                                objAccessRule = currentLoopVariable1;
                                if (objAccessRule.IsInherited == false)
                                {
                                    sAccount = NTFSSecurityManagementSuiteCommon.mGlob.TranslateAccountSid((SecurityIdentifier)objAccessRule.IdentityReference, GStr_ServerName, ref sDomain, ref blnUpdateUnknownSDDLList);
                                    lvwSelectedAccounts.Items.Add(sPath, sAccount, " ");
                                }
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                System.Exception exc = ex;
                // The exception is not rethrown, so the caller carries on with whatever rows were
                // added before the failure.
                NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Information.Err().Number, Information.Err().Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "AddallAccountofSelectedSharetolist");
            }
        }

        /// <summary>
        /// Writes rtbSummary as bold headings and normal lines in this order: revoke mode,
        /// sub-folder and filter options, the selected paths, then the account and permission
        /// choices for specific mode only. As a side effect it copies both search-string lists onto
        /// objPermissionManagerinfo.
        /// </summary>
        private void LoadSummary()
        {
            try
            {
                int i;
                string sPermission, sfolder, sSID, sAccount; ;
                ListViewItem objlistviewitem;
                // Clearing first stops repeat calls, such as a return to this wizard page, from
                // stacking copies of the summary.
                rtbSummary.Clear();
                NtfsSecurityReports.ReportHelpers.MakeBold("\r\n", rtbSummary);
                NtfsSecurityReports.ReportHelpers.MakeBold("Selected Revoke Mode:" + "\r\n", rtbSummary);
                // RevokeMode 0 means revoke all accounts and 1 means revoke selected ones. The
                // rdbAll and rdbSpecific handlers keep it in step.
                if (RevokeMode == 0)
                    NtfsSecurityReports.ReportHelpers.MakeNormal("Revoke all existing accounts and their permissions from the selected shared folder(s)/file(s)." + "\r\n", rtbSummary);
                else
                    NtfsSecurityReports.ReportHelpers.MakeNormal("Revoke the selected set of accounts and their permissions from the selected shared folder(s)/file(s)." + "\r\n", rtbSummary);
                if (chkIncludeSubFolder.Checked == true)
                    NtfsSecurityReports.ReportHelpers.MakeNormal("Apply to sub-folders." + "\r\n", rtbSummary);
                i = 0;
                // The list is assigned even when it is empty, so objPermissionManagerinfo always
                // receives the current lists.
                objPermissionManagerinfo.SearchStartStringList = SearchStartStringlist;
                if (SearchStartStringlist.Count != 0)
                {
                    NtfsSecurityReports.ReportHelpers.MakeNormal("Revoke sub-folders that starts with: \r\n", rtbSummary);
                    // Numbering restarts at 1 for each list. For example, the entries "Data" and
                    // "Temp" print as "1. Data" and "2. Temp".
                    i = 1;
                    foreach (var sfolder_loopVariable in SearchStartStringlist)
                    {
                        sfolder = sfolder_loopVariable;
                        NtfsSecurityReports.ReportHelpers.MakeNormal(Conversions.ToString(i) + "." + Strings.Space(1) + sfolder + "\r\n", rtbSummary);
                        i = i + 1;
                    }
                }

                objPermissionManagerinfo.SearchEndStringList = SearchEndStringlist;
                if (SearchEndStringlist.Count != 0)
                {
                    NtfsSecurityReports.ReportHelpers.MakeNormal("Revoke sub-folders that ends with: \r\n", rtbSummary);
                    i = 1;
                    foreach (var sfolder_loopVariable in SearchEndStringlist)
                    {
                        sfolder = sfolder_loopVariable;
                        NtfsSecurityReports.ReportHelpers.MakeNormal(Conversions.ToString(i) + "." + Strings.Space(1) + sfolder + "\r\n", rtbSummary);
                        i = i + 1;
                    }
                }
                // The four level flags are checked in a fixed order: up to, on, after, then leaf.
                // Only the first true flag is reported, and if none is set no level line is
                // written. Subfolderlevel and RevokeSuffix are joined with no separator between
                // them.
                if (ApplyUptoNlevel == true)
                    NtfsSecurityReports.ReportHelpers.MakeNormal("Apply upto " + Subfolderlevel + RevokeSuffix + " level(s) of sub-folder(s) in the shared folder" + "\r\n", rtbSummary);
                else if (ApplyonNlevel == true)
                    NtfsSecurityReports.ReportHelpers.MakeNormal("Apply only on " + Subfolderlevel + RevokeSuffix + " level of sub-folder(s) in the shared folder" + "\r\n", rtbSummary);
                else if (ApplyafterNlevel == true)
                    NtfsSecurityReports.ReportHelpers.MakeNormal("Apply after " + Subfolderlevel + RevokeSuffix + " level(s) of sub-folder(s) in the shared folder" + "\r\n", rtbSummary);
                else if (ApplyLeafNodes == true)
                    NtfsSecurityReports.ReportHelpers.MakeNormal("Revoke accounts only from all leaf nodes in the shared folder" + "\r\n", rtbSummary);
                if (chkIncludeFiles.Checked == true)
                    NtfsSecurityReports.ReportHelpers.MakeNormal("Include files present inside folders. " + "\r\n", rtbSummary);
                NtfsSecurityReports.ReportHelpers.MakeBold("\r\n", rtbSummary);
                NtfsSecurityReports.ReportHelpers.MakeBold("Selected shared folder(s)/file(s):" + "\r\n", rtbSummary);
                int loopTo = lvwFolders.Items.Count - 1;
                // i starts at zero, so i + 1 is printed and the first folder shows as "1.".
                for (i = 0; i <= loopTo; i++)
                {
                    sfolder = lvwFolders.Items[i].Text;
                    NtfsSecurityReports.ReportHelpers.MakeNormal(Conversions.ToString(i + 1) + "." + Strings.Space(1) + sfolder + "\r\n", rtbSummary);
                }
                // In revoke-all mode the summary ends here, and no account or permission sections
                // are written.
                if (RevokeMode == 0)
                    return;
                NtfsSecurityReports.ReportHelpers.MakeBold("\r\n", rtbSummary);
                NtfsSecurityReports.ReportHelpers.MakeBold("Accounts selection mode:" + "\r\n", rtbSummary);
                // Checked radAllAccounts wins, then orphaned-SID mode. Every other state,
                // including radselectedAccounts, lists the rows of lvwSelectedAccounts.
                if (radAllAccounts.Checked == true)
                    NtfsSecurityReports.ReportHelpers.MakeNormal("All existing explicit accounts." + "\r\n", rtbSummary);
                else if (optOrphanedSIDRemoval.Checked == true)
                {
                    NtfsSecurityReports.ReportHelpers.MakeNormal("Orphaned SIDs." + "\r\n", rtbSummary);
                    NtfsSecurityReports.ReportHelpers.MakeBold("\r\n", rtbSummary);
                    NtfsSecurityReports.ReportHelpers.MakeBold("SIDs:" + "\r\n", rtbSummary);
                    i = 1;
                    // Each orphaned SID string is printed as it is stored, without translation to
                    // an account name.
                    foreach (var sSID_loopVariable in SelectedOrphanedSID)
                    {
                        sSID = sSID_loopVariable;
                        NtfsSecurityReports.ReportHelpers.MakeNormal(Conversions.ToString(i) + "." + Strings.Space(1) + sSID + "\r\n", rtbSummary);
                        i = i + 1;
                    }
                }
                else
                {
                    NtfsSecurityReports.ReportHelpers.MakeNormal("Selected accounts." + "\r\n", rtbSummary);
                    NtfsSecurityReports.ReportHelpers.MakeBold("\r\n", rtbSummary);
                    NtfsSecurityReports.ReportHelpers.MakeBold("Accounts:" + "\r\n", rtbSummary);
                    i = 1;
                    foreach (ListViewItem objlistviewitem_loopVariable in lvwSelectedAccounts.Items)
                    {
                        objlistviewitem = objlistviewitem_loopVariable;
                        // The row text is trimmed before printing. An account listed for several
                        // paths is printed once per row.
                        sAccount = objlistviewitem.Text.Trim();
                        NtfsSecurityReports.ReportHelpers.MakeNormal(Conversions.ToString(i) + "." + Strings.Space(1) + sAccount + "\r\n", rtbSummary);
                        i = i + 1;
                    }
                }

                NtfsSecurityReports.ReportHelpers.MakeBold("\r\n", rtbSummary);
                NtfsSecurityReports.ReportHelpers.MakeBold("Permissions selection mode:" + "\r\n", rtbSummary);
                // With chkAppyDACL unchecked, the else branch at the end reports "All existing
                // permissions" and skips the permission list and the Allow/Deny section.
                if (chkAppyDACL.Checked == true)
                {
                    if (chkExactPermissionMatch.Checked == true)
                        NtfsSecurityReports.ReportHelpers.MakeNormal("Selected permissions with exact permissions match" + "\r\n", rtbSummary);
                    else
                        NtfsSecurityReports.ReportHelpers.MakeNormal("Selected permissions" + "\r\n", rtbSummary);
                    // The Permissions heading appears only when at least one permission is
                    // selected.
                    if (ApplyPermissionList.Count > 0)
                    {
                        NtfsSecurityReports.ReportHelpers.MakeBold("\r\n", rtbSummary);
                        NtfsSecurityReports.ReportHelpers.MakeBold("Permissions:" + "\r\n", rtbSummary);
                        i = 1;
                        foreach (var sPermission_loopVariable in ApplyPermissionList)
                        {
                            sPermission = sPermission_loopVariable;
                            NtfsSecurityReports.ReportHelpers.MakeNormal(Conversions.ToString(i) + "." + Strings.Space(1) + sPermission + "\r\n", rtbSummary);
                            i = i + 1;
                        }
                    }

                    NtfsSecurityReports.ReportHelpers.MakeBold("\r\n", rtbSummary);
                    NtfsSecurityReports.ReportHelpers.MakeBold("Access control type:" + "\r\n", rtbSummary);
                    // The case with both boxes checked is tested first, so optAllow and optDeny
                    // can both be checked at once. If neither is checked, the heading is written
                    // with no line under it.
                    if (optAllow.Checked && optDeny.Checked)
                        NtfsSecurityReports.ReportHelpers.MakeNormal("Allow and Deny" + "\r\n", rtbSummary);
                    else if (optAllow.Checked)
                        NtfsSecurityReports.ReportHelpers.MakeNormal("Allow" + "\r\n", rtbSummary);
                    else if (optDeny.Checked)
                        NtfsSecurityReports.ReportHelpers.MakeNormal("Deny" + "\r\n", rtbSummary);
                }

                else
                    NtfsSecurityReports.ReportHelpers.MakeNormal("All existing permissions" + "\r\n", rtbSummary);
            }
            catch (Exception ex)
            {
                System.Exception exc = ex;
                // On failure the exception is logged and rtbSummary keeps whatever was written
                // before it.
                NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Information.Err().Number, Information.Err().Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "LoadSummary");
            }
        }

        /// <summary>
        /// Returns the host part of a UNC path. For example, \\fs1\share\dir loses its first two
        /// characters to become fs1\share\dir, which is split on backslashes, and element 0, "fs1",
        /// is returned. A path without a leading \\ returns an empty string. A null path throws
        /// inside the try, is logged, and also returns an empty string.
        /// </summary>
        public string GetServerNameFromUNCPath(string ShareFolderUNCPath)
        {
            string ServerName = string.Empty;
            try
            {
                if (ShareFolderUNCPath.StartsWith(@"\\"))
                {
                    ServerName = ShareFolderUNCPath.Remove(0, 2);
                    // A limit of -1 means no cap on the number of pieces. Binary compare makes the
                    // match case-sensitive, which has no effect for a backslash.
                    string[] arrtemp = Strings.Split(ServerName, @"\", -1, Constants.vbBinaryCompare);
                    ServerName = arrtemp[0];
                }
            }
            catch (Exception ex)
            {
                System.Exception exc = ex;
                NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Information.Err().Number, Information.Err().Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "GetServerNameFromUNCPath");
            }

            return ServerName;
        }

        /// <summary>
        /// This handler and rdbAll_CheckedChanged set RevokeMode to the same value from opposite
        /// sides. Whichever of the pair raises CheckedChanged, RevokeMode ends as 1 when
        /// rdbSpecific is checked and 0 otherwise.
        /// </summary>
        private void rdbSpecific_CheckedChanged(object sender, EventArgs e)
        {
            if (rdbSpecific.Checked)
            {
                RevokeMode = 1;
            }

            else
            {
                RevokeMode = 0;
            }
        }

        private void rdbAll_CheckedChanged(object sender, EventArgs e)
        {
            if (rdbAll.Checked)
            {
                RevokeMode = 0;
            }

            else
            {
                RevokeMode = 1;
            }
        }

        /// <summary>
        /// Builds a new PermissionManagerinfo from the current controls and form fields, runs the
        /// analyser with it, then opens a report form. The summary page's objPermissionManagerinfo
        /// is not reused here.
        /// </summary>
        private void cmdExec_Click(object sender, EventArgs e)
        {
            int i;

            frmManagerReport objreport = null;
            NTFSManagerAnalyser.PermissionAnalyser objpermissionAnalyzer = null;
            NTFSSecurityManagementSuiteCommon.PermissionManagerinfo objpermission = null;
            System.Collections.Generic.List<string> objSharedfolderList = new System.Collections.Generic.List<string>();
            System.Collections.Generic.List<string> objSeletedAccounts = new System.Collections.Generic.List<string>();
            string sOutPutFolder = string.Empty;
            int loopTo = lvwFolders.Items.Count - 1;
            // Paths are trimmed before they are handed to the analyser.
            for (i = 0; i <= loopTo; i++)
                objSharedfolderList.Add(lvwFolders.Items[i].Text.Trim());
            objpermissionAnalyzer = new NTFSManagerAnalyser.PermissionAnalyser();
            objpermission = new NTFSSecurityManagementSuiteCommon.PermissionManagerinfo();
            // SelectedAccounts is assigned only in specific mode. In revoke-all mode it keeps
            // whatever value a new PermissionManagerinfo starts with.
            if (rdbSpecific.Checked == true)
            {
                int loopTo1 = lvwSelectedAccounts.Items.Count - 1;
                for (i = 0; i <= loopTo1; i++)
                    objSeletedAccounts.Add(lvwSelectedAccounts.Items[i].Text.Trim());
                objpermission.SelectedAccounts = objSeletedAccounts;
            }

            objpermission.SharedFolderList = objSharedfolderList;
            // IIf returns a boxed object, so ToBoolean unboxes it. The result equals the Checked
            // value.
            objpermission.RemoveAllAccount = Conversions.ToBoolean(Interaction.IIf(rdbAll.Checked, true, false));
            objpermission.RemoveSelectedAccount = Conversions.ToBoolean(Interaction.IIf(rdbSpecific.Checked, true, false));
            objpermission.RemoveoptionAllAccount = Conversions.ToBoolean(Interaction.IIf(radAllAccounts.Checked, true, false));
            objpermission.RemoveoptionselectedAccount = Conversions.ToBoolean(Interaction.IIf(radselectedAccounts.Checked, true, false));
            // Comparing with CheckState.Checked treats an indeterminate box as false.
            objpermission.ApplySubDirs = Conversions.ToBoolean(Interaction.IIf(chkIncludeSubFolder.CheckState == CheckState.Checked, true, false));
            objpermission.ApplySubFiles = Conversions.ToBoolean(Interaction.IIf(chkIncludeFiles.CheckState == CheckState.Checked, true, false));
            objpermission.Subfolderlevel = Subfolderlevel;
            objpermission.IncludeLevels = IncludeLevels;
            objpermission.ApplyUptoNlevel = ApplyUptoNlevel;
            objpermission.ApplyLeafNodes = ApplyLeafNodes;
            objpermission.ApplyonNlevel = ApplyonNlevel;
            objpermission.ApplyafterNlevel = ApplyafterNlevel;
            objpermission.SearchStartStringList = SearchStartStringlist;
            objpermission.SearchEndStringList = SearchEndStringlist;
            objpermission.RemoveOrphanedAccount = Conversions.ToBoolean(Interaction.IIf(optOrphanedSIDRemoval.Checked, true, false));
            objpermission.OrphanedSID = SelectedOrphanedSID;
            {
                // withBlock is a ref alias of objpermissionAnalyzer, so setting it to null on the
                // last line of this block also nulls objpermissionAnalyzer itself.
                ref var withBlock = ref objpermissionAnalyzer;
                // The selection object is assigned before Collect runs, so Collect is called with
                // this click's settings in place.
                withBlock.BRSelectionInfoObject = objpermission;
                withBlock.Collect("RevokeReport");
                withBlock = null;
            }

            objpermissionAnalyzer = null;
            objreport = new frmManagerReport();
            // The grid is filled before Show, so the report window already has its data when it
            // first appears.
            objreport.FillDataReportonGrid();
            objreport.Show();
            objreport.BringToFront();
        }

        /// <summary>
        /// Only enables the permission controls. Disabling them is done by
        /// chkAllPermission_CheckedChanged, and unchecking this box does nothing here.
        /// </summary>
        private void chkAppyDACL_CheckedChanged(object sender, EventArgs e)
        {
            if (chkAppyDACL.Checked)
            {
                tvwpermissionUpperPart.Enabled = true;
                optAllow.Enabled = true;
                optDeny.Enabled = true;
                chkExactPermissionMatch.Enabled = true;
            }
        }

        /// <summary>
        /// Besides disabling the permission controls, this clears the Allow, Deny and exact-match
        /// boxes and every tree check. No earlier permission choice is left selected behind the
        /// disabled controls.
        /// </summary>
        private void chkAllPermission_CheckedChanged(object sender, EventArgs e)
        {
            if (chkAllPermission.Checked)
            {
                tvwpermissionUpperPart.Enabled = false;
                optAllow.Enabled = false;
                optDeny.Enabled = false;
                chkExactPermissionMatch.Enabled = false;
                optAllow.Checked = false;
                optDeny.Checked = false;
                chkExactPermissionMatch.Checked = false;
                UncheckTreeViewNodes();
            }
        }

        /// <summary>
        /// Clears the check on every node of tvwpermissionUpperPart. It clears each root and then
        /// calls UncheckChildNodes to go down that root's subtree.
        /// </summary>
        private void UncheckTreeViewNodes()
        {
            try
            {
                foreach (TreeNode node in tvwpermissionUpperPart.Nodes)
                {
                    // Only checked nodes are assigned, so nodes that are already unchecked raise
                    // no TreeView check events.
                    if (node.Checked)
                    {
                        node.Checked = false;
                    }

                    UncheckChildNodes(node);
                }
            }
            finally
            {
            }
        }

        /// <summary>
        /// Clears checks depth first and recurses once for each level of the tree. A node with no
        /// children returns at once.
        /// </summary>
        private void UncheckChildNodes(TreeNode currentNode)
        {
            TreeNode childNode;
            if (currentNode.Nodes.Count > 0)
            {
                try
                {
                    foreach (TreeNode currentLoopVariable in currentNode.Nodes)
                    {
                        childNode = currentLoopVariable;
                        if (childNode.Checked)
                        {
                            childNode.Checked = false;
                        }

                        UncheckChildNodes(childNode);
                    }
                }
                finally
                {
                }
            }
        }

        /// <summary>
        /// Empties and disables the account list and resets the profile combo to its placeholder
        /// text. Checking radselectedAccounts later re-enables the list but does not refill it.
        /// </summary>
        private void radAllAccounts_CheckedChanged(object sender, EventArgs e)
        {
            if (radAllAccounts.Checked)
            {
                cmdSelectAccounts.Enabled = false;
                lvwSelectedAccounts.Items.Clear();
                lvwSelectedAccounts.Enabled = false;
                cboSavedAccountProfiles.Text = "--Select a Profile--";
            }
        }

        /// <summary>
        /// Copies of the tooltip and the combo are passed by ref to ShowTipForUserProfile and then
        /// written back to the field. The last line replaces the assignment just above it with the
        /// value returned through ctrl.
        /// </summary>
        private void cboSelectTemplate_MouseHover(object sender, EventArgs e)
        {
            System.Windows.Forms.ToolTip tip = toolTipProfile;
            IWin32Window ctrl = cboSavedAccountProfiles;
            ComboBox cboProfiles = cboSavedAccountProfiles;
            NtfsSecurityReports.ReportHelpers.ShowTipForUserProfile(tip, ref ctrl, ref cboProfiles);
            cboSavedAccountProfiles = cboProfiles;
            cboSavedAccountProfiles = (ComboBox)ctrl;
        }

        /// <summary>
        /// Re-enables account selection. The list stays empty until accounts are chosen again.
        /// </summary>
        private void radselectedAccounts_CheckedChanged(object sender, EventArgs e)
        {
            if (radselectedAccounts.Checked)
            {
                cmdSelectAccounts.Enabled = true;
                lvwSelectedAccounts.Enabled = true;
            }
        }

        /// <summary>
        /// Works the same way as cboSelectTemplate_MouseHover, but for cboSavedUserProfiiles.
        /// </summary>
        private void cboTemplates_MouseHover(object sender, EventArgs e)
        {
            System.Windows.Forms.ToolTip tip = toolTipProfile;
            IWin32Window ctrl = cboSavedUserProfiiles;
            ComboBox cboProfiles = cboSavedUserProfiiles;
            NtfsSecurityReports.ReportHelpers.ShowTipForUserProfile(tip, ref ctrl, ref cboProfiles);
            cboSavedUserProfiiles = cboProfiles;
            cboSavedUserProfiiles = (ComboBox)ctrl;
        }

        /// <summary>
        /// The profile combo is filled before base.OnLoad raises the Load event, so Load handlers
        /// already see the saved profiles.
        /// </summary>
        protected override void OnLoad(EventArgs e)
        {
            ComboBox comboBoxTextBox = cboSavedUserProfiiles;
            NtfsSecurityReports.ReportHelpers.LoadSavedShareProfiles(ref comboBoxTextBox);
            cboSavedUserProfiiles = comboBoxTextBox;
            base.OnLoad(e);
        }

        /// <summary>
        /// Loads the share list for the chosen profile into ProfileShares and starts the status
        /// updater's "AddProfileShares" process. ResetSelectedItems runs in every case, including
        /// when the placeholder or an empty entry is selected.
        /// </summary>
        private void cboSavedUserProfiiles_SelectedIndexChanged(object sender, EventArgs e)
        {
            System.Collections.Generic.List<NTFSSecurityManagementSuiteCommon.ShareDomainWrapper> shareDomainList = new System.Collections.Generic.List<NTFSSecurityManagementSuiteCommon.ShareDomainWrapper>();
            try
            {
                // Ordinal comparisons skip exactly the placeholder text and an empty selection.
                if (cboSavedUserProfiiles.Items.Count > 0 && !string.Equals(cboSavedUserProfiiles.Text.ToString(), "--Select a Profile--", StringComparison.Ordinal) && !string.Equals(cboSavedUserProfiiles.Text.ToString(), "", StringComparison.Ordinal))
                {
                    NtfsSecurityReports.ReportHelpers.GetSavedShareFolders(cboSavedUserProfiiles.Text, ref shareDomainList);

                    ProfileShares = shareDomainList;

                    objStatusUpdater.StartProcess(null, "AddProfileShares", null);
                }

                ResetSelectedItems();
            }
            catch (Exception ex)
            {
                System.Exception exc = ex;
                NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Information.Err().Number, Information.Err().Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "cboSavedUserProfiiles");
            }
        }

        /// <summary>
        /// Adds each profile share that passes checks to objListView. Trailing slash trimming, UNC
        /// validation, duplicate check against lvwFolders, domain lookup and existence check are
        /// done in that order. A failed UNC or domain check shows a message, resets the profile
        /// combo and returns, so later entries are skipped while earlier ones stay added.
        /// </summary>
        public void AddSharesFromProfile(ref ListView objListView, System.Collections.Generic.List<NTFSSecurityManagementSuiteCommon.ShareDomainWrapper> dctUserAccounts)
        {
            // IsFirstshare is passed by ref to AddfolderPathToList. If it comes back true, the
            // method stops at once. blnIsFirstShare is a separate form field that is only reset
            // here.
            bool IsFirstshare = default;
            string LscomputerName, LsDomain, LsDomainController, Lsmsg, LsPath;
            try
            {
                if (dctUserAccounts.Count > 0)
                {
                    LscomputerName = string.Empty;
                    LsDomain = string.Empty;
                    LsDomainController = string.Empty;
                    LsPath = string.Empty;
                    object objErr = null;
                    Lsmsg = string.Empty;
                    blnIsFirstShare = false;
                    foreach (var currentLoopVariable in dctUserAccounts)
                    {
                        var objShareDomain = currentLoopVariable;
                        objStatusUpdater.OnProcessStatusUpdate("Loading shares from the Scan profile");
                        LsPath = objShareDomain.SharePath;
                        blnIsFirstShare = false;
                        // A single trailing backslash is removed. For example, \\fs1\data\ becomes
                        // \\fs1\data. An empty path is left as it is, because Right returns an
                        // empty string.
                        if (string.Equals(Strings.Right(LsPath, 1), @"\", StringComparison.OrdinalIgnoreCase))
                        {
                            LsPath = Strings.Mid(LsPath, 1, Strings.Len(LsPath) - 1);
                        }

                        // LsPath is passed by ref, so the validator may rewrite it before the
                        // later checks use it.
                        if (!NtfsSecurityReports.ReportHelpers.IsValidUNCPath(ref LsPath))
                        {
                            Interaction.MsgBox("The shared folder/file UNC path is incorrect.", MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap);
                            cboSavedUserProfiiles.Text = "--Select a Profile--";
                            return;
                        }

                        ListView objFolderListView = lvwFolders;
                        // Duplicates are checked against lvwFolders, even though new items go to
                        // objListView. The list view is passed by ref and written back afterwards.
                        bool blnItemPresent = NtfsSecurityReports.ReportHelpers.ListItemPresent(ref objFolderListView, ref LsPath);
                        lvwFolders = objFolderListView;
                        // A path that is already listed is skipped silently and the loop moves on.
                        if (blnItemPresent)
                        {
                        }
                        else
                        {
                            // When GB_FullVersion is false and a computer name can be taken from
                            // the path, the domain lookup runs here first. The block below then
                            // runs the same lookup again for every path, whatever the version.
                            if (!NTFSSecurityManagementSuiteCommon.mGlob.GB_FullVersion && NTFSSecurityManagementSuiteCommon.mGlob.GetComputerNameFromUncPath(LsPath, ref LscomputerName))
                            {
                                // The form's window handle is passed along with the null
                                // arguments. On failure, objErr may carry error details to the
                                // else branch.
                                if (NTFSSecurityManagementSuiteCommon.mGlob.GetComputerDomainName(LscomputerName, null, null, true, this.Handle.ToInt32(), ref LsDomain, ref LsDomainController, ref objErr))
                                {
                                    // A lookup that succeeds but returns an empty domain is
                                    // treated as a failure.
                                    if (NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(LsDomain))
                                    {
                                        Interaction.MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap);
                                        cboSavedUserProfiiles.Text = "--Select a Profile--";
                                        return;
                                    }
                                }

                                else
                                {
                                    Lsmsg = "An unknown error occurred.";
                                    // The message is read from element 1 of objErr by late
                                    // binding. If objErr is null, the "unknown error" text is
                                    // kept.
                                    if (!Information.IsNothing(RuntimeHelpers.GetObjectValue(objErr)))
                                    {
                                        Lsmsg = Conversions.ToString(NewLateBinding.LateIndexGet(objErr, new object[] { 1 }, null));
                                        objErr = null;
                                    }

                                    Interaction.MsgBox("Unable to determine domain name to which the computer belongs." + "\r\n\r\n" + "The following error occurred while connecting to " + Strings.Trim(LscomputerName) + ":" + "\r\n" + Lsmsg, MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap);
                                    cboSavedUserProfiiles.Text = "--Select a Profile--";
                                    return;
                                }
                            }

                            // If no computer name can be taken from the path, the domain check is
                            // skipped and the path goes straight to the existence check.
                            if (NTFSSecurityManagementSuiteCommon.mGlob.GetComputerNameFromUncPath(LsPath, ref LscomputerName))
                            {
                                if (NTFSSecurityManagementSuiteCommon.mGlob.GetComputerDomainName(LscomputerName, null, null, true, this.Handle.ToInt32(), ref LsDomain, ref LsDomainController, ref objErr))
                                {
                                    if (NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(LsDomain))
                                    {
                                        Interaction.MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap);
                                        cboSavedUserProfiiles.Text = "--Select a Profile--";
                                        return;
                                    }
                                }

                                else
                                {
                                    Lsmsg = "An unknown error occurred.";
                                    if (!Information.IsNothing(RuntimeHelpers.GetObjectValue(objErr)))
                                    {
                                        Lsmsg = Conversions.ToString(NewLateBinding.LateIndexGet(objErr, new object[] { 1 }, null));
                                        objErr = null;
                                    }

                                    Interaction.MsgBox("Unable to determine domain name to which the computer belongs." + "\r\n\r\n" + "The following error occurred while connecting to " + Strings.Trim(LscomputerName) + ":" + "\r\n" + Lsmsg, MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap);
                                    cboSavedUserProfiiles.Text = "--Select a Profile--";
                                    return;
                                }
                            }

                            // The collection is created on first use, because it is passed by ref
                            // to AddfolderPathToList.
                            if (ListSourceServerNames is null)
                                ListSourceServerNames = new Microsoft.VisualBasic.Collection();
                            // The non-short-circuit & runs both tests. A path that is neither a
                            // folder nor a file only shows a message, and the loop continues,
                            // unlike the checks above, which return.
                            if (!Directory.Exists(LsPath) & !File.Exists(LsPath))
                            {
                                Interaction.MsgBox("Unable to access " + "\"" + LsPath + "\"", MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap);
                            }
                            else
                            {
                                // The wrapper's original SharePath, not the trimmed LsPath, and
                                // the profile's DomainName are passed on. Whatever
                                // AddfolderPathToList writes back is stored on the wrapper.
                                string sSharePath = objShareDomain.SharePath;
                                AddfolderPathToList(ref objListView, ref sSharePath, ref ListSourceServerNames, objShareDomain.DomainName, ref IsFirstshare);
                                objShareDomain.SharePath = sSharePath;
                                if (IsFirstshare)
                                {
                                    return;
                                }
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                System.Exception exc = ex;
                NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Information.Err().Number, Information.Err().Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "AddSharesFromProfile");
            }
        }

        /// <summary>
        /// The doubled backslashes in the C# literals display as \\ in the tooltip.
        /// </summary>
        private void txtFolderPath_MouseHover(object sender, EventArgs e)
        {
            ShowToolTip("Add shared folder/file UNC path to the list for which you" + "\r\n" + "would like to revoke permissions. The Share UNC path " + "\r\n" + " should be in the format '\\\\ComputerName\\SharedFolder'" + "\r\n" + "\r\n" + "Example. " + "\r\n" + "\\\\Rd01\\sample folder" + "\r\n" + "\\\\fs1.example\\test folder" + "\r\n", txtFolderPath, "Add UNC share path", ToolTipIcon.Info);
        }

        /// <summary>
        /// Reconfigures the shared toolTip1 on every call and shows it for 10000 ms, which is ten
        /// seconds. Setting tp to null only clears the local variable, not toolTip1.
        /// </summary>
        private void ShowToolTip(string sTooltipText, IWin32Window ctrl, string Title = "", ToolTipIcon img = ToolTipIcon.None)
        {
            System.Windows.Forms.ToolTip tp = toolTip1;
            tp.ToolTipTitle = Title;
            tp.ToolTipIcon = img;
            tp.ShowAlways = false;
            tp.IsBalloon = false;
            tp.BackColor = Color.AliceBlue;
            tp.Show(sTooltipText, ctrl, 10000);
            tp = null;
        }

        /// <summary>
        /// Uses the same ShowToolTip helper, anchored to the import button.
        /// </summary>
        private void cmdImportFolderUNCPathFromFile_MouseHover(object sender, EventArgs e)
        {
            ShowToolTip("The file should contain the UNC sharepath" + "\r\n" + "in the format '\\\\ComputerName\\SharedFolder' with each entry in a separate line." + "\r\n" + "\r\n" + "Example. " + "\r\n" + "\\\\fs1.example\\sample folder" + "\r\n" + "\\\\Rd01\\test folder" + "\r\n", cmdImportFolderUNCPathFromFile, "Import UNC sharepaths list", ToolTipIcon.Info);
        }
    }
}
