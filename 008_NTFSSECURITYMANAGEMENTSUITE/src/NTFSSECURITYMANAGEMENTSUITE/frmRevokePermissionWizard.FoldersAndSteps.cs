/*
 * Handles the revoke-permission wizard in four parts: adding a typed UNC folder or file to
 * lvwFolders, switching wizard panels and finishing, copying the chosen options into
 * _permissionManagerInfo, and two host-based helpers that query the database and run folder
 * enumeration. cmdAddFolder_Click fills lvwFolders through UpdateFolderList. On Finish,
 * ToggleFrames passes that list to gcu and SaveSearch, or, for an unnamed search, to
 * PrepareFolderPermissionsReport. That method reads lvwFolders, lvwSelectedAccounts and the option
 * controls. Across calls, state lives in _currentFrame, RevokeMode, cmdCancel's text and
 * _permissionManagerInfo. The three form methods log exceptions through WriteToLog instead of
 * rethrowing them.
 */
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System;
using System.Windows.Forms;

namespace NTFSSECURITYMANAGEMENTSUITE
{
	public partial class frmRevokePermissionWizard : System.Windows.Forms.Form
	{
		/// <summary>
		/// Checks the typed path, rejects duplicates, looks up the domain and host, and adds the
		/// path to lvwFolders. Each rejection shows a message box and returns without changing the
		/// list. Any exception is logged rather than shown.
		/// </summary>
		private void cmdAddFolder_Click(System.Object eventSender, System.EventArgs eventArgs)
		{
			bool blnResult = false;
			
			Microsoft.VisualBasic.CompilerServices.ProjectData.ClearProjectError();
			
			try
			{
				string sComputerName = "";
				string sErrorMessage;
				
				string sDomainName = "";
				string sHostName = "";
				
				string sFolderPath;
				object objError = null;
				bool blnAdded = false;
				
				sErrorMessage = "";
				
				sFolderPath = Microsoft.VisualBasic.Strings.Trim(txtFolderPath.Text);
				
				fyx = false;
				
				// Only one trailing backslash is removed. "\\srv\share\" becomes "\\srv\share",
				// and a path ending in two backslashes keeps one of them.
				if (Microsoft.VisualBasic.CompilerServices.Operators.CompareString(Microsoft.VisualBasic.Strings.Right(sFolderPath, 1), "\\", false) == 0)
				{
					sFolderPath = Microsoft.VisualBasic.Strings.Mid(sFolderPath, 1, checked(Microsoft.VisualBasic.Strings.Len(sFolderPath) - 1));
				}
				// IsValidUNCPath takes the path by ref, so the duplicate check and the add below
				// use whatever value it leaves in sFolderPath.
				if (!NtfsSecurityReports.ReportHelpers.IsValidUNCPath(ref sFolderPath))
				{
					Microsoft.VisualBasic.Interaction.MsgBox("The shared folder/file UNC path is incorrect.", Microsoft.VisualBasic.MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap);
					return;
				}
				
				string sDomainKey;
				// ListItemPresent takes the ListView by ref, so the list goes through a local that
				// is written back afterwards; the same pattern is used around every ref call on
				// lvwFolders below.
				System.Windows.Forms.ListView objFolderList = lvwFolders;
				bool blnItemPresent = NtfsSecurityReports.ReportHelpers.ListItemPresent(ref objFolderList, ref sFolderPath);
				lvwFolders = objFolderList;
				if (blnItemPresent)
				{
					Microsoft.VisualBasic.Interaction.MsgBox("The specified shared folder/file UNC path already exists in the list.", Microsoft.VisualBasic.MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap);
					return;
				}
				
				// The non-short-circuit & makes GetComputerNameFromUncPath run and fill
				// sComputerName even when GB_FullVersion is true. The domain check inside runs
				// only when that flag is false and a computer name was found. In that case a
				// failed lookup, or a lookup that returns an empty domain, ends the add.
				if (!NTFSSecurityManagementSuiteCommon.mGlob.GB_FullVersion & NTFSSecurityManagementSuiteCommon.mGlob.GetComputerNameFromUncPath(sFolderPath, ref sComputerName))
				{
					if (NTFSSecurityManagementSuiteCommon.mGlob.GetComputerDomainName(sComputerName, null, null, true, this.Handle.ToInt32(), ref sDomainName, ref sHostName, ref objError))
					{
						if (NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(sDomainName))
						{
							Microsoft.VisualBasic.Interaction.MsgBox("Unable to determine the domain to which the computer belongs.", Microsoft.VisualBasic.MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap);
							return;
						}
					}
					else
					{
						sErrorMessage = "An unknown error occurred.";
						// The error text is read by late-bound index 1 of objError. When objError
						// is null, the generic message is kept.
						if (!Microsoft.VisualBasic.Information.IsNothing(objError))
						{
							sErrorMessage = Microsoft.VisualBasic.CompilerServices.Conversions.ToString(Microsoft.VisualBasic.CompilerServices.NewLateBinding.LateIndexGet(objError, new object[]{1}, null));
							objError = null;
						}
						Microsoft.VisualBasic.Interaction.MsgBox("Unable to determine domain name to which the computer belongs.\r\n\r\nThe following error occurred while connecting to " + Microsoft.VisualBasic.Strings.Trim(sComputerName) + ":\r\n" + sErrorMessage, Microsoft.VisualBasic.MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap);
						return;
					}
				}
				// Name extraction and the domain lookup run again here for every path, whatever
				// the version flag says. Failures are not reported at this point; if either name
				// comes back empty, the add uses the unkeyed branch below.
				NTFSSecurityManagementSuiteCommon.mGlob.GetComputerNameFromUncPath(sFolderPath, ref sComputerName);
				
				NTFSSecurityManagementSuiteCommon.mGlob.GetComputerDomainName(sComputerName, null, null, true, this.Handle.ToInt32(), ref sDomainName, ref sHostName, ref objError);
				
				if (!NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(sDomainName) & !NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(sHostName))
				{
					sDomainKey = string.Empty;
					// The key is "D", the domain, a backslash and the host. Domain CORP and host
					// FS01 give "DCORP\FS01". UpdateFolderList receives it together with
					// ListSourceServerNames.
					sDomainKey = "D" + sDomainName + "\\" + sHostName;
					// The path must exist as a directory or a file at the time it is added.
					// Otherwise only a message is shown, and the text box keeps the path so it can
					// be corrected.
					if (!System.IO.Directory.Exists(sFolderPath) & !System.IO.File.Exists(sFolderPath))
					{
						Microsoft.VisualBasic.Interaction.MsgBox("Unable to access \"" + sFolderPath + "\"", Microsoft.VisualBasic.MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap);
					}
					else
					{
						frmRevokePermissionWizard objForm = this;
						objFolderList = lvwFolders;
						objForm.UpdateFolderList(ref objFolderList, ref sFolderPath, ref ListSourceServerNames, sDomainKey, ref blnResult);
						lvwFolders = objFolderList;
						blnAdded = true;
					}
				}
				else
				{
					if (!System.IO.Directory.Exists(sFolderPath) & !System.IO.File.Exists(sFolderPath))
					{
						Microsoft.VisualBasic.Interaction.MsgBox("Unable to access \"" + sFolderPath + "\"", Microsoft.VisualBasic.MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap);
					}
					else
					{
						frmRevokePermissionWizard objForm = this;
						objFolderList = lvwFolders;
						// This is the same add as the keyed branch, but with an empty domain key,
						// used when the domain or the host is unknown.
						objForm.UpdateFolderList(ref objFolderList, ref sFolderPath, ref ListSourceServerNames, "", ref blnResult);
						lvwFolders = objFolderList;
						blnAdded = true;
					}
				}
				
				// The list is repainted and the input cleared only after a successful add, so a
				// rejected path stays in txtFolderPath.
				if (blnAdded)
				{
					lvwFolders_Paint();
					
					txtFolderPath.Text = null;
				}
				
				if (!Microsoft.VisualBasic.Information.IsNothing(objError))
				{
					objError = null;
				}
			}
			catch (System.Exception ex)
			{
				// SetProjectError fills the VB Err object from ex, so Err().Number and
				// Err().Description describe this exception. ClearProjectError then resets it.
				Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(ex);
				
				NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Microsoft.VisualBasic.Information.Err().Number, Microsoft.VisualBasic.Information.Err().Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "cmdAddFolder_Click");
				Microsoft.VisualBasic.CompilerServices.ProjectData.ClearProjectError();
			}
		}
		
