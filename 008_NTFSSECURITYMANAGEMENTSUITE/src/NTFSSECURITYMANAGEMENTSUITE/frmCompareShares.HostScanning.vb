' Re-applies a saved schedule's selections to the enterprise tree view by reading the tblSchedules
' rows for one schedule tab from the TempScheduleInfo database. For each stored source, it expands
' the matching tree node and toggles the node's check state. It then passes a synthetic
' mouse-click event to HandleNodeMouseClick2, so the normal click handling runs. Both methods open
' a connection, open a recordset, loop over it, then close the recordset and the connection. On
' each call they choose between ADODB calls for an Access back end and the Ex helpers for a SQL
' back end. Repainting is locked for the whole pass and _hostCheckPending is cleared once the
' schedule rows open.
Imports VB = Microsoft.VisualBasic


Imports NTFSSecurityManagementSuiteCommon
Imports NTFSSecurityManagementSuiteCommon.ADConnectionManager
Imports NtfsSecurityReports.ReportHelpers
Imports NtfsSecurityReports.StartupModule

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmCompareShares
    Inherits System.Windows.Forms.Form

#Region "Schedule Functions"
    ''' <summary>
    ''' Handles schedule rows whose Src Name is a domain. When scanHosts is set, a domain for which
    ''' GetDomainScanOption returns a non-zero value is replaced by its individual hosts from
    ''' tblDomainSummaryHostsList.
    ''' </summary>
    Private Sub ScanDomainHosts(ByRef tvwTarget As Object, ByVal scheduleTab As String, ByVal scanHosts As Boolean)
        ' Any failing statement is skipped, which the node lookups below depend on, and the unlock
        ' and cursor reset at the end always run.
        On Error Resume Next
        Dim pRs_STab As Object = Nothing
        Dim pCn As Object = Nothing
        Dim Sql_prg As String
        Dim IsOk As Boolean
        Dim IsOk_STab As Boolean
        Dim tvn As System.Windows.Forms.TreeNode = Nothing
        Dim g As Short
        Dim pRs_cn As Object = Nothing
        Dim IsOk_cn As Boolean
        Dim nKey As String
        Dim sSource As String
        Dim TablesName As String

        IsOk = 0
        IsOk_STab = False
        IsOk_cn = False
        sSource = ""
        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        ' Suppresses repainting of the form while many nodes expand and toggle; it is released by
        ' LockWindowUpdate(0) at the end of the method.
        Call LockWindowUpdate(Me.Handle.ToInt32)

        ' Only the SQL back end sets sSource, the table resource prefix inserted into the
        ' bracketed table names; for Access it stays empty.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            pCn = CreateObject("ADODB.Connection")
            IsOk = OpenConnection(pCn, GObj_DataHandler.DbName("TempScheduleInfo"))
        Else
            IsOk = OpenDBConnectionEx(pCn, GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
            sSource = GObj_DataHandler.GetTableResName("TempScheduleInfo")
        End If

        If IsOk Then
            ' The schedule tab name is passed through Quotes before it goes into the WHERE clause
            ' on [STab].
            Sql_prg = "Select * from [" & GetSQLTablesName() & sSource & "tblSchedules] where [STab] = " & Quotes(scheduleTab)

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                pRs_STab = CreateObject("ADODB.Recordset")
                IsOk_STab = OpenRecordSet(pRs_STab, Sql_prg, pCn, CursorTypes.adOpenDynamic, LockTypes.adLockPessimistic)
            Else
                IsOk_STab = mGlob.OpenRecordsetEx(pCn, pRs_STab, Sql_prg)
            End If

            If IsOk_STab Then
                ' Cleared as soon as the schedule recordset opens, even if it holds no rows.
                _hostCheckPending = False
                If Not pRs_STab.EOF Then
                    If scanHosts Then
                        Do While Not pRs_STab.EOF
                            ' A result of 0 treats the domain as one whole node; any other value
                            ' selects its hosts one by one.
                            g = GetDomainScanOption(pRs_STab("Src Name").value, scheduleTab, "", True)
                            If g = 0 Then
                                Call ExpandNodeByText(pRs_STab("Src Name").value, True)
                            Else
                                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                                    pRs_cn = CreateObject("ADODB.Recordset")
                                    ' The Access query names the host table directly, without the
                                    ' prefix and brackets used for SQL.
                                    IsOk_cn = OpenRecordSet(pRs_cn, "Select [Domain Name], [Host Name] from tblDomainSummaryHostsList where [Domain Name] = " & Quotes(pRs_STab("Src Name").value), pCn, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly)
                                Else
                                    TablesName = "Select [Domain Name], [Host Name] from [" & GetSQLTablesName() & sSource & "tblDomainSummaryHostsList] where [Domain Name] = " & Quotes(pRs_STab("Src Name").value)
                                    IsOk_cn = mGlob.OpenRecordsetEx(pCn, pRs_cn, TablesName)
                                End If

                                If IsOk_cn Then
                                    Do While Not pRs_cn.EOF
                                        ' Host node keys are "D" + domain + "\" + host, e.g.
                                        ' domain CORP and host SRV01 give "DCORP\SRV01".
                                        nKey = "D" & pRs_cn("Domain Name").value & "\" & pRs_cn("Host Name").value
                                        ' Find returns an empty array when no node matches, so
                                        ' indexing it raises an error and the assignment is
                                        ' skipped; resetting first stops the previous host's node
                                        ' from being reused.
                                        tvn = Nothing
                                        tvn = tvwTarget.Nodes.Find(nKey, True)(0)
                                        ' A missing host node means the domain has not been
                                        ' expanded yet, so it is expanded to create its host
                                        ' nodes.
                                        If tvn Is Nothing Then
                                            Call ExpandNodeByText(pRs_cn("Domain Name").value, False)
                                        Else
                                            tvn.Checked = False
                                        End If
                                        ' Flips the host's check state in tvwEnterprise; if
                                        ' tvwTarget is that same tree, the uncheck just above
                                        ' makes the flip end on checked.
                                        tvwEnterprise.Nodes.Find(nKey, True)(0).Checked = IIf(tvwEnterprise.Nodes.Find(nKey, True)(0).Checked = False, True, False)
                                        ' A click event with no button and zero coordinates makes
                                        ' the normal node-click handling react to the new check
                                        ' state.
                                        HandleNodeMouseClick2(tvwEnterprise, New System.Windows.Forms.TreeNodeMouseClickEventArgs(tvwEnterprise.Nodes.Find(nKey, True)(0), System.Windows.Forms.MouseButtons.None, 0, 0, 0))
                                        pRs_cn.MoveNext()
                                    Loop
                                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                                        CloseRecordset(pRs_cn, True)
                                    Else
                                        CloseRecordsetEx(pRs_cn)
                                    End If
                                End If
                            End If
                            pRs_STab.MoveNext()
                        Loop
                    Else
                        ' Without host scanning, every row is expanded as a whole node, as in the
                        ' g = 0 case.
                        Do While Not pRs_STab.EOF
                            Call ExpandNodeByText(pRs_STab("Src Name").value, True)
                            pRs_STab.MoveNext()
                        Loop
                    End If
                End If
                ' Recordsets and connections are closed with the helper matching the back end that
                ' opened them.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseRecordset(pRs_STab, True)
                Else
                    CloseRecordsetEx(pRs_STab)
                End If
            End If
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                Call CloseConnection(pCn)
            Else
                Call CloseDBConnectionEx(pCn)
            End If
        End If
        Call LockWindowUpdate(0)
        Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub

    ''' <summary>
    ''' Handles schedule rows whose Src Name is already a full host key. Each row's domain is
    ''' expanded so the host node exists, and then that node is toggled directly.
    ''' </summary>
    Private Sub ScanServerHosts(ByRef tvwTarget As Object, ByRef scheduleTab As String, ByRef scanHosts As Boolean)
        On Error Resume Next
        Dim pRs_cn As Object = Nothing
        Dim pCn As Object = Nothing
        Dim Sql_prg As String
        Dim IsOk As Boolean
        Dim IsOk_rs As Boolean
        Dim tvn As System.Windows.Forms.TreeNode = Nothing
        Dim sSource As String


        IsOk = 0
        IsOk_rs = False
        sSource = ""
        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Call LockWindowUpdate(Me.Handle.ToInt32)

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            pCn = CreateObject("ADODB.Connection")
            IsOk = OpenConnection(pCn, GObj_DataHandler.DbName("TempScheduleInfo"))
        Else
            IsOk = OpenDBConnectionEx(pCn, GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
            sSource = GObj_DataHandler.GetTableResName("TempScheduleInfo")
        End If

        If IsOk Then
            Sql_prg = "Select * from [" & GetSQLTablesName() & sSource & "tblSchedules] where [STab] = " & Quotes(scheduleTab)

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                pRs_cn = CreateObject("ADODB.Recordset")
                IsOk_rs = OpenRecordSet(pRs_cn, Sql_prg, pCn, CursorTypes.adOpenDynamic, LockTypes.adLockPessimistic)
            Else
                IsOk_rs = mGlob.OpenRecordsetEx(pCn, pRs_cn, Sql_prg)
            End If

            If IsOk_rs Then
                _hostCheckPending = False
                If Not pRs_cn.EOF Then
                    Do While Not pRs_cn.EOF
                        If Not tvn Is Nothing Then
                            tvn.ImageKey = "unchecked"
                            tvn.SelectedImageKey = "unchecked"
                        Else
                            ' Takes the text between the first character and the backslash, e.g.
                            ' "DCORP\SRV01" gives InStr 6 and Mid(…, 2, 4) = "CORP". With no
                            ' backslash the length is negative, and the call is skipped under On
                            ' Error Resume Next.
                            Call ExpandNodeByText(Mid(pRs_cn("Src Name").value, 2, InStr(pRs_cn("Src Name").value, "\") - 2), False)
                        End If
                        ' Src Name is trimmed before the lookup, and the node's check state is
                        ' flipped the same way as the domain path's hosts.
                        tvwEnterprise.Nodes.Find(Trim(pRs_cn("Src Name").value), True)(0).Checked = IIf(tvwEnterprise.Nodes.Find(Trim(pRs_cn("Src Name").value), True)(0).Checked = True, False, True)
                        HandleNodeMouseClick2(tvwEnterprise, New System.Windows.Forms.TreeNodeMouseClickEventArgs(tvwEnterprise.Nodes.Find(Trim(pRs_cn("Src Name").value), True)(0), System.Windows.Forms.MouseButtons.None, 0, 0, 0))
                        pRs_cn.MoveNext()
                    Loop
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseRecordset(pRs_cn, True)
                Else
                    CloseRecordsetEx(pRs_cn)
                End If
            End If
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                Call CloseConnection(pCn)
            Else
                Call CloseDBConnectionEx(pCn)
            End If
        End If
        ' Re-enables painting so the expanded and toggled nodes draw at once.
        Call LockWindowUpdate(0)
        Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub
#End Region

End Class
End Namespace
