' Fills a WinForms TreeView with saved scan profiles, nesting each profile's domains and each
' domain's computers under a "SCANROOTSlash" header node. It also loads the account names stored
' for a task and report into a DataGridView. The tree routine gets profile names from
' GetSavedProfiles, then asks ComputerBrowser.AppHelpers for each profile's domains and, for each
' domain, its computers. Each node is added only when its key is missing, so a repeated call adds
' only what is new. It sets the module-level Processing flag, clears DomainProfileName, and blocks
' drawing with LockWindowUpdate until its Finally block. The grid routine picks the MS Access
' helpers or the other backend's helpers for each open, query and close.
Imports NTFSSecurityManagementSuiteCommon

Namespace NtfsSecurityReports
Partial Module ReportHelpers

    ''' <summary>
    ''' Builds up to three parts: an optional root from AddRootTreeNode, the header, and profile
    ''' &gt; domain &gt; computer nodes under the header. Profile, domain and computer nodes are
    ''' added only when ABWithRoot is False; with ABWithRoot True every profile is still queried but
    ''' nothing is added below the header. Example: profile "P1" with domain "D1" holding "PC1" and
    ''' "PC2" gives SCANROOTSlash &gt; P1 &gt; D1 &gt; PC1, PC2. Each node's key equals its text.
    ''' </summary>
    Public Sub FillTreeWithScanProfileComputersWithDomains(ByRef ATTreeView As System.Windows.Forms.TreeView, _
                                                   ByRef ABOnlyDomains As Boolean, _
                                                   Optional ByRef ABWithRoot As Boolean = True, _
                                                   Optional ByRef AStr_SelPict As String = "computers", _
                                                   Optional ByRef AB_Forced As Boolean = False, _
                                                   Optional ByRef ShowLine As Boolean = False, _
                                                   Optional ByRef IsCompareACL As Boolean = False, _
                                                   Optional ByRef Modifypermissions As Boolean = False, _
                                                   Optional ByVal blnNotAddShareNode As Boolean = False, _
                                                   Optional ByVal blnDomainSelection As Boolean = False, _
                                                   Optional ByVal blnAddNewProfile As Boolean = False)
        Dim tmpNode As New System.Windows.Forms.TreeNode
        Dim ProfileNode As New System.Windows.Forms.TreeNode
        Dim AddedNode As System.Windows.Forms.TreeNode
        ' The arrays are late-bound Objects; they are filled by reference by the lookup helpers
        ' and read with UBound and index calls.
        Dim TmpScanProfilesArr As Object
        Dim TmpDomainsArr As Object
        Dim TmpDomainName As Object
        Dim TmpComputersArr As Object
        Dim TmpComputerName As Object
        Dim TmpScanProfileName As String
        ' Because this counter is a Short, the profile loop can reach indexes only up to 32,767.
        Dim ScanProfilesCnt As Short
        Dim DomainsCnt As Integer
        Dim ComputerCnt As Integer
        Dim MyComputerNode As System.Windows.Forms.TreeNode

        System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor
        ATTreeView.Refresh()

        ' Drawing of the whole form is blocked before the Try. The Finally block lifts it and
        ' restores the cursor, so an exception while filling cannot leave the window locked.
        LockWindowUpdate(CInt(ATTreeView.FindForm.Handle.ToInt32))      'disable window update
        Try
        TmpScanProfilesArr = Nothing
        ' Processing stays True while the tree is being filled and is set back to False when
        ' the sub ends, even if filling the tree fails.
        Processing = True
                ' With AB_Forced every existing node is cleared, including root and header.
                ' Otherwise existing nodes stay, and the ContainsKey checks below add only what is
                ' missing.
                If AB_Forced Then
                    ATTreeView.Nodes.Clear()
                End If
                ATTreeView.ImageList = MainForm.img16by16
                If ABWithRoot Then

                    ' AddRootTreeNode fills tmpNode by reference, and the styling below runs only
                    ' when it returns True.
                    If AddRootTreeNode(ATTreeView, GObj_DataHandler.GStr_Resource, tmpNode, "net") Then
                        If ATTreeView.FindForm.Name = "frmChooseComputers" Then
                            tmpNode.Text = "Enterprise"
                        End If
                        tmpNode.ForeColor = System.Drawing.SystemColors.Highlight
                        tmpNode.NodeFont = New System.Drawing.Font(System.Windows.Forms.Control.DefaultFont, System.Drawing.FontStyle.Bold)
                        ' Reassigning Text after switching to a bold NodeFont makes the TreeView
                        ' measure the label again, so the bold text is not clipped.
                        tmpNode.Text = tmpNode.Text & String.Empty
                    End If
                End If

                'show computer profiles "scan profiles"
                DomainProfileName = String.Empty
                ' The header is created only when ShowLine is True. Every later access goes
                ' through Nodes("SCANROOTSlash"), so it relies on the header already being in the
                ' tree.
                If ShowLine Then
                    If Not ATTreeView.Nodes.ContainsKey("SCANROOTSlash") Then
                        ATTreeView.Nodes.Add("SCANROOTSlash", "Scan Profiles (Computers)")
                        ATTreeView.Nodes("SCANROOTSlash").ImageKey = "dots"
                        ATTreeView.Nodes("SCANROOTSlash").SelectedImageKey = "dots"
                        ATTreeView.Nodes("SCANROOTSlash").NodeFont = New System.Drawing.Font("Tahoma", CSng(8.0), System.Drawing.FontStyle.Bold)
                        ATTreeView.Nodes("SCANROOTSlash").Text = ATTreeView.Nodes("SCANROOTSlash").Text & String.Empty
                    End If
                End If

                ' GetSavedProfiles fills TmpScanProfilesArr by reference. A Nothing array means
                ' there are no saved profiles, and then the only entry added is "Add new profile".
                If GetSavedProfiles(TmpScanProfilesArr) Then

                    'check if no scanprofiles exists
                    If TmpScanProfilesArr Is Nothing Then
                        ' This entry gets no Tag. The block after the Else then finds the key
                        ' present and skips it, so on this path "Add new profile" carries no "File
                        ' Server Profile" tag, unlike on the other two paths.
                        If Not ATTreeView.Nodes("SCANROOTSlash").Nodes.ContainsKey("SCANROOTempty") Then
                            ATTreeView.Nodes("SCANROOTSlash").Nodes.Add("SCANROOTempty", "Add new profile")
                            ATTreeView.Nodes("SCANROOTSlash").Nodes("SCANROOTempty").ImageKey = "dots"
                            ATTreeView.Nodes("SCANROOTSlash").Nodes("SCANROOTempty").SelectedImageKey = "dots"
                            ATTreeView.Nodes("SCANROOTSlash").Nodes("SCANROOTempty").ForeColor = Color.Blue
                            ATTreeView.Nodes("SCANROOTSlash").Nodes("SCANROOTempty").NodeFont = New System.Drawing.Font("Tahoma", CSng(8.0), System.Drawing.FontStyle.Underline)
                        End If
                    Else

                    For ScanProfilesCnt = 0 To UBound(TmpScanProfilesArr)

                        'reset information
                        TmpDomainsArr = Nothing
                        ' Clearing the outputs for every profile stops values from the previous
                        ' profile carrying over when a lookup leaves them unfilled.
                        TmpComputersArr = Nothing
                        TmpDomainName = Nothing
                        TmpComputerName = Nothing
                        TmpScanProfileName = String.Empty

                        'get this scan profile name
                        TmpScanProfileName = TmpScanProfilesArr(ScanProfilesCnt)

                        'get this scan profile's domain name(s)
                        If ComputerBrowser.AppHelpers.GetDomainListForScanProfile(TmpScanProfileName, TmpDomainsArr, TmpDomainName, CurrentPath(), CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log")) Then
                            'check if scanprofile domain present
                            If Not IsNothing(TmpDomainsArr) Then
                                'at least one scan profile domain entry present
                                For DomainsCnt = 0 To UBound(TmpDomainsArr)

                                    'get this scan profile's domain's computer name(s)
                                    If ComputerBrowser.AppHelpers.GetComputerListForScanProfile(TmpScanProfileName, TmpDomainsArr(DomainsCnt), TmpComputersArr, TmpComputerName, CurrentPath(), CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log")) Then
                                        'chek if scanprofile computer present
                                        If Not IsNothing(TmpComputersArr) Then
                                            'at least one scan profile computer entry present
                                            For ComputerCnt = 0 To UBound(TmpComputersArr)

                                                'check if root should be scipped
                                                If Not ABWithRoot Then
                                                    'checks if already in treeview
                                                    If Not ATTreeView.Nodes("SCANROOTSlash").Nodes.ContainsKey(TmpScanProfilesArr(ScanProfilesCnt)) Then
                                                        ' The profile node uses AStr_SelPict as both its
                                                        ' image and its selected image.
                                                        ProfileNode = ATTreeView.Nodes("SCANROOTSlash").Nodes.Add(TmpScanProfilesArr(ScanProfilesCnt), TmpScanProfilesArr(ScanProfilesCnt), AStr_SelPict, AStr_SelPict)
                                                    End If


                                                    ' Domain nodes are keyed under their profile, so one
                                                    ' domain in two profiles gives two separate nodes.
                                                    ' With blnNotAddShareNode they are tagged
                                                    ' "domainname" and shown with the "unchecked1"
                                                    ' image.
                                                    If Not ATTreeView.Nodes("SCANROOTSlash").Nodes.Item(TmpScanProfilesArr(ScanProfilesCnt)).Nodes. _
                                                            ContainsKey(TmpDomainsArr(DomainsCnt)) Then
                                                        AddedNode = New System.Windows.Forms.TreeNode
                                                        AddedNode = ATTreeView.Nodes("SCANROOTSlash").Nodes(TmpScanProfilesArr(ScanProfilesCnt)).Nodes.add(TmpDomainsArr(DomainsCnt), TmpDomainsArr(DomainsCnt))
                                                        If blnNotAddShareNode = True Then
                                                            AddedNode.Tag = "domainname"
                                                            AddedNode.ImageKey = "unchecked1"
                                                            AddedNode.SelectedImageKey = "unchecked1"
                                                        End If
                                                    End If


                                                    ' Computer nodes are tagged "scanserver". With
                                                    ' IsCompareACL and Modifypermissions both False the
                                                    ' image is "unchecked1". Modifypermissions True
                                                    ' gives "greencomputers" whatever IsCompareACL is.
                                                    ' IsCompareACL True with Modifypermissions False
                                                    ' sets no image key.
                                                    If Not ATTreeView.Nodes("SCANROOTSlash").Nodes.Item(TmpScanProfilesArr(ScanProfilesCnt)). _
                                                        Nodes(TmpDomainsArr(DomainsCnt)).Nodes.ContainsKey(TmpComputersArr(ComputerCnt)) Then
                                                        MyComputerNode = New System.Windows.Forms.TreeNode
                                                        MyComputerNode = ATTreeView.Nodes("SCANROOTSlash").Nodes.Item(TmpScanProfilesArr(ScanProfilesCnt)). _
                                                            Nodes(TmpDomainsArr(DomainsCnt)).Nodes.Add(TmpComputersArr(ComputerCnt), TmpComputersArr(ComputerCnt))
                                                        MyComputerNode.Tag = "scanserver"
                                                        If IsCompareACL = False And Modifypermissions = False Then
                                                            MyComputerNode.ImageKey = "unchecked1"
                                                            MyComputerNode.SelectedImageKey = "unchecked1"
                                                        End If
                                                        If Modifypermissions = True Then
                                                            MyComputerNode.ImageKey = "greencomputers"
                                                            MyComputerNode.SelectedImageKey = "greencomputers"
                                                        End If
                                                        ' The USER_TAG child gives the computer node an
                                                        ' expand glyph and shows the searching text. It is
                                                        ' skipped when blnNotAddShareNode or
                                                        ' blnDomainSelection is True.
                                                        If blnNotAddShareNode = False And blnDomainSelection = False Then
                                                            MyComputerNode.Nodes.Add(USER_TAG, "Searching for users.....")
                                                            MyComputerNode.Nodes(USER_TAG).Tag = USER_TAG
                                                        End If
                                                    End If
                                                End If
                                            Next ComputerCnt
                                        End If
                                    End If

                                Next DomainsCnt
                            End If
                        End If

                    Next ScanProfilesCnt
                    End If
                    ' On the normal path this entry is appended after the loop, so it comes below
                    ' the profile nodes created in this call. Profiles new to a later call are
                    ' appended after it.
                    If Not ATTreeView.Nodes("SCANROOTSlash").Nodes.ContainsKey("SCANROOTempty") Then
                        ATTreeView.Nodes("SCANROOTSlash").Nodes.Add("SCANROOTempty", "Add new profile")
                        ATTreeView.Nodes("SCANROOTSlash").Nodes("SCANROOTempty").Tag = "File Server Profile"
                        ATTreeView.Nodes("SCANROOTSlash").Nodes("SCANROOTempty").ImageKey = "dots"
                        ATTreeView.Nodes("SCANROOTSlash").Nodes("SCANROOTempty").SelectedImageKey = "dots"
                        ATTreeView.Nodes("SCANROOTSlash").Nodes("SCANROOTempty").ForeColor = Color.Blue
                        ATTreeView.Nodes("SCANROOTSlash").Nodes("SCANROOTempty").NodeFont = New System.Drawing.Font("Tahoma", CSng(8.0), System.Drawing.FontStyle.Underline)
                    End If

                Else
                    ' When GetSavedProfiles returns False, the entry is added only if the array is
                    ' Nothing. A False result with a filled array adds no profile nodes at all.
                    If TmpScanProfilesArr Is Nothing Then
                        If Not ATTreeView.Nodes("SCANROOTSlash").Nodes.ContainsKey("SCANROOTempty") Then
                            ATTreeView.Nodes("SCANROOTSlash").Nodes.Add("SCANROOTempty", "Add new profile")
                            ATTreeView.Nodes("SCANROOTSlash").Nodes("SCANROOTempty").Tag = "File Server Profile"
                            ATTreeView.Nodes("SCANROOTSlash").Nodes("SCANROOTempty").ImageKey = "dots"
                            ATTreeView.Nodes("SCANROOTSlash").Nodes("SCANROOTempty").SelectedImageKey = "dots"
                            ATTreeView.Nodes("SCANROOTSlash").Nodes("SCANROOTempty").ForeColor = Color.Blue
                            ATTreeView.Nodes("SCANROOTSlash").Nodes("SCANROOTempty").NodeFont = New System.Drawing.Font("Tahoma", CSng(8.0), System.Drawing.FontStyle.Underline)
                        End If
                    End If
                End If


        ' With a root, the root is expanded and selected. Without one, the header is expanded, or,
        ' when blnAddNewProfile is set, tmpNode is selected. In that case tmpNode is still the
        ' node created at the start, because AddRootTreeNode runs only when ABWithRoot is True.
        If ABWithRoot Then
            If Not (tmpNode Is Nothing) Then
                tmpNode.Expand()
                ATTreeView.SelectedNode = tmpNode
            End If
        Else
            If blnAddNewProfile = False Then
                If ATTreeView.Nodes.ContainsKey("SCANROOTSlash") Then
                    ATTreeView.Nodes("SCANROOTSlash").Expand()
                 End If
            Else
                ATTreeView.SelectedNode = tmpNode
            End If
        End If
        Finally
        Processing = False

        ' Passing 0 lifts the drawing lock taken before the Try.
        LockWindowUpdate(0&)        're-enable window update
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Appends one row to objListView for each new account name in tblAccountsList that matches
    ''' strTaskName and strReportID. It never clears rows already there. strResName is spliced into
    ''' the table name only on the non-Access backend. If the connection cannot be opened, nothing
    ''' is added or logged.
    ''' </summary>
    Public Sub LoadAccountsListForScanProfilePowerExport(ByRef objListView As System.Windows.Forms.DataGridView, ByVal strTaskName As String, ByVal strReportID As String, ByVal strDBName As String, ByVal strResName As String)
        Dim mRet As Boolean
        Dim MyRow As Integer
        Dim mDB As Object = Nothing
        Dim mRs As Object = Nothing
        mRet = False
        Dim blnRs As Boolean = False

        Try
            ' For Access, a late-bound ADODB.Connection is created here before opening. The other
            ' backend passes the still-Nothing mDB to OpenDBConnectionEx.
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                mDB = CreateObject("ADODB.Connection")
                mRet = OpenConnection(mDB, strDBName)
            Else
                mRet = OpenDBConnectionEx(mDB, strDBName)
            End If
            If mRet = True Then
                'Open RecordSet
                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    mRs = CreateObject("ADODB.Recordset")
                    ' Both values pass through Quotes before being joined into the SQL text.
                    ' Forward-only means the loop reads each row once, in order.
                    blnRs = OpenRecordSet(mRs, "Select * from [tblAccountsList] where [TaskName]=" & Quotes(strTaskName) & " and [Reportid]= " & Quotes(strReportID), mDB, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    ' The table name is GetSQLTablesName() followed by strResName and
                    ' "tblAccountsList", in one bracketed name; for example, prefix "A" and
                    ' strResName "B" give [ABtblAccountsList].
                    blnRs = NTFSSecurityManagementSuiteCommon.mGlob.OpenRecordsetEx(mDB, mRs, "Select * from [" + NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + strResName + "tblAccountsList] where [TaskName]=" & Quotes(strTaskName) & " and [Reportid]= " & Quotes(strReportID))
                End If

                If blnRs = True Then
                    'Fetch records
                    Do Until mRs.Eof
                        ' A name is skipped when ListItemPresentBR reports it already in the grid,
                        ' or when it equals "Same as parent" ignoring case, so "SAME AS PARENT" is
                        ' skipped too. Each added row is in the grid before the next check.
                        If ListItemPresentBR(objListView, mRs("Account Name").Value) = False And String.Equals(mRs("Account Name").Value, "Same as parent", StringComparison.InvariantCultureIgnoreCase) = False Then

                            MyRow = objListView.Rows.Add()

                            objListView.Rows(MyRow).Cells(0).Value = mRs("Account Name").Value
                            ' Column 1 is left empty. Column 2 holds "Remove", styled blue and
                            ' underlined.
                            objListView.Rows(MyRow).Cells(2).Value = "Remove"
                            objListView.Rows(MyRow).Cells(2).Style.ForeColor = Color.Blue
                            objListView.Rows(MyRow).Cells(2).Style.Font = New System.Drawing.Font("Arial", CSng(8.0), System.Drawing.FontStyle.Underline)
                        End If
                        ' MoveNext runs for skipped rows too, so the loop always moves on toward
                        ' Eof.
                        mRs.MoveNext()
                    Loop
                    ' The recordset is closed before the connection, each with the helper for the
                    ' current backend.
                    If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(mRs)
                    Else
                        CloseRecordsetEx(mRs)
                    End If

                End If
                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(mDB)
                Else
                    CloseDBConnectionEx(mDB)
                End If
            End If
        Catch ex As Exception
            ' Errors are logged and not rethrown. Rows added before the failure stay in the grid,
            ' and a recordset or connection opened before the failure is closed here.
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(CInt(Err.Number), Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "LoadAccountsListForScanProfilePowerExport")
            ' blnRs and mRet decide which closes run in this handler. Both stay True after the
            ' normal closes in the Try.
            If blnRs = True Then
                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseRecordset(mRs)
                Else
                    CloseRecordsetEx(mRs)
                End If
            End If
            If mRet = True Then
                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(mDB)
                Else
                    CloseDBConnectionEx(mDB)
                End If
            End If
        End Try
    End Sub
End Module
End Namespace
