' Builds report records for one file or folder: it reads the item's NTFS access rules, works out
' the server, share and folder names, and then either records the item's explicit permissions or
' writes one "same as parent" record for inherited ones. Two search functions take per-SID
' permission lists held in dictionaries, keyed by the SID plus an allow or deny suffix, and pass
' matching entries to StoreSearchCompactedPermissions. Their choice of entries depends on the
' shared InheritanceMode field. Both catch and log their own errors, so one failing item does not
' stop a scan.
Imports System.IO
Imports System.Security.AccessControl
Imports System.Security.Principal

Partial Public Class BuiltinReports


    ''' <summary>
    ''' Records one path for Username. The share name comes from the scan root and the folder name
    ''' from the path itself. Which record is written depends on EnableInheritance, the
    ''' IsExcInherited parameter, the account filter and the selected-accounts flag. Nothing is
    ''' returned; results reach the caller only through the populate calls.
    ''' </summary>
    Private Sub GetFileListedPermission(ByVal Username As String, ByVal strFilePath As String, ByVal IsExcInherited As Boolean)
        Dim objFSecurity As FileSecurity = Nothing
        Dim col As AuthorizationRuleCollection = Nothing
        Dim ACE As Object = Nothing
        Dim strShareName As String = String.Empty
        Dim strShareFolderName As String = String.Empty
        Dim FolderPathOnly As String = String.Empty
        Dim strServerName As String = String.Empty
        Dim InheritanceType As String = String.Empty
        Dim ObjectType As String = String.Empty
        Dim ExcInh As String = String.Empty
        Dim NotifyPropagateInh As String = String.Empty
        Try
            ' GetAccessControl throws for a missing or unreadable path, and the Catch below
            ' handles that. In that case nothing is written to the status stream either, because
            ' that step comes later.
            objFSecurity = System.IO.File.GetAccessControl(strFilePath)
            ' Explicit rules are always requested. Inherited rules are added only when the
            ' ExcludeInheritance field is False. Identities come back as SecurityIdentifier values
            ' rather than account names.
            If (ExcludeInheritance = True) Then
                col = objFSecurity.GetAccessRules(True, False, GetType(System.Security.Principal.SecurityIdentifier))
            Else
                col = objFSecurity.GetAccessRules(True, True, GetType(System.Security.Principal.SecurityIdentifier))
            End If
            ' strServerName starts out empty and is handed to every record call below, so whatever
            ' this call leaves in it becomes the server name on each record.
            GetServerName(objFSecurity, Username, strServerName)
            ' ObjectType is read right after this call to pick the branch below. If it matches
            ' neither TYPE_FILE nor TYPE_FOLDER, strShareFolderName stays empty for the records.
            GetInitialPath(strFilePath, ObjectType)
            strShareName = GetShareFolderNameFromUNCPath(strShareUNCPath)
            ' The share name comes from the scan root strShareUNCPath, not from strFilePath, so
            ' every item in one scan gets the same share name. Only its last path segment is kept.
            strShareName = Path.GetFileName(strShareName)
            If (ObjectType = BuiltinReports.TYPE_FILE) Then
                ' For a file, the folder name is the last segment of the FolderPathOnly value that
                ' this call produces.
                GetShareFolderNameFromUNCPathForFile(strFilePath, FolderPathOnly)
                strShareFolderName = Path.GetFileName(FolderPathOnly)
            ElseIf (ObjectType = BuiltinReports.TYPE_FOLDER) Then
                ' The scan root itself takes its folder name from its own last segment and keeps
                ' strShareUNCPath as FolderPathOnly.
                If (String.Equals(strShareUNCPath, strFilePath)) Then
                    FolderPathOnly = strShareUNCPath
                    strShareFolderName = GetShareFolderNameFromUNCPath(strFilePath)
                    strShareFolderName = Path.GetFileName(strShareFolderName)
                Else
                    ' For a subfolder, FolderPathOnly is the parent of the converted path with a
                    ' leading double backslash put in front. The folder name is the converted
                    ' path's last segment. If the converted path were "srv\share\a\b",
                    ' FolderPathOnly would be "\\srv\share\a" and the folder name "b".
                    FolderPathOnly = GetShareFolderNameFromUNCPath(strFilePath)
                    FolderPathOnly = Path.GetDirectoryName(FolderPathOnly)
                    FolderPathOnly = "\\" & FolderPathOnly
                    strShareFolderName = GetShareFolderNameFromUNCPath(strFilePath)
                    strShareFolderName = Path.GetFileName(strShareFolderName)
                End If
            End If
            ' In non-interactive runs the path is logged before any permission check, so a path
            ' whose later steps fail still appears in the stream and the status file.
            If (IsInteractive = "N") Then
                ValidatorInfo.OpenStream.WriteLine(strFilePath)
                WriteToStatusFile(ValidatorInfo, strFilePath)
            End If
            ' When EnableInheritance returns False, the path is recorded only if
            ' CheckAccountInMainTable returns True for this account and location.
            If EnableInheritance(strFilePath) = False Then

                If (CheckAccountInMainTable(MainTable, Username, strShareName, strShareFolderName, strFilePath, strServerName, ObjectType, "")) Then
                    ' Files and folders go to the same call here, so ObjectType does not change
                    ' what this branch writes.
                    If ObjectType = BuiltinReports.TYPE_FILE Then
                        PopulateFilePermissions(strShareName, strShareFolderName, strFilePath, Username, strServerName)

                    Else
                        PopulateFilePermissions(strShareName, strShareFolderName, strFilePath, Username, strServerName)
                    End If
                End If

            ElseIf Not IsExcInherited Then
                ' Reached when EnableInheritance returned True and the caller did not ask to
                ' exclude inherited items. A True IsExcInherited falls past this block and records
                ' nothing. The single record marks inheritance and exclusion as same-as-parent and
                ' propagation as YES.
                InheritanceType = BuiltinReports.SAME_AS_PARENT
                ExcInh = BuiltinReports.SAME_AS_PARENT
                NotifyPropagateInh = BuiltinReports.YES
                ' A non-empty filter limits recording to selected accounts, unless ACEType is
                ' "ACL".
                If mdictFilterAccounts.Count > 0 Then
                    ' With ACEType "ACL" the selected-accounts check is skipped and the path is
                    ' recorded as if no filter were set.
                    If ACEType = "ACL" Then
                        GoTo PopulateDBWithBasicAccounts
                    End If
                    ' When the selected accounts are already known to be found, the record is
                    ' written at once. Here the result of CheckAccountInMainTable is not used to
                    ' decide, unlike in the explicit branch above.
                    If mblnSelectedAccountsFound Then
                        CheckAccountInMainTable(MainTable, Username, strShareName, strShareFolderName, strFilePath, strServerName, ObjectType, "")
                        PopulateDBWithBasicAccounts(ExcInh, strShareName, strShareFolderName, strFilePath, Username, InheritanceType, "", "", NotifyPropagateInh, ObjectType)
                    Else

                        ' Loads the selected accounts for this ACE type and scan root from the
                        ' main and permission tables. The flag tested next is the only result this
                        ' method reads from it.
                        GetSelectedAccountsFromDB(ACEType, strShareUNCPath, MainTable, mstrPermissionTable)

                        ' mblnSelectedAccountsFound is read again after the call, so the value it holds once the call
                        ' returns decides whether this path is recorded.
                        If mblnSelectedAccountsFound Then
                            CheckAccountInMainTable(MainTable, Username, strShareName, strShareFolderName, strFilePath, strServerName, ObjectType, "")
                            PopulateDBWithBasicAccounts(ExcInh, strShareName, strShareFolderName, strFilePath, Username, InheritanceType, "", "", NotifyPropagateInh, ObjectType)
                        End If
                    End If
                    ' Leaving here keeps the label block below from writing a second record. If
                    ' mblnSelectedAccountsFound is still False after the database call, nothing is recorded for this
                    ' path.
                    Exit Sub
                End If
