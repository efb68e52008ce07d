/*
 * Implements part of a permission-grant wizard form. It adds a validated UNC share or folder to
 * lvwFolders, switches between six wizard panels, builds a rich-text summary of the choices,
 * checks host status rows in a backend database, and gathers per-host domain credentials before
 * folder enumeration. The add-folder handler fills lvwFolders, which LoadSummary later reads;
 * ToggleFrames calls LoadSummary when _currentStep is 6. Database work branches on
 * ADConnectionManager.BackEndDatabase: 0 uses ADODB objects created at run time, and 1 uses the
 * ...Ex helpers with a table-name prefix. The click handler, ToggleFrames and LoadSummary catch
 * exceptions and write them to the log through mGlob.WriteToLog.
 */
using System;
using System.Windows.Forms;
using NtfsSecurityReports;
using NTFSSecurityManagementSuiteCommon;
using System.Data;
using DocumentFormat.OpenXml;
using System.Runtime.CompilerServices;

namespace NTFSSECURITYMANAGEMENTSUITE
{
	public partial class frmGrantPermissionWizard :System.Windows.Forms.Form
	{
		/// <summary>
		/// Reads txtFolderPath, drops one trailing backslash, validates the UNC form, rejects
		/// duplicates, resolves the host's domain, checks that the path exists, and then adds it
		/// through UpdateFolderList. Each failure shows a message box and returns before lvwFolders
		/// is changed; only a successful add clears the text box.
		/// </summary>
		private void frmGrantPermissionWizard_cmdAddFolder_Click(System.Object eventSender, System.EventArgs eventArgs)
		{
			// Passed by ref to UpdateFolderList; this handler does not read it afterwards.
			bool bAddedFromLocalComputer = false;
			// Resets the Visual Basic Err state so the catch block logs only this call's
			// exception.
			Microsoft.VisualBasic.CompilerServices.ProjectData.ClearProjectError();
			try
			{
				string strComputerName = string.Empty;
				string domainName;
				string hostKey;
				string strErrMsg = string.Empty;
				hostKey = string.Empty;
				string strPath;
				object response = null;
				domainName = string.Empty;
				strPath = Microsoft.VisualBasic.Strings.Trim(txtFolderPath.Text);
				elc = false;

				// Only one trailing backslash is removed: "\\srv\share\" becomes "\\srv\share"
				// through Mid(strPath, 1, Len - 1).
				if (Microsoft.VisualBasic.CompilerServices.Operators.CompareString(Microsoft.VisualBasic.CompilerServices.Conversions.ToString(Microsoft.VisualBasic.CompilerServices.Conversions.ToChar(Microsoft.VisualBasic.Strings.Right(strPath, 1))), "\\", false) == 0)
				{
					strPath = Microsoft.VisualBasic.Strings.Mid(strPath, Microsoft.VisualBasic.CompilerServices.Conversions.ToInteger(1), Microsoft.VisualBasic.CompilerServices.Conversions.ToInteger(Microsoft.VisualBasic.Strings.Len(strPath) - 1));
				}
				// strPath is passed by ref, so later checks and UpdateFolderList see the path as
				// this call leaves it.
				if (!ReportHelpers.IsValidUNCPath(ref strPath))
				{
					Microsoft.VisualBasic.Interaction.MsgBox("The share/folder UNC path is incorrect.", Microsoft.VisualBasic.MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap);

					return;
				}

				// A ref argument needs a variable, so lvwFolders goes through a local and is
				// assigned back after the call.
				System.Windows.Forms.ListView folderList = lvwFolders;
				bool itemPresent = ReportHelpers.ListItemPresent(ref folderList, ref strPath);
				lvwFolders = folderList;
				if (itemPresent)
				{
					Microsoft.VisualBasic.Interaction.MsgBox("The specified share/folder UNC path already exists in the list.", Microsoft.VisualBasic.MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap);

					return;
				}

				string netbiosComputerName = string.Empty;
				// Runs only when GB_FullVersion is false and a computer name can be taken from the
				// path; a domain lookup failure here ends the handler.
				if (!mGlob.GB_FullVersion && mGlob.GetComputerNameFromUncPath(strPath, ref strComputerName))
				{
					// Fills domainName and netbiosComputerName. On failure, response may carry error
					// details for the message below.
					if (mGlob.GetComputerDomainName(strComputerName, null, null, true, Handle.ToInt32(), ref domainName, ref netbiosComputerName, ref response))
					{
						if (mGlob.ISEmpty(domainName))
						{
							Microsoft.VisualBasic.Interaction.MsgBox("Unable to determine the domain to which the computer belongs.", Microsoft.VisualBasic.MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap);

							return;
						}
					}
					else
					{
						// strErrMsg holds the error text shown to the user. This default is kept
						// when no response object came back.
						strErrMsg = "An unknown error occurred.";
						// The error text is read late-bound from index 1 of the response object.
						if (!Microsoft.VisualBasic.Information.IsNothing(RuntimeHelpers.GetObjectValue(response)))
						{
							var _with1 = response;
							strErrMsg = Microsoft.VisualBasic.CompilerServices.Conversions.ToString(Microsoft.VisualBasic.CompilerServices.NewLateBinding.LateIndexGet(_with1, new object[] {
								1
							}, null));
							response = null;
						}
						Microsoft.VisualBasic.Interaction.MsgBox("Unable to determine domain name to which the computer belongs." + Environment.NewLine + Environment.NewLine + "The following error occurred while connecting to " + Microsoft.VisualBasic.Strings.Trim(strComputerName) + ":" + Environment.NewLine + strErrMsg, Microsoft.VisualBasic.MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap);

						return;
					}
				}
				// Resolves the domain for any edition. If no computer name can be taken from the
				// path, the block is skipped, and domainName and netbiosComputerName keep whatever
				// the block above set.
				if (mGlob.GetComputerNameFromUncPath(strPath, ref strComputerName))
				{
					if (mGlob.GetComputerDomainName(strComputerName, null, null, true, Handle.ToInt32(), ref domainName, ref netbiosComputerName, ref response))
					{
						if (mGlob.ISEmpty(domainName))
						{
							Microsoft.VisualBasic.Interaction.MsgBox("Unable to determine the domain to which the computer belongs.", Microsoft.VisualBasic.MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap);
							return;
						}
					}
					else
					{
						strErrMsg = "An unknown error occurred.";
						if (!Microsoft.VisualBasic.Information.IsNothing(RuntimeHelpers.GetObjectValue(response)))
						{
							var _with2 = response;
							// Same late-bound read of index 1 as above, giving the text for the
							// message.
							strErrMsg = Microsoft.VisualBasic.CompilerServices.Conversions.ToString(Microsoft.VisualBasic.CompilerServices.NewLateBinding.LateIndexGet(_with2, new object[] { 1 }, null));
							response = null;
						}
						Microsoft.VisualBasic.Interaction.MsgBox("Unable to determine domain name to which the computer belongs." + Environment.NewLine + Environment.NewLine + "The following error occurred while connecting to " + Microsoft.VisualBasic.Strings.Trim(strComputerName) + ":" + Environment.NewLine + strErrMsg, Microsoft.VisualBasic.MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap);
						return;
					}
				}

				// The host key, "D" + domain + "\" + NetBIOS computer name, is passed to
				// UpdateFolderList only when both the domain and the computer name were found.
				// Otherwise an empty string is passed.
				if (!mGlob.ISEmpty(domainName) & !mGlob.ISEmpty(netbiosComputerName))
				{
					hostKey = string.Empty;
					hostKey = "D" + domainName + "\\" + netbiosComputerName;

					// The & operator evaluates both checks; the path is accepted if it exists as
					// either a directory or a file.
					if (!System.IO.Directory.Exists(strPath) & !System.IO.File.Exists(strPath))
					{
						Microsoft.VisualBasic.Interaction.MsgBox("Unable to access \"" + strPath + "\"", Microsoft.VisualBasic.MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap);
						return;
					}
					else
					{
						folderList = lvwFolders;
						// Adds the path with the "D"-prefixed host key; ListSourceServerNames is
						// passed by ref alongside the list.
						UpdateFolderList(ref folderList, ref strPath, ref ListSourceServerNames, hostKey, ref bAddedFromLocalComputer);
						lvwFolders = folderList;
					}
				}
				else
				{
					if (!System.IO.Directory.Exists(strPath) & !System.IO.File.Exists(strPath))
					{
						Microsoft.VisualBasic.Interaction.MsgBox("Unable to access \"" + strPath + "\"", Microsoft.VisualBasic.MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap);
						return;
					}
					else
					{
						folderList = lvwFolders;
						// Same add as above, but with an empty host key because the domain or
						// computer name is missing.
						UpdateFolderList(ref folderList, ref strPath, ref ListSourceServerNames, "", ref bAddedFromLocalComputer);
						lvwFolders = folderList;
					}
				}
				// Reached only after a successful add; the text box is then cleared for the next
				// entry.
				lvwFolders_Paint();
				txtFolderPath.Text = null;

				if (!Microsoft.VisualBasic.Information.IsNothing(RuntimeHelpers.GetObjectValue(response)))
				{
					response = null;
				}
			}
			catch (Exception exc)
			{
				Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(exc);
				// Err().Number and Description come from the SetProjectError call just before, so
				// the two lines must stay in this order.
				mGlob.WriteToLog(Microsoft.VisualBasic.Information.Err().Number, Microsoft.VisualBasic.Information.Err().Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "cmdAddFolder_Click");
				Microsoft.VisualBasic.CompilerServices.ProjectData.ClearProjectError();
			}
       }


