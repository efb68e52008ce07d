using NTFSSecurityManagementSuiteCommon;
using System;
using System.CodeDom.Compiler;
using System.ComponentModel;
using System.IO;
using System.Runtime.CompilerServices;
using System.Security.Principal;
using System.Windows.Forms;
using Pelvera.ActiveDirectory;
using Pelvera.DirectoryServices;
using Pelvera.Security.AccessControl;
using Pelvera.Windows.Application.UI;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace NTFSSECURITYMANAGEMENTSUITE
{
    public partial class frmGrantPermissionWizard : System.Windows.Forms.Form
    {

        public enum UserEnumMode
        {

            Server,

            ComputerProfile,

            UserGroupProfile
        }

        #region Custom methods

        public void AddSharesFromProfile(ref ListView objListView, System.Collections.Generic.List<ShareDomainWrapper> dctUserAccounts)
        {
            bool bListViewClosed = default;
            string strServerName = string.Empty;
            string strDomainName = string.Empty;
            string strDCName = string.Empty;
            object arrAny = null;
            string strError = string.Empty;
            try
            {
                if (dctUserAccounts.Count > 0)
                {
                    elc = false;

                    foreach (var item in dctUserAccounts)
                    {
                        objStatusUpdater.OnProcessStatusUpdate("Loading shares from the Scan profile");

                        string sAddress = item.SharePath;
                        elc = false;
                        if (Strings.Right(sAddress, 1) == @"\")
                        {
                            sAddress = Strings.Mid(sAddress, 1, Strings.Len(sAddress) - 1);
                        }

                        //Validate the path and continue processing if valid
                        if (!mFuncUtils.IsValidUNCPath(ref sAddress))
                        {
                            Interaction.MsgBox("The share/folder UNC path is incorrect.", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap);
                            cboProfiles.Text = "--Select a Profile--";
                            return;
                        }

                        ListView objFolderList = lvwFolders;
                        bool bItemPresent = mFuncUtils.ListItemPresent(ref objFolderList, ref sAddress);
                        lvwFolders = objFolderList;
                        if (bItemPresent)
                        {
                            //found
                        }
                        else
                        {
                            //determine domain to which a computer belongs...
                            if (mGlob.GB_FullVersion == false)
                            {
                                if (mFuncUtils.GetComputerNameFromUncPath(sAddress, ref strServerName))
                                {
                                    bool boolGetDC = true;
                                    var result = Handle;
                                    if (mFuncUtils.GetComputerDomainName(strServerName, null, null, boolGetDC, result.ToInt32(), ref strDomainName, ref strDCName, ref arrAny))
                                    {
                                        if (mFuncUtils.ISEmpty(strDomainName))
                                        {
                                            Interaction.MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap);
                                            cboProfiles.Text = "--Select a Profile--";
                                            return;
                                        }
                                    }
                                    else
                                    {
                                        strError = "An unknown error occurred.";
                                        if (!(arrAny == null))
                                        {
                                            strError = Conversions.ToString(NewLateBinding.LateIndexGet(arrAny, new object[] { 1 }, null));
                                            arrAny = null;
                                        }
                                        Interaction.MsgBox("Unable to determine domain name to which the computer belongs.\r\n\r\n" + "The following error occurred while connecting to " + Strings.Trim(strServerName) + ":" + "\r\n" + strError, MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap);
                                        cboProfiles.Text = "--Select a Profile--";
                                        return;
                                    }
                                }
                            }

                            if (mFuncUtils.GetComputerNameFromUncPath(sAddress, ref strServerName))
                            {
                                bool boolGetDC = true;
                                var result = Handle;
                                if (mFuncUtils.GetComputerDomainName(strServerName, null, null, boolGetDC, result.ToInt32(), ref strDomainName, ref strDCName, ref arrAny) == true)
                                {
                                    if (mFuncUtils.ISEmpty(strDomainName))
                                    {
                                        Interaction.MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap);
                                        cboProfiles.Text = "--Select a Profile--";
                                        return;
                                    }
                                }
                                else
                                {
                                    strError = "An unknown error occurred.";
                                    if (!(arrAny == null))
                                    {
                                        strError = Conversions.ToString(NewLateBinding.LateIndexGet(arrAny, new object[] { 1 }, null));
                                        arrAny = null;
                                    }

                                    Interaction.MsgBox("Unable to determine domain name to which the computer belongs.\r\n\r\n" + "The following error occurred while connecting to " + Strings.Trim(strServerName) + ":" + "\r\n" + strError, MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap);
                                    cboProfiles.Text = "--Select a Profile--";
                                    return;
                                }
                            }

                            if (ListSourceServerNames == null)
                            {
                                ListSourceServerNames = new Collection();
                            }

                            if (!Directory.Exists(sAddress) & !File.Exists(sAddress))
                            {
                                Interaction.MsgBox("Unable to access \"" + sAddress + "\"", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap);
                            }
                            else
                            {
                                ShareDomainWrapper objShare = item;
                                string strSharePath = objShare.SharePath;
                                AddContentsInListview(ref objListView, ref strSharePath, ref ListSourceServerNames, item.DomainName, ref bListViewClosed);
                                objShare.SharePath = strSharePath;
                                if (bListViewClosed)
                                {
                                    return;
                                }
                            }
                        }
                    }
                }
            }
            catch (Exception exc)
            {
                ProjectData.SetProjectError(exc);
                mGlob.WriteToLog(Information.Err().Number, Information.Err().Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "AddSharesFromProfile");
                ProjectData.ClearProjectError();
            }
        }

        private void chkCreateAudit_CheckedChanged(object eventSender, EventArgs eventArgs)
        {
            if (chkCreateAudit.CheckState == CheckState.Checked)
            {
                chkAuditParameters.Enabled = true;
                ClearAuditCheckBoxes();
            }
            else
            {
                chkAuditParameters.Enabled = false;
                ClearAuditCheckBoxes();
            }
        }

        private void ClearAuditCheckBoxes()
        {
            chkSuccess.Checked = false;
            chkFailed.Checked = false;
            chkReadAudit.Checked = false;
            chkModifyAudit.Checked = false;
            chkScopeAudit.Enabled = false;
        }

        private void tvAssign_BeforeCheck(object eventSender, TreeViewEventArgs eventArgs)
        {
            TreeNode objSendingNode = null;

            if (eventArgs.Action != TreeViewAction.Unknown)
            {
                objSendingNode = eventArgs.Node;

                foreach (TreeNode OldNode in tvAssign.Nodes)
                {
                    if (string.Equals(eventArgs.Node.Text, OldNode.Text, System.StringComparison.InvariantCultureIgnoreCase))
                    {
                        if (OldNode.Checked)
                        {
                            UncheckChildren(OldNode);
                        }
                        else
                        {
                            CheckChildren(OldNode);
                        }
                    }
                    if (OldNode.Checked)
                    {
                        UncheckChildren(OldNode);
                    }
                }

                if (LPt7p)
                {
                    LPt7p = false; return;
                }
            }
        }

        private void tvAssign_AfterCheck(object eventSender, EventArgs eventArgs)
        {

        }

        private void chkInheritSub_CheckedChanged(object eventSender, EventArgs eventArgs)
        {
            if (chkInherit.Checked)
            {
                chkSubfoldersAndFiles.Enabled = true;
                chkNonInheritedToo.Enabled = false;
                chkNonInheritedToo.Checked = false;
            }
            else if (!chkInherit.Checked)
            {
                chkNonInheritedToo.Enabled = true;
                chkSubfoldersAndFiles.Enabled = false;
            }
        }

        private void chkNonInheritedToo_MouseHover(object eventSender, EventArgs eventArgs)
        {
            IWin32Window objControl = chkInherit;
            ToolTipIcon objIcon = ToolTipIcon.Info;
            ShowToolTip(
                "This option will grant permissions on subfolders and files that do not have inheritance set " +
                "(non-inherited folders and files) with respect to the above options.\r\n" +
                "Note: If this option is checked, the subfolders and files must have the applicable rights " +
                "for the owner or the currently logged on user to perform this operation.",
                ref objControl, "Assignment Rule", ref objIcon);
        }

        #endregion

    }
}
