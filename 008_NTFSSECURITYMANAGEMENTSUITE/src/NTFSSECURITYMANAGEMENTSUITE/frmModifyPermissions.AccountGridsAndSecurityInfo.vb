' Reads the NTFS access rules of a folder or file, lists the accounts in two grids, shows the
' rights of a chosen entry, and applies permission changes made on the form. LoadDirectoryAccounts
' and LoadFileAccounts append one entry per access rule to the form's shareEnum collection.
' FillAccountGrids and PopulateShareGrids turn that collection into rows, and ShowShareSecurity
' with DisplaySecurityInfo reads it back when an entry is picked. UpdateButtonClick takes its
' target path from Shares(0), applies the change, then clears shareEnum, reloads it and refills
' the grids. AnyStatusMissing checks status rows per server in a database, and CollectShareFolders
' gathers credentials per server before running a share enumeration.
Imports Pelvera.Windows.Management
Imports Pelvera.Windows.Application
Imports Microsoft.Win32
Imports NTFSSecurityManagementSuiteCommon
Imports System.ComponentModel
Imports Pelvera.DirectoryServices
Imports NTFSAuditorManager
Imports Pelvera.NTFSManager
Imports System.Threading
Imports NtfsSecurityReports
Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmModifyPermissions
    Inherits System.Windows.Forms.Form




    ''' <summary>
    ''' Returns True as soon as one server has no tblStatus row for this report, and False for an
    ''' empty list or when every server has a row. The report name is the text after the first "-"
    ''' in reportId, so "12-Shares" gives "Shares"; with no "-", InStr returns 0 and Mid keeps the
    ''' whole id.
    ''' </summary>
    Private Function AnyStatusMissing(ByRef serverList As List(Of String), ByRef reportId As String, ByRef connectionInfo As String, ByVal databasePrefix As String) As Boolean

        Dim sQueryString As String
        Dim statusMissing As Boolean
        Dim serverName As String
        Dim reportName As String
        sQueryString = String.Empty
        statusMissing = False
        reportName = Mid(reportId, InStr(reportId, "-") + 1)
        If serverList.Count > 0 Then
            ' The Access backend uses bare table names, so any prefix is dropped and the query
            ' names just "tblStatus".
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                databasePrefix = String.Empty
            End If
            For Each serverEntry As String In serverList
                ' Only the part after the first "\" is kept, so "DOMAIN\SRV01" becomes "SRV01" and
                ' is matched against Src as "\\SRV01".
                If InStr(serverEntry, "\") <> 0 Then
                    serverName = Mid(serverEntry, InStr(serverEntry, "\") + 1)

                Else
                    ' With no "\", the whole entry is matched against
                    ' Src with "\\" put in front of it.
                    serverName = serverEntry

                End If

                sQueryString = "Select * from [" & databasePrefix & "tblStatus]where [Src] = " & _
             NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\" & serverName) & "  And [ReportName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(reportName)

                ' One missing row is enough, so the loop stops at the first server without status
                ' data.
                If Not ReportHelpers.HasData(sQueryString, connectionInfo) Then
                    statusMissing = True
                    Exit For

                End If
            Next
        End If
        Return statusMissing

    End Function
    ''' <summary>
    ''' Builds one credentials entry per server, in list order, and passes the whole list to the
    ''' enumerator. bDataCommit is passed through unchanged. A null list skips the work entirely. An
    ''' empty list still runs CheckDb and the collection, only with no credentials in it.
    ''' </summary>
    Private Sub CollectShareFolders(ByVal serverList As List(Of String), bDataCommit As Boolean)

        Dim startIndex, index As Integer
        Dim serverNames(), serverName, fullName As String
        Dim credentials As DomainUserNameandPasswordInfo
        Dim oDomainUserNameandPasswordInfolist As List(Of DomainUserNameandPasswordInfo)
        Dim folderEnumerator As NTFSChangeAuditorAnalyser.Enumerator
        serverNames = Nothing
        oDomainUserNameandPasswordInfolist = New List(Of DomainUserNameandPasswordInfo)
        ' The shared data handler is tagged with the resource and tab before the enumerator is
        ' given the same handler object.
        StartupModule.GObj_DataHandler.GStr_Resource = "Reports"
        StartupModule.GObj_DataHandler.GStr_Tab = "Reports-Enumeration-Shares"
        folderEnumerator = New NTFSChangeAuditorAnalyser.Enumerator
        folderEnumerator.GObj_DataHandler = StartupModule.GObj_DataHandler
        If serverList IsNot Nothing Then
            If serverList.Count > 0 Then
                ReDim serverNames(serverList.Count - 1)
            End If
            startIndex = 0
            For index = startIndex To serverList.Count - 1

                serverName = String.Empty
                serverName = serverList(index).ToString

                fullName = String.Empty
                fullName = serverName
                credentials = New DomainUserNameandPasswordInfo

                ' For "DOMAIN\SRV01" the server part is "SRV01" and the domain part is "DOMAIN".
                ' An entry with no "\" keeps its whole text as the server and an empty domain.
                If InStr(serverName, "\") <> 0 Then
                    serverName = Mid(serverName, InStr(serverName, "\") + 1)

                End If

                serverNames(index) = serverName

                Dim domainName As String
                domainName = String.Empty
                If InStr(fullName, "\") <> 0 Then
                    domainName = Mid(fullName, 1, InStr(fullName, "\") - 1)

                End If
                ' The form's window handle is passed as an Int32, along with the server and domain
                ' split out above.
                credentials = ReportHelpers.GetComputerDomainNameUserNamePasswordList(serverName, Me.Handle.ToInt32, domainName)
                oDomainUserNameandPasswordInfolist.Add(credentials)

            Next


            ' The database is checked for the enumerator only after every server's credentials
            ' have been gathered, and just before the collection starts.
            StartupModule.GObj_DataHandler.CheckDb("Enumerator")

            folderEnumerator.CollectFolderWithDictionary(oDomainUserNameandPasswordInfolist, bDataCommit)

        End If
        folderEnumerator = Nothing
        serverNames = Nothing
    End Sub
    ''' <summary>
    ''' Appends every access rule of the folder to shareEnum and does not clear it first. Callers
    ''' must clear it themselves if they want only this folder's rules.
    ''' </summary>
    Private Sub LoadDirectoryAccounts(SharePath As String)

        Dim accessrule As System.Security.AccessControl.FileSystemAccessRule
        Dim somedirectory As System.Security.AccessControl.DirectorySecurity

        Try
            ' Only the Access section (the DACL) is read, because owner and audit data are not
            ' used here.
            somedirectory = System.IO.Directory.GetAccessControl(SharePath, Security.AccessControl.AccessControlSections.Access)

            ' A protected DACL does not inherit from its parent, so the inherit box is unticked.
            ' An unprotected DACL ticks it.
            If somedirectory.AreAccessRulesProtected Then
                InheritCheckBox.Checked = False
            Else
                InheritCheckBox.Checked = True
            End If
            Dim ServerName As String
            Dim accountname As String
            ServerName = GetServerNameFromUNCPath(SharePath)

            Dim index As Integer = 0

            statusupdater.OnProcessStatusUpdate("Loading Accounts from the Share")

            ' Both explicit and inherited rules are returned, with identities as SIDs, so that
            ' TranslateAccountSid can resolve names against the server taken from the UNC path.
            For Each accessrule In somedirectory.GetAccessRules(True, True, GetType(System.Security.Principal.SecurityIdentifier))
                accountname = TranslateAccountSid(accessrule.IdentityReference, ServerName, _accountSid, _accountName)
                If String.Equals(accountname, "Unknown Account", StringComparison.InvariantCultureIgnoreCase) Then
                    ' A SID that cannot be resolved gets the raw SID appended, so that two
                    ' different unknown accounts do not share one name in the grids.
                    accountname = accountname & "(" & accessrule.IdentityReference.ToString & ")"
                    shareEnum.Add(SharePath, accountname, accessrule.FileSystemRights, accessrule.AccessControlType, accessrule.InheritanceFlags, accessrule.PropagationFlags, accessrule.IsInherited, accessrule.IdentityReference)
                Else
                    shareEnum.Add(SharePath, accountname, accessrule.FileSystemRights, accessrule.AccessControlType, accessrule.InheritanceFlags, accessrule.PropagationFlags, accessrule.IsInherited, accessrule.IdentityReference)

                End If

            Next

        Catch ex As Exception

            ' A failure sets IsErrorFreeStatus to False, and the rules added before the failure
            ' stay in shareEnum.
            IsErrorFreeStatus = False
            ' 76 is the VB "Path not found" error. Any other error is logged and added to
            ' ErrorDescription with its own description.
            If Err.Number = 76 Then
                ErrorDescription.Add(SharePath & " not found")
                WriteToLog(Err.Number, SharePath & " not found", MODULE_NAME, "LoadUsersforDirectory")
            Else
                ErrorDescription.Add(Err.Description)
                WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadUsersforDirectory")
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Clears both grids and rebuilds them from shareEnum. FillContentGrid gets one row per entry.
    ''' ShareGrid gets one row per distinct account. Rows are added through Invoke, so the grids are
    ''' changed on the thread that owns them. Any error is only logged, and the grids may then be
    ''' partly filled.
    ''' </summary>
    Private Sub FillAccountGrids(ByRef ShareGrid As DataGridView, ByRef FillContentGrid As DataGridView)
        Try
            ShareGrid.Rows.Clear()
            FillContentGrid.Rows.Clear()
            Dim accountfound As Boolean = False
            If shareEnum.ShareCount > 0 Then
                For j = 0 To shareEnum.Shares.Length - 1
                    ' Content row columns: account name, Allow or Deny, inherited Yes or No, the
                    ' entry's Index, and its SID as text.
                    Dim values() As Object = {shareEnum.Shares(j).AccountName, AccessTypeText(shareEnum.Shares(j).AccessType), YesNoText(shareEnum.Shares(j).Isinherited), shareEnum.Shares(j).Index, shareEnum.Shares(j).Sidvalue.ToString}
                    FillContentGrid.Invoke(New AddAdvancedAccountGridRow(AddressOf AddGridRow), FillContentGrid, values)
                    Dim index() As Object = {shareEnum.Shares(j).AccountName, shareEnum.Shares(j).Index}
                    If ShareGrid.Rows.Count = 0 Then
                        ShareGrid.Invoke(New AddBasicAccountGridRow(AddressOf AddGridRow), ShareGrid, index)
                    Else
                        ' Known accounts are deduplicated by name, so an account with both an
                        ' Allow and a Deny entry appears once in ShareGrid.
                        If Not String.Equals(shareEnum.Shares(j).AccountName, "Unknown Account", StringComparison.InvariantCultureIgnoreCase) Then

                            For i = 0 To ShareGrid.Rows.Count - 1
                                If Object.Equals(ShareGrid(0, i).Value, shareEnum.Shares(j).AccountName) Then
                                    accountfound = True
                                    Exit For
                                Else
                                    accountfound = False
                                End If
                            Next
                        Else
                            For i = 0 To ShareGrid.Rows.Count - 1
                                ' Unknown accounts are deduplicated by SID instead. The Index in
                                ' column 1 of each ShareGrid row is used as a position in Shares,
                                ' so this relies on Index matching the array position.
                                If shareEnum.Shares(CInt(ShareGrid(1, i).Value)).Sidvalue = shareEnum.Shares(j).Sidvalue Then
                                    accountfound = True
                                    Exit For
                                Else
                                    accountfound = False
                                End If
                            Next

                        End If

                        If Not accountfound Then
                            ShareGrid.Invoke(New AddBasicAccountGridRow(AddressOf AddGridRow), ShareGrid, index)
                        End If
                    End If
                    ' Clears the selection highlight that adding a row leaves on the current cell,
                    ' after every entry.
                    ShareGrid.CurrentCell.Selected = False
                    FillContentGrid.CurrentCell.Selected = False
                Next
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "FillAccountGridwithDelegate")
        End Try

    End Sub

    ''' <summary>
    ''' CreateCells uses the grid's columns as a template, so values must be in column order. Extra
    ''' values beyond the column count are not shown. Errors are logged and the row is not added.
    ''' This is the target of both row delegates used by FillAccountGrids.
    ''' </summary>
    Public Shared Sub AddGridRow(ByRef ContentGrid As DataGridView, ByVal values() As Object)
        Try
            Dim newDataRow As New DataGridViewRow
            newDataRow.CreateCells(ContentGrid, values)
            ContentGrid.Rows.Add(newDataRow)
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AddRow")
        End Try
    End Sub

    ''' <summary>
    ''' Same grouping as FillAccountGrids but without Invoke, so it must run on the UI thread.
    ''' Accounts are deduplicated by name only.
    ''' </summary>
    Private Sub PopulateShareGrids()
        Dim gblIsAccountexistinList As Boolean = False
        UsersGrid.Rows.Clear()
        GroupsGrid.Rows.Clear()
        For i As Integer = 0 To shareEnum.Shares.Length - 1

            If UsersGrid.Rows.Count = 0 Then
                ' The first row gets only the account name. Later distinct accounts also get their
                ' Index in the second column.
                UsersGrid.Rows.Add(shareEnum.Shares(i).AccountName)

            Else
                For j = 0 To UsersGrid.Rows.Count - 1
                    If Object.Equals(UsersGrid(0, j).Value, shareEnum.Shares(i).AccountName) Then
                        gblIsAccountexistinList = True
                        Exit For
                    Else
                        gblIsAccountexistinList = False
                    End If
                Next
                If Not gblIsAccountexistinList Then
                    UsersGrid.Rows.Add(shareEnum.Shares(i).AccountName, shareEnum.Shares(i).Index)
                End If
            End If
            ' Every entry goes into GroupsGrid, duplicates included.
            GroupsGrid.Rows.Add(shareEnum.Shares(i).AccountName, AccessTypeText(shareEnum.Shares(i).AccessType), YesNoText(shareEnum.Shares(i).Isinherited), shareEnum.Shares(i).Index)
        Next
    End Sub

    ''' <summary>
    ''' Returns "Yes" for True and "No" for False. It also stores that text in _currentFilter, so
    ''' each call overwrites that field with the last converted value.
    ''' </summary>
    Private Function YesNoText(Applyonto As Boolean) As String
        Dim result As String = String.Empty

        If Applyonto Then

            _currentFilter = "Yes"
        Else
            _currentFilter = "No"
        End If
        Return _currentFilter

    End Function

    ''' <summary>
    ''' Any non-zero value reads as "Deny" and zero as "Allow", in line with AccessControlType,
    ''' where Allow is 0 and Deny is 1.
    ''' </summary>
    Private Function AccessTypeText(value As Short) As String
        Dim result As String = String.Empty

        If value <> 0 Then
            result = "Deny"
        Else
            result = "Allow"
        End If


        Return result
    End Function

    ''' <summary>
    ''' Same rule loading as LoadDirectoryAccounts but for a file, and it also refills UsersGrid and
    ''' GroupsGrid itself. Every failure is reported with its own description, with no special text
    ''' for path not found.
    ''' </summary>
    Private Sub LoadFileAccounts(FileORDirectory As String)
        Dim accessrule As System.Security.AccessControl.FileSystemAccessRule
        Dim somefile As System.Security.AccessControl.FileSecurity
        Try
            somefile = System.IO.File.GetAccessControl(FileORDirectory, Security.AccessControl.AccessControlSections.Access)

            If somefile.AreAccessRulesProtected Then
                InheritCheckBox.Checked = False
            Else
                InheritCheckBox.Checked = True
            End If

            Dim ServerName As String
            Dim accountname As String
            ServerName = GetServerNameFromUNCPath(FileORDirectory)

            For Each accessrule In somefile.GetAccessRules(True, True, GetType(System.Security.Principal.SecurityIdentifier))
                accountname = TranslateAccountSid(accessrule.IdentityReference, ServerName, _accountSid, _accountName)
                If String.Equals(accountname, "Unknown Account", StringComparison.InvariantCultureIgnoreCase) Then
                    accountname = accountname & "(" & accessrule.IdentityReference.ToString & ")"
                    shareEnum.Add(FileORDirectory, accountname, accessrule.FileSystemRights, accessrule.AccessControlType, accessrule.InheritanceFlags, accessrule.PropagationFlags, accessrule.IsInherited, accessrule.IdentityReference)
                Else
                    shareEnum.Add(FileORDirectory, accountname, accessrule.FileSystemRights, accessrule.AccessControlType, accessrule.InheritanceFlags, accessrule.PropagationFlags, accessrule.IsInherited, accessrule.IdentityReference)
                End If


            Next

            FillAccountGrids(UsersGrid, GroupsGrid)

        Catch ex As Exception

            IsErrorFreeStatus = False

            ErrorDescription.Add(Err.Description)
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadUsersforFile")

        End Try
    End Sub
    ''' <summary>
    ''' Returns the host part of a UNC path, for example "\\SRV01\Share\Dir" gives "SRV01". A path
    ''' that does not start with "\\", such as "C:\Data", gives an empty string. A null path throws
    ''' inside the Try, so it is logged and an empty string is returned.
    ''' </summary>
    Public Function GetServerNameFromUNCPath(ByVal ShareFolderUNCPath As String) As String

        Dim ServerName As String = String.Empty
        Try
            If ShareFolderUNCPath.StartsWith("\\") Then
                ServerName = ShareFolderUNCPath.Remove(0, 2)
                Dim splitarray() As String = Split(ServerName, "\")
                ServerName = splitarray(0)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetServerNameFromUNCPath")
        End Try
        Return ServerName
    End Function
    ''' <summary>
    ''' Shows the first shareEnum entry whose account name (case-sensitive) and Index both match.
    ''' When nothing matches, the panel is left as it was.
    ''' </summary>
    Private Sub ShowShareSecurity(ByVal name As String, ByVal Index As Integer)
        Try

            For i = 0 To shareEnum.Shares.Length - 1
                If String.Equals(name, shareEnum.Shares(i).AccountName) And Index = shareEnum.Shares(i).Index Then
                    GridPanel.Show()
                    GridPanel.BringToFront()
                    DisplaySecurityInfo(shareEnum.Shares(i).sharepath, shareEnum.Shares(i).Permissions, shareEnum.Shares(i).AccessType, shareEnum.Shares(i).Isinherited, shareEnum.Shares(i).inheritanceflag, shareEnum.Shares(i).Propagationflag)
                    Exit For
                End If
            Next

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetSecurityInfo")
        End Try

    End Sub
    ''' <summary>
    ''' Value 0 (Allow) fills the advanced allow boxes and any other value fills the deny boxes.
    ''' Applyonto carries the entry's inherited flag through to those setters.
    ''' </summary>
    Private Sub DisplaySecurityInfo(Foldername As String, Rights As System.Security.AccessControl.FileSystemRights, Value As Short, Applyonto As Boolean, InheritanceFlags As Short, PropagationFlags As Short)
        Try

            If Value = 0 Then
                SetAdvancedAllowRights(Rights, Applyonto)
            Else
                SetAdvancedDenyRights(Rights, Applyonto)
            End If


            Dim StrAce As String
            Dim IsSubfolderandFilesonly As Boolean
            StrAce = InheritanceDescription(Foldername, PropagationFlags, InheritanceFlags)
            ' PropagationFlags 1 (NoPropagateInherit) and 3 (with InheritOnly) tick the box that
            ' limits inheritance to direct children. Values 0 and 2 leave it unticked.
            If PropagationFlags = 0 Or PropagationFlags = 2 Then
                IsSubfolderandFilesonly = False
            Else
                IsSubfolderandFilesonly = True
            End If

            OptionsPanel.Visible = True
            cmboxRightsOption.Text = StrAce
            EnableCheckBox.Checked = IsSubfolderandFilesonly

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ShowSecurityinfo")
        End Try
    End Sub
    ''' <summary>
    ''' Turns .NET InheritanceFlags (1 ContainerInherit, 2 ObjectInherit, 3 both) and
    ''' PropagationFlags (1 NoPropagateInherit, 2 InheritOnly) into the apply-onto text. For
    ''' example, 3 and 2 give "Subfolders and files only". Any combination not listed returns an
    ''' empty string.
    ''' </summary>
    Private Function InheritanceDescription(Foldername As String, PropagationFlags As Short, InheritanceFlags As Short) As String
        Dim description As String = String.Empty

        ' "= 0 = True" compares the Boolean result of "= 0" with True, so it is the same as
        ' testing for 0. And binds tighter than Or, so each Or joins two complete pairs.
        If InheritanceFlags = 0 And PropagationFlags = 0 = True Then
            ' With no inheritance flags, the text depends on whether the path is an existing
            ' folder, so a file gives "Files only".
            If System.IO.Directory.Exists(Foldername) Then
                description = "This folder only"
            Else
                description = "Files only"
            End If
        ElseIf InheritanceFlags = 3 And PropagationFlags = 0 = True Or InheritanceFlags = 3 And PropagationFlags = 1 = True Then
            description = "This folder, subfolders and files"
        ElseIf InheritanceFlags = 1 And PropagationFlags = 0 = True Or InheritanceFlags = 1 And PropagationFlags = 1 = True Then
            description = "This folder and subfolders"
        ElseIf InheritanceFlags = 2 And PropagationFlags = 0 = True Or InheritanceFlags = 2 And PropagationFlags = 1 = True Then
            description = "This folder and files"
        ElseIf InheritanceFlags = 3 And PropagationFlags = 2 = True Or InheritanceFlags = 3 And PropagationFlags = 3 = True Then
            description = "Subfolders and files only"
        ElseIf InheritanceFlags = 1 And PropagationFlags = 2 = True Or InheritanceFlags = 1 And PropagationFlags = 3 = True Then
            description = "Subfolders only"
        ElseIf InheritanceFlags = 2 And PropagationFlags = 2 = True Or InheritanceFlags = 2 And PropagationFlags = 3 = True Then
            description = "Files only"
        End If

        Return description
    End Function


    ''' <summary>
    ''' Applies the basic or advanced rights chosen for the selected account to the path of
    ''' Shares(0), then reloads the rules, logs old and new values and writes a change report. An
    ''' empty shareEnum makes Shares(0) fail, and that error is only logged.
    ''' </summary>
    Private Sub UpdateButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles SecondActionButton.Click
        Dim Permissionmodifier As New PermissionManagerinfo
        Dim StrMsg As String = String.Empty
        Dim objinheritmode As Short
        Dim objrightmode As Short
        Dim rightsApplyonto, oldrightsApplyonto As System.Security.AccessControl.FileSystemRights
        rightsApplyonto = New System.Security.AccessControl.FileSystemRights
        oldrightsApplyonto = New System.Security.AccessControl.FileSystemRights
        Dim StrObjectType As String = String.Empty
        Dim StrObjectpath As String = String.Empty
        Dim bln_notrestrict As Boolean

        Try
            Dim CollectionName As String
            ' The backend is switched to Access for the whole update. The Finally block switches
            ' it back to SQL Server only when it was SQL Server on entry.
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                bln_notrestrict = True
            End If
            NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess
            CollectionName = String.Empty

            StrObjectpath = shareEnum.Shares(0).sharepath
            ' The warning flag is reset on each click, so the limit message appears every time a
            ' run is refused after the limit is reached.
            _evalLimitWarned = False

            If gFennodexEvalType = FENNODEXEvalType.Evaluation Then
                _isEvalVersion = True
            Else
                _isEvalVersion = False


            End If

            If _isEvalVersion Then
                ' Once the session count reaches the limit, the click returns without changing
                ' anything. The count rises only after a successful Collect call.
                If EvalRestrictioncount >= EvalRestrictionvalue Then
                    If _evalLimitWarned = False Then
                        _evalLimitWarned = True
                        MsgBox("The Evaluation version only allows to run 25 task for a session", MsgBoxStyle.Information, mVariables.GStr_MsgCap)
                    End If
                    Exit Sub
                End If

            End If


            If IsBasicAccountSelected Then
                Permissionmodifier.Allowpermissions = GetBasicAllowRights()
                Permissionmodifier.Denypermissions = GetBasicDenyRights()

                Permissionmodifier.SharedFolder = shareEnum.Shares(0).sharepath
                Permissionmodifier.SelectedAccountname = selectedaccountname
                Permissionmodifier.SelectedAccountsid = selectedaccountSid
                ' Basic changes always use inheritance 3 with propagation 0, which is the "This
                ' folder, subfolders and files" combination.
                Permissionmodifier.Inheritenceflag = 3
                Permissionmodifier.Propagationflag = 0
                Permissionmodifier.Basicpermission = True
                Permissionmodifier.lstSelectedIndex = lstindex
                Permissionmodifier.SelectedAccountIndex = SelectedAccount
                Permissionmodifier.SpecialAllowper = IsBasicAllowDisabled()
                Permissionmodifier.SpecialDenyper = IsBasicDenyDisabled()

                ' The old values are logged before any change, so the log shows the state the
                ' update started from.
                ModifierLog("Basic Permission Change", "Old Values:", shareEnum.Shares(0).sharepath, selectedaccountname, GetDirectPermissionsForAccount(selectedaccountname), True, "This folder, Subfolders and files")
            Else
                ' The apply-onto choice and the child-only box decide the inheritance and
                ' propagation values that are then stored on the request.
                GetInheritanceAndPropagationFlags(GetSelectedApplyonto(), StrObjectpath, EnableCheckBox.CheckState = CheckState.Checked, objinheritmode, objrightmode)
                Permissionmodifier.SharedFolder = shareEnum.Shares(0).sharepath
                Permissionmodifier.SelectedAccountname = selectedaccountname
                Permissionmodifier.SelectedAccountsid = selectedaccountSid
                Permissionmodifier.Allowpermissions = GetAdvancedAllowRights()
                Permissionmodifier.Denypermissions = GetAdvancedDenyRights()
                Permissionmodifier.Inheritenceflag = objinheritmode
                Permissionmodifier.Propagationflag = objrightmode
                Permissionmodifier.Basicpermission = False
                Permissionmodifier.lstSelectedIndex = lstindex
                Permissionmodifier.SelectedAccountIndex = SelectedAccount

                ' The old apply-onto text comes from the entry at _listItemCounter, not from
                ' Shares(0).
                ModifierLog("Advanced permission Change", "Old Values:", shareEnum.Shares(0).sharepath, selectedaccountname, GetPermissionsFromShareIndexes(lstindex), False, InheritanceDescription(shareEnum.Shares(_listItemCounter).sharepath, shareEnum.Shares(_listItemCounter).Propagationflag, shareEnum.Shares(_listItemCounter).inheritanceflag))

            End If

            _selectedNodePath = FolderTree.SelectedNode.FullPath.ToString

            ' The tree path prefix tells the analyser whether the target is on a local drive.
            If _selectedNodePath.StartsWith("Local Drives") Then
                Permissionmodifier.IslocalDrive = True
            Else
                Permissionmodifier.IslocalDrive = False
            End If

            Dim auditorUI As New NTFSManagerAnalyser.PermissionAnalyser
            auditorUI.BRSelectionInfoObject = Permissionmodifier

            ' The request object is handed to the analyser, which applies it. Its error status and
            ' error list are read further down.
            auditorUI.Collect("Updatepermissions")
            EvalRestrictioncount = EvalRestrictioncount + 1
            auditorUI = Nothing
            ' The rules are reloaded from disk after the change, so the grids and the "New Values"
            ' log show what was actually written.
            shareEnum.Clear()
            AddPathItem(StrObjectpath)

            FillAccountGrids(UsersGrid, GroupsGrid)
            If IsBasicAccountSelected Then
                ' Both fields are blanked so that only the logging and description calls below can
                ' fill them. The report is written only when both end up non-blank.
                _newPermissions = String.Empty
                _oldPermissions = String.Empty
                ModifierLog(Nothing, "New Values:", shareEnum.Shares(0).sharepath, selectedaccountname, DescribeAllowAndDenyMask(), True, "This folder, Subfolders and files")
                DescribeAllowAndDenyMask()

                If Permissionmodifier.IsErrorFreeStatus Then
                    StrMsg = "Task Completed Successfully"
                Else
                    StrMsg = "Task completed with the following errors."
                    StrMsg = StrMsg & vbNewLine
                    StrMsg = StrMsg & "Errors: "
                    ' Error texts are joined with no separator between them.
                    For Each strError As String In Permissionmodifier.ErrorDescription
                        StrMsg = StrMsg & strError
                    Next
                End If

                If Not String.IsNullOrWhiteSpace(_oldPermissions) And Not String.IsNullOrWhiteSpace(_newPermissions) Then
                    ReportHelpers.ModifierReport("Update Basic Permission", shareEnum.Shares(0).sharepath, selectedaccountname, _oldPermissions, True, _newPermissions, StrMsg, "This folder, subfolders and files")
                End If
            Else
                _newPermissions = String.Empty
                _oldPermissions = String.Empty
                ModifierLog(Nothing, "New Values:", shareEnum.Shares(0).sharepath, selectedaccountname, CheckforExistingAllowandDenyfolderPermission(), True, InheritanceDescription(shareEnum.Shares(0).sharepath, objrightmode, objinheritmode))
                CheckforExistingAllowandDenyfolderPermission()

                If Permissionmodifier.IsErrorFreeStatus Then
                    StrMsg = "Task Completed Successfully"
                Else
                    StrMsg = "Task completed with the following errors."
                    StrMsg = StrMsg & vbNewLine
                    StrMsg = StrMsg & "Errors: "
                    For Each strError As String In Permissionmodifier.ErrorDescription
                        StrMsg = StrMsg & strError
                    Next
                End If

                If Not String.IsNullOrWhiteSpace(_oldPermissions) And Not String.IsNullOrWhiteSpace(_newPermissions) Then
                    ReportHelpers.ModifierReport("Update Advanced Permission", shareEnum.Shares(0).sharepath, selectedaccountname, _oldPermissions, True, _newPermissions, StrMsg, InheritanceDescription(shareEnum.Shares(0).sharepath, objrightmode, objinheritmode))
                End If
            End If
            Permissionmodifier = Nothing

            ' The right-hand grids and the options panel are reset so that no stale selection
            ' stays on screen after the update.
            DomainsGrid.Rows.Clear()
            PermissionsGrid.Rows.Clear()

            GridPanel.Show()
            GridPanel.BringToFront()


            OptionsPanel.Visible = False
            MainPanel.Refresh()
        Catch ex As Exception

            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "btnUpdate_Click")

        Finally
            If bln_notrestrict Then
                NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer
            End If
        End Try


    End Sub

End Class
End Namespace
