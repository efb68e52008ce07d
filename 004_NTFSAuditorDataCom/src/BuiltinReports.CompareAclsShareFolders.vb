' Builds the permission data for comparing access control lists between a source share and a
' target share, and tidies the rows shown in a permission list view. ShowPermissions and
' CompareFolderPermissions both scan objShow_ACL_listView for four well-known accounts that hold
' one specific allow entry. When such an account appears exactly twice, they remove both rows and
' append one merged row scoped to this folder, subfolders and files; the two methods differ in
' column order and in how one permission is spelled. GetShareFoldersPermissionsForCompareACLs
' stores the source and target paths in class fields, collects each share's permissions through
' GetFoldersPermissionsForCompareACLs and, when IncludeSubFolder is set, walks their subfolders.
' The fields declared here carry the paths, the result table name, a stop flag and a shared loop
' index between these methods and the rest of the class.
Imports System.Data.SqlClient
Imports System.Security.AccessControl
Imports System.ComponentModel
Imports System.Security.Principal
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports Pelvera.NTFSAuditor.DynamicAccessControl
Imports System.DirectoryServices
Imports Pelvera.NTFSSecurityManagementSuite

Partial Public Class BuiltinReports

#Region " Global Variable Declaration "

#Region " Declaration For Show Premission Collector "

    ''' <summary>
    ''' List view whose rows both merge routines read and rewrite. It is not assigned in this class
    ''' part, so it must be set before ShowPermissions or CompareFolderPermissions runs; otherwise
    ''' the first Items access throws, and the error is only logged.
    ''' </summary>
    Dim objShow_ACL_listView As ListView
#End Region

#Region " Declaration For Compare ACR Collector "

    ''' <summary>
    ''' Set from index 0 of the share list (the source share) and passed as the first path to the
    ''' subfolder walk.
    ''' </summary>
    Dim strCompareSharePath As String
    ''' <summary>
    ''' Set from index 1 of the share list (the target share) and passed as the second path to the
    ''' subfolder walk. It keeps its previous value when index 1 is not visited.
    ''' </summary>
    Dim strCompareFolderPath As String
    ''' <summary>
    ''' Mirrors strCompareSharePath and is assigned from the same element.
    ''' </summary>
    Dim strSourceFolderPath As String
    ''' <summary>
    ''' Mirrors strCompareFolderPath and is assigned from the same element.
    ''' </summary>
    Dim strTargetFolderPath As String
    ''' <summary>
    ''' Tested before each share is collected; once it is True, the share loop stops collecting.
    ''' Nothing in this class part sets it.
    ''' </summary>
    Dim boolGetPermissions As Boolean
    ''' <summary>
    ''' Receives the second table name passed to GetShareFoldersPermissionsForCompareACLs.
    ''' </summary>
    Dim strCompResultTableName As String

#End Region

#Region " Declaration For Unresolved ACL Collector "

    ''' <summary>
    ''' Loop counter held at class level and reused by the scans of both merge routines; after
    ''' either routine returns, it holds the last index that routine reached.
    ''' </summary>
    Dim itemIndex As Integer
#End Region