		/// <summary>
		/// Shows the wizard page chosen by _currentStep (1 to 6) and hides all others. Each branch must hide
		/// every other panel, or two pages overlap.
		/// </summary>
		public void ToggleFrames()
		{
			short ReportItem = 0;


			try
			{
				// Tree nodes are collapsed on every page change before any panel is shown.
				CollapseAllTreeNodes();
				// With 255, the range check below holds, so the Finish handling runs unless
				// ReportItem is later replaced from ReportKey.
				ReportItem = 255;

				if (ReportItem > 200 & ReportItem < 300)
				{
					string strSearchName = txtName.Text.Trim();

					// Both Finish checks depend on cmdCancel.Text, which is set to "&Finish" at
					// the end of this method once _currentStep reaches _finalStep.
					if (Microsoft.VisualBasic.CompilerServices.Operators.CompareString(cmdCancel.Text, "&Finish", false) == 0 & IsSearchLoaded)
					{
						// The button is disabled before saving so Finish cannot be pressed again
						// while the save runs.
						cmdCancel.Enabled = false;
						SaveSearch(false, ref strSearchName);
						ekz.IsSearchReport = true;
					}
					else if (Microsoft.VisualBasic.CompilerServices.Operators.CompareString(cmdCancel.Text, "&Finish", false) == 0)
					{
						if (string.IsNullOrEmpty(strSearchName))
						{
							// An empty name is replaced by this placeholder, and
							// FillInAdvanceSearchOptions runs instead of SaveSearch.
							strSearchName = "<New search(unsaved)>";
							cmdCancel.Enabled = false;
							string strReportId = REPORT_ID;
							System.Windows.Forms.ListView folderList = lvwFolders;
							System.Windows.Forms.TreeView permissionTree = tvwPermList;
							FillInAdvanceSearchOptions(ref strReportId, ref folderList, ref permissionTree, strSearchName);
							// The ref parameter is typed as TreeView, so the result is cast back
							// to the Treeviewandcheckbox type of tvwPermList.
							tvwPermList = (Treeviewandcheckbox)permissionTree;
							lvwFolders = folderList;
						}
						else
						{
							cmdCancel.Enabled = false;
							SaveSearch(false, ref strSearchName);
						}
					}
				}

				if (Microsoft.VisualBasic.CompilerServices.Operators.CompareString(_permissionInfo.ReportKey, "", false) != 0)
				{
					// Every "Report" substring is removed and the rest is parsed as a short; for
					// example, "Report221" gives 221. An empty ReportKey leaves ReportItem at 255.
					ReportItem = Microsoft.VisualBasic.CompilerServices.Conversions.ToShort(Microsoft.VisualBasic.Strings.Replace(_permissionInfo.ReportKey, "Report", "", 1, -1, Microsoft.VisualBasic.CompareMethod.Binary));
				}

				if (_currentStep == 1)
				{
					pnlFolders.Visible = true;
					pnlFolders.BringToFront();
					pnlAccountsSelection.Visible = false;
					pnlPermissions.Visible = false;
					pnlRules.Visible = false;
					pnlSaveTemplate.Visible = false;
					pnlSummary.Visible = false;
					if (ReportItem > 200 & ReportItem < 300)
					{
						// The combined condition reduces to ReportItem greater than 220 and less
						// than 300; for example, 255 passes and 210 does not.
						if (ReportItem > 220 && ReportItem > 200 & ReportItem < 300 && ReportItem > 220)
						{
							if (lvwFolders.Items.Count == 0)
							{
								IsInputFromProgram = true;
								IsInputFromProgram = false;
							}
							// Called on each visit to the first page when ReportItem falls in that
							// range.
							ProcessSpecicUserShareInput();
						}
					}


				}
				else if (_currentStep == 2)
				{
					pnlAccountsSelection.Visible = true;
					pnlFolders.Visible = false;
					pnlPermissions.Visible = false;
					pnlRules.Visible = false;
					pnlSaveTemplate.Visible = false;
					pnlSummary.Visible = false;
					pnlAccountsSelection.BringToFront();


				}
				else if (_currentStep == 3)
				{
					pnlPermissions.Visible = true;
					pnlFolders.Visible = false;
					pnlAccountsSelection.Visible = false;
					pnlRules.Visible = false;
					pnlSaveTemplate.Visible = false;
					pnlSummary.Visible = false;
					pnlPermissions.BringToFront();
					// Nodes[0] requires the permission tree to hold at least one node; with none,
					// the exception goes to the catch block.
					tvwPermList.ExpandAll();
					tvwPermList.SelectedNode = tvwPermList.Nodes[0];
				}
				else if (_currentStep == 4)
				{
					pnlFolders.Visible = false;
					pnlAccountsSelection.Visible = false;
					pnlPermissions.Visible = false;
					pnlSaveTemplate.Visible = false;
					pnlSummary.Visible = false;
					pnlRules.Visible = true;
					pnlRules.BringToFront();
				}
				else if (_currentStep == 5)
				{
					pnlSaveTemplate.Visible = true;
					pnlFolders.Visible = false;
					pnlAccountsSelection.Visible = false;
					pnlPermissions.Visible = false;
					pnlRules.Visible = false;
					pnlSummary.Visible = false;
					pnlSaveTemplate.BringToFront();
				}
				else if (_currentStep == 6)
				{
					// Selections are collected before LoadSummary writes the summary text.
					CollectSelectedPermissions();
					LoadSummary();
					pnlSummary.Visible = true;
					pnlFolders.Visible = false;
					pnlAccountsSelection.Visible = false;
					pnlPermissions.Visible = false;
					pnlRules.Visible = false;
					pnlSaveTemplate.Visible = false;
					pnlSummary.BringToFront();
				}

				// Once the last step is reached, the button reads "&Finish"; the next call's
				// Finish checks depend on that text.
				if (_currentStep == _finalStep)
				{
					cmdCancel.Text = "&Finish";
				}
			}
			catch (Exception exc)
			{
				Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(exc);
				// Logged the same way as in the click handler, with this method's name.
				mGlob.WriteToLog(Microsoft.VisualBasic.Information.Err().Number, Microsoft.VisualBasic.Information.Err().Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "ToggleFrames");
				Microsoft.VisualBasic.CompilerServices.ProjectData.ClearProjectError();
			}

		}

