' Builds folder and permission reports for NTFS shares and stores the results in tables.
' VulnerabilitiesSharesForDisableAccount loops over the shares. For each share it sets
' strShareUNCPath and the per-share level options, then calls
' GetVulnerabilitiesSubFolderForDisableAccount. That method scans the root first, then builds a
' list of paths with a recursive traversal or a level helper, and passes each entry to
' GetFolderObjectPermissionsForDisableAccount. The orphaned pair has the same shape:
' GetFolderObjectPermissionsForOrphaned stores a folder row, then
' GetObjectFolderPermissionsForOrphaned stores one row per access rule whose SID resolves to no
' account. The methods share class state: mblnStopRequested, set from CancelTextBox,
' mstrRootFolder, AssignedDomainController, AssignedDomainName and the table-name fields.
Imports System.IO
Imports System.Text
Imports System.Security.Principal
Imports System.Security.AccessControl

Partial Public Class BuiltinReports

    ''' <summary>
    ''' Scans one folder for the orphaned-account report. It derives the display columns from the
    ''' path, reads the ACL, logs progress when not interactive, and stores a folder row. Only if
    ''' that row is stored does it pass on to GetObjectFolderPermissionsForOrphaned. If any step
    ''' throws and IncludeErrorDetails is on, the Catch stores an error folder row and an error ACE
    ''' row instead, with the exception message appended to the text columns.
    ''' </summary>
    Private Sub GetFolderObjectPermissionsForOrphaned(ByVal strServerName As String, ByVal strFolderPath As String,
                          ByVal blnHideIdenticalPermissions As Boolean, ByVal strDomainName As String)
        Dim colFolderPermissionList As AuthorizationRuleCollection

        Dim objDirectorySecurity As DirectorySecurity = Nothing
        colFolderPermissionList = Nothing
        ' These start empty and stay empty on the success path. The error rows in the Catch
        ' therefore carry blank rights, inheritance and apply-to values.
        Dim strAccessRights As String, strApplyTo As String, strDomainController As String, strIsInherited As String, strScannedFolders As String
        Dim strVulnerabilitiesSharePath As String = String.Empty
        Dim strVulnerabilitiesFolder As String = String.Empty
        Dim strVulnerabilitiesServerPath As String = String.Empty
        Dim strAccountType As String
        Dim strTrustee As String = String.Empty
        strIsInherited = String.Empty
        strApplyTo = String.Empty
        strAccessRights = String.Empty
        strAccountType = String.Empty
        strDomainController = String.Empty
        strScannedFolders = String.Empty

        Try
            ' The folder column is always the share folder of strShareUNCPath, the scan root. Every
            ' row for one share therefore carries the same folder name.
            strVulnerabilitiesFolder = GetShareFolderNameFromUNCPath(strShareUNCPath)
            ' Path.GetFileName keeps only the text after the last separator. If the helper
            ' returned "srv\Data", the folder column would be "Data".
            strVulnerabilitiesFolder = System.IO.Path.GetFileName(strVulnerabilitiesFolder)

            ' GetRemainingPath receives strScannedFolders as its output argument. In this method
            ' that value reaches only the error ACE row, as its scanned-folders column.
            GetRemainingPath(strFolderPath, strScannedFolders)

            ' When the scanned path is the share root itself, the share column is the root path.
            ' Otherwise it is rebuilt from the parent of the helper's result with a leading "\\".
            ' If the helper returned "srv\Data\A", GetDirectoryName gives "srv\Data" and the
            ' result is "\\srv\Data". In both branches the server-path column is the last path
            ' segment.
            If String.Equals(strShareUNCPath, strFolderPath) Then
                strVulnerabilitiesSharePath = strShareUNCPath
                strVulnerabilitiesServerPath = GetShareFolderNameFromUNCPath(strFolderPath)
                strVulnerabilitiesServerPath = System.IO.Path.GetFileName(strVulnerabilitiesServerPath)
            Else
                strVulnerabilitiesSharePath = GetShareFolderNameFromUNCPath(strFolderPath)
                strVulnerabilitiesSharePath = System.IO.Path.GetDirectoryName(strVulnerabilitiesSharePath)
                strVulnerabilitiesSharePath = "\\" + strVulnerabilitiesSharePath

                strVulnerabilitiesServerPath = GetShareFolderNameFromUNCPath(strFolderPath)
                strVulnerabilitiesServerPath = System.IO.Path.GetFileName(strVulnerabilitiesServerPath)
            End If

            ' The result is discarded. The call only matters because any exception it throws, such
            ' as access denied on listing, jumps to the Catch, so the folder gets an error row
            ' when error details are requested.
            If Me.IncludeErrorDetails = True Then
                Dim subdirectoryEntries As String() = Directory.GetDirectories(strFolderPath)
            End If

            ' GetAccessControl throws for a path that is missing or unreadable, so no folder row
            ' is stored for it and the Catch handles it.
            objDirectorySecurity = Directory.GetAccessControl(strFolderPath)
            ' The first argument True always includes explicit rules. The second decides whether
            ' inherited rules are included. Asking for SecurityIdentifier makes each rule's
            ' IdentityReference a SID rather than a resolved name.
            If Me.ExcludeInheritance = True Then
                colFolderPermissionList = objDirectorySecurity.GetAccessRules(True, False, GetType(System.Security.Principal.SecurityIdentifier))
            Else
                colFolderPermissionList = objDirectorySecurity.GetAccessRules(True, True, GetType(System.Security.Principal.SecurityIdentifier))
            End If
            ' This overload takes the security object and the server name, and supplies the
            ' strDomainController value later written with the folder row.
            GetDomainController(objDirectorySecurity, strServerName, strDomainController)
            ' In a non-interactive run each folder path is written to the validator stream and the
            ' status file before its rows are stored, so the status shows the folder being worked
            ' on.
            If Me.IsInteractive = "N" Then
                Me.ValidatorInfo.OpenStream.WriteLine(strFolderPath)
                WriteToStatusFile(Me.ValidatorInfo, strFolderPath)
            End If
            ' The final False marks this as a normal row, not an error row. ACE rows are gathered
            ' only when the folder row was stored successfully.
            If StoreFolderProperties(Me.MainTable, strServerName, strVulnerabilitiesFolder, strVulnerabilitiesServerPath, strFolderPath, strDomainController, "", "", False) = True Then
                GetObjectFolderPermissionsForOrphaned(strVulnerabilitiesFolder, strVulnerabilitiesServerPath, strFolderPath, strServerName, strDomainController, strDomainName)
            End If

            Exit Sub
        Catch ex As Exception
            ' Inside this Catch the VB Err object reflects the caught exception, so msg is set and
            ' logged only when Err.Number is non-zero. An empty msg skips the error rows.
            Dim msg As String = String.Empty
            If Err.Number <> 0 Then
                msg = Err.Description
                WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetFolderObjectPermissionsForOrphaned")
            End If
            If Me.IncludeErrorDetails = True Then
                If Not String.IsNullOrEmpty(msg) Then
                    ' The MS Access backend gets shortened values so the text plus its message
                    ' suffix fits. The standard .NET long-path message is replaced by a
                    ' 52-character version. Folder and server columns are cut to 200 characters
                    ' and the path to 170. For example, a 250-character path becomes 170
                    ' characters plus " <The specified path, file name, or both are too long.> ",
                    ' 226 in total.
                    If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        If msg = "The specified path, file name, or both are too long. The fully qualified file name must be less than 260 characters, and the directory name must be less than 248 characters." Then
                            msg = "The specified path, file name, or both are too long."
                        End If
                        If strVulnerabilitiesFolder.Length >= 200 Then
                            strVulnerabilitiesFolder = strVulnerabilitiesFolder.Substring(0, 200)
                        End If
                        If strVulnerabilitiesServerPath.Length >= 200 Then
                            strVulnerabilitiesServerPath = strVulnerabilitiesServerPath.Substring(0, 200)
                        End If
                        ' strFolderPath is passed ByVal, so this truncation changes only the local
                        ' copy and not the caller's list entry.
                        If strFolderPath.Length >= 170 Then
                            strFolderPath = strFolderPath.Substring(0, 170)
                        End If
                    End If
                    ' Both error rows pass True as their last flag argument, which marks them as
                    ' errors. The trustee is still empty here because no rules were read before
                    ' the failure.
                    StoreFolderProperties(Me.MainTable, strServerName, strVulnerabilitiesFolder & " <" & msg & "> ", strVulnerabilitiesServerPath & " <" & msg & "> ", strFolderPath & " <" & msg & "> ", strDomainController, "", strTrustee, True)
                    StoreACEDetailsForSecurityVulnerabilities(mstrPermissionTable, strServerName, strVulnerabilitiesFolder & " <" & msg & "> ", strVulnerabilitiesServerPath & " <" & msg & "> ", strFolderPath & " <" & msg & "> ", strTrustee, strAccessRights, strIsInherited, strApplyTo, strAccountType,
                                                  "", "", "", "", "", "",
                                                  strScannedFolders, True, "")
                End If
            End If
        Finally
            ' Releases the local references. None of these values are returned to the caller.
            objDirectorySecurity = Nothing
            colFolderPermissionList = Nothing
            strVulnerabilitiesSharePath = Nothing
            strVulnerabilitiesServerPath = Nothing
            strAccessRights = Nothing
            strApplyTo = Nothing
            strIsInherited = Nothing
            strTrustee = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' For one folder, stores one ACE row per access rule whose trustee SID translates to
    ''' UNKNOWN_ACCOUNT; all other rules are skipped. Each row holds the raw SID string as trustee,
    ''' the rights text, Yes/No inheritance, the apply-to text, Allow/Deny, and an account-type
    ''' column. For users, that column is extended with a status read from the domain. strPathName
    ''' is the folder scanned and strShareServerPath fills the server-path column.
    ''' </summary>
    Private Sub GetObjectFolderPermissionsForOrphaned(ByRef strFolderName As String, ByRef strShareServerPath As String, ByRef strPathName As String,
                                                      ByRef strServerName As String, ByRef strDomainController As String, ByRef strDomainName As String)
        Dim strFormat As String = String.Empty
        Dim blnReportCancel As Boolean = False
        Dim blnDomainFound As Boolean
        Dim blnApplyPermissions As Boolean = False
        Dim blnIsSupported As Boolean = False
        Dim strMessage As String = String.Empty
        Dim objSearchParent As ADSearch.ADSearchModule.SearchParent
        Dim lstFolderNames As List(Of String) = New List(Of String)
        Dim objAccountObjectStatus As NTFSSecurityManagementSuiteCommon.AccountObjectStatus = Nothing
        Dim colFolderPermissionList As AuthorizationRuleCollection
        Dim objSelectedDN As Object = Nothing
        Dim objDirectorySecurity As DirectorySecurity = Nothing
        colFolderPermissionList = Nothing
        Dim objLocatableObject As Object = Nothing
        Dim blnIsInherited As Boolean = False
        Dim objDataRows As DataRow() = Nothing
        Dim objDomainDN As Object
        Dim FilerightsFormat As String = String.Empty
        Dim strCsvPrivilege As String = String.Empty
        Dim strVulnerabilitiesDomain As String = String.Empty
        Dim strApplyDetails As String = String.Empty
        Dim objAccessDetails As New StringBuilder
        Dim strCsvAccountsInGroup As New StringBuilder
        Dim gobjAccountType As NTFSSecurityManagementSuiteCommon.mGlob.ObjectType
        Dim strFileSystemAccessRightsCSV As String = String.Empty
        Dim strCsvIsInherited As String = String.Empty
        Dim strCsvFullNames As String = String.Empty
        Dim strCsvEmpTitles As String = String.Empty
        Dim strCsvUserNames As String = String.Empty
        Dim strVulnerabilitiesFolder As String = String.Empty
        Dim strObjectType As String = String.Empty
        Dim strTrustee As String = String.Empty
        Dim strCsvDescriptions As String = String.Empty
        Dim strVulnerabilitiesServerPath As String = String.Empty
        Dim strReportFolderPath As String
        Dim strCsvDisabledUser As String = String.Empty
        Dim strSid As String = String.Empty
        Dim objOverrideObject As Object = Nothing
        Dim objAccessMask As StringBuilder
        Dim strCsvAccessmaskArr As String()
        Dim x As String
        ' mlstExpandedMembers is class-level. It is emptied on entry and again after every stored
        ' row, so no member list carries over between folders or rules.
        mlstExpandedMembers.Clear()
        strReportFolderPath = ""

        Try
            ' Any non-blank text in CancelTextBox sets mblnStopRequested. This method still reports the current
            ' folder, but the callers' loops stop on the flag.
            If Not String.IsNullOrEmpty(CancelTextBox.Text.Trim) Then
                mblnStopRequested = True
            End If
            ' AssignedServerName and mstrCurrentFolder are class fields. The server name found
            ' here also becomes the server column of every row this call stores.
            strVulnerabilitiesServerPath = GetServerNameFromUNCPath(strPathName)
            AssignedServerName = strVulnerabilitiesServerPath
            mstrCurrentFolder = strPathName
            objDirectorySecurity = Directory.GetAccessControl(strPathName)
            GetRemainingPath(strPathName, strReportFolderPath)

            ' Not ExcludeInheritance gives the same choice as the If/Else in
            ' GetFolderObjectPermissionsForOrphaned: inherited rules are dropped only when
            ' ExcludeInheritance is True.
            colFolderPermissionList = objDirectorySecurity.GetAccessRules(True, Not Me.ExcludeInheritance, GetType(System.Security.Principal.SecurityIdentifier))
            strVulnerabilitiesFolder = GetShareFolderNameFromUNCPath(strShareUNCPath)
            strVulnerabilitiesFolder = System.IO.Path.GetFileName(strVulnerabilitiesFolder)
            For Each objFileSystemAccessRule As FileSystemAccessRule In colFolderPermissionList

                ' TranslateAccountSid resolves the SID against the server and fills strTrustee and
                ' strObjectType. The compare that follows ignores case, so any casing of
                ' UNKNOWN_ACCOUNT selects the rule.
                TranslateAccountSid(objFileSystemAccessRule.IdentityReference, strVulnerabilitiesServerPath, strTrustee, strObjectType, "")
                If String.Equals(strTrustee, UNKNOWN_ACCOUNT, StringComparison.InvariantCultureIgnoreCase) Then

                    ' The type column starts as the unknown-account text. The trustee column is
                    ' switched to the SID string itself, since no name could be resolved.
                    strVulnerabilitiesDomain = strTrustee
                    strTrustee = objFileSystemAccessRule.IdentityReference.ToString()
                    blnIsSupported = False
                    ' blnIsSupported is reset before each call because the call reports through
                    ' it. When the call sets it True, strFileSystemAccessRightsCSV holds
                    ' "#"-separated right names. When it stays False, the returned
                    ' FilerightsFormat text is used instead.
                    FilerightsFormat = InterpretAccessMaskBasicRights(objFileSystemAccessRule.FileSystemRights, blnIsSupported, strFileSystemAccessRightsCSV)
                    strApplyDetails = GetApplyTo(objFileSystemAccessRule.InheritanceFlags, objFileSystemAccessRule.PropagationFlags, strPathName)
                    If objFileSystemAccessRule.IsInherited Then
                        strCsvIsInherited = YES
                    Else
                        strCsvIsInherited = NO
                    End If

                    If objFileSystemAccessRule.AccessControlType = System.Security.AccessControl.AccessControlType.Allow Then
                        strCsvPrivilege = ALLOW_ONLY
                    Else
                        strCsvPrivilege = DENY_ONLY
                    End If
                    ' Alias and Group both map to "Group". User and Well Known Sid map to their
                    ' own labels. Any other type leaves the unknown-account text set above.
                    ' gobjAccountType is set only for the Group and User cases.
                    If strObjectType = "Alias" Or strObjectType = "Group" Then
                        strVulnerabilitiesDomain = "Group"
                        gobjAccountType = NTFSSecurityManagementSuiteCommon.mGlob.ObjectType.Group
                    ElseIf strObjectType = "User" Then
                        strVulnerabilitiesDomain = "User"
                        gobjAccountType = NTFSSecurityManagementSuiteCommon.mGlob.ObjectType.User
                    ElseIf strObjectType = "Well Known Sid" Then
                        strVulnerabilitiesDomain = "Well Known Sid"
                    End If
                    ' For a user with a domain, the domain controller is looked up again and
                    ' stored in the class-level AssignedDomainController. An empty result is only
                    ' logged, and the status lookup below is then skipped.
                    If strObjectType = "User" Then
                        If Not String.IsNullOrEmpty(strDomainName) Then
                            AssignedDomainController = GetDomainController(strDomainName, objDomainDN, objSearchParent, blnDomainFound, objSelectedDN, blnReportCancel, objLocatableObject, objOverrideObject)
                            If AssignedDomainController = String.Empty Then
                                WriteToLog(0, "Unable to find domain controller.The reported information may be incorrect", "Built-in Reports", "VulnerabilitiesACEListForOrphaned")
                            End If
                        End If
                        If Not String.IsNullOrEmpty(AssignedDomainController) Then
                            ' strTrustee now holds the SID string, so the lookup by account name
                            ' works on that text. Without a SID result the column keeps the plain
                            ' "User" label.
                            GetSidFromAccountName(strTrustee, strSid)
                            If Not String.IsNullOrEmpty(strSid) Then
                                ' With mblnHasRights the status lookup runs under the current
                                ' credentials, with empty user and password. Otherwise it uses
                                ' mstrDomainUserName and mstrDomainPassword.
                                If Me.mblnHasRights Then
                                    objAccountObjectStatus = New NTFSSecurityManagementSuiteCommon.AccountObjectStatus(strSid, "", "", False, Nothing, Nothing)
                                Else
                                    objAccountObjectStatus = New NTFSSecurityManagementSuiteCommon.AccountObjectStatus(strSid, mstrDomainUserName, mstrDomainPassword, False, Nothing, Nothing)
                                End If
                                ' The status text is wrapped in parentheses after the type. If the
                                ' call returned "Disabled", the column would read "User
                                ' (Disabled)". An empty result is shown as "User (Active)".
                                strVulnerabilitiesDomain = objAccountObjectStatus.GetAccountStatus(False, 0)
                                If Not String.IsNullOrEmpty(strVulnerabilitiesDomain) Then
                                    strVulnerabilitiesDomain = strObjectType & " (" & strVulnerabilitiesDomain & ")"
                                Else
                                    strVulnerabilitiesDomain = strObjectType & " (Active)"
                                End If

                            End If
                        End If

                    End If

                    ' A new builder is made for each rule. Every right name becomes its own line,
                    ' followed by a space and a newline, and both branches of each inner If append
                    ' the same text. With a CSV of "Read#Write#", Split gives "Read", "Write" and
                    ' "", the empty last piece is skipped, and the result is "Read " and "Write "
                    ' on two lines.
                    objAccessMask = New StringBuilder()
                    If blnIsSupported = False Then
                        If Not String.IsNullOrEmpty(objAccessMask.ToString()) Then
                            objAccessMask.Append(FilerightsFormat).Append(" ").Append(vbNewLine)
                        Else
                            objAccessMask.Append(FilerightsFormat).Append(" ").Append(vbNewLine)
                        End If
                    Else
                        strCsvAccessmaskArr = Split(strFileSystemAccessRightsCSV, "#")
                        For Each x In strCsvAccessmaskArr
                            If Not String.IsNullOrEmpty(x) Then
                                If Not String.IsNullOrEmpty(objAccessMask.ToString()) Then
                                    objAccessMask.Append(x).Append(" ").Append(vbNewLine)
                                Else
                                    objAccessMask.Append(x).Append(" ").Append(vbNewLine)
                                End If
                            End If
                        Next
                    End If
                    ' The server column comes from AssignedServerName, taken from this path at the
                    ' top of the method. The folder column comes from strShareUNCPath, not from
                    ' strFolderName.
                    StoreACEDetailsForSecurityVulnerabilities(mstrPermissionTable, AssignedServerName,
                                                      strVulnerabilitiesFolder,
                                                        strShareServerPath, strPathName, strTrustee, objAccessMask.ToString(), strCsvIsInherited, strApplyDetails, strVulnerabilitiesDomain, strCsvPrivilege, strCsvUserNames, objAccessDetails.ToString(), strCsvFullNames.ToString(), strCsvEmpTitles.ToString(), strCsvDescriptions.ToString(), strReportFolderPath, False, "")

                    ' Clears the per-row accumulators after each stored row, so the next
                    ' unknown-account rule starts with empty member and name columns.
                    mlstExpandedMembers.Clear()

                    strCsvFullNames = String.Empty
                    strCsvEmpTitles = String.Empty
                    strCsvDescriptions = String.Empty

                End If

            Next

            Exit Sub

        Catch ex As Exception
            ' An exception ends the loop, so later rules of this folder are not stored. It is only
            ' logged, and no error row is written here.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "VulnerabilitiesACEListForOrphaned")
        Finally
            objDirectorySecurity = Nothing
            colFolderPermissionList = Nothing
            strObjectType = Nothing
            strTrustee = Nothing
            strVulnerabilitiesServerPath = Nothing
            strFileSystemAccessRightsCSV = Nothing
            FilerightsFormat = Nothing
            strCsvDisabledUser = Nothing
            strCsvFullNames = Nothing
            strCsvEmpTitles = Nothing
            strCsvDescriptions = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Recursively collects the paths below targetDirectory, depth first. Each accepted subfolder
    ''' is added before its own children, and the files of a folder are added after all its
    ''' subfolder work. For a root holding folder A, which holds A1, plus file f, the list is A, A1,
    ''' A1's files, A's files, f. targetDirectory itself is never added.
    ''' </summary>
    Public Sub TraverseDirectoryWithFileForVulnerabilities(ByVal blnEnumSubFolder As Boolean, ByVal targetDirectory As String, lstFolderPath As List(Of String))
        Dim fileEntries As String()
        Dim subdirectoryEntries As String()
        Dim fileName As String
        Dim subdirectory As String
        Dim strPrefix As String, pathName, exCludePattern As String, excludePrefix As String
        ' With On Error Resume Next a failed call does not stop the walk. If GetDirectories fails,
        ' subdirectoryEntries stays Nothing, and the Nothing check below skips the subfolder loop.
        On Error Resume Next
        subdirectoryEntries = System.IO.Directory.GetDirectories(targetDirectory)
        ' The cancel check runs once per recursion level, after listing. Non-blank text sets the
        ' flag and returns before this level adds any subfolders or files.
        If Not Me.CancelTextBox Is Nothing Then
            If Not String.IsNullOrEmpty(Me.CancelTextBox.Text.Trim) Then
                mblnStopRequested = True
                Exit Sub
            End If
        End If

        If Not subdirectoryEntries Is Nothing Then
            For Each subdirectory In subdirectoryEntries
                If Not String.IsNullOrEmpty(subdirectory) Then
                    ' Exclusion filters apply to the text GetPathNameFromUNCPath returns for the
                    ' subfolder, ignoring case. Entries in SearchStartStringlist match as prefixes
                    ' and entries in SearchEndStringlist as suffixes. A match jumps to Skip_dir,
                    ' so the folder and everything beneath it are left out. With both lists empty,
                    ' every subfolder is accepted.
                    If Me.SearchStartStringlist.Count <> 0 Or Me.SearchEndStringlist.Count <> 0 Then
                        If Me.SearchStartStringlist.Count <> 0 Then
                            For Each strPrefix In Me.SearchStartStringlist
                                pathName = GetPathNameFromUNCPath(subdirectory)
                                If (pathName).StartsWith(strPrefix, StringComparison.InvariantCultureIgnoreCase) Then

                                    GoTo Skip_dir
                                End If
                            Next
                        End If
                        If Me.SearchEndStringlist.Count <> 0 Then
                            For Each exCludePattern In Me.SearchEndStringlist
                                excludePrefix = GetPathNameFromUNCPath(subdirectory)
                                If (excludePrefix).EndsWith(exCludePattern, StringComparison.InvariantCultureIgnoreCase) Then

                                    GoTo Skip_dir
                                End If
                            Next
                        End If

                    End If
                    ' Once mblnStopRequested is set, no more subfolders are added. In this version the files
                    ' below are still added.
                    If mblnStopRequested = False Then
                        lstFolderPath.Add(subdirectory)
                        If blnEnumSubFolder = True Then
                            ' The recursion shares the same lstFolderPath, so deeper levels append
                            ' to the one list the caller later iterates.
                            TraverseDirectoryWithFileForVulnerabilities(blnEnumSubFolder, subdirectory, lstFolderPath)
                        End If
                    Else
                        Exit For
                    End If
                End If
                ' A non-zero Err.Number at this point writes two log lines: the error itself and
                ' the subfolder path being handled.
                If Err.Number <> 0 Then
                    Dim msg As String = String.Empty
                    msg = Err.Description
                    WriteToLog(Err.Number, Err.Description, "Built-in Reports", "TraverseDirectoryWithFileForVulnerabilities")
                    WriteToLog(Err.Number, "Folder Path: " & subdirectory, "Built-in Reports", "TraverseDirectoryWithFileForVulnerabilities")
                End If
