' Builds the rows of a share vulnerability report that compares folder permissions against the
' parent folder. The public entry loops over parallel per-share arrays, copies each share's
' level-mode flags into shared fields, and scans that share. The per-share scan resolves a domain
' controller, processes the share root, and then collects and processes subfolders according to
' those flags. Each folder's access rules and owner are read, the folder row is stored, and its
' ACE list is passed on. The permission-combining routine turns per-SID allow and deny strings
' into one effective permission list and writes one row per expanded group member. The SQL routine
' inserts a single parameterised row. State such as mstrRootFolder, mstrPermissionTable,
' AssignedDomainName, mlstExpandedMembers and mblnStopRequested is shared through fields, so the
' entry must run first.
Option Strict Off
Option Explicit On

Imports System.Collections.Generic
Imports System.IO
Imports System.Text
Imports System.DirectoryServices
Imports System.Security.Principal
Imports System.Security.AccessControl
Imports System.Data.SqlClient
Imports NTFSSecurityManagementSuiteCommon.mGlob
Imports System.Windows.Forms
Imports NTFSAuditorDataComFunctions

Partial Public Class BuiltinReports


    ''' <summary>
    ''' Writes effective-permission rows for one folder. For each SID that is in both Accounts and
    ''' getStoredAccMemb, the inherited allow and deny lists are combined first. That result is
    ''' appended to the explicit allow list, which is then combined with the explicit deny list. The
    ''' final '#'-separated list is written as one text block per row, once per expanded group
    ''' member or once with empty member fields.
    ''' </summary>
    Private Sub StoreSpecificEffectivePermissionForVulnerabilities(ByVal ur As Dictionary(Of String, String), ByRef Accounts As Dictionary(Of String, String), ByRef ShareFolder As String, ByRef parent As String, ByRef Path As String, ByRef getStoredAccMemb As Dictionary(Of String, String),
                                                       ByRef strCurrentUser As String)
        Dim varTempSTr() As String
        Dim strAllowIsInher As String = String.Empty
        Dim strAllowIsNotInher As String = String.Empty
        Dim strdenyInher As String = String.Empty
        Dim strdenyNotInher As String = String.Empty
        Dim strSumAllow As String = String.Empty, strCombinedAllow As String = String.Empty
        Dim strAllAccountsSType As String = String.Empty
        Dim dyMem As String
        Dim dyMemType As String
        Dim Subgr As String
        Dim sidMember As SecurityIdentifier
        Dim strGroup As StringBuilder
        Dim strMemberName As String
        Dim sidMemberType As String
        Dim ex As Exception
        Dim strFilter As String
        Dim exists As Boolean
        Dim totalRow As DataRow()
        Try
            ' strAllAccountsSType is worked out once for the folder, before the loop, and is
            ' written unchanged into every row stored for each SID.
            GetInitialPath(Path, strAllAccountsSType)
            For Each sSID As String In Accounts.Keys
                strAllowIsInher = String.Empty
                strdenyInher = String.Empty
                strSumAllow = String.Empty

                ' A SID that is in Accounts but missing from getStoredAccMemb gets no row at all.
                If getStoredAccMemb.ContainsKey(sSID) Then
                    ' TryGetValue sets its output to Nothing when the key is missing. So the two
                    ' non-inherited strings, which are not cleared above, still start fresh for
                    ' each SID.
                    ur.TryGetValue(sSID & ALLOW, strAllowIsInher)
                    ur.TryGetValue(sSID & DENY, strdenyInher)
                    ur.TryGetValue(sSID & "$AllowNI", strAllowIsNotInher)
                    ur.TryGetValue(sSID & "$DenyNI", strdenyNotInher)

                    strAllowIsInher = RemoveDuplicatePermissions(strAllowIsInher)
                    strdenyInher = RemoveDuplicatePermissions(strdenyInher)
                    strAllowIsNotInher = RemoveDuplicatePermissions(strAllowIsNotInher)
                    strdenyNotInher = RemoveDuplicatePermissions(strdenyNotInher)

                    ' The inherited pass fills strSumAllow, and that result then joins the
                    ' explicit allows in the second pass. So the explicit deny list is applied to
                    ' inherited rights as well as explicit ones.
                    ComputeEffectivePermissions(strAllowIsInher, strdenyInher, strSumAllow)
                    strAllowIsNotInher = strAllowIsNotInher & strSumAllow
                    ComputeEffectivePermissions(strAllowIsNotInher, strdenyNotInher, strCombinedAllow)
                    strCombinedAllow = RemoveDuplicatePermissions(strCombinedAllow)
                    strSumAllow = ""
                    strSumAllow = strSumAllow & strCombinedAllow
                    strSumAllow = RemoveDuplicatePermissions(strSumAllow)

                    ' The SecurityIdentifier constructor throws on a string that is not in SID
                    ' form. That exception lands in the outer Catch and ends the loop, so the
                    ' remaining accounts of this folder get no rows.
                    sidMember = New SecurityIdentifier(sSID)
                    strGroup = New StringBuilder()

                    strMemberName = String.Empty
                    sidMemberType = String.Empty
                    ' TranslateAccountSid supplies the account name and type. Only the types
                    ' "Group", "Alias" and "User" change what follows; any other type value still
                    ' produces a row, but with no member expansion and no extra rights.
                    TranslateAccountSid(sidMember, AssignedServerName, strMemberName, sidMemberType, "")
                    ' Cleared for each SID so that members expanded for the previous account are
                    ' not written again under this one.
                    mlstExpandedMembers.Clear()

                    dyMem = String.Empty
                    dyMemType = String.Empty
                    Subgr = String.Empty

                    exists = False
                    totalRow = Nothing
                    ' Group expansion runs only when IncludeMember is set. The cache columns are
                    ' added on first use so that the Select filter below never names a missing
                    ' column.
                    If IncludeMember AndAlso ((sidMemberType = "Group") Or (sidMemberType = "Alias")) Then
                        If Not mdtMemberCache.Columns.Contains("ServerName") Then
                            mobjNewColumn = New DataColumn()
                            mobjNewColumn.ColumnName = "ServerName"
                            mobjNewColumn.DataType = System.Type.GetType("System.String")
                            mdtMemberCache.Columns.Add(mobjNewColumn)
                        End If
                        If Not mdtMemberCache.Columns.Contains("UserName") Then
                            mobjNewColumn = New DataColumn()
                            mobjNewColumn.ColumnName = "UserName"
                            mobjNewColumn.DataType = System.Type.GetType("System.String")
                            mdtMemberCache.Columns.Add(mobjNewColumn)
                        End If

                        If Not mdtMemberCache.Columns.Contains("Members") Then
                            mobjNewColumn = New DataColumn()
                            mobjNewColumn.ColumnName = "Members"
                            mobjNewColumn.DataType = System.Type.GetType("System.String")
                            mdtMemberCache.Columns.Add(mobjNewColumn)
                        End If

                        If Not mdtMemberCache.Columns.Contains("MemberType") Then
                            mobjNewColumn = New DataColumn()
                            mobjNewColumn.ColumnName = "MemberType"
                            mobjNewColumn.DataType = System.Type.GetType("System.String")
                            mdtMemberCache.Columns.Add(mobjNewColumn)
                        End If
                        If Not mdtMemberCache.Columns.Contains("SubGroupMembers") Then
                            mobjNewColumn = New DataColumn()
                            mobjNewColumn.ColumnName = "SubGroupMembers"
                            mobjNewColumn.DataType = System.Type.GetType("System.String")
                            mdtMemberCache.Columns.Add(mobjNewColumn)
                        End If
                        If mdtMemberCache.Rows.Count > 0 Then
                            ' Apostrophes in the member name are doubled for the DataTable filter
                            ' syntax, so a name like Sales'Team is matched as 'Sales''Team'.
                            strFilter = "ServerName ='" & AssignedServerName & "' And  UserName = '" & Replace(strMemberName, "'", "''") & "'"
                            totalRow = mdtMemberCache.Select(strFilter)
                            If totalRow.Length > 0 Then
                                exists = True
                            Else
                                exists = False
                            End If
                        End If
                        ' exists can be True only when the cache already has rows and at least one
                        ' of them matches this server and account name.
                        If exists Then
                            For j As Integer = 0 To totalRow.Length - 1
                                ' Columns are read by position. Indexes 2, 3 and 4 are Members,
                                ' MemberType and SubGroupMembers only while mdtMemberCache's first five
                                ' columns are added in the order above. Adding or reordering a
                                ' column before them changes what is passed here.
                                WriteGroupMembersToList(totalRow(j)(2), totalRow(j)(3), totalRow(j)(4))
                            Next
                        Else
                            ' On a cache miss, mstrMemberSid is set to the account name and the
                            ' expansion list is emptied before GetMemberInformation runs.
                            mstrMemberSid = strMemberName
                            mlstExpandedMembers.Clear()
                            GetMemberInformation(ObjectType.User, strMemberName, AssignedServerName)
                        End If
                    End If
                    ' A user who passes IsMemberOfAdminstrator, or whose name equals
                    ' strCurrentUser ignoring case, gets "Read Permissions" and "Change
                    ' Permissions" added. If both apply, the second pair is removed by the dedup
                    ' that follows.
                    If sidMemberType = "User" Then
                        Dim bAdmin As Boolean
                        bAdmin = IsMemberOfAdminstrator(strMemberName)

                        If bAdmin Then
                            strSumAllow = strSumAllow & "Read Permissions" & "#" & "Change Permissions" & "#"
                        End If

                        If String.Equals(strMemberName, strCurrentUser, StringComparison.InvariantCultureIgnoreCase) Then
                            strSumAllow = strSumAllow & "Read Permissions" & "#" & "Change Permissions" & "#"
                        End If
                    End If
                    strSumAllow = RemoveDuplicatePermissions(strSumAllow)
                    ' A list ends with '#', so Split gives a trailing empty element, which is
                    ' skipped below. For example, "Read#Write#" splits to {"Read","Write",""} and
                    ' becomes "Read " + CRLF + "Write " + CRLF in strGroup.
                    varTempSTr = Split(strSumAllow, "#")
                    If Not IsArrayEmpty(varTempSTr) Then
                        For intLoopIndex As Integer = 0 To varTempSTr.Length - 1
                            If Not String.IsNullOrEmpty(varTempSTr(intLoopIndex)) Then
                                If Not String.IsNullOrEmpty(strGroup.ToString()) Then
                                    strGroup.Append(varTempSTr(intLoopIndex)).Append(" ").Append(vbCrLf)
                                Else
                                    strGroup.Append(varTempSTr(intLoopIndex)).Append(" ").Append(vbCrLf)
                                End If
                            End If
                        Next
                    End If
                    If IsFullControlPermission(varTempSTr) Then
                    End If
                    ' One row is written per member record in mlstExpandedMembers, or a single row with empty
                    ' member fields when mlstExpandedMembers is empty.
                    If IsArrayEmpty(varTempSTr) Then
                        If mlstExpandedMembers.Count > 0 Then
                            For Each colRecord As Object In mlstExpandedMembers
                                ' With Option Strict Off, Members, Type and SubGroup are resolved
                                ' at run time. A record without them throws, which ends the
                                ' processing of every remaining SID through the outer Catch.
                                dyMem = colRecord.Members
                                dyMemType = colRecord.Type
                                Subgr = colRecord.SubGroup
                                StoreFolderSecurityForEffectiveInVulnerabilities(mstrPermissionTable, AssignedServerName, ShareFolder, parent, Path, strMemberName, "Full control", "", "", "Explicitly assigned group", dyMem, dyMemType, Subgr, False, strAllAccountsSType, "", sidMemberType)
                            Next
                        Else
                            ' dyMem, dyMemType and Subgr are still the empty strings set earlier
                            ' for this SID, so the single row carries blank member fields.
                            StoreFolderSecurityForEffectiveInVulnerabilities(mstrPermissionTable, AssignedServerName, ShareFolder, parent, Path, strMemberName, "Full control", "", "", "Explicitly assigned group", dyMem, dyMemType, Subgr, False, strAllAccountsSType, "", sidMemberType)
                        End If
                    Else
                        If mlstExpandedMembers.Count > 0 Then
                            For Each colRecord As Object In mlstExpandedMembers
                                dyMem = colRecord.Members
                                dyMemType = colRecord.Type
                                Subgr = colRecord.SubGroup
                                StoreFolderSecurityForEffectiveInVulnerabilities(mstrPermissionTable, AssignedServerName, ShareFolder, parent, Path, strMemberName, strGroup.ToString(), "", "", "Explicitly assigned group", dyMem, dyMemType, Subgr, False, strAllAccountsSType, "", sidMemberType)
                            Next
                        Else
                            StoreFolderSecurityForEffectiveInVulnerabilities(mstrPermissionTable, AssignedServerName, ShareFolder, parent, Path, strMemberName, strGroup.ToString(), "", "", "Explicitly assigned group", dyMem, dyMemType, Subgr, False, strAllAccountsSType, "", sidMemberType)
                        End If
                    End If
                End If
            Next
        Catch ex1 As Exception
            ' Every failure inside the loop is logged with the Err details and stops the whole
            ' method, not just the current account.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreSpecificEffectivePermissionForVulnerabilities")
        End Try
    End Sub

    Private Function StoreFolderSecurityForEffectiveAccessInVulnerabilitiesSQL(ByVal strDataTable As String, ByVal strServerName As String, ByVal strShareName As String, ByVal strFolderName As String, ByVal strPath As String, ByVal strTrustee As String,
                                                                ByVal strEffectivePermission As String, ByVal strInheritedFrom As String, ByVal lblAllAccountSType As String, ByVal straccounttype As String, ByVal strInheritanceTypeOfAce As String, ByVal strMembers As String, ByVal strType As String,
                                                                   ByVal strSubGroupmembers As String, ByVal blndenied As Boolean, ByVal sAllowAts As String) As Boolean
        Dim connect2 As SqlConnection
        Dim contact2 As SqlCommand
        Dim strreply As Boolean = False

        connect2 = New SqlConnection
        Dim strquery As String
        Dim strMainQuery As String = String.Empty
        Dim strDBName As String = String.Empty
        strquery = String.Empty


        Try

            ' GetLocationPath derives strDBName from strPath and blndenied. strDBName, not strPath
            ' itself, is what fills the [SecFolderPath] column.
            GetLocationPath(strPath, strDBName, blndenied)

            strMainQuery = "SELECT * FROM [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName() & "].dbo." & strDataTable & " Where 1=2"

            If mFunctions.OpenSQLConnection(connect2, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName()) Then
                ' The column order here must match the values array below position by position.
                ' Index 3 maps [SecFolderPath] to strDBName, and index 11 maps [Object Type] to
                ' sAllowAts.
                strquery = "Insert into [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName() & "].dbo." & strDataTable & "([Host Name],[SecShareName],[SecFolderName],[SecFolderPath],[User/Group Name],[Effective Permissions] ,[Account Type],[Type (Inherited & Explicit)],[Members],[Member Type],[Sub-Group Members],[Object Type]) values (@p0,@p1,@p2,@p3,@p4,@p5,@p6,@p7,@p8,@p9,@p10,@p11 )"
                contact2 = New SqlCommand(strquery, connect2)
                Dim values() As String = {strServerName, strShareName, strFolderName, strDBName, strTrustee, strEffectivePermission, straccounttype, strInheritanceTypeOfAce, strMembers, strType, strSubGroupmembers, sAllowAts}
                For n As Integer = 0 To values.Length - 1
                    ' A Nothing value is replaced by String.Empty, so the column receives an empty
                    ' string rather than a missing parameter. AddWithValue would otherwise have no
                    ' value to infer a type from.
                    contact2.Parameters.AddWithValue("@p" & n, If(values(n), String.Empty))
                Next
                contact2.ExecuteNonQuery()
                If Err.Number <> 0 Then
                    strreply = False
                    contact2.Cancel()
                    WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreFolderSecurityForEffectiveAccessInVulnerabilitiesSQL")
                End If
                strreply = True
            End If
            ' On the normal path the connection is released through CloseSQLConnection. On an
            ' exception it is closed directly in the Catch.
            mFunctions.CloseSQLConnection(connect2, True)

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreFolderSecurityForEffectiveAccessInVulnerabilitiesSQL")
            If connect2 IsNot Nothing Then connect2.Close()
        Finally
            connect2 = Nothing
            contact2 = Nothing
            strDBName = Nothing
        End Try


        Return strreply
    End Function

    ''' <summary>
    ''' Public entry for the report. Every var…List array is read at the same index i, so the arrays
    ''' must be parallel and in the same share order. The two table names are kept in fields for the
    ''' row writers used further down the call chain.
    ''' </summary>
    Public Sub VulnerabilitiesSharesForDifferentPermissionsforFoldersFromParentFolder(ByVal varShareFoldersList() As Object, ByVal varEnumShareFolderslevel() As Object, ByVal varSubFolderlevelList() As Object, ByVal strTableName1 As String, ByVal strTableName2 As String, ByVal blnHideIdenticalPermissons As Boolean, ByVal varShareDomainList() As Object, ByVal varEnumIncludeUptoList() As Object, ByVal varEnumIncludeOnlyonList() As Object, ByVal varEnumIncludeAfterList() As Object, ByVal varEnumIncludeLeafList() As Object)

        Dim strCurrentObj As String = String.Empty
        Dim i As Integer
        Dim ex As Exception
        Try

            ' Sets the cursor to the arrow shape for the duration of the scan.
            Cursor.Current = Cursors.Arrow

            mstrVulnerabilityMainTable = strTableName1
            mstrPermissionTable = strTableName2
            ' DatabaseName is set to the same fixed value on every run, before any share is
            ' scanned.
            DatabaseName = "NTFSSASV.ark"
            For i = 0 To varShareFoldersList.GetUpperBound(0) - 1
                ' Set when a cancel is detected inside a share's subfolder loop, so the remaining
                ' shares are skipped too.
                If mblnStopRequested Then Exit For
                ' The server name from the UNC path is what reaches
                ' GetVulnerabilitiesShareSubFolderForDifferentPermissionsfromparentFolder as
                ' strSearchContainerPath, and from there every folder call as ShareFolder.
                strCurrentObj = GetServerNameFromUNCPath(varShareFoldersList(i))
                ' These shared fields decide the subfolder mode for this share only. They are
                ' overwritten on the next iteration, so the scan must finish before they change.
                IncludeUpto = varEnumIncludeUptoList(i)
                IncludeAfter = varEnumIncludeAfterList(i)
                IncludeLeaf = varEnumIncludeLeafList(i)
                IncludeOnlyon = varEnumIncludeOnlyonList(i)
                Subfolderlevel = varSubFolderlevelList(i)
                ' With Option Strict Off, the Object array values are converted to Boolean and
                ' Long at this call. A value that cannot be converted throws here, and the Catch
                ' ends the loop over all shares.
                GetVulnerabilitiesShareSubFolderForDifferentPermissionsfromparentFolder(strCurrentObj, varShareFoldersList(i), varEnumShareFolderslevel(i), varSubFolderlevelList(i), blnHideIdenticalPermissons, varShareDomainList(i))

            Next i

        Catch ex1 As Exception
            WriteToLog(Err.Number, ex1.Message, "Built-in Reports", "VulnerabilitiesSharesForDifferentPermissionsforFoldersFromParentFolder")
        End Try
    End Sub

    ''' <summary>
    ''' Scans one share. It first resolves the domain controller, then processes the root, then
    ''' processes subfolders. The subfolder list comes either from a full traversal or from one of
    ''' the level modes.
    ''' </summary>
    Private Sub GetVulnerabilitiesShareSubFolderForDifferentPermissionsfromparentFolder(ByVal strSearchContainerPath As String, ByVal ShareFolder As String, ByVal blnSubFolder As Boolean, ByVal lngSubFolderlevel As Long, ByVal blnHideIdenticalPermissons As Boolean, ByVal strDomain As String)
        Dim blnInheritedOnly As Boolean
        Dim blnIncludeOwner As Boolean
        Dim objstatus As mVariables.ConMGRConnectionStatusEnum
        Dim lbAllAccountsSType As Object = Nothing
        Dim lblAllAccountSType As Object
        Dim objMemberShipCol As Object
        Dim strSubDirs As New List(Of String)
        Dim dataCol As Object = Nothing

        Dim boolDomainCheck As Boolean
        blnInheritedOnly = False
        lblAllAccountSType = Nothing
        objMemberShipCol = Nothing
        boolDomainCheck = False
        Try
            mstrRootFolder = ShareFolder

            ' The domain controller lookup is skipped when this share's domain equals the one
            ' already assigned, ignoring case. For shares in domains A, A, B, only the first A and
            ' B trigger a lookup.
            If Not String.IsNullOrEmpty(AssignedDomainName) Then
                If String.Equals(strDomain, AssignedDomainName, StringComparison.InvariantCultureIgnoreCase) Then
                    boolDomainCheck = True
                End If
            End If
            AssignedDomainName = strDomain
            ' Stored domain credentials are cleared for each share, before any lookup.
            mstrDomainUserName = String.Empty
            mstrDomainPassword = String.Empty
            ' An empty domain skips the lookup and leaves AssignedDomainName empty. The next share
            ' with a domain therefore always looks one up.
            If Not String.IsNullOrEmpty(strDomain) AndAlso Not boolDomainCheck Then
                AssignedDomainController = GetDomainController(strDomain, dataCol, objstatus, blnIncludeOwner, objMemberShipCol, blnInheritedOnly, lblAllAccountSType, lbAllAccountsSType)
                If AssignedDomainController = String.Empty Then
                    WriteToLog(0, "Unable to find domain controller.The reported information may be incorrect", "Built-in Reports", "GetVulnerabilitiesSubFolderForDifferentPermissionsFromParentFolder")
                End If
            End If
            ShowDetailedProgressTrack(mstrRootFolder, mstrRootFolder, "", False, False)
            ' The root is scanned before any subfolder, which is why the loops below skip any
            ' entry equal to mstrRootFolder.
            GetFolderObjectDifferentPermissionsFromParentFolder(strSearchContainerPath, mstrRootFolder, blnHideIdenticalPermissons, strDomain)

            'Check whether subfolder are wanted and recurse if necessary.
            If IncludeFile Then
                ' The IncludeFile branch and the Else branch differ only in which traversal fills
                ' strSubDirs when every level is wanted. The level-mode path is the same in both.
                If blnSubFolder And lngSubFolderlevel = 0 And Not IncludeLeaf Then
                    TraverseDirectoryWithFileForVulnerabilities(blnSubFolder, mstrRootFolder, strSubDirs)
                    For Each strSubDir In strSubDirs
                        ' Any non-blank text in CancelTextBox stops the scan, checked only between
                        ' folders. mblnStopRequested is set so the loop over shares stops as well.
                        If CancelTextBox IsNot Nothing AndAlso Not String.IsNullOrEmpty(CancelTextBox.Text.Trim()) = True Then
                            mblnStopRequested = True
                            Exit Sub
                        End If
                        ShowDetailedProgressTrack(mstrRootFolder, strSubDir, "", False, False)
                        ' String.Equals is ordinal and case-sensitive. The root, already scanned
                        ' before the loop, is skipped only when the traversal returns it spelled
                        ' exactly as mstrRootFolder.
                        If Not String.Equals(strSubDir, mstrRootFolder) Then
                            GetFolderObjectDifferentPermissionsFromParentFolder(strSearchContainerPath, strSubDir, blnHideIdenticalPermissons, strDomain)
                        End If
                    Next
                ElseIf Not lngSubFolderlevel = 0 Or IncludeLeaf Then
                    If IncludeUpto Then
                        ProcessSVFoldersUptoNLevels(ShareFolder, 0, strSubDirs)
                    ElseIf IncludeOnlyon Then
                        ProcessSVFoldersOnlyNLevels(ShareFolder, 0, strSubDirs)
                    ElseIf IncludeAfter Then
                        ProcessSVFolderAfterNLevles(ShareFolder, 0, strSubDirs)
                    ElseIf IncludeLeaf Then
                        ProcessSVFolderLeafNLevels(ShareFolder, strSubDirs)
                    End If
                    For Each strSubDir1 In strSubDirs
                        If CancelTextBox IsNot Nothing AndAlso Not String.IsNullOrEmpty(CancelTextBox.Text.Trim()) = True Then
                            mblnStopRequested = True
                            Exit Sub
                        End If
                        ShowDetailedProgressTrack(mstrRootFolder, strSubDir1, "", False, False)
                        If Not String.Equals(strSubDir1, mstrRootFolder) Then
                            GetFolderObjectDifferentPermissionsFromParentFolder(strSearchContainerPath, strSubDir1, blnHideIdenticalPermissons, strDomain)
                        End If
                    Next
                End If

            Else
                ' Same selection as the IncludeFile branch above, except that the all-levels list
                ' comes from TraverseDirectoryForVulnerabilities.
                If blnSubFolder And lngSubFolderlevel = 0 And Not IncludeLeaf Then
                    TraverseDirectoryForVulnerabilities(blnSubFolder, mstrRootFolder, strSubDirs)

                    For Each strSubDir In strSubDirs
                        If CancelTextBox IsNot Nothing AndAlso Not String.IsNullOrEmpty(CancelTextBox.Text.Trim()) = True Then
                            mblnStopRequested = True
                            Exit Sub
                        End If
                        ShowDetailedProgressTrack(mstrRootFolder, strSubDir, "", False, False)
                        If Not String.Equals(strSubDir, mstrRootFolder) Then
                            GetFolderObjectDifferentPermissionsFromParentFolder(strSearchContainerPath, strSubDir, blnHideIdenticalPermissons, strDomain)
                        End If
                    Next
                ElseIf Not lngSubFolderlevel = 0 Or IncludeLeaf Then
                    If IncludeUpto Then
                        ProcessSVFoldersUptoNLevels(ShareFolder, 0, strSubDirs)
                    ElseIf IncludeOnlyon Then
                        ProcessSVFoldersOnlyNLevels(ShareFolder, 0, strSubDirs)
                    ElseIf IncludeAfter Then
                        ProcessSVFolderAfterNLevles(ShareFolder, 0, strSubDirs)
                    ElseIf IncludeLeaf Then
                        ProcessSVFolderLeafNLevels(ShareFolder, strSubDirs)
                    End If
                    For Each strSubDir1 In strSubDirs
                        If CancelTextBox IsNot Nothing AndAlso Not String.IsNullOrEmpty(CancelTextBox.Text.Trim()) = True Then
                            mblnStopRequested = True
                            Exit Sub
                        End If
                        ShowDetailedProgressTrack(mstrRootFolder, strSubDir1, "", False, False)
                        If Not String.Equals(strSubDir1, mstrRootFolder) Then
                            GetFolderObjectDifferentPermissionsFromParentFolder(strSearchContainerPath, strSubDir1, blnHideIdenticalPermissons, strDomain)
                        End If
                    Next

                End If
            End If
        Catch ex1 As Exception

            ' An access-denied failure is logged with a fixed message. Any exception ends the
            ' remaining subfolders of this share, but the caller's loop still moves on to the next
            ' share.
            If TypeOf ex1 Is UnauthorizedAccessException Then
                WriteToLog(Err.Number, "Acess is denied", "Built-in Reports", "GetVulnerabilitiesSubFolderForDifferentPermissionsFromParentFolder")
            Else
                WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetVulnerabilitiesSubFolderForDifferentPermissionsFromParentFolder")
            End If
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Processes one folder. It reads the folder's access rules and owner, stores the folder row in
    ''' MainTable, and passes the owner-prefixed ACE text to GetProcessUserAndGroupFromAceList. When
    ''' IncludeErrorDetails is set, a failure is stored as rows in both MainTable and
    ''' mstrPermissionTable, with the error text appended to the names.
    ''' </summary>
    Private Sub GetFolderObjectDifferentPermissionsFromParentFolder(ByVal ShareFolder As String, ByVal Path As String, ByVal blnSubfolder As Boolean, ByVal LblDomain As String)
        Dim strErrorDescription As String
        Dim strFolderName As String = String.Empty
        Dim dir2 As DirectorySecurity = Nothing
        Dim col2 As AuthorizationRuleCollection = Nothing
        Dim strSubFolders() As String
        Dim strParentPath As String = String.Empty
        Dim ParentFolderName As String = String.Empty
        Dim convertedACEs As String = String.Empty
        Dim strParent As String = String.Empty
        Dim strShareFolder1 As String = String.Empty
        Dim strNotInHeritedACEs As String = String.Empty
        Dim convertedDenieAces As String = String.Empty
        Dim strNotInHeritedDeniedAces As String = String.Empty
        Try
            ' The folder name comes from the strShareUNCPath field, not from the Path argument, so
            ' every folder of the share carries the share's own folder name.
            strFolderName = GetShareFolderNameFromUNCPath(strShareUNCPath)
            strFolderName = System.IO.Path.GetFileName(strFolderName)

            ' This is an ordinal, case-sensitive comparison. It separates the share root from
            ' deeper folders only when the spelling matches exactly.
            If String.Equals(strShareUNCPath, Path) Then
                strParent = strShareUNCPath
                strShareFolder1 = GetShareFolderNameFromUNCPath(Path)
                strShareFolder1 = System.IO.Path.GetFileName(strShareFolder1)
            Else

                strParent = GetShareFolderNameFromUNCPath(Path)
                strParent = System.IO.Path.GetDirectoryName(strParent)
                strParent = "\\" + strParent
                strShareFolder1 = GetShareFolderNameFromUNCPath(Path)
                strShareFolder1 = System.IO.Path.GetFileName(strShareFolder1)
            End If
            ' When IncludeErrorDetails is set, a folder whose subfolders cannot be listed throws
            ' here, before its access rules are read. It is then recorded through the Catch block
            ' with the error text.
            If IncludeErrorDetails AndAlso Not File.Exists(Path) Then
                strSubFolders = Directory.GetDirectories(Path)
            End If

            dir2 = Directory.GetAccessControl(Path)
            ' With ExcludeInheritance, only explicit rules are read. Otherwise inherited rules are
            ' included too. In both cases identities come back as SecurityIdentifier rather than
            ' account names.
            If ExcludeInheritance Then
                col2 = dir2.GetAccessRules(True, False, GetType(SecurityIdentifier))
            Else
                col2 = dir2.GetAccessRules(True, True, GetType(SecurityIdentifier))
            End If
            ' convertedACEs starts empty here. It is given to GetFolderOwner, then stored with the
            ' folder properties and passed on to GetProcessUserAndGroupFromAceList.
            GetFolderOwner(dir2, ShareFolder, convertedACEs)
            ' In non-interactive runs, each path is also written to the validator stream and the
            ' status file, before the skip check.
            If IsInteractive = "N" Then
                ValidatorInfo.OpenStream.WriteLine(Path)
                WriteToStatusFile(ValidatorInfo, Path)
            End If

            ' Skipped items produce no row. ACE processing runs only when StoreFolderProperties
            ' reports that the folder row was stored.
            If ValidateIsItemSkipped(Path) = False Then
                If StoreFolderProperties(MainTable, ShareFolder, strFolderName, strShareFolder1, Path, convertedACEs, "", "", False) Then
                    GetProcessUserAndGroupFromAceList(strFolderName, strShareFolder1, Path, ShareFolder, convertedACEs, LblDomain)

                End If
            End If
        Catch ex As Exception
            strErrorDescription = String.Empty
            ' Err is filled from the caught exception. An error row is written only when a
            ' description was captured and IncludeErrorDetails is set.
            If Err.Number <> 0 Then
                strErrorDescription = Err.Description
                WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetFolderObjectDifferentPermissionsFromParentFolder")

            End If


            If IncludeErrorDetails AndAlso Not String.IsNullOrEmpty(strErrorDescription) Then

                ' Only the MSAccess back end shortens values. The known long-path message is
                ' replaced by its first sentence, names are cut to 200 characters and the path to
                ' 170, all before the " <error> " suffix is added. A 300-character path keeps its
                ' first 170 characters.
                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                    If strErrorDescription = "The specified path, file name, or both are too long. The fully qualified file name must be less than 260 characters, and the directory name must be less than 248 characters." Then
                        strErrorDescription = "The specified path, file name, or both are too long."
                    End If
                    If strFolderName.Length >= 200 Then
                        strFolderName = strFolderName.Substring(0, 200)
                    End If
                    If strShareFolder1.Length >= 200 Then
                        strShareFolder1 = strShareFolder1.Substring(0, 200)
                    End If
                    If Path.Length >= 170 Then
                        Path = Path.Substring(0, 170)
                    End If

                End If
                ' The error text is appended to the folder name, the share folder name and the
                ' path, so the failed folder remains identifiable. The final True flags the row as
                ' an error entry.
                StoreFolderProperties(MainTable, ShareFolder, strFolderName & " <" & strErrorDescription & "> ", strShareFolder1 & " <" & strErrorDescription & "> ", Path & " <" & strErrorDescription & "> ", convertedACEs, "", strNotInHeritedACEs,
                                                                True)
                ' The folder error row goes to MainTable and the effective-access error row to
                ' mstrPermissionTable, the second table name given for this scan.
                StoreACEDetailsForSecurityVulnerabilities(mstrPermissionTable, ShareFolder, strFolderName & " <" & strErrorDescription & "> ", strShareFolder1 & " <" & strErrorDescription & "> ", Path & " <" & strErrorDescription & "> ", strNotInHeritedACEs, convertedDenieAces, strNotInHeritedDeniedAces, strParentPath, ParentFolderName, "", "", "", "", "", "", "", True, "")
            End If

        Finally
            dir2 = Nothing
            col2 = Nothing
            strParent = Nothing
            strShareFolder1 = Nothing
            convertedDenieAces = Nothing
            strParentPath = Nothing
            strNotInHeritedDeniedAces = Nothing
            strNotInHeritedACEs = Nothing
        End Try
    End Sub
End Class
