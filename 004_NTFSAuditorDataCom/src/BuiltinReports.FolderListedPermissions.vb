' Records one folder's permissions for a share audit. It reads the folder's security descriptor,
' resolves the accounts it grants access to, works out the share and folder names, and writes
' audit rows. Which rows are written depends on AllowOnlyNonsecurityAudit, on whether the call
' comes from a parent scan, and on the class-level ACEType, Folderpath and m_ACLdata state. Errors
' are caught and logged, so an exception never reaches the caller.
Imports System.IO
Imports System.Security.AccessControl

Partial Public Class BuiltinReports

    ''' <summary>
    ''' Account list passed to GetSelectedAccountsFromDB together with ACEType, the share path and
    ''' MainTable.
    ''' </summary>
    Dim GetNestedUsers As String

    ''' <summary>
    ''' Only its entry count is read here. A non-empty dictionary sends same-as-parent folders
    ''' through the ACEType and m_ACLdata checks, and an empty one writes their rows directly.
    ''' </summary>
    Private Folderpath As Dictionary(Of String, List(Of String))

    ''' <summary>
    ''' Gates the same-as-parent rows. It is tested before GetSelectedAccountsFromDB and again after
    ''' it.
    ''' </summary>
    Private m_ACLdata As Boolean
    ''' <summary>
    ''' fromparent matters only when AllowOnlyNonsecurityAudit returns True. With False the folder
    ''' gets SAME_AS_PARENT rows, and with True nothing is written.
    ''' </summary>
    Private Sub GetFolderListedPermissions(ByVal strSharePath As String, ByVal DirectoryPath As String, ByVal fromparent As Boolean)
        '"2. Function to get the Folder Listed Permissions"


        Dim ac As DirectorySecurity = Nothing
        Dim rules As AuthorizationRuleCollection = Nothing
        Dim FolderPathSqlname As String = String.Empty
        Dim AccessTypedata As String = String.Empty
        Dim PermissionValue As String = String.Empty

        Dim FolderNameddata, FolderPathdata As String
        Dim inheritedfromdata As String
        Dim FolderType As String
        Dim NestedUsers As String

        FolderNameddata = String.Empty
        FolderPathdata = String.Empty
        inheritedfromdata = String.Empty
        FolderType = String.Empty
        NestedUsers = String.Empty

        Dim fs As FileSecurity = Nothing


        Try

            ac = Directory.GetAccessControl(DirectoryPath)
            'Objectname that is nothing but the System account, administrators group for a given folder
            If ExcludeInheritance Then
                ' The flags always include explicit rules, and include inherited ones unless
                ' ExcludeInheritance is set, with accounts identified by SID.
                rules = ac.GetAccessRules(True, False, GetType(System.Security.Principal.SecurityIdentifier))
            Else
                rules = ac.GetAccessRules(True, True, GetType(System.Security.Principal.SecurityIdentifier))
            End If

            ' Accounts are resolved from the whole security descriptor, and NestedUsers is later
            ' stored with every audit item.
            GetUsersAndGroups_UsingDictionaryFromAuthRules(ac, strSharePath, NestedUsers)


