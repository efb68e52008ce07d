using System;
using System.ComponentModel;
using System.Linq;
using System.Windows.Forms;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using Pelvera.Windows.Application;
using NTFSSecurityManagementSuiteCommon;
using System.Collections.Generic;

namespace NTFSSECURITYMANAGEMENTSUITE
{
	public partial class frmRevokePermissionWizard : System.Windows.Forms.Form
	{
		public enum UserEnumMode
		{
			Server = 0,
			ComputerProfile = 1,
			UserGroupProfile = 2
		}

		private void cmdExportActivePermissions_MouseHover(object sender, EventArgs e)
		{
			IWin32Window oControl = this.cmdExportActivePermissions;
			ToolTipIcon oIcon = ToolTipIcon.Info;
			ShowToolTip("This command will show and export the permissions of the selected accounts or" + "\r\n" + "all explicit accounts on the selected shared folder(s)/file(s).", ref oControl, "Export selected permissions", ref oIcon);
			this.cmdExportActivePermissions = (Button)oControl;
		}

        private void tvwSearchFolders_AfterCheck(object sender, TreeViewEventArgs e)
		{
			if (e.Action != TreeViewAction.Unknown)
			{
				foreach (System.Windows.Forms.TreeNode childNode in tvwSearchFolders.Nodes)
				{
					if (string.Equals(e.Node.Text, childNode.Text, StringComparison.InvariantCultureIgnoreCase))
					{
						if (childNode.Checked == true)
						{
							mnuSearchSelectAll_Click(childNode);
						}
						else
						{
							mnuSearchDeselectAll_Click(childNode);
						}
					}
					if (childNode.Checked == true)
					{
						mnuSearchSelectAll_Click(childNode);
					}
				}
				if (LPt7p)
				{
					LPt7p = false;
					return;
				}
			}
		}

		private void rbtnRemoveAllExplicit_MouseHover(object sender, EventArgs e)
		{
			IWin32Window oControl = this.rbtnRemoveAllExplicit;
			ToolTipIcon oIcon = ToolTipIcon.Info;
			ShowOptionToolTip("This option is useful, when you want to delete all explicitly assigned permissions and retain only inherited permissions from the parent." + "\r\n" + "This is a cleanup option to remove explicit permissions that have accumulated over a period of time", ref oControl, "Revoke permissions", ref oIcon);
			this.rbtnRemoveAllExplicit = (RadioButton)oControl;
		}

		private void rbtnRevokeSelected_MouseHover(object sender, EventArgs e)
		{
			IWin32Window oControl = this.rbtnRevokeSelected;
			ToolTipIcon oIcon = ToolTipIcon.Info;
			ShowOptionToolTip("This option will remove the selected accounts and their permissions" + "\r\n" + "In this option, you can selectively revoke a set of permissions granted to accounts", ref oControl, "Revoke Permissions", ref oIcon);
			this.rbtnRevokeSelected = (RadioButton)oControl;
		}

		private void chkApplySubFolders_CheckedChanged(object sender, EventArgs e)
		{
			if (chkApplySubFolders.Checked)
			{
				btnSearchPattern.Enabled = true;
				this.cmdEditFolderLevels.Enabled = true;
			}
			else
			{
				if (!chkApplySubFolders.Checked)
				{
					btnSearchPattern.Enabled = false;
					this.cmdEditFolderLevels.Enabled = false;
				}
			}
		}

