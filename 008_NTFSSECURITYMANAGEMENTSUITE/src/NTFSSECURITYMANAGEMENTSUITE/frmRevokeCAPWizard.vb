' Turns the checked nodes of a share tree into work for the revoke wizard, keeps the lists that
' drive it, and fills in missing share enumeration data for a report's hosts.
' CollectSelectedShares walks the top-level nodes and hands each one to SearchSharesSubNodes,
' which recurses through the tree. Along the way, checked shares are stored in SelectedShares,
' keyed by lower-cased text, and shown as rows in PermissionGrid through AddFolderToListview,
' which also looks up each share's domain. ProcessServerShareInput runs LoadHostNames, then
' AnyReportMissing, then CollectDomainCredentials, so enumeration only runs when at least one host
' lacks a status row.
Imports NTFSSecurityManagementSuiteCommon
Imports NtfsSecurityReports
Imports NTFSAuditorManager


Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmRevokeCAP
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Entry point for the tree walk. When blnCollect is True it records checked shares in
    ''' SelectedShares, and when blnIsCanelled is False it adds grid rows. Every top-level node is
    ''' passed on to SearchSharesSubNodes, whether or not it is checked.
    ''' </summary>
    Public Sub CollectSelectedShares(ByRef trvShareFolder As TreeView, ByVal blnIsCanelled As Boolean, ByVal blnCollect As Boolean)
        Dim strComputerName As String = String.Empty
        Dim strfolder As String = String.Empty
        Dim blnIncludeSubFolder As Boolean = False
        Dim intSubFolderLevel As Integer = 0
        Try
            For Each objChildNode As TreeNode In trvShareFolder.Nodes
                ' A node counts as selected only when its ImageKey is "checked1" and its Tag is
                ' neither "server" nor "scanserver". Server nodes are never collected here, but
                ' their children still are, through the recursive call below.
                If objChildNode IsNot Nothing _
                    And objChildNode.ImageKey = "checked1" _
                    And Not (objChildNode.Tag = "server" Or objChildNode.Tag = "scanserver") Then
                    strfolder = objChildNode.Tag
                    If blnCollect Then
                        ' At this top level a share is recognised by the exact Tag "#SHARE#".
                        ' Deeper levels instead test for the marker prefix on the Tag.
                        If Not String.IsNullOrEmpty(strfolder) AndAlso strfolder = "#SHARE#" Then
                            Dim SharedFolderInformation As New SharedFolderInfo
                            SharedFolderInformation.SharedFolderName = objChildNode.Text
                            blnIncludeSubFolder = SharedFolderInformation.IncludeSubFolders
                            intSubFolderLevel = SharedFolderInformation.SubFolderLevel
                            ' Because the Collection key is the lower-cased node text,
                            ' "\\HOST\Data" and "\\host\data" map to one entry, and a second
                            ' selection of the same share is skipped.
                            If Not SelectedShares.Contains(LCase(objChildNode.Text)) Then
                                SelectedShares.Add(SharedFolderInformation, LCase(objChildNode.Text))
                            End If
                            SharedFolderInformation = Nothing
                        End If
                    End If
                End If

                If objChildNode.ImageKey = "checked1" _
                  And Not (objChildNode.Tag = "server" Or objChildNode.Tag = "scanserver") Then
                    strComputerName = objChildNode.Tag

                    If Not blnIsCanelled Then
                        If Not String.IsNullOrEmpty(strComputerName) Then
                            If strComputerName.StartsWith("*$^&@") Then
                                ' Picks the host text shown with the share. If the grandparent's
                                ' Tag is "WKC", "DC" or "SERVER", the great-grandparent's text is
                                ' used; otherwise the grandparent's text is used.
                                If objChildNode.Parent.Parent.Tag = "WKC" Or objChildNode.Parent.Parent.Tag = "DC" Or objChildNode.Parent.Parent.Tag = "SERVER" Then
                                    AddFolderToListview(PermissionGrid, objChildNode.Text, objChildNode.Parent.Parent.Parent.Text)
                                Else
                                    AddFolderToListview(PermissionGrid, objChildNode.Text, objChildNode.Parent.Parent.Text)
                                End If
                            End If
                        End If
                    End If
                End If


                ' Recursion happens for every node, so checked shares under an unchecked parent
                ' are still found.
                SearchSharesSubNodes(objChildNode, blnIsCanelled, blnCollect)
            Next
        Catch objException As Exception
            ' Any exception ends the loop over the remaining top-level nodes. It is only logged,
            ' so the caller sees no error.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokeCAPWizard", "CollectSelectedShares")
        End Try
    End Sub


    ''' <summary>
    ''' Handles one node and then its children, and calls itself for each child. As a result, a
    ''' child is examined once in this node's loop and again as PresentNode in the recursive call.
    ''' For collection, the SelectedShares key check makes the second pass a no-op. For the grid,
    ''' the second pass is gated only by the ListItemPresentBR check inside AddFolderToListview.
    ''' </summary>
    Public Sub SearchSharesSubNodes(ByRef PresentNode As System.Windows.Forms.TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)
        Dim strComputerName As String = String.Empty
        Dim strfolder As String = String.Empty
        Dim blnIncludeSubFolder As Boolean = False
        Dim intSubFolderLevel As Integer = 0
        Dim lstShareDomainwrappers As New List(Of ShareDomainWrapper)
        Try

            If PresentNode IsNot Nothing _
                    And PresentNode.ImageKey = "checked1" _
                    And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                ' Below the top level, a share is collected when its Tag starts with the marker
                ' prefix, rather than being equal to "#SHARE#".
                strfolder = PresentNode.Tag
                If blnCollect Then
                    If Not String.IsNullOrEmpty(strfolder) AndAlso strfolder.StartsWith("*$^&@") Then
                        Dim SharedFolderInformation As New SharedFolderInfo
                        SharedFolderInformation.SharedFolderName = PresentNode.Text
                        blnIncludeSubFolder = SharedFolderInformation.IncludeSubFolders
                        intSubFolderLevel = SharedFolderInformation.SubFolderLevel
                        If Not SelectedShares.Contains(LCase(PresentNode.Text)) Then
                            SelectedShares.Add(SharedFolderInformation, LCase(PresentNode.Text))
                        End If

                        SharedFolderInformation = Nothing
                    End If
                End If
            End If

            ' strComputerName is set only for a selected node. For an unchecked node it stays
            ' empty, and the grid and profile steps below are skipped.
            If PresentNode.ImageKey = "checked1" _
                And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                strComputerName = PresentNode.Tag
            End If
            If Not blnIsCancelled Then
                If Not String.IsNullOrEmpty(strComputerName) Then
                    If strComputerName.StartsWith("*$^&@") Then
                        If PresentNode.Parent.Parent.Tag = "WKC" Or PresentNode.Parent.Parent.Tag = "DC" Or PresentNode.Parent.Parent.Tag = "SERVER" Then
                            AddFolderToListview(PermissionGrid, PresentNode.Text, PresentNode.Parent.Parent.Parent.Text)
                        Else
                            AddFolderToListview(PermissionGrid, PresentNode.Text, PresentNode.Parent.Parent.Text)
                        End If
                    ElseIf PresentNode.Tag = "ShareList" Then
                        ' A checked node tagged "ShareList" stands for a saved profile. Its shares
                        ' are loaded by the node's text, kept in ProfileShares, and added to the
                        ' grid as a whole list instead of row by row.
                        GetSavedShareFolders(PresentNode.Text, lstShareDomainwrappers)
                        ProfileShares = lstShareDomainwrappers
                        AddSharesFromProfile(PermissionGrid, lstShareDomainwrappers)
                    End If
                End If
            End If

            ' Leaf nodes stop here, which ends the recursion.
            If PresentNode.Nodes.Count > 0 Then

                For Each objChildNode As TreeNode In PresentNode.Nodes
                    If objChildNode IsNot Nothing Then
                        strfolder = String.Empty
                        strfolder = objChildNode.Tag
                        ' For a child, both the checked state and blnCollect are needed before it
                        ' is collected. Server-tagged children can still be collected if their Tag
                        ' carries the marker prefix.
                        If blnCollect AndAlso objChildNode.ImageKey = "checked1" Then
                            If Not String.IsNullOrEmpty(strfolder) AndAlso strfolder.StartsWith("*$^&@") Then
                                Dim SharedFolderInformation As New SharedFolderInfo
                                SharedFolderInformation.SharedFolderName = objChildNode.Text
                                blnIncludeSubFolder = SharedFolderInformation.IncludeSubFolders
                                intSubFolderLevel = SharedFolderInformation.SubFolderLevel
                                ' SelectedShares is created on first use at this level, so a walk
                                ' that reaches a child before any share was added does not fail on
                                ' a missing Collection.
                                If SelectedShares Is Nothing Then SelectedShares = New Collection
                                If Not SelectedShares.Contains(LCase(objChildNode.Text)) Then
                                    SelectedShares.Add(SharedFolderInformation, LCase(objChildNode.Text))
                                End If
                                SharedFolderInformation = Nothing
                            End If
                        End If

                        ' Cleared for each child, so the previous child's tag cannot cause an
                        ' unchecked child to be added to the grid.
                        strComputerName = String.Empty

                        If objChildNode.ImageKey = "checked1" _
                        And Not (objChildNode.Tag = "server" Or objChildNode.Tag = "scanserver") Then
                            strComputerName = objChildNode.Tag
                            If Not blnIsCancelled Then
                                If Not String.IsNullOrEmpty(strComputerName) Then
                                    If strComputerName.StartsWith("*$^&@") Then
                                        If objChildNode.Parent.Parent.Tag = "WKC" Or objChildNode.Parent.Parent.Tag = "DC" Or objChildNode.Parent.Parent.Tag = "SERVER" Then
                                            AddFolderToListview(PermissionGrid, objChildNode.Text, objChildNode.Parent.Parent.Parent.Text)
                                        Else
                                            AddFolderToListview(PermissionGrid, objChildNode.Text, objChildNode.Parent.Parent.Text)
                                        End If
                                    End If
                                End If
                            End If
                        End If

                    End If

                    ' Each nested call has its own Try block, so an exception deep in one subtree
                    ' ends only that call's loop and is logged under this method's name.
                    SearchSharesSubNodes(objChildNode, blnIsCancelled, blnCollect)
                Next
            End If
        Catch objException As Exception
            ' Errors are logged and swallowed, and the walk continues with the caller's next node.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokeCAPWizard", "SearchSharesSubNodes")
        End Try
    End Sub

#Region "Import Files"

    ''' <summary>
    ''' Handles the form's HelpButton click by letting the user choose a .txt or .csv file to
    ''' import. The shared open-file dialog on MainForm is reused, so its FileName is reset first to
    ''' avoid offering a previous choice.
    ''' </summary>
    Private Sub ImportFileClick(ByVal sender As Object, ByVal e As EventArgs) Handles HelpButton.Click
        On Error GoTo ErrImport
        My.Forms.MainForm.dlgOpenFile.FileName = ""
        My.Forms.MainForm.dlgOpenFile.Filter = "Text And CSV Documents (*.txt,*.csv)| *.txt;*.csv"
        If My.Forms.MainForm.dlgOpenFile.ShowDialog = Windows.Forms.DialogResult.OK Then
            _importFileName = My.Forms.MainForm.dlgOpenFile.FileName
            ' The import itself runs through a ProgressDialogController. It is given this form as
            ' its DataCollectorObject and shown modally, so the code below runs only after the
            ' dialog closes.
            If ISEmpty(_importFileName) = False Then
                mobjProcessingDialog = New ProgressDialogController
                mobjProcessingDialog.DialogCaption = "Importing..."
                mobjProcessingDialog.DataCollectorObject = Me
                mobjProcessingDialog.ProgressDialog = My.Forms.ProgressDialog
                mobjProcessingDialog.ShowDialog()
            End If
        Else
            ' On Cancel the method returns before AddButton is re-evaluated, so the button keeps
            ' its previous state.
            Exit Sub
        End If
        ' AddButton reflects whatever rows the import left in PermissionGrid. For example, an
        ' import that adds nothing to an empty grid leaves the button disabled.
        AddButton.Enabled = If(PermissionGrid.Rows.Count > 0, True, False)

        Exit Sub
