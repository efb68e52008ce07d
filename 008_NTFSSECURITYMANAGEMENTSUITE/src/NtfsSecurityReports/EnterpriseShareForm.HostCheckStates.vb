' Turns stored schedule and report settings into check states on the form's enterprise tree, and
' writes tree selections back to the schedule database. The first two methods read the
' tblSchedules rows whose STab equals a schedule name. For each source they expand the matching
' tree node and flip its check through HandleNodeMouseClick, just as a click would. The third
' method works the other way: it replaces the tblHostsListForObjectEnum rows for each report node
' with one row per host node, then saves each report's host input option. Each method opens its
' own ADO connection, choosing the Access or SQL Server calls from
' ADConnectionManager.BackEndDatabase, and closes it before it returns.
Option Explicit On
Imports NTFSSecurityManagementSuiteCommon
Imports VB = Microsoft.VisualBasic


Namespace NtfsSecurityReports
Partial Friend Class frmEnterpriseWithShares
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Marks the sources of a schedule in the tree. When useScanOption is False, every source row
    ''' is passed to ExpandNodeByText with True. When it is True, GetDomainScanOption decides each
    ''' row: a result of 0 takes the same plain path, and any other result expands the domain's
    ''' individual hosts from tblDomainSummaryHostsList and toggles each host node.
    ''' </summary>
    Private Sub ApplyHostCheckStates(ByRef treeObject As Object, ByVal scheduleName As String, ByVal useScanOption As Boolean)

        '**************************************************************
        '*Procedure      : ApplyHostCheckStates
        '*Description    : Checks the sources of a schedule in the tree
        '*Parameters     : treeObject -- Tree holding the host nodes
        '*               : scheduleName - Schedule Name
        '*               : useScanOption - whether the domain scan option applies
        '*Returns        :
        '**************************************************************

        On Error Resume Next

        Dim bResultCL As Boolean

        Dim cnObject As Object

        Dim rsObject As Object

        Dim rsObjectToSummaryDomainHosts As Object

        Dim bResultOfRS As Boolean

        Dim bResultOfRSM As Boolean

        Dim srcNode As System.Windows.Forms.TreeNode

        bResultCL = False

        bResultOfRS = False

        bResultOfRSM = False

        Dim sSQLString As String

        Dim sNodeName As String

        Dim sDBTableName As String

        sDBTableName = System.String.Empty

        '****************
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        ' Freezes repainting of the form window while many nodes expand and change, which avoids
        ' flicker; the call with 0 near the end releases it.
        LockWindowUpdate(Me.Handle.ToInt32)

        ' Access uses a file database name and bare table names. SQL Server uses a single database
        ' and puts the GetTableResName prefix in front of each table, and that prefix stays empty
        ' on Access.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            cnObject = VB.CreateObject("ADODB.Connection") : bResultCL = ReportHelpers.OpenConnection(cnObject, GObj_DataHandler.DbName("TempScheduleInfo"))
        Else
            bResultCL = ReportHelpers.OpenDBConnectionEx(cnObject, GObj_DataHandler.SingleSQLDbName("TempScheduleInfo")) : sDBTableName = GObj_DataHandler.GetTableResName("TempScheduleInfo")
        End If

        If bResultCL Then

            sSQLString = "Select * from [" & ADConnectionManager.GetSQLTablesName() & sDBTableName & "tblSchedules] where [STab] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(scheduleName)

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                rsObject = VB.CreateObject("ADODB.Recordset") : bResultOfRS = ReportHelpers.OpenRecordSet(rsObject, sSQLString, cnObject, ReportHelpers.CursorTypes.adOpenDynamic, ReportHelpers.LockTypes.adLockPessimistic)
            Else
                bResultOfRS = mGlob.OpenRecordsetEx(cnObject, rsObject, sSQLString)
            End If

            If bResultOfRS = True Then

                ' Cleared before any check state is changed, so it is False while the click
                ' handler below runs for each node.
                _ignoreNodeSelection = False

                If Not rsObject.EOF Then
                    If useScanOption = True Then
                        Do While Not rsObject.EOF
                            ' Only the result 0 is singled out. Every other return value, of
                            ' whatever kind, falls to Case Else and is treated as a domain whose
                            ' hosts are listed separately.
                            Select Case GetDomainScanOption(rsObject("Src Name").value, scheduleName, "", True)
                                Case 0
                                    ExpandNodeByText(rsObject("Src Name").value, True)

                                Case Else

                                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                                        rsObjectToSummaryDomainHosts = VB.CreateObject("ADODB.Recordset")
                                        ' The Access query names the table without a prefix, and
                                        ' the SQL Server branch below adds the server table name
                                        ' and resource prefix. Both filter on the current source's
                                        ' Src Name used as the domain name.
                                        bResultOfRSM = ReportHelpers.OpenRecordSet(rsObjectToSummaryDomainHosts, "Select [Domain Name], [Host Name] from tblDomainSummaryHostsList where [Domain Name] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(rsObject("Src Name").value), cnObject, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockReadOnly)
                                    Else
                                        bResultOfRSM = mGlob.OpenRecordsetEx(cnObject, rsObjectToSummaryDomainHosts, "Select [Domain Name], [Host Name] from [" & ADConnectionManager.GetSQLTablesName() & sDBTableName & "tblDomainSummaryHostsList] where [Domain Name] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(rsObject("Src Name").value))
                                    End If

                                    If bResultOfRSM = True Then
                                        Do While Not rsObjectToSummaryDomainHosts.EOF
                                            ' Host nodes are keyed as "D", then the domain, a
                                            ' backslash and the host. For example, domain "ab" and
                                            ' host "cd" give the key "Dab\cd", and TreeNodes.Find
                                            ' searches for that key through all levels.
                                            sNodeName = "D" & rsObjectToSummaryDomainHosts("Domain Name").value & "\" & rsObjectToSummaryDomainHosts("Host Name").value
                                            ' Reset on each pass. If Find returns no match, the
                                            ' (0) index fails, the error is skipped and srcNode
                                            ' stays Nothing, so the If below expands the domain
                                            ' instead of reusing the previous host's node.
                                            srcNode = Nothing
                                            srcNode = CType(treeObject.Nodes.Find(sNodeName, True)(0), System.Windows.Forms.TreeNode)

                                            If (srcNode Is Nothing) Then
                                                ExpandNodeByText(rsObjectToSummaryDomainHosts("Domain Name").value, False)
                                            Else
                                                srcNode.Checked = False
                                            End If

                                            ' Flips the current check state rather than setting it
                                            ' to True, then passes the node to
                                            ' HandleNodeMouseClick with no mouse button. The same
                                            ' handling as a user click then updates the node.
                                            Me.tvwEnterprise.Nodes.Find(sNodeName, True)(0).Checked = IIf(Me.tvwEnterprise.Nodes.Find(sNodeName, True)(0).Checked, False, True)
                                            HandleNodeMouseClick(Me.tvwEnterprise, New System.Windows.Forms.TreeNodeMouseClickEventArgs(Me.tvwEnterprise.Nodes.Find(sNodeName, True)(0), System.Windows.Forms.MouseButtons.None, 0, 0, 0))
                                            rsObjectToSummaryDomainHosts.MoveNext()
                                        Loop
                                        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                                            ReportHelpers.CloseRecordset(rsObjectToSummaryDomainHosts, True)
                                        Else
                                            ReportHelpers.CloseRecordsetEx(rsObjectToSummaryDomainHosts)
                                        End If
                                    End If
                            End Select
                            ' Runs for both Select branches, so every schedule row is read exactly
                            ' once.
                            rsObject.MoveNext()
                        Loop
                    Else
                        Do While Not rsObject.EOF
                            ExpandNodeByText(rsObject("Src Name").value, True)
                            rsObject.MoveNext()
                        Loop
                    End If
                End If

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseRecordset(rsObject, True)
                Else
                    ReportHelpers.CloseRecordsetEx(rsObject)
                End If
            End If
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ReportHelpers.CloseConnection(cnObject)
            Else
                ReportHelpers.CloseDBConnectionEx(cnObject)
            End If
        End If
        LockWindowUpdate(0)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

    End Sub
    ''' <summary>
    ''' Does the same check toggling as ApplyHostCheckStates, but here each Src Name is itself a
    ''' full node key. The domain part is expanded first so the node can be found. The checkNode
    ''' argument is not read in this method; the flip direction comes from each node's current
    ''' state.
    ''' </summary>
    Private Sub ApplySubScanCheckStates(ByRef selectedNode As Object, ByRef scheduleName As String, ByRef checkNode As Boolean)

        '***************************************************************
        '*Procedure      : ApplySubScanCheckStates
        '*Description    : Scan option based loading
        '*Parameters     : selectedNode -- Selected Node
        '*               : scheduleName - Schedule Name
        '*               : checkNode - whether node to check or uncheck
        '***************************************************************

        On Error Resume Next

        Dim bResultCL As Boolean

        Dim cnObject As Object

        Dim rsObject As Object

        Dim bResultOfRS As Boolean

        Dim srcNode As System.Windows.Forms.TreeNode

        bResultCL = False

        bResultOfRS = False

        Dim sSQLString As String

        Dim sDBTableName As String

        sDBTableName = System.String.Empty

        '****************
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        LockWindowUpdate(Me.Handle.ToInt32)

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            cnObject = VB.CreateObject("ADODB.Connection") : bResultCL = ReportHelpers.OpenConnection(cnObject, GObj_DataHandler.DbName("TempScheduleInfo"))
        Else
            bResultCL = ReportHelpers.OpenDBConnectionEx(cnObject, GObj_DataHandler.SingleSQLDbName("TempScheduleInfo")) : sDBTableName = GObj_DataHandler.GetTableResName("TempScheduleInfo")
        End If

        If bResultCL Then

            sSQLString = "Select * from [" & ADConnectionManager.GetSQLTablesName() & sDBTableName & "tblSchedules] where [STab] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(scheduleName)

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                rsObject = VB.CreateObject("ADODB.Recordset") : bResultOfRS = ReportHelpers.OpenRecordSet(rsObject, sSQLString, cnObject, ReportHelpers.CursorTypes.adOpenDynamic, ReportHelpers.LockTypes.adLockPessimistic)
            Else
                bResultOfRS = mGlob.OpenRecordsetEx(cnObject, rsObject, sSQLString)
            End If


            If bResultOfRS = True Then

                ' As in ApplyHostCheckStates, cleared before the programmatic clicks.
                _ignoreNodeSelection = False

                If Not rsObject.EOF Then
                    Do While Not rsObject.EOF

                        If (Not srcNode Is Nothing) Then
                            srcNode.ImageKey = "unchecked"
                            srcNode.SelectedImageKey = "unchecked"
                        Else
                            ' Takes the text from the second character up to, but not including,
                            ' the first backslash. For "Xab\cd", InStr gives 4, so Mid reads 2
                            ' characters from position 2 and returns "ab", which is the domain
                            ' text passed to ExpandNodeByText. A name with no backslash gives a
                            ' negative length and raises an error, which is skipped.
                            ExpandNodeByText(Mid(rsObject("Src Name").value, 2, InStr(rsObject("Src Name").value, "\") - 2), False)
                        End If

                        ' Trim is applied before each Find, so leading or trailing spaces stored
                        ' in Src Name do not stop the key from matching.
                        Me.tvwEnterprise.Nodes.Find(Trim(rsObject("Src Name").value), True)(0).Checked = VB.IIf(Me.tvwEnterprise.Nodes.Find(Trim(rsObject("Src Name").value), True)(0).Checked = True, False, True)
                        HandleNodeMouseClick(Me.tvwEnterprise, New System.Windows.Forms.TreeNodeMouseClickEventArgs(Me.tvwEnterprise.Nodes.Find(Trim(rsObject("Src Name").value), True)(0), System.Windows.Forms.MouseButtons.None, 0, 0, 0))
                        rsObject.MoveNext()
                    Loop
                End If

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseRecordset(rsObject, True)
                Else
                    ReportHelpers.CloseRecordsetEx(rsObject)
                End If
            End If

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ReportHelpers.CloseConnection(cnObject)
            Else
                ReportHelpers.CloseDBConnectionEx(cnObject)
            End If
        End If

        LockWindowUpdate(0)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub
    ''' <summary>
    ''' Saves which hosts each report will enumerate for one object type. Every top-level node of
    ''' reportTree gets one row for every top-level node of hostTree, so 2 reports and 3 hosts write
    ''' 6 rows. There is no On Error statement here, so a failed Execute, AddNew or Update raises to
    ''' the caller.
    ''' </summary>
    Private Sub SaveHostEnumSelection(ByRef reportTree As Object, ByRef hostTree As Object, ByRef enumObjectType As String)

        Dim bResultCL As Boolean

        Dim cnObject As Object

        Dim rsObject As Object

        Dim bResultOfRS As Boolean

        Dim i As Short

        Dim x As Short

        Dim sFolderName As String = String.Empty

        Dim strFolderName As String

        Dim strFilterName As String

        Dim sDBTableName As String

        bResultCL = False

        bResultOfRS = False

        sDBTableName = String.Empty

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            cnObject = VB.CreateObject("ADODB.Connection") : bResultCL = ReportHelpers.OpenConnection(cnObject, GObj_DataHandler.DbName("TempScheduleInfo"))
        Else
            ' Only Access and SQL Server open a connection. For any other backend, bResultCL stays
            ' False and nothing is deleted or saved.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                bResultCL = ReportHelpers.OpenDBConnectionEx(cnObject, GObj_DataHandler.SingleSQLDbName("TempScheduleInfo")) : sDBTableName = GObj_DataHandler.GetTableResName("TempScheduleInfo")
            End If
        End If

        If bResultCL Then

            For x = 0 To reportTree.Nodes.Count - 1
                sFolderName = reportTree.Nodes(x).name

                ' Clears earlier rows for this report and object type first. Saving the same
                ' selection twice therefore replaces the rows instead of adding copies.
                cnObject.Execute("Delete from [" & ADConnectionManager.GetSQLTablesName() & sDBTableName & "tblHostsListForObjectEnum] where [Report Name] = " & Quotes(sFolderName) & " and [Enum Object Type] = " & Quotes(enumObjectType), , adExecuteNoRecords)

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ' The 1=2 condition matches no rows. It opens an empty, updatable recordset
                    ' with the table's columns, which AddNew then fills.
                    rsObject = VB.CreateObject("ADODB.Recordset") : bResultOfRS = ReportHelpers.OpenRecordSet(rsObject, "Select * from tblHostsListForObjectEnum where 1=2", cnObject, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic)
                Else
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                        bResultOfRS = mGlob.OpenRecordsetEx(cnObject, rsObject, "Select * from [" & ADConnectionManager.GetSQLTablesName() & sDBTableName & "tblHostsListForObjectEnum] where 1=2")
                    End If
                End If

                If bResultOfRS = True Then
                    For i = 0 To hostTree.Nodes.Count - 1
                        strFolderName = Nothing
                        strFilterName = hostTree.Nodes(i).Name
                        ' The text after the first backslash of the host key is stored in
                        ' strFolderName, but only the full key is written to the table.
                        strFolderName = Mid(strFilterName, InStr(strFilterName, "\") + 1)

                        rsObject.AddNew()
                        ' Stores the whole node Name, including any prefix before the backslash,
                        ' as Host Name.
                        rsObject("Host Name") = strFilterName
                        rsObject("Report Name") = sFolderName
                        rsObject("Enum Object Type") = enumObjectType
                        rsObject.Update()
                    Next

                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        ' Closes the recordset inside the report loop, so a fresh one is opened
                        ' for each report node while the connection stays open.
                        ReportHelpers.CloseRecordset(rsObject, True)
                    Else
                        ReportHelpers.CloseRecordsetEx(rsObject)
                    End If
                End If
            Next

            ' The connection is closed before the input options are saved, so
            ' SaveReportHostInputOption does not rely on this connection.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ReportHelpers.CloseConnection(cnObject)
            Else
                ReportHelpers.CloseDBConnectionEx(cnObject)
            End If


            Dim sHostListFileName As String = Nothing
            Dim bEnumType As Boolean = True
            Dim sSummaryTitle As String = Nothing
            ' Each report is saved as taking its hosts from the network with the enumeration flag
            ' True. The host list file name and summary title are left as Nothing.
            Dim HostInputOption As NTFSSecurityManagementSuiteCommon.mVariables.ReportHostInputOptionEnum = NTFSSecurityManagementSuiteCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromNetwork
            Dim eReportFilterByOption As NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileTypeEnum = Nothing

            ' The input option is saved for every report node in reportTree.
            For x = 0 To reportTree.Nodes.Count - 1
                ReportHelpers.SaveReportHostInputOption(reportTree.Nodes(x).name, sHostListFileName, bEnumType, HostInputOption, sSummaryTitle, eReportFilterByOption)
            Next
        End If


    End Sub
End Class
End Namespace
