' Turns shares picked in the enterprise browser dialog into rows of the wizard's folder grid and
' entries of _pendingFolders, then starts share enumeration for the report's hosts when it is
' needed. ShowEnterpriseSelection configures _searchInfo, shows the browser and passes the
' selected tree to CollectSelectedShares, which walks the top-level nodes and hands each one to
' the recursive SearchSharesSubNodes. Both add checked share nodes to the grid through
' AddFolderToListview, which resolves each share's domain and, under the evaluation setting, stops
' adding at five shares. The report number then chooses ProcessSpecicUserShareInput or
' ProcessServerShareInput; each gathers host paths, asks HasMissingStatus whether enumeration data
' is missing, and calls RunShareEnumeration if so.
Imports System.Activities
Imports System.Activities.Statements
Imports System.Reflection
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.DirectoryServices

Imports NTFSSecurityManagementSuiteCommon.mGlob
Imports NTFSSecurityManagementSuiteCommon.mVariables
Imports NTFSSecurityManagementSuiteCommon.XmlConfigHandler
Imports NTFSSecurityManagementSuiteCommon.clsVariables
Imports System.Security.AccessControl
Imports System.IO
Imports NTFSSecurityManagementSuiteCommon

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmApplyCAP
    Inherits System.Windows.Forms.Form
    '*******************************************************************
    ';_permissionManagerInfo
    'Declaration of object for PermissionmanagerInfo class
    '*******************************************************************
    '*******************************************************************
    ';_pendingFolders
    'Declaration of object for Share info collection
    '*******************************************************************
    '*******************************************************************
    ';_searchInfo
    'Declaration for Variable
    '(object for SearchInfo class)
    '*******************************************************************
    '*******************************************************************
    ';ShowEnterpriseSelection
    'to select shares from the enterprise browser
    'calls CollectSelectedShares
    'calls ProcessSpecicUserShareInput
    'calls ProcessServerShareInput
    '*******************************************************************
    Private Sub ShowEnterpriseSelection(ByVal sender As Object, ByVal e As System.EventArgs) Handles BrowseButton.Click
        'Start of On Error
        On Error Resume Next
        'Declare DialogResult
        Dim lResult As DialogResult = Nothing
        ' Despite its name, this flag becomes the blnCollect argument of CollectSelectedShares, so
        ' selected shares are recorded in _pendingFolders only when that collection starts out
        ' empty.
        Dim blnIsDomainNameEmpty As Boolean
        'flag to stop recollecting of enterprise in DM HostSelectionDescriptionType=4
        NtfsSecurityReports.ReportHelpers.IsInputAlreadyGiven = True


        ' Re-arms the evaluation-limit message, so AddFolderToListview can show it once more
        ' during this browse.
        _evalLimitShown = False
        _searchInfo.IsPermissionsReport = True
        _searchInfo.ReportID = _permissionManagerInfo.ReportKey
        _searchInfo.EnableApplyToOption = False
        _searchInfo.OperationMode = True
        _searchInfo.ReportName = _permissionManagerInfo.ReportKey
        ' The four report keys tested below enumerate object type 1; every other key uses type 2.
        _searchInfo.HostSelectionDescriptionType = 2
        If _permissionManagerInfo.ReportKey = "Report213" Or _permissionManagerInfo.ReportKey = "Report222" Or _permissionManagerInfo.ReportKey = "Report211" Or _permissionManagerInfo.ReportKey = "Report213" Or _permissionManagerInfo.ReportKey = "Report214" Then
            _searchInfo.EnumObjectType = 1
        Else
            _searchInfo.EnumObjectType = 2
        End If
        ' The dialog reads its configuration from _searchInfo, so every setting above must be
        ' assigned before ShowDialog is called.
        My.Forms.frmEnterpriseWithShares.gobjReportInfo = _searchInfo
        lResult = My.Forms.frmEnterpriseWithShares.ShowDialog()
        ' On Cancel the default form instance is released and nothing is collected, so the grid
        ' and _pendingFolders stay as they were.
        If lResult = Windows.Forms.DialogResult.Cancel Then
            My.Forms.frmEnterpriseWithShares = Nothing
            Exit Sub
        End If
        blnIsDomainNameEmpty = False

        ' Example: a first browse finds _pendingFolders empty and collects into it; a second
        ' browse finds entries there and only adds grid rows.
        If _pendingFolders.Count = 0 Then
            blnIsDomainNameEmpty = True
        Else
            blnIsDomainNameEmpty = False
        End If

        ' Tab 0 holds the enterprise tree and any other tab holds the report tree. Passing False
        ' for the cancelled flag lets checked shares reach the grid.
        CollectSelectedShares(IIf(My.Forms.frmEnterpriseWithShares.MainTabs.SelectedIndex = 0, My.Forms.frmEnterpriseWithShares.tvwEnterprise, My.Forms.frmEnterpriseWithShares.ReportTreeView), False, blnIsDomainNameEmpty)
        ' The default instance is dropped only after its tree has been read, so the next browse
        ' builds a new dialog.
        My.Forms.frmEnterpriseWithShares = Nothing
        '*******************************************************************
        ' Purpose : Call the function to add the collected shares to the treeview
        ' This step is necessary as the treeview of browse has a lazy Node loading and was not gettng collected into
        ' The shares into collection properlty
        '*******************************************************************

        If Not (IsInputFromProgram) Then
            ' Reports 222 to 225 take the user-share path; every other report goes to
            ' ProcessServerShareInput, which does nothing unless the number is below 220.
            If _permissionManagerInfo.ReportKey = "Report222" Or _permissionManagerInfo.ReportKey = "Report223" Or _permissionManagerInfo.ReportKey = "Report224" Or _permissionManagerInfo.ReportKey = "Report225" Then
                ProcessSpecicUserShareInput()
            Else
                ProcessServerShareInput()
            End If
        End If

        ' Remove is enabled only while the grid has at least one row besides the new-entry row.
        RemoveButton.Enabled = FolderGrid.Rows.Count > 1
    End Sub
    '*******************************************************************
    ';ProcesSpecicUserShareInput
    'to Process Spacific User Share Input
    'calls LoadHostNames	
    'calls HasMissingStatus	
    '*******************************************************************
    Public Sub ProcessSpecicUserShareInput()
        ' Creates the collection if needed, because SearchSharesSubNodes adds to it without always
        ' checking for Nothing first.
        If _pendingFolders Is Nothing Then
            _pendingFolders = New Collection
        End If
        Dim lstrReportID As Short
        ' The string is converted to Short implicitly, so REPORT_ID must be "Report" followed by
        ' digits that fit a Short. For example, "Report222" becomes 222, which passes the "> 220"
        ' test below; 220 itself passes neither this test nor the "< 220" test in
        ' ProcessServerShareInput.
        lstrReportID = Replace(NtfsSecurityReports.ReportHelpers.REPORT_ID, "Report", "")
        'Chk If Report Is Shares Based Or Not
        If lstrReportID > 220 Then

            Dim lstPath As New List(Of String)
            ' The report name used to look up host paths depends on whether a saved search is
            ' loaded. LoadHostNames fills lstPath, which feeds both the status check and the
            ' enumeration.
            If Not (IsSearchLoaded) Then
                LoadHostNames(TempReportName, lstPath)
            Else
                LoadHostNames(SearchReportName, lstPath)
            End If

            ' A wait cursor covers the database check and any enumeration and is reset at the end
            ' of the block.
            Cursor.Current = Cursors.WaitCursor
            ' The database name comes from DbName when the back end is Access and from
            ' SingleSQLDbName otherwise. The tab name matches the one RunShareEnumeration sets on
            ' the data handler, so both refer to the same enumeration data.
            If HasMissingStatus(lstPath, "Reports-Enumeration-Shares", IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, NtfsSecurityReports.StartupModule.GObj_DataHandler.DbName("Enumerator"), NtfsSecurityReports.StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator")), NtfsSecurityReports.StartupModule.GObj_DataHandler.GetTableResName("Enumerator")) Then
                RunShareEnumeration(lstPath)
            End If

            Call UpdateRemoveButtonState()
            ' Next is enabled when the grid has a row besides the new-entry row, or when the
            ' helper finds a selected shared folder in the grid.
            NextButton.Enabled = FolderGrid.Rows.Count > 1 Or NtfsSecurityReports.ReportHelpers.IsAnySharedFolderSelectedInListviewBR(FolderGrid)
            Cursor.Current = Cursors.Default
        End If
    End Sub
    '*******************************************************************
    ';CollectSelectedShares
    'to Collect Selected Share
    'calls SearchSharesSubNodes	
    'calls AddFolderToListview	
    '*******************************************************************
    Public Sub CollectSelectedShares(ByRef trvShareFolder As TreeView, ByVal blnIsCanelled As Boolean, ByVal blnCollect As Boolean)
        Dim objTreenode As TreeNode
        Dim StrValue1 As String = String.Empty
        Dim strStrValue As String = String.Empty
        Dim blnIncludeSubFolder As Boolean = False
        Dim intSubFolderLevel As Integer = 0
        Try
            ' Only the top-level nodes are examined here; each one is then handed to
            ' SearchSharesSubNodes, which handles everything beneath it.
            For Each objTreenode In trvShareFolder.Nodes
                '*************************** 
                'Purpose	:To save the Share Path
                'Input	:objTreenode added string on checkbox
                'Output	:To save the Share Path
                'Calls	:
                '*****************************
                If objTreenode IsNot Nothing And objTreenode.ImageKey = "checked1" And Not (objTreenode.Tag = "server" Or objTreenode.Tag = "scanserver") Then
                    ' At this level, entries go into _pendingFolders when the tag is exactly
                    ' "#SHARE#". Deeper levels instead look for tags that begin with the "*$^&@"
                    ' prefix.
                    StrValue1 = objTreenode.Tag
                    If blnCollect Then
                        If Not (String.IsNullOrEmpty(StrValue1)) Then
                            If StrValue1 = "#SHARE#" Then
                                Dim ObjShareFolderInfo As New SharedFolderInfo
                                ObjShareFolderInfo.SharedFolderName = objTreenode.Text
                                blnIncludeSubFolder = ObjShareFolderInfo.IncludeSubFolders
                                intSubFolderLevel = ObjShareFolderInfo.SubFolderLevel
                                ' The key is the lower-cased share text, and Contains is checked
                                ' before Add because Collection.Add rejects a key that is already
                                ' present.
                                If Not (_pendingFolders.Contains(LCase(objTreenode.Text))) Then
                                    _pendingFolders.Add(ObjShareFolderInfo, LCase(objTreenode.Text), Nothing, Nothing)
                                End If
                                ObjShareFolderInfo = Nothing
                            End If
                        End If
                    End If
                End If
                '*************************** 
                'Purpose	:To save the Share Path
                'Input	:objTreenode added string on checkbox
                'Output	:To save the Share Path
                'Calls	:
                '*****************************
                If objTreenode.ImageKey = "checked1" And Not (objTreenode.Tag = "server" Or objTreenode.Tag = "scanserver") Then
                    ' This grid step runs regardless of blnCollect; only the cancelled flag stops
                    ' it.
                    strStrValue = objTreenode.Tag
                    If Not (blnIsCanelled) Then
                        If Not (String.IsNullOrEmpty(strStrValue)) Then
                            If strStrValue.StartsWith("*$^&@") Then
                                ' The host name comes from the grandparent node, or from the
                                ' great-grandparent when the grandparent's tag is "WKC", "DC" or
                                ' "SERVER". A node without those ancestors raises an error here,
                                ' which the Catch below logs.
                                If objTreenode.Parent.Parent.Tag = "WKC" Or objTreenode.Parent.Parent.Tag = "DC" Or objTreenode.Parent.Parent.Tag = "SERVER" Then
                                    AddFolderToListview(FolderGrid, objTreenode.Text, objTreenode.Parent.Parent.Parent.Text)
                                Else
                                    AddFolderToListview(FolderGrid, objTreenode.Text, objTreenode.Parent.Parent.Text)
                                End If
                            End If
                        End If
                    End If
                End If
                ' Recursion happens for every top-level node, checked or not, so checked shares
                ' deeper in the tree are still found.
                SearchSharesSubNodes(objTreenode, blnIsCanelled, blnCollect)
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmApplyCAPWizard", "CollectSelectedShares")
        End Try
    End Sub
    '*******************************************************************
    ';SearchSharesSubNodes
    'To Search SharesSubNodes
    'calls AddFolderToListview	
    '*******************************************************************
    Public Sub SearchSharesSubNodes(ByRef PresentNode As TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)
        Dim ChildNode As TreeNode
        Dim strStrValue As String = String.Empty
        Dim StrValue1 As String = String.Empty
        Dim blnIncludeSubFolder As Boolean = False
        Dim intSubFolderLevel As Integer = 0

        Dim ListAllSharefolders As New List(Of ShareDomainWrapper)
        Try
            '*************************** 
            'Purpose	:To save the Share Path
            'Input	:PresentNode added string on checkbox
            'Output	:To save the Share Path
            'Calls	:
            '*****************************
            If Not PresentNode Is Nothing And PresentNode.ImageKey = "checked1" And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                ' Handles PresentNode itself. A checked child is seen twice, once in its parent's
                ' loop below and again as PresentNode in the recursive call, so the Contains
                ' checks and the grid's duplicate check keep it from being added twice.
                StrValue1 = PresentNode.Tag
                If blnCollect Then
                    If Not (String.IsNullOrEmpty(StrValue1)) Then
                        If StrValue1.StartsWith("*$^&@") Then
                            Dim ObjShareFolderInfo As New SharedFolderInfo
                            ObjShareFolderInfo.SharedFolderName = PresentNode.Text
                            blnIncludeSubFolder = ObjShareFolderInfo.IncludeSubFolders
                            intSubFolderLevel = ObjShareFolderInfo.SubFolderLevel
                            If Not (_pendingFolders.Contains(LCase(PresentNode.Text))) Then
                                _pendingFolders.Add(ObjShareFolderInfo, LCase(PresentNode.Text), Nothing, Nothing)
                            End If
                            ObjShareFolderInfo = Nothing
                        End If
                    End If
                End If
            End If

            '*************************** 
            'Purpose	:To save the Share Path
            'Input	:PresentNode added string on checkbox
            'Output	:To save the Share Path
            'Calls	:
            '*****************************
            If PresentNode.ImageKey = "checked1" And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                strStrValue = PresentNode.Tag
            End If
            ' strStrValue is filled only for checked, non-server nodes. As a result, both branches
            ' act only on checked nodes: share-tagged nodes add one grid row, and "ShareList"
            ' nodes load a saved share list.
            If Not (blnIsCancelled) AndAlso Not (String.IsNullOrEmpty(strStrValue)) AndAlso strStrValue.StartsWith("*$^&@") Then
                If PresentNode.Parent.Parent.Tag = "WKC" Or PresentNode.Parent.Parent.Tag = "DC" Or PresentNode.Parent.Parent.Tag = "SERVER" Then
                    AddFolderToListview(FolderGrid, PresentNode.Text, PresentNode.Parent.Parent.Parent.Text)
                Else
                    AddFolderToListview(FolderGrid, PresentNode.Text, PresentNode.Parent.Parent.Text)
                End If
            ElseIf Not (blnIsCancelled) AndAlso Not (String.IsNullOrEmpty(strStrValue)) AndAlso PresentNode.Tag = "ShareList" Then
                ' The saved list named by the node text is loaded, kept in _shareDomains for later
                ' use, and added to the grid in bulk through AddSharesFromProfile.
                NtfsSecurityReports.ReportHelpers.GetSavedShareFolders(PresentNode.Text, ListAllSharefolders)
                _shareDomains = ListAllSharefolders
                AddSharesFromProfile(FolderGrid, ListAllSharefolders)
            End If

            ' Child nodes that the browser has not loaded yet are absent, so only expanded parts
            ' of the tree are walked.
            If PresentNode.Nodes.Count > 0 Then

                For Each ChildNode In PresentNode.Nodes
                    If Not (ChildNode Is Nothing) Then
                        StrValue1 = String.Empty
                        StrValue1 = ChildNode.Tag
                        ' This collection step ignores the check state, so with blnCollect every
                        ' child whose tag starts with the share prefix is recorded, checked or
                        ' not.
                        If blnCollect Then
                            If Not (String.IsNullOrEmpty(StrValue1)) Then
                                If StrValue1.StartsWith("*$^&@") Then
                                    Dim ObjShareFolderInfo As New SharedFolderInfo
                                    ObjShareFolderInfo.SharedFolderName = ChildNode.Text
                                    blnIncludeSubFolder = ObjShareFolderInfo.IncludeSubFolders
                                    intSubFolderLevel = ObjShareFolderInfo.SubFolderLevel
                                    ' The collection is created on demand here because this method
                                    ' can be reached without going through
                                    ' ProcessSpecicUserShareInput.
                                    If _pendingFolders Is Nothing Then
                                        _pendingFolders = New Collection
                                    End If
                                    If Not (_pendingFolders.Contains(LCase(ChildNode.Text))) Then
                                        _pendingFolders.Add(ObjShareFolderInfo, LCase(ChildNode.Text), Nothing, Nothing)
                                    End If
                                    ObjShareFolderInfo = Nothing
                                End If
                            End If
                        End If
                        strStrValue = String.Empty
                        ' The grid step for a child requires the same conditions as for
                        ' PresentNode: checked, not a server node, not cancelled, and a tag with
                        ' the share prefix.
                        If ChildNode.ImageKey = "checked1" And Not (ChildNode.Tag = "server" Or ChildNode.Tag = "scanserver") Then
                            strStrValue = ChildNode.Tag
                            If Not (blnIsCancelled) Then
                                If Not (String.IsNullOrEmpty(strStrValue)) Then
                                    If strStrValue.StartsWith("*$^&@") Then
                                        If ChildNode.Parent.Parent.Tag = "WKC" Or ChildNode.Parent.Parent.Tag = "DC" Or ChildNode.Parent.Parent.Tag = "SERVER" Then
                                            AddFolderToListview(FolderGrid, ChildNode.Text, ChildNode.Parent.Parent.Parent.Text)
                                        Else
                                            AddFolderToListview(FolderGrid, ChildNode.Text, ChildNode.Parent.Parent.Text)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                    ' Recursion descends into every child whatever its state, so the whole loaded
                    ' subtree is visited.
                    SearchSharesSubNodes(ChildNode, blnIsCancelled, blnCollect)
                Next
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmApplyCAPWizard", "SearchSharesSubNodes")
        End Try
    End Sub
    '*******************************************************************
    ';AddFolderToListview
    'To add Folder to listview
    '*******************************************************************
    Private Sub AddFolderToListview(ByRef lstMyListview As DataGridView, ByRef strSharePath As String, ByVal strHostName As String)
        ' A path already in the grid is ignored. When gFennodexEvalType is 1, the number of rows is
        ' capped.
        Dim pProgressbarInterface As ShareRowContext
        Dim blnIncludeSubFolder As Boolean
        Dim intSubFolderLevel As Short
        Dim larrstrShares() As String = Nothing
        Dim ilRowIndex As Integer
        Dim GStr_ComputerName As String
        Dim GStr_ComputerDomainName As String
        Dim obj_PickerScDp As Object
        Try

            ' A new context is built for each call; its GStr_DomainName receives the resolved
            ' domain, and the same object can carry the row to the grid's thread.
            pProgressbarInterface = New ShareRowContext
            GStr_ComputerName = String.Empty
            ' The domain starts out empty. If no computer name can be taken from the path, the row
            ' is still added, with an empty domain cell.
            pProgressbarInterface.GStr_DomainName = String.Empty
            GStr_ComputerDomainName = String.Empty
            obj_PickerScDp = Nothing


            ' Recomputed on every call, so a change to gFennodexEvalType applies to the next share
            ' added.
            If gFennodexEvalType = 1 Then
                ' True selects the capped branch below; False adds shares without a limit.
                _isApplyToSubfolders = True
            Else
                _isApplyToSubfolders = False
            End If
            If lstMyListview IsNot Nothing Then

                Err.Clear()

                ' Shares already listed in the grid are skipped silently, which keeps repeated
                ' selections of the same node from producing duplicate rows.
                If Not (NtfsSecurityReports.ReportHelpers.ListItemPresentBR(lstMyListview, strSharePath)) AndAlso larrstrShares Is Nothing Then

                    If Not (_isApplyToSubfolders) Then

                        Err.Clear()
                        Dim ObjShareFolderInfo As New SharedFolderInfo
                        ObjShareFolderInfo.SharedFolderName = strSharePath
                        blnIncludeSubFolder = ObjShareFolderInfo.IncludeSubFolders
                        intSubFolderLevel = ObjShareFolderInfo.SubFolderLevel
                        ObjShareFolderInfo = Nothing

                        'Used as there is a problem when same shared folder is selected second time even if it is not there.
                        If NTFSSecurityManagementSuiteCommon.mGlob.GetComputerNameFromUncPath(strSharePath, GStr_ComputerName) Then
                            ' Resolves the computer's domain into the context. If the computer
                            ' name was found but no domain comes back, the user is warned and the
                            ' share is not added.
                            NTFSSecurityManagementSuiteCommon.mGlob.GetComputerDomainName(GStr_ComputerName, Nothing, Nothing, True, Me.Handle.ToInt32, pProgressbarInterface.GStr_DomainName, GStr_ComputerDomainName, obj_PickerScDp)
                            If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(pProgressbarInterface.GStr_DomainName) Then
                                MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, GStr_MsgCap)
                                Exit Sub
                            End If
                        End If
                        ' When called from a thread other than the grid's owner, the row is added
                        ' on the owner thread through ShareRowContext. Otherwise it is added
                        ' directly with the same three cells.
                        If lstMyListview.InvokeRequired Then
                            pProgressbarInterface.GObj_Listview = lstMyListview
                            pProgressbarInterface.GStr_ShareName = strSharePath
                            lstMyListview.Invoke(New MethodInvoker(AddressOf pProgressbarInterface.UpdateListview))
                        Else
                            ilRowIndex = lstMyListview.Rows.Add()
                            lstMyListview.Rows.Item(ilRowIndex).Cells(0).Value = strSharePath
                            lstMyListview.Rows.Item(ilRowIndex).Cells(1).Value = pProgressbarInterface.GStr_DomainName
                            ' Column 2 holds the text "Remove", styled blue and underlined so it
                            ' looks like a link.
                            lstMyListview.Rows.Item(ilRowIndex).Cells(2).Value = "Remove"

                            'Set Color for Remove Button
                            lstMyListview.Rows.Item(ilRowIndex).Cells(2).Style.ForeColor = Color.Blue
                            lstMyListview.Rows.Item(ilRowIndex).Cells(2).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)

                        End If
                    Else
                        Dim intNoOfRowsPresent As Integer
                        ' The new-entry row is subtracted. Example: 5 grid rows means 4 shares, 4
                        ' < 5, so a fifth share is added; with 6 rows the count is 5, so the share
                        ' is refused.
                        intNoOfRowsPresent = lstMyListview.Rows.Count - 1
                        If intNoOfRowsPresent < 5 Then
                            Err.Clear()
                            Dim ObjShareFolderInfo As New SharedFolderInfo
                            ObjShareFolderInfo.SharedFolderName = strSharePath
                            blnIncludeSubFolder = ObjShareFolderInfo.IncludeSubFolders
                            intSubFolderLevel = ObjShareFolderInfo.SubFolderLevel
                            ObjShareFolderInfo = Nothing
                            'Used as there is a problem when same shared folder is selected second time even if it is not there.
                            If NTFSSecurityManagementSuiteCommon.mGlob.GetComputerNameFromUncPath(strSharePath, GStr_ComputerName) Then
                                NTFSSecurityManagementSuiteCommon.mGlob.GetComputerDomainName(GStr_ComputerName, Nothing, Nothing, True, Me.Handle.ToInt32, pProgressbarInterface.GStr_DomainName, GStr_ComputerDomainName, obj_PickerScDp)
                                If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(pProgressbarInterface.GStr_DomainName) Then
                                    MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, GStr_MsgCap)
                                    Exit Sub
                                End If
                            End If
                            If lstMyListview.InvokeRequired Then

                                pProgressbarInterface.GObj_Listview = lstMyListview
                                pProgressbarInterface.GStr_ShareName = strSharePath
                                ' AddsharelistViewfromprofile builds the same row as
                                ' UpdateListview.
                                lstMyListview.Invoke(New MethodInvoker(AddressOf pProgressbarInterface.AddsharelistViewfromprofile))
                            Else

                                ilRowIndex = lstMyListview.Rows.Add()
                                lstMyListview.Rows.Item(ilRowIndex).Cells(0).Value = strSharePath
                                lstMyListview.Rows.Item(ilRowIndex).Cells(1).Value = pProgressbarInterface.GStr_DomainName
                                lstMyListview.Rows.Item(ilRowIndex).Cells(2).Value = "Remove"

                                'Set Color for Remove Button
                                lstMyListview.Rows.Item(ilRowIndex).Cells(2).Style.ForeColor = Color.Blue
                                lstMyListview.Rows.Item(ilRowIndex).Cells(2).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)


                            End If
                        Else

                            ' The limit message appears at most once per browse, because
                            ' ShowEnterpriseSelection resets the flag. Shares refused after that
                            ' are dropped without any message.
                            If Not (_evalLimitShown) Then
                                _evalLimitShown = True
                                MsgBox("The Evaluation version only allows to use 5 shared folders", MsgBoxStyle.Information, GStr_MsgCap)
                                Exit Sub
                            End If

                        End If
                    End If

                End If
            End If
        Catch ex As Exception
            ' Errors are logged through the Err object rather than rethrown, so the share that
            ' raised the error is skipped and the caller carries on.
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmApplyCAPWizard", "AddFolderToListview")
        End Try
    End Sub
    '*******************************************************************
    ';ProcessServerShareInput
    'to call ProcessServerShareInput
    'calls LoadHostNames	
    'calls HasMissingStatus	
    '*******************************************************************
    Public Sub ProcessServerShareInput()
        '*************************************************************
        'Declaring variable
        'lstrReportID : Used For recating Report ID
        '*************************************************************   
        Dim lstrReportID As Short
        ' The same Short conversion as in ProcessSpecicUserShareInput: for example, "Report213"
        ' becomes 213, which passes the "< 220" test. "Report221" reaches this method from
        ' ShowEnterpriseSelection but does nothing here.
        lstrReportID = Replace(NtfsSecurityReports.ReportHelpers.REPORT_ID, "Report", "")
        'Chk If Report Is Shares Based Or Not
        If lstrReportID < 220 Then
            Dim lstPath As New List(Of String)
            ' Host paths are looked up by the report ID itself, not by a temporary or search
            ' report name.
            LoadHostNames(NtfsSecurityReports.ReportHelpers.REPORT_ID, lstPath)
            Cursor.Current = Cursors.WaitCursor
            If HasMissingStatus(lstPath, "Reports-Enumeration-Shares", IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, NtfsSecurityReports.StartupModule.GObj_DataHandler.DbName("Enumerator"), NtfsSecurityReports.StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator")), NtfsSecurityReports.StartupModule.GObj_DataHandler.GetTableResName("Enumerator")) Then
                RunShareEnumeration(lstPath)

            End If
            ' The buttons are refreshed only inside this branch, so a report numbered 220 or
            ' higher leaves them as they were.
            Call UpdateRemoveButtonState()
            NextButton.Enabled = FolderGrid.Rows.Count > 1 Or NtfsSecurityReports.ReportHelpers.IsAnySharedFolderSelectedInListviewBR(FolderGrid)
            Cursor.Current = Cursors.Default

        End If
    End Sub


    ''' <summary>
    ''' Builds one credential entry per host path and passes the whole list to the enumerator, which
    ''' records share folders in the data handler's "Enumerator" store. If plstPath is Nothing,
    ''' nothing is enumerated; an empty list still runs the database check and passes an empty list
    ''' on.
    ''' </summary>
    Private Sub RunShareEnumeration(ByVal plstPath As List(Of String))
        Dim objEnumerator As NTFSChangeAuditorAnalyser.Enumerator
        Dim lstrComputerName As List(Of DomainUserNameandPasswordInfo)
        Dim larrstrShares() As String = Nothing
        Dim i As Integer
        lstrComputerName = New List(Of DomainUserNameandPasswordInfo)
        ' The resource and tab are set on the shared data handler before the enumerator is given
        ' it, so its writes land under "Reports-Enumeration-Shares".
        NtfsSecurityReports.StartupModule.GObj_DataHandler.GStr_Resource = "Reports"
        NtfsSecurityReports.StartupModule.GObj_DataHandler.GStr_Tab = "Reports-Enumeration-Shares"
        objEnumerator = New NTFSChangeAuditorAnalyser.Enumerator
        objEnumerator.GObj_DataHandler = NtfsSecurityReports.StartupModule.GObj_DataHandler
        If Not plstPath Is Nothing Then
            If plstPath.Count > 0 Then
                ReDim larrstrShares(plstPath.Count - 1)
            End If
            For i = 0 To plstPath.Count - 1
                Dim lstrTemp As String = String.Empty
                lstrTemp = plstPath(i).ToString()
                Dim tempstr As String = String.Empty
                tempstr = lstrTemp
                ' Each path is split at its first backslash. Example: "A\B\C" gives lstrTemp "B\C"
                ' and lstrShareOnly "A". A path without a backslash is kept whole in lstrTemp, and
                ' lstrShareOnly stays empty.
                If InStr(lstrTemp, "\") Then
                    lstrTemp = Mid(lstrTemp, InStr(lstrTemp, "\") + 1)
                End If
                larrstrShares(i) = lstrTemp
                Dim lstrShareOnly As String = String.Empty
                If InStr(tempstr, "\") Then
                    lstrShareOnly = Mid(tempstr, 1, InStr(tempstr, "\") - 1)
                End If

                Dim objDomainUserNameandPasswordInfo As DomainUserNameandPasswordInfo
                objDomainUserNameandPasswordInfo = New DomainUserNameandPasswordInfo
                ' Looks up the domain, user name and password entry for the text after the first
                ' backslash, using the text before it as the third argument. The result replaces
                ' the object created on the line above.
                objDomainUserNameandPasswordInfo = NtfsSecurityReports.ReportHelpers.GetComputerDomainNameUserNamePasswordList(lstrTemp, Me.Handle.ToInt32, lstrShareOnly)
                lstrComputerName.Add(objDomainUserNameandPasswordInfo)
            Next
            ' The store is prepared according to the back end: Access uses CheckDb and SQL Server
            ' uses CheckSQLDBTables. Any other back end prepares neither before the enumeration
            ' runs.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                NtfsSecurityReports.StartupModule.GObj_DataHandler.CheckDb("Enumerator")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                NtfsSecurityReports.StartupModule.GObj_DataHandler.CheckSQLDBTables("Enumerator")
            End If

            ' Enumeration runs once for the whole list after every entry has been built, not once
            ' per path.
            objEnumerator.CollectFolderWithDictionary(lstrComputerName, False)

        End If
        objEnumerator = Nothing
        larrstrShares = Nothing

    End Sub
    ''' <summary>Carries a share and its domain to the grid's thread, where its row (share, domain, "Remove" link) is added.</summary>
    Private Class ShareRowContext
        ''' <summary>
        ''' Filled as an output argument of GetComputerDomainName in AddFolderToListview, and
        ''' written to column 1 of the new row.
        ''' </summary>
        Public GStr_DomainName As String
        Public GStr_ShareName As String
        ''' <summary>
        ''' Set only on the cross-thread path, just before Invoke; the direct path never reads these
        ''' fields.
        ''' </summary>
        Public GObj_Listview As DataGridView
        ''' <summary>
        ''' Must run on the thread that owns the grid, so AddFolderToListview calls it through
        ''' Control.Invoke.
        ''' </summary>
        Public Sub UpdateListview()
            Dim intRow As Integer = GObj_Listview.Rows.Add()
            GObj_Listview.Rows(intRow).Cells(0).Value = GStr_ShareName
            GObj_Listview.Rows(intRow).Cells(1).Value = GStr_DomainName
            GObj_Listview.Rows(intRow).Cells(2).Value = "Remove"
            GObj_Listview.Rows(intRow).Cells(2).Style.ForeColor = Color.Blue
            GObj_Listview.Rows(intRow).Cells(2).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
        End Sub
        ''' <summary>
        ''' Builds exactly the same row as UpdateListview; the capped branch of AddFolderToListview
        ''' invokes it.
        ''' </summary>
        Public Sub AddsharelistViewfromprofile()
            UpdateListview()
        End Sub
    End Class
End Class
End Namespace