        private void btnSearchPattern_Click(object sender, EventArgs e)
		{
			System.String sStartString = string.Empty;
			System.String sEndString = string.Empty;
			sStartString = string.Empty;
			sEndString = string.Empty;
			frmFolderSearchPattern oPatternForm;
			try
			{
				oPatternForm = null;
				oPatternForm = new frmFolderSearchPattern();
				oPatternForm.lblFTitle.Text = "Enter search criteria to include sub-folders";
				if (this.IsSearchLoaded)
				{
					System.String sReportName = this.SearchReportName;
					System.Collections.Generic.List<System.String> lstStartStrings = this.SearchStartStringlist;
					System.Collections.Generic.List<System.String> lstEndStrings = this.SearchEndStringlist;

					CommonModules.DataAccess.GetSelectedFolderSearch(sReportName, ref lstStartStrings, ref lstEndStrings);
					this.SearchEndStringlist = lstEndStrings;
					this.SearchStartStringlist = lstStartStrings;
				}

				if (SearchStartStringlist.Count != 0)
				{
					foreach (System.String sStartString_loopVariable in SearchStartStringlist)
					{
						sStartString = sStartString_loopVariable;
						if (!(string.IsNullOrWhiteSpace(sStartString.Trim())))
						{
							oPatternForm.txtFPSBegin.Enabled = true;
							oPatternForm.boxExceptionalFolders.Items.Add(sStartString);
							oPatternForm.btnRemove.Enabled = true;
							//enable reset button
							oPatternForm.btnReset.Enabled = true;
						}
					}
				}

				if (SearchEndStringlist.Count != 0)
				{
					foreach (System.String sEndString_loopVariable in SearchEndStringlist)
					{
						sEndString = sEndString_loopVariable;
						if (!(string.IsNullOrWhiteSpace(sEndString.Trim())))
						{
							oPatternForm.txtFolderEndPattern.Enabled = true;
							oPatternForm.boxExceptionalEndFolders.Items.Add(sEndString);
							oPatternForm.btnEndRemove.Enabled = true;
							//enable reset button
							oPatternForm.btnEndReset.Enabled = true;
						}
					}
				}


				if (SearchStartStringlist.Count == 0)
				{

					oPatternForm.btnRemove.Enabled = false;
					//disable reset button
					oPatternForm.btnReset.Enabled = false;
				}
				if (SearchEndStringlist.Count == 0)
				{

					oPatternForm.btnEndRemove.Enabled = false;
					//disable reset button
					oPatternForm.btnEndReset.Enabled = false;
				}


				oPatternForm.ShowDialog();
				this.SearchStartStringlist = oPatternForm.SearchStartStringList;
				this.SearchEndStringlist = oPatternForm.SearchEndStringList;
				oPatternForm = null;
			}
			catch (Exception exc)
			{
				//Set Error Source
				ProjectData.SetProjectError(exc);
				//Error Caught
				Exception ex = null;
				ex = (Exception)exc;
				mGlob.WriteToLog(Information.Err().Number, Information.Err().Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "btnSearchPattern_Click");
				//Clear Error
				ProjectData.ClearProjectError();
			}
		}

