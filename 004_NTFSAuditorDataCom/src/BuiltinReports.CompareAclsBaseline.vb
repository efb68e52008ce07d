' Builds a permission comparison for one folder against saved baseline permissions. The method
' reads the folder's access rules and turns each into a row holding the user, allow or deny, the
' inherited flag, the rights text and the apply-to scope. These rows go into the scratch list view
' NFFPDbView, which is shown through ShowPermissions and then copied into Dbdt along with the
' folder path and the shared-folder path. Baseline rows in UUSharedFolderDattable that match on
' those two paths are collected into SharedFolderDattable and passed with Dbdt to
' CompareExportAndSharedFolderDataTables. The class-level tables and list view are reused on every
' call and are emptied in Finally.
Imports System.Data.SqlClient
Imports Pelvera.NTFSSecurityManagementSuite.Common.FileHelper
Imports Pelvera.NTFSSecurityManagementSuite.Common.NativeMethods
Imports Pelvera.NTFSSecurityManagementSuite.Common.TypeDefs
Imports System.Text
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports Pelvera.NTFSSecurityManagementSuite.Common
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Data.Sql
Imports System.Globalization.DateTimeFormatInfo
Imports System.ComponentModel
Imports Pelvera.NTFSAuditor.Common
Imports System.IO

Partial Public Class BuiltinReports