' Reached two ways: by falling through when mdictFilterAccounts is empty, or by the jump above when ACEType is
' "ACL". Either way the account lookup runs first, and the same-as-parent record is written
' whether or not the lookup finds the account.
PopulateDBWithBasicAccounts:
                CheckAccountInMainTable(MainTable, Username, strShareName, strShareFolderName, strFilePath, strServerName, ObjectType, "")

                PopulateDBWithBasicAccounts(ExcInh, strShareName, strShareFolderName, strFilePath, Username, InheritanceType, "", "", NotifyPropagateInh, ObjectType)
            End If
        Catch ex As System.Exception
            ' Inside the Catch, Err reflects the caught exception. An access-denied error is logged
            ' with fixed text and every other error with its own description. Nothing is rethrown, so one
            ' unreadable path does not stop the caller.
            If TypeOf ex Is UnauthorizedAccessException Then
                WriteToLog(Err.Number, "Access is denied", "Built-in Reports", "GetFileListedPermission")
            Else
                WriteToLog(Err.Number, Err.Description, "Built-in Reports", " GetFileListedPermission")
            End If

        Finally
            objFSecurity = Nothing
            col = Nothing
            FolderPathOnly = Nothing
            strShareFolderName = Nothing
            InheritanceType = Nothing
            NotifyPropagateInh = Nothing
            ExcInh = Nothing
        End Try
    End Sub