		private void cmdEditFolderLevels_Click(object eventSender, EventArgs eventArgs)
		{
			frmFolderLevelSelection oLevelForm;
			try
			{
				oLevelForm = null;
				oLevelForm = new frmFolderLevelSelection();
				if (this.IsSearchLoaded)
				{
					System.String sReportName = this.SearchReportName;
					System.Boolean bApplyUptoNlevel = this.ApplyUptoNlevel;
					System.Boolean bApplyonNlevel = this.ApplyonNlevel;
					System.Boolean bApplyafterNlevel = this.ApplyafterNlevel;
					System.Boolean bApplyLeafNodes = this.ApplyLeafNodes;
					System.Int32 nSubfolderlevel = this.Subfolderlevel;
					System.String sRevokeSuffix = this.RevokeSuffix;

					CommonModules.DataAccess.GetSelectedRevokeLevels(sReportName, ref bApplyUptoNlevel, ref bApplyonNlevel, ref bApplyafterNlevel, ref bApplyLeafNodes, ref nSubfolderlevel, ref sRevokeSuffix);
					this.RevokeSuffix = sRevokeSuffix;
					this.Subfolderlevel = nSubfolderlevel;
					this.ApplyLeafNodes = bApplyLeafNodes;
					this.ApplyafterNlevel = bApplyafterNlevel;
					this.ApplyonNlevel = bApplyonNlevel;
					this.ApplyUptoNlevel = bApplyUptoNlevel;
				}

				if (this.ApplyonNlevel)
				{
					oLevelForm.btnApplyOnlyon.Checked = true;
					oLevelForm.UDApplyOnlyon.Value = (decimal)Convert.ToDouble(Subfolderlevel);
					oLevelForm.boxSuffixApply.Text = RevokeSuffix;
				}
				else if (this.ApplyUptoNlevel)
				{
					oLevelForm.btnApplyUpto.Checked = true;
					oLevelForm.UDApplyUpto.Value = (decimal)Convert.ToDouble(Subfolderlevel);
					oLevelForm.boxSuffixUpto.Text = RevokeSuffix;
				}
				else if (this.ApplyafterNlevel)
				{
					oLevelForm.btnApplyafter.Checked = true;
					oLevelForm.UDApplyafter.Value = (decimal)Convert.ToDouble(Subfolderlevel);
					oLevelForm.boxSuffixafter.Text = RevokeSuffix;
				}
				else if (this.ApplyLeafNodes)
				{
					oLevelForm.chkTargetLeaf.Checked = true;
				}

				oLevelForm.ShowDialog();
				this.Subfolderlevel = oLevelForm.Subfolderlevel;
				this.RevokeSuffix = oLevelForm.RevokeSuffix;
				this.IncludeLevels = oLevelForm.IncludeLevels;
				this.ApplyonNlevel = oLevelForm.ApplyonNlevel;
				this.ApplyUptoNlevel = oLevelForm.ApplyUptoNlevel;
				this.ApplyafterNlevel = oLevelForm.ApplyafterNlevel;
				this.ApplyLeafNodes = oLevelForm.ApplyLeafNodes;
				oLevelForm = null;
			}
			catch (Exception exc)
			{
				//Set Error Source
				ProjectData.SetProjectError(exc);
				//Error Caught
				Exception ex = null;
				ex = (Exception)exc;
				mGlob.WriteToLog(Information.Err().Number, Information.Err().Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "cmdEditFolderLevels_Click");
				//Clear Error
				ProjectData.ClearProjectError();
			}
		}

