' Fills WinForms tree views with scan-profile accounts and with the computers of a domain for
' enterprise reports, and keeps the check images of those trees in step. The two fill routines
' follow one pattern: show the wait cursor, stop window redraw with LockWindowUpdate, raise the
' module-level Processing flag, build the nodes, then undo all three. Computer nodes come from
' tblADServers rows held in either an Access file or a SQL database, chosen by
' ADConnectionManager.BackEndDatabase. FillTreeWithComputersForEnterPrise decides whether to load
' credentials or purge those rows before AddNodesForEnterprise reads them. The check helpers work
' on the ImageKey values "checked1" and "unchecked1" and on each node's Checked flag.
Imports System.IO.IsolatedStorage
Imports Microsoft.VisualBasic.Compatibility
Imports NTFSSecurityManagementSuiteCommon


Namespace NtfsSecurityReports
Partial Module ReportHelpers


    ''' <summary>
    ''' Builds the scan-profile branch: a fixed node keyed SCANPROFILE_USER_ROOT, one child per
    ''' saved profile name, and one grandchild per saved account. These nodes are built only when
    ''' ABWithRoot is False; with ABWithRoot True the profiles are still read but only the
    ''' enterprise root is added. Every Add is guarded by ContainsKey, so running again without
    ''' AB_Forced adds only missing nodes. For example, profile "PC1" with accounts "A" and "B"
    ''' yields Root &gt; PC1 &gt; A, B once, however often this runs.
    ''' </summary>
    Public Sub FillTreeWithScanProfileUsers(ByRef ATTreeView As TreeView, ByRef ABOnlyDomains As Boolean, _
                             Optional ByRef ABWithRoot As Boolean = True, _
                             Optional ByRef AStr_SelPict As String = "computers", Optional ByRef AB_Forced As Boolean = False)

        Dim lNodeRoot As New TreeNode()
        Dim lNodeDomain As New TreeNode()

        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        ATTreeView.Refresh()

        ' Stops painting of the whole owning form. The matching LockWindowUpdate(0) is at the end
        ' of this method.
        LockWindowUpdate(ATTreeView.FindForm.Handle.ToInt32)

        Dim lCols As New List(Of String)
        ' Processing is shared module state that stays True while nodes are added. It is cleared
        ' before redraw is unlocked.
        Processing = True
        ' AB_Forced drops every existing node, including nodes from other fills, so the rebuild
        ' starts from an empty tree.
        If AB_Forced Then
            ATTreeView.Nodes.Clear()
        End If
        If ABWithRoot Then
            If AddRootTreeNode(ATTreeView, GObj_DataHandler.GStr_Resource, lNodeRoot, "net") Then
                ' Only the computer chooser form renames the root to "Enterprise". Other forms
                ' keep the text that AddRootTreeNode set.
                If ATTreeView.FindForm.Name = "frmChooseComputers" Then lNodeRoot.Text = "Enterprise"
                lNodeRoot.ForeColor = System.Drawing.SystemColors.Highlight
                lNodeRoot.NodeFont = New System.Drawing.Font(Control.DefaultFont, System.Drawing.FontStyle.Bold)
                lNodeRoot.Text = lNodeRoot.Text & String.Empty
            End If
        End If

        DomainProfileName = String.Empty

        Dim lDicDataDomains As Dictionary(Of String, List(Of String))
        Dim lStrComputerName As String
        Dim lStrUserName As String
        Dim lNodeCurDomain As TreeNode
        If GetSavedAccountProfiles(lCols) Then
            If lCols.Count > 0 Then
                For Each lStrComputerName In lCols
                    ' A fresh dictionary for each profile keeps the accounts of one profile out of
                    ' the next. Only its keys are used, as account names.
                    lDicDataDomains = New Dictionary(Of String, List(Of String))
                    GetSavedUserAccounts(lStrComputerName, lDicDataDomains)
                    If Not ABWithRoot Then
                        If Not (ATTreeView.Nodes.ContainsKey(SCANPROFILE_USER_ROOT)) Then
                            ATTreeView.Nodes.Add(SCANPROFILE_USER_ROOT, "Scan Profile (Users/Groups)")
                        End If
                        If Not (ATTreeView.Nodes(SCANPROFILE_USER_ROOT).Nodes.ContainsKey(lStrComputerName)) Then
                            lNodeCurDomain = ATTreeView.Nodes(SCANPROFILE_USER_ROOT).Nodes.Add(lStrComputerName, lStrComputerName, AStr_SelPict, AStr_SelPict)
                        End If
                        Dim lNodeTmp As TreeNode
                        For Each lStrUserName In lDicDataDomains.Keys
                            ' The lookup by key relies on the profile node ensured just above.
                            ' Each name serves as both the key and the text.
                            If Not (ATTreeView.Nodes(SCANPROFILE_USER_ROOT).Nodes(lStrComputerName).Nodes.ContainsKey(lStrUserName)) Then
                                lNodeTmp = New TreeNode()
                                lNodeTmp = ATTreeView.Nodes(SCANPROFILE_USER_ROOT).Nodes(lStrComputerName).Nodes.Add(lStrUserName, lStrUserName)
                                ' New account nodes start with the unchecked image and Tag
                                ' SEPERATOR. SetParentNodeChkImage therefore never treats them as
                                ' server nodes.
                                lNodeTmp.Tag = SEPERATOR
                                lNodeTmp.ImageKey = "unchecked1"
                            End If
                        Next
                    End If
                Next
            End If
        End If

        If ABWithRoot Then
            ' lNodeRoot is created at its declaration, so the root is expanded and selected
            ' whenever ABWithRoot is True.
            If Not (lNodeRoot Is Nothing) Then
                lNodeRoot.Expand()
                ATTreeView.SelectedNode = lNodeRoot
            End If
        End If

        Processing = False
        LockWindowUpdate(0)
        System.Windows.Forms.Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Walks from ANode's parent up to the tree's top. At each ancestor whose Tag is "server" or
    ''' "scanserver", it sets "checked1" when every direct child shows "checked1" and "unchecked1"
    ''' otherwise. Other ancestors keep their image, but the walk passes through them. Example: a
    ''' server with three children, two of them checked1, becomes unchecked1; once the third is
    ''' checked it becomes checked1. A top-level node returns at once.
    ''' </summary>
    Public Sub SetParentNodeChkImage(ByRef ANode As TreeNode)
        Dim lNodeTmp As TreeNode

        If ANode.Parent Is Nothing Then
            Exit Sub
        End If

        If ANode.ImageKey = "checked1" And Not (ANode.ImageKey = "checked1") Then
            Exit Sub
        End If

        lNodeTmp = ANode.Parent
        Do Until lNodeTmp Is Nothing

            ' Both counts cover only direct children, so the images of grandchildren do not affect
            ' the result.
            If lNodeTmp.GetNodeCount(False) = GetChildchkImgCount(lNodeTmp) Then
                If lNodeTmp.Tag = "server" Or lNodeTmp.Tag = "scanserver" Then
                    lNodeTmp.ImageKey = "checked1"
                End If
            Else
                If lNodeTmp.Tag = "server" Or lNodeTmp.Tag = "scanserver" Then
                    lNodeTmp.ImageKey = "unchecked1"
                End If
            End If
            lNodeTmp = lNodeTmp.Parent
        Loop
    End Sub

    ''' <summary>
    ''' Counts the direct children whose ImageKey is "checked1". The first child is read before the
    ''' loop tests for Nothing, so ANode must have at least one child. SetParentNodeChkImage meets
    ''' this because it only passes parents.
    ''' </summary>
    Public Function GetChildchkImgCount(ByRef ANode As TreeNode) As Short
        Dim lNode As TreeNode
        Dim iCount As Short

        lNode = ANode.FirstNode
        Do
            If lNode.ImageKey = "checked1" Then
                iCount = CType(iCount + 1, Short)
            End If
            lNode = lNode.NextNode
        Loop Until lNode Is Nothing
        GetChildchkImgCount = iCount
    End Function

    ''' <summary>
    ''' Pushes blnCheck down at most three levels below ANode and returns how many values it
    ''' changed. A direct child with children has its ImageKey switched when it showed checked1 or
    ''' was not Checked, and all its children and grandchildren get Checked set. A childless direct
    ''' child only gets Checked set. Example: with blnCheck True, one child showing unchecked1 and
    ''' not Checked holds two grandchildren, one of them checked. The image change counts 1 and the
    ''' unchecked grandchild counts 1, so the total is 2.
    ''' </summary>
    Public Function SetChildNodeschkImage(ByRef ANode As TreeNode, ByRef blnCheck As Boolean) As Short
        Dim lNode1, lNode2, lNode3 As TreeNode
        Dim iCount As Short

        lNode1 = ANode.FirstNode
        Do Until lNode1 Is Nothing
            ' GetNodeCount returns an Integer, and any nonzero count converts to True. This
            ' branches on whether the child has children of its own.
            If lNode1.GetNodeCount(False) Then

                If lNode1.ImageKey = "checked1" Or Not lNode1.Checked Then
                    ' The value is compared before it is assigned, so only real changes add to the
                    ' count.
                    If lNode1.ImageKey <> IIf(blnCheck, "checked1", "unchecked1") Then iCount = CType(iCount + 1, Short)
                    lNode1.ImageKey = CStr(IIf(blnCheck, "checked1", "unchecked1"))
                End If

                lNode2 = lNode1.FirstNode
                Do Until lNode2 Is Nothing
                    If lNode2.Checked Or Not lNode2.Checked Then

                        If lNode2.Checked <> IIf(blnCheck, True, False) Then iCount = CType(iCount + 1, Short)
                        lNode2.Checked = CBool(IIf(blnCheck, True, False))

                    End If

                    If lNode2.GetNodeCount(False) > 0 Then
                        lNode3 = lNode2.FirstNode
                        Do Until lNode3 Is Nothing

                            If lNode3.Checked Or Not lNode3.Checked Then

                                If lNode3.Checked <> IIf(blnCheck, True, False) Then iCount = CType(iCount + 1, Short)
                                lNode3.Checked = CBool(IIf(blnCheck, True, False))

                            End If


                            lNode3 = lNode3.NextNode
                        Loop
                    End If
                    lNode2 = lNode2.NextNode
                Loop
            Else
                If lNode1.Checked Or Not lNode1.Checked Then

                    If lNode1.Checked <> IIf(blnCheck, True, False) Then iCount = CType(iCount + 1, Short)
                    lNode1.Checked = CBool(IIf(blnCheck, True, False))

                End If
            End If
            lNode1 = lNode1.NextNode
        Loop
        SetChildNodeschkImage = iCount
    End Function

    ''' <summary>
    ''' Fills the tree with the computers of one domain, choosing the source by
    ''' ADConnectionManager.EnumerationMode. NTFS domain enumeration is handed to
    ''' GetComputersInDomainForEnterPrise. AD mode either enumerates with the binding credentials or
    ''' purges the domain's cached server rows, and then lists the rows through
    ''' AddNodesForEnterprise. Any other mode only lists the cached rows. The owning form is
    ''' re-enabled at the end.
    ''' </summary>
    Public Sub FillTreeWithComputersForEnterPrise(ByRef ATTreeView As TreeView, ByRef ANodeDomain As TreeNode, _
                             Optional ByRef ABWithSelectedPicture As Boolean = True, _
                             Optional ByRef AStr_SelPict As String = "greencomputer", Optional ByRef AStr_DomainName As String = "", Optional ByRef ABWithRoot As Boolean = True)
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        ' Image keys such as greencomputer, domainerror and computererror resolve against the main
        ' form's 16x16 image list, so that list must hold them.
        ATTreeView.ImageList = My.Forms.MainForm.img16by16
        ATTreeView.Refresh()

        LockWindowUpdate(ATTreeView.FindForm.Handle.ToInt32)

        Processing = True
        If ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.NTFS_DOMAIN_ENUMERATION Then
            GetComputersInDomainForEnterPrise(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
        ElseIf ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.ADModeEnumeration Then
            Dim lstrDomainName, lStrSQLTablesName As String
            lstrDomainName = String.Empty
            ' This uses the same rule as AddNodesForEnterprise: the domain node's text wins when a
            ' root is used, and the name argument applies otherwise. Purge and query therefore
            ' address the same rows.
            If ABWithRoot And (Not (ANodeDomain Is Nothing)) Then
                lstrDomainName = ANodeDomain.Text
            Else
                lstrDomainName = AStr_DomainName
            End If
            lStrSQLTablesName = String.Empty
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                lStrSQLTablesName = "MainDB"
            End If
            Dim lBlnIsLocalBinding As Boolean = False
            ' When binding options exist, the enumeration user name and password are cleared and
            ' then passed ByRef to GetBindingCredentials for this domain. This happens before
            ' ShowStatusEnumeration uses them.
            If ADConnectionManager.GetBindingOptions(lstrDomainName, lBlnIsLocalBinding, Nothing, True) Then
                Dim lBlnCredLocalBinding As Boolean

                ADConnectionManager.ServerEnumUserName = String.Empty
                ADConnectionManager.ServerEnumPassword = String.Empty
                lBlnCredLocalBinding = False

                ADConnectionManager.GetBindingCredentials(lstrDomainName, ADConnectionManager.ServerEnumUserName, ADConnectionManager.ServerEnumPassword, lBlnCredLocalBinding)
                ADConnectionManager.IsLocalBinding = lBlnCredLocalBinding
                ADConnectionManager.ShowStatusEnumeration("enumerate", ADConnectionManager.ServerEnumUserName, ADConnectionManager.ServerEnumPassword, ADConnectionManager.IsLocalBinding, ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
                AddNodesForEnterprise(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
            Else
                ' Without binding options, the cached server rows for this domain are deleted. The
                ' following AddNodesForEnterprise then finds no rows and marks the domain node
                ' with the error images.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    DeleteTableRows("tblADServers", mGlob.CurrentPath("NTFSSAMain.lst", True), "[" & "Domain Name" & "]=" & Quotes(lstrDomainName))
                Else
                    ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName() & lStrSQLTablesName & "tblADServers]", ADConnectionManager.GetSQLDBName, "[" & "Domain Name" & "]=" & Quotes(lstrDomainName))
                End If
                AddNodesForEnterprise(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
                ' FirstNode is read here, so a set ANodeDomain must keep at least one child.
                If Not (ANodeDomain Is Nothing) AndAlso ANodeDomain.ImageKey = "domainerror" Then
                    ANodeDomain.FirstNode.Text = "No Servers/Workstations found"
                    ANodeDomain.ImageKey = "domainerror"
                    ANodeDomain.FirstNode.ImageKey = "computererror"
                    ANodeDomain.FirstNode.SelectedImageKey = "computererror"
                End If
            End If
        Else

            AddNodesForEnterprise(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
            If Not (ANodeDomain Is Nothing) AndAlso ANodeDomain.ImageKey = "domainerror" Then
                ANodeDomain.FirstNode.Text = "No Servers/Workstations found"
                ANodeDomain.ImageKey = "domainerror"
                ANodeDomain.FirstNode.ImageKey = "computererror"
                ANodeDomain.FirstNode.SelectedImageKey = "computererror"
            End If
        End If
        ' The owning form is enabled on every branch.
        ATTreeView.FindForm.Enabled = True
        Processing = False
        LockWindowUpdate(0)
        System.Windows.Forms.Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Reads the tblADServers rows whose Domain Name equals the chosen domain and turns each Host
    ''' Name into a node. With a domain node and ABWithRoot, hosts become children of that node once
    ''' its first child is removed. Otherwise the whole tree is cleared and hosts are added at the
    ''' top level. An empty result gives a "No Servers/Workstations found" error node. Errors are
    ''' caught and only close what was opened, so the caller gets no sign of failure.
    ''' </summary>
    Public Sub AddNodesForEnterprise(ByRef ATree As TreeView, ByRef ANodeDomain As TreeNode, _
                                        ByRef ABWithSelectedPicture As Boolean, ByRef AStr_SelPict As String, _
                                        Optional ByRef AStr_DomainName As String = "", Optional ByRef ABWithRoot As Boolean = True)
        Dim lBlnFound As Boolean
        Dim lVar As New Object
        Dim lCnDB As Object = Nothing
        Dim lRsDB As Object = Nothing
        Dim lBlnRSOpen As Boolean
        Dim lstrDomainName As String
        Dim lnCntADServers As Short

        lstrDomainName = String.Empty
        lBlnFound = False
        lBlnRSOpen = False

        Try

            If ABWithRoot And (Not (ANodeDomain Is Nothing)) Then
                lstrDomainName = ANodeDomain.Text
            Else
                lstrDomainName = AStr_DomainName
            End If

            ' Access uses late-bound ADODB COM objects on the local list file. SQL goes through
            ' the helper connection for the configured database.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                lCnDB = CreateObject("ADODB.Connection")
                lRsDB = CreateObject("ADODB.Recordset")
                lBlnFound = OpenConnection(lCnDB, mGlob.CurrentPath("NTFSSAMain.lst", True))
            Else
                lBlnFound = OpenDBConnectionEx(lCnDB, ADConnectionManager.GetSQLDBName)
            End If

            If lBlnFound Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then   'AccessDB
                    ' Single quotes are doubled so the name stays one SQL literal: O'Neil becomes
                    ' 'O''Neil'.
                    lBlnRSOpen = OpenRecordSet(lRsDB, "Select * from tblADServers where [Domain Name]" & "=" & "'" & Replace(lstrDomainName, "'", "''") & "'", lCnDB, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly)
                Else
                    lBlnRSOpen = mGlob.OpenRecordsetEx(lCnDB, lRsDB, "Select * from [" & ADConnectionManager.GetSQLTablesName() & "MainDB" & "tblADServers" & "]" & " where [Domain Name]" & "=" & "'" & Replace(lstrDomainName, "'", "''") & "'")
                End If

                Dim lNodeRootDomain As TreeNode
                Dim lstrNdName As String
                If lBlnRSOpen Then
                    lnCntADServers = 0
                    If ABWithRoot And (Not (ANodeDomain Is Nothing)) Then
                        If lRsDB.EOF Then
                            ' FirstNode is read here, so the domain node must already hold its
                            ' placeholder child.
                            ANodeDomain.FirstNode.Text = "No Servers/Workstations found"
                            ANodeDomain.ImageKey = "domainerror"
                            ANodeDomain.FirstNode.ImageKey = "computererror"
                            ANodeDomain.FirstNode.SelectedImageKey = "computererror"
                        Else
                            ' Removing Nodes(0) assumes the first child is the placeholder that
                            ' the hosts replace.
                            ANodeDomain.Nodes(0).Remove()
                            While Not lRsDB.EOF
                                ' The key joins "D", the domain text and the host. For example,
                                ' domain CORP and host SRV1 give key "DCORP\SRV1" with text
                                ' "SRV1", so the same host name in two domains gets distinct keys.
                                lstrNdName = "D" & ANodeDomain.Text & "\" & lRsDB("Host Name").Value
                                lNodeRootDomain = ANodeDomain.Nodes.Add(lstrNdName, lRsDB("Host Name").Value, AStr_SelPict, AStr_SelPict)
                                If ABWithSelectedPicture Then lNodeRootDomain.SelectedImageKey = "greencomputersel"
                                lRsDB.MoveNext()

                            End While
                        End If
                    Else
                        ' Without a domain node the tree is cleared, so this path replaces
                        ' anything other fills added.
                        ATree.Nodes.Clear()
                        If lRsDB.EOF Then
                            ' The error node has an empty key and the domainerror image.
                            ATree.Nodes.Add("", "No Servers/Workstations found", "domainerror")
                        Else
                            While Not lRsDB.EOF
                                lstrNdName = "D" & lstrDomainName & "\" & lRsDB("Host Name").Value

                                lNodeRootDomain = ATree.Nodes.Add(lstrNdName, lRsDB("Host Name").Value, AStr_SelPict, AStr_SelPict)
                                If ABWithSelectedPicture Then lNodeRootDomain.SelectedImageKey = "greencomputersel"
                                lRsDB.MoveNext()

                            End While
                        End If
                    End If


                End If

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseRecordset(lRsDB, True)
                Else
                    CloseRecordsetEx(lRsDB)
                End If
            End If

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseConnection(lCnDB)
            Else
                CloseDBConnectionEx(lCnDB)
            End If
            Exit Sub
        Catch ex As Exception
            ' The flags record what was opened, so only those objects are closed before the
            ' references are dropped.
            If lBlnRSOpen Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseRecordset(lRsDB, True)
                Else
                    CloseRecordsetEx(lRsDB)
                End If
            End If
            If lBlnFound Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(lCnDB)
                Else
                    CloseDBConnectionEx(lCnDB)
                End If
            End If
            If Not (lCnDB Is Nothing) Then
                lCnDB = Nothing
            End If
            If Not (lRsDB Is Nothing) Then
                lRsDB = Nothing
            End If
            Exit Sub
        Finally
        End Try
    End Sub


End Module
End Namespace