#Region "SearchAllItemsForFullControlPermissions"
    ''' <summary>
    ''' Stores, per ALLOW_ONLY or DENY_ONLY, the first entry found in CommonPermissions under each
    ''' of four dictionary keys for strCurrentSID. Those keys are the plain allow or deny key and
    ''' the "NI" key, each looked up in both the basic and the advanced dictionary. As a result one
    ''' call writes at most four records, each through StoreSearchCompactedPermissions.
    ''' </summary>
    Public Function SearchAllItemsForFullControlPermissions(ByRef HoldingBasicPermssions As Dictionary(Of String, String), ByRef HoldingAdvancedPermissions As Dictionary(Of String, String), ByVal Username As String, ByVal strFolderPath As String, ByVal strCurrentSID As String, ByVal InheritanceType As String, ByVal strShareName As String, ByVal strShareFolderName As String, ByVal strServerName As String, ByVal ObjectType As String, ByVal IsExcInherited As Boolean, ByVal IsExcExplicit As Boolean) As Boolean
        Dim FoundFlag As Boolean
        Dim _dList As New List(Of String)
        Dim _dRules As New List(Of String)

        Dim strRulesAppliedTo As String = String.Empty
        Dim strRulesName As String = String.Empty
        Dim arlAcessList As String() = Nothing
        Dim arrSplit() As String = {"#"}
        Dim SubfolderFlag As Boolean = False
        Dim FilesOnlyFlag As Boolean = False
        Dim OnlyTopLevelFlag As Boolean = False
        Try
            ' Maps InheritanceMode to one flag: 0 is top level only, 1 is subfolders, and 2 is
            ' files only. Mode 3 sets no flag and relies on the explicit test in each condition
            ' below. Any other value sets nothing, so no entry passes the tests.
            If (InheritanceMode = 0) Then

                OnlyTopLevelFlag = True
            ElseIf (InheritanceMode = 1) Then

                SubfolderFlag = True
            ElseIf (InheritanceMode = 2) Then
                FilesOnlyFlag = True
            ElseIf (InheritanceMode = 3) Then

            End If
            ' Only ALLOW_ONLY and DENY_ONLY are handled; any other InheritanceType returns without
            ' storing anything.
            Select Case InheritanceType
                Case BuiltinReports.ALLOW_ONLY
                    ' The value under SID & ALLOW is a "#"-joined list of permission names, and
                    ' empty pieces are dropped. "Read##Modify#" splits into Read and Modify.
                    If (HoldingBasicPermssions.ContainsKey(strCurrentSID & BuiltinReports.ALLOW) = True) Then
                        HoldingBasicPermssions.TryGetValue(strCurrentSID & BuiltinReports.ALLOW, strRulesAppliedTo)
                        arlAcessList = strRulesAppliedTo.Split(arrSplit, StringSplitOptions.RemoveEmptyEntries)
                        For Each ACE As String In arlAcessList
                            If CommonPermissions.Contains(ACE) Then
                                ' The plain allow key passes in modes 0 and 1, or in mode 3 when
                                ' both IsExcInherited and IsExcExplicit are True. In mode 2 it
                                ' never passes, so nothing is stored from this key.
                                If (OnlyTopLevelFlag Or SubfolderFlag Or (InheritanceMode = 3 And IsExcInherited And IsExcExplicit)) Then
                                    ' Entries from the plain key are stored with YES, while those
                                    ' from the "$AllowNI" key below are stored with NO.
                                    StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, ACE, strCurrentSID, BuiltinReports.ALLOW_ONLY, BuiltinReports.YES, ObjectType)

                                    ' Only the first matching entry is stored for this key. With
                                    ' "Read#Modify", if both are in CommonPermissions, only Read
                                    ' is recorded.
                                    Exit For
                                End If
                            End If
                        Next
                    End If
                    ' strRulesAppliedTo is cleared between lookups, so each block starts from an
                    ' empty list string.
                    strRulesAppliedTo = String.Empty
                    ' Same test against the advanced dictionary, which can add a second record
                    ' from the same key name.
                    If HoldingAdvancedPermissions.ContainsKey(strCurrentSID & BuiltinReports.ALLOW) = True Then
                        HoldingAdvancedPermissions.TryGetValue(strCurrentSID & BuiltinReports.ALLOW, strRulesAppliedTo)
                        arlAcessList = strRulesAppliedTo.Split(arrSplit, StringSplitOptions.RemoveEmptyEntries)
                        For Each ACE As String In arlAcessList
                            If CommonPermissions.Contains(ACE) Then
                                If (OnlyTopLevelFlag Or SubfolderFlag Or (InheritanceMode = 3 And IsExcInherited And IsExcExplicit)) Then
                                    StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, ACE, strCurrentSID, BuiltinReports.ALLOW_ONLY, BuiltinReports.YES, ObjectType)

                                    Exit For
                                End If
                            End If
                        Next
                    End If
                    arlAcessList = Nothing
                    ' The "$AllowNI" key uses the files-only flag in place of the subfolder flag.
                    ' It passes in modes 0 and 2, or in mode 3 with both exclusion parameters
                    ' True. In mode 1 only the plain key above can store.
                    If HoldingBasicPermssions.ContainsKey(strCurrentSID & "$AllowNI") = True Then
                        HoldingBasicPermssions.TryGetValue(strCurrentSID & "$AllowNI", strRulesAppliedTo)
                        arlAcessList = strRulesAppliedTo.Split(arrSplit, StringSplitOptions.RemoveEmptyEntries)
                        For Each ACE As String In arlAcessList
                            If CommonPermissions.Contains(ACE) Then
                                If (OnlyTopLevelFlag Or FilesOnlyFlag Or (InheritanceMode = 3 And IsExcInherited And IsExcExplicit)) Then
                                    StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, ACE, strCurrentSID, BuiltinReports.ALLOW_ONLY, BuiltinReports.NO, ObjectType)

                                    Exit For
                                End If
                            End If
                        Next
                    End If
                    strRulesAppliedTo = String.Empty
                    If HoldingAdvancedPermissions.ContainsKey(strCurrentSID & "$AllowNI") = True Then
                        HoldingAdvancedPermissions.TryGetValue(strCurrentSID & "$AllowNI", strRulesAppliedTo)
                        arlAcessList = strRulesAppliedTo.Split(arrSplit, StringSplitOptions.RemoveEmptyEntries)
                        For Each ACE As String In arlAcessList
                            If CommonPermissions.Contains(ACE) Then
                                If (OnlyTopLevelFlag Or FilesOnlyFlag Or (InheritanceMode = 3 And IsExcInherited And IsExcExplicit)) Then
                                    StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, ACE, strCurrentSID, BuiltinReports.ALLOW_ONLY, BuiltinReports.NO, ObjectType)

                                    Exit For
                                End If
                            End If
                        Next
                    End If
                ' Mirrors the allow branch for deny entries. The plain SID & DENY key passes in
                ' modes 0 and 1 and is stored with YES.
                Case BuiltinReports.DENY_ONLY
                    If HoldingBasicPermssions.ContainsKey(strCurrentSID & BuiltinReports.DENY) = True Then
                        HoldingBasicPermssions.TryGetValue(strCurrentSID & BuiltinReports.DENY, strRulesAppliedTo)
                        arlAcessList = strRulesAppliedTo.Split(arrSplit, StringSplitOptions.RemoveEmptyEntries)



                        For Each ACE As String In arlAcessList
                            If CommonPermissions.Contains(ACE) Then
                                If (OnlyTopLevelFlag Or SubfolderFlag Or (InheritanceMode = 3 And IsExcInherited And IsExcExplicit)) Then
                                    StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, ACE, strCurrentSID, BuiltinReports.DENY_ONLY, BuiltinReports.YES, ObjectType)

                                    Exit For
                                End If
                            End If
                        Next
                    End If
                    strRulesAppliedTo = String.Empty
                    If HoldingAdvancedPermissions.ContainsKey(strCurrentSID & BuiltinReports.DENY) = True Then
                        HoldingAdvancedPermissions.TryGetValue(strCurrentSID & BuiltinReports.DENY, strRulesAppliedTo)
                        arlAcessList = strRulesAppliedTo.Split(arrSplit, StringSplitOptions.RemoveEmptyEntries)

                        For Each ACE As String In arlAcessList
                            If CommonPermissions.Contains(ACE) Then
                                If (OnlyTopLevelFlag Or SubfolderFlag Or (InheritanceMode = 3 And IsExcInherited And IsExcExplicit)) Then
                                    StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, ACE, strCurrentSID, BuiltinReports.DENY_ONLY, BuiltinReports.YES, ObjectType)

                                    Exit For
                                End If
                            End If
                        Next
                    End If
                    arlAcessList = Nothing
                    ' The "$DenyNI" key passes in modes 0 and 2 and is stored with NO, again one
                    ' entry per dictionary at most.
                    If HoldingBasicPermssions.ContainsKey(strCurrentSID & "$DenyNI") = True Then
                        HoldingBasicPermssions.TryGetValue(strCurrentSID & "$DenyNI", strRulesAppliedTo)
                        arlAcessList = strRulesAppliedTo.Split(arrSplit, StringSplitOptions.RemoveEmptyEntries)

                        For Each ACE As String In arlAcessList
                            If CommonPermissions.Contains(ACE) Then
                                If (OnlyTopLevelFlag Or FilesOnlyFlag Or (InheritanceMode = 3 And IsExcInherited And IsExcExplicit)) Then
                                    StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, ACE, strCurrentSID, BuiltinReports.DENY_ONLY, BuiltinReports.NO, ObjectType)

                                    Exit For
                                End If
                            End If
                        Next
                    End If
                    strRulesAppliedTo = String.Empty
                    If HoldingAdvancedPermissions.ContainsKey(strCurrentSID & "$DenyNI") = True Then
                        HoldingAdvancedPermissions.TryGetValue(strCurrentSID & "$DenyNI", strRulesAppliedTo)
                        arlAcessList = strRulesAppliedTo.Split(arrSplit, StringSplitOptions.RemoveEmptyEntries)

                        For Each ACE As String In arlAcessList
                            If CommonPermissions.Contains(ACE) Then
                                If (OnlyTopLevelFlag Or FilesOnlyFlag Or (InheritanceMode = 3 And IsExcInherited And IsExcExplicit)) Then

                                    StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, ACE, strCurrentSID, BuiltinReports.DENY_ONLY, BuiltinReports.NO, ObjectType)
                                    Exit For
                                End If
                            End If
                        Next
                    End If
            End Select
        Catch ex As System.Exception
            ' Errors are logged and swallowed. Records already stored before the failure remain,
            ' and the function still returns normally.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchAllItemsForFullControlPermissions")
        End Try
        ' FoundFlag is never assigned in this function, so every path returns False. Callers learn
        ' about matches only from the stored records.
        Return FoundFlag
    End Function
