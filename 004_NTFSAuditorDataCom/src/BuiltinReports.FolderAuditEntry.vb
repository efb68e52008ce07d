' Reads a folder's audit rules and owner, works out share and folder names from its UNC path, and
' writes audit rows into MainTable. If the folder's auditing differs from its parent, an item row
' is inserted and ListFileAuditEntries adds the detailed entries. Otherwise a single "same as
' parent" item and entry are written. The method relies on strShareUNCPath holding the share's UNC
' root before the call. Errors are logged rather than raised, so one unreadable folder does not
' stop the caller.
Imports System.Data.SqlClient
Imports System.XML
Imports System.Security.Principal
Imports System.Threading
Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports System.IO
Imports FileSystemInfoEx
Imports System.DirectoryServices.AccountManagement
Imports System.Security.AccessControl
Imports Pelvera.NTFSAuditor.Collector.EnumTypes

Partial Public Class BuiltinReports

#Region "Common properties"

#End Region

#Region "Common event and methods to do main processing"
    Private Sub ProcessFolderAuditEntry(ByVal sourceName As String, ByVal objectPath As String, ByVal skipInheritedEntry As Boolean)

        Dim dirSecurity As System.Security.AccessControl.DirectorySecurity = Nothing
        Dim auditRules As AuthorizationRuleCollection = Nothing
        Dim fileSec As FileSecurity
        Dim parentPath As String = String.Empty
        Dim shareName As String = String.Empty
        Dim extraText As String = String.Empty
        Dim objectName As String = String.Empty
        Dim ownerName As String = String.Empty
        Dim inheritedFlag As String = String.Empty
        Dim permissionText As String = String.Empty
        Dim accessText As String = String.Empty
        fileSec = Nothing

        Try
            ' Both the Audit and Owner sections are requested; reading audit rules needs the
            ' security privilege on the target, and a denial lands in the access-denied branch of
            ' the catch block.
            dirSecurity = Directory.GetAccessControl(objectPath, AccessControlSections.Audit Or AccessControlSections.Owner)
            ' Takes both explicit and inherited rules, with identities returned as SIDs rather
            ' than account names.
            auditRules = dirSecurity.GetAuditRules(True, True, GetType(System.Security.Principal.SecurityIdentifier))

            ' ownerName is filled through the call from the owner section requested above.
            Call GetFolderOwner(dirSecurity, sourceName, ownerName)

            shareName = GetShareFolderNameFromUNCPath(strShareUNCPath)
            ' Only the last path segment is kept as the share name.
            shareName = Path.GetFileName(shareName)

            ' When objectPath is strShareUNCPath itself, the parent is strShareUNCPath rather than one level up.
            If (String.Equals(strShareUNCPath, objectPath)) Then
                parentPath = strShareUNCPath
                objectName = GetShareFolderNameFromUNCPath(objectPath)
                objectName = Path.GetFileName(objectName)
            Else
                parentPath = GetShareFolderNameFromUNCPath(objectPath)
                ' GetDirectoryName drops the final segment, so a helper result of srv\share\a
                ' becomes srv\share before the "\\" prefix is added back.
                parentPath = Path.GetDirectoryName(parentPath)
                parentPath = "\\" + parentPath
                objectName = GetShareFolderNameFromUNCPath(objectPath)
                objectName = Path.GetFileName(objectName)
            End If

            ' This test chooses between a full listing of the folder's rules and a single
            ' placeholder row.
            If (Not IsAuditSameAsParent(objectPath)) Then
                ' ListFileAuditEntries runs only when InsertAuditItem returns True.
                If (InsertAuditItem(MainTable, sourceName, shareName, objectName, objectPath, ownerName, "", "")) Then
                    Call ListFileAuditEntries(shareName, objectName, objectPath, sourceName, ownerName)
                End If
            Else
                ' When IsAuditSameAsParent is true, rows get "Same as parent" text and flag "Yes" unless
                ' skipInheritedEntry is set, in which case nothing is recorded. The InsertAuditItem result is
                ' not checked here.
                If (Not (skipInheritedEntry)) Then
                    permissionText = SAME_AS_PARENT
                    accessText = SAME_AS_PARENT
                    inheritedFlag = YES
                    ' Unlike the item row inserted above, this one carries the placeholder text in
                    ' its last field.
                    Call InsertAuditItem(MainTable, sourceName, shareName, objectName, objectPath, ownerName, "", accessText)
                    Call InsertAuditEntry(accessText, shareName, objectName, objectPath, sourceName, permissionText, "", "", inheritedFlag, TYPE_FOLDER)
                End If
            End If

        Catch ex As Exception
            ' An access-denied error gets a fixed message, and any other error keeps its own description.
            If TypeOf ex Is UnauthorizedAccessException Then
                ' Err.Number is set from the caught exception by the Visual Basic runtime.
                Call WriteToLog(Err.Number, "Access is denied", "Built-in Reports", "GetFolderListedAuditPermissions")
            Else
                Call WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetFolderListedAuditPermissions")
            End If
        Finally
            ' Runs on every path, including after a logged error.
            dirSecurity = Nothing
            auditRules = Nothing
            parentPath = Nothing
            objectName = Nothing
            permissionText = Nothing
            extraText = Nothing
            inheritedFlag = Nothing
            accessText = Nothing
        End Try
    End Sub
#End Region

End Class
