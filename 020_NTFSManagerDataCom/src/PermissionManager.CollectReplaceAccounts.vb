' Collects, for each path in SharedFolderList, the explicit access rules that name accounts from
' the replace-account and selected-account lists. Folders can be walked in several depth modes.
' SearchselectedReplaceAccountpathPermissions picks one walker by flags, and each walker decides
' which folders to report. CheckPatternAndExportPermissions filters those folders by name prefix
' or suffix. CollectSelectedReplaceAccountDirPermissions then reads the folder's ACL and hands
' each match to StoreCollectedPermissionsforReplace, while files go to
' CollectSelectedReplaceAccountFilePermissions without the name filter. The walks read the class
' fields currentSharedPath, statusRootPath, Subfolderlevel and the pattern and account lists, and
' every method here catches its own failures and records them in IsErrorFreeStatus and
' ErrorDescription.
Imports System.DirectoryServices
Imports System.Management
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports System.IO
Imports Microsoft.Win32
Imports System.Security.Cryptography
Imports Microsoft.VisualBasic
Imports System.Threading
Imports System.Security.Permissions
Imports System.DirectoryServices.AccountManagement
Imports System.Management.Automation.Runspaces
Imports System.Management.Automation
Imports System.Linq
Imports NtfsManagerDAC
Imports Pelvera.NTFSManager.DynamicAccessControl
Imports System.IO.File
Imports System.Net.WebRequestMethods
Imports Pelvera.NTFSSecurityManagementSuite.Common
Imports System.ServiceProcess