		void SaveRevokeFolderSearch(string TaskName)
		{
			bool bConnected = false;
			object oConnection = null;
			object oRecordSet = null;
			bConnected = false;
			const string TABLE_NAME = "tblRevokeFolderSearch";
			bool bOpened = false;
			System.String sStartString = null;
			System.String sEndString = null;
			try
			{
				oRecordSet = null;
				if (ADConnectionManager.BackEndDatabase == 0)
				{
					CommonModules.DataAccess.Zap("" + TABLE_NAME + "", CommonModules.GlobalObjects.GObj_DataHandler.DbName("Permission Manager"), "[TaskName] = " + CommonModules.DataAccess.Quotes(TaskName) + "");
                    oConnection = Interaction.CreateObject("ADODB.Connection", "");
					bConnected = CommonModules.DataAccess.OpenConnection(ref oConnection, CommonModules.GlobalObjects.GObj_DataHandler.DbName("Permission Manager"));
				}
				else
				{
					CommonModules.DataAccess.ZapSQLTable("[PermissionManager" + TABLE_NAME + "]", CommonModules.GlobalObjects.GObj_DataHandler.SingleSQLDbName("Permission Manager"), "[TaskName] = " + CommonModules.DataAccess.Quotes(TaskName) + "");
					bConnected = CommonModules.DataAccess.OpenDBConnectionEx(ref oConnection, CommonModules.GlobalObjects.GObj_DataHandler.SingleSQLDbName("Permission Manager"));
				}
				if (bConnected)
				{
					if (ADConnectionManager.BackEndDatabase == 0)
					{
                        oRecordSet = Interaction.CreateObject("ADODB.Recordset", "");
						bOpened = CommonModules.DataAccess.OpenRecordSet(ref oRecordSet, "Select * from [" + TABLE_NAME + "] where 1=2", oConnection, CommonModules.DataAccess.CursorTypeEnum.adOpenForwardOnly, CommonModules.DataAccess.LockTypeEnum.adLockOptimistic);

					}
					else
					{
						bOpened = mGlob.OpenRecordsetEx(ref oConnection, ref oRecordSet, "Select * from [PermissionManager" + TABLE_NAME + "] where 1=2");
					}
					if (bOpened)
					{
						foreach (System.String sStartString_loopVariable in SearchStartStringlist)
						{
							sStartString = sStartString_loopVariable;
							Information.Err().Clear();
							if (Information.Err().Number == 0)
							{
								NewLateBinding.LateCall(oRecordSet, null, "AddNew", new object[] {}, null, null, null, true);
								NewLateBinding.LateIndexSet(oRecordSet, new object[] {
									"TaskName",
									TaskName
								}, null);
								NewLateBinding.LateIndexSet(oRecordSet, new object[] {
									"SearchStartString",
									sStartString
								}, null);
								NewLateBinding.LateCall(oRecordSet, null, "Update", new object[] {}, null, null, null, true);

							}
						}

						foreach (System.String sEndString_loopVariable in SearchEndStringlist)
						{
							sEndString = sEndString_loopVariable;
							Information.Err().Clear();
							if (Information.Err().Number == 0)
							{
								NewLateBinding.LateCall(oRecordSet, null, "AddNew", new object[] {}, null, null, null, true);
								NewLateBinding.LateIndexSet(oRecordSet, new object[] {
									"TaskName",
									TaskName
								}, null);
								NewLateBinding.LateIndexSet(oRecordSet, new object[] {
									"SearchEndString",
									sEndString
								}, null);
								NewLateBinding.LateCall(oRecordSet, null, "Update", new object[] {}, null, null, null, true);

							}
						}

						if (ADConnectionManager.BackEndDatabase == 0)
						{
							bool bClose = true;
							CommonModules.DataAccess.CloseRecordset(ref oRecordSet, ref bClose);
						}
						else
						{
							CommonModules.DataAccess.CloseRecordsetEx(ref oRecordSet);

						}
					}
					if (ADConnectionManager.BackEndDatabase == 0)
					{
						CommonModules.DataAccess.CloseConnection(ref oConnection);
					}
					else
					{
						CommonModules.DataAccess.CloseDBConnectionEx(ref oConnection);
					}
				}
			}
			catch (Exception exc)
			{
				//Set Error Source
				ProjectData.SetProjectError(exc);
				//Error Caught
				Exception ex = null;
				ex = (Exception)exc;
				mGlob.WriteToLog(Information.Err().Number, Information.Err().Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "SaveRevokeFolderSearch");
				//Clear Error
				ProjectData.ClearProjectError();
			}
		}

		private void UpdateRevokeLevelSearchPattern(ref string TaskName)
		{
			bool bApplyonNlevel;
			bool bApplyafterNlevel;
			bool bApplyLeafNodes;
			bool bApplyUptoNlevel = false;
			bApplyLeafNodes = false;
			bApplyonNlevel = false;
			bApplyafterNlevel = false;
			frmFolderLevelSelection oLevelForm = null;
			oLevelForm = new frmFolderLevelSelection();
			int nSubfolderlevel = 0;
			string sRevokeSuffix = RevokeSuffix;
			CommonModules.DataAccess.GetSelectedRevokeLevels(TaskName, ref bApplyUptoNlevel, ref bApplyonNlevel, ref bApplyafterNlevel, ref bApplyLeafNodes, ref nSubfolderlevel, ref sRevokeSuffix);
			RevokeSuffix = sRevokeSuffix;
			this.Subfolderlevel = nSubfolderlevel;
			this.ApplyUptoNlevel = bApplyUptoNlevel;
			this.ApplyonNlevel = bApplyonNlevel;
			this.ApplyafterNlevel = bApplyafterNlevel;
			this.ApplyLeafNodes = bApplyLeafNodes;
			if (bApplyUptoNlevel)
			{
				oLevelForm.btnApplyUpto.Checked = true;
				oLevelForm.UDApplyUpto.Value = new decimal(nSubfolderlevel);
				oLevelForm.boxSuffixUpto.Text = RevokeSuffix;
			}
			else if (bApplyonNlevel)
			{
				oLevelForm.btnApplyOnlyon.Checked = true;
				oLevelForm.UDApplyOnlyon.Value = new decimal(nSubfolderlevel);
				oLevelForm.boxSuffixApply.Text = RevokeSuffix;
			}
			else if (bApplyafterNlevel)
			{
				oLevelForm.btnApplyafter.Checked = true;
				oLevelForm.UDApplyafter.Value = new decimal(nSubfolderlevel);
				oLevelForm.boxSuffixafter.Text = RevokeSuffix;
			}
			else if (bApplyLeafNodes)
			{
				oLevelForm.chkTargetLeaf.Checked = true;
			}
		}