#End Region

    ''' <summary>
    ''' Merges duplicate default entries in a list view whose columns are account, type, the YES
    ''' value and permission (SubItems 0 to 3). A first pass counts, for each account, the rows that
    ''' match an exact ALLOW_ONLY/YES/permission combination. For each account whose count is
    ''' exactly 2, both rows are removed and one row is appended with the same values plus the scope
    ''' text. A count of 0, 1, or 3 or more leaves that account's rows untouched.
    ''' </summary>
    Private Sub ShowPermissions()
        ' Per-account match counters; only the exact value 2 triggers a merge.
        Dim Administrators As Integer = 0
        Dim System As Integer = 0
        Dim Users As Integer = 0
        Dim Authenticated As Integer = 0

        Try
            ' Row count taken once and decremented with each removal, so later scans stop before
            ' the merged rows appended at the end. Example: with 6 rows and two Administrators
            ' matches, ListViewCount drops to 4 while the list holds 5 rows; the fifth is the new
            ' Administrators row, which the SYSTEM scan never reaches.
            Dim ListViewCount As Integer = objShow_ACL_listView.Items.Count
            For itemIndex = 0 To ListViewCount - 1
                ' VB And does not short-circuit, so all four comparisons run on every row and each
                ' row needs at least four subitems. A shorter row throws and ends the method in
                ' the Catch. Comparisons ignore case, so "builtin\administrators" also matches.
                If String.Equals(objShow_ACL_listView.Items(itemIndex).Text, "BUILTIN\Administrators", StringComparison.InvariantCultureIgnoreCase) And
                       String.Equals(objShow_ACL_listView.Items(itemIndex).SubItems(1).Text, ALLOW_ONLY, StringComparison.InvariantCultureIgnoreCase) And
                        String.Equals(objShow_ACL_listView.Items(itemIndex).SubItems(2).Text, YES, StringComparison.InvariantCultureIgnoreCase) And
                         String.Equals(objShow_ACL_listView.Items(itemIndex).SubItems(3).Text, "Full Control", StringComparison.InvariantCultureIgnoreCase) Then
                    Administrators += 1
                End If
                If String.Equals(objShow_ACL_listView.Items(itemIndex).Text, "NT AUTHORITY\SYSTEM", StringComparison.InvariantCultureIgnoreCase) And
                       String.Equals(objShow_ACL_listView.Items(itemIndex).SubItems(1).Text, ALLOW_ONLY, StringComparison.InvariantCultureIgnoreCase) And
                        String.Equals(objShow_ACL_listView.Items(itemIndex).SubItems(2).Text, YES, StringComparison.InvariantCultureIgnoreCase) And
                         String.Equals(objShow_ACL_listView.Items(itemIndex).SubItems(3).Text, "Full Control", StringComparison.InvariantCultureIgnoreCase) Then
                    System += 1
                End If
                ' Users is counted only with the permission spelled without a space before the
                ' parenthesis. The spelling with a space, used by CompareFolderPermissions, is not
                ' counted here.
                If String.Equals(objShow_ACL_listView.Items(itemIndex).Text, "BUILTIN\Users", StringComparison.InvariantCultureIgnoreCase) And
                         String.Equals(objShow_ACL_listView.Items(itemIndex).SubItems(1).Text, ALLOW_ONLY, StringComparison.InvariantCultureIgnoreCase) And
                          String.Equals(objShow_ACL_listView.Items(itemIndex).SubItems(2).Text, YES, StringComparison.InvariantCultureIgnoreCase) And
                           String.Equals(objShow_ACL_listView.Items(itemIndex).SubItems(3).Text, "Read and Execute(List Folder Contents)", StringComparison.InvariantCultureIgnoreCase) Then
                    Users += 1
                End If
                If String.Equals(objShow_ACL_listView.Items(itemIndex).Text, "NT AUTHORITY\Authenticated Users", StringComparison.InvariantCultureIgnoreCase) And
                        String.Equals(objShow_ACL_listView.Items(itemIndex).SubItems(1).Text, ALLOW_ONLY, StringComparison.InvariantCultureIgnoreCase) And
                         String.Equals(objShow_ACL_listView.Items(itemIndex).SubItems(2).Text, YES, StringComparison.InvariantCultureIgnoreCase) And
                          String.Equals(objShow_ACL_listView.Items(itemIndex).SubItems(3).Text, "Modify", StringComparison.InvariantCultureIgnoreCase) Then
                    Authenticated += 1
                End If
            Next
            ' Each pass of the While loop scans from index 0, removes the first matching row,
            ' decrements the count and jumps to the end of the loop body to rescan, because a
            ' removal shifts later rows down. A pass with no match exits. Example: with matches at
            ' indices 1 and 3, the first pass removes index 1, the second finds the former index 3
            ' at index 2 and removes it, and the third exits.
            If Administrators = 2 Then
                While (True)
                    ' Recomputed on every pass so the scan bound follows the shrinking
                    ' ListViewCount.
                    Dim ListViewCount1 As Integer = ListViewCount - 1
                    For itemIndex = 0 To ListViewCount1
                        If String.Equals(objShow_ACL_listView.Items(itemIndex).Text, "BUILTIN\Administrators", StringComparison.InvariantCultureIgnoreCase) And
                            String.Equals(objShow_ACL_listView.Items(itemIndex).SubItems(1).Text, ALLOW_ONLY, StringComparison.InvariantCultureIgnoreCase) And
                             String.Equals(objShow_ACL_listView.Items(itemIndex).SubItems(2).Text, YES, StringComparison.InvariantCultureIgnoreCase) And
                              String.Equals(objShow_ACL_listView.Items(itemIndex).SubItems(3).Text, "Full Control", StringComparison.InvariantCultureIgnoreCase) Then
                            objShow_ACL_listView.Items(itemIndex).Remove()
                            ListViewCount = ListViewCount - 1
                            ' Jumping past Exit While makes the While loop start a fresh scan
                            ' instead of ending.
                            GoTo lables1
                        End If
                    Next
                    Exit While
lables1:
                End While
                ' The merged row is appended at the end of the list with the same four values plus
                ' the scope text as SubItems(4).
                Dim Administrators_entry As ListViewItem = objShow_ACL_listView.Items.Add("BUILTIN\Administrators")
                Administrators_entry.SubItems.Add(ALLOW_ONLY)
                Administrators_entry.SubItems.Add(YES)
                Administrators_entry.SubItems.Add("Full Control")
                Administrators_entry.SubItems.Add("This folder, subfolders and files")
                Administrators_entry = Nothing
            End If
            ' SYSTEM uses the same remove-and-rescan pattern as Administrators.
            If System = 2 Then
                While (True)
                    Dim ListViewCount2 As Integer = ListViewCount - 1
                    For itemIndex = 0 To ListViewCount2
                        If String.Equals(objShow_ACL_listView.Items(itemIndex).Text, "NT AUTHORITY\SYSTEM", StringComparison.InvariantCultureIgnoreCase) And
                           String.Equals(objShow_ACL_listView.Items(itemIndex).SubItems(1).Text, ALLOW_ONLY, StringComparison.InvariantCultureIgnoreCase) And
                            String.Equals(objShow_ACL_listView.Items(itemIndex).SubItems(2).Text, YES, StringComparison.InvariantCultureIgnoreCase) And
                             String.Equals(objShow_ACL_listView.Items(itemIndex).SubItems(3).Text, "Full Control", StringComparison.InvariantCultureIgnoreCase) Then
                            objShow_ACL_listView.Items(itemIndex).Remove()
                            ListViewCount = ListViewCount - 1
                            GoTo lables2
                        End If
                    Next
                    Exit While
lables2:
                End While
                Dim System_entry As ListViewItem = objShow_ACL_listView.Items.Add("NT AUTHORITY\SYSTEM")
                System_entry.SubItems.Add(ALLOW_ONLY)
                System_entry.SubItems.Add(YES)
                System_entry.SubItems.Add("Full Control")
                System_entry.SubItems.Add("This folder, subfolders and files")
                System_entry = Nothing
            End If
            ' Authenticated Users is handled before Users, so merged rows are appended in the
            ' order Administrators, SYSTEM, Authenticated Users, Users.
            If Authenticated = 2 Then
                While (True)
                    Dim ListViewCount3 As Integer = ListViewCount - 1
                    For itemIndex = 0 To ListViewCount3
                        If String.Equals(objShow_ACL_listView.Items(itemIndex).Text, "NT AUTHORITY\Authenticated Users", StringComparison.InvariantCultureIgnoreCase) And
                        String.Equals(objShow_ACL_listView.Items(itemIndex).SubItems(1).Text, ALLOW_ONLY, StringComparison.InvariantCultureIgnoreCase) And
                         String.Equals(objShow_ACL_listView.Items(itemIndex).SubItems(2).Text, YES, StringComparison.InvariantCultureIgnoreCase) And
                          String.Equals(objShow_ACL_listView.Items(itemIndex).SubItems(3).Text, "Modify", StringComparison.InvariantCultureIgnoreCase) Then
                            objShow_ACL_listView.Items(itemIndex).Remove()
                            ListViewCount = ListViewCount - 1
                            GoTo lables3
                        End If
                    Next
                    Exit While
lables3:
                End While
                Dim Authenticated_entry As ListViewItem = objShow_ACL_listView.Items.Add("NT AUTHORITY\Authenticated Users")
                Authenticated_entry.SubItems.Add(ALLOW_ONLY)
                Authenticated_entry.SubItems.Add(YES)
                Authenticated_entry.SubItems.Add("Modify")
                Authenticated_entry.SubItems.Add("This folder, subfolders and files")
                Authenticated_entry = Nothing
            End If
            ' The Users merge matches and re-adds the permission text without a space, keeping the
            ' merged row consistent with the counting pass above.
            If Users = 2 Then
                While (True)
                    Dim ListViewCount4 As Integer = ListViewCount - 1
                    For itemIndex = 0 To ListViewCount4
                        If String.Equals(objShow_ACL_listView.Items(itemIndex).Text, "BUILTIN\Users", StringComparison.InvariantCultureIgnoreCase) And
                         String.Equals(objShow_ACL_listView.Items(itemIndex).SubItems(1).Text, ALLOW_ONLY, StringComparison.InvariantCultureIgnoreCase) And
                          String.Equals(objShow_ACL_listView.Items(itemIndex).SubItems(2).Text, YES, StringComparison.InvariantCultureIgnoreCase) And
                           String.Equals(objShow_ACL_listView.Items(itemIndex).SubItems(3).Text, "Read and Execute(List Folder Contents)", StringComparison.InvariantCultureIgnoreCase) Then
                            objShow_ACL_listView.Items(itemIndex).Remove()
                            ListViewCount = ListViewCount - 1
                            GoTo lables4
                        End If
                    Next
                    Exit While
lables4:
                End While
                Dim Users_entry As ListViewItem = objShow_ACL_listView.Items.Add("BUILTIN\Users")
                Users_entry.SubItems.Add(ALLOW_ONLY)
                Users_entry.SubItems.Add(YES)
                Users_entry.SubItems.Add("Read and Execute(List Folder Contents)")
                Users_entry.SubItems.Add("This folder, subfolders and files")
                Users_entry = Nothing
            End If
        Catch ex As Exception
            ' Failures are only logged. Rows removed before the error stay removed, and the merged
            ' row for that account is not appended.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "ShowPermissions")
        End Try
    End Sub

    ''' <summary>
    ''' Performs the same merge as ShowPermissions on a list view whose columns are account,
    ''' permission, type and the YES value (SubItems 0 to 3), so each comparison checks the
    ''' permission in SubItems(1). Here the Users permission text has a space before the
    ''' parenthesis. The merged rows keep this column order and put the scope text last.
    ''' </summary>
    Private Sub CompareFolderPermissions()
        Dim Administrators As Integer = 0
        Dim System As Integer = 0
        Dim Users As Integer = 0
        Dim Authenticated As Integer = 0
        Try
            ' As in ShowPermissions, this count is kept in step with removals so later scans skip
            ' the merged rows appended at the end.
            Dim ListViewCount As Integer = objShow_ACL_listView.Items.Count
            For itemIndex = 0 To ListViewCount - 1
                If String.Equals(objShow_ACL_listView.Items(itemIndex).Text, "BUILTIN\Administrators", StringComparison.InvariantCultureIgnoreCase) And
                       String.Equals(objShow_ACL_listView.Items(itemIndex).SubItems(1).Text, "Full Control", StringComparison.InvariantCultureIgnoreCase) And
                        String.Equals(objShow_ACL_listView.Items(itemIndex).SubItems(2).Text, ALLOW_ONLY, StringComparison.InvariantCultureIgnoreCase) And
                         String.Equals(objShow_ACL_listView.Items(itemIndex).SubItems(3).Text, YES, StringComparison.InvariantCultureIgnoreCase) Then
                    Administrators += 1
                End If
                If String.Equals(objShow_ACL_listView.Items(itemIndex).Text, "NT AUTHORITY\SYSTEM", StringComparison.InvariantCultureIgnoreCase) And
                       String.Equals(objShow_ACL_listView.Items(itemIndex).SubItems(1).Text, "Full Control", StringComparison.InvariantCultureIgnoreCase) And
                        String.Equals(objShow_ACL_listView.Items(itemIndex).SubItems(2).Text, ALLOW_ONLY, StringComparison.InvariantCultureIgnoreCase) And
                         String.Equals(objShow_ACL_listView.Items(itemIndex).SubItems(3).Text, YES, StringComparison.InvariantCultureIgnoreCase) Then
                    System += 1
                End If
                If String.Equals(objShow_ACL_listView.Items(itemIndex).Text, "BUILTIN\Users", StringComparison.InvariantCultureIgnoreCase) And
                         String.Equals(objShow_ACL_listView.Items(itemIndex).SubItems(1).Text, "Read and Execute (List Folder Contents)", StringComparison.InvariantCultureIgnoreCase) And
                          String.Equals(objShow_ACL_listView.Items(itemIndex).SubItems(2).Text, ALLOW_ONLY, StringComparison.InvariantCultureIgnoreCase) And
                           String.Equals(objShow_ACL_listView.Items(itemIndex).SubItems(3).Text, YES, StringComparison.InvariantCultureIgnoreCase) Then
                    Users += 1
                End If
                If String.Equals(objShow_ACL_listView.Items(itemIndex).Text, "NT AUTHORITY\Authenticated Users", StringComparison.InvariantCultureIgnoreCase) And
                        String.Equals(objShow_ACL_listView.Items(itemIndex).SubItems(1).Text, "Modify", StringComparison.InvariantCultureIgnoreCase) And
                         String.Equals(objShow_ACL_listView.Items(itemIndex).SubItems(2).Text, ALLOW_ONLY, StringComparison.InvariantCultureIgnoreCase) And
                          String.Equals(objShow_ACL_listView.Items(itemIndex).SubItems(3).Text, YES, StringComparison.InvariantCultureIgnoreCase) Then
                    Authenticated += 1
                End If
            Next

            ' Each account block rescans from index 0 after every removal and stops after a pass
            ' that finds no match. It then appends one merged row.
            If Administrators = 2 Then
                While (True)
                    Dim ListViewCount1 As Integer = ListViewCount - 1
                    For itemIndex = 0 To ListViewCount1
                        If String.Equals(objShow_ACL_listView.Items(itemIndex).Text, "BUILTIN\Administrators", StringComparison.InvariantCultureIgnoreCase) And
                            String.Equals(objShow_ACL_listView.Items(itemIndex).SubItems(1).Text, "Full Control", StringComparison.InvariantCultureIgnoreCase) And
                             String.Equals(objShow_ACL_listView.Items(itemIndex).SubItems(2).Text, ALLOW_ONLY, StringComparison.InvariantCultureIgnoreCase) And
                              String.Equals(objShow_ACL_listView.Items(itemIndex).SubItems(3).Text, YES, StringComparison.InvariantCultureIgnoreCase) Then
                            objShow_ACL_listView.Items(itemIndex).Remove()
                            ListViewCount = ListViewCount - 1
                            GoTo lables1
                        End If
                    Next
                    Exit While
lables1:

                End While
                ' The merged row follows this method's column order: permission, type, YES, then
                ' scope.
                Dim Administrators_entry As ListViewItem = objShow_ACL_listView.Items.Add("BUILTIN\Administrators")
                Administrators_entry.SubItems.Add("Full Control")
                Administrators_entry.SubItems.Add(ALLOW_ONLY)
                Administrators_entry.SubItems.Add(YES)
                Administrators_entry.SubItems.Add("This folder, subfolders and files")

                Administrators_entry = Nothing
            End If
            If System = 2 Then
                While (True)
                    Dim ListViewCount2 As Integer = ListViewCount - 1
                    For itemIndex = 0 To ListViewCount2
                        If String.Equals(objShow_ACL_listView.Items(itemIndex).Text, "NT AUTHORITY\SYSTEM", StringComparison.InvariantCultureIgnoreCase) And
                           String.Equals(objShow_ACL_listView.Items(itemIndex).SubItems(1).Text, "Full Control", StringComparison.InvariantCultureIgnoreCase) And
                            String.Equals(objShow_ACL_listView.Items(itemIndex).SubItems(2).Text, ALLOW_ONLY, StringComparison.InvariantCultureIgnoreCase) And
                             String.Equals(objShow_ACL_listView.Items(itemIndex).SubItems(3).Text, YES, StringComparison.InvariantCultureIgnoreCase) Then
                            objShow_ACL_listView.Items(itemIndex).Remove()
                            ListViewCount = ListViewCount - 1
                            GoTo lables2
                        End If
                    Next
                    Exit While
lables2:

                End While
                Dim System_entry As ListViewItem = objShow_ACL_listView.Items.Add("NT AUTHORITY\SYSTEM")
                System_entry.SubItems.Add("Full Control")
                System_entry.SubItems.Add(ALLOW_ONLY)
                System_entry.SubItems.Add(YES)
                System_entry.SubItems.Add("This folder, subfolders and files")
                System_entry = Nothing
            End If
            If Authenticated = 2 Then
                While (True)
                    Dim ListViewCount3 As Integer = ListViewCount - 1
                    For itemIndex = 0 To ListViewCount3
                        If String.Equals(objShow_ACL_listView.Items(itemIndex).Text, "NT AUTHORITY\Authenticated Users", StringComparison.InvariantCultureIgnoreCase) And
                        String.Equals(objShow_ACL_listView.Items(itemIndex).SubItems(1).Text, "Modify", StringComparison.InvariantCultureIgnoreCase) And
                         String.Equals(objShow_ACL_listView.Items(itemIndex).SubItems(2).Text, ALLOW_ONLY, StringComparison.InvariantCultureIgnoreCase) And
                          String.Equals(objShow_ACL_listView.Items(itemIndex).SubItems(3).Text, YES, StringComparison.InvariantCultureIgnoreCase) Then
                            objShow_ACL_listView.Items(itemIndex).Remove()
                            ListViewCount = ListViewCount - 1
                            GoTo lables3
                        End If
                    Next
                    Exit While
lables3:

                End While
                Dim Authenticated_entry As ListViewItem = objShow_ACL_listView.Items.Add("NT AUTHORITY\Authenticated Users")
                Authenticated_entry.SubItems.Add("Modify")
                Authenticated_entry.SubItems.Add(ALLOW_ONLY)
                Authenticated_entry.SubItems.Add(YES)
                Authenticated_entry.SubItems.Add("This folder, subfolders and files")
                Authenticated_entry = Nothing
            End If
            ' Users is matched and re-added with the spelling that has a space before the
            ' parenthesis, the same spelling the counting pass used.
            If Users = 2 Then
                While (True)
                    Dim ListViewCount4 As Integer = ListViewCount - 1
                    For itemIndex = 0 To ListViewCount4
                        If String.Equals(objShow_ACL_listView.Items(itemIndex).Text, "BUILTIN\Users", StringComparison.InvariantCultureIgnoreCase) And
                         String.Equals(objShow_ACL_listView.Items(itemIndex).SubItems(1).Text, "Read and Execute (List Folder Contents)", StringComparison.InvariantCultureIgnoreCase) And
                          String.Equals(objShow_ACL_listView.Items(itemIndex).SubItems(2).Text, ALLOW_ONLY, StringComparison.InvariantCultureIgnoreCase) And
                           String.Equals(objShow_ACL_listView.Items(itemIndex).SubItems(3).Text, YES, StringComparison.InvariantCultureIgnoreCase) Then
                            objShow_ACL_listView.Items(itemIndex).Remove()
                            ListViewCount = ListViewCount - 1
                            GoTo lables4
                        End If
                    Next
                    Exit While
lables4:

                End While
                Dim Users_entry As ListViewItem = objShow_ACL_listView.Items.Add("BUILTIN\Users")
                Users_entry.SubItems.Add("Read and Execute (List Folder Contents)")
                Users_entry.SubItems.Add(ALLOW_ONLY)
                Users_entry.SubItems.Add(YES)
                Users_entry.SubItems.Add("This folder, subfolders and files")
                Users_entry = Nothing
            End If
        Catch ex As Exception
            ' Logged under the ShowPermissions label. A failure leaves the list view as it was at
            ' that point, possibly without the merged row.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "ShowPermissions")
        End Try

    End Sub

    ''' <summary>
    ''' Collects permissions for a source share and a target share for an ACL comparison. Index 0 of
    ''' varShareFolderList and varShareDomainList is the source and index 1 is the target. Each
    ''' visited share is collected through GetFoldersPermissionsForCompareACLs, using the server
    ''' name taken from its UNC path. The level arguments are Objects indexed at (0) through late
    ''' binding, so each must hold an indexable value when IncludeSubFolder is True.
    ''' </summary>
    Public Sub GetShareFoldersPermissionsForCompareACLs(ByVal varShareFolderList() As Object, ByVal varApplyUptoShareFolderslevel As Object, ByVal varOnlyOnShareFolderslevel As Object, ByVal varAfterShareFolderslevel As Object, ByVal varLeafShareFolderslevel As Object, ByVal varSubFolderlevelList() As Object, ByVal strTableName1 As String, ByVal strTableName2 As String, ByVal varShareDomainList() As Object)
        Dim strServerName As String = String.Empty
        Dim boolDomainGroupDaclCollection As Boolean = False
        Dim boolDomainGroupSaclCollection As Boolean = False
        Dim boolCollectEffectiveDaclPermission As Boolean = False
        Dim boolCollectEffectiveSaclPermission As Boolean = False
        Dim iExecutedRecordCount As Integer = 0
        Dim strDomainName As String = String.Empty
        Dim strDomainName1 As String = String.Empty
        ' Holds the source and target domain names, in that order, for the subfolder walk.
        Dim string_List As List(Of String) = New List(Of String)
        Try
            Cursor.Current = Cursors.Arrow
            ' Class state is set before any collection starts: the database name, MainTable from
            ' strTableName1, and the comparison result table from strTableName2.
            DatabaseName = "NTFSSACR.ark"
            MainTable = strTableName1
            strCompResultTableName = strTableName2
            ' The loop stops one below the upper bound, so the last array element is not visited.
            ' A three-element list visits indices 0 and 1; a two-element list visits only index 0.
            For iLevel As Integer = 0 To varShareFolderList.GetUpperBound(0) - 1
                If iLevel = 0 Then
                    strCompareSharePath = CStr(varShareFolderList(iLevel))
                    strSourceFolderPath = CStr(varShareFolderList(iLevel))
                    ' varShareDomainList is read at the same index as varShareFolderList, so it
                    ' must cover every visited index.
                    strDomainName = CStr(varShareDomainList(iLevel))
                ElseIf iLevel = 1 Then
                    strCompareFolderPath = CStr(varShareFolderList(iLevel))
                    strTargetFolderPath = CStr(varShareFolderList(iLevel))
                    strDomainName1 = CStr(varShareDomainList(iLevel))
                End If
                ' The stop flag is tested after the path fields for this index are assigned. A
                ' True flag therefore still records that path but skips its collection and all
                ' later shares.
                If Not boolGetPermissions Then
                    ' Derives the server from the UNC path of the share being visited, so each
                    ' share is collected against its own server.
                    strServerName = GetServerNameFromUNCPath(CStr(varShareFolderList(iLevel)))
                    GetFoldersPermissionsForCompareACLs(strServerName, CStr(varShareFolderList(iLevel)), CStr(varShareDomainList(iLevel)))
                Else
                    Exit For
                End If
            Next

            ' If index 1 was not visited, strDomainName1 is still empty and strCompareFolderPath
            ' keeps whatever value the field already held.
            If IncludeSubFolder Then
                string_List.Add(strDomainName)
                string_List.Add(strDomainName1)
                ' Only the first element of each level argument and of varSubFolderlevelList is
                ' passed, together with both share paths and the two domain names.
                GetSubFolderListPermissionForCompareACLs(strCompareSharePath, strCompareFolderPath, varApplyUptoShareFolderslevel(0), varOnlyOnShareFolderslevel(0), varAfterShareFolderslevel(0), varLeafShareFolderslevel(0), varSubFolderlevelList(0), string_List)
            End If

        Catch ex As Exception
            ' Logs ex.Message with Err.Number. A failure inside the share loop also skips the
            ' subfolder walk, because both run in the same Try.
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "GetShareFoldersPermissionsForCompareACLs")
        End Try
    End Sub

End Class