Partial Public Class PermissionManager

    ''' <summary>
    ''' Set for each matching rule in CollectSelectedReplaceAccountDirPermissions just before it is
    ''' stored, so after a call it keeps the last matched rule's text, or an earlier folder's text
    ''' when nothing matched.
    ''' </summary>
    Private applyToText As String

    ''' <summary>
    ''' ApplySubDir and ReplaceLeafNodes arrive as arguments, while the N-level modes come from the
    ''' fields ReplaceonNlevel, ReplaceUptoNlevel and ReplaceafterNlevel. If several are set, only
    ''' the first in the order leaf, on-N, up-to-N, after-N, subfolders runs.
    ''' </summary>
    Public Sub SearchselectedReplaceAccountpathPermissions(ByVal ApplySubDir As Boolean, ByVal ApplysubFiles As Boolean, ByVal ReplaceLeafNodes As Boolean)
        Try
            ' Called once, before any path is walked, so whatever it resets covers the whole run
            ' rather than each shared path.
            ZapReplaceDataTable()
            ' currentSharedPath and statusRootPath are fields. statusRootPath keeps the current root path because the subfolder and
            ' file walks pass it as the first status argument.
            For Each currentSharedPath In SharedFolderList
                statusRootPath = currentSharedPath
                SetStausTextnew(statusRootPath, "", "Collecting permissions report...", "")
                If System.IO.Directory.Exists(currentSharedPath) = True Then

                    ' Exactly one folder walker runs per directory. With no mode and ApplySubDir
                    ' false, no descendant folder is reported, and only the root and possibly its
                    ' file tree are collected.
                    If ReplaceLeafNodes = True Then
                        CollectSelectedReplaceAccountPermissionsforReplaceLeafNodes(currentSharedPath, ApplysubFiles)
                    ElseIf ReplaceonNlevel = True Then
                        CollectSelectedReplaceAccountPermissionsforOnlyonNthlevel(currentSharedPath, ApplysubFiles)
                    ElseIf ReplaceUptoNlevel = True Then
                        CollectSelectedReplaceAccountPermissionsforSpecificLevel(currentSharedPath, ApplysubFiles)
                    ElseIf ReplaceafterNlevel = True Then
                        CollectSelectedReplaceAccountPermissionsforAfterNthlevel(currentSharedPath, ApplysubFiles)
                    ElseIf ApplySubDir = True Then
                        CollectSelectedReplaceAccountDirPermissionswithSubdir(currentSharedPath)
                    End If
                    ' The leaf and N-level walkers gather files themselves, so the whole-tree file
                    ' walk runs only in the plain subfolder mode or with no mode; otherwise those
                    ' files would be collected twice. Example: ApplySubDir False and ApplysubFiles
                    ' True collect every file in the tree plus the root folder.
                    If ApplysubFiles And ReplaceafterNlevel = False And ReplaceUptoNlevel = False And ReplaceonNlevel = False And ReplaceLeafNodes = False Then
                        CollectSelectedReplaceAccountFilePermissionswithSubfiles(currentSharedPath)
                    End If
                    ' The root folder is collected directly in every mode and skips the
                    ' name-pattern filter; the walkers compare against currentSharedPath so they
                    ' do not report it a second time.
                    CollectSelectedReplaceAccountDirPermissions(currentSharedPath)
                ElseIf System.IO.File.Exists(currentSharedPath) = True Then
                    ' A path that is a file, not a folder, collects only that file's permissions
                    ' and ignores all the walk flags.
                    CollectSelectedReplaceAccountFilePermissions(currentSharedPath)
                Else
                    ' A missing path is recorded once, because the Contains check blocks duplicate
                    ' text, and the loop goes on to the next shared path.
                    IsErrorFreeStatus = False
                    If ErrorDescription.Contains(currentSharedPath & " not found") = False Then
                        ErrorDescription.Add(currentSharedPath & " not found")
                    End If
                    mGlob.WriteToLog(Err.Number, currentSharedPath & " not found", "DataCom-Permission Manager", "SearchselectedReplaceAccountpathPermissions")
                End If
            Next
        Catch ex As Exception
            ' An exception reaching this handler ends the loop, so the remaining shared paths are
            ' skipped; failures inside a walker are caught by that walker and do not get here.
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "SearchselectedReplaceAccountpathPermissions")
        End Try

    End Sub
    ''' <summary>
    ''' Reports only leaf folders, those with no subfolders, anywhere under strPath. With
    ''' blnApplySubFiles it also collects only the files directly in those leaves, so files in
    ''' folders that have subfolders are never collected in this mode. Example: root\A\B and root\C
    ''' report B and C but not A.
    ''' </summary>
    Private Sub CollectSelectedReplaceAccountPermissionsforReplaceLeafNodes(ByVal strPath As String, ByVal blnApplySubFiles As Boolean)
        Try
            Dim subDirectories() As String = Directory.GetDirectories(strPath)
            If subDirectories.Count = 0 Then
                SetStausTextnew(GetPathNameFromUNCPath(strPath), "", "Collecting Permissions report...", "")
                ' The shared root is left to the caller's direct collection; a root with no
                ' subfolders still has its own files collected below.
                If strPath <> currentSharedPath Then CheckPatternAndExportPermissions(strPath)
                If blnApplySubFiles = True Then
                    ' A leaf has no subfolders, so this recursive file walk reads only the leaf's
                    ' own files.
                    CollectSelectedReplaceAccountFilePermissionswithSubfiles(strPath)
                End If
            End If
            ' Each recursive call has its own Try, so an unreadable subfolder is logged there and
            ' its siblings are still walked.
            For Each subDirectory In subDirectories
                CollectSelectedReplaceAccountPermissionsforReplaceLeafNodes(subDirectory, blnApplySubFiles)
            Next
        Catch ex As Exception
            ' Every handler in this file follows this pattern: clear IsErrorFreeStatus, add the
            ' message only when that exact text is not already listed, log it, then return so the
            ' caller's loop moves on.
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "CollectSelectedReplaceAccountPermissionsforReplaceLeafNodes")
        End Try


    End Sub
    ''' <summary>
    ''' Reports folders exactly Subfolderlevel levels below strPath, each immediate child starting
    ''' with the full count. Example with Subfolderlevel 2: root\A gets 2 and is not reported,
    ''' root\A\B gets 1 and is reported with its files, and root\A\B\C gets 0 and is skipped.
    ''' </summary>
    Private Sub CollectSelectedReplaceAccountPermissionsforOnlyonNthlevel(ByVal strPath As String, ByVal blnApplySubFiles As Boolean)
        Try
            Dim dirInfo As System.IO.DirectoryInfo = Nothing
            Dim strSubPath As String = String.Empty
            dirInfo = New System.IO.DirectoryInfo(strPath)

            If dirInfo.GetDirectories.Count <> 0 Then
                For Each subDirInfo In dirInfo.GetDirectories
                    strSubPath = subDirInfo.FullName
                    SetStausTextnew(GetPathNameFromUNCPath(strSubPath), "", "Collecting Permissions report...", "")
                    ProcessFoldersOnNthlevelPermissionsforReplace(strSubPath, Subfolderlevel, blnApplySubFiles)
                Next
            End If

        Catch ex As Exception
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "CollectSelectedReplaceAccountPermissionsforOnlyonNthlevel")
        End Try
    End Sub
    ''' <summary>
    ''' intLevel drops by one per level, and the folder is reported only when it equals 1. Children
    ''' of a reported folder are still visited with 0, where neither branch runs. A Subfolderlevel
    ''' of 0 or below reports nothing under the root.
    ''' </summary>
    Private Sub ProcessFoldersOnNthlevelPermissionsforReplace(ByVal strPath As String, ByVal intLevel As Integer, ByVal blnApplySubFiles As Boolean)
        Dim dirInfo As System.IO.DirectoryInfo = Nothing
        Try
            If (intLevel = 1) Then
                dirInfo = New System.IO.DirectoryInfo(strPath)
                SetStausTextnew(GetPathNameFromUNCPath(strPath), "", "Collecting Permissions report...", "")
                ' The folder goes through the name-pattern filter, but its files below are
                ' collected whether or not the folder matched.
                CheckPatternAndExportPermissions(strPath)
                If blnApplySubFiles = True Then
                    For Each fileItem In dirInfo.GetFiles
                        SetStausTextnew(GetPathNameFromUNCPath(fileItem.FullName), "", "Collecting Permissions report...", "")
                        CollectSelectedReplaceAccountFilePermissions(fileItem.FullName)
                    Next

                End If
            End If
            ' Descends while levels remain; at 1 the children are entered with 0 and return at
            ' once.
            If intLevel > 0 Then
                dirInfo = New System.IO.DirectoryInfo(strPath)
                If (dirInfo.GetDirectories.Count <> 0) Then
                    For Each subDirInfo In dirInfo.GetDirectories
                        SetStausTextnew(GetPathNameFromUNCPath(subDirInfo.FullName), "", "Collecting permissions report...", "")
                        ProcessFoldersOnNthlevelPermissionsforReplace(subDirInfo.FullName, (intLevel - 1), blnApplySubFiles)
                    Next
                End If
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "ProcessFoldersOnNthlevelPermissionsforReplace")
        End Try
    End Sub
    ''' <summary>
    ''' The root itself is reported by the caller; its files are handled here, after its
    ''' subfolders, whether or not Subfolderlevel is positive.
    ''' </summary>
    Private Sub CollectSelectedReplaceAccountPermissionsforSpecificLevel(ByVal strPath As String, ByVal blnApplySubFiles As Boolean)
        Try
            Dim dirInfo As System.IO.DirectoryInfo = Nothing
            Dim strSubPath As String = String.Empty
            dirInfo = New System.IO.DirectoryInfo(strPath)

            ' Each child receives the full Subfolderlevel, so folders from depth 1 down to depth
            ' Subfolderlevel are reported. Example with 2: root\A and root\A\B are reported, and
            ' root\A\B\C is not.
            If dirInfo.GetDirectories.Count <> 0 Then
                For Each subDirInfo In dirInfo.GetDirectories
                    strSubPath = subDirInfo.FullName
                    SetStausTextnew(GetPathNameFromUNCPath(strSubPath), "", "Collecting Permissions report...", "")
                    ProcessFoldersUptoNlevelsPermissionsforReplace(strSubPath, Subfolderlevel, blnApplySubFiles)
                Next
                SetStausTextnew(GetPathNameFromUNCPath(strPath), "", "Collecting Permissions report...", "")
                ' From the dispatch strPath is currentSharedPath, so this test leaves the root to
                ' the caller; its files are still collected here.
                If strPath <> currentSharedPath Then CheckPatternAndExportPermissions(strPath)
                If blnApplySubFiles Then
                    For Each fileItem In dirInfo.GetFiles
                        SetStausTextnew(GetPathNameFromUNCPath(fileItem.FullName), "", "Collecting Permissions reports...", "")
                        CollectSelectedReplaceAccountFilePermissions(fileItem.FullName)
                    Next
                End If

            Else
                SetStausTextnew(GetPathNameFromUNCPath(strPath), "", "Collecting Permissions report...", "")
                If strPath <> currentSharedPath Then CheckPatternAndExportPermissions(strPath)
                If blnApplySubFiles Then
                    For Each leafFileItem In dirInfo.GetFiles
                        SetStausTextnew(GetPathNameFromUNCPath(leafFileItem.FullName), "", "Collecting Permissions report...", "")
                        CollectSelectedReplaceAccountFilePermissions(leafFileItem.FullName)
                    Next
                End If
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "CollectSelectedReplaceAccountPermissionsforSpecificLevel")
        End Try
    End Sub
    ''' <summary>
    ''' Post-order: a folder whose intLevel is above 0 is reported after all of its subfolders. At 0
    ''' or below, a folder and its files are skipped entirely, which is what stops the depth.
    ''' </summary>
    Private Sub ProcessFoldersUptoNlevelsPermissionsforReplace(ByVal strPath As String, ByVal intLevel As Integer, ByVal blnApplySubFiles As Boolean)
        Dim dirInfo As System.IO.DirectoryInfo = Nothing
        Try
            If intLevel > 0 Then
                dirInfo = New System.IO.DirectoryInfo(strPath)
                If (dirInfo.GetDirectories.Count <> 0) Then
                    For Each subDirInfo In dirInfo.GetDirectories
                        SetStausTextnew(GetPathNameFromUNCPath(subDirInfo.FullName), "", "Collecting Permissions report...", "")
                        ProcessFoldersUptoNlevelsPermissionsforReplace(subDirInfo.FullName, (intLevel - 1), blnApplySubFiles)
                    Next
                    SetStausTextnew(GetPathNameFromUNCPath(strPath), "", "Collecting Permissions report...", "")
                    CheckPatternAndExportPermissions(strPath)
                    If blnApplySubFiles = True Then
                        For Each fileItem In dirInfo.GetFiles
                            SetStausTextnew(GetPathNameFromUNCPath(fileItem.FullName), "", "Collecting Permissions report...", "")
                            CollectSelectedReplaceAccountFilePermissions(fileItem.FullName)
                        Next

                    End If
                Else
                    ' A folder without subfolders is reported the same way; only the wait for
                    ' children is missing.
                    SetStausTextnew(GetPathNameFromUNCPath(strPath), "", "Collecting Permissions report...", "")
                    CheckPatternAndExportPermissions(strPath)
                    If blnApplySubFiles = True Then
                        For Each leafFileItem In dirInfo.GetFiles
                            SetStausTextnew(GetPathNameFromUNCPath(leafFileItem.FullName), "", "Collecting Permissions report...", "")
                            CollectSelectedReplaceAccountFilePermissions(leafFileItem.FullName)
                        Next

                    End If
                End If
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "ProcessFoldersUptoNlevelsPermissionsforReplace")
        End Try


    End Sub
    ''' <summary>
    ''' Reports everything deeper than Subfolderlevel below strPath. Example with Subfolderlevel 1:
    ''' root\A is passed over, while root\A\B and its whole subtree are reported, with all their
    ''' files when blnApplySubFiles is set. With 0 or below, every child subtree is reported in
    ''' full.
    ''' </summary>
    Private Sub CollectSelectedReplaceAccountPermissionsforAfterNthlevel(ByVal strPath As String, ByVal blnApplySubFiles As Boolean)
        Try
            Dim dirInfo As System.IO.DirectoryInfo = Nothing
            Dim strSubPath As String = String.Empty
            dirInfo = New System.IO.DirectoryInfo(strPath)

            If dirInfo.GetDirectories.Count <> 0 Then
                For Each subDirInfo In dirInfo.GetDirectories
                    strSubPath = subDirInfo.FullName
                    SetStausTextnew(GetPathNameFromUNCPath(strSubPath), "", "Collecting Permissions report...", "")
                    ProcessFoldersOnAfterNthlevelPermissionsforReplace(strSubPath, Subfolderlevel, blnApplySubFiles)
                Next
            End If

        Catch ex As Exception
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "CollectSelectedReplaceAccountPermissionsforAfterNthlevel")
        End Try

    End Sub
    ''' <summary>
    ''' Folders are only descended while intLevel is above 0. Once it is 0 or below, the whole
    ''' subtree goes to the full walkers, so nothing above that depth is reported and nothing below
    ''' it is limited.
    ''' </summary>
    Private Sub ProcessFoldersOnAfterNthlevelPermissionsforReplace(ByVal strPath As String, ByVal intLevel As Integer, ByVal blnApplySubFiles As Boolean)
        Dim dirInfo As System.IO.DirectoryInfo = Nothing

        Try
            If intLevel > 0 Then
                dirInfo = New System.IO.DirectoryInfo(strPath)
                If dirInfo.GetDirectories.Count <> 0 Then
                    For Each subDirInfo In dirInfo.GetDirectories
                        SetStausTextnew(GetPathNameFromUNCPath(subDirInfo.FullName), "", "Collecting Permissions report...", "")
                        ProcessFoldersOnAfterNthlevelPermissionsforReplace(subDirInfo.FullName, intLevel - 1, blnApplySubFiles)
                    Next
                End If

            Else
                SetStausTextnew(GetPathNameFromUNCPath(strPath), "", "Collecting Permissions report...", "")
                ' Reports this folder and every folder under it, each through the name-pattern
                ' filter.
                TraversetoCollectSelectedReplaceAccountDir(strPath)
                If blnApplySubFiles Then
                    SetStausTextnew(GetPathNameFromUNCPath(strPath), "", "Collecting Permissions report...", "")
                    ' Collects files in this folder and in every folder beneath it, with no name
                    ' filter.
                    CollectSelectedReplaceAccountFilePermissionswithSubfiles(strPath)
                End If
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "ProcessFoldersOnAfterNthlevelPermissionsforReplace")
        End Try
    End Sub
    ''' <summary>
    ''' Only the descendants of the shared folder passed in are reported here, each before its
    ''' own subfolders; the root itself is covered by the direct call after the dispatch.
    ''' </summary>
    Private Sub CollectSelectedReplaceAccountDirPermissionswithSubdir(ByVal strPath As String)
        Dim strSubPath As String
        Dim dirInfo As System.IO.DirectoryInfo = Nothing
        strSubPath = String.Empty
        Try
            dirInfo = New System.IO.DirectoryInfo(strPath)
            ' Unlike the level walkers, the status here takes statusRootPath as the first argument
            ' and the current folder as the second.
            SetStausTextnew(statusRootPath, strPath, "Collecting permissions report...", "")
            ' With subfolders, each child's whole subtree is reported pre-order. Without
            ' subfolders, only a path other than the shared root is reported, so a root with no
            ' subfolders reports nothing here.
            If dirInfo.GetDirectories.Count <> 0 Then
                For Each subDirInfo In dirInfo.GetDirectories
                    strSubPath = subDirInfo.FullName
                    SetStausTextnew(statusRootPath, strSubPath, "Collecting permissions report...", "")
                    TraversetoCollectSelectedReplaceAccountDir(strSubPath)
                Next
            Else
                If strPath <> currentSharedPath Then CheckPatternAndExportPermissions(strPath)
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "CollectSelectedReplaceAccountDirPermissionswithSubdir")
        End Try
    End Sub
    ''' <summary>
    ''' Gate before reading a folder's ACL. With both pattern lists empty, every folder passes.
    ''' Otherwise the value from GetPathNameFromUNCPath must start with a start pattern or end with
    ''' an end pattern, compared case-insensitively under the invariant culture. Example: start list
    ''' HR and end list _old let a folder named hr_old through, collected once.
    ''' </summary>
    Private Sub CheckPatternAndExportPermissions(ByVal strPath As String)
        Try
            ' Keeps a folder that matches several patterns, or both lists, from being collected
            ' more than once.
            Dim blnReported As Boolean = False
            If SearchStartStringList.Count <> 0 Or SearchEndStringList.Count <> 0 Then
                If SearchStartStringList.Count <> 0 Then
                    For Each strStartPattern In SearchStartStringList
                        Dim strStartName As String
                        strStartName = GetPathNameFromUNCPath(strPath)
                        If blnReported = False AndAlso strStartName.StartsWith(strStartPattern, StringComparison.InvariantCultureIgnoreCase) Then
                            CollectSelectedReplaceAccountDirPermissions(strPath)
                            blnReported = True
                        End If
                    Next
                End If
                If SearchEndStringList.Count <> 0 Then
                    For Each strEndPattern In SearchEndStringList
                        Dim strEndName As String
                        strEndName = GetPathNameFromUNCPath(strPath)
                        If blnReported = False AndAlso strEndName.EndsWith(strEndPattern, StringComparison.InvariantCultureIgnoreCase) Then
                            CollectSelectedReplaceAccountDirPermissions(strPath)
                            blnReported = True
                        End If
                    Next
                End If
            ElseIf SearchStartStringList.Count = 0 And SearchEndStringList.Count = 0 Then
                CollectSelectedReplaceAccountDirPermissions(strPath)
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "CheckPatternAndExportPermissions")
        End Try
    End Sub

    ''' <summary>
    ''' Pre-order walk: strPath and every folder below it go through the pattern filter, each parent
    ''' before its children. A child's failure is caught in that child's own call.
    ''' </summary>
    Private Sub TraversetoCollectSelectedReplaceAccountDir(ByVal strPath As String)
        Dim strSubPath As String
        Dim dirInfo As System.IO.DirectoryInfo = Nothing
        strSubPath = String.Empty
        Try
            dirInfo = New System.IO.DirectoryInfo(strPath)
            SetStausTextnew(statusRootPath, strPath, "Collecting permissions report...", "")
            If dirInfo.GetDirectories.Count <> 0 Then
                CheckPatternAndExportPermissions(strPath)

                For Each subDirInfo In dirInfo.GetDirectories
                    strSubPath = subDirInfo.FullName
                    SetStausTextnew(statusRootPath, strSubPath, "Collecting permissions report...", "")
                    TraversetoCollectSelectedReplaceAccountDir(strSubPath)
                Next
            Else
                CheckPatternAndExportPermissions(strPath)
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "TraversetoCollectSelectedReplaceAccountDir")
        End Try

    End Sub

    ''' <summary>
    ''' Reads the folder's ACL once. It stores each explicit rule whose identity equals the SID
    ''' resolved for an account, first for SelectedReplaceAccounts and then for SelectedAccounts, so
    ''' an account listed in both is stored twice. An account with no explicit rule on the folder
    ''' stores nothing and raises no error.
    ''' </summary>
    Private Sub CollectSelectedReplaceAccountDirPermissions(ByVal strPath As String)
        Dim dirInfo As DirectoryInfo
        Dim blnFound As Boolean

        Dim fsRights As FileSystemRights
        Dim dirSecurity As DirectorySecurity = Nothing
        Dim accessRules As AuthorizationRuleCollection = Nothing
        Dim strAccessType As String
        Dim strTempValue As String
        Dim strTempText As String
        Dim strUnusedValue As String
        Dim strRights As String
        Dim strServerName As String
        Try
            dirInfo = New System.IO.DirectoryInfo(strPath)
            fsRights = Nothing
            dirSecurity = Nothing
            accessRules = Nothing
            blnFound = False
            strServerName = String.Empty
            strTempText = String.Empty
            strTempValue = String.Empty
            strAccessType = String.Empty
            strUnusedValue = String.Empty
            strRights = String.Empty
            strServerName = GetServerNameFromUNCPath(strPath)
            ' If the ACL cannot be read, the exception skips this folder for every account and is
            ' recorded by the handler at the end.
            dirSecurity = Directory.GetAccessControl(strPath)
            ' Explicit rules only, with identities as SecurityIdentifier, so ToString gives the
            ' SID string that the match below compares with GetSidValue's result.
            accessRules = dirSecurity.GetAccessRules(True, False, GetType(SecurityIdentifier))
            For Each strReplaceAccount In SelectedReplaceAccounts
                SetStausTextnew(strPath, strReplaceAccount, "Collecting permissions report...", "")
                ' The account is resolved against strPath on every folder, and the result lives in
                ' the shared field currentAccountSid, overwritten account by account.
                currentAccountSid = GetSidValue(strReplaceAccount, strPath)
                If currentAccountSid <> String.Empty Then
                    For Each replaceRule As System.Security.AccessControl.FileSystemAccessRule In accessRules
                        ' The SID comparison ignores case. Every matching explicit rule gets
                        ' its own StoreCollectedPermissionsforReplace call, so an account with both an Allow and a Deny
                        ' entry on the folder gives two calls.
                        If replaceRule.IsInherited = False And String.Equals(currentAccountSid, replaceRule.IdentityReference.ToString(), StringComparison.InvariantCultureIgnoreCase) Then
                            strRights = SeperateBasicandAdvancedPermission(replaceRule.FileSystemRights)
                            applyToText = GetApplyTo(replaceRule.InheritanceFlags, replaceRule.PropagationFlags, strPath)
                            strAccessType = replaceRule.AccessControlType.ToString()
                            blnFound = True

                            ' Every rule stored from this file passes "No" as the last argument,
                            ' and strRights is the text SeperateBasicandAdvancedPermission builds
                            ' from the rule's rights.
                            StoreCollectedPermissionsforReplace(strPath, strReplaceAccount, strRights, strAccessType, applyToText, "No")
                        End If
                    Next
                Else
                    ' An account that cannot be resolved fails on every folder, but its message is
                    ' listed once because the text is the same each time.
                    IsErrorFreeStatus = False
                    If ErrorDescription.Contains("Unable to Find the Permissions of Account" & strReplaceAccount) = False Then
                        ErrorDescription.Add("Unable to Find the Permissions of Account" & strReplaceAccount)
                    End If
                    mGlob.WriteToLog(Err.Number, "Unable to Find the Permissions of Account" & strReplaceAccount, "DataCom-Permission Manager", "CollectSelectedReplaceAccountDirPermissions")
                End If
            Next
            ' Same matching for SelectedAccounts, without per-account status text.
            For Each strAccount In SelectedAccounts
                currentAccountSid = GetSidValue(strAccount, strPath)
                If currentAccountSid <> String.Empty Then
                    For Each accountRule As System.Security.AccessControl.FileSystemAccessRule In accessRules
                        If accountRule.IsInherited = False And String.Equals(currentAccountSid, accountRule.IdentityReference.ToString(), StringComparison.InvariantCultureIgnoreCase) Then
                            strRights = SeperateBasicandAdvancedPermission(accountRule.FileSystemRights)
                            applyToText = GetApplyTo(accountRule.InheritanceFlags, accountRule.PropagationFlags, strPath)
                            strAccessType = accountRule.AccessControlType.ToString()
                            blnFound = True

                            StoreCollectedPermissionsforReplace(strPath, strAccount, strRights, strAccessType, applyToText, "No")
                        End If
                    Next
                Else
                    IsErrorFreeStatus = False
                    If ErrorDescription.Contains("Unable to Find the Permissions of Account" & strAccount) = False Then
                        ErrorDescription.Add("Unable to Find the Permissions of Account" & strAccount)
                    End If
                    mGlob.WriteToLog(Err.Number, "Unable to Find the Permissions of Account" & strAccount, "DataCom-Permission Manager", "CollectSelectedReplaceAccountDirPermissions")
                End If
            Next

        Catch ex As Exception
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "CollectSelectedReplaceAccountDirPermissions")
        End Try

    End Sub

    ''' <summary>
    ''' Collects every file in strPath's subtree: a folder's own files first, then each subfolder
    ''' recursively, with no name filter.
    ''' </summary>
    Private Sub CollectSelectedReplaceAccountFilePermissionswithSubfiles(ByVal strPath As String)
        Dim filePaths() As String
        Dim subDirectories() As String
        Try
            filePaths = Directory.GetFiles(strPath)
            For Each filePath In filePaths
                ' The status shows statusRootPath together with the file.
                SetStausTextnew(statusRootPath, filePath, "Collecting permissions report...", "")
                CollectSelectedReplaceAccountFilePermissions(filePath)
            Next
            subDirectories = Directory.GetDirectories(strPath)
            For Each subDirectory In subDirectories
                ' A failure stops only that folder's remaining files and its subfolders, because
                ' each recursive call catches its own exceptions and siblings continue.
                CollectSelectedReplaceAccountFilePermissionswithSubfiles(subDirectory)
            Next
        Catch ex As Exception
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "CollectSelectedReplaceAccountFilePermissionswithSubfiles")
        End Try

    End Sub
End Class
