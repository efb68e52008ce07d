' Restores the check state of the enterprise tree from the schedules saved for one schedule tab.
' Each procedure reads the tblSchedules rows whose STab matches the tab from the TempScheduleInfo
' store, using ADODB when the back end is MS Access and the Ex helpers otherwise. It then marks
' the domain or host nodes those rows name. Each host node it marks is flipped and then passed to
' tvwEnterprise_NodeMouseClick, so the form's own click handling runs as if the user had clicked
' it. Both procedures freeze painting and show a wait cursor, and both undo these at the end.
Imports NTFSSecurityManagementSuiteCommon
Imports NTFSSecurityManagementSuiteCommon.mGlob

Namespace ComputerBrowser
Partial Friend Class ComputerTreeForm
	Inherits System.Windows.Forms.Form
	''' <summary>
	''' Set to False by both procedures once the schedule recordset opens; the code shown never sets
	''' it to True.
	''' </summary>
	Private _schedulesLoaded As Boolean
	''' <summary>
	''' Gives the database name, SQL database name and table prefix of the TempScheduleInfo store.
	''' </summary>
	Dim _dataHandler As NTFSAuditorManager.DataHandler
	''' <summary>
	''' Host nodes are keyed "D" + domain + "\" + host, and this key is what Nodes.Find looks up
	''' below.
	''' </summary>
	Friend WithEvents tvwEnterprise As System.Windows.Forms.TreeView

	''' <summary>
	''' Marks whole domains when they are scanned in full, and otherwise marks each listed host of
	''' the domain; when isDomainScope is False, every schedule row is treated as a whole domain.
	''' </summary>
	Private Sub PopulateScheduleTree(ByRef treeControl As Object, ByVal scheduleTab As String, ByVal isDomainScope As Boolean)
        ' A failing statement is skipped rather than ending the procedure, so the cleanup at the
        ' end still runs; lookups that find nothing depend on this.
        On Error Resume Next

        Dim dbconn As Object
        Dim rsSchlist As Object
        Dim hostNames As Object
        Dim isOK As Boolean
        Dim lastTab As Boolean
        Dim isHostOK As Boolean
        Dim hostName As String
        Dim hostNode As TreeNode
        Dim Sql As String
        Dim SQLDbName As String

        isOK = False
        lastTab = False
        isHostOK = False

        SQLDbName = String.Empty
        Cursor.Current = Cursors.WaitCursor
        ' Stops the form from repainting while many nodes change; LockWindowUpdate(0) at the end
        ' starts it again.
        LockWindowUpdate(Me.Handle.ToInt32)

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            dbconn = CreateObject("ADODB.Connection")
            isOK = OpenConnection(dbconn, _dataHandler.DbName("TempScheduleInfo"))
        Else
            isOK = OpenDBConnectionEx(dbconn, _dataHandler.SingleSQLDbName("TempScheduleInfo"))
            ' Only the SQL path fills SQLDbName; with Access it stays empty, so only the
            ' GetSQLTablesName prefix comes before the table name.
            SQLDbName = _dataHandler.GetTableResName("TempScheduleInfo")
        End If

        If isOK = True Then

            Sql = "Select * from " & "[" & ADConnectionManager.GetSQLTablesName & SQLDbName & "tblSchedules]" & " where " & "[STab]" & " = " & Quotes(scheduleTab)

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                rsSchlist = CreateObject("ADODB.Recordset")
                lastTab = OpenRecordSet(rsSchlist, Sql, dbconn, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockPessimistic, CursorLocationEnum.adUseClient)
            Else
                lastTab = OpenRecordsetEx(dbconn, rsSchlist, Sql)
            End If

            If lastTab = True Then
                Me._schedulesLoaded = False

                If rsSchlist.EOF = False Then
                    If isDomainScope = True Then
                        Do While rsSchlist.EOF = False
                            ' A domain scanned with SCAN_OPTION_ALL is selected as a whole, and
                            ' its hosts are not checked one at a time.
                            If GetDomainScanOption(rsSchlist("Src Name").value, scheduleTab, "", True) = mVariables.ScanOptionEnum.SCAN_OPTION_ALL Then
                                SelectDomainNode(rsSchlist("Src Name").value, True)
                            Else
                                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                                    hostNames = CreateObject("ADODB.Recordset")
                                    ' The Access host query names tblDomainSummaryHostsList
                                    ' without the prefix and database part used in the SQL query.
                                    isHostOK = OpenRecordSet(hostNames, "Select [Domain Name], [Host Name] from tblDomainSummaryHostsList where [Domain Name] = " & Quotes(rsSchlist("Src Name").value), dbconn, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockReadOnly, CursorLocationEnum.adUseClient)
                                Else
                                    isHostOK = OpenRecordsetEx(dbconn, hostNames, "Select [Domain Name], [Host Name] from " & "[" & ADConnectionManager.GetSQLTablesName & SQLDbName & "tblDomainSummaryHostsList]" & " where " & "[Domain Name]" & " = " & Quotes(rsSchlist("Src Name").value))
                                End If

                                If isHostOK = True Then

                                    Do While hostNames.EOF = False
                                        ' For domain CORP and host PC01 this builds the key
                                        ' "DCORP\PC01".
                                        hostName = "D" & hostNames("Domain Name").value & "\" & hostNames("Host Name").value
                                        ' When Find returns an empty array, indexing it fails and
                                        ' the assignment is skipped, so this reset keeps a node
                                        ' from the previous host from being reused.
                                        hostNode = Nothing
                                        hostNode = treeControl.Nodes.Find(hostName, True)(0)
                                        If hostNode IsNot Nothing Then
                                            hostNode.Checked = False
                                        Else
                                            ' When no node has the key yet, the domain goes to
                                            ' SelectDomainNode with False before the key is looked
                                            ' up again.
                                            SelectDomainNode(hostNames("Domain Name").value, False)
                                        End If
                                        ' The node was just cleared, so the flip makes it checked:
                                        ' False becomes True.
                                        Me.tvwEnterprise.Nodes.Find(hostName, True)(0).Checked = _
                                        IIf(Not Me.tvwEnterprise.Nodes.Find(hostName, True)(0).Checked, True, False)
                                        ' Runs the click handler for the node with no mouse
                                        ' button, the same as if the user had clicked it.
                                        Me.tvwEnterprise_NodeMouseClick(Me.tvwEnterprise, New System.Windows.Forms.TreeNodeMouseClickEventArgs(Me.tvwEnterprise.Nodes.Find(hostName, True)(0), MouseButtons.None, 0, 0, 0))
                                        hostNames.MoveNext()

                                    Loop

                                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                                        CloseRecordset(hostNames, True)
                                    Else
                                        CloseRecordsetEx(hostNames)
                                    End If

                                End If

                            End If

                            rsSchlist.MoveNext()

                        Loop

                    Else
                        ' Outside domain scope, every row's Src Name is selected as a whole
                        ' domain.
                        Do While rsSchlist.EOF = False
                            SelectDomainNode(rsSchlist("Src Name").value, True)
                            rsSchlist.MoveNext()
                        Loop

                    End If

                End If

                CloseRecordset(rsSchlist, True)
            End If
            CloseConnection(dbconn)
        End If

        ' Starts repainting again and restores the cursor, even when earlier steps failed.
        LockWindowUpdate(0)
        Cursor.Current = Cursors.Default


    End Sub


    ''' <summary>
    ''' Handles schedules that store host keys directly in Src Name, flipping each matching node in
    ''' tvwEnterprise and running its click handling.
    ''' </summary>
    Private Sub PopulateScheduleHostTree(ByRef treeControl As Object, ByRef scheduleTab As String, ByRef isDomainScope As Boolean)
        On Error Resume Next

        Dim dbconn As Object
        Dim rsSchlist As Object
        Dim isOK As Boolean
        Dim lastTab As Boolean
        Dim domnode As TreeNode
        Dim Sql As String
        Dim SQLDbName As String

        isOK = False
        lastTab = False

        SQLDbName = String.Empty

        Cursor.Current = Cursors.WaitCursor
        LockWindowUpdate(Me.Handle.ToInt32)

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            dbconn = CreateObject("ADODB.Connection")
            isOK = OpenConnection(dbconn, _dataHandler.DbName("TempScheduleInfo"))
        Else
            isOK = OpenDBConnectionEx(dbconn, _dataHandler.SingleSQLDbName("TempScheduleInfo"))
            SQLDbName = _dataHandler.GetTableResName("TempScheduleInfo")
        End If

        If isOK = True Then

            Sql = "Select * from " & "[" & ADConnectionManager.GetSQLTablesName & SQLDbName & "tblSchedules]" & " where " & "[STab]" & " = " & Quotes(scheduleTab)

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                rsSchlist = CreateObject("ADODB.Recordset")
                lastTab = OpenRecordSet(rsSchlist, Sql, dbconn, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockPessimistic, CursorLocationEnum.adUseClient)
            Else
                lastTab = OpenRecordsetEx(dbconn, rsSchlist, Sql)
            End If

            If lastTab = True Then
                Me._schedulesLoaded = False
                If rsSchlist.EOF = False Then
                    Do While rsSchlist.EOF = False

                        If Not domnode Is Nothing Then

                            domnode.ImageKey = "unchecked"
                            domnode.SelectedImageKey = "unchecked"


                        Else

                            ' Takes the domain from the host key: for "DCORP\PC01", InStr gives 6,
                            ' so Mid(key, 2, 4) returns "CORP". A key with no backslash gives a
                            ' negative length, and that call is skipped.
                            SelectDomainNode(Mid(rsSchlist("Src Name").value, 2, InStr(rsSchlist("Src Name").value, "\") - 2), False)

                        End If

                        ' IIf flips the node's current Checked value; Src Name is trimmed before
                        ' the lookup so padded values still match.
                        Me.tvwEnterprise.Nodes.Find(Trim(rsSchlist("Src Name").value), True)(0).Checked = _
                        IIf(Me.tvwEnterprise.Nodes.Find(Trim(rsSchlist("Src Name").value), True)(0).Checked, False, True)

                        ' Runs the click handler for the flipped node with no mouse button.
                        Me.tvwEnterprise_NodeMouseClick(Me.tvwEnterprise, _
                        New System.Windows.Forms.TreeNodeMouseClickEventArgs(Me.tvwEnterprise.Nodes.Find(Trim(rsSchlist("Src Name").value), True)(0), MouseButtons.None, 0, 0, 0))

                        rsSchlist.MoveNext()


                    Loop

                End If

                ' Closes the recordset with the helper that matches the back end that opened it.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseRecordset(rsSchlist, True)
                Else
                    CloseRecordsetEx(rsSchlist)
                End If


            End If

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseConnection(dbconn)
            Else
                CloseDBConnectionEx(dbconn)
            End If

        End If

        LockWindowUpdate(0)
        Cursor.Current = Cursors.Default

    End Sub


End Class
End Namespace
