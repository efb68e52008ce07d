' Stores, restores and applies host selections for the share-comparison form against either an
' Access or a SQL Server back end, and rebuilds the domain and computer tree the user picks hosts
' from. Each database method opens its own connection, picked by
' ADConnectionManager.BackEndDatabase. It deletes the old rows for its key before inserting new
' ones, and closes the recordset before the connection. gobjReportInfo is shared state:
' IsSearchReport picks the "Reports" or "Power Search" database and the key column, TempReportName
' is the task key, and AllowDomainSelection controls how the tree is filled. tvwEnterprise is the
' tree that gets filled, checked and read back.
Option Strict Off
Option Explicit On
Imports System.Windows.Forms
Imports NtfsSecurityReports
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmCompareShares
    Inherits System.Windows.Forms.Form

#Region "Private Sub"

    ''' <summary>
    ''' Replaces the saved host list for one object type. Rows matching the report (or the current
    ''' search task) and strEnumObjectType are deleted, then one row is added per entry of
    ''' objHostColl. An empty collection therefore clears the list without adding anything.
    ''' </summary>
    Private Sub AddHostsToReportDb(ByRef strEnumObjectType As String, ByRef objHostColl As List(Of String), ByVal strReportname As String)

        Dim blnrs As Boolean
        Dim ors As Object = Nothing
        Dim objcon As Object = Nothing
        Dim blnOpenConnection As Boolean
        Dim strTablesName As String = String.Empty
        Dim myvar As String
        Dim strSelectedHost As String
        Dim strlocalReportName As String

        Try

            blnOpenConnection = False
            blnrs = False

            ' For Access an ADODB connection is created here and strTablesName stays empty. For
            ' SQL Server, OpenDBConnectionEx fills objcon and GetTableResName supplies the table
            ' prefix that goes between GetSQLTablesName() and the table name.
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objcon = CreateObject("ADODB.Connection")
                If Not gobjReportInfo.IsSearchReport Then
                    blnOpenConnection = OpenConnection(objcon, GObj_DataHandler.DbName("Reports"))
                Else
                    blnOpenConnection = OpenConnection(objcon, GObj_DataHandler.DbName("Power Search"))
                End If
            ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                If Not gobjReportInfo.IsSearchReport Then
                    blnOpenConnection = OpenDBConnectionEx(objcon, GObj_DataHandler.SingleSQLDbName("Reports"))
                    strTablesName = GObj_DataHandler.GetTableResName("Reports")
                Else
                    blnOpenConnection = OpenDBConnectionEx(objcon, GObj_DataHandler.SingleSQLDbName("Power Search"))
                    strTablesName = GObj_DataHandler.GetTableResName("Power Search")
                End If
            End If

            ' If the connection fails to open, nothing is deleted or written and nothing is
            ' logged, so the caller gets no sign that the save did not happen.
            If blnOpenConnection = True Then
                strlocalReportName = strReportname
                ' Deleting first means calling this twice for the same key leaves one copy of each
                ' host, not two. Ordinary reports are keyed by [Report Name] and search reports by
                ' [TaskName] = TempReportName. The 128 passed to Execute is ADO's
                ' adExecuteNoRecords, since the delete returns no rows.
                If Not gobjReportInfo.IsSearchReport Then
                    objcon.Execute("Delete from [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTablesName & "tblHostsListForObjectEnum] where [Report Name] = " & Quotes(strlocalReportName) & " and [Enum Object Type] = " & Quotes(strEnumObjectType), , 128)
                Else
                    objcon.Execute("Delete from [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTablesName & "tblHostsListForObjectEnum] where [TaskName] = " & Quotes(gobjReportInfo.TempReportName) & " and [Enum Object Type] = " & Quotes(strEnumObjectType), , 128)
                End If

                ' "where 1=2" matches no rows, so the recordset opens empty and only supplies the
                ' column layout needed by AddNew.
                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then 'ACCESS
                    ors = CreateObject("ADODB.Recordset")
                    blnrs = OpenRecordSet(ors, "Select * from tblHostsListForObjectEnum where 1=2", objcon, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic)
                ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then 'SQL
                    blnrs = NTFSSecurityManagementSuiteCommon.mGlob.OpenRecordsetEx(objcon, ors, "Select * from [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTablesName & "tblHostsListForObjectEnum] where 1=2")
                End If

                If blnrs = True Then
                    ' strSelectedHost is the text after the first backslash: "DOM\PC1" gives
                    ' "PC1", and an entry with no backslash makes InStr return 0, so Mid starts at
                    ' 1 and keeps the whole entry. The row itself stores the full entry in [Host
                    ' Name].
                    For Each objVar As String In objHostColl
                        strSelectedHost = Nothing
                        myvar = objVar
                        strSelectedHost = Mid(myvar, InStr(myvar, "\") + 1)

                        ors.AddNew()
                        ' TaskName is set only for search reports. Report Name and Enum Object
                        ' Type are written on every row, so the delete above can match these rows
                        ' on a later call.
                        If gobjReportInfo.IsSearchReport Then
                            ors("TaskName") = gobjReportInfo.TempReportName
                        End If
                        ors("Host Name") = myvar
                        ors("Report Name") = strlocalReportName
                        ors("Enum Object Type") = strEnumObjectType
                        ors.Update()
                    Next
                    If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(ors, True)
                    Else
                        CloseRecordsetEx(ors)
                    End If


                End If
                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(objcon)
                Else
                    CloseDBConnectionEx(objcon)
                End If
            End If

        Catch ex As Exception
            ' Any failure is logged and swallowed, so the caller cannot tell a partial write from
            ' a full one. The null checks make sure only objects that were actually created get
            ' closed, recordset first.
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmEnterpriseWithShare", "AddHostsForPermissionsReportsInDB_InteractiveScanProfile")
            If ors IsNot Nothing Then
                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseRecordset(ors, True)
                Else
                    CloseRecordsetEx(ors)
                End If
            End If
            If objcon IsNot Nothing Then
                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(objcon)
                Else
                    CloseDBConnectionEx(objcon)
                End If
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Used only with SQL Server. For each root node of objTreeview, it replaces that node's
    ''' tblSchedules row, keyed by STab = node Name, with one recording strSrcName and the host
    ''' input option. It also calls SetReportHostInputOption for the tab before the insert.
    ''' </summary>
    Private Sub ApplyScanProfileToSelectedReportsSql(ByRef objTreeview As Object, ByRef enmHostInputOption As NTFSSecurityManagementSuiteCommon.mVariables.ReportHostInputOptionEnum, ByRef strSrcName As String, ByRef enmComputerListType As NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileTypeEnum)

        On Error GoTo ErrHandler
        Dim intIndex As Short
        Dim objcon As Object = Nothing
        Dim ors As Object = Nothing
        Dim strTabName As String
        Dim strTablesName As String = String.Empty
        Dim strReportLevel As String

        If OpenDBConnectionEx(objcon, GObj_DataHandler.SingleSQLDbName("TempScheduleInfo")) Then
            strTablesName = GObj_DataHandler.GetTableResName("TempScheduleInfo")
            ' objTreeview is late-bound, so Nodes and Name are resolved at run time. Only root
            ' nodes are visited, and the Short counter limits the count to 32767.
            For intIndex = 0 To objTreeview.Nodes.Count - 1
                strTabName = objTreeview.Nodes(intIndex).Name
                objcon.Execute("Delete from [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTablesName & "tblSchedules] where [STab] = " & Quotes(strTabName), , 128)
                SetReportHostInputOption(strTabName, Nothing, True, enmHostInputOption, strSrcName, enmComputerListType)
                If NTFSSecurityManagementSuiteCommon.mGlob.OpenRecordsetEx(objcon, ors, "SELECT * FROM [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTablesName & "tblSchedules] WHERE 1=2") Then
                    ors.AddNew()
                    ors("Src Name") = strSrcName
                    ' RLevel is the tab name up to its first hyphen. For "Share-2", InStr gives 6
                    ' and Mid(…, 1, 5) yields "Share". A name without a hyphen is stored whole.
                    If strTabName.Contains("-") Then
                        strReportLevel = Mid(strTabName, 1, InStr(strTabName, "-") - 1)
                    Else
                        strReportLevel = strTabName
                    End If
                    ors("RLevel") = strReportLevel
                    ors("STab") = strTabName
                    ors("Host Input Option") = enmHostInputOption
                    ors.Update()
                    ' Closing the recordset after each insert lets the next loop pass reopen the
                    ' same ors variable.
                    ors.Close()
                End If
            Next
        End If

' Reached both after a normal finish and via Resume after an error, so the recordset and the
' connection are released on both paths.
ExitHandler:
        CloseDBConnectionEx(ors)
        CloseDBConnectionEx(objcon)
        Exit Sub
ErrHandler:
        NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmEnterpriseWithShare", "ApplyScanProfileToSelectedReportsSQL")
        Resume ExitHandler
    End Sub

    ''' <summary>
    ''' Reads the hosts saved for strTaskName from the Power Search database and replays them as
    ''' checks on tvwEnterprise. Under On Error Resume Next a failing statement is skipped and
    ''' execution moves on, so a bad row does not stop the loop.
    ''' </summary>
    Private Sub RestoreCheckedHostsFromTask(ByRef objTreeview As Object, ByRef strTaskName As String)

        On Error Resume Next
        Dim blnOpenConnection As Boolean
        Dim objcon As Object = Nothing
        Dim ors As Object = Nothing
        Dim blnrs As Boolean
        Dim objNode As TreeNode = Nothing
        blnOpenConnection = False
        blnrs = False
        Dim strSQL As String
        Dim strTablesName As String = String.Empty
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Dim strHostName As String
        ' LockWindowUpdate stops the form from redrawing while many nodes are expanded and
        ' toggled. It is released with LockWindowUpdate(0) at the end, which still runs after
        ' errors because of Resume Next.
        LockWindowUpdate(Me.Handle.ToInt32())

        If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            objcon = CreateObject("ADODB.Connection")
            blnOpenConnection = OpenConnection(objcon, GObj_DataHandler.DbName("Power Search"))
        Else
            blnOpenConnection = OpenDBConnectionEx(objcon, GObj_DataHandler.SingleSQLDbName("Power Search"))
            strTablesName = GObj_DataHandler.GetTableResName("Power Search")
        End If

        If blnOpenConnection Then
            strSQL = "Select * from [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTablesName & "tblHostsListForObjectEnum] where [TaskName] = " & Quotes(strTaskName)
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ors = CreateObject("ADODB.Recordset")
                blnrs = OpenRecordSet(ors, strSQL, objcon, ReportHelpers.CursorTypes.adOpenDynamic, ReportHelpers.LockTypes.adLockPessimistic)
            Else
                blnrs = NTFSSecurityManagementSuiteCommon.mGlob.OpenRecordsetEx(objcon, ors, strSQL)
            End If

            If blnrs Then
                ' The pending-check flag is cleared before the saved hosts are replayed.
                _hostCheckPending = False
                If Not ors.EOF Then
                    While Not ors.EOF
                        strHostName = String.Empty
                        strHostName = ors("Host Name").value.ToString()
                        If Not IsDBNull(ors("Host Name").value) And Not String.IsNullOrEmpty(strHostName) Then
                            If objNode IsNot Nothing Then
                                objNode.ImageKey = "unchecked"
                                objNode.SelectedImageKey = "unchecked"
                            Else
                                ' The text from the second character up to just before the first
                                ' backslash is passed to ExpandNodeByText. This expands the parent
                                ' node so that the host node exists before the Find calls below.
                                ExpandNodeByText(Mid(ors("Host Name").value, 2, InStr(ors("Host Name").value, "\") - 2), False)
                            End If
                            ' Nodes.Find searches the whole tree by node Name for the trimmed host
                            ' name, and the first match has its Checked value flipped. If no node
                            ' matches, indexing (0) raises an error, and under Resume Next this
                            ' statement and the next one are skipped.
                            tvwEnterprise.Nodes.Find(Trim(ors("Host Name").value), True)(0).Checked = IIf(tvwEnterprise.Nodes.Find(Trim(ors("Host Name").value), True)(0).Checked, False, True)
                            ' A click is passed to HandleNodeMouseClick2 with MouseButtons.None so
                            ' that the form's normal click handling runs for the restored node.
                            HandleNodeMouseClick2(tvwEnterprise, New TreeNodeMouseClickEventArgs(tvwEnterprise.Nodes.Find(Trim(ors("Host Name").value), True)(0), MouseButtons.None, 0, 0, 0))
                        End If
                        ors.MoveNext()
                    End While
                End If
                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseRecordset(ors, True)
                Else
                    CloseRecordsetEx(ors)
                End If
            End If

            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseConnection(objcon)
            Else
                CloseDBConnectionEx(objcon)
            End If
        End If

        LockWindowUpdate(0)
        System.Windows.Forms.Cursor.Current = Cursors.Default
    End Sub

    Private Sub HandleLoadEvent(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub

    Private Sub HandleFormKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
    End Sub

    Private Sub HandleFormMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
    End Sub

    ''' <summary>
    ''' The domain tree is only refilled when the forest's domains could be enumerated. With domain
    ''' selection allowed, nodes get the "unchecked" image and cmdOK becomes the default button.
    ''' Otherwise they get the "computers" image and cmdOK is not the default.
    ''' </summary>
    Private Sub OnAddForestClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.EnumerateDomainsInForest() Then
                If gobjReportInfo.AllowDomainSelection Then
                    FillTreeWithDomainsEX(tvwEnterprise, gobjReportInfo.LoadOnlyDomain, False, "unchecked", False)
                    VB6.SetDefault(cmdOK, True)
                Else
                    FillTreeWithDomainsEX(tvwEnterprise, gobjReportInfo.LoadOnlyDomain, False, "computers", False)
                    VB6.SetDefault(cmdOK, False)
                End If
            End If
        Catch ex As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmEnterpriseWithShare", "tsbmnuAddForest_Click")
        End Try
    End Sub

    Private Sub HandleNoOpEvent(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim strValue As String = String.Empty
    End Sub

    Private Sub OnClearDomainProfileClick(ByVal sender As Object, ByVal e As System.EventArgs)
        ClearDomainProfile(False)
    End Sub

    ''' <summary>
    ''' Same fill rules as the forest handler, but without enumerating the forest's domains again
    ''' first.
    ''' </summary>
    Private Sub RefreshDomainTree(ByVal sender As Object, ByVal e As System.EventArgs)
        If gobjReportInfo.AllowDomainSelection Then
            FillTreeWithDomainsEX(tvwEnterprise, gobjReportInfo.LoadOnlyDomain, False, "unchecked", False)
            VB6.SetDefault(cmdOK, True)
        Else
            FillTreeWithDomainsEX(tvwEnterprise, gobjReportInfo.LoadOnlyDomain, False, "computers", False)
            VB6.SetDefault(cmdOK, False)
        End If
    End Sub

    ''' <summary>
    ''' Binding options are read before the tree is cleared and rebuilt. The fill order
    ''' (scan-profile computers, saved share profiles, then domains after a separator) sets the
    ''' order of the root nodes. The two branches differ only in the fifth fill argument and in
    ''' whether cmdOK is the default button.
    ''' </summary>
    Private Sub RebuildComputerTree(ByVal sender As Object, ByVal e As System.EventArgs) Handles ScanToolButton.Click
        Dim strBindServer As String = ""
        Dim blnBindResult As Boolean = False
        NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetBindingOptions(strBindServer, blnBindResult, Nothing, True)
        tvwEnterprise.Nodes.Clear()
        If gobjReportInfo.AllowDomainSelection Then
            FillTreeWithScanProfileComputersWithDomains(tvwEnterprise, gobjReportInfo.LoadOnlyDomain, False, "computers", False, True, True, False, False, False, False)
            LoadSavedShareProfiles(tvwEnterprise, False)
            FillTreeWithDomainsEXWithSeperator(tvwEnterprise, gobjReportInfo.LoadOnlyDomain, False, "computers", False)
            VB6.SetDefault(cmdOK, True)
        Else
            FillTreeWithScanProfileComputersWithDomains(tvwEnterprise, gobjReportInfo.LoadOnlyDomain, False, "computers", True, True, True, False, False, False, False)
            LoadSavedShareProfiles(tvwEnterprise, False)
            FillTreeWithDomainsEXWithSeperator(tvwEnterprise, gobjReportInfo.LoadOnlyDomain, False, "computers", False)
            VB6.SetDefault(cmdOK, False)
        End If
    End Sub

    ''' <summary>
    ''' Walks the domain nodes and, for each checked domain, loads and checks its computers and
    ''' gathers the selected eval servers. It returns True once the walk finishes. It returns False
    ''' when the tree is Nothing or empty, the start node is missing, or an error occurs (the error
    ''' is logged).
    ''' </summary>
    Public Function EnumerateAndValidateHostSelection_RT(ByRef objTreeview As TreeView, ByRef blnHasRootNode As Boolean) As Boolean

        Dim blnSearchCancel As Boolean
        On Error GoTo ErrHandler
        Dim blnisNodeChecked As Boolean
        Dim objNode As TreeNode
        Dim blnChildChecked As Boolean
        Dim objSubChildNode As TreeNode
        Dim objEvalServerList As New Dictionary(Of String, String)
        Dim strcatdomain As String
        Dim strOnlyServer As String = String.Empty

        If Not objTreeview Is Nothing Then
            If objTreeview.Nodes.Count > 0 Then
                ' With a root node, the walk starts at the first child of the second root node, so
                ' the tree must have at least two roots. Otherwise it starts at the first root
                ' node.
                If blnHasRootNode Then
                    objNode = objTreeview.Nodes(1).FirstNode
                Else
                    objNode = objTreeview.Nodes(0)
                End If
                If Not objNode Is Nothing Then
                    While Not objNode Is Nothing
                        objSubChildNode = objNode.FirstNode
                        ' A "torch" first child means the domain's computers are not loaded yet,
                        ' so there is nothing to scan. A domain node with no child has nothing to
                        ' scan either.
                        If objSubChildNode IsNot Nothing AndAlso objSubChildNode.ImageKey <> "torch" Then
                            While Not objSubChildNode Is Nothing
                                blnChildChecked = False
                                ' A node counts as checked either through its checkbox or, when
                                ' the tree draws checks with images, through the "checked" image
                                ' key.
                                If objTreeview.CheckBoxes Then
                                    blnChildChecked = objSubChildNode.Checked
                                Else
                                    blnChildChecked = IIf(objSubChildNode.ImageKey = "checked", True, False)
                                End If
                                If blnChildChecked AndAlso objSubChildNode.Parent IsNot Nothing Then
                                    strcatdomain = objSubChildNode.Parent.Text
                                    strOnlyServer = objSubChildNode.Text
                                End If
                                objSubChildNode = objSubChildNode.NextNode
                            End While
                        End If

                        blnisNodeChecked = False
                        If objTreeview.CheckBoxes Then
                            blnisNodeChecked = objNode.Checked
                        Else
                            blnisNodeChecked = IIf(objNode.ImageKey = "checked", True, False)
                        End If

                        If blnisNodeChecked = True Then
                            strcatdomain = objNode.Text
                            ' A "torch" first child means the domain's computers have not been
                            ' loaded yet, so they are loaded into tvwEnterprise before every child
                            ' is marked checked. Both this call and CollectSelectedEvalServers use
                            ' tvwEnterprise even when a different objTreeview was passed in.
                            If objNode.FirstNode IsNot Nothing AndAlso objNode.FirstNode.ImageKey = "torch" Then
                                FillTreeWithComputersEX(tvwEnterprise, objNode, False, "greencomputer", "", True)
                            End If
                            SetChildNodes(objNode, True)
                            CollectSelectedEvalServers(tvwEnterprise, objEvalServerList)
                        End If
                        objNode = objNode.NextNode
                    End While

                    If blnSearchCancel = False Then
                        EnumerateAndValidateHostSelection_RT = True
                    Else
                        EnumerateAndValidateHostSelection_RT = False
                    End If
                End If
            End If
        End If

        Exit Function
ErrHandler:
        NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmEnterpriseWithShare", "EnumerateAndValidateHostSelection")

    End Function

#End Region


End Class
End Namespace
