' Fills the replace-permissions wizard's PermissionsGrid with shares and collects checked users
' and permission names from tree views. Shares come from tblShares, matched against a
' parenthesised list of quoted "\\host" names, built either from host names the caller passes in
' or from a task's rows in the Power Search database. ADConnectionManager.BackEndDatabase picks
' the Access or SQL Server branch at every step, and SQL Server table names get a prefix. Each
' share row goes to AddSharedFolderToGridAndCollection until its ByRef flag says stop, and then
' the first grid row is selected. The tree walkers use ImageKey "checked1" and the Tag text to
' decide which nodes feed AddCollectedUserToGrid or the three permission lists.
#Region "References"

Imports System.Collections.ObjectModel
Imports System.Data.Common
Imports System.IO
Imports Pelvera.Windows.Management
Imports System.ComponentModel
Imports NTFSSecurityManagementSuiteCommon
Imports NtfsSecurityReports

#End Region


Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmReplacePermissionsWizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Loads shares for an explicit list of hosts. It builds an IN list from hostNames, queries the
    ''' shares table on whichever backend is active, and hands each row to
    ''' AddSharedFolderToGridAndCollection. The listView and shareCollection parameters are not read
    ''' here.
    ''' </summary>
    Private Sub LoadSharesForHosts(ByRef listView As ListView, ByRef dbName As String, ByRef shareCollection As Collection, ByVal hostNames As List(Of String), ByVal tablePrefix As String)
        ' With On Error Resume Next, a failing statement is skipped and the next one runs, so a
        ' failed open or read does not stop the method from reaching the final row selection.
        On Error Resume Next
        Dim result2 As Boolean
        Dim obj1 As Object = Nothing
        Dim obj2 As Object = Nothing
        Dim str1 As String
        Dim str2 As String = ""

        result2 = False
        If hostNames IsNot Nothing Then
            If hostNames.Count > 0 Then
                Dim SelComputers As String
                For Each SelComputers In hostNames
                    str1 = SelComputers
                    ' InStr returns 0 when there is no backslash, which If treats as False.
                    ' Otherwise Mid keeps the text after the first backslash: "CORP\FS01" gives 5,
                    ' and Mid from 6 gives "FS01".
                    If InStr(str1, "\") Then
                        str1 = Mid(str1, InStr(str1, "\") + 1)
                    End If
                    ' Every entry ends with a comma, for example Quotes("\\FS01") & "," &
                    ' Quotes("\\FS02") & ",". The trailing comma is removed below.
                    str2 = str2 & mGlob.Quotes("\\" & str1) & ","
                Next
            End If
        End If
        ' Len is non-zero, and so True, only when at least one host was added. With no hosts, no
        ' query runs.
        If Len(str2) Then
            ' Drops the last comma and wraps the list in parentheses so it can follow "in" in the
            ' WHERE clause.
            str2 = "(" & Strings.Left(str2, Len(str2) - 1) & ")"

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                obj1 = CreateObject("ADODB.Connection")
                If ReportHelpers.OpenConnection(obj1, dbName) = True Then
                    obj2 = CreateObject("ADODB.Recordset")
                    ' The Access branch uses the unprefixed tblShares and a forward-only,
                    ' read-only recordset, so rows are read once in order.
                    If ReportHelpers.OpenRecordSet(obj2, "Select * from [tblShares] where [ServerName] in " & str2, obj1, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockReadOnly) = True Then
                        While Not obj2.EOF
                            ' Rows are added to the form-level _pathCollection, not to the
                            ' shareCollection parameter. result2 is passed ByRef so the callee can
                            ' end the loop.
                            Call AddSharedFolderToGridAndCollection(Me.PermissionsGrid, obj2("Share Path").Value, _pathCollection, obj2("DomainName").value, result2)
                            ' Once the callee sets result2, no more rows are read, but the
                            ' recordset and connection are still closed below.
                            If result2 = True Then
                                Exit While
                            End If
                            obj2.MoveNext()
                        End While
                        Call ReportHelpers.CloseRecordset(obj2, True)
                    End If
                    Call ReportHelpers.CloseConnection(obj1)
                End If
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                If ReportHelpers.OpenDBConnectionEx(obj1, dbName) = True Then
                    ' On SQL Server the table name is tablePrefix & "tblShares". OpenRecordsetEx
                    ' both opens and assigns obj2.
                    If NTFSSecurityManagementSuiteCommon.mGlob.OpenRecordsetEx(obj1, obj2, "Select * from [" & tablePrefix & "tblShares] where [ServerName] in " & str2) = True Then
                        While Not obj2.EOF
                            Call AddSharedFolderToGridAndCollection(Me.PermissionsGrid, obj2("Share Path").Value, _pathCollection, obj2("DomainName").value, result2)
                            If result2 = True Then
                                Exit While
                            End If
                            obj2.MoveNext()
                        End While
                        Call ReportHelpers.CloseRecordsetEx(obj2)
                    End If
                    Call ReportHelpers.CloseDBConnectionEx(obj1)
                End If
            End If
        End If

        ' Selects the first grid row whenever the grid has rows, even when this call added none.
        If PermissionsGrid.Rows.Count > 0 Then
            PermissionsGrid.Rows(0).Selected = True
        End If

    End Sub

    ''' <summary>
    ''' Returns the hosts recorded for taskName in the Power Search database, in the same
    ''' "(quoted,quoted)" form that the share queries expect. It returns an empty string when no
    ''' rows match or when opening fails.
    ''' </summary>
    Private Function BuildHostList(ByRef taskName As String) As String

        Dim result As String = String.Empty
        Dim oConnection As Object
        Dim oRecordset As Object
        Dim DBOpen1 As Boolean
        Dim DBOpen2 As Boolean
        Dim hostName As String
        Dim TableResName As String
        oConnection = Nothing
        oRecordset = Nothing
        DBOpen1 = False
        DBOpen2 = False
        TableResName = String.Empty
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                oConnection = CreateObject("ADODB.Connection")
                ' Access opens the Power Search database by its file name. SQL Server instead uses
                ' SingleSQLDbName and a table-name prefix from GetTableResName.
                DBOpen1 = ReportHelpers.OpenConnection(oConnection, StartupModule.GObj_DataHandler.DbName("Power Search"))
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                DBOpen1 = ReportHelpers.OpenDBConnectionEx(oConnection, StartupModule.GObj_DataHandler.SingleSQLDbName("Power Search"))
                TableResName = StartupModule.GObj_DataHandler.GetTableResName("Power Search")
            End If

            If DBOpen1 = True Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    oRecordset = CreateObject("ADODB.Recordset")
                    DBOpen2 = ReportHelpers.OpenRecordSet(oRecordset, "Select * from [tblHostsListForObjectEnum] where [TaskName] = " & mGlob.Quotes(taskName), oConnection, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockReadOnly)
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    ' The SQL Server branch puts TableResName in front of
                    ' tblHostsListForObjectEnum. The task name is wrapped by mGlob.Quotes before
                    ' it is joined into the SQL text.
                    DBOpen2 = mGlob.OpenRecordsetEx(oConnection, oRecordset, "Select * from [" & TableResName & "tblHostsListForObjectEnum] where [TaskName] = " & mGlob.Quotes(taskName))
                End If

                If DBOpen2 = True Then
                    While Not oRecordset.EOF
                        hostName = oRecordset("Host Name").Value
                        ' As with the passed-in host names, only the text after the first
                        ' backslash is kept, so stored "DOMAIN\HOST" entries come out as plain
                        ' host names.
                        If InStr(hostName, "\") Then
                            hostName = Mid(hostName, InStr(hostName, "\") + 1)
                        End If
                        result = result & mGlob.Quotes("\\" & hostName) & ","
                        oRecordset.MoveNext()
                    End While
                    ' The recordset is closed with the helper that matches the backend it was
                    ' opened with. The same applies to the connection below.
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        Call ReportHelpers.CloseRecordset(oRecordset, True)
                    Else
                        Call ReportHelpers.CloseRecordsetEx(oRecordset)
                    End If
                End If

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    Call ReportHelpers.CloseConnection(oConnection)
                Else
                    Call ReportHelpers.CloseDBConnectionEx(oConnection)
                End If

            End If
            ' The parentheses are added only when some host was read, so callers can test for an
            ' empty result.
            If Len(result) Then
                result = "(" & Strings.Left(result, Len(result) - 1) & ")"
            End If

        Catch ex As Exception
            ' An exception is logged using Err.Number and Err.Description, and whatever was built
            ' so far is still returned.
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmReplacePermissionWizard", "PrepareSelectedServersListForShareEnum")
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Works like LoadSharesForHosts, but the host list comes from BuildHostList for the task.
    ''' Matching share rows go into the shareCollection parameter.
    ''' </summary>
    Private Sub LoadSharesForTask(ByRef listView As ListView, ByRef taskName As String, ByRef dbName As String, ByRef shareCollection As Collection, ByVal tablePrefix As String)
        On Error Resume Next

        Dim DBOpen1 As Boolean
        Dim DBOpen2 As Boolean
        Dim obj1 As Object = Nothing
        Dim obj2 As Object = Nothing
        DBOpen1 = False
        DBOpen2 = False
        Dim result2 As Boolean = False

        Dim str2 As String
        ' BuildHostList opens and closes its own connection to the Power Search database before
        ' dbName is opened here.
        str2 = BuildHostList(taskName)
        ' An empty host list skips all database work, so an IN clause with nothing in it is never
        ' sent.
        If Not mGlob.ISEmpty(str2) Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                obj1 = CreateObject("ADODB.Connection")
                DBOpen1 = ReportHelpers.OpenConnection(obj1, dbName)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                DBOpen1 = ReportHelpers.OpenDBConnectionEx(obj1, dbName)
            End If
            If DBOpen1 = True Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    obj2 = CreateObject("ADODB.Recordset")
                    DBOpen2 = ReportHelpers.OpenRecordSet(obj2, "Select * from [tblShares] where [ServerName] in " & str2, obj1, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockReadOnly)
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    DBOpen2 = mGlob.OpenRecordsetEx(obj1, obj2, "Select * from [" & tablePrefix & "tblShares] where [ServerName] in " & str2)
                End If
                If DBOpen2 = True Then
                    While Not obj2.EOF
                        ' result2 lets AddSharedFolderToGridAndCollection stop the loop early. The
                        ' close calls after the loop still run.
                        Call AddSharedFolderToGridAndCollection(Me.PermissionsGrid, obj2("Share Path").Value, shareCollection, obj2("DomainName").value, result2)
                        If result2 = True Then
                            Exit While
                        End If
                        obj2.MoveNext()
                    End While
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        Call ReportHelpers.CloseRecordset(obj2, True)
                    Else
                        Call ReportHelpers.CloseRecordsetEx(obj2)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    Call ReportHelpers.CloseConnection(obj1)
                Else
                    Call ReportHelpers.CloseDBConnectionEx(obj1)
                End If
            End If
        End If

        ' With On Error Resume Next in effect, this selection is reached even after a database
        ' failure.
        If PermissionsGrid.Rows.Count > 0 Then
            PermissionsGrid.Rows(0).Selected = True
        End If

    End Sub

    ''' <summary>
    ''' Walks the top-level nodes of the share tree. It adds a user row for each checked node whose
    ''' Tag starts with the marker "*$^&amp;@", then passes every node to SearchSharesSubNodesUsers
    ''' for its subtree. Unlike CollectSelectedUsers, it does not exclude "server" or "scanserver"
    ''' tags.
    ''' </summary>
    Public Sub CollectSelectedUsers23(ByRef trvShareFolder As System.Windows.Forms.TreeView, ByVal blnIsCanelled As Boolean, ByVal blnCollect As Boolean)
        'Purpose: This method is used to add selected users for apply
        Dim CheckedState As Boolean
        Dim j As Integer
        Dim servername As String
        Dim sharepath As String = String.Empty
        servername = String.Empty
        Dim selected1 As String
        CheckedState = False
        j = 0
        Try
            For Each Node As Windows.Forms.TreeNode In trvShareFolder.Nodes
                If Not Node Is Nothing And Node.ImageKey = "checked1" Then
                    servername = Node.Tag
                End If
                If Node.ImageKey = "checked1" Then
                    sharepath = Node.Tag
                    ' Replace removes every copy of the marker and Trim drops the spaces around
                    ' it, so a Tag of "*$^&@ abc" becomes "abc".
                    selected1 = sharepath.Replace("*$^&@", "").Trim
                    ' A user is added only when the walk is not cancelled and the Tag starts with
                    ' the marker. Top-level rows get an empty fourth argument because these nodes
                    ' have no grandparent.
                    If Not blnIsCanelled AndAlso Not String.IsNullOrEmpty(sharepath) AndAlso sharepath.StartsWith("*$^&@") Then
                        Call AddCollectedUserToGrid(PermissionsGrid, Node.Text, selected1, "")
                    End If
                End If
                ' Recursion happens for every top-level node, checked or not, so checked nodes
                ' deeper in the tree are still found.
                SearchSharesSubNodesUsers(Node, blnIsCanelled, blnCollect)
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmReplacePermissionWizard", "CollectSelectedUsers")
        End Try
    End Sub

    ''' <summary>
    ''' Same walk as CollectSelectedUsers23, except that checked top-level nodes tagged "server" or
    ''' "scanserver" are never treated as user entries. Their children are still searched.
    ''' </summary>
    Public Sub CollectSelectedUsers(ByRef trvShareFolder As System.Windows.Forms.TreeView, ByVal blnIsCanelled As Boolean, ByVal blnCollect As Boolean)
        'Purpose: This method is used to add selected users for apply
        Dim CheckedState As Boolean
        Dim j As Integer
        Dim servername As String
        Dim sharepath As String = String.Empty
        servername = String.Empty
        Dim selected1 As String
        CheckedState = False
        j = 0
        Try
            For Each Node As Windows.Forms.TreeNode In trvShareFolder.Nodes
                ' The Tag is compared as a string with both literal values. Only a checked node
                ' whose Tag is neither of them sets servername.
                If Not Node Is Nothing And Node.ImageKey = "checked1" And Not (Node.Tag = CType("server", String) Or Node.Tag = CType("scanserver", String)) Then
                    servername = Node.Tag
                End If
                If Node.ImageKey = "checked1" And Not (Node.Tag = CType("server", String) Or Node.Tag = CType("scanserver", String)) Then
                    sharepath = Node.Tag
                    selected1 = sharepath.Replace("*$^&@", "").Trim
                    If Not blnIsCanelled AndAlso Not String.IsNullOrEmpty(sharepath) AndAlso sharepath.StartsWith("*$^&@") Then
                        Call AddCollectedUserToGrid(PermissionsGrid, Node.Text, selected1, "")
                    End If
                End If
                ' blnCollect is not used at this level. It is only passed on to the subtree
                ' search.
                SearchSharesSubNodesUsers(Node, blnIsCanelled, blnCollect)
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmReplacePermissionWizard", "CollectSelectedUsers")
        End Try
    End Sub

    ''' <summary>
    ''' Sorts a checked permission node into a list by the first characters of its Tag, ignoring
    ''' case: "b" goes to BasicPermissions, "a" to AdvancedPermissions and "F1" to
    ''' CommonPermissions. Tags starting with anything else are ignored.
    ''' </summary>
    Public Sub AddSelecetedPermisisonstoList(ByVal CurrentNode As TreeNode)
        Dim objNodeType As String = String.Empty
        Dim SelctedText As String = String.Empty
        Try
            objNodeType = CurrentNode.Tag
            ' Nodes whose Tag starts with "Root" are grouping nodes and are never added. This
            ' check comes first, before the single-letter prefixes.
            If objNodeType.StartsWith("Root", StringComparison.InvariantCultureIgnoreCase) Then Exit Sub
            SelctedText = CurrentNode.Text
            ' The prefixes do not overlap, so at most one list gets the node's Text. A Nothing Tag
            ' throws, and the Catch logs it.
            If objNodeType.StartsWith("b", StringComparison.InvariantCultureIgnoreCase) Then
                ' The Contains checks keep each permission name once per list, even when the same
                ' node is reported more than once.
                If Not BasicPermissions.Contains(SelctedText) Then
                    BasicPermissions.Add(SelctedText)
                End If
            ElseIf objNodeType.StartsWith("a", StringComparison.InvariantCultureIgnoreCase) Then
                If Not AdvancedPermissions.Contains(SelctedText) Then
                    AdvancedPermissions.Add(SelctedText)
                End If
            ElseIf objNodeType.StartsWith("F1", StringComparison.InvariantCultureIgnoreCase) Then
                If Not CommonPermissions.Contains(SelctedText) Then
                    CommonPermissions.Add(SelctedText)
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmReplacePermissionWizard", "AddSelecetedPermisisonstoList")
        End Try
    End Sub
    ''' <summary>
    ''' Recursively collects the checked nodes of a permission tree into the three permission lists
    ''' via AddSelecetedPermisisonstoList.
    ''' </summary>
    Public Sub SearchSubNodes(ByRef PresentNode As TreeNode)
        'Search child node’s under main node 
        Try
            If PresentNode.Checked Then
                AddSelecetedPermisisonstoList(PresentNode)
            End If
            If PresentNode.Nodes.Count > 0 Then
                ' Each checked child is offered once here and once more when the recursive call
                ' handles it as PresentNode. The Contains checks keep the lists free of
                ' duplicates.
                For Each Child As TreeNode In PresentNode.Nodes
                    If Child.Checked Then
                        AddSelecetedPermisisonstoList(Child)
                    End If
                    SearchSubNodes(Child)
                Next
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmReplacePermissionWizard", "SearchSubNodes")
        End Try
    End Sub

    ''' <summary>
    ''' Adds a user row for PresentNode and for each of its checked children whose Tag carries the
    ''' marker, then recurses through SearchSharesSubNodesUsers. The fourth grid argument is the
    ''' text of the node two levels up.
    ''' </summary>
    Public Sub SearchSharesSubNodesUsers23(ByRef PresentNode As TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)
        'Purpose: This method is used to get the all folders in Share level.
        'Search child node’s under main node 
        Dim CheckedState As Boolean
        Dim j As Integer
        Dim servername As String
        Dim folderpath As String
        ' Starting from String.Empty means an unchecked node leaves selected1 empty. Replace then
        ' works on an empty string, and IsNullOrEmpty blocks the add.
        Dim selected1 As String = String.Empty
        servername = String.Empty
        CheckedState = False
        j = 0
        Try
            If Not PresentNode Is Nothing And PresentNode.ImageKey = "checked1" Then
                servername = PresentNode.Tag
            End If
            If PresentNode.ImageKey = "checked1" Then
                selected1 = PresentNode.Tag
            End If
            folderpath = selected1.Replace("*$^&@", "").Trim
            If Not blnIsCancelled AndAlso Not String.IsNullOrEmpty(selected1) AndAlso selected1.StartsWith("*$^&@") Then
                ' Parent.Parent needs PresentNode to be at least two levels deep. For a shallower
                ' node the exception goes to the Catch, and the rest of that subtree is skipped.
                Call AddCollectedUserToGrid(PermissionsGrid, PresentNode.Text, folderpath, PresentNode.Parent.Parent.Text)
            End If
            If PresentNode.Nodes.Count > 0 Then
                For Each Child As TreeNode In PresentNode.Nodes

                    If Not Child Is Nothing Then
                        ' servername is reset and reassigned for every child, but nothing later
                        ' reads it.
                        servername = String.Empty
                        servername = Child.Tag

                        selected1 = String.Empty
                        If Child.ImageKey = "checked1" Then
                            selected1 = Child.Tag
                            folderpath = selected1.Replace("*$^&@", "").Trim
                            If Not blnIsCancelled AndAlso Not String.IsNullOrEmpty(selected1) AndAlso selected1.StartsWith("*$^&@") Then
                                Call AddCollectedUserToGrid(PermissionsGrid, Child.Text, folderpath, Child.Parent.Parent.Text)
                            End If
                        End If
                    End If

                    ' The recursive call receives each child whether or not it is checked, so the
                    ' whole subtree is searched.
                    SearchSharesSubNodesUsers(Child, blnIsCancelled, blnCollect)

                Next
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmReplacePermissionWizard", "SearchSharesSubNodes")
        End Try
    End Sub

End Class
End Namespace
