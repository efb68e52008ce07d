' Decides whether a user's domain and a share's domain trust each other. It also walks folder
' trees and hands chosen folders and files to revoke routines picked by a mode string.
' CheckTrustedDomain resolves both sides' domain controllers through a late-bound COM object and
' passes them to CheckTrustRelationship, which queries Active Directory from each side using
' contexts built by OpenContext. The traversals choose folders in three ways: leaf folders only,
' folders exactly Subfolderlevel deep, or folders below that depth. Each traversal reports
' progress through SetStausTextnew and records failures in the shared IsErrorFreeStatus flag and
' ErrorDescription list instead of throwing.
Imports System.DirectoryServices.ActiveDirectory
Imports NTFSSecurityManagementSuiteCommon
Imports System.IO

Partial Public Class PermissionManager

    ''' <summary>
    ''' Returns True when the trust check passes, and also when any of the four names it needs ends
    ''' up blank. It returns False when the trust check fails or anything throws. The share side is
    ''' derived from the UNC path, the user side from the account name.
    ''' </summary>
    Private Function CheckTrustedDomain(ByVal PathName As String, ByVal UserName As String) As Boolean
        Dim SharDomainName As String = String.Empty
        Dim ComputerName As String = String.Empty
        Dim IPAddress As String = String.Empty
        Dim FQDN As String = String.Empty
        Dim ErrorNumber As Integer
        Dim UserDC As String = String.Empty
        Dim ShareDC As String = String.Empty
        Dim DomainInfo As Object = Nothing
        Dim obj As Object
        Try
            'Get the Share Domain Name
            NTFSSecurityManagementSuiteCommon.mGlob.GetComputerNameFromUncPath(PathName, SharDomainName)
            ' ComputerName, expected to be filled here, later stands for the share's domain in the
            ' trust query and is also the name handed to the second GetDCName call.
            NTFSSecurityManagementSuiteCommon.mGlob.GetComputerDomainName(SharDomainName, Nothing, Nothing, True, ErrorNumber, ComputerName, IPAddress, DomainInfo)

            'Get the account users DC name
            UserDC = GetServerNameFromAccount(UserName)
            ' The value returned by GetServerNameFromAccount is used twice: as input to GetDCName
            ' and as the user's domain in CheckTrustRelationship. The COM object is late-bound
            ' through its ProgID, so a missing registration or member surfaces as an exception and
            ' makes the whole check return False.
            obj = CreateObject("NTFSSecAuditorRPT.ARKStandardReports")
            obj.WndHandle = 0
            ' Each GetDCName call is expected to write a controller name into its third argument:
            ' FQDN for the user side, ShareDC for the share side.
            obj.GetDCName(UserDC, " ", FQDN)
            obj.GetDCName(ComputerName, " ", ShareDC)
            ' In Visual Basic "\\" is two literal backslashes, not an escape, so this strips the
            ' UNC-style prefix; for example "\\DC01 " becomes "DC01" after the Trim.
            FQDN = FQDN.Replace("\\", "").Trim()
            ShareDC = ShareDC.Replace("\\", "").Trim()
            obj = Nothing
            ' All four values must be non-blank before the trust query runs. The arguments map as
            ' user domain = UserDC, user controller = FQDN, share domain = ComputerName, share
            ' controller = ShareDC.
            If Not String.IsNullOrWhiteSpace(FQDN) And Not String.IsNullOrWhiteSpace(ShareDC) And (Not String.IsNullOrWhiteSpace(UserDC)) And (Not String.IsNullOrWhiteSpace(ComputerName)) Then
                'Decider function
                If CheckTrustRelationship(UserDC, FQDN, ComputerName, ShareDC) Then
                    Return True
                Else
                    Return False
                End If

            Else
                ' Reached when any name could not be resolved; the trust test is skipped and the
                ' check counts as passed.
                Return True
            End If

        Catch ex As Exception
            ' Inside a Visual Basic Catch block, Err.Number and Err.Description reflect the caught
            ' exception. Any failure, including the late-bound COM calls, makes the domains count
            ' as not trusted.
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "CheckTrustedDomain")
            Return False
        Finally
            ' Clearing these locals does not affect the result, which the Return in Try or Catch
            ' has already fixed.
            SharDomainName = Nothing
            ComputerName = Nothing
            IPAddress = Nothing
            FQDN = Nothing
            ShareDC = Nothing
            DomainInfo = Nothing
            ErrorNumber = Nothing
            obj = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns True only for a trust confirmed from both ends. A Bidirectional trust seen from the
    ''' user domain must also read Bidirectional from the share domain. An Inbound trust seen from
    ''' the user domain must read Outbound from the share domain. Example: the user side sees
    ''' Inbound and the share side sees Outbound, giving True; if the share side reports
    ''' Bidirectional instead, the result is False.
    ''' </summary>
    Public Function CheckTrustRelationship(ByVal UserDomain As String, ByVal UserDC As String, ByVal ShareDomain As String, ByVal ShareDC As String) As Boolean
        Dim strUserName As String = String.Empty
        Dim strPassword As String = String.Empty
        Dim sErrStr As String = String.Empty
        Dim ctx As DirectoryContext = Nothing
        Dim trust As TrustRelationshipInformation = Nothing
        Dim Status As Boolean = False
        Try
            'Get target DN and DN into the context
            'Used to make DC to DC tust relationship query from one domain to another
            NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetUserNamePasswordForDomain(UserDomain, strUserName, strPassword)
            ' ctx is assigned through the ByRef parameter of OpenContext, and its Boolean result
            ' is not checked. If construction fails, ctx stays Nothing, Domain.GetDomain throws,
            ' and the Catch returns False.
            OpenContext(DirectoryContextType.DirectoryServer, UserDC, strUserName, strPassword, ctx)
            ' With a DirectoryServer context, GetDomain yields the domain of the named controller,
            ' so the trust below is read from that controller's point of view.
            Dim userNCDomain As Domain = Domain.GetDomain(ctx)

            ' GetTrustRelationship throws when no trust to the named domain exists, so an absent
            ' trust also ends in the Catch with a False result.
            trust = userNCDomain.GetTrustRelationship(ShareDomain)
            If trust.TrustDirection = TrustDirection.Bidirectional Then
                'Make trust query from Target domaibn into Search Base domain
                strUserName = String.Empty
                ' Credentials are cleared before the second lookup so the share-domain context is
                ' built only from what the share-domain lookup supplies. If that lookup yields no
                ' password, OpenContext falls back to the process's own identity.
                strPassword = String.Empty
                ctx = Nothing
                NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetUserNamePasswordForDomain(ShareDomain, strUserName, strPassword)
                OpenContext(DirectoryContextType.DirectoryServer, ShareDC, strUserName, strPassword, ctx)
                Dim domainUsrNC As Domain = Domain.GetDomain(ctx)
                Dim UsrNCDomctrust As TrustRelationshipInformation = domainUsrNC.GetTrustRelationship(UserDomain)
                If UsrNCDomctrust.TrustDirection = TrustDirection.Bidirectional Then
                    'Return bidirectional trust status
                    Status = True
                End If
            ElseIf trust.TrustDirection = TrustDirection.Inbound Then
                ' Same share-side query as the bidirectional branch, but here the share side must
                ' report Outbound, the counterpart of the Inbound trust seen from the user side.
                strUserName = String.Empty
                strPassword = String.Empty
                ctx = Nothing
                NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetUserNamePasswordForDomain(ShareDomain, strUserName, strPassword)
                OpenContext(DirectoryContextType.DirectoryServer, ShareDC, strUserName, strPassword, ctx)
                Dim domainUsrNC As Domain = Domain.GetDomain(ctx)
                Dim UsrNCDomctrust As TrustRelationshipInformation = domainUsrNC.GetTrustRelationship(UserDomain)
                If UsrNCDomctrust.TrustDirection = TrustDirection.Outbound Then
                    'Return unidirectional trust status
                    Status = True
                End If
            Else
                ' Covers an Outbound trust, or any other direction, reported from the user side.
                Status = False
            End If
            Return Status
        Catch ex As Exception
            ' Any exception, including a missing trust or an unreachable controller, is logged and
            ' reported as no trust.
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "CheckTrustRelationship")
            Return False
        Finally
            strUserName = Nothing
            strPassword = Nothing
            sErrStr = Nothing
            ctx = Nothing
            trust = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds a DirectoryContext for the given type and target name and returns it through ctx.
    ''' Credentials are used only when the password is non-empty. A null or empty password yields a
    ''' context for the current process identity, and any user name passed is then ignored. Returns
    ''' False when the constructor throws; ctx is not assigned in that case.
    ''' </summary>
    Public Function OpenContext(ByRef ctxType As DirectoryContextType, ByRef strDCName As String, ByRef strConnectAsUserName As String, ByRef strConnectAsPassword As String, ByRef ctx As Object) As Boolean
        Try
            If Not String.IsNullOrEmpty(strConnectAsPassword) Then
                ctx = New DirectoryContext(ctxType, strDCName, strConnectAsUserName, strConnectAsPassword)
            Else
                ctx = New DirectoryContext(ctxType, strDCName)
            End If
            Return True
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "OpenContext")
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Applies the revoke only to leaf folders, those with no subfolders, then recurses into every
    ''' subfolder to find deeper leaves. Example: for A containing B and C, with C containing D,
    ''' only B and D are processed; A and C are just walked. Each recursive call has its own Try, so
    ''' a folder that cannot be listed is recorded and skipped while its siblings still run.
    ''' </summary>
    Private Sub TraverseDirstoRevokeAccountfromLeafNodes(ByVal PermissionSelected As String, ByVal SearchLocationFolderPath As String, ByVal IncludeFiles As Boolean)
        Dim subdirectoryEntries As String()
        Dim Directory As String
        Try
            'Get subdirectories
            subdirectoryEntries = System.IO.Directory.GetDirectories(SearchLocationFolderPath)

            'Check for subfolders
            If subdirectoryEntries.Count = 0 Then
                ' A leaf is handed to CheckPatternAndRevokeAccount, which may still skip it when
                ' search patterns are configured.
                SetStausTextnew(GetPathNameFromUNCPath(SearchLocationFolderPath), "", "Revoking permissions...", "")

                ' Process Folder and Revoke account
                CheckPatternAndRevokeAccount(PermissionSelected, SearchLocationFolderPath)

                'Process Files and revoke account
                If IncludeFiles Then
                    ' This folder had no subfolders when listed, so this call covers only the
                    ' files directly inside it.
                    TraverseFolderFilestoRevokeAccount(PermissionSelected, SearchLocationFolderPath)
                End If

            End If


            'Check subdirectories
            For Each Directory In subdirectoryEntries
                ' For a leaf the array is empty and the loop does nothing. For an inner folder,
                ' the loop only descends; no revoke is applied to the folder itself.
                TraverseDirstoRevokeAccountfromLeafNodes(PermissionSelected, Directory, IncludeFiles)

            Next
        Catch ex As Exception
            ' Failure handling shared by the traversals here: the flag is cleared for the whole
            ' run, each distinct message is added once however many folders fail, and the error is
            ' logged rather than rethrown.
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "TraverseDirstoRevokeAccountfromLeafNodes")
        End Try
    End Sub

    ''' <summary>
    ''' Dispatches a folder to the folder-level routine that matches the mode string, filtered by
    ''' name patterns. When either pattern list is non-empty, the folder name must start with a
    ''' start pattern or end with an end pattern, compared without case. When both lists are empty,
    ''' every folder is dispatched. A mode string matching no Case does nothing.
    ''' </summary>
    Private Sub CheckPatternAndRevokeAccount(ByVal PermissionSelected As String, ByVal SearchLocationFolderPath As String)
        Dim ReplaceText As String
        Dim ReplaceText2 As String

        Try

            If SearchStartStringList.Count <> 0 Or SearchEndStringList.Count <> 0 Then

                If SearchStartStringList.Count <> 0 Then
                    ' The routine runs once per matching pattern. Example: with start patterns
                    ' "Fin" and "F", a folder named "Finance" is dispatched twice.
                    For Each patternString As String In SearchStartStringList
                        ReplaceText = GetPathNameFromUNCPath(SearchLocationFolderPath)
                        ' Example: if GetPathNameFromUNCPath returns "Finance", the start pattern
                        ' "fin" matches despite the case difference, while "HR" does not.
                        If ReplaceText.StartsWith(patternString, StringComparison.InvariantCultureIgnoreCase) Then
                            Select Case PermissionSelected
                                Case "RemoveallDirAccountwithoutpermissionSelection"
                                    TraverseFilestoRevokeAll(SearchLocationFolderPath)
                                Case "RemoveDirectoryAllAccounts"
                                    TraverseFilestoRevokeAll2(SearchLocationFolderPath)
                                Case "RemoveselectedDirAccountwithoutpermissionSelection"
                                    TraverseFilestoRevokeSelected2(SearchLocationFolderPath)
                                Case "RemoveDirectorySelectedAccounts"
                                    TraverseFilestoRevokeSelected(SearchLocationFolderPath)
                                Case "RemoveDirectorySelectedAccountswithExactMatch"
                                    TraverseFolderFilestoRevokeSelected2(SearchLocationFolderPath)
                                Case "RemoveDirectoryAllAccountswithExactMatch"
                                    TraverseFolderFilestoRevokeAll2(SearchLocationFolderPath)
                                Case "RemoveDirectoryOrphanedAccounts"
                                    TraverseFolderFilestoRevokeOrphs(SearchLocationFolderPath)
                                Case "RemoveDirectoryOrphanedAccountswithExactMatch"
                                    TraverseFolderFilestoRevokeOrphs2(SearchLocationFolderPath)
                                Case "RemoveOrphanedDirAccountwithoutpermissionSelection"
                                    TraverseFilestoRevokeOrphs2(SearchLocationFolderPath)
                            End Select


                        End If
                    Next patternString
                End If

                ' End patterns are checked independently of start patterns, so a name matching one
                ' of each is dispatched by both loops.
                If SearchEndStringList.Count <> 0 Then
                    For Each patternString As String In SearchEndStringList
                        ReplaceText2 = GetPathNameFromUNCPath(SearchLocationFolderPath)
                        If ReplaceText2.EndsWith(patternString, StringComparison.InvariantCultureIgnoreCase) Then
                            Select Case PermissionSelected
                                Case "RemoveallDirAccountwithoutpermissionSelection"
                                    TraverseFilestoRevokeAll(SearchLocationFolderPath)
                                Case "RemoveDirectoryAllAccounts"
                                    TraverseFilestoRevokeAll2(SearchLocationFolderPath)
                                Case "RemoveselectedDirAccountwithoutpermissionSelection"
                                    TraverseFilestoRevokeSelected2(SearchLocationFolderPath)
                                Case "RemoveDirectorySelectedAccounts"
                                    TraverseFilestoRevokeSelected(SearchLocationFolderPath)
                                Case "RemoveDirectorySelectedAccountswithExactMatch"
                                    TraverseFolderFilestoRevokeSelected2(SearchLocationFolderPath)
                                Case "RemoveDirectoryAllAccountswithExactMatch"
                                    TraverseFolderFilestoRevokeAll2(SearchLocationFolderPath)
                                Case "RemoveDirectoryOrphanedAccounts"
                                    TraverseFolderFilestoRevokeOrphs(SearchLocationFolderPath)
                                Case "RemoveDirectoryOrphanedAccountswithExactMatch"
                                    TraverseFolderFilestoRevokeOrphs2(SearchLocationFolderPath)
                                Case "RemoveOrphanedDirAccountwithoutpermissionSelection"
                                    TraverseFilestoRevokeOrphs2(SearchLocationFolderPath)
                            End Select
                        End If
                    Next patternString
                End If

            Else
                ' With no patterns configured, the folder is dispatched unconditionally, using the
                ' same mode-to-routine mapping as the filtered branches.
                Select Case PermissionSelected
                    Case "RemoveallDirAccountwithoutpermissionSelection"
                        TraverseFilestoRevokeAll(SearchLocationFolderPath)
                    Case "RemoveDirectoryAllAccounts"
                        TraverseFilestoRevokeAll2(SearchLocationFolderPath)
                    Case "RemoveselectedDirAccountwithoutpermissionSelection"
                        TraverseFilestoRevokeSelected2(SearchLocationFolderPath)
                    Case "RemoveDirectorySelectedAccounts"
                        TraverseFilestoRevokeSelected(SearchLocationFolderPath)
                    Case "RemoveDirectorySelectedAccountswithExactMatch"
                        TraverseFolderFilestoRevokeSelected2(SearchLocationFolderPath)
                    Case "RemoveDirectoryAllAccountswithExactMatch"
                        TraverseFolderFilestoRevokeAll2(SearchLocationFolderPath)
                    Case "RemoveDirectoryOrphanedAccounts"
                        TraverseFolderFilestoRevokeOrphs(SearchLocationFolderPath)
                    Case "RemoveDirectoryOrphanedAccountswithExactMatch"
                        TraverseFolderFilestoRevokeOrphs2(SearchLocationFolderPath)
                    Case "RemoveOrphanedDirAccountwithoutpermissionSelection"
                        TraverseFilestoRevokeOrphs2(SearchLocationFolderPath)

                End Select
            End If

        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "CheckPatternAndRevokeAccount")
        End Try

        Return
    End Sub

    ''' <summary>
    ''' Applies the per-file counterpart of each mode to every file in the folder, then recurses
    ''' into every subfolder. Subfolders themselves get only a status update; only the files found
    ''' at each depth reach the revoke routines. If listing this folder's files fails, its whole
    ''' subtree is skipped; a failure deeper down stops only that deeper subtree.
    ''' </summary>
    Private Sub TraverseFolderFilestoRevokeAccount(ByVal PermissionSelected As String, ByVal SearchLocationFolderPath As String)
        Dim files As String()
        Dim file As String
        Dim DirtoRevoke As String
        Try
            'Get subdirectories and files
            files = Directory.GetFiles(SearchLocationFolderPath)
            For Each file In files
                'Revoke access to this file
                SetStausTextnew(GetPathNameFromUNCPath(file), "", "Revoking permissions...", "")
                ' Same nine mode strings as CheckPatternAndRevokeAccount, but mapped to file
                ' routines, and no name patterns are applied to files.
                Select Case PermissionSelected
                    Case "RemoveallDirAccountwithoutpermissionSelection"
                        RemoveallFileAccountwithoutpermissionSelection(file)
                    Case "RemoveDirectoryAllAccounts"
                        RemoveFileAllAccounts(file)
                    Case "RemoveselectedDirAccountwithoutpermissionSelection"
                        RemoveselectedfileAccountwithoutpermissionSelection(file)
                    Case "RemoveDirectorySelectedAccounts"
                        RemoveFileSelectedAccounts(file)
                    Case "RemoveDirectorySelectedAccountswithExactMatch"
                        RemoveFileSelectedAccountswithExactMatch(file)
                    Case "RemoveDirectoryAllAccountswithExactMatch"
                        RemoveFileAllAccountswithExactMatch(file)
                    Case "RemoveDirectoryOrphanedAccounts"
                        RemoveFileOrphandAccountswithApplySubDir(file)
                    Case "RemoveDirectoryOrphanedAccountswithExactMatch"
                        RemoveFileOrphandAccountwithExactPermission(file)
                    Case "RemoveOrphanedDirAccountwithoutpermissionSelection"
                        ProcessFileOrphandAccountwithoutndepermissions(file)
                End Select

            Next file
            'Loop through all the subfolders to get the folders
            For Each DirtoRevoke In Directory.GetDirectories(SearchLocationFolderPath)

                'Revoke Access to this folder
                SetStausTextnew(GetPathNameFromUNCPath(DirtoRevoke), "", "Revoking permissions...", "")

                'Recurse into subdirectories of this directory
                TraverseFolderFilestoRevokeAccount(PermissionSelected, DirtoRevoke)
            Next DirtoRevoke
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "TraverseFilestoRevokeAccount")
        End Try
    End Sub

    ''' <summary>
    ''' Entry point for the exact-depth strategy. The start folder itself is never processed. Each
    ''' direct child is passed to ProcessFoldersOnNthleveltoRevokePermissions with the shared
    ''' Subfolderlevel as its remaining depth.
    ''' </summary>
    Private Sub TraverseFoldersonSpecificLeveltoRevokeAccount(ByVal PermissionSelected As String, ByVal SearchLocationFolderPath As String, ByVal UseSubFolders As Boolean)

        Dim DirtoRevoke As String
        Dim DirectoryInfo As DirectoryInfo
        Try
            DirectoryInfo = Nothing
            DirtoRevoke = String.Empty
            'Loop through all the subfolders to get the folders
            DirectoryInfo = New DirectoryInfo(SearchLocationFolderPath)
            ' GetDirectories runs twice, once to count and once to iterate, so the folder is
            ' listed twice.
            If Not DirectoryInfo.GetDirectories.Count = 0 Then
                For Each DirectorytoProcess As DirectoryInfo In DirectoryInfo.GetDirectories()
                    DirtoRevoke = DirectorytoProcess.FullName
                    'Show in Dialogbox
                    SetStausTextnew(GetPathNameFromUNCPath(DirtoRevoke), "", "Revoking permissions...", "")
                    'Recurse into subdirectories of this directory
                    ProcessFoldersOnNthleveltoRevokePermissions(DirtoRevoke, Subfolderlevel, PermissionSelected, UseSubFolders)
                Next
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "TraverseSharetoNthleveltoRevokeAccount")
        End Try

    End Sub

    ''' <summary>
    ''' Processes only folders reached when FolderLevel has counted down to 1. Traced with
    ''' Subfolderlevel = 2: Root\A is called with 2 and only descends, and Root\A\B is called with 1
    ''' and is processed. Root\A\B\C is called with 0, where neither branch runs, so it is
    ''' untouched. A starting level of zero or below does nothing.
    ''' </summary>
    Private Sub ProcessFoldersOnNthleveltoRevokePermissions(ByVal Path As String, ByVal FolderLevel As Integer, ByVal PermissionSelected As String, ByVal UseSubfolders As Boolean)
        Dim DirectoryInfo As System.IO.DirectoryInfo = Nothing
        Dim FilesInfo As System.IO.FileInfo
        Dim RevokeFolder As DirectoryInfo
        Try
            ' At this depth the folder goes through CheckPatternAndRevokeAccount, so name patterns
            ' apply to it.
            If FolderLevel = 1 Then
                DirectoryInfo = New DirectoryInfo(Path)
                'Show in Dialogbox
                SetStausTextnew(GetPathNameFromUNCPath(Path), "", "Revoking permissions...", "")
                'Process Folders and revoke account here
                CheckPatternAndRevokeAccount(PermissionSelected, Path)

                'Check for subfolder option
                If UseSubfolders Then
                    ' Only files directly in this folder are dispatched. Their full file paths go
                    ' to the same folder-level routines CheckPatternAndRevokeAccount uses, without
                    ' pattern filtering.
                    For Each FilesInfo In DirectoryInfo.GetFiles
                        'Show in Dialogbox
                        SetStausTextnew(GetPathNameFromUNCPath(FilesInfo.FullName), "", "Revoking permissions...", "")

                        'Process Files and revoke the selected account
                        Select Case PermissionSelected
                            Case "RemoveallDirAccountwithoutpermissionSelection"
                                TraverseFilestoRevokeAll(FilesInfo.FullName)
                            Case "RemoveDirectoryAllAccounts"
                                TraverseFilestoRevokeAll2(FilesInfo.FullName)
                            Case "RemoveselectedDirAccountwithoutpermissionSelection"
                                TraverseFilestoRevokeSelected2(FilesInfo.FullName)
                            Case "RemoveDirectorySelectedAccounts"
                                TraverseFilestoRevokeSelected(FilesInfo.FullName)
                            Case "RemoveDirectorySelectedAccountswithExactMatch"
                                TraverseFolderFilestoRevokeSelected2(FilesInfo.FullName)
                            Case "RemoveDirectoryAllAccountswithExactMatch"
                                TraverseFolderFilestoRevokeAll2(FilesInfo.FullName)
                            Case "RemoveDirectoryOrphanedAccounts"
                                TraverseFolderFilestoRevokeOrphs(FilesInfo.FullName)
                            Case "RemoveDirectoryOrphanedAccountswithExactMatch"
                                TraverseFolderFilestoRevokeOrphs2(FilesInfo.FullName)
                            Case "RemoveOrphanedDirAccountwithoutpermissionSelection"
                                TraverseFilestoRevokeOrphs2(FilesInfo.FullName)
                        End Select

                    Next
                End If

            End If

            ' At level 1 this still descends one step, but those children are called with 0 and
            ' receive only the status update shown before each call.
            If FolderLevel > 0 Then
                DirectoryInfo = New DirectoryInfo(Path)
                'Check subforder presence
                If Not DirectoryInfo.GetDirectories.Count = 0 Then
                    'Loop through all the subfolders to get the folders
                    For Each RevokeFolder In DirectoryInfo.GetDirectories

                        SetStausTextnew(GetPathNameFromUNCPath(RevokeFolder.FullName), "", "Revoking permissions...", "")

                        'This recursion calls on the subdirectory structure in Sharedfolders
                        ProcessFoldersOnNthleveltoRevokePermissions(RevokeFolder.FullName, (FolderLevel - 1), PermissionSelected, UseSubfolders)
                    Next
                End If

            End If

        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "ProcessFoldersOnNthleveltoRevokePermissions")
        End Try
    End Sub

    ''' <summary>
    ''' Entry point for the below-depth strategy. The start folder itself is never processed. Each
    ''' direct child is passed to ProcessFoldersOnAfterNthleveltoRevokePermissions with the shared
    ''' Subfolderlevel as its remaining depth.
    ''' </summary>
    Private Sub TraverseFoldersAfterNthleveltoRevokeAccount(ByVal PermissionSelected As String, ByVal SearchLocationFolderPath As String, ByVal UseSubFolders As Boolean)

        Dim DirtoRevoke As String
        Dim DirectoryInfo As DirectoryInfo

        Try
            DirectoryInfo = Nothing
            DirtoRevoke = String.Empty
            'Loop through all the subfolders to get the folders
            DirectoryInfo = New DirectoryInfo(SearchLocationFolderPath)
            If Not DirectoryInfo.GetDirectories.Count = 0 Then
                For Each DirectorytoProcess As DirectoryInfo In DirectoryInfo.GetDirectories()
                    DirtoRevoke = DirectorytoProcess.FullName
                    'Show in Dialogbox
                    SetStausTextnew(GetPathNameFromUNCPath(DirtoRevoke), "", "Revoking permissions...", "")
                    'Recurse into subdirectories of this directory

                    ProcessFoldersOnAfterNthleveltoRevokePermissions(DirtoRevoke, Subfolderlevel, PermissionSelected, UseSubFolders)

                Next
            End If


        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "TraverseSharesAfterNthleveltoRevokeAccount")
        End Try

    End Sub

    ''' <summary>
    ''' Descends while FolderLevel is positive and processes a folder once the level reaches 0 or
    ''' below. Traced with Subfolderlevel = 1: Root\A is called with 1 and only descends, while
    ''' Root\A\B is called with 0 and is processed. With Subfolderlevel at 0 or below, the start
    ''' folder's direct children are processed. A branch that runs out of subfolders before the
    ''' count reaches 0 has nothing processed.
    ''' </summary>
    Private Sub ProcessFoldersOnAfterNthleveltoRevokePermissions(ByVal Path As String, ByVal FolderLevel As Integer, ByVal PermissionSelected As String, ByVal UseSubfolders As Boolean)
        Dim DirectoryInfo As DirectoryInfo = Nothing
        Dim DirtoRecurse As DirectoryInfo
        Try

            ' In the Else branch, the folder goes to TraverseFilestoRevokeAccount rather than
            ' CheckPatternAndRevokeAccount. When UseSubfolders is set, it also goes to
            ' TraverseFolderFilestoRevokeAccount, which reaches the files of this folder and of
            ' every folder beneath it.
            If FolderLevel > 0 Then
                DirectoryInfo = New DirectoryInfo(Path)
                'Check for subfolder presence
                If Not DirectoryInfo.GetDirectories.Count = 0 Then
                    'Loop through all the subfolders 
                    For Each DirtoRecurse In DirectoryInfo.GetDirectories

                        ' Each subfolder is announced before the recursive call, so folders above
                        ' the processing depth also appear in the status text.
                        SetStausTextnew(GetPathNameFromUNCPath(DirtoRecurse.FullName), "", "Revoking permissions...", "")

                        'This recursion calls on the subdirectory structure in Sharedfolders
                        ProcessFoldersOnAfterNthleveltoRevokePermissions(DirtoRecurse.FullName, (FolderLevel - 1), PermissionSelected, UseSubfolders)
                    Next
                End If

            Else
                'Show in Dialogbox
                SetStausTextnew(GetPathNameFromUNCPath(Path), "", "Revoking permissions...", "")
                'Process Folders and revoke account here
                TraverseFilestoRevokeAccount(PermissionSelected, Path)

                'Check for subfolder opotion
                If UseSubfolders Then
                    'Show in Dialogbox
                    SetStausTextnew(GetPathNameFromUNCPath(Path), "", "Revoking permissions...", "")
                    ' Process Files and revoke the selected account
                    TraverseFolderFilestoRevokeAccount(PermissionSelected, Path)
                End If

            End If

        Catch ex As Exception
            ' Same failure handling as the other traversals; one folder's exception stops only
            ' that folder's branch, and the caller's loop continues with the next sibling.
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "ProcessFoldersOnAfterNthleveltoRevokePermissions")
        End Try
    End Sub

End Class