#Region "write to console"
            ' The share's own name is the last segment of the converted share path.
            FolderNameddata = GetShareFolderNameFromUNCPath(strSharePath)
            FolderNameddata = System.IO.Path.GetFileName(FolderNameddata)

            ' For the share root, the share's own name is used. For a subfolder whose converted
            ' path ends in a\b, GetFileName gives b and GetDirectoryName gives the part ending in
            ' a, which then gets a leading pair of backslashes.
            If String.Equals(strSharePath, DirectoryPath) Then
                FolderPathdata = strSharePath
                FolderPathSqlname = GetShareFolderNameFromUNCPath(DirectoryPath)
                FolderPathSqlname = System.IO.Path.GetFileName(FolderPathSqlname)
            Else
                FolderPathdata = GetShareFolderNameFromUNCPath(DirectoryPath)
                FolderPathdata = System.IO.Path.GetDirectoryName(FolderPathdata)
                FolderPathdata = "\\" + FolderPathdata

                FolderPathSqlname = GetShareFolderNameFromUNCPath(DirectoryPath)
                FolderPathSqlname = System.IO.Path.GetFileName(FolderPathSqlname)

            End If

            ' In non-interactive runs each path is written to the validator stream and the status
            ' file before any database write.
            If IsInteractive = "N" Then

                ValidatorInfo.OpenStream.WriteLine(DirectoryPath)
                WriteToStatusFile(ValidatorInfo, DirectoryPath)
            End If


            'Skip the folders already scanned for empty folder option
            If Not AllowOnlyNonsecurityAudit(DirectoryPath) Then

                ' The permission rows are updated only when the audit item insert reports success.
                If InsertAuditItem(MainTable, strSharePath, FolderNameddata, FolderPathSqlname, DirectoryPath, NestedUsers, "", "") Then
                    SqlUpdateFolderListedPermissions(FolderNameddata, FolderPathSqlname, DirectoryPath, strSharePath, NestedUsers)

                End If

            ElseIf fromparent = False Then

                ' The folder is recorded with SAME_AS_PARENT as both inheritance source and access
                ' type, YES as the permission value, and empty account columns.
                inheritedfromdata = SAME_AS_PARENT
                AccessTypedata = SAME_AS_PARENT

                PermissionValue = YES

                If Folderpath.Count > 0 Then


                    ' With ACEType "ACL", the m_ACLdata checks are skipped and the rows are always
                    ' written at partacl.
                    If ACEType = "ACL" Then
                        GoTo partacl
                    End If

                    If m_ACLdata Then
                        InsertAuditItem(MainTable, strSharePath, FolderNameddata, FolderPathSqlname, DirectoryPath, NestedUsers, "", AccessTypedata)
                        InsertAuditEntry(AccessTypedata, FolderNameddata, FolderPathSqlname, DirectoryPath, strSharePath, inheritedfromdata, "", "", PermissionValue, "Folder")
                    Else

                        ' When the flag is off, the selected accounts are loaded and the flag is
                        ' read again, so rows are written only if it is True after this call.
                        GetSelectedAccountsFromDB(ACEType, strSharePath, MainTable, GetNestedUsers)

                        If m_ACLdata Then
                            InsertAuditItem(MainTable, strSharePath, FolderNameddata, FolderPathSqlname, DirectoryPath, NestedUsers, "", AccessTypedata)
                            InsertAuditEntry(AccessTypedata, FolderNameddata, FolderPathSqlname, DirectoryPath, strSharePath, inheritedfromdata, "", "", PermissionValue, "Folder")

                        End If
                    End If
                    ' Leaving here keeps the rows from being inserted a second time at partacl.
                    Exit Sub
                End If
' Reached by the ACL jump, or when Folderpath is empty.
partacl:
                InsertAuditItem(MainTable, strSharePath, FolderNameddata, FolderPathSqlname, DirectoryPath, NestedUsers, "", AccessTypedata)
                InsertAuditEntry(AccessTypedata, FolderNameddata, FolderPathSqlname, DirectoryPath, strSharePath, inheritedfromdata, "", "", PermissionValue, "Folder")


            End If
            Exit Sub
#End Region


        Catch ex As Exception
            ' An access-denied error is logged with fixed text. Other errors are logged with their own
            ' description.
            If TypeOf ex Is UnauthorizedAccessException Then
                WriteToLog(Err.Number, "Access is denied", "Built-in Reports", "GetFolderListedPermissions")
            Else
                WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetFolderListedPermissions")
            End If
            Exit Sub
        Finally


            ' Runs on every exit path, including the early Exit Sub statements and the catch.
            ac = Nothing
            rules = Nothing
            FolderPathdata = Nothing
            FolderPathSqlname = Nothing
            AccessTypedata = Nothing
            PermissionValue = Nothing
            inheritedfromdata = Nothing
            FolderType = Nothing
        End Try

    End Sub

End Class
