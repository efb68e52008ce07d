' Fills the report wizard's criteria trees, counts checked nodes to enable or disable the wizard's
' buttons, and turns the user's choices into the report-selection object and saved configuration
' rows. LoadCriteriaTrees fills tvwCriteria1 from an NTFSAuditorManager.Reports object, and fills
' tvwCriteria2 as well for report keys numbered 100 or less. The AfterCheck handlers then keep
' _criteria1CheckedCount and _criteria2CheckedCount in step and set cmdCancel. GetTreeElements
' gathers servers from ReportGrid and from the checked account nodes, looks up their credentials,
' and calls SaveReportSelections to write rows to the Access or SQL Server config table; it then
' fills _reportSelection and closes the form. LoadCriteriaTrees and GetTreeElements both set the
' shared data handler's GStr_Tab to "Reports-" plus the report key before they query the Reports
' object.
Imports NTFSSecurityManagementSuiteCommon
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmBRWizard
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Writes the wizard's choices as rows of the report config table, each row carrying ReportID.
    ''' With Flag set, it adds one Name row per checked first-criteria node and one Detail row per
    ''' checked node of the second list. In every case Detail1 server rows follow, taken from
    ''' Servers when that is given and from ReportGrid otherwise. Nothing is written if the
    ''' connection does not open.
    ''' </summary>
    Private Sub SaveReportSelections(ByRef ReportID As String, ByRef Flag As Boolean, Optional ByRef Servers As Object = Nothing)
        Dim rs As Object = Nothing
        Dim grp As Short
        Dim dbcn As Object = Nothing
        Dim NoOfFields As Short
        Dim nd As TreeView

        Dim isOpened As Boolean

        ' The backend chooses how the connection opens and, further down, the table name and the
        ' close helpers. For any other backend isOpened stays False and nothing is written.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            dbcn = CreateObject("ADODB.Connection")
            isOpened = NtfsSecurityReports.ReportHelpers.OpenConnection(dbcn, NtfsSecurityReports.StartupModule.GObj_DataHandler.DbName("Reports"))

        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            If NtfsSecurityReports.ReportHelpers.OpenDBConnectionEx(dbcn, ADConnectionManager.GetSQLDBName()) Then
                isOpened = True
            End If
        End If

        If isOpened Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                rs = CreateObject("ADODB.Recordset")
                NtfsSecurityReports.ReportHelpers.OpenRecordSet(rs, "select * from tblReportConfig", dbcn, NtfsSecurityReports.ReportHelpers.CursorTypes.adOpenDynamic, NtfsSecurityReports.ReportHelpers.LockTypes.adLockPessimistic)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                ' On SQL Server the table name carries the prefix returned by GetSQLTablesName, so
                ' a prefix "ABC_" gives [ABC_BRtblReportConfig].
                mGlob.OpenRecordsetEx(dbcn, rs, "select * from [" & ADConnectionManager.GetSQLTablesName() & "BRtblReportConfig]")
            End If
            If Flag Then
                For grp = 0 To tvwCriteria1.Nodes.Count - 1
                    If tvwCriteria1.Nodes(grp).Checked Then
                        rs.AddNew()
                        rs("Name") = tvwCriteria1.Nodes(grp).Text
                        rs("ReportID") = ReportID
                        rs.Update()
                    End If
                Next

                ' ReportID must be "Report" followed by a number in Short range, because the
                ' remainder is converted implicitly: "Report105" gives 105 and "Report12" gives
                ' 12.
                NoOfFields = Replace(ReportID, "Report", "")

                ' Keys up to 100 take their details from tvwCriteria2 and higher keys from
                ' tvwAccounts, the same split LoadCriteriaTrees uses to hide the second list.
                If NoOfFields <= 100 Then
                    nd = tvwCriteria2
                Else
                    nd = tvwAccounts
                End If

                For grp = 0 To nd.Nodes.Count - 1
                    If nd.Nodes(grp).Checked Then
                        rs.AddNew()
                        If NoOfFields <= 100 Then
                            rs("Detail") = nd.Nodes(grp).Text
                        Else
                            ' Tagged account nodes keep only the text after the first backslash,
                            ' so "CORP\Admins" becomes "Admins". With no backslash, InStr gives 0
                            ' and Mid returns the whole text.
                            If nd.Nodes(grp).Tag = "" Then
                                rs("Detail") = nd.Nodes(grp).Text
                            Else
                                rs("Detail") = Mid(nd.Nodes(grp).Text, InStr(nd.Nodes(grp).Text, "\") + 1)
                            End If
                        End If
                        rs("ReportID") = ReportID
                        rs.Update()
                    End If
                Next
            End If


            ' Without a Servers array, each ReportGrid row becomes a Detail1 row except the "Click
            ' here to add servers" placeholder, which is matched ignoring case.
            If IsNothing(Servers) Then
            For Each grpdrw As DataGridViewRow In ReportGrid.Rows
                Dim rptid As String = grpdrw.Cells(0).Value
                If Not String.Equals("Click here to add servers", rptid, StringComparison.InvariantCultureIgnoreCase) Then
                    rs.AddNew()
                    rs("Detail1") = rptid
                    rs("ReportID") = ReportID
                    rs.Update()
                End If
            Next
            Else
            ' Empty entries are skipped. Every backslash is stripped, so "\\FS01" is stored as
            ' "FS01".
            For grp = 0 To UBound(Servers)
                If Servers(grp) <> "" Then
                    rs.AddNew()
                    rs("Detail1") = Replace(Servers(grp), "\", "")
                    rs("ReportID") = ReportID
                    rs.Update()
                End If
            Next
            End If
            ' Closing uses the helper pair that matches the backend that opened the connection.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                NtfsSecurityReports.ReportHelpers.CloseRecordset(rs, True)
                NtfsSecurityReports.ReportHelpers.CloseConnection(dbcn)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                NtfsSecurityReports.ReportHelpers.CloseRecordsetEx(rs)
                NtfsSecurityReports.ReportHelpers.CloseDBConnectionEx(dbcn)
            End If

        End If
    End Sub


    ''' <summary>
    ''' Collects servers, credentials and account groups for the selected report into
    ''' _reportSelection, then closes the form. Under On Error Resume Next a failing statement is
    ''' skipped and the rest of the method still runs.
    ''' </summary>
    Public Sub GetTreeElements()
        On Error Resume Next
        Dim strUser() As String = New String(0) {}
        Dim Flg As Boolean
        Dim lcntr As Short
        Dim lcntr1 As Short
        Dim TrimServer As String
        Dim Grps() As String = Nothing
        Dim strSvrUNames As String
        Dim strServer As String
        Dim strTag As String
        Dim dictDomains As New System.Collections.Generic.Dictionary(Of String, String)


        Dim DomUName As String = Nothing
        Dim DomPlainPass As String = Nothing
        Dim strQualifiedServerName As String

        Dim varDUserNam, varDPassword, varSUsernams, varSPassword  As Object
        Dim varServers As Object = Nothing
        Dim varDomains As Object = Nothing

        varDUserNam = Nothing
        varDPassword = Nothing
        varSUsernams = Nothing
        varSPassword = Nothing

        ' Rows are read only when the grid holds more than one row, and the placeholder row is
        ' skipped. Each server is keyed as "\\" plus the cell text with the row's Tag as its
        ' value, and a repeated server keeps its first Tag.
        If ReportGrid.Rows.Count > 1 Then
            For Each dr As DataGridViewRow In ReportGrid.Rows
                If Not dr.Cells(0).Value = "Click here to add servers" Then
                    If Not dictDomains.ContainsKey("\\" & dr.Cells(0).Value) Then
                        dictDomains.Add("\\" & dr.Cells(0).Value, dr.Tag)
                    End If
                End If
            Next
        End If

        If dictDomains.Count > 0 Then
            For Each strQualifiedServerName In dictDomains.Keys
                ' _checkedChildCount is not reset, so counting continues from its value on entry.
                ' Each pass grows the arrays to _checkedChildCount+1 slots and fills slot
                ' _checkedChildCount-1. Starting from 0, the first server lands in slot 0 of a
                ' two-slot array and the top slot stays empty.
                _checkedChildCount = _checkedChildCount + 1
                ReDim Preserve varServers(_checkedChildCount)
                strServer = strQualifiedServerName.TrimStart(New Char() {"\"c})

                ReDim Preserve varSUsernams(_checkedChildCount)
                ReDim Preserve varSPassword(_checkedChildCount)

                DomUName = String.Empty
                DomPlainPass = String.Empty
                strTag = String.Empty

                varServers(_checkedChildCount - 1) = strQualifiedServerName
                ' Credentials are looked up first by the row's Tag. If the user name or password
                ' comes back empty, they are looked up again by the bare server name, which is
                ' "FS01" for "\\FS01".
                dictDomains.TryGetValue(strQualifiedServerName, strTag)
                ADConnectionManager.GetUserNamePasswordForDomain(strTag, DomUName, DomPlainPass)
                If String.IsNullOrEmpty(DomUName) Or String.IsNullOrEmpty(DomPlainPass) Then
                    ADConnectionManager.GetUserNamePasswordForDomain(strServer, DomUName, DomPlainPass)
                End If
                varSUsernams(_checkedChildCount - 1) = DomUName
                varSPassword(_checkedChildCount - 1) = DomPlainPass
            Next 'Next server
        End If

        Dim objColl As Object = New NTFSAuditorManager.Reports
        objColl.GObj_DataHandler = NtfsSecurityReports.StartupModule.GObj_DataHandler
        ' GStr_Tab must name this report before the Reports object is queried, as in
        ' LoadCriteriaTrees.
        NtfsSecurityReports.StartupModule.GObj_DataHandler.GStr_Tab = "Reports-" & _reportSelection.ReportKey

        Flg = objColl.IsCriteriaRequiredToCollect(_reportSelection.ReportKey)
        If Flg Then ' Is list required to store ourself on database?
            lcntr1 = 0
            For lcntr = 0 To tvwAccounts.Nodes.Count - 1
                TrimServer = ""
                If tvwAccounts.Nodes(lcntr).Checked Then
                    ' Grps is indexed by node position, so unchecked nodes leave Nothing slots and
                    ' the array ends one slot past the last checked node.
                    ReDim Preserve Grps(lcntr + 1)
                    strSvrUNames = tvwAccounts.Nodes(lcntr).Tag
                    If strSvrUNames = "" Then
                        TrimServer = tvwAccounts.Nodes(lcntr).Text
                    Else
                        TrimServer = Mid(tvwAccounts.Nodes(lcntr).Text, InStr(tvwAccounts.Nodes(lcntr).Text, "\") + 1)
                    End If
                    ' Untagged nodes are stored as ".." plus their text. Tagged nodes are stored
                    ' as the Tag plus the text after the backslash, so Tag "D" with "CORP\Admins"
                    ' gives "DAdmins".
                    Grps(lcntr) = IIf(strSvrUNames = "", ".." & TrimServer, strSvrUNames & TrimServer)

                    ' The first character of the Tag picks the kind: "D" means a domain entry and
                    ' "S" a server entry, while other tags only add to Grps. The counters are
                    ' reset for each such node, so after the loop they reflect only the last
                    ' domain or server node handled.
                    If Strings.Left(strSvrUNames, "1") = "D" Then ' Check if domains selected
                        _checkedGroupCount = 0
                        _checkedChildCount = 0
                        ' The domain is the text before the first backslash. If a domain
                        ' controller name comes back, it is saved as the single server "\\" plus
                        ' that name; otherwise the domain name itself becomes the one saved entry
                        ' and is counted as a domain.
                        strUser(0) = Mid(tvwAccounts.Nodes(lcntr).Text, 1, InStr(tvwAccounts.Nodes(lcntr).Text, "\") - 1)
                        strUser(0) = GetDomainControllerName(strUser(0))
                        If Len(Trim(strUser(0))) <> 0 Then
                            _checkedChildCount = 1
                            ' ReDim without Preserve replaces the server list built from the grid
                            ' above, so varServers then holds only this entry.
                            ReDim varServers(0)
                            varServers(0) = "\\" & strUser(0)
                            ' With Flag False, SaveReportSelections writes only Detail1 rows for
                            ' this entry.
                            SaveReportSelections(_reportSelection.ReportKey, False, varServers)
                        Else
                            _checkedGroupCount = 1
                            _checkedChildCount = 0
                            ReDim varDomains(_checkedGroupCount)
                            varDomains(0) = Mid(tvwAccounts.Nodes(lcntr).Text, 1, InStr(tvwAccounts.Nodes(lcntr).Text, "\") - 1)
                            SaveReportSelections(_reportSelection.ReportKey, False, varDomains)
                        End If
                    ElseIf Strings.Left(strSvrUNames, "1") = "S" Then ' If server selected
                        _checkedGroupCount = 0
                        _checkedChildCount = 1
                        ReDim varServers(0)
                        varServers(0) = "\\" & Mid(tvwAccounts.Nodes(lcntr).Text, 1, InStr(tvwAccounts.Nodes(lcntr).Text, "\") - 1)
                        SaveReportSelections(_reportSelection.ReportKey, False, varServers)
                    End If
                    lcntr1 += 1
                End If
            Next

            ' If no account node was checked, Grps stays Nothing, _reportSelection is left as it
            ' was and the form stays open.
            If Grps IsNot Nothing Then
                _reportSelection.DomainCounter = CStr(_checkedGroupCount)
                _reportSelection.ServerCounter = CStr(_checkedChildCount)
                _reportSelection.GroupsRequired = True
                _reportSelection.DomainList = varDomains
                _reportSelection.ServerList = varServers
                _reportSelection.GroupsList = Grps
                _reportSelection.IsDialogCancelled = False

                ' The domain credential lists are never filled in this method and are passed on as
                ' Nothing.
                _reportSelection.DomainUserNameList = varDUserNam
                _reportSelection.DomainPasswordList = varDPassword

                _reportSelection.ServerUserNameList = varSUsernams
                _reportSelection.ServerPasswordList = varSPassword

                NtfsSecurityReports.ReportHelpers.LockWindowUpdate(0)
                Close()
            End If
        Else
            ' When the report needs no group list, the server lists and credentials gathered from
            ' the grid are handed over and the form closes whatever is checked in the account
            ' tree.
            _reportSelection.DomainCounter = CStr(_checkedGroupCount)
            _reportSelection.ServerCounter = CStr(_checkedChildCount)
            _reportSelection.DomainUserNameList = varDUserNam
            _reportSelection.DomainPasswordList = varDPassword
            _reportSelection.ServerUserNameList = varSUsernams
            _reportSelection.ServerPasswordList = varSPassword
            _reportSelection.GroupsRequired = False
            _reportSelection.DomainList = varDomains
            _reportSelection.ServerList = varServers
            _reportSelection.GroupsList = Grps
            _reportSelection.IsDialogCancelled = False

            NtfsSecurityReports.ReportHelpers.LockWindowUpdate(0)
            Close()
        End If
        ' Runs on every path, including after Close, and copies the Reports object's MergeColumn2
        ' flag into the startup module.
        NtfsSecurityReports.StartupModule.gblnSortColumn2 = objColl.MergeColumn2
        objColl = Nothing
        System.Windows.Forms.Cursor.Current = Cursors.Default
        Erase varServers
        Erase varDomains
    End Sub

    ''' <summary>
    ''' Empties a VB Collection by always removing item 1, because Collection indexes start at 1 and
    ''' the remaining items shift down. It then clears the caller's reference through ByRef, and a
    ''' Nothing argument is ignored.
    ''' </summary>
    Private Sub ClearCollection(ByRef Col As Microsoft.VisualBasic.Collection)
        If Col Is Nothing Then Exit Sub
        While Col.Count > 0
            Col.Remove(1)
        End While
        Col = Nothing
    End Sub
    Private Sub ReservedStub(ByRef flg As Boolean)
    End Sub

    ''' <summary>
    ''' Rebuilds both criteria trees for the current report key. Checking the first node of a filled
    ''' tree raises AfterCheck, which updates the counters. GetCriteria1, and GetCriteria2 when it
    ''' is used, must return at least one item so that Nodes(0) exists.
    ''' </summary>
    Private Sub LoadCriteriaTrees()
        tvwCriteria1.Nodes.Clear()
        tvwCriteria2.Nodes.Clear()

        Dim flag As Boolean
        Dim cnt1 As Short
        Dim cnt2 As Short
        Dim objColl As Object = New NTFSAuditorManager.Reports
        Dim strCriteriaArray() As String

        objColl.GObj_DataHandler = NtfsSecurityReports.StartupModule.GObj_DataHandler
        NtfsSecurityReports.StartupModule.GObj_DataHandler.GStr_Tab = "Reports-" & _reportSelection.ReportKey
        strCriteriaArray = VB6.CopyArray(objColl.GetCriteria1())

        For cnt1 = 0 To UBound(strCriteriaArray)
            tvwCriteria1.Nodes.Add(strCriteriaArray(cnt1))
        Next
        strCriteriaArray = Nothing
        frCriteria1.Text = objColl.GetCriteria1Caption
        tvwCriteria1.Nodes(0).Checked = True

        ' Report keys numbered above 100 never show the second list, which matches
        ' SaveReportSelections reading their details from tvwAccounts instead.
        cnt2 = Replace(_reportSelection.ReportKey, "Report", "")

        If (cnt2 > 100) Then
            SetCriteria2Visible(False)
            objColl = Nothing
            Exit Sub
        End If


        ' For keys up to 100, the Reports object decides whether the second list is shown and
        ' filled.
        flag = objColl.IsCriteria2Required(_reportSelection.ReportKey)
        SetCriteria2Visible(flag)

        If flag Then
            strCriteriaArray = VB6.CopyArray(objColl.GetCriteria2())
            For cnt1 = 0 To UBound(strCriteriaArray)
                tvwCriteria2.Nodes.Add(strCriteriaArray(cnt1))
            Next
            frCriteria2.Text = objColl.GetCriteria2Caption
            tvwCriteria2.Nodes(0).Checked = True
        End If

        objColl = Nothing
    End Sub

    Private Sub SetCriteria2Visible(ByVal flag As Boolean)
        frCriteria2.Visible = flag
        tvwCriteria2.Visible = flag
    End Sub

    ''' <summary>
    ''' Recounts from zero, giving the AfterCheck handlers a correct base to adjust one step at a
    ''' time.
    ''' </summary>
    Private Sub CountCriteria1Checked()
        _criteria1CheckedCount = 0

        Dim lcntr11 As Short
        For lcntr11 = 0 To tvwCriteria1.Nodes.Count - 1
            If tvwCriteria1.Nodes(lcntr11).Checked Then
                _criteria1CheckedCount = _criteria1CheckedCount + 1
            End If
        Next
    End Sub

    ''' <summary>
    ''' Always stores into _criteria2CheckedCount, whichever tree is passed, so it serves both
    ''' tvwCriteria2 and tvwAccounts, whose handlers share that counter.
    ''' </summary>
    Private Sub CountCheckedNodes(ByRef TreeVw As TreeView)
        _criteria2CheckedCount = 0

        Dim ll As Short
        For ll = 0 To TreeVw.Nodes.Count - 1
            If TreeVw.Nodes(ll).Checked Then
                _criteria2CheckedCount = _criteria2CheckedCount + 1
            End If
        Next
    End Sub

    ''' <summary>
    ''' The button is enabled only while at least one first-criteria node is checked and, when the
    ''' second list is visible, at least one of its nodes too. For example, counts of 2 and 0 with
    ''' the list visible disable it.
    ''' </summary>
    Private Sub UpdateCancelButtonState()
        cmdCancel.Enabled = (_criteria1CheckedCount > 0)
        If tvwCriteria2.Visible Then cmdCancel.Enabled = (_criteria1CheckedCount > 0) And (_criteria2CheckedCount > 0)
    End Sub

    ''' <summary>
    ''' Moves the shared second counter by one for each check change. For the account tree, the
    ''' button depends on that count alone.
    ''' </summary>
    Private Sub OnCriteria2NodeChecked(ByVal sender As Object, ByVal e As TreeViewEventArgs) Handles tvwAccounts.AfterCheck

        Dim nd As TreeNode = e.Node
        If nd.Checked Then _criteria2CheckedCount += 1 Else _criteria2CheckedCount -= 1
        cmdCancel.Enabled = (_criteria2CheckedCount > 0)
    End Sub

    ''' <summary>
    ''' Only nodes with a non-blank Tag enable cmdRemove, so untagged entries cannot be removed.
    ''' </summary>
    Private Sub OnServerNodeClicked(ByVal sender As Object, ByVal e As TreeNodeMouseClickEventArgs) Handles tvwAccounts.NodeMouseClick
        Dim nd As TreeNode = e.Node
        cmdRemove.Enabled = Len(Trim(nd.Tag)) > 0
    End Sub

    Private Sub OnCriteria1NodeChecked(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvwCriteria1.AfterCheck
        Dim nd As TreeNode = e.Node
        If nd.Checked Then _criteria1CheckedCount += 1 Else _criteria1CheckedCount -= 1
        UpdateCancelButtonState()
    End Sub

    Private Sub OnServerNodeChecked(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvwCriteria2.AfterCheck
        Dim nd As TreeNode = e.Node
        If nd.Checked Then _criteria2CheckedCount += 1 Else _criteria2CheckedCount -= 1
        UpdateCancelButtonState()
    End Sub

    Private Sub OnDomainServersUpdated(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvwDomServers.AfterCheck
        cmdCancel.Enabled = HasCheckedLeaf(tvwDomServers)
    End Sub

    ''' <summary>
    ''' A domain's servers are loaded on expansion, and only when its first child carries the
    ''' "torch" image key. The main form's status text is set during the search, and DoEvents lets
    ''' pending window messages run before the text is cleared.
    ''' </summary>
    Private Sub OnDomainNodeExpanding(ByVal sender As Object, ByVal e As TreeViewEventArgs) Handles tvwDomServers.AfterExpand
        Dim nd As TreeNode = e.Node
        If (nd.FirstNode.ImageKey = "torch") Then
            My.Forms.MainForm.msg.Text = "Searching servers in '" & nd.Text & "' domain..."

            NtfsSecurityReports.ReportHelpers.FillTreeWithComputersEX(tvwDomServers, nd, False, "unchecked", "", True)

            Application.DoEvents()
            My.Forms.MainForm.msg.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Key codes 35 to 40 are End, Home and the four arrow keys. These set _isDirty, and any other
    ''' key clears it.
    ''' </summary>
    Private Sub OnTreeKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tvwDomServers.KeyDown
        Dim keyCode As Short = e.KeyCode
        Dim shift As Short = e.KeyData \ &H10000

        Select Case keyCode
            Case 35 To 40
                _isDirty = True
            Case Else
                _isDirty = False
        End Select
    End Sub

    ''' <summary>
    ''' Enter or Space, compared by character code against the Keys values 13 and 32, toggles the
    ''' selected node through ToggleNodeCheck using a mouse-click argument with no button. The key
    ''' is then replaced by character 0 and marked handled, so the tree does not process it further.
    ''' </summary>
    Private Sub OnTreeKeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles tvwDomServers.KeyPress
        Dim keyAscii As Short = Asc(e.KeyChar)
        If keyAscii = Keys.Enter Or keyAscii = Keys.Space Then ' Enter and space
            keyAscii = 0
            _isStatusUpdating = False
            ToggleNodeCheck(tvwDomServers, New TreeNodeMouseClickEventArgs(tvwDomServers.SelectedNode, MouseButtons.None, 0, 0, 0))
        End If
        e.KeyChar = Chr(keyAscii)
        If keyAscii = 0 Then
            e.Handled = True
        End If
    End Sub
End Class
End Namespace