        private void btnSelect_Click(object sender, EventArgs e)
		{
			try
			{
				System.Windows.Forms.DialogResult lRetVal = default(System.Windows.Forms.DialogResult);
				frmOrphanedSID oOrphanedSIDForm;
				oOrphanedSIDForm = null;
				oOrphanedSIDForm = new frmOrphanedSID();
                oOrphanedSIDForm.SharedFolders = this.lvwFolders;
				oOrphanedSIDForm.ApplySubDirs = (bool)Conversions.ToBoolean(Interaction.IIf(chkApplySubFolders.Checked, true, false));
				oOrphanedSIDForm.ApplySubFiles = (bool)Conversions.ToBoolean(Interaction.IIf(chkApplySubFiles.Checked, true, false));
				oOrphanedSIDForm.OrphanedSID = this.OrphanedSID;
				oOrphanedSIDForm.SelectedOrphanedSID = this.SelectedOrphanedSID;
				oOrphanedSIDForm.Subfolderlevel = this.Subfolderlevel;
				oOrphanedSIDForm.IncludeLevels = this.IncludeLevels;
				oOrphanedSIDForm.ApplyonNlevel = this.ApplyonNlevel;
				oOrphanedSIDForm.ApplyUptoNlevel = this.ApplyUptoNlevel;
				oOrphanedSIDForm.ApplyafterNlevel = this.ApplyafterNlevel;
				oOrphanedSIDForm.ApplyLeafNodes = this.ApplyLeafNodes;
				oOrphanedSIDForm.SearchStartStringlist = this.SearchStartStringlist;
				oOrphanedSIDForm.SearchEndStringlist = this.SearchEndStringlist;
				lRetVal = oOrphanedSIDForm.ShowDialog();
				if (lRetVal == System.Windows.Forms.DialogResult.OK)
				{
					this.OrphanedSID = oOrphanedSIDForm.OrphanedSID;
					this.SelectedOrphanedSID = oOrphanedSIDForm.SelectedOrphanedSID;
					this.SelectedOrphanedSID = this.SelectedOrphanedSID.Distinct().ToList();
				}
			}
			catch (Exception exc)
			{
				//Set Error Source
				ProjectData.SetProjectError(exc);
				//Error Caught
				Exception ex = null;
				ex = (Exception)exc;
				mGlob.WriteToLog(Information.Err().Number, Information.Err().Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "btnSelect_Click");
				//Clear Error
				ProjectData.ClearProjectError();
			}
		}

		private void btnSelectAccount_Click(object sender, EventArgs e)
		{
			if (this.rbtnSelectAccount.Checked == true)
			{
				this.btnSelect.Enabled = false;
				this.lvwSelectedAccounts.Items.Clear();
				this.lvwSelectedAccounts.Enabled = false;
				this.cmbUserProfiles.Text = "--Select a Profile--";
				this.btnSelectLDAPOU.Enabled = true;
			}
			else
			{
				btnSelectLDAPOU.Enabled = false;
			}
		}

