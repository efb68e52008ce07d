' Stores and restores the hosts picked in the enterprise selection tree, writes one schedule row
' per scan-profile node, and refills or walks the domain tree for the form. Every database routine
' branches on ADConnectionManager.BackEndDatabase: the Access path builds ADODB objects itself,
' and the SQL Server path uses the Ex helpers and a table resource name prefix. Both paths follow
' the same order. They open the connection, delete the old rows, add new rows through an empty
' schema-only recordset, then close the recordset before the connection. gobjReportInfo is shared
' state that decides the target database (Reports or Power Search), the row key (Report Name or
' TaskName), and the tree image and default button after each reload. The tree walkers treat a
' first child with the "torch" image as a domain whose computers are not yet loaded.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports System.Data.SqlClient
Imports NTFSSecurityManagementSuiteCommon
Imports NTFSSecurityManagementSuiteCommon.mGlob
Imports NTFSSecurityManagementSuiteCommon.ADConnectionManager

Namespace NtfsSecurityReports
Partial Friend Class EnterpriseSelectionForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The stored set is replaced, not merged. Rows for this report (or for TempReportName on a
    ''' search report) with the same Enum Object Type are deleted first, and then one row is added
    ''' per entry in arrHosts. If no backend matches or the connection fails to open, blnRetVal
    ''' stays False and nothing is deleted or written.
    ''' </summary>
    Private Sub SaveEnumeratedHosts(ByRef strEnumObjType As String, ByRef arrHosts As List(Of String), ByVal strReportName As String)
        '***************************************************************************************************************************
        'Procedure Name     :   SaveEnumeratedHosts
        'Functionality      :   The procedure is called to store all the selected Hosts in Database.
        'Parameters         :   1. strEnumObjType - Enum Object Type
        '                       2. arrHosts -   All the selected Hosts which are sent for Storing in Database
        '                       3. strReportName - Name of the report the hosts belong to
        '***************************************************************************************************************************

        Dim blnRetVal As Boolean
        ' Late bound so one variable can hold either the COM ADODB.Connection built on the Access
        ' path or whatever OpenDBConnectionEx supplies on the SQL Server path; every later call on
        ' it is resolved at run time under Option Strict Off.
        Dim objConn As Object = Nothing
        Dim objRs As Object = Nothing
        Dim blnRsOpen As Boolean
        blnRetVal = False
        blnRsOpen = False
        Dim strHostName As String
        Dim strReportNameForObj As String
        ' Only the SQL Server branch fills this in. On Access it stays empty, so the table
        ' reference in the DELETE is just the GetSQLTablesName prefix followed by
        ' tblHostsListForObjectEnum.
        Dim strTableResourceName As String = String.Empty

        ' When the backend is neither Access nor SQL Server, blnRetVal remains False and the whole
        ' save is skipped silently.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            '***************************************************************************************************************
            'Initialize the connection infra-structure
            '***************************************************************************************************************
            objConn = CreateObject("ADODB.Connection")
            '***************************************************************************************************************
            'Open the database connection
            '***************************************************************************************************************
            If Not gobjReportInfo.IsSearchReport Then
                ' Ordinary reports keep their host lists in the "Reports" database, while search
                ' reports use "Power Search"; CheckHostsFromTask reads back from "Power Search"
                ' only.
                blnRetVal = ReportHelpers.OpenConnection(objConn, StartupModule.GObj_DataHandler.DbName("Reports"))
            Else
                blnRetVal = ReportHelpers.OpenConnection(objConn, StartupModule.GObj_DataHandler.DbName("Power Search"))
            End If
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            '***************************************************************************************************************
            'Open the database connection
            '***************************************************************************************************************
            If Not gobjReportInfo.IsSearchReport Then
                blnRetVal = ReportHelpers.OpenDBConnectionEx(objConn, StartupModule.GObj_DataHandler.SingleSQLDbName("Reports"))
                ' The table resource name is taken from the same logical database as the
                ' connection, so the DELETE and the SELECT below address the table inside that
                ' database.
                strTableResourceName = StartupModule.GObj_DataHandler.GetTableResName("Reports")
            Else
                blnRetVal = ReportHelpers.OpenDBConnectionEx(objConn, StartupModule.GObj_DataHandler.SingleSQLDbName("Power Search"))
                strTableResourceName = StartupModule.GObj_DataHandler.GetTableResName("Power Search")
            End If
        End If

        Dim strNetbiosName As String
        Dim strHost As String
        If blnRetVal Then
            ' Held in a separate variable so the same report name is used both for the DELETE
            ' filter and for every inserted row's Report Name column.
            strReportNameForObj = strReportName
            '********************************************************************************************************
            'Delete all Values of the passed ObjType from the recordset
            '********************************************************************************************************
            If Not gobjReportInfo.IsSearchReport Then
                ' The filter includes Enum Object Type, so host lists saved for other object types
                ' under the same report survive this delete. Values pass through mGlob.Quotes
                ' before being concatenated into the SQL text.
                objConn.Execute("Delete from [" & ADConnectionManager.GetSQLTablesName & strTableResourceName & "tblHostsListForObjectEnum] where [Report Name] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strReportNameForObj) & " and [Enum Object Type] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strEnumObjType), , adExecuteNoRecords)
            Else
                ' Search reports are keyed by TaskName taken from gobjReportInfo.TempReportName
                ' rather than by Report Name, which is why TaskName is also written on insert for
                ' that case.
                objConn.Execute("Delete from [" & ADConnectionManager.GetSQLTablesName & strTableResourceName & "tblHostsListForObjectEnum] where [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(gobjReportInfo.TempReportName) & " and [Enum Object Type] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strEnumObjType), , adExecuteNoRecords)
            End If
            ' On both backends the recordset is opened with a "where 1=2" filter, which returns no
            ' rows but carries the table's columns, so AddNew and Update can append rows without
            ' reading existing data. The Access variant is forward-only with optimistic locking.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                '********************************************************************************************************
                'Initialize the recordset infra-structure
                '********************************************************************************************************
                objRs = CreateObject("ADODB.Recordset")
                '********************************************************************************************************
                'Open the record set
                '********************************************************************************************************
                blnRsOpen = ReportHelpers.OpenRecordSet(objRs, "Select * from tblHostsListForObjectEnum where 1=2", objConn, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                '********************************************************************************************************
                'Open the record set
                '********************************************************************************************************
                blnRsOpen = mGlob.OpenRecordsetEx(objConn, objRs, "Select * from [" & ADConnectionManager.GetSQLTablesName() & strTableResourceName & "tblHostsListForObjectEnum] where 1=2")
            End If
            '*******************************************************************************************************************
            'Open Result set is opened
            '*******************************************************************************************************************
            If blnRsOpen Then
                '*******************************************************************************************************************
                'Iterate to the elements
                '*******************************************************************************************************************
                For Each strHost In arrHosts
                    'Start with null netbiosName
                    strNetbiosName = Nothing
                    ' Each list entry is stored unchanged as Host Name.
                    strHostName = strHost
                    ' Takes everything after the first backslash. For "CORP\SRV01" InStr gives 5,
                    ' so Mid starts at 6 and yields "SRV01". With no backslash InStr gives 0 and
                    ' Mid starts at 1, returning the whole string.
                    strNetbiosName = Mid(strHostName, InStr(strHostName, "\") + 1)
                    '*******************************************************************************************************************
                    'Add New
                    '*******************************************************************************************************************
                    objRs.AddNew()
                    '*******************************************************************************************************************
                    'Set the temp report name
                    '*******************************************************************************************************************
                    If gobjReportInfo.IsSearchReport Then
                        ' TaskName is filled only for search reports, matching the key the DELETE
                        ' above and CheckHostsFromTask use for them.
                        objRs("TaskName") = gobjReportInfo.TempReportName
                    End If
                    '*******************************************************************************************************************
                    'Set the host name
                    '*******************************************************************************************************************
                    objRs("Host Name") = strHostName
                    '*******************************************************************************************************************
                    'Set the report name
                    '*******************************************************************************************************************
                    objRs("Report Name") = strReportNameForObj
                    '*******************************************************************************************************************
                    'Set the enum object type
                    '*******************************************************************************************************************
                    objRs("Enum Object Type") = strEnumObjType
                    '*******************************************************************************************************************
                    'Insert the record
                    '*******************************************************************************************************************
                    objRs.Update()
                Next strHost
                '*******************************************************************************************************************
                'Release the reference
                '*******************************************************************************************************************
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ' Each backend has its own close helper, and the recordset is released before
                    ' the connection it was opened on is closed below.
                    ReportHelpers.CloseRecordset(objRs, True)
                Else
                    ReportHelpers.CloseRecordsetEx(objRs)
                End If

            End If
            '*******************************************************************************************************************
            'Close the connection object
            '*******************************************************************************************************************
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ' The connection is closed only on the path where it opened; when the recordset
                ' failed to open, the connection is still closed here.
                ReportHelpers.CloseConnection(objConn)
            Else
                ReportHelpers.CloseDBConnectionEx(objConn)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Every node in objTagData.Nodes gets one fresh tblSchedules row. Its old rows are deleted by
    ''' STab, ReportHelpers.SetReportHostInputOption is called for it, and a row carrying
    ''' strSTabName, the root level, the node name and enmHostInput is inserted. Only the SQL Server
    ''' helpers are used, whatever the configured backend, and any error is logged before cleanup
    ''' runs.
    ''' </summary>
    Private Sub ApplyScanProfileToSchedules(ByRef objTagData As Object, ByRef enmHostInput As NTFSSecurityManagementSuiteCommon.mVariables.ReportHostInputOptionEnum, ByRef strSTabName As String, ByRef enmListType As NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileTypeEnum)
        'strSTabName = strDomainName Or strComputerName
        On Error GoTo ErrHandler
        Dim intCnt As Short
        Dim objConn As Object = Nothing
        Dim objRs As Object = Nothing
        Dim strResultNode As String
        Dim strTableResourceName As String = String.Empty

        ' If the TempScheduleInfo connection cannot be opened, the loop is skipped and control
        ' falls through to CleanUp.
        If ReportHelpers.OpenDBConnectionEx(objConn, StartupModule.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo")) Then
            strTableResourceName = StartupModule.GObj_DataHandler.GetTableResName("TempScheduleInfo")

            ' objTagData is late bound; its Nodes collection is indexed from zero, so an empty
            ' collection runs no iterations.
            For intCnt = 0 To objTagData.Nodes.Count - 1
                strResultNode = objTagData.Nodes(intCnt).Name

                ' Deleting by STab before inserting keeps this routine from adding a second row
                ' for the same node name.
                objConn.Execute("Delete from [" & ADConnectionManager.GetSQLTablesName & strTableResourceName & "tblSchedules] where [STab] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strResultNode), , adExecuteNoRecords)

                ' strSTabName is passed ByRef here and is written to Src Name just below, so the
                ' stored value is whatever the variable holds after this call.
                ReportHelpers.SetReportHostInputOption(strResultNode, Nothing, True, enmHostInput, strSTabName, enmListType)
                ' Same empty "WHERE 1=2" schema-only recordset technique as in
                ' SaveEnumeratedHosts, reopened for each node.
                If mGlob.OpenRecordsetEx(objConn, objRs, "SELECT * FROM [" & ADConnectionManager.GetSQLTablesName & strTableResourceName & "tblSchedules] WHERE 1=2") Then
                    objRs.AddNew()
                    objRs("Src Name") = strSTabName
                    Dim strRootLevel As String
                    ' RLevel is the node name up to the first hyphen. For "Reports-Audit-3" InStr
                    ' gives 8 and Mid(…, 1, 7) yields "Reports", and a name without a hyphen is
                    ' stored whole. A name that starts with a hyphen gives a length of 0 and an
                    ' empty RLevel.
                    If strResultNode.Contains("-") Then
                        strRootLevel = Mid(strResultNode, 1, InStr(strResultNode, "-") - 1)
                    Else
                        strRootLevel = strResultNode
                    End If
                    objRs("RLevel") = strRootLevel
                    objRs("STab") = strResultNode
                    objRs("Host Input Option") = enmHostInput
                    objRs.Update()
                    ' Closed inside the loop because the next iteration opens the recordset again
                    ' into the same variable.
                    objRs.Close()
                End If
            Next intCnt
        End If

' Reached both after a normal finish and from ErrHandler through Resume, so the release calls
' below run on both paths.
CleanUp:
        ReportHelpers.CloseDBConnectionEx(objRs)
        ReportHelpers.CloseDBConnectionEx(objConn)
        Exit Sub
ErrHandler:
        ' The error is logged under the routine label shown here, and Resume CleanUp then closes
        ' the objects, so the caller never sees the error.
        Call mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmEnterprise", "ApplyScanProfileToSelectedReportsSQL")
        Resume CleanUp
    End Sub

    ''' <summary>
    ''' Reads every tblHostsListForObjectEnum row whose TaskName equals strReportName from the Power
    ''' Search database and flips the check state of the matching tree node for each one. Window
    ''' redraw is locked and the wait cursor shown for the duration. On Error Resume Next means a
    ''' failing step is skipped and the loop moves on, so the unlock and cursor restore at the end
    ''' still run.
    ''' </summary>
    Private Sub CheckHostsFromTask(ByRef objEnumObjType As Object, ByRef strReportName As String)
        '***************************************************************************************************************************
        'Procedure Name     :   CheckHostsFromTask
        'Functionality      :   The procedure is called to read all the stored Hosts of a task from Database and check them in the tree
        'Parameters         :   1. objEnumObjType - Enum Object Type
        '                       2. strReportName - Task name whose hosts are read
        '***************************************************************************************************************************
        On Error Resume Next

        Dim blnRetVal As Boolean
        Dim objConn As Object = Nothing
        Dim objRs As Object = Nothing
        Dim blnRsOpen As Boolean
        Dim mcurrentNode As TreeNode = Nothing
        blnRetVal = False
        blnRsOpen = False
        Dim strSQL As String
        Dim strTableResourceName As String = String.Empty
        '******************************************************************************************************************************
        'Set the wait cursor
        '******************************************************************************************************************************
        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Dim strHostName As String
        ' Redraw of the form is suspended while many nodes change state;
        ' ReportHelpers.LockWindowUpdate(0) near the end is the matching release.
        LockWindowUpdateForm()
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            '***************************************************************************************************************
            'Initialize the connection infra-structure
            '***************************************************************************************************************
            objConn = CreateObject("ADODB.Connection")
            '***************************************************************************************************************
            'Open the database connection
            '***************************************************************************************************************
            blnRetVal = ReportHelpers.OpenConnection(objConn, StartupModule.GObj_DataHandler.DbName("Power Search"))
        Else
            '***************************************************************************************************************
            'Open the database connection
            '***************************************************************************************************************
            blnRetVal = ReportHelpers.OpenDBConnectionEx(objConn, StartupModule.GObj_DataHandler.SingleSQLDbName("Power Search"))
            ' As in SaveEnumeratedHosts, only the SQL Server path supplies a table prefix; on
            ' Access the reference is the GetSQLTablesName prefix plus the table name.
            strTableResourceName = StartupModule.GObj_DataHandler.GetTableResName("Power Search")
        End If

        If blnRetVal Then

            ' Rows are selected by TaskName alone, which is the key SaveEnumeratedHosts writes for
            ' search reports.
            strSQL = "Select * from [" & ADConnectionManager.GetSQLTablesName & strTableResourceName & "tblHostsListForObjectEnum] where [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strReportName)
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objRs = CreateObject("ADODB.Recordset")
                ' The Access variant opens a dynamic cursor with pessimistic locking, and the loop
                ' below only reads from it.
                blnRsOpen = ReportHelpers.OpenRecordSet(objRs, strSQL, objConn, ReportHelpers.CursorTypes.adOpenDynamic, ReportHelpers.LockTypes.adLockPessimistic)
            Else

                blnRsOpen = mGlob.OpenRecordsetEx(objConn, objRs, strSQL)
            End If
            '*******************************************************************************************************************
            'Open Result set is opened
            '*******************************************************************************************************************
            If blnRsOpen Then
                ' The _isLoading field is cleared before any node is toggled in this pass.
                _isLoading = False
                '*******************************************************************************************************************
                'Iterate to the elements
                '*******************************************************************************************************************
                If Not objRs.EOF Then
                    Do While Not objRs.EOF
                        strHostName = String.Empty
                        ' ToString on a DBNull value gives an empty string, so a NULL Host Name
                        ' becomes "" and is filtered out by the test below.
                        strHostName = CStr(objRs("Host Name").value.ToString())
                        '*******************************************************************************************************************
                        'Set the host name
                        '*******************************************************************************************************************
                        If Not IsDBNull(objRs("Host Name").value) And Not String.IsNullOrEmpty(strHostName) Then
                            If Not mcurrentNode Is Nothing Then
                                mcurrentNode.ImageKey = "unchecked"
                                mcurrentNode.SelectedImageKey = "unchecked"
                            Else
                                ' mcurrentNode is not assigned in this routine, so this call runs
                                ' for each row. It receives the text between the first character
                                ' and the first backslash: for "xCORP\PC1" InStr is 6, and Mid(…,
                                ' 2, 4) gives "CORP". Without a backslash the length is negative
                                ' and Mid raises an error, which Resume Next skips.
                                Call FindAndCheckNode(Mid(objRs("Host Name").value, 2, InStr(objRs("Host Name").value, "\") - 2), False)
                            End If
                            ' Nodes.Find searches all levels for nodes whose Name equals the
                            ' trimmed host name, and the first match's Checked value is inverted.
                            ' If nothing matches, indexing the empty array raises an error that
                            ' Resume Next skips, so that host is left as it was.
                            tvwEnterprise.Nodes.Find(Trim(objRs("Host Name").value), True)(0).Checked = IIf(tvwEnterprise.Nodes.Find(Trim(objRs("Host Name").value), True)(0).Checked, False, True)

                            ' A synthetic click with MouseButtons.None is passed to
                            ' ToggleNodeCheck so that the same node again goes through the form's
                            ' click-check handling after its Checked value changed.
                            Call ToggleNodeCheck(tvwEnterprise, New TreeNodeMouseClickEventArgs(tvwEnterprise.Nodes.Find(Trim(objRs("Host Name").value), True)(0), MouseButtons.None, 0, 0, 0)) 'CHNAGE#22072009

                        End If
                        ' Advancing here keeps the loop finite even when a row was skipped or its
                        ' statements failed.
                        objRs.MoveNext()
                    Loop
                End If
                '*******************************************************************************************************************
                'Release the reference
                '*******************************************************************************************************************
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseRecordset(objRs, True)
                Else
                    ReportHelpers.CloseRecordsetEx(objRs)
                End If
            End If
            '*******************************************************************************************************************
            'Close the connection object
            '*******************************************************************************************************************
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ReportHelpers.CloseConnection(objConn)
            Else
                ReportHelpers.CloseDBConnectionEx(objConn)
            End If
        End If
        ' Passing 0 releases the redraw lock taken in LockWindowUpdateForm. It also runs when the
        ' connection never opened, because it sits outside the blnRetVal block.
        ReportHelpers.LockWindowUpdate(0)
        '*********************************************************************************************************************
        'Restore the cursor
        '*********************************************************************************************************************
        Cursor.Current = System.Windows.Forms.Cursors.Default

    End Sub

    ''' <summary>
    ''' Locks redraw on this form's own window; CheckHostsFromTask pairs it with
    ''' LockWindowUpdate(0).
    ''' </summary>
    Private Sub LockWindowUpdateForm()
        ReportHelpers.LockWindowUpdate(Me.Handle.ToInt32)
    End Sub

    Private Sub HandleIgnoredEvent(sender As Object, e As EventArgs)

    End Sub

    ''' <summary>
    ''' Bound to the form's KeyDown event, but the body is empty, so key presses run no logic here.
    ''' </summary>
    Private Sub HandleIgnoredKeyEvent(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        '***************************************************************************************************************************
        'Procedure Name         :   HandleIgnoredKeyEvent
        'Functionality          :   This procedure is called whenever any key is pressed on the form
        '***************************************************************************************************************************


    End Sub

    ''' <summary>
    ''' Bound to the form's MouseDown event; with the empty body, clicks on the form surface itself
    ''' run no logic.
    ''' </summary>
    Private Sub HandleIgnoredMouseEvent(sender As Object, e As MouseEventArgs) Handles Me.MouseDown
        '***************************************************************************************************************************
        'Procedure Name         :   HandleIgnoredMouseEvent
        'Functionality          :   This procedure is called whenever any mouse button is pressed on the form
        '***************************************************************************************************************************

    End Sub

    ''' <summary>
    ''' Reloads the domain tree only when ADConnectionManager.EnumerateDomainsInForest returns True,
    ''' so a failed enumeration leaves the current tree in place. Any exception is written to the
    ''' log rather than shown to the user.
    ''' </summary>
    Private Sub AddForestClick(sender As Object, e As EventArgs)
        '***************************************************************************************************************************
        'Procedure Name         :   AddForestClick
        'Functionality          :   This procedure is called whenever Add Forest is clicked. The domains of the forest are
        '                           enumerated and loaded in the tree.
        'Parameters             :   None
        '***************************************************************************************************************************
        Try
            If ADConnectionManager.EnumerateDomainsInForest() Then
                If gobjReportInfo.AllowDomainSelection Then
                    ' When domains may be selected, nodes start with the "unchecked" image and
                    ' cmdOK becomes the default button; otherwise they get the "computers" image
                    ' and cmdOK loses default status.
                    ReportHelpers.FillTreeWithDomainsEX(tvwEnterprise, gobjReportInfo.LoadOnlyDomain, False, "unchecked", False)
                    VB6.SetDefault(cmdOK, True)
                Else
                    ReportHelpers.FillTreeWithDomainsEX(tvwEnterprise, gobjReportInfo.LoadOnlyDomain, False, "computers", False)
                    VB6.SetDefault(cmdOK, False)
                End If
            End If
        Catch ex As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmEnterprise", "tsbmnuAddForest_Click")
        End Try

    End Sub

    Private Sub HandleNoOpEvent(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim strPartialLastItem As String = String.Empty


    End Sub

    ''' <summary>
    ''' Only the stored domain profile is cleared through the helper with False; the tree on this
    ''' form is not refilled here.
    ''' </summary>
    Private Sub ClearDomainProfileClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        '***************************************************************************************************************************
        'Procedure Name         :   ClearDomainProfileClick
        'Functionality          :   This procedure is called whenever Clear Domain Computers(Servers) Profile is clicked
        '                           The Domain Computers(Servers) Profile option is used to clear all the enumerated server names.
        'Parameters             :   None
        '***************************************************************************************************************************
        Call ReportHelpers.ClearDomainProfile(False)
    End Sub

    ''' <summary>
    ''' Same reload and default-button choice as AddForestClick, but the domains are not enumerated
    ''' again first.
    ''' </summary>
    Private Sub RefreshDomainTree(ByVal sender As System.Object, ByVal e As System.EventArgs)
        '***************************************************************************************************************************
        'Procedure Name         :   RefreshDomainTree
        'Functionality          :   This procedure is called whenever Refresh is clicked. The domains are reloaded in the tree.
        'Parameters             :   None
        '***************************************************************************************************************************
        If gobjReportInfo.AllowDomainSelection Then
            ReportHelpers.FillTreeWithDomainsEX(tvwEnterprise, gobjReportInfo.LoadOnlyDomain, False, "unchecked", False)
            VB6.SetDefault(cmdOK, True)
        Else
            ReportHelpers.FillTreeWithDomainsEX(tvwEnterprise, gobjReportInfo.LoadOnlyDomain, False, "computers", False)
            VB6.SetDefault(cmdOK, False)
        End If
    End Sub

    ''' <summary>
    ''' Runs on AddDomainsButton.Click. ADConnectionManager.GetBindingOptions gathers binding
    ''' credentials into strEnumObjType and blnCancelled, and the tree is then refilled with the
    ''' same AllowDomainSelection rule as RefreshDomainTree.
    ''' </summary>
    Private Sub RefreshDomainsWithBinding(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddDomainsButton.Click
        Dim strEnumObjType As String = ""
        Dim blnCancelled As Boolean = False
        '*****************************************************************************************************************************
        'Obtain the credentials
        '*****************************************************************************************************************************
        ADConnectionManager.GetBindingOptions(strEnumObjType, blnCancelled, Nothing, True)
        If gobjReportInfo.AllowDomainSelection Then
            ReportHelpers.FillTreeWithDomainsEX(tvwEnterprise, gobjReportInfo.LoadOnlyDomain, False, "unchecked", False)
            VB6.SetDefault(cmdOK, True)
        Else
            ReportHelpers.FillTreeWithDomainsEX(tvwEnterprise, gobjReportInfo.LoadOnlyDomain, False, "computers", False)
            VB6.SetDefault(cmdOK, False)
        End If
    End Sub

    ''' <summary>
    ''' Walks domain nodes as siblings, starting at the first child of the second top-level node
    ''' when blnHasRootNode is True, otherwise at the first top-level node. For each domain that is
    ''' checked, unloaded computers (a "torch" first child) are loaded first, its children are
    ''' marked checked, and CollectSelectedEvalServers gathers the hosts. The result is True only
    ''' when blnHasRootNode is False and the walk completes; an empty or Nothing tree, or an error,
    ''' gives False.
    ''' </summary>
    Function EnumerateAndValidateHostSelection_RT(ByRef objTreeview As System.Windows.Forms.TreeView, ByRef blnHasRootNode As Boolean) As Boolean
        '***************************************************************************************************************************
        'Procedure Name         :   EnumerateAndValidateHostSelection_RT
        'Functionality          :   This procedure is called for Constructing the expanded tree
        'Parameters             :   ByVal objTreeview As Object, ByRef blnHasRootNode As Boolean
        '***************************************************************************************************************************
        On Error GoTo ErrHandler
        Dim blnAtleastOneHostSelected As Boolean = False
        Dim blnIsNodeChecked As Boolean = False
        Dim dicCollectedHosts As New Dictionary(Of String, String)
        Dim objChildNode As TreeNode
        Dim strNetbiosName As String = String.Empty
        Dim objServerNode As TreeNode
        Dim blnIsChecked As Boolean

        If Not objTreeview Is Nothing Then
            If objTreeview.Nodes.Count > 0 Then
                If blnHasRootNode = True Then
                    objChildNode = CType(objTreeview.Nodes(1).FirstNode, TreeNode)
                Else
                    objChildNode = CType(objTreeview.Nodes(0), TreeNode)
                End If

                If Not objChildNode Is Nothing Then
                    Dim strDomainName As String
                    While Not objChildNode Is Nothing
                        objServerNode = objChildNode.FirstNode
                        ' A domain with no children leaves objServerNode as Nothing, so reading
                        ' ImageKey raises an error that jumps to ErrHandler and ends the walk with
                        ' a False result.
                        If objServerNode.ImageKey <> "torch" Then 'Only if there is anything in domainnode
                            While Not objServerNode Is Nothing
                                blnIsNodeChecked = False
                                ' Check state comes from the Checked property when the tree shows
                                ' check boxes, and otherwise from an ImageKey of "checked".
                                If objTreeview.CheckBoxes Then 'CHECKBOXES
                                    blnIsNodeChecked = objServerNode.Checked
                                Else
                                    blnIsNodeChecked = IIf(objServerNode.ImageKey = "checked", True, False)
                                End If

                                If blnIsNodeChecked Then
                                    If Not objServerNode.Parent Is Nothing Then
                                        strDomainName = objServerNode.Parent.Text
                                        strNetbiosName = objServerNode.Text
                                    End If
                                End If
                                objServerNode = objServerNode.NextNode
                            End While
                        End If ' if "empty node" then ends
                        blnIsChecked = False
                        If objTreeview.CheckBoxes Then
                            blnIsChecked = objChildNode.Checked
                        Else
                            blnIsChecked = IIf(objChildNode.ImageKey = "checked", True, False)
                        End If
                        If blnIsChecked Then

                            '*******************************************************************************************************************
                            'Set the host name
                            '*******************************************************************************************************************
                            strDomainName = objChildNode.Text
                            If objChildNode.FirstNode.ImageKey = "torch" Then
                                ' Loading targets the form's tvwEnterprise, not the objTreeview
                                ' argument, and uses the "greencomputer" image so the domain's
                                ' servers exist before SetChildNodes marks them.
                                ReportHelpers.FillTreeWithComputersForEnterPrise(tvwEnterprise, objChildNode, False, "greencomputer", "", True)
                            End If
                            ReportHelpers.SetChildNodes(objChildNode, True)
                            ' dicCollectedHosts is passed each time, so hosts from every checked
                            ' domain gather in the one dictionary.
                            CollectSelectedEvalServers(tvwEnterprise, dicCollectedHosts)
                        End If
                        objChildNode = objChildNode.NextNode
                    End While

                    If blnHasRootNode = False Then
                        EnumerateAndValidateHostSelection_RT = True
                    Else
                        EnumerateAndValidateHostSelection_RT = False
                    End If

                End If

            End If
        End If
        Exit Function
' The error is logged and the function ends without Resume, returning False because the result is
' assigned only after a complete walk.
ErrHandler:
        Call mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmEnterprise", "EnumerateAndValidateHostSelection")
    End Function

    ''' <summary>
    ''' Uses the same walk and return rule as EnumerateAndValidateHostSelection_RT, with two
    ''' differences. Without check boxes a server counts as checked only when its ImageKey is
    ''' "checked1", and checked domains are not expanded, changed or collected.
    ''' </summary>
    Function EnumerateAndValidateHostSelection(ByRef objTreeview As System.Windows.Forms.TreeView, ByRef blnHasRootNode As Boolean) As Boolean
        '***************************************************************************************************************************
        'Procedure Name     :   EnumerateAndValidateHostSelection
        'Functionality      :   This procedure walks the tree and validates the selected hosts
        'Parameters         :   ByVal objTreeview As Object, ByRef blnHasRootNode As Boolean
        '***************************************************************************************************************************

        On Error GoTo ErrHandler
        Dim blnAtleastOneHostSelected As Boolean = False
        Dim blnIsNodeChecked As Boolean = False
        Dim dicCollectedHosts As New Dictionary(Of String, String)
        Dim objChildNode As TreeNode
        Dim strNetbiosName As String = String.Empty
        Dim strHostName As String
        Dim objServerNode As TreeNode
        Dim blnIsChecked As Boolean

        If Not objTreeview Is Nothing Then
            If objTreeview.Nodes.Count > 0 Then
                If blnHasRootNode = True Then
                    objChildNode = CType(objTreeview.Nodes(1).FirstNode, TreeNode)
                Else
                    objChildNode = CType(objTreeview.Nodes(0), TreeNode)
                End If
                If Not objChildNode Is Nothing Then
                    While Not objChildNode Is Nothing
                        objServerNode = objChildNode.FirstNode
                        If objServerNode.ImageKey <> "torch" Then 'Only if there is anything in domainnode
                            While Not objServerNode Is Nothing

                                blnIsNodeChecked = False
                                If objTreeview.CheckBoxes Then 'CHECKBOXES
                                    blnIsNodeChecked = objServerNode.Checked
                                Else
                                    blnIsNodeChecked = IIf(objServerNode.ImageKey = "checked1", True, False)
                                End If
                                If blnIsNodeChecked Then
                                    If Not objServerNode.Parent Is Nothing Then
                                        ' Under Option Strict Off the server node's Tag is
                                        ' converted to String implicitly; a Tag of a type that
                                        ' cannot convert raises an error handled by ErrHandler.
                                        strHostName = objServerNode.Tag
                                        strNetbiosName = objServerNode.Text
                                    End If
                                End If
                                objServerNode = objServerNode.NextNode
                            End While
                        End If ' if "empty node" then ends
                        blnIsChecked = False
                        If objTreeview.CheckBoxes Then
                            blnIsChecked = objChildNode.Checked
                        Else
                            blnIsChecked = IIf(objChildNode.ImageKey = "checked", True, False)
                        End If
                        If blnIsChecked Then
                            strHostName = objChildNode.Text
                        End If

                        objChildNode = objChildNode.NextNode
                    End While
                    If blnHasRootNode = False Then
                        EnumerateAndValidateHostSelection = True
                    Else
                        EnumerateAndValidateHostSelection = False
                    End If
                End If
            End If
        End If
        Exit Function
' As in the _RT variant, an error is logged and the function returns False.
ErrHandler:
        Call mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmEnterprise", "EnumerateAndValidateHostSelection")
    End Function
End Class
End Namespace