#End Region

#Region "SearchAllItemsForAllFullControlPermissions1"
    ''' <summary>
    ''' Follows the same key, mode and first-match rules as SearchAllItemsForFullControlPermissions,
    ''' but stores only an entry equal to "FullControl". The mode 3 test reads the class fields
    ''' ExcInherited and ExcExplicit rather than parameters.
    ''' </summary>
    Public Function SearchAllItemsForAllFullControlPermissions1(ByRef HoldingBasicPermssions As Dictionary(Of String, String), ByRef HoldingAdvancedPermissions As Dictionary(Of String, String), ByVal Username As String, ByVal strFolderPath As String, ByVal strCurrentSID As String, ByVal InheritanceType As String, ByVal strShareName As String, ByVal strShareFolderName As String, ByVal strServerName As String, ByVal ObjectType As String, ByVal IsBasic As Boolean) As Boolean
        Dim FoundFlag As Boolean
        Dim _dList As New List(Of String)
        Dim _dRules As New List(Of String)

        Dim strRulesAppliedTo As String = String.Empty
        Dim strRulesName As String = String.Empty
        Dim arlAcessList As String() = Nothing
        Dim arrSplit() As String = {"#"}
        Dim SubfolderFlag As Boolean = False
        Dim FilesOnlyFlag As Boolean = False
        Dim OnlyTopLevelFlag As Boolean = False
        Try
            If (InheritanceMode = 0) Then

                OnlyTopLevelFlag = True
            ElseIf (InheritanceMode = 1) Then

                SubfolderFlag = True
            ElseIf (InheritanceMode = 2) Then
                FilesOnlyFlag = True
            ElseIf (InheritanceMode = 3) Then

            End If
            Select Case InheritanceType
                Case BuiltinReports.ALLOW_ONLY
                    If (HoldingBasicPermssions.ContainsKey(strCurrentSID & BuiltinReports.ALLOW) = True) Then
                        HoldingBasicPermssions.TryGetValue(strCurrentSID & BuiltinReports.ALLOW, strRulesAppliedTo)
                        arlAcessList = strRulesAppliedTo.Split(arrSplit, StringSplitOptions.RemoveEmptyEntries)
                        For Each ACE As String In arlAcessList
                            ' Only an entry that equals "FullControl" matches here;
                            ' CommonPermissions is not consulted. "Read#FullControl" stores one
                            ' FullControl record, and "Read#Modify" stores none.
                            If ACE = "FullControl" Then
                                ' Mode 3 passes only when the ExcInherited and ExcExplicit fields
                                ' are both True at call time. The caller must set them before
                                ' calling, because this function takes no exclusion parameters.
                                If (OnlyTopLevelFlag Or SubfolderFlag Or (InheritanceMode = 3 And ExcInherited And ExcExplicit)) Then
                                    StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, ACE, strCurrentSID, BuiltinReports.ALLOW_ONLY, BuiltinReports.YES, ObjectType)

                                    Exit For
                                End If
                            End If
                        Next
                    End If
                    strRulesAppliedTo = String.Empty
                    If HoldingAdvancedPermissions.ContainsKey(strCurrentSID & BuiltinReports.ALLOW) = True Then
                        HoldingAdvancedPermissions.TryGetValue(strCurrentSID & BuiltinReports.ALLOW, strRulesAppliedTo)
                        arlAcessList = strRulesAppliedTo.Split(arrSplit, StringSplitOptions.RemoveEmptyEntries)
                        For Each ACE As String In arlAcessList
                            If ACE = "FullControl" Then
                                If (OnlyTopLevelFlag Or SubfolderFlag Or (InheritanceMode = 3 And ExcInherited And ExcExplicit)) Then
                                    StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, ACE, strCurrentSID, BuiltinReports.ALLOW_ONLY, BuiltinReports.YES, ObjectType)

                                    Exit For
                                End If
                            End If
                        Next
                    End If
                    arlAcessList = Nothing
                    ' As in the earlier function, the "$AllowNI" key swaps the subfolder flag for
                    ' the files-only flag and stores NO instead of YES.
                    If HoldingBasicPermssions.ContainsKey(strCurrentSID & "$AllowNI") = True Then
                        HoldingBasicPermssions.TryGetValue(strCurrentSID & "$AllowNI", strRulesAppliedTo)
                        arlAcessList = strRulesAppliedTo.Split(arrSplit, StringSplitOptions.RemoveEmptyEntries)
                        For Each ACE As String In arlAcessList
                            If ACE = "FullControl" Then
                                If (OnlyTopLevelFlag Or FilesOnlyFlag Or (InheritanceMode = 3 And ExcInherited And ExcExplicit)) Then
                                    StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, ACE, strCurrentSID, BuiltinReports.ALLOW_ONLY, BuiltinReports.NO, ObjectType)

                                    Exit For
                                End If
                            End If
                        Next
                    End If
                    strRulesAppliedTo = String.Empty
                    If HoldingAdvancedPermissions.ContainsKey(strCurrentSID & "$AllowNI") = True Then
                        HoldingAdvancedPermissions.TryGetValue(strCurrentSID & "$AllowNI", strRulesAppliedTo)
                        arlAcessList = strRulesAppliedTo.Split(arrSplit, StringSplitOptions.RemoveEmptyEntries)
                        For Each ACE As String In arlAcessList
                            If ACE = "FullControl" Then
                                If (OnlyTopLevelFlag Or FilesOnlyFlag Or (InheritanceMode = 3 And ExcInherited And ExcExplicit)) Then
                                    StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, ACE, strCurrentSID, BuiltinReports.ALLOW_ONLY, BuiltinReports.NO, ObjectType)

                                    Exit For
                                End If
                            End If
                        Next
                    End If
                ' The deny branch mirrors the allow branch, with plain keys stored as YES and
                ' "$DenyNI" keys as NO, and only a "FullControl" entry qualifies.
                Case BuiltinReports.DENY_ONLY
                    If HoldingBasicPermssions.ContainsKey(strCurrentSID & BuiltinReports.DENY) = True Then
                        HoldingBasicPermssions.TryGetValue(strCurrentSID & BuiltinReports.DENY, strRulesAppliedTo)
                        arlAcessList = strRulesAppliedTo.Split(arrSplit, StringSplitOptions.RemoveEmptyEntries)
                        For Each ACE As String In arlAcessList
                            If ACE = "FullControl" Then
                                If (OnlyTopLevelFlag Or SubfolderFlag Or (InheritanceMode = 3 And ExcInherited And ExcExplicit)) Then
                                    StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, ACE, strCurrentSID, BuiltinReports.DENY_ONLY, BuiltinReports.YES, ObjectType)

                                    Exit For
                                End If
                            End If
                        Next
                    End If
                    strRulesAppliedTo = String.Empty
                    If HoldingAdvancedPermissions.ContainsKey(strCurrentSID & BuiltinReports.DENY) = True Then
                        HoldingAdvancedPermissions.TryGetValue(strCurrentSID & BuiltinReports.DENY, strRulesAppliedTo)
                        arlAcessList = strRulesAppliedTo.Split(arrSplit, StringSplitOptions.RemoveEmptyEntries)
                        For Each ACE As String In arlAcessList
                            If ACE = "FullControl" Then
                                If (OnlyTopLevelFlag Or SubfolderFlag Or (InheritanceMode = 3 And ExcInherited And ExcExplicit)) Then
                                    StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, ACE, strCurrentSID, BuiltinReports.DENY_ONLY, BuiltinReports.YES, ObjectType)

                                    Exit For
                                End If
                            End If
                        Next
                    End If
                    arlAcessList = Nothing
                    ' In mode 1 this key and the advanced "$DenyNI" key below never store, because
                    ' neither OnlyTopLevelFlag nor FilesOnlyFlag is set.
                    If HoldingBasicPermssions.ContainsKey(strCurrentSID & "$DenyNI") = True Then
                        HoldingBasicPermssions.TryGetValue(strCurrentSID & "$DenyNI", strRulesAppliedTo)
                        arlAcessList = strRulesAppliedTo.Split(arrSplit, StringSplitOptions.RemoveEmptyEntries)
                        For Each ACE As String In arlAcessList
                            If ACE = "FullControl" Then
                                If (OnlyTopLevelFlag Or FilesOnlyFlag Or (InheritanceMode = 3 And ExcInherited And ExcExplicit)) Then
                                    StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, ACE, strCurrentSID, BuiltinReports.DENY_ONLY, BuiltinReports.NO, ObjectType)

                                    Exit For
                                End If
                            End If
                        Next
                    End If
                    strRulesAppliedTo = String.Empty
                    If HoldingAdvancedPermissions.ContainsKey(strCurrentSID & "$DenyNI") = True Then
                        HoldingAdvancedPermissions.TryGetValue(strCurrentSID & "$DenyNI", strRulesAppliedTo)
                        arlAcessList = strRulesAppliedTo.Split(arrSplit, StringSplitOptions.RemoveEmptyEntries)
                        For Each ACE As String In arlAcessList
                            If ACE = "FullControl" Then
                                If (OnlyTopLevelFlag Or FilesOnlyFlag Or (InheritanceMode = 3 And ExcInherited And ExcExplicit)) Then
                                    StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, ACE, strCurrentSID, BuiltinReports.DENY_ONLY, BuiltinReports.NO, ObjectType)
                                    Exit For
                                End If
                            End If
                        Next
                    End If
            End Select
        Catch ex As System.Exception
            ' Errors are logged under the name without the trailing "1". Log entries from this
            ' function and from the earlier one therefore carry the same method name.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchAllItemsForAllFullControlPermissions")
        End Try
        ' FoundFlag is not assigned here either, so the result is always False.
        Return FoundFlag
    End Function
#End Region
End Class