		/// <summary>
		/// Rebuilds the rich-text summary in rtbSummary from the wizard's current selections. rtbSummary is
		/// cleared first so repeated visits do not append.
		/// </summary>
		void LoadSummary()
		{
			int i = 0;
			string Str_Value;
			ListViewItem objitem;

			try
			{
				i = 0;
				// Clearing first lets the summary be rebuilt from scratch on each visit to the
				// last page.
				rtbSummary.Clear();
				NtfsSecurityReports.ReportHelpers.MakeBold(Environment.NewLine, rtbSummary);
				NtfsSecurityReports.ReportHelpers.MakeBold("Shared folder(s)/file(s):" + Environment.NewLine, rtbSummary);
				// Folders are numbered only when there are two or more; the else branch reads
				// Items[0], so at least one folder is expected.
				if (lvwFolders.Items.Count > 1)
				{
					// The field _folderIndex is used as the loop counter, so its value changes as a side
					// effect.
					for (_folderIndex = 0; _folderIndex <= lvwFolders.Items.Count - 1; _folderIndex++)
					{
						Str_Value = lvwFolders.Items[_folderIndex].Text;
						// For example, the second folder "\\srv\data" is written as "2.
						// \\srv\data".
						NtfsSecurityReports.ReportHelpers.MakeNormal(Microsoft.VisualBasic.CompilerServices.Conversions.ToString(_folderIndex + 1) + "." + Microsoft.VisualBasic.Strings.Space(1) + Str_Value + Environment.NewLine, rtbSummary);

					}
				}
				else
				{
					Str_Value = lvwFolders.Items[0].Text;
					NtfsSecurityReports.ReportHelpers.MakeNormal(Microsoft.VisualBasic.Strings.Space(1) + Str_Value + Environment.NewLine, rtbSummary);
				}
				NtfsSecurityReports.ReportHelpers.MakeBold(Environment.NewLine, rtbSummary);
				NtfsSecurityReports.ReportHelpers.MakeBold("Accounts:" + Environment.NewLine, rtbSummary);
				// Accounts are always numbered from 1, even when only one is selected.
				i = 1;
				foreach (ListViewItem item in lvwSelectedAccounts.Items)
				{
					objitem = item;
					// _accountName is overwritten on each pass and ends up holding the last
					// account shown.
					_accountName = objitem.Text.Trim();
					NtfsSecurityReports.ReportHelpers.MakeNormal(Microsoft.VisualBasic.CompilerServices.Conversions.ToString(i) + "." + Microsoft.VisualBasic.Strings.Space(1) + _accountName + Environment.NewLine, rtbSummary);
					i++;
				}
				// The permissions section is written only when ApplyPermissionList has entries,
				// and it is numbered only when there is more than one.
				if (ApplyPermissionList.Count > 0)
				{
					NtfsSecurityReports.ReportHelpers.MakeBold(Environment.NewLine, rtbSummary);
					NtfsSecurityReports.ReportHelpers.MakeBold("Permissions:" + Environment.NewLine, rtbSummary);
					i = 1;
					foreach (string item in ApplyPermissionList)
					{
						if (ApplyPermissionList.Count > 1)
						{
							NtfsSecurityReports.ReportHelpers.MakeNormal(Microsoft.VisualBasic.CompilerServices.Conversions.ToString(i) + "." + Microsoft.VisualBasic.Strings.Space(1) + item + Environment.NewLine, rtbSummary);
							i++;
						}
						else
						{
							NtfsSecurityReports.ReportHelpers.MakeNormal(Microsoft.VisualBasic.Strings.Space(1) + item + Environment.NewLine, rtbSummary);
						}
					}
				}

				NtfsSecurityReports.ReportHelpers.MakeBold(Environment.NewLine, rtbSummary);
				NtfsSecurityReports.ReportHelpers.MakeBold("Access Control Type:" + Environment.NewLine, rtbSummary);
				// Allow is tested first, so it wins if both boxes are checked; if neither is
				// checked, the heading is written with no value.
				if (chkAllow.Checked)
				{
					NtfsSecurityReports.ReportHelpers.MakeNormal("Allow" + Environment.NewLine, rtbSummary);
				}
				else if (chkDeny.Checked)
				{
					NtfsSecurityReports.ReportHelpers.MakeNormal("Deny" + Environment.NewLine, rtbSummary);
				}
				NtfsSecurityReports.ReportHelpers.MakeBold(Environment.NewLine, rtbSummary);
				NtfsSecurityReports.ReportHelpers.MakeBold("Apply to:" + Environment.NewLine, rtbSummary);
                NtfsSecurityReports.ReportHelpers.MakeNormal(Microsoft.VisualBasic.Strings.Space(1) + hgy.Text.ToString() + Environment.NewLine, rtbSummary);
                // When hgx is checked, a note limiting the permissions to this container is added
                // under the Apply to line.
                if (hgx.CheckState == CheckState.Checked)
				{
					NtfsSecurityReports.ReportHelpers.MakeNormal(Microsoft.VisualBasic.Strings.Space(1) + "(Apply these Permission to this objects and /or containers within this container only.)" + Environment.NewLine, rtbSummary);
				}
				NtfsSecurityReports.ReportHelpers.MakeBold(Environment.NewLine, rtbSummary);
				NtfsSecurityReports.ReportHelpers.MakeBold("Assignment Rule:" + Environment.NewLine, rtbSummary);

				// Only the first checked rule, tested in this order, is written as item 1.
				if (chkRemoveAndReplace.Checked)
				{
					NtfsSecurityReports.ReportHelpers.MakeNormal("1." + Microsoft.VisualBasic.Strings.Space(1) + "Remove all existing Accounts and Replace with the selected Accounts and Permissions." + Environment.NewLine, rtbSummary);
				}
				else if (chkReplacePermissions.Checked)
				{
					NtfsSecurityReports.ReportHelpers.MakeNormal("1." + Microsoft.VisualBasic.Strings.Space(1) + "Replace the Account's existing Permissions with the new permissions, If the selected Account already exist in the permissions list" + Environment.NewLine, rtbSummary);
				}
				else if (chkDefaultRule.Checked)
				{
					NtfsSecurityReports.ReportHelpers.MakeNormal("1." + Microsoft.VisualBasic.Strings.Space(1) + "Add the new Permissions to the Account's existing permissions, If the selected Account already exist in the permissions list" + Environment.NewLine, rtbSummary);
				}

				if (hgw.CheckState == CheckState.Checked)
				{
					NtfsSecurityReports.ReportHelpers.MakeNormal("2." + Microsoft.VisualBasic.Strings.Space(1) + "Replace all the child object existing permissions with the inheritable permissions from this object " + Environment.NewLine, rtbSummary);
				}
				if (chkNonInheritedToo.Checked)
				{
					NtfsSecurityReports.ReportHelpers.MakeNormal("2." + Microsoft.VisualBasic.Strings.Space(1) + "Also apply the above to subfolders and files that do not have inheritance set (non-inherited folders and files)" + Environment.NewLine, rtbSummary);
				}
				// The inheritance section appears only when hho is checked, and it shows the first
				// checked of the three options.
				if (hho.CheckState == CheckState.Checked)
				{
					NtfsSecurityReports.ReportHelpers.MakeBold(Environment.NewLine, rtbSummary);
					NtfsSecurityReports.ReportHelpers.MakeBold("Inheritance Rule:" + Environment.NewLine, rtbSummary);
					if (hhb.Checked)
					{
						NtfsSecurityReports.ReportHelpers.MakeNormal("Allow Inherited permissions from the current object's parent" + Environment.NewLine, rtbSummary);
					}
					else if (addandcopytoselectedObj.Checked)
					{
						NtfsSecurityReports.ReportHelpers.MakeNormal("Copy Inherited permissions from the current object's parent" + Environment.NewLine, rtbSummary);
					}
					else if (addandremoveallothersObj.Checked)
					{
						NtfsSecurityReports.ReportHelpers.MakeNormal("Remove Inherited permissions from the current object's parent" + Environment.NewLine, rtbSummary);
					}
				}
			}
			catch (Exception exc)
			{
				Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(exc);
				mGlob.WriteToLog(Microsoft.VisualBasic.Information.Err().Number, Microsoft.VisualBasic.Information.Err().Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "LoadSummary");
				Microsoft.VisualBasic.CompilerServices.ProjectData.ClearProjectError();
			}
		}