Skip_dir:
            Next
        End If

        ' Files are listed only for folders reached by the walk. Under Resume Next, a failing
        ' GetFiles leaves fileEntries as Nothing and no files are added.
        fileEntries = System.IO.Directory.GetFiles(targetDirectory)
        If Not fileEntries Is Nothing Then
            For Each fileName In fileEntries
                lstFolderPath.Add(fileName)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Same walk and filters as the file version, without files. Each accepted subfolder is also
    ''' inserted into the search table under mstrRootFolder as it is found.
    ''' </summary>
    Public Sub TraverseDirectoryForVulnerabilities(ByVal blnEnumSubFolder As Boolean, ByVal targetDirectory As String, lstFolderPath As List(Of String))
        Dim subdirectoryEntries As String()
        Dim subdirectory As String
        Dim strPrefix As String, pathName, exCludePattern As String, excludePrefix As String
        Dim strErrDescription As String

        ' Errors are handled inline as in the file version. A folder that cannot be listed simply
        ' contributes no subfolders.
        On Error Resume Next
        subdirectoryEntries = System.IO.Directory.GetDirectories(targetDirectory)
        If Not Me.CancelTextBox Is Nothing Then
            ' The same per-level cancel check applies here. Returning early leaves the entries
            ' already added in lstFolderPath.
            If Not String.IsNullOrEmpty(Me.CancelTextBox.Text.Trim) = True Then
                mblnStopRequested = True
                Exit Sub
            End If
        End If

        If Not subdirectoryEntries Is Nothing Then
            For Each subdirectory In subdirectoryEntries
                If Not String.IsNullOrEmpty(subdirectory) Then
                    ' The prefix and suffix filters behave exactly as in
                    ' TraverseDirectoryWithFileForVulnerabilities, and a match skips the whole
                    ' subtree.
                    If Me.SearchStartStringlist.Count <> 0 Or Me.SearchEndStringlist.Count <> 0 Then
                        If Me.SearchStartStringlist.Count <> 0 Then
                            For Each strPrefix In Me.SearchStartStringlist
                                pathName = GetPathNameFromUNCPath(subdirectory)
                                If (pathName).StartsWith(strPrefix, StringComparison.InvariantCultureIgnoreCase) Then

                                    GoTo Skip_dir
                                End If
                            Next
                        End If
                        If Me.SearchEndStringlist.Count <> 0 Then
                            For Each exCludePattern In Me.SearchEndStringlist
                                excludePrefix = GetPathNameFromUNCPath(subdirectory)
                                If (excludePrefix).EndsWith(exCludePattern, StringComparison.InvariantCultureIgnoreCase) Then

                                    GoTo Skip_dir
                                End If
                            Next
                        End If
                    End If
                    If mblnStopRequested = False Then
                        ' The progress entry is pushed before the folder is added and before its
                        ' children are walked, so the progress view fills in discovery order.
                        ShowDetailedProgressTrack(mstrRootFolder, subdirectory, "", False, False)
                        lstFolderPath.Add(subdirectory)

                        If blnEnumSubFolder = True Then
                            TraverseDirectoryForVulnerabilities(blnEnumSubFolder, subdirectory, lstFolderPath)
                        End If
                    Else
                        Exit For
                    End If
                End If
                ' Logs the error and the subfolder path when Err.Number is non-zero after this
                ' subfolder's steps.
                If Err.Number <> 0 Then
                    strErrDescription = String.Empty
                    strErrDescription = Err.Description
                    WriteToLog(Err.Number, Err.Description, "Built-in Reports", "TraverseDirectoryForVulnerabilities")
                    WriteToLog(Err.Number, "Folder Path: " & subdirectory, "Built-in Reports", "TraverseDirectoryForVulnerabilities")
                End If