#Region "Variables"
    Private inter As Integer
    ''' <summary>
    ''' Scratch list reused by every call: its items are cleared on entry, and its items and columns
    ''' are cleared in Finally.
    ''' </summary>
    Private NFFPDbView As New ListView
    ''' <summary>
    ''' Columns are added only once, on first use. Finally calls Clear, which removes rows but keeps
    ''' the columns, so later calls skip adding them again.
    ''' </summary>
    Private Dbdt As New DataTable
    Private SharedFolderDattable As New DataTable
    Private UUSharedFolderDattable As New DataTable
    ''' <summary>
    ''' Root share path. The share name is taken from it, and a source path equal to it is left
    ''' unchanged.
    ''' </summary>
    Private baseuncpath As String

    Private Sub GetBaseSharedFolderAceListForCompareACLs(ByRef folder_path As String,
                                                         ByRef sharedfolderuncpath As String, ByRef sourceuncpath As String,
                                             ByRef inheritanceValue As String,
                                             ByRef propagateValue As String,
                                             ByRef ExcludeInheritanceValue As String)
        Dim included_ace_count As Boolean

        Dim lvFolderitem As ListViewItem
        Dim shareniriNFFPAuditInfoListView As ListView
        Dim isSharedAccessDenied As Boolean
        Dim isAccessDeniedForDirectory As Boolean

        Dim uncFolderACes As AuthorizationRuleCollection
        Dim dirSecUNCBind As DirectorySecurity = Nothing
        uncFolderACes = Nothing

        Dim userAndGroupName As String
        Dim uncsharename As String
        Dim ServerName As String
        Dim inheritance As String
        Dim propagate As String
        Dim folder_owner As String
        Dim userInfo As String
        Dim fsRightsValue As String

        ServerName = String.Empty
        userAndGroupName = String.Empty
        inheritance = String.Empty
        userInfo = String.Empty
        folder_owner = String.Empty
        fsRightsValue = String.Empty
        uncsharename = String.Empty
        propagate = String.Empty
        included_ace_count = False

        lvFolderitem = New ListViewItem
        shareniriNFFPAuditInfoListView = New ListView
        isSharedAccessDenied = False
        isAccessDeniedForDirectory = False

        Dim sourcefoldername As String = String.Empty

        Try

            NFFPDbView.Items.Clear()

            ' Column order matters. Rows are added positionally at 161 and matched on columns 0
            ' and 1 at 170.
            If Dbdt.Columns.Count = 0 Then
                Dbdt.Columns.Add("Folder Path", GetType(System.String))
                Dbdt.Columns.Add("Sub-Folders", GetType(System.String))
                Dbdt.Columns.Add("User Name", GetType(System.String))
                Dbdt.Columns.Add("Access Type", GetType(System.String))
                Dbdt.Columns.Add("Inherited", GetType(System.String))
                Dbdt.Columns.Add("Permissions", GetType(System.String))
                Dbdt.Columns.Add("Apply To", GetType(System.String))
            End If


            ServerName = GetServerNameFromUNCPath(sourceuncpath)
            AssignedServerName = ServerName
            dirSecUNCBind = System.IO.Directory.GetAccessControl(sourceuncpath)
            ' The ExcludeInheritance member, not the ExcludeInheritanceValue parameter, decides
            ' the rule set. When it is set, only explicit rules are read; otherwise explicit and
            ' inherited rules are read, each translated to SecurityIdentifier.
            If ExcludeInheritance Then
                uncFolderACes = dirSecUNCBind.GetAccessRules(True, False, GetType(SecurityIdentifier))
            Else
                uncFolderACes = dirSecUNCBind.GetAccessRules(True, True, GetType(SecurityIdentifier))
            End If
            uncsharename = GetShareFolderNameFromUNCPath(baseuncpath)
            uncsharename = System.IO.Path.GetFileName(uncsharename)

            ' The ACL has already been read from the original path. The rewrite affects only the
            ' apply-to text and the stored rows. Because the parameter is ByRef, the caller's
            ' variable also receives the rewritten path.
            If Not String.Equals(baseuncpath, sourceuncpath) Then
                sourcefoldername = GetShareFolderNameFromUNCPath(sourceuncpath)
                sourcefoldername = System.IO.Path.GetDirectoryName(sourcefoldername)
                sourcefoldername = "\\" & sourcefoldername
                sourceuncpath = sourcefoldername
            End If

            For Each rootFolderFar As FileSystemAccessRule In uncFolderACes

                TranslateAccountSid(rootFolderFar.IdentityReference, ServerName, userAndGroupName, "", "")
                ' Reset before each rule so a flag from the previous rule cannot select the wrong
                ' rights text below.
                included_ace_count = False

                fsRightsValue = InterpretAccessMaskBasicRights(rootFolderFar.FileSystemRights, included_ace_count, folder_owner)

                propagate = GetApplyTo(rootFolderFar.InheritanceFlags, rootFolderFar.PropagationFlags, sourceuncpath)

                If rootFolderFar.IsInherited Then
                    inheritance = YES
                Else
                    inheritance = NO
                End If

                ' AccessControlType.Allow is 0, so any other value is reported as deny.
                If rootFolderFar.AccessControlType = 0 Then
                    userInfo = ALLOW_ONLY
                Else
                    userInfo = DENY_ONLY
                End If


                Dim mybuildInp As New StringBuilder
                Dim Dir_str As String = String.Empty

                ' When the flag stays False, the rights text is fsRightsValue as returned.
                ' Otherwise it is built from folder_owner split on "#", with empty pieces dropped
                ' and the rest joined by spaces. For example, "Read#Write#" gives "Read Write"
                ' after the Trim.
                If Not included_ace_count Then
                    If Not String.IsNullOrEmpty(Dir_str) Then
                        Dir_str &= fsRightsValue
                    Else
                        Dir_str &= fsRightsValue
                    End If
                Else
                    Dim Dir_val() As String = Split(folder_owner, "#")
                    For Each valueInString As String In Dir_val
                        If Not String.IsNullOrEmpty(valueInString) Then
                            If Not String.IsNullOrEmpty(Dir_str) Then
                                Dir_str &= valueInString & " "
                            Else
                                Dir_str &= valueInString & " "
                            End If
                        End If
                    Next
                End If

                Dim finalfolderrights As String = Dir_str.Trim()

                With NFFPDbView.Items.Add(userAndGroupName)
                    .SubItems.Add(userInfo)
                    .SubItems.Add(inheritance)
                    .SubItems.Add(finalfolderrights)
                    .SubItems.Add(propagate)
                End With

            Next

            ' The list is assigned to objShow_ACL_listView before ShowPermissions runs, while it
            ' still holds this call's rows.
            objShow_ACL_listView = NFFPDbView : ShowPermissions()

            Dim itemsCount1 As Integer = NFFPDbView.Items.Count
            ' Subitem indexes 1 to 4 follow the order they were added at 149 to 152: access type,
            ' inherited, permissions, apply to.
            For inter = 0 To itemsCount1 - 1
                Dbdt.Rows.Add(sourceuncpath, sharedfolderuncpath, NFFPDbView.Items(inter).Text,
                              NFFPDbView.Items(inter).SubItems(1).Text, NFFPDbView.Items(inter).SubItems(2).Text,
                              NFFPDbView.Items(inter).SubItems(3).Text, NFFPDbView.Items(inter).SubItems(4).Text)
            Next

            ' A baseline row is kept when its folder path and shared-folder path equal those of a
            ' current row, ignoring case. The result table is cloned from the baseline, so it has
            ' the baseline's schema.
            If Dbdt.Rows.Count > 0 And UUSharedFolderDattable.Rows.Count > 0 Then
                SharedFolderDattable = UUSharedFolderDattable.Clone
                For Each r As DataRow In Dbdt.Rows
                    For Each rw As DataRow In UUSharedFolderDattable.Rows
                        If String.Equals(r.Item(0).ToString(), rw.Item(0).ToString(), StringComparison.InvariantCultureIgnoreCase) And
                       String.Equals(r.Item(1).ToString(), rw.Item(1).ToString(), StringComparison.InvariantCultureIgnoreCase) Then
                            SharedFolderDattable.Rows.Add(rw.Item(0), rw.Item(1), rw.Item(2), rw.Item(3), rw.Item(4), rw.Item(5), rw.Item(6))
                        End If
                    Next
                Next
            End If
            ' The nested loop adds a matching baseline row once per current row with the same
            ' paths. For example, 3 current rows and 2 matching baseline rows add 6 rows; the
            ' distinct ToTable reduces them to the 2 distinct ones.
            SharedFolderDattable = SharedFolderDattable.DefaultView.ToTable(True)
            If SharedFolderDattable.Rows.Count = 0 Then

            Else
                If Dbdt.Rows.Count > 0 And SharedFolderDattable.Rows.Count > 0 Then
                    CompareExportAndSharedFolderDataTables(Dbdt, SharedFolderDattable)
                End If
            End If

        Catch ex As Exception
            ' Errors are logged and not rethrown, so the caller sees a normal return. Finally
            ' still empties the shared state.
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "GetBaseSharedFolderAceListForCompareACLs")
        Finally

            ' ListView.Clear removes columns as well as items, unlike Items.Clear at the start of
            ' the method.
            NFFPDbView.Clear()
            SharedFolderDattable.Rows.Clear()
            dirSecUNCBind = Nothing
            uncFolderACes = Nothing
            userAndGroupName = Nothing
            ServerName = Nothing
            folder_owner = Nothing
            fsRightsValue = Nothing
            Dbdt.Clear()
        End Try
    End Sub
#End Region

End Class