		void SaveSelectedOrphanedSIDs(string TaskName)
		{
			bool bConnected = false;
			object oConnection = null;
			object oRecordSet = null;
			bConnected = false;
			const string TABLE_NAME = "tblRevokeSelectedOrphanedSIDs";
			bool bOpened = false;
			System.String soSID = null;
			try
			{
				oRecordSet = null;
				if (ADConnectionManager.BackEndDatabase == 0)
				{
					CommonModules.DataAccess.Zap("" + TABLE_NAME + "", CommonModules.GlobalObjects.GObj_DataHandler.DbName("Permission Manager"), "[TaskName] = " + CommonModules.DataAccess.Quotes(TaskName) + "");
                    oConnection = Interaction.CreateObject("ADODB.Connection", "");
					bConnected = CommonModules.DataAccess.OpenConnection(ref oConnection, CommonModules.GlobalObjects.GObj_DataHandler.DbName("Permission Manager"));
				}
				else
				{
					CommonModules.DataAccess.ZapSQLTable("[PermissionManager" + TABLE_NAME + "]", CommonModules.GlobalObjects.GObj_DataHandler.SingleSQLDbName("Permission Manager"), "[TaskName] = " + CommonModules.DataAccess.Quotes(TaskName) + "");
					bConnected = CommonModules.DataAccess.OpenDBConnectionEx(ref oConnection, CommonModules.GlobalObjects.GObj_DataHandler.SingleSQLDbName("Permission Manager"));


				}
				if (bConnected)
				{
					if (ADConnectionManager.BackEndDatabase == 0)
					{
                        oRecordSet = Interaction.CreateObject("ADODB.Recordset", "");
						bOpened = CommonModules.DataAccess.OpenRecordSet(ref oRecordSet, "Select * from [" + TABLE_NAME + "] where 1=2", oConnection, CommonModules.DataAccess.CursorTypeEnum.adOpenForwardOnly, CommonModules.DataAccess.LockTypeEnum.adLockOptimistic);

					}
					else
					{
						bOpened = mGlob.OpenRecordsetEx(ref oConnection, ref oRecordSet, "Select * from [PermissionManager" + TABLE_NAME + "] where 1=2");
					}
					if (bOpened)
					{
						foreach (System.String soSID_loopVariable in SelectedOrphanedSID)
						{
							soSID = soSID_loopVariable;
							if (Information.Err().Number == 0)
							{
								NewLateBinding.LateCall(oRecordSet, null, "AddNew", new object[] {}, null, null, null, true);
								NewLateBinding.LateIndexSet(oRecordSet, new object[] {
									"TaskName",
									TaskName
								}, null);
								NewLateBinding.LateIndexSet(oRecordSet, new object[] {
									"SID",
									soSID
								}, null);

								NewLateBinding.LateCall(oRecordSet, null, "Update", new object[] {}, null, null, null, true);

							}
						}
						if (ADConnectionManager.BackEndDatabase == 0)
						{
							bool bClose = true;
							CommonModules.DataAccess.CloseRecordset(ref oRecordSet, ref bClose);
						}
						else
						{
							CommonModules.DataAccess.CloseRecordsetEx(ref oRecordSet);

						}
					}
					if (ADConnectionManager.BackEndDatabase == 0)
					{
						CommonModules.DataAccess.CloseConnection(ref oConnection);
					}
					else
					{
						CommonModules.DataAccess.CloseDBConnectionEx(ref oConnection);
					}
				}
			}
			catch (Exception exc)
			{
				//Set Error Source
				ProjectData.SetProjectError(exc);
				//Error Caught
				Exception ex = null;
				ex = (Exception)exc;
				mGlob.WriteToLog(Information.Err().Number, Information.Err().Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "SaveSelectedOrphanedSIDs");
				//Clear Error
				ProjectData.ClearProjectError();
			}
		}
	}
}