ErrImport:
        ' The log entry uses "btnImport_Click" as the routine name, which differs from this
        ' handler's own name.
        mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokeCAPWizard", "btnImport_Click")
    End Sub

#End Region

#Region "Classes"

    ''' <summary>
    ''' Adds one row for a share to the grid. Column 0 holds the share name from strComputerName,
    ''' column 1 holds the domain found for its computer, and column 2 holds a "Remove" link-styled
    ''' cell. A row is added only when ListItemPresentBR returns False for the name.
    ''' </summary>
    Private Sub AddFolderToListview(ByRef dgw As DataGridView, ByRef strComputerName As String, ByVal strPath As String)
        Try
            Dim RowIndex As Integer
            Dim Grid As DataGridView
            Dim ObjectName As String
            Dim intSubFolderLevel As Short
            Dim SharedFolderInformation As SharedFolderInfo
            Dim strDfsPaths() As String
            Dim strFolderPath As String = String.Empty
            Dim TrusteeName As String = String.Empty
            Dim strSiteName As String = String.Empty
            Dim objServerRole As Object = Nothing

            Dim blnIncludeSubFolder As Boolean

            ' The edition is checked on every call, so the limit follows the current gFennodexEvalType.
            If gFennodexEvalType = FENNODEXEvalType.Evaluation Then
                _isEvaluationVersion = True
            Else
                _isEvaluationVersion = False
            End If
            If Not dgw Is Nothing Then
                Err.Clear()
                ' strDfsPaths is declared in this method and never assigned before this test.
                If Not ListItemPresentBR(dgw, strComputerName) AndAlso strDfsPaths Is Nothing Then

                    If Not _isEvaluationVersion Then
                        Err.Clear()

                        ' The SharedFolderInfo is built only to read IncludeSubFolders and
                        ' SubFolderLevel into locals, and it is released straight away.
                        SharedFolderInformation = New SharedFolderInfo()
                        SharedFolderInformation.SharedFolderName = strComputerName
                        blnIncludeSubFolder = SharedFolderInformation.IncludeSubFolders
                        intSubFolderLevel = SharedFolderInformation.SubFolderLevel

                        SharedFolderInformation = Nothing

                        ' The domain is looked up only when GetComputerNameFromUncPath succeeds.
                        ' If it returns False, the row is still added with an empty domain column.
                        If GetComputerNameFromUncPath(strComputerName, strFolderPath) Then
                            GetComputerDomainName(strFolderPath, Nothing, Nothing, True, Me.Handle.ToInt32, TrusteeName, strSiteName, objServerRole)
                            If ISEmpty(TrusteeName) Then
                                ' When the computer is found but its domain is not, the user is
                                ' warned and no row is added for this share.
                                MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, GStr_MsgCap)
                                Exit Sub
                            End If
                        End If

                        ' Grid and ObjectName are copied from the parameters before the lambda,
                        ' because a ByRef parameter such as strComputerName cannot be captured
                        ' inside a lambda in VB. Invoke blocks until the row is written, so
                        ' RowIndex is set when the call returns.
                        If dgw.InvokeRequired Then 'For Invoking UI Controls from Non-UI Threads using Invoker Pattern
                            Grid = dgw
                            ObjectName = strComputerName
                            dgw.Invoke(New System.Windows.Forms.MethodInvoker(Sub()
                                                                                   RowIndex = Grid.Rows.Add()
                                                                                   Grid.Rows.Item(RowIndex).Cells(0).Value = ObjectName
                                                                                   Grid.Rows.Item(RowIndex).Cells(1).Value = TrusteeName
                                                                                   ' The literal text "Remove", shown blue and
                                                                                   ' underlined in Tahoma 9, makes the third column
                                                                                   ' look like a link.
                                                                                   Grid.Rows.Item(RowIndex).Cells(2).Value = "Remove"
                                                                                   Grid.Rows.Item(RowIndex).Cells(2).Style.ForeColor = System.Drawing.Color.Blue
                                                                                   Grid.Rows.Item(RowIndex).Cells(2).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
                                                                               End Sub))
                        Else
                            RowIndex = dgw.Rows.Add()
                            dgw.Rows.Item(RowIndex).Cells(0).Value = strComputerName
                            dgw.Rows.Item(RowIndex).Cells(1).Value = TrusteeName
                            dgw.Rows.Item(RowIndex).Cells(2).Value = "Remove"
                            dgw.Rows.Item(RowIndex).Cells(2).Style.ForeColor = System.Drawing.Color.Blue
                            dgw.Rows.Item(RowIndex).Cells(2).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
                        End If
                    Else
                        ' In the evaluation edition a new row is allowed only while Rows.Count - 1
                        ' is below 5. For example, with 5 rows, 4 < 5 and the share is added; with
                        ' 6 rows, 5 is not below 5 and the share is refused.
                        Dim intCount As Integer = dgw.Rows.Count() - 1

                        If intCount < 5 Then
                            Err.Clear()

                            SharedFolderInformation = New SharedFolderInfo
                            SharedFolderInformation.SharedFolderName = strComputerName
                            blnIncludeSubFolder = SharedFolderInformation.IncludeSubFolders
                            intSubFolderLevel = SharedFolderInformation.SubFolderLevel

                            SharedFolderInformation = Nothing

                            If GetComputerNameFromUncPath(strComputerName, strFolderPath) Then
                                GetComputerDomainName(strFolderPath, Nothing, Nothing, True, Me.Handle.ToInt32, TrusteeName, strSiteName, objServerRole)

                                If ISEmpty(TrusteeName) Then
                                    MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, GStr_MsgCap)
                                    Exit Sub
                                End If
                            End If

                            If dgw.InvokeRequired Then 'For Invoking UI Controls from Non-UI Threads using Invoker Pattern
                                Grid = dgw
                                ObjectName = strComputerName
                                dgw.Invoke(New System.Windows.Forms.MethodInvoker(Sub()
                                                                                       RowIndex = Grid.Rows.Add()
                                                                                       Grid.Rows.Item(RowIndex).Cells(0).Value = ObjectName
                                                                                       Grid.Rows.Item(RowIndex).Cells(1).Value = TrusteeName
                                                                                       Grid.Rows.Item(RowIndex).Cells(2).Value = "Remove"
                                                                                       Grid.Rows.Item(RowIndex).Cells(2).Style.ForeColor = System.Drawing.Color.Blue
                                                                                       Grid.Rows.Item(RowIndex).Cells(2).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
                                                                                   End Sub))
                            Else
                                RowIndex = dgw.Rows.Add()
                                dgw.Rows.Item(RowIndex).Cells(0).Value = strComputerName
                                dgw.Rows.Item(RowIndex).Cells(1).Value = TrusteeName
                                dgw.Rows.Item(RowIndex).Cells(2).Value = "Remove"
                                dgw.Rows.Item(RowIndex).Cells(2).Style.ForeColor = System.Drawing.Color.Blue
                                dgw.Rows.Item(RowIndex).Cells(2).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
                            End If
                        Else
                            ' The limit message is shown once per form instance, because
                            ' _evaluationWarningShown is never reset here. Later refusals are
                            ' silent.
                            If Not _evaluationWarningShown Then
                                _evaluationWarningShown = True
                                MsgBox("The Evaluation version only allows to use 5 shared folders", MsgBoxStyle.Information, GStr_MsgCap)
                                Exit Sub
                            End If
                        End If
                    End If

                End If
            End If
        Catch ex As Exception
            ' Failures in the domain lookup or in grid updates are logged, not rethrown, so the
            ' tree walk that called this method keeps going.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokeCAPWizard", "AddFolderToListview")
        End Try
    End Sub

#End Region

#Region "Server/Shares"


    ''' <summary>
    ''' Runs share enumeration for the current report only when its numeric id is below 220, and
    ''' only if at least one of its hosts has no status row yet.
    ''' </summary>
    Public Sub ProcessServerShareInput()
        Dim intReportName As Short
        ' The id number comes from removing "Report" from REPORT_ID; for example, "Report150"
        ' gives 150. Text that is not numeric after the removal raises a conversion error, and
        ' this method does not catch it.
        intReportName = Replace(ReportHelpers.REPORT_ID, "Report", "")
        If intReportName < 220 Then
            Dim lstDomains As New List(Of String)
            LoadHostNames(ReportHelpers.REPORT_ID, lstDomains)
            Cursor.Current = Cursors.WaitCursor
            ' The Enumerator database name depends on the back end: DbName for MS Access,
            ' SingleSQLDbName for SQL Server. The table prefix is passed either way, and
            ' AnyReportMissing clears it for Access.
            If AnyReportMissing(lstDomains, "Reports-Enumeration-Shares", IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator")), GObj_DataHandler.GetTableResName("Enumerator")) Then
                CollectDomainCredentials(lstDomains)
            End If
            ' The wait cursor is restored only on normal completion. An exception from the calls
            ' above propagates with the cursor still set.
            Cursor.Current = Cursors.Default
        End If

    End Sub

    ''' <summary>
    ''' Builds one credential entry per host and passes the whole list to the enumerator in a single
    ''' call. The data handler's resource and tab are set first so that the enumerator, which
    ''' receives the same GObj_DataHandler, works under "Reports-Enumeration-Shares".
    ''' </summary>
    Private Sub CollectDomainCredentials(ByVal lstComputerNames As List(Of String))
        Dim strComputerNames As String() = Nothing

        Dim objEnumerator As NTFSChangeAuditorAnalyser.Enumerator

        Dim lstDomainNames As List(Of DomainUserNameandPasswordInfo)

        lstDomainNames = New List(Of DomainUserNameandPasswordInfo)

        GObj_DataHandler.GStr_Resource = "Reports"
        GObj_DataHandler.GStr_Tab = "Reports-Enumeration-Shares"

        objEnumerator = New NTFSChangeAuditorAnalyser.Enumerator

        objEnumerator.GObj_DataHandler = GObj_DataHandler
        If Not lstComputerNames Is Nothing Then
            ' An empty list leaves strComputerNames as Nothing. The loop then does not run, but
            ' the database check and CollectFolderWithDictionary still run with an empty list.
            If lstComputerNames.Count > 0 Then
                ReDim strComputerNames(lstComputerNames.Count - 1)
            End If
            Dim intCount As Integer = 0

            Dim strTempComputerName As String
            Dim strDomainName As String
            Dim objDomainUserNameandPasswordInfo As DomainUserNameandPasswordInfo
            Dim strAddcomputer As String
            For intCount = 0 To lstComputerNames.Count - 1
                strTempComputerName = String.Empty
                strTempComputerName = lstComputerNames.Item(intCount).ToString
                strAddcomputer = String.Empty
                strAddcomputer = strTempComputerName

                ' Splits "DOMAIN\HOST" at the first backslash: "CORP\FS01" gives computer "FS01"
                ' and domain "CORP". A name without a backslash keeps its full text and an empty
                ' domain.
                If InStr(strTempComputerName, "\") Then strTempComputerName = Mid(strTempComputerName, InStr(strTempComputerName, "\") + 1)

                strComputerNames(intCount) = strTempComputerName
                strDomainName = String.Empty
                If InStr(strAddcomputer, "\") Then strDomainName = Mid(strAddcomputer, 1, InStr(strAddcomputer, "\") - 1)

                objDomainUserNameandPasswordInfo = New DomainUserNameandPasswordInfo
                ' The entry created on the line above is replaced by the one returned for this
                ' host, so each list item is the lookup's result.
                objDomainUserNameandPasswordInfo = GetComputerDomainNameUserNamePasswordList(strTempComputerName, Me.Handle.ToInt32, strDomainName)

                lstDomainNames.Add(objDomainUserNameandPasswordInfo)
            Next

            ' The Enumerator storage is checked for whichever back end is active before any data
            ' is collected. With any other back end, neither check runs.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                GObj_DataHandler.CheckDb("Enumerator")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                GObj_DataHandler.CheckSQLDBTables("Enumerator")
            End If
            objEnumerator.CollectFolderWithDictionary(lstDomainNames, False)

        End If
        objEnumerator = Nothing
        strComputerNames = Nothing
    End Sub

    ''' <summary>
    ''' Fills lstDomains with the distinct, non-empty "Host Name" values from
    ''' tblHostsListForObjectEnum rows whose TaskName equals strReportID. It reads from the "Power
    ''' Search" database, using ADODB for MS Access or the SQL helpers for SQL Server.
    ''' </summary>
    Private Sub LoadHostNames(ByVal strReportID As String, _
                                      ByRef lstDomains As List(Of String))
        Dim objConnection As Object = Nothing
        Dim objRecordset As Object = Nothing
        Dim pblnIsConnectionopen As Boolean = False
        Dim pblnIsRecordsetOpen As Boolean = False
        Dim strTableName As String = String.Empty


        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            objConnection = CreateObject("ADODB.Connection")
            pblnIsConnectionopen = ReportHelpers.OpenConnection(objConnection, GObj_DataHandler.DbName("Power Search"))
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            pblnIsConnectionopen = ReportHelpers.OpenDBConnectionEx(objConnection, GObj_DataHandler.SingleSQLDbName("Power Search"))
            strTableName = GObj_DataHandler.GetTableResName("Power Search")
        End If

        ' If no connection opened, including when the back end is neither Access nor SQL Server,
        ' the list is left unchanged.
        If Not pblnIsConnectionopen Then
            Exit Sub
        End If

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            objRecordset = CreateObject("ADODB.Recordset")
            pblnIsRecordsetOpen = ReportHelpers.OpenRecordSet(objRecordset, "Select * from tblHostsListForObjectEnum where [TaskName] = " & Quotes(strReportID), objConnection, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockReadOnly)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            ' On SQL Server the table name gets the resource's table prefix inside the brackets.
            ' The Access query uses the bare table name.
            pblnIsRecordsetOpen = mGlob.OpenRecordsetEx(objConnection, objRecordset, "Select * from [" & strTableName & "tblHostsListForObjectEnum] where [TaskName] = " & Quotes(strReportID))
        End If

        If pblnIsRecordsetOpen Then

            While Not objRecordset.eof
                Dim pstrHostName As String = String.Empty
                pstrHostName = objRecordset("Host Name").value
                If Not ISEmpty(pstrHostName) Then
                    ' List.Contains compares case-sensitively, so "FS01" and "fs01" would both be
                    ' added.
                    If Not lstDomains.Contains(pstrHostName) Then
                        lstDomains.Add(pstrHostName)
                    End If
                End If
                objRecordset.MoveNext()
            End While

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ReportHelpers.CloseRecordset(objRecordset, True)
            Else
                ReportHelpers.CloseRecordsetEx(objRecordset)
            End If

        End If

        ' The connection is closed whether or not the recordset opened, using the close helper
        ' that matches the back end.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            ReportHelpers.CloseConnection(objConnection)
        Else
            ReportHelpers.CloseDBConnectionEx(objConnection)
        End If

    End Sub

#Region "Share Enumeration"

    ''' <summary>
    ''' Returns True as soon as one host has no tblStatus row for this report, and False for an
    ''' empty list or when every host has a row. The result decides whether enumeration runs.
    ''' </summary>
    Private Function AnyReportMissing(ByRef lstcomputer As List(Of String), ByRef strRecordSetName As String, ByRef SDB As String, ByVal TableprefixName As String) As Boolean
        Dim strSQL As String = String.Empty
        Dim blnHasData As Boolean = False
        ' Drops everything up to the first hyphen, so "Reports-Enumeration-Shares" becomes
        ' "Enumeration-Shares", which is the ReportName value matched in tblStatus.
        Dim strTblStatus As String = Mid(strRecordSetName, InStr(strRecordSetName, "-") + 1)
        If lstcomputer.Count > 0 Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ' For MS Access the table prefix is cleared, so the query reads plain [tblStatus].
                TableprefixName = String.Empty
            End If
            For Each value As String In lstcomputer
                Dim computerName As String
                ' "CORP\FS01" gives "FS01". Without a backslash the first character is dropped
                ' instead, so "XFS01" gives "FS01". The name is then matched in Src as "\\FS01".
                If InStr(value, "\") Then
                    computerName = Mid(value, InStr(value, "\") + 1)
                Else
                    computerName = Mid(value, 2)
                End If

                strSQL = "Select * from [" & TableprefixName & "tblStatus]where [Src] = " & Quotes("\\" & computerName) & "  And [ReportName] = " & Quotes(strTblStatus)

                ' The first host without data ends the loop, so the remaining hosts are not
                ' queried.
                If Not ReportHelpers.HasData(strSQL, SDB) Then
                    blnHasData = True
                    Exit For
                End If
            Next
        End If
        AnyReportMissing = blnHasData
    End Function


#End Region

#End Region

End Class
End Namespace
