' Walks a tree of domains and machines and, for every node tagged "scanserver", gathers that
' machine's data and loads its accounts into a list view; it also fills a tree view with domains
' according to the configured enumeration mode. TraverseEachServerNodeAndEnumerateUsers handles
' the root's direct children and passes each one to TraverseSubNodeAndEnumerateUsers, which tests
' that node the same way and recurses depth-first through its descendants. For each matching node,
' the shared fields ServerName and ReferenceTreeNode are set to that node and Collect is run with
' the parent's text as the domain. The parent's tag then picks the list-view loader. These fields
' are overwritten on every match, so after a walk they describe the last machine handled.
Imports NTFSSecurityManagementSuiteCommon
Imports Pelvera.NTFSAuditor.Analyser
Imports ComputerBrowser
Imports System.ComponentModel
Imports System.ServiceProcess
Imports System.Windows.Forms.TreeNode

Namespace NTFSSuiteDomainScanner
Partial Public Class frmAccLoadDlg
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Only the root's direct children are tested here; deeper levels come from the recursive call
    ''' at the end of the loop. Any exception raised anywhere in the walk is caught below, including
    ''' inside the recursive calls, which have no handler of their own. After logging, the rest of
    ''' the walk stops.
    ''' </summary>
    Public Sub TraverseEachServerNodeAndEnumerateUsers(ByRef RootNode As TreeNode)
        Try
            Dim Node As TreeNode
            If RootNode.Nodes.Count > 0 Then
                For Each Node In RootNode.Nodes
                    ' Tag is compared as a string, so only nodes whose tag equals "scanserver" are
                    ' enumerated; other nodes are skipped but are still descended into.
                    If Node.Tag = "scanserver" Then
                        If Node.Parent IsNot Nothing Then
                            ' A parent tagged DC_KEY routes to the domain-controller loader, and
                            ' any other parent tag, WK_KEY or not, routes to the workstation
                            ' loader. For example, a server under a DC_KEY node uses
                            ' AddDCAllAccountsListToListView, while the same server under a WK_KEY
                            ' or untagged node uses AddAllWksAccountsListToListView.
                            If Node.Parent.Tag = DC_KEY Then
                                If Node.Parent IsNot Nothing Then
                                    Dim sDomain = Node.Parent.Text
                                    ServerName = Node.Text
                                    ' Collect receives the machine name, the parent node's text as
                                    ' the domain, the stored configuration and the full path of
                                    ' the error log file.
                                    Collect(Node.Text, sDomain, mGlob.RetrieveDataFromConfiguration, mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True))
                                    ReferenceTreeNode = Node
                                    ' Set only on the DC branch of this method; the workstation
                                    ' branches and TraverseSubNodeAndEnumerateUsers leave its
                                    ' current value untouched.
                                    ISScanProfile = True
                                    ' IIf picks the data store argument: the ENUMERATION file path
                                    ' when the back end is MS Access, otherwise the SQL database
                                    ' name. IIf evaluates both arguments before choosing, so
                                    ' GetSQLDBName is called in either case.
                                    AddDCAllAccountsListToListView(Node, Node.Text, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, mGlob.CurrentPath(ENUMERATION, True), ADConnectionManager.GetSQLDBName), True)
                                Else
                                    Dim sDomain As String = String.Empty
                                    If Node.Parent IsNot Nothing Then
                                        sDomain = Node.Parent.Text
                                    End If

                                    Collect(Node.Text, sDomain, mGlob.RetrieveDataFromConfiguration, mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True))
                                    ServerName = Node.Text
                                    ReferenceTreeNode = Node
                                    AddAllWksAccountsListToListView(Node, Node.Text, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, mGlob.CurrentPath(ENUMERATION, True), ADConnectionManager.GetSQLDBName), True)
                                End If
                            ElseIf Node.Parent.Tag = WK_KEY Then
                                Dim sDomain As String = String.Empty
                                If Node.Parent IsNot Nothing Then
                                    sDomain = Node.Parent.Text
                                End If

                                Collect(Node.Text, sDomain, mGlob.RetrieveDataFromConfiguration, mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True))
                                ServerName = Node.Text
                                ReferenceTreeNode = Node
                                AddAllWksAccountsListToListView(Node, Node.Text, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, mGlob.CurrentPath(ENUMERATION, True), ADConnectionManager.GetSQLDBName), True)
                            Else
                                Dim sDomain As String = String.Empty
                                If Node.Parent IsNot Nothing Then
                                    sDomain = Node.Parent.Text
                                End If

                                Collect(Node.Text, sDomain, mGlob.RetrieveDataFromConfiguration, mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True))
                                ServerName = Node.Text
                                ReferenceTreeNode = Node
                                AddAllWksAccountsListToListView(Node, Node.Text, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, mGlob.CurrentPath(ENUMERATION, True), ADConnectionManager.GetSQLDBName), True)
                            End If
                        End If
                    End If
                    ' Runs for every child, matched or not, so scanserver nodes nested at any
                    ' depth below are reached.
                    TraverseSubNodeAndEnumerateUsers(Node)
                Next
            End If
        Catch ex As Exception
            ' Err.Number and Err.Description are filled from the caught exception by the VB
            ' runtime.
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadSharesToTreeView")
        End Try
    End Sub

    ''' <summary>
    ''' Processes one node with the same rules as the root loop, then recurses into each child in
    ''' order, giving a depth-first pre-order walk. No exceptions are caught here, so they propagate
    ''' to the caller.
    ''' </summary>
    Public Sub TraverseSubNodeAndEnumerateUsers(ByRef SubNode As TreeNode)
        If SubNode.Tag = "scanserver" Then
            If SubNode.Parent IsNot Nothing Then
                ' Same routing as in TraverseEachServerNodeAndEnumerateUsers, except that
                ' ISScanProfile is not set on the DC branch.
                If SubNode.Parent.Tag = DC_KEY Then
                    If SubNode.Parent IsNot Nothing Then
                        Dim sDomain = SubNode.Parent.Text
                        ServerName = SubNode.Text
                        Collect(SubNode.Text, sDomain, mGlob.RetrieveDataFromConfiguration, mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True))
                        ReferenceTreeNode = SubNode
                        AddDCAllAccountsListToListView(SubNode, SubNode.Text, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, mGlob.CurrentPath(ENUMERATION, True), ADConnectionManager.GetSQLDBName), True)
                    Else
                        Dim sDomain As String = String.Empty
                        If SubNode.Parent IsNot Nothing Then
                            sDomain = SubNode.Parent.Text
                        End If

                        Collect(SubNode.Text, sDomain, mGlob.RetrieveDataFromConfiguration, mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True))
                        ServerName = SubNode.Text
                        ReferenceTreeNode = SubNode
                        AddAllWksAccountsListToListView(SubNode, SubNode.Text, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, mGlob.CurrentPath(ENUMERATION, True), ADConnectionManager.GetSQLDBName), True)
                    End If
                ElseIf SubNode.Parent.Tag = WK_KEY Then
                    Dim sDomain As String = String.Empty
                    If SubNode.Parent IsNot Nothing Then
                        sDomain = SubNode.Parent.Text
                    End If

                    Collect(SubNode.Text, sDomain, mGlob.RetrieveDataFromConfiguration, mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True))
                    ServerName = SubNode.Text
                    ReferenceTreeNode = SubNode
                    AddAllWksAccountsListToListView(SubNode, SubNode.Text, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, mGlob.CurrentPath(ENUMERATION, True), ADConnectionManager.GetSQLDBName), True)
                Else
                    Dim sDomain As String = String.Empty
                    If SubNode.Parent IsNot Nothing Then
                        sDomain = SubNode.Parent.Text
                    End If

                    Collect(SubNode.Text, sDomain, mGlob.RetrieveDataFromConfiguration, mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True))
                    ServerName = SubNode.Text
                    ReferenceTreeNode = SubNode
                    AddAllWksAccountsListToListView(SubNode, SubNode.Text, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, mGlob.CurrentPath(ENUMERATION, True), ADConnectionManager.GetSQLDBName), True)
                End If
            End If
        End If

        If SubNode.Nodes.Count > 0 Then ' If the parent node has children, find them
            Dim xSubNode As TreeNode
            For Each xSubNode In SubNode.Nodes
                TraverseSubNodeAndEnumerateUsers(xSubNode)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Fills ATTreeView with domains using the enumeration mode held by ADConnectionManager, and
    ''' the flags are passed unchanged to whichever filler is chosen. AB_Forced clears the existing
    ''' nodes first; without it, new nodes are added to what is already there.
    ''' </summary>
    Public Sub FillTreeWithDomainsEXWithSeperator(ByRef ATTreeView As TreeView, ByRef ABOnlyDomains As Boolean, Optional ByRef ABWithRoot As Boolean = True, Optional ByRef AStr_SelPict As String = "computers", Optional ByRef AB_Forced As Boolean = False)
        Dim aT As TreeNode = Nothing
        Cursor.Current = Cursors.WaitCursor
        ATTreeView.Refresh()
        ' Locks redraw of the whole containing form while nodes are added and sets
        ' mGlob.Processing. Both are undone at the end, where LockWindowUpdate(0) releases the
        ' lock.
        Call mGlob.LockWindowUpdate(ATTreeView.FindForm.Handle.ToInt32)
        mGlob.Processing = True
        If AB_Forced Then
            ATTreeView.Nodes.Clear()
        End If
        ' Assigned before either filler runs, so nodes they add can resolve their images from
        ' img16by16.
        ATTreeView.ImageList = img16by16
        If ABWithRoot Then
        End If

        ' Only the two listed modes fill the tree; with any other mode the tree is left as it was,
        ' apart from the optional clear and the image list.
        If ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.NTFS_DOMAIN_ENUMERATION Then
            PopulateDomainTree(ATTreeView, ABOnlyDomains, ABWithRoot, AStr_SelPict, AB_Forced)
        ElseIf ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.ADModeEnumeration Then
            ADConnectionManager.GetADDomainsEXWithSeperator(ATTreeView, ABOnlyDomains, ABWithRoot, AStr_SelPict, AB_Forced)
        End If

        If ABWithRoot Then
            If Not aT Is Nothing Then
                aT.Expand()
                ATTreeView.SelectedNode = aT
            End If
        End If
        mGlob.Processing = False
        Call mGlob.LockWindowUpdate(0)
        Cursor.Current = Cursors.Default
    End Sub
End Class
End Namespace