Skip_dir:
            Next
        End If

    End Sub

    ''' <summary>
    ''' All the arrays are read in parallel by the same index, so each must have at least as many
    ''' elements as varShareFoldersList. The loop stops one short of the upper bound: with an upper
    ''' bound of 3, shares 0 to 2 are scanned. It also stops at the first share reached while mblnStopRequested
    ''' is True.
    ''' </summary>
    Public Sub VulnerabilitiesSharesForDisableAccount(varShareFoldersList As Object(),
                                                      varEnumShareFolderslevel As Object(),
                                                      varSubFolderlevelList As Object(),
                                                      strTableName1 As String, strTableName2 As String, blnHideIdenticalPermissons As Boolean, varShareDomainList As Object(),
                                                      varEnumIncludeUptoList As Object(), varEnumIncludeOnlyonList As Object(), varEnumIncludeAfterList As Object(), varEnumIncludeLeafList As Object())
        Dim strTrustee As String = String.Empty

        Dim lngIndex As Integer
        Try
            ' The cursor is set to the plain arrow while the shares are scanned.
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Arrow
            ' These class fields name the main and permission tables that the store helpers write
            ' to during every folder scan below.
            mstrVulnerabilityMainTable = strTableName1
            mstrPermissionTable = strTableName2
            DatabaseName = "NTFSSASV.ark"
            For lngIndex = 0 To varShareFoldersList.GetUpperBound(0) - 1
                ' Nothing here resets mblnStopRequested. Once it is True, the remaining shares are not
                ' scanned.
                If Not mblnStopRequested Then
                    ' strTrustee holds the server name taken from the share path here. It is
                    ' passed on as the server argument, not as a trustee.
                    strTrustee = GetServerNameFromUNCPath(varShareFoldersList(lngIndex))
                    ' strShareUNCPath must be set before the share is scanned, because each
                    ' per-folder method builds its folder column from it.
                    strShareUNCPath = CStr(varShareFoldersList(lngIndex))
                    ' Per-share options are copied into instance properties before the call,
                    ' because GetVulnerabilitiesSubFolderForDisableAccount reads them through Me
                    ' rather than through parameters.
                    Me.IncludeUpto = varEnumIncludeUptoList(lngIndex)
                    Me.IncludeAfter = varEnumIncludeAfterList(lngIndex)
                    Me.IncludeLeaf = varEnumIncludeLeafList(lngIndex)
                    Me.IncludeOnlyon = varEnumIncludeOnlyonList(lngIndex)
                    Me.Subfolderlevel = varSubFolderlevelList(lngIndex)
                    ' The level entry is passed as the Boolean include-subfolders flag and the
                    ' subfolder level as a Long, both converted from Object at the call.
                    GetVulnerabilitiesSubFolderForDisableAccount(strTrustee, varShareFoldersList(lngIndex), varEnumShareFolderslevel(lngIndex), varSubFolderlevelList(lngIndex), blnHideIdenticalPermissons, varShareDomainList(lngIndex))
                Else

                    Exit For
                End If
            Next
        Catch ex As Exception
            ' An exception from any share ends the whole loop, so later shares are not scanned.
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "VulnerabilitiesSharesForDisableAccount")
        End Try
    End Sub

    ''' <summary>
    ''' Scans one share. It records the root in mstrRootFolder, resolves a domain controller when
    ''' the domain has changed, and scans the root first. It then builds lstFolderPath and scans
    ''' each entry in list order, checking for cancellation before each one. The root is always
    ''' scanned, even when no list is built.
    ''' </summary>
    Private Sub GetVulnerabilitiesSubFolderForDisableAccount(ByVal strServerName As String, ByVal strPath As String, ByVal chkIncludeSubFolders As Boolean,
                                             lngSubfolderlevel As Long, ByVal chkHideIdenticalPermissions As Boolean, ByVal strDomainName As String)

        Dim blnReportCancel As Boolean
        Dim blnDomainFound As Boolean
        Dim blnIsSameDomain As Boolean
        Dim objSearchParent As ADSearch.ADSearchModule.SearchParent
        Dim objSelectedDN As Object, objLocatableObject As Object
        Dim lstFolderPath As List(Of String) = New List(Of String)
        Dim objDomainNCDN As Object
        Dim objDestinationDN As Object = Nothing
        blnReportCancel = False
        objLocatableObject = Nothing
        objSelectedDN = Nothing
        blnIsSameDomain = False
        Try

            mstrRootFolder = strPath
            ' The lookup is skipped only when the previous share's domain was set and equals this
            ' one, ignoring case. For shares in "corp" and then "CORP", the second reuses
            ' AssignedDomainController from the first.
            If Not String.IsNullOrEmpty(AssignedDomainName) AndAlso String.Equals(strDomainName, AssignedDomainName, StringComparison.InvariantCultureIgnoreCase) Then
                blnIsSameDomain = True
            End If
            AssignedDomainName = strDomainName

            ' The stored domain credentials are cleared for each share. The orphaned status lookup
            ' uses them when mblnHasRights is False.
            mstrDomainUserName = String.Empty
            mstrDomainPassword = String.Empty

            If Not String.IsNullOrEmpty(strDomainName) Then
                If blnIsSameDomain = False Then
                    AssignedDomainController = GetDomainController(strDomainName, objDomainNCDN, objSearchParent, blnDomainFound, objSelectedDN, blnReportCancel, objLocatableObject, objDestinationDN)
                    If AssignedDomainController = String.Empty Then
                        WriteToLog(0, "Unable to find domain controller.The reported information may be incorrect", "Built-in Reports", "GetVulnerabilitiesSubFolderForDisableAccount")
                    End If
                End If
            End If
            ' The root is inserted and scanned first. The loops below skip entries equal to mstrRootFolder
            ' (case-sensitive compare), so the root is not scanned twice.
            ShowDetailedProgressTrack(mstrRootFolder, mstrRootFolder, "", False, False)
            GetFolderObjectPermissionsForDisableAccount(strServerName, mstrRootFolder, chkHideIdenticalPermissions, strDomainName)

            ' IncludeFile picks the traversal that also lists files. Full recursion is used when
            ' subfolders are requested at level 0 without IncludeLeaf. Otherwise a non-zero level
            ' or IncludeLeaf selects one level helper, tried in the order Upto, Onlyon, After,
            ' Leaf. With subfolders off, level 0 and no leaf, neither branch runs and only the
            ' root is scanned.
            If Me.IncludeFile Then

                If chkIncludeSubFolders And lngSubfolderlevel = 0 And Me.IncludeLeaf = False Then

                    ' The whole list is built before any entry is scanned, so cancellation during
                    ' scanning is caught by the per-entry check in the loop.
                    TraverseDirectoryWithFileForVulnerabilities(chkIncludeSubFolders, mstrRootFolder, lstFolderPath)

                    For Each strFilepath As String In lstFolderPath
                        ' Cancelling returns at once and drops the rest of the list. The flag
                        ' stays set, so the share loop in the caller stops too.
                        If Not String.IsNullOrEmpty(CancelTextBox.Text.Trim) = True Then
                            mblnStopRequested = True
                            Exit Sub
                        End If
                        ShowDetailedProgressTrack(mstrRootFolder, strFilepath, "", False, False)
                        If Not String.Equals(strFilepath, mstrRootFolder) Then
                            ' With IncludeFile the list can contain file paths. They reach the
                            ' per-folder method, whose File.Exists check keeps the subdirectory
                            ' probe to folders only.
                            GetFolderObjectPermissionsForDisableAccount(strServerName, strFilepath, chkHideIdenticalPermissions, strDomainName)
                        End If
                    Next

                ElseIf lngSubfolderlevel <> 0 Or Me.IncludeLeaf = True Then
                    If Me.IncludeUpto Then
                        ' Each level helper starts at depth 0 from strPath, which equals
                        ' mstrRootFolder, and fills lstFolderPath. If none of the four options is
                        ' set, the list stays empty.
                        ProcessSVFoldersUptoNLevels(strPath, 0, lstFolderPath)
                    ElseIf Me.IncludeOnlyon Then
                        ProcessSVFoldersOnlyNLevels(strPath, 0, lstFolderPath)
                    ElseIf Me.IncludeAfter Then
                        ProcessSVFolderAfterNLevles(strPath, 0, lstFolderPath)
                    ElseIf Me.IncludeLeaf Then
                        ProcessSVFolderLeafNLevels(strPath, lstFolderPath)
                    End If
                    For Each strFilepath As String In lstFolderPath
                        If Not String.IsNullOrEmpty(CancelTextBox.Text.Trim) = True Then
                            mblnStopRequested = True
                            Exit Sub
                        End If
                        ShowDetailedProgressTrack(mstrRootFolder, strFilepath, "", False, False)
                        If Not String.Equals(strFilepath, mstrRootFolder) Then
                            GetFolderObjectPermissionsForDisableAccount(strServerName, strFilepath, chkHideIdenticalPermissions, strDomainName)
                        End If
                    Next
                End If
            Else
                If chkIncludeSubFolders And lngSubfolderlevel = 0 And Me.IncludeLeaf = False Then

                    ' The folder-only traversal already pushes a progress entry per folder, and
                    ' the loop below pushes each entry again as it is scanned.
                    TraverseDirectoryForVulnerabilities(chkIncludeSubFolders, mstrRootFolder, lstFolderPath)

                    For Each strFilepath As String In lstFolderPath
                        If Not String.IsNullOrEmpty(CancelTextBox.Text.Trim) = True Then
                            mblnStopRequested = True
                            Exit Sub
                        End If
                        ShowDetailedProgressTrack(mstrRootFolder, strFilepath, "", False, False)
                        If Not String.Equals(strFilepath, mstrRootFolder) Then
                            GetFolderObjectPermissionsForDisableAccount(strServerName, strFilepath, chkHideIdenticalPermissions, strDomainName)
                        End If
                    Next

                ElseIf lngSubfolderlevel <> 0 Or Me.IncludeLeaf = True Then

                    If Me.IncludeUpto Then
                        ProcessSVFoldersUptoNLevels(strPath, 0, lstFolderPath)
                    ElseIf Me.IncludeOnlyon Then
                        ProcessSVFoldersOnlyNLevels(strPath, 0, lstFolderPath)
                    ElseIf Me.IncludeAfter Then
                        ProcessSVFolderAfterNLevles(strPath, 0, lstFolderPath)
                    ElseIf Me.IncludeLeaf Then
                        ProcessSVFolderLeafNLevels(strPath, lstFolderPath)
                    End If
                    ' As in the file branch, the helper fills the list first and the loop scans
                    ' entries in the order the helper added them.
                    For Each strFilepath As String In lstFolderPath
                        If Not String.IsNullOrEmpty(CancelTextBox.Text.Trim) = True Then
                            mblnStopRequested = True
                            Exit Sub
                        End If

                        ShowDetailedProgressTrack(mstrRootFolder, strFilepath, "", False, False)
                        If Not String.Equals(strFilepath, mstrRootFolder) Then
                            GetFolderObjectPermissionsForDisableAccount(strServerName, strFilepath, chkHideIdenticalPermissions, strDomainName)
                        End If
                    Next
                End If

            End If

            Exit Sub
        Catch ex As Exception
            ' An access-denied failure is logged with a fixed message instead of the description.
            If TypeOf ex Is UnauthorizedAccessException Then
                WriteToLog(Err.Number, "Acess is denied", "Built-in Reports", "GetVulnerabilitiesSubFolderForDisableAccount")
            Else
                WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetVulnerabilitiesSubFolderForDisableAccount")
            End If
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' The same per-folder steps as GetFolderObjectPermissionsForOrphaned: derive the columns, read
    ''' the ACL, log status, and store the folder row. On success it hands off to
    ''' GetObjectFolderPermissionsForDisableAccount, and on failure it stores error rows when
    ''' IncludeErrorDetails is on. Unlike the orphaned version, it can receive file paths from the
    ''' file traversal.
    ''' </summary>
    Private Sub GetFolderObjectPermissionsForDisableAccount(ByVal strServerName As String, ByVal strFolderPath As String,
                          ByVal blnHideIdenticalPermissions As Boolean, ByVal strDomainName As String)
        Dim colFolderPermissionList As AuthorizationRuleCollection

        Dim objDirectorySecurity As DirectorySecurity = Nothing
        colFolderPermissionList = Nothing
        Dim strAccessRights As String, strApplyTo As String, strDomainController As String, strIsInherited As String, strScannedFolders As String
        Dim strVulnerabilitiesSharePath As String = String.Empty
        Dim strVulnerabilitiesFolder As String = String.Empty
        Dim strVulnerabilitiesServerPath As String = String.Empty
        Dim strAccountType As String
        Dim strTrustee As String = String.Empty
        strIsInherited = String.Empty
        strApplyTo = String.Empty
        strAccessRights = String.Empty
        strAccountType = String.Empty
        strDomainController = String.Empty
        strScannedFolders = String.Empty

        Try
            ' The folder column comes from the share root in strShareUNCPath, so every row for one
            ' share shows the same folder name.
            strVulnerabilitiesFolder = GetShareFolderNameFromUNCPath(strShareUNCPath)
            strVulnerabilitiesFolder = System.IO.Path.GetFileName(strVulnerabilitiesFolder)

            GetRemainingPath(strFolderPath, strScannedFolders)

            ' This branch builds the share and server-path columns in the same way as the orphaned
            ' version. An exact, case-sensitive match with the share root chooses the root branch.
            If String.Equals(strShareUNCPath, strFolderPath) Then
                strVulnerabilitiesSharePath = strShareUNCPath
                strVulnerabilitiesServerPath = GetShareFolderNameFromUNCPath(strFolderPath)
                strVulnerabilitiesServerPath = System.IO.Path.GetFileName(strVulnerabilitiesServerPath)
            Else
                strVulnerabilitiesSharePath = GetShareFolderNameFromUNCPath(strFolderPath)
                strVulnerabilitiesSharePath = System.IO.Path.GetDirectoryName(strVulnerabilitiesSharePath)
                strVulnerabilitiesSharePath = "\\" + strVulnerabilitiesSharePath

                strVulnerabilitiesServerPath = GetShareFolderNameFromUNCPath(strFolderPath)
                strVulnerabilitiesServerPath = System.IO.Path.GetFileName(strVulnerabilitiesServerPath)
            End If

            ' File.Exists keeps this listing probe away from file entries, so only folders that
            ' cannot be listed raise an error here.
            If Me.IncludeErrorDetails = True AndAlso Not File.Exists(strFolderPath) Then
                Dim subdirectoryEntries As String() = Directory.GetDirectories(strFolderPath)
            End If

            ' The ACL is read through Directory.GetAccessControl for every entry, and any failure
            ' goes to the Catch.
            objDirectorySecurity = Directory.GetAccessControl(strFolderPath)
            If Me.ExcludeInheritance = True Then
                colFolderPermissionList = objDirectorySecurity.GetAccessRules(True, False, GetType(System.Security.Principal.SecurityIdentifier))
            Else
                colFolderPermissionList = objDirectorySecurity.GetAccessRules(True, True, GetType(System.Security.Principal.SecurityIdentifier))
            End If
            ' This fills strDomainController for the folder row and for the next method.
            GetDomainController(objDirectorySecurity, strServerName, strDomainController)
            If Me.IsInteractive = "N" Then
                Me.ValidatorInfo.OpenStream.WriteLine(strFolderPath)
                WriteToStatusFile(Me.ValidatorInfo, strFolderPath)
            End If
            ' Only a successfully stored folder row leads to the per-rule scan for this entry.
            If StoreFolderProperties(Me.MainTable, strServerName, strVulnerabilitiesFolder, strVulnerabilitiesServerPath, strFolderPath, strDomainController, "", "", False) = True Then
                GetObjectFolderPermissionsForDisableAccount(strVulnerabilitiesFolder, strVulnerabilitiesServerPath, strFolderPath, strServerName, strDomainController, strDomainName)
            End If

            Exit Sub
        Catch ex As Exception
            Dim msg As String = String.Empty
            If Err.Number <> 0 Then
                msg = Err.Description
                WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetFolderObjectPermissionsForDisableAccount")
            End If
            If Me.IncludeErrorDetails = True Then
                If Not String.IsNullOrEmpty(msg) Then
                    ' Shortens values for MS Access in the same way as the orphaned version:
                    ' message replaced, columns cut to 200 and 170 characters, then the " <msg> "
                    ' suffix added.
                    If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        If msg = "The specified path, file name, or both are too long. The fully qualified file name must be less than 260 characters, and the directory name must be less than 248 characters." Then
                            msg = "The specified path, file name, or both are too long."
                        End If
                        If strVulnerabilitiesFolder.Length >= 200 Then
                            strVulnerabilitiesFolder = strVulnerabilitiesFolder.Substring(0, 200)
                        End If
                        If strVulnerabilitiesServerPath.Length >= 200 Then
                            strVulnerabilitiesServerPath = strVulnerabilitiesServerPath.Substring(0, 200)
                        End If
                        If strFolderPath.Length >= 170 Then
                            strFolderPath = strFolderPath.Substring(0, 170)
                        End If
                    End If
                    ' The error rows again pass True as the error flag and blank rule details,
                    ' because the failure happened before any rule was read.
                    StoreFolderProperties(Me.MainTable, strServerName, strVulnerabilitiesFolder & " <" & msg & "> ", strVulnerabilitiesServerPath & " <" & msg & "> ", strFolderPath & " <" & msg & "> ", strDomainController, "", strTrustee, True)
                    StoreACEDetailsForSecurityVulnerabilities(mstrPermissionTable, strServerName, strVulnerabilitiesFolder & " <" & msg & "> ", strVulnerabilitiesServerPath & " <" & msg & "> ", strFolderPath & " <" & msg & "> ", strTrustee, strAccessRights, strIsInherited, strApplyTo, strAccountType,
                                                  "", "", "", "", "", "",
                                                  strScannedFolders, True, "")
                End If
            End If
        Finally
            objDirectorySecurity = Nothing
            colFolderPermissionList = Nothing
            strVulnerabilitiesSharePath = Nothing
            strVulnerabilitiesServerPath = Nothing
            strAccessRights = Nothing
            strApplyTo = Nothing
            strIsInherited = Nothing
            strTrustee = Nothing
        End Try
    End Sub

End Class