		/// <summary>
		/// Returns true as soon as a host listed for TaskName and ObjectType has no tblStatus row
		/// for the report. It returns false when every host has such a row, when no hosts match,
		/// when no connection opens, or when BackEndDatabase is neither 0 nor 1.
		/// </summary>
		private bool DoesHostHasAcceptableStatus(ref string TaskName, ref string ObjectType, ref string ReportPath)
		{

			bool functionReturnValue = false;

			bool Exists = false;
			object Cn = null;
			object Rs = null;

			bool bRet = false;
			bool foundresult = false;
			string ComputerName = string.Empty;
			string strReportPath = string.Empty;
			string strTablePrefix = string.Empty;
			// The report path is the text after the first "-" of ObjectType; for example,
			// "Reports-Shares" gives "Shares". With no "-", InStr returns 0, Mid starts at 1, and
			// the whole string is used.
			strReportPath = Microsoft.VisualBasic.Strings.Mid(ObjectType, Microsoft.VisualBasic.Strings.InStr(ObjectType, "-", Microsoft.VisualBasic.CompareMethod.Binary) + 1);

			if (NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase == 0)
			{
				Cn = RuntimeHelpers.GetObjectValue(Microsoft.VisualBasic.Interaction.CreateObject("ADODB.Connection", ""));
				foundresult = ReportHelpers.OpenConnection(ref Cn, NtfsSecurityReports.StartupModule.GObj_DataHandler.DbName("Power Search"));
			}
			else if (NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase == 1)
			{
				foundresult = ReportHelpers.OpenDBConnectionEx(ref Cn, NtfsSecurityReports.StartupModule.GObj_DataHandler.SingleSQLDbName("Power Search"));
				// The table-name prefix is set only for backend 1; with backend 0 it stays empty,
				// so the plain table names are used.
				strTablePrefix = NtfsSecurityReports.StartupModule.GObj_DataHandler.GetTableResName("Power Search");
			}
			if (foundresult)
			{
				if (NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase == 0)
				{
                    Rs = RuntimeHelpers.GetObjectValue(Microsoft.VisualBasic.Interaction.CreateObject("ADODB.Recordset", ""));
					Exists = ReportHelpers.OpenRecordSet(ref Rs, "Select * from [tblHostsListForObjectEnum] where [TaskName] = " + mGlob.Quotes(TaskName) + " And [Enum Object Type] = " + mGlob.Quotes(ObjectType), RuntimeHelpers.GetObjectValue(Cn), ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockReadOnly);
				}
				else if (NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase == 1)
				{
					Exists = mGlob.OpenRecordsetEx(ref Cn, ref Rs, "Select * from [" + strTablePrefix + "tblHostsListForObjectEnum] where [TaskName] = " + mGlob.Quotes(TaskName) + " And [Enum Object Type] = " + mGlob.Quotes(ObjectType));

				}
				if (Exists)
				{
					// EOF and MoveNext are reached late-bound because the recordset is held as
					// object.
					while (Microsoft.VisualBasic.CompilerServices.Conversions.ToBoolean(Microsoft.VisualBasic.CompilerServices.Operators.NotObject(Microsoft.VisualBasic.CompilerServices.NewLateBinding.LateGet(Rs, null, "EOF", new object[] { }, null, null, null))))
					{
						ComputerName = Microsoft.VisualBasic.CompilerServices.Conversions.ToString(Microsoft.VisualBasic.CompilerServices.NewLateBinding.LateGet(Microsoft.VisualBasic.CompilerServices.NewLateBinding.LateIndexGet(Rs, new object[] { "Host Name" }, null), null, "Value", new object[] { }, null, null, null));
						if (Microsoft.VisualBasic.Strings.InStr(ComputerName, @"\", Microsoft.VisualBasic.CompareMethod.Binary) != 0)
						{
							// Keeps the text after the first backslash; for example, "CORP\PC1"
							// becomes "PC1".
							ComputerName = Microsoft.VisualBasic.Strings.Mid(ComputerName, Microsoft.VisualBasic.Strings.InStr(ComputerName, @"\", Microsoft.VisualBasic.CompareMethod.Binary) + 1);
						}
						// The status row is matched on the host written as "\\PC1" and on the
						// report path taken from ObjectType.
						string sSQL = "Select * from [" + strTablePrefix + "tblStatus] where [Src] = " + mGlob.Quotes(@"\\" + ComputerName) + "  And [ReportName] = " + mGlob.Quotes(strReportPath);
						if (!ReportHelpers.HasData(ref sSQL, ref ReportPath))
						{
							bRet = true;
							// break leaves the loop, but the recordset and connection are still
							// closed below before returning.
							break;
						}
						Microsoft.VisualBasic.CompilerServices.NewLateBinding.LateCall(Rs, null, "MoveNext", new object[] { }, null, null, null, true);
					}

					// The recordset is closed with the helper that matches the backend that opened
					// it.
					if (NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase == 0)
					{
						bool closeObject = true;
						ReportHelpers.CloseRecordset(ref Rs, ref closeObject);
					}
					else
					{
						ReportHelpers.CloseRecordsetEx(ref Rs);
					}
				}

				// The connection is closed whenever it opened, whether or not the query returned
				// rows.
				if (NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase == 0)
				{
					ReportHelpers.CloseConnection(ref Cn);
				}
				else
				{
					ReportHelpers.CloseDBConnectionEx(ref Cn);
				}
			}

			functionReturnValue = bRet;
			return functionReturnValue;

		}

		/// <summary>
		/// Each entry is either "host" or "domain\host". Domain credentials are gathered for every
		/// host before folder collection starts.
		/// </summary>
		private void EnumerateFoldersFromMultipleNodes(System.Collections.Generic.List<string> FoldersCollection)
		{
			NTFSAuditorManager.Enumerator objEnumerator;
			System.Collections.Generic.List<DomainUserNameandPasswordInfo> DomainInfoList;
			string[] userList = null;

			DomainInfoList = new System.Collections.Generic.List<DomainUserNameandPasswordInfo>();
			// These values are set on the shared data handler before the enumerator is created;
			// the enumerator then uses the same handler.
			NtfsSecurityReports.StartupModule.GObj_DataHandler.GStr_Resource = "Reports";
			NtfsSecurityReports.StartupModule.GObj_DataHandler.GStr_Tab = "Reports-Enumeration-Shares";
			objEnumerator = new NTFSAuditorManager.Enumerator();
			{
				var withBlock = objEnumerator;
				withBlock.GObj_DataHandler = NtfsSecurityReports.StartupModule.GObj_DataHandler;
				// A null list skips all work, and no credentials are gathered.
				if (FoldersCollection != null)
				{
					if (FoldersCollection.Count > 0)
					{
						// Sized to Count; with an empty list the array stays null, but the loop
						// then does not run.
						userList = new string[FoldersCollection.Count - 1 + 1];
					}
					for (int index = 0; index <= FoldersCollection.Count - 1; index++)
					{
						DomainUserNameandPasswordInfo udtDomainInfo;
						string Host = string.Empty;

						Host = FoldersCollection[index].ToString();
						string hostEntry;
						hostEntry = Host;
						if (Microsoft.VisualBasic.Strings.InStr(Host, @"\", Microsoft.VisualBasic.CompareMethod.Binary) != 0)
						{
							// Splits at the first backslash. For example, "CORP\PC1" gives Host
							// "PC1" and domainName "CORP". With no backslash, domainName stays
							// empty.
							Host = Microsoft.VisualBasic.Strings.Mid(Host, Microsoft.VisualBasic.Strings.InStr(Host, @"\", Microsoft.VisualBasic.CompareMethod.Binary) + 1);

						}
						// userList keeps the bare host name, without any domain part.
						userList[index] = Host;

						string domainName = string.Empty;
						if (Microsoft.VisualBasic.Strings.InStr(hostEntry, @"\", Microsoft.VisualBasic.CompareMethod.Binary) != 0)
						{
							// The domain is the text before the first backslash; with no backslash
							// it stays empty.
							domainName = Microsoft.VisualBasic.Strings.Mid(hostEntry, 1, Microsoft.VisualBasic.Strings.InStr(hostEntry, @"\", Microsoft.VisualBasic.CompareMethod.Binary) - 1);
						}

						udtDomainInfo = new DomainUserNameandPasswordInfo();
						// Each result is added in the same order as FoldersCollection, so
						// DomainInfoList entries line up with the input hosts.
						udtDomainInfo = ReportHelpers.GetComputerDomainNameUserNamePasswordList(Host, Handle.ToInt32(), domainName);
						DomainInfoList.Add(udtDomainInfo);
					}
					// The database for "Enumerator" is checked for the active backend before
					// collection begins.
					if (NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase == 0)
					{
						NtfsSecurityReports.StartupModule.GObj_DataHandler.CheckDb("Enumerator");
					}
					else if (NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase == 1)
					{
						NtfsSecurityReports.StartupModule.GObj_DataHandler.CheckSQLDBTables("Enumerator");
					}
					// Collection starts only after every host has a credential entry in
					// DomainInfoList.
					withBlock.CollectFolderWithDictionary(ref DomainInfoList, false);
				}
			}
			objEnumerator = null;
			userList = null;
		}
	}
}