		/// <summary>
		/// Moves the wizard to the page given by _currentFrame, and handles Finish. Each page branch shows
		/// one panel and hides the others. The panels are the same set, checked in the same order,
		/// in every branch.
		/// </summary>
		public void ToggleFrames()
		{
			Dictionary<string, List<string>> dictItems;
			short lRes;
			string sFileContent = "";
			
			string sDynamicathourizationReportname;
			
			sDynamicathourizationReportname = "";
			
			short iTotSubDirs;
			List<string> Status;
			
			Status = new List<string>();
			
			dictItems = new Dictionary<string, List<string>>();
			try
			{
				// for revoke a report is generated
				lRes = 255;
				
				// The name is trimmed. An empty name leads to the unsaved-report path below.
				sDynamicathourizationReportname = txtTemplateName.Text.Trim();
				// determine the handler to be invoked
				if (lRes > 200 & lRes < 300)
				{
					// lRes was just set to 255, so the 200 to 300 test always passes and the
					// Finish checks run on every call. Finish is detected by cmdCancel's text
					// being exactly "&Finish", compared case-sensitively. When a search is loaded,
					// it is saved under the template name and the form closes with
					// DialogResult.Yes.
					if (Microsoft.VisualBasic.CompilerServices.Operators.CompareString(cmdCancel.Text, "&Finish", false) == 0 & IsSearchLoaded)
					{
						cmdCancel.Enabled = false;
						
						ZXfcp.Visible = false;
						LR5v1.Visible = false;
						
						// The folder list goes through gcu only when RevokeMode is 0 or radAllAccounts is
						// checked, and always before SaveSearch.
						if (RevokeMode == 0 | radAllAccounts.Checked)
						{
							System.Windows.Forms.ListView objFolderList;
							frmRevokePermissionWizard objForm = this;
							objFolderList = lvwFolders;
							objForm.gcu(ref objFolderList);
							lvwFolders = objFolderList;
						}
						SaveSearch(false, ref sDynamicathourizationReportname);
						
						fys.IsSearchReport = true;
						DialogResult = System.Windows.Forms.DialogResult.Yes;
						Close();
					}
					else if (Microsoft.VisualBasic.CompilerServices.Operators.CompareString(cmdCancel.Text, "&Finish", false) == 0)
					{
						// With no loaded search and no name, nothing is saved. The run is labelled
						// "<New search(unsaved)>" and _permissionManagerInfo is filled by
						// PrepareFolderPermissionsReport. That method sets DialogResult to OK,
						// which this branch replaces with Yes before Close.
						if (string.IsNullOrEmpty(sDynamicathourizationReportname))
						{
							sDynamicathourizationReportname = "<New search(unsaved)>";
							cmdCancel.Enabled = false;
							ZXfcp.Visible = false;
							LR5v1.Visible = false;
							
							frmRevokePermissionWizard objForm = this;
							string sReportId = REPORT_ID;
							System.Windows.Forms.ListView objFolderList = lvwFolders;
							System.Windows.Forms.TreeView objTree = AdvanceSettingsViewOptionsTree;
							objForm.PrepareFolderPermissionsReport(ref sReportId, ref objFolderList, ref objTree, sDynamicathourizationReportname);
							// PrepareFolderPermissionsReport does not replace the tree, so this
							// cast gets back the same control that was passed in.
							AdvanceSettingsViewOptionsTree = (Treeviewandcheckbox)objTree;
							lvwFolders = objFolderList;
							DialogResult = System.Windows.Forms.DialogResult.Yes;
							Close();
						}
						else
						{
							// With a name but no loaded search, the same gcu, save and close steps
							// run as in the loaded-search case.
							ZXfcp.Visible = false;
							LR5v1.Visible = false;
							cmdCancel.Enabled = false;
							if (RevokeMode == 0 | radAllAccounts.Checked)
							{
								System.Windows.Forms.ListView objFolderList;
								frmRevokePermissionWizard objForm = this;
								objFolderList = lvwFolders;
								objForm.gcu(ref objFolderList);
								lvwFolders = objFolderList;
							}
							SaveSearch(false, ref sDynamicathourizationReportname);
							
							fys.IsSearchReport = true;
							DialogResult = System.Windows.Forms.DialogResult.Yes;
							Close();
						}
						// This runs after Close in the same call, and the frame handling below
						// also still runs in this call.
						if (RevokeMode == 0)
						{
							_currentFrame = 5;
						}
						else
						{
							_currentFrame = 6;
						}
					}
				}
				
				fzq();
				// at this point the key will become REPORT_KEY where key is the report number
				if (Microsoft.VisualBasic.CompilerServices.Operators.CompareString(_permissionManagerInfo.ReportKey, "", false) != 0)
				{
					// "Report12" becomes 12. If the remainder is not numeric or does not fit in a
					// short, the conversion throws and the catch logs it, so no panel changes in
					// that call.
					lRes = Microsoft.VisualBasic.CompilerServices.Conversions.ToShort(Microsoft.VisualBasic.Strings.Replace(_permissionManagerInfo.ReportKey, "Report", "", 1, -1, Microsoft.VisualBasic.CompareMethod.Binary));
				}
				
				// Page 1 shows the revoke options and disables cmdOK; no branch in this method
				// enables it again.
				if (_currentFrame == 1) // the first frame
				{
					cmdOK.Enabled = false;
					pnlRevokeOptions.Visible = true;
					pnlFolders.Visible = false;
					pnlAccountsSelection.Visible = false;
					pnlPermissions.Visible = false;
					pnlSaveTemplate.Visible = false;
					pnlSummary.Visible = false;
					pnlRevokeOptions.BringToFront();
					ZXfcp.Visible = false;
					LR5v1.Visible = false;
				}
				else if (_currentFrame == 2)
				{
					pnlFolders.Visible = true;
					pnlRevokeOptions.Visible = false;
					pnlAccountsSelection.Visible = false;
					pnlPermissions.Visible = false;
					pnlSaveTemplate.Visible = false;
					pnlSummary.Visible = false;
					pnlFolders.BringToFront();
					ZXfcp.Visible = false;
					LR5v1.Visible = false;
				}
				else if (_currentFrame == 3) // this is the method frame
				{
					// Page 3 depends on RevokeMode. Mode 1 shows account selection. Mode 0 goes
					// straight to the summary unless Finish is already showing. Any other mode
					// leaves the panels as they were.
					if (RevokeMode == 1)
					{
						pnlAccountsSelection.Visible = true;
						pnlRevokeOptions.Visible = false;
						pnlFolders.Visible = false;
						pnlPermissions.Visible = false;
						pnlSaveTemplate.Visible = false;
						pnlSummary.Visible = false;
						pnlAccountsSelection.BringToFront();
						
						ZXfcp.Visible = false;
						LR5v1.Visible = false;
					}
					else if (RevokeMode == 0)
					{
						if (!string.Equals(cmdCancel.Text, "&Finish") && !string.Equals(cmdCancel.Text, "&Finish"))
						{
							
							// CollectSelectedPermissions is called before LoadSummary, the same
							// order used on page 5 for mode 1.
							CollectSelectedPermissions();
							LoadSummary();
							pnlSummary.Visible = true;
							pnlRevokeOptions.Visible = false;
							pnlFolders.Visible = false;
							pnlAccountsSelection.Visible = false;
							pnlPermissions.Visible = false;
							pnlSaveTemplate.Visible = false;
							pnlSummary.BringToFront();
							
							// The two summary branches are the only ones that make ZXfcp and LR5v1
							// visible; every other branch here hides them.
							ZXfcp.Visible = true;
							LR5v1.Visible = true;
							
						}
						
					}
				}
				else if (_currentFrame == 4)
				{
					if (RevokeMode == 1)
					{
						// For mode 1, page 4 shows the permissions tree expanded with its first
						// root node selected. On an empty tree Nodes[0] throws, and the catch logs
						// it.
						pnlPermissions.Visible = true;
						pnlRevokeOptions.Visible = false;
						pnlFolders.Visible = false;
						pnlAccountsSelection.Visible = false;
						pnlSaveTemplate.Visible = false;
						pnlSummary.Visible = false;
						pnlPermissions.BringToFront();
						
						AdvanceSettingsViewOptionsTree.ExpandAll();
						AdvanceSettingsViewOptionsTree.SelectedNode = AdvanceSettingsViewOptionsTree.Nodes[0];
						
						ZXfcp.Visible = false;
						LR5v1.Visible = false;
					}
					else if (RevokeMode == 0)
					{
						if (!string.Equals(cmdCancel.Text, "&Finish"))
						{
							// For mode 0, page 4 is the last page. It shows the save-template
							// panel, moves _currentFrame to _finalFrame and relabels cmdCancel, so
							// the next call takes the Finish path. Because _currentFrame now
							// equals _finalFrame, the block at the end also renames cmdClose.
							ZXfcp.Visible = false;
							LR5v1.Visible = false;
							pnlSaveTemplate.Visible = true;
							pnlRevokeOptions.Visible = false;
							pnlFolders.Visible = false;
							pnlAccountsSelection.Visible = false;
							pnlPermissions.Visible = false;
							pnlSummary.Visible = false;
							pnlSaveTemplate.BringToFront();
							_currentFrame = _finalFrame;
							cmdCancel.Text = "&Finish";
						}
					}
					
				}
				else if (_currentFrame == 5)
				{
					if (RevokeMode == 1)
					{
						// Page 5 does something only in mode 1, where it builds and shows the
						// summary.
						CollectSelectedPermissions();
						
						LoadSummary();
						
						ZXfcp.Visible = true;
						LR5v1.Visible = true;
						pnlSummary.Visible = true;
						pnlRevokeOptions.Visible = false;
						pnlFolders.Visible = false;
						pnlAccountsSelection.Visible = false;
						pnlPermissions.Visible = false;
						pnlSaveTemplate.Visible = false;
						pnlSummary.BringToFront();
					}
					
				}
				else if (_currentFrame == 6 && !string.Equals(cmdCancel.Text, "&Finish"))
				{
					// Avoid pressing finish again
					ZXfcp.Visible = false;
					LR5v1.Visible = false;
					// Unlike the other pages, page 6 does not hide the other panels; BringToFront
					// is what puts the save-template panel on top.
					pnlSaveTemplate.Visible = true;
					pnlSaveTemplate.BringToFront();
				}
				// enable the finish button on the last frame
				if (_currentFrame == _finalFrame)
				{
					// Whenever the current page is _finalFrame, cmdCancel reads "&Finish", so the
					// next call goes through the Finish handling above.
					cmdCancel.Text = "&Finish";
					cmdClose.Text = "&Close";
					
				}
			}
			catch (System.Exception rc)
			{
				// The log entry uses the VB Err object that SetProjectError fills from the caught
				// exception.
				Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(rc);
				System.Exception iEx = rc;
				NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Microsoft.VisualBasic.Information.Err().Number, Microsoft.VisualBasic.Information.Err().Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "ToggleFrames");
				Microsoft.VisualBasic.CompilerServices.ProjectData.ClearProjectError();
			}
		}
		/// <summary>
		/// Fills _permissionManagerInfo with the folders, the accounts, the removal options and the sub-folder rules,
		/// and sets DialogResult to OK. SelectedOptions holds readable lines describing the chosen
		/// options.
		/// </summary>
		private void PrepareFolderPermissionsReport(ref string sValue, ref System.Windows.Forms.ListView objListFolderNamesToCollect, ref System.Windows.Forms.TreeView objTreeToFetchMetaData, string strReportName)
		{
			short lCounter;
			int lTotalItems, iCounter;
			List<string> TrusteeList, FolderList, Permissions, lstAccessMaskList;
			
			string sTrustee;
			
			System.Windows.Forms.ListViewItem sCurrentListItem;
			
			string sSuffix, sSuffix1;
			
			System.Exception iEx;
			int lstCounter;
			System.Collections.IEnumerator rsCounter1 = default;
			System.Collections.IEnumerator rsCounter2 = default;
			
			try
			{
				TrusteeList = new List<string>();
				
				FolderList = new List<string>();
				
				Permissions = new List<string>();
				
				string sResult = string.Empty;
				
				// Refresh and the wait cursor are set before the collection work. The cursor
				// returns to Default only at the end of the try block.
				this.Refresh();
				
				System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
				
				lTotalItems = 0;
				
				// Folder paths are the Text of each item in the passed list, in list order.
				// Duplicates are kept.
				for (iCounter = 0; iCounter <= objListFolderNamesToCollect.Items.Count - 1; iCounter++)
				{
					FolderList.Add(objListFolderNamesToCollect.Items[iCounter].Text);
				}
				
				try
				{
					// Accounts come from lvwSelectedAccounts, not from a parameter. Names are
					// trimmed, blanks are skipped, and repeats are dropped by List.Contains, which
					// is case-sensitive. " CORP\bob" and "CORP\bob" count once, but "corp\bob" is
					// kept as a separate entry.
					rsCounter1 = lvwSelectedAccounts.Items.GetEnumerator();
					while (rsCounter1.MoveNext())
					{
						sCurrentListItem = (System.Windows.Forms.ListViewItem) rsCounter1.Current;
						if (!string.IsNullOrEmpty(sCurrentListItem.Text.Trim()) && !TrusteeList.Contains(sCurrentListItem.Text.Trim()))
						{
							TrusteeList.Add(sCurrentListItem.Text.Trim());
						}
					}
				}
				finally
				{
					// The enumerator is disposed only if it implements IDisposable, the same
					// cleanup that foreach performs.
					if (rsCounter1 is IDisposable)
					{
						(rsCounter1 as IDisposable).Dispose();
					}
				}
				
				
				// Permissions collects the readable lines in a fixed order: the scope; the account
				// mode and permission mode (only under rdbSpecific); exact match; sub-folders; the
				// start and end patterns; leaf nodes; the level rules; and include-files last.
				// Every "&" is removed from control texts, so "&All" becomes "All".
				if (rdbAll.Checked) // for all accounts
				{
					Permissions.Add(rdbAll.Text.Replace("&", ""));
				}
				else
				{
					Permissions.Add(rdbSpecific.Text.Replace("&", ""));
				}
				
				if(rdbSpecific.Checked)
				{
					if (radAllAccounts.Checked) // for all accounts
					{
						Permissions.Add(radAllAccounts.Text.Replace("&", ""));
					}
					else if(optOrphanedSIDRemoval.Checked)
					{
						Permissions.Add(optOrphanedSIDRemoval.Text.Replace("&", ""));
					}
					else
					{
						Permissions.Add(radselectedAccounts.Text.Replace("&", ""));
					}
					
					if (chkAllPermission.Checked) // for all Permissions
					{
						Permissions.Add(chkAllPermission.Text.Replace("&", ""));
					}
					else
					{
						Permissions.Add(chkAppyDACL.Text.Replace("&", ""));
					}
				}
				
				if (chkExactPermissionMatch.Checked)
				{
					Permissions.Add(chkExactPermissionMatch.Text.Replace("&", ""));
				}
				
				if (chkIncludeSubFolder.Checked)
				{
					Permissions.Add(chkIncludeSubFolder.Text.Replace("&", ""));
				}
				
				
				// ApplyPermissionList is read only after CollectSelectedPermissions has run.
				lstAccessMaskList = GetSelectedAceType();
				
				CollectSelectedPermissions();
				
				_permissionManagerInfo.ApplyPermissions = ApplyPermissionList;
				
				_permissionManagerInfo.SharedFolderCounter = System.Convert.ToString(lTotalItems);
				_permissionManagerInfo.GroupsRequired = false;
				_permissionManagerInfo.SharedFolderList = FolderList;
				_permissionManagerInfo.IsDialogCancelled = false;
				_permissionManagerInfo.SelectedAceTypeList = lstAccessMaskList;
				_permissionManagerInfo.SearchReportName = strReportName;
				// Each IIf and ToBoolean pair copies one control's checked state into a flag. The
				// exact-match, sub-folder and files flags test CheckState == Checked, so an
				// indeterminate box counts as false.
				_permissionManagerInfo.RemoveAllAccount = Microsoft.VisualBasic.CompilerServices.Conversions.ToBoolean(Microsoft.VisualBasic.Interaction.IIf(rdbAll.Checked, true, false));
				_permissionManagerInfo.RemoveSelectedAccount = Microsoft.VisualBasic.CompilerServices.Conversions.ToBoolean(Microsoft.VisualBasic.Interaction.IIf(rdbSpecific.Checked, true, false));
				_permissionManagerInfo.RemoveoptionAllAccount = Microsoft.VisualBasic.CompilerServices.Conversions.ToBoolean(Microsoft.VisualBasic.Interaction.IIf(radAllAccounts.Checked, true, false));
				_permissionManagerInfo.RemoveoptionselectedAccount = Microsoft.VisualBasic.CompilerServices.Conversions.ToBoolean(Microsoft.VisualBasic.Interaction.IIf(radselectedAccounts.Checked, true, false));
				_permissionManagerInfo.RemoveallPermissionsEntry = Microsoft.VisualBasic.CompilerServices.Conversions.ToBoolean(Microsoft.VisualBasic.Interaction.IIf(chkAllPermission.Checked, true, false));
				_permissionManagerInfo.RemoveselectedPermissionsEntry = Microsoft.VisualBasic.CompilerServices.Conversions.ToBoolean(Microsoft.VisualBasic.Interaction.IIf(chkAppyDACL.Checked, true, false));
				
				_permissionManagerInfo.ExactMatch = Microsoft.VisualBasic.CompilerServices.Conversions.ToBoolean(Microsoft.VisualBasic.Interaction.IIf(chkExactPermissionMatch.CheckState == System.Windows.Forms.CheckState.Checked, true, false));
				_permissionManagerInfo.ApplySubDirs = Microsoft.VisualBasic.CompilerServices.Conversions.ToBoolean(Microsoft.VisualBasic.Interaction.IIf(chkIncludeSubFolder.CheckState == System.Windows.Forms.CheckState.Checked, true, false));
				_permissionManagerInfo.ApplySubFiles = Microsoft.VisualBasic.CompilerServices.Conversions.ToBoolean(Microsoft.VisualBasic.Interaction.IIf(chkIncludeFiles.CheckState == System.Windows.Forms.CheckState.Checked, true, false));
				_permissionManagerInfo.RemoveOrphanedAccount = Microsoft.VisualBasic.CompilerServices.Conversions.ToBoolean(Microsoft.VisualBasic.Interaction.IIf(optOrphanedSIDRemoval.Checked, true, false));
				_permissionManagerInfo.OrphanedSID = SelectedOrphanedSID;
				
				// SelectedAccounts is assigned only in selected-account mode. In the other mode
				// _permissionManagerInfo keeps whatever list it already held.
				if (rdbSpecific.Checked)
				{
					_permissionManagerInfo.SelectedAccounts = TrusteeList;
				}
				
				_permissionManagerInfo.SearchStartStringList = SearchStartStringlist;
				// When the start list is not empty, a heading line is added, followed by numbered
				// entries. Whitespace-only entries are skipped and use no number, so ["abc", " ",
				// "def"] gives "1. abc" and "2. def". The heading is added even if every entry is
				// blank.
				if (SearchStartStringlist.Count != 0)
				{
					Permissions.Add("Revoke sub-folders that starts with: ");
					lstCounter = 1;
					foreach (string str1 in SearchStartStringlist)
					{
						if (!string.IsNullOrWhiteSpace(str1))
						{
							Permissions.Add(Microsoft.VisualBasic.CompilerServices.Conversions.ToString(lstCounter) + "." + Microsoft.VisualBasic.Strings.Space(1) + str1);
							lstCounter = checked(lstCounter + 1);
						}
					}
				}
				_permissionManagerInfo.SearchEndStringList = SearchEndStringlist;
				if (SearchEndStringlist.Count != 0)
				{
					Permissions.Add("Revoke sub-folders that ends with: ");
					// Numbering starts again at 1 for the end patterns.
					lstCounter = 1;
					foreach (string str2 in SearchEndStringlist)
					{
						if (!string.IsNullOrWhiteSpace(str2))
						{
							Permissions.Add(Microsoft.VisualBasic.CompilerServices.Conversions.ToString(lstCounter) + "." + Microsoft.VisualBasic.Strings.Space(1) + str2);
							lstCounter = checked(lstCounter + 1);
						}
					}
				}
				
				_permissionManagerInfo.ApplyLeafNodes = ApplyLeafNodes;
				if (_permissionManagerInfo.ApplyLeafNodes)
				{
					Permissions.Add("Revoke accounts only from all leaf nodes in the shared folder");
				}
				// Subfolderlevel, RevokeSuffix and IncludeLevels are always copied. In the level
				// lines below, the level number and RevokeSuffix are joined with no space between
				// them.
				_permissionManagerInfo.Subfolderlevel = Subfolderlevel;
				_permissionManagerInfo.RevokeSuffix = RevokeSuffix;
				_permissionManagerInfo.IncludeLevels = IncludeLevels;
				
				// Each of the three level flags adds its own line, so more than one level line
				// appears if more than one flag is set.
				_permissionManagerInfo.ApplyUptoNlevel = ApplyUptoNlevel;
				if (_permissionManagerInfo.ApplyUptoNlevel)
				{
					Permissions.Add("Apply upto " + _permissionManagerInfo.Subfolderlevel.ToString() + _permissionManagerInfo.RevokeSuffix + " level(s) of sub-folder(s) in the shared folder");
				}
				_permissionManagerInfo.ApplyonNlevel = ApplyonNlevel;
				if (_permissionManagerInfo.ApplyonNlevel)
				{
					Permissions.Add("Apply only on " + _permissionManagerInfo.Subfolderlevel.ToString() + _permissionManagerInfo.RevokeSuffix + " level of sub-folder(s) in the shared folder");
				}
				_permissionManagerInfo.ApplyafterNlevel = ApplyafterNlevel;
				if (_permissionManagerInfo.ApplyafterNlevel)
				{
					Permissions.Add("Apply after " + _permissionManagerInfo.Subfolderlevel.ToString() + _permissionManagerInfo.RevokeSuffix + " level(s) of sub-folder(s) in the shared folder");
				}
				
				if (chkIncludeFiles.Checked)
				{
					Permissions.Add(chkIncludeFiles.Text.Replace("&", ""));
				}
				
				// SelectedOptions is assigned only after every line has been added.
				_permissionManagerInfo.SelectedOptions = Permissions;
				
				NtfsSecurityReports.ReportHelpers.LockWindowUpdate(0);
				
				DialogResult = System.Windows.Forms.DialogResult.OK;
				
				System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
				NtfsSecurityReports.ReportHelpers.LockWindowUpdate(0);
			}
			catch (System.Exception ex)
			{
				Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(ex);
				iEx = ex;
				NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Microsoft.VisualBasic.Information.Err().Number, Microsoft.VisualBasic.Information.Err().Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "PrepareFolderPermissionsReport");
				Microsoft.VisualBasic.CompilerServices.ProjectData.ClearProjectError();
			}
		}
		
		/// <summary>
		/// Returns true as soon as one host listed for this task and object type has no tblStatus
		/// row whose Src is "\\" plus the host and whose ReportName is the part of strenumobjtype
		/// after its first "-". Returns false when every host has such a row, when no host rows
		/// open, or when the connection fails. strhostname goes to HasData by ref.
		/// </summary>
		private bool HasHostWithoutStatus(ref string sDynamicathourizationReportname, ref string strenumobjtype, ref string strhostname)
		{
			bool functionReturnValue;
			bool blnRslt, blnRSCourse, blnRslt1, blnCheckNameExist;
			object objConn = null;
			object objRs = null;
			bool blnRecordExist;
			string enumobjtype;
			string sSQLQuery = string.Empty;
			
			blnRslt1 = false;
			blnRecordExist = false;
			blnCheckNameExist = false;
			
			// "Task-Shares" gives "Shares". With no "-", InStr returns 0 and Mid from position 1
			// keeps the whole string. The host-list query uses the full strenumobjtype; only the
			// status query uses the shortened part.
			enumobjtype = Microsoft.VisualBasic.Strings.Mid(strenumobjtype, checked(Microsoft.VisualBasic.Strings.InStr(strenumobjtype, "-", Microsoft.VisualBasic.CompareMethod.Binary) + 1));
			// Backend 0 uses late-bound ADODB objects. Backend 1 uses the Ex helpers and a table
			// prefix from GetTableResName. For any other value nothing opens and the result is
			// false. For backend 0 the prefix stays empty, so the status table is plain
			// [tblStatus].
			if (NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase == 0)
			{
				objConn = Microsoft.VisualBasic.Interaction.CreateObject("ADODB.Connection", "");
				blnRslt1 = NtfsSecurityReports.ReportHelpers.OpenConnection(ref objConn, NtfsSecurityReports.StartupModule.GObj_DataHandler.DbName("Power Search"));
			}
			else if (NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase == 1)
			{
				blnRslt1 = NtfsSecurityReports.ReportHelpers.OpenDBConnectionEx(ref objConn, NtfsSecurityReports.StartupModule.GObj_DataHandler.SingleSQLDbName("Power Search"));
				sSQLQuery = NtfsSecurityReports.StartupModule.GObj_DataHandler.GetTableResName("Power Search");
			}
			if (blnRslt1)
			{
				if (NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase == 0)
				{
					objRs = Microsoft.VisualBasic.Interaction.CreateObject("ADODB.Recordset", "");
					blnRecordExist = NtfsSecurityReports.ReportHelpers.OpenRecordSet(ref objRs, "Select * from [tblHostsListForObjectEnum] where [TaskName] = " + NTFSSecurityManagementSuiteCommon.mGlob.Quotes(sDynamicathourizationReportname) + " And [Enum Object Type] = " + NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strenumobjtype), objConn, NtfsSecurityReports.ReportHelpers.CursorTypes.adOpenForwardOnly, NtfsSecurityReports.ReportHelpers.LockTypes.adLockReadOnly);
				}
				else if (NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase == 1)
				{
					blnRecordExist = NTFSSecurityManagementSuiteCommon.mGlob.OpenRecordsetEx(ref objConn, ref objRs, "Select * from [" + sSQLQuery + "tblHostsListForObjectEnum] where [TaskName] = " + NTFSSecurityManagementSuiteCommon.mGlob.Quotes(sDynamicathourizationReportname) + " And [Enum Object Type] = " + NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strenumobjtype));
				}
				if (blnRecordExist)
				{
					while (Microsoft.VisualBasic.CompilerServices.Conversions.ToBoolean(Microsoft.VisualBasic.CompilerServices.Operators.NotObject(Microsoft.VisualBasic.CompilerServices.NewLateBinding.LateGet(objRs, null, "EOF", new object[]{}, null, null, null)))) // If there is no record in case of server offline we get the record of another host
					{
						string strEnumobjTypeHostName = Microsoft.VisualBasic.CompilerServices.Conversions.ToString(Microsoft.VisualBasic.CompilerServices.NewLateBinding.LateGet(Microsoft.VisualBasic.CompilerServices.NewLateBinding.LateIndexGet(objRs, new object[]{"Host Name"}, null), null, "Value", new object[]{}, null, null, null));
						
						// Only the part after the first backslash is kept: "CORP\FS01" becomes
						// "FS01".
						if (Microsoft.VisualBasic.Strings.InStr(strEnumobjTypeHostName, "\\", Microsoft.VisualBasic.CompareMethod.Binary) != 0)
						{
							strEnumobjTypeHostName = Microsoft.VisualBasic.Strings.Mid(strEnumobjTypeHostName, checked(Microsoft.VisualBasic.Strings.InStr(strEnumobjTypeHostName, "\\", Microsoft.VisualBasic.CompareMethod.Binary) + 1));
						}
						
						
						//'Source
						string sSQLQuery1 = "Select * from [" + sSQLQuery + "tblStatus] where [Src] = " + NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\\\" + strEnumobjTypeHostName) + "  And [ReportName] = " + NTFSSecurityManagementSuiteCommon.mGlob.Quotes(enumobjtype);
						if (!NtfsSecurityReports.ReportHelpers.HasData(ref sSQLQuery1, ref strhostname))
						{
							blnCheckNameExist = true;
							// Leaving the loop early still reaches the recordset and connection
							// closes below.
							break;
						}
						//'End of Source
						Microsoft.VisualBasic.CompilerServices.NewLateBinding.LateCall(objRs, null, "MoveNext", new object[]{}, null, null, null, true);
					}
					
					// The recordset is closed only when it was opened. The connection is closed
					// whenever it was opened. Each is closed with the helper that matches the
					// backend.
					if (NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase == 0)
					{
						bool tmpBool = true;
						NtfsSecurityReports.ReportHelpers.CloseRecordset(ref objRs, ref tmpBool);
					}
					else
					{
						NtfsSecurityReports.ReportHelpers.CloseRecordsetEx(ref objRs);
					}
				}
				if (NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase == 0)
				{
					NtfsSecurityReports.ReportHelpers.CloseConnection(ref objConn);
				}
				else
				{
					NtfsSecurityReports.ReportHelpers.CloseDBConnectionEx(ref objConn);
				}
			}
			functionReturnValue = blnCheckNameExist;
			return functionReturnValue;
		}
		
		/// <summary>
		/// Looks up credentials for each host entry, then runs folder collection for them.
		/// GStr_Resource and GStr_Tab are set on the shared GObj_DataHandler, and the enumerator is
		/// then given that same handler. When lsHostList is null, nothing past the enumerator's
		/// creation runs.
		/// </summary>
		private void CollectFoldersForHosts(List<string> lsHostList)
		{
			NTFSAuditorManager.Enumerator fobjEnumerator;
			List<NTFSSecurityManagementSuiteCommon.DomainUserNameandPasswordInfo> lstDomainUserNamePassword;
			string[] sComputerNames = null;
			lstDomainUserNamePassword = new List<NTFSSecurityManagementSuiteCommon.DomainUserNameandPasswordInfo>();
			
			NtfsSecurityReports.StartupModule.GObj_DataHandler.GStr_Resource = "Reports";
			NtfsSecurityReports.StartupModule.GObj_DataHandler.GStr_Tab = "Reports-Enumeration-Shares";
			fobjEnumerator = new NTFSAuditorManager.Enumerator();
			fobjEnumerator.GObj_DataHandler = NtfsSecurityReports.StartupModule.GObj_DataHandler;
			if (lsHostList != null)
			{
				// With an empty list, no array is created and the loop does not run. The database
				// check and CollectFolderWithDictionary still run, with an empty credential list.
				if (lsHostList.Count > 0)
				{
					// Count - 1 + 1 equals Count, giving one slot per entry.
					sComputerNames = new string[checked(lsHostList.Count - 1 + 1)];
				}
				
				{
					int iCounter;
					string strDomainName, strHostName;
					NTFSSecurityManagementSuiteCommon.DomainUserNameandPasswordInfo fobjDomainUserNamePassword;
					string strHostEntry;
					int ForEndVariable = checked(lsHostList.Count - 1);
					for (iCounter = 0; iCounter <= ForEndVariable; iCounter++)
					{
						strHostName = string.Empty;
						strHostName = lsHostList[iCounter].ToString();
						strHostEntry = string.Empty;
						strHostEntry = strHostName;
						// An entry of the form "DOMAIN\host" is split in two. The host part goes
						// into the name array, and the part before the backslash is passed to the
						// credential lookup as strDomainName. An entry without a backslash is used
						// whole, with an empty strDomainName.
						if (Microsoft.VisualBasic.Strings.InStr(strHostName, "\\", Microsoft.VisualBasic.CompareMethod.Binary) != 0)
						{
							// InStr finds the first backslash. "A\B\C" gives host "B\C" and domain
							// "A". A leading backslash, as in "\FS01", gives host "FS01" and an
							// empty domain.
							strHostName = Microsoft.VisualBasic.Strings.Mid(strHostName, checked(Microsoft.VisualBasic.Strings.InStr(strHostName, "\\", Microsoft.VisualBasic.CompareMethod.Binary) + 1));
						}
						sComputerNames[iCounter] = strHostName;
						strDomainName = string.Empty;
						if (Microsoft.VisualBasic.Strings.InStr(strHostEntry, "\\", Microsoft.VisualBasic.CompareMethod.Binary) != 0)
						{
							strDomainName = Microsoft.VisualBasic.Strings.Mid(strHostEntry, 1, checked(Microsoft.VisualBasic.Strings.InStr(strHostEntry, "\\", Microsoft.VisualBasic.CompareMethod.Binary) - 1));
						}
						// username and password are read from the recordset
						fobjDomainUserNamePassword = new NTFSSecurityManagementSuiteCommon.DomainUserNameandPasswordInfo();
						// The record returned by the lookup replaces the one created just before.
						// One record is added per entry, in order, so positions in
						// lstDomainUserNamePassword match positions in lsHostList.
						fobjDomainUserNamePassword = NtfsSecurityReports.ReportHelpers.GetComputerDomainNameUserNamePasswordList(strHostName, this.Handle.ToInt32(), strDomainName);
						lstDomainUserNamePassword.Add(fobjDomainUserNamePassword);
					}
				}
				
				// The Enumerator tables are checked for the active backend before collection. For
				// any other backend value the check is skipped, but collection still runs.
				if (NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase == 0)
				{
					NtfsSecurityReports.StartupModule.GObj_DataHandler.CheckDb("Enumerator");
				}
				else if (NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase == 1)
				{
					NtfsSecurityReports.StartupModule.GObj_DataHandler.CheckSQLDBTables("Enumerator");
				}
				fobjEnumerator.CollectFolderWithDictionary(ref lstDomainUserNamePassword, false);
			}
			fobjEnumerator = null;
			sComputerNames = null;
		}
	}
}
