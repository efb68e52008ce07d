' Fills a TreeView with the domains stored in the back-end database, which is either an Access
' file or SQL Server. When the domains table is empty, or after a forced reload empties it, the
' list is fetched again through the late-bound NTFSSecSuiteSupport.ARKInfo component. The rows are
' then read one pass at a time and added as child nodes under a "Domains" group node. Cleanup and
' error logging share one exit path, so connections are closed after both success and failure.
Imports NTFSSecurityManagementSuiteCommon

Namespace NTFSSuiteDomainScanner
Partial Public Class frmAccLoadDlg
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns False only after a runtime error. The TreeView must already contain at least one
    ''' top-level node when withRoot is True, because that path reads Nodes.Item(0).
    ''' </summary>
    Private Function PopulateDomainTree(ByRef TreevList As TreeView, ByRef onlyDomains As Boolean, ByRef withRoot As Boolean, ByRef imageKey As String, ByRef forceReload As Boolean) As Boolean

        ' Any runtime error from here on, including a missing tree node or a failed COM call,
        ' jumps to EH.
        On Error GoTo EH

        Dim newnodedm As New TreeNode, newnode As New TreeNode, Strsl As String = String.Empty, rsSQLConnct As Object = Nothing, rsSQLrecordset As Object = Nothing, bConnectStatus As Boolean = False, bRecordSetStatus As Boolean = False
        Dim objARKInfo As Object
        Dim Conct As Object, Rcset As Object
        ' The result is set True here; EH sets it False after an error, while an early exit still
        ' returns True.
        PopulateDomainTree = True

        ' A forced reload empties both the domains and servers tables, so the HasData check below
        ' finds no rows and the domain list is fetched again.
        If forceReload = True Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                Zap("tblDomains", CurrentPath("NTFSSAMain.lst", True), "")
                Zap("tblServers", CurrentPath("NTFSSAMain.lst", True), "")
                Strsl = "Select * from [tblDomains]"
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName() & "MainDBtblDomains]", ADConnectionManager.GetSQLDBName(), "")
                ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName() & "MainDBtblServers]", ADConnectionManager.GetSQLDBName(), "")
                Strsl = "Select * from [" & ADConnectionManager.GetSQLTablesName() & "MainDBtblDomains]"
            End If
        Else
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                Strsl = "Select * from [tblDomains]"
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                Strsl = "Select * from [" & ADConnectionManager.GetSQLTablesName() & "MainDBtblDomains]"
            End If
        End If

        Dim issqlbck As Boolean = IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer, True, False)
        ' HasData needs the SQL database name for SQL Server, or the Access file path for
        ' MSAccess.
        Dim sqldbbck As String = ADConnectionManager.GetSQLDBName(), dbnameinuse As String = IIf(issqlbck = True, sqldbbck, CurrentPath("NTFSSAMain.lst", True))


        ' Domains are fetched only when the table holds no rows, so a plain call reuses whatever
        ' was stored by an earlier load.
        If HasData(Strsl, dbnameinuse) = False Then
            ' TreeLastRefreshed is updated only for the "greencomputer" image key.
            If imageKey = "greencomputer" Then TreeLastRefreshed = Now
            objARKInfo = CreateObject("NTFSSecSuiteSupport.ARKInfo")
            objARKInfo.ErrorLogFileName = CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True)
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objARKInfo.IsMDB = True
            Else
                objARKInfo.IsMDB = False
                ' The "where 1=2" filter opens the domains table with no rows, and this empty
                ' recordset is handed to ARKInfo. If it can't be opened, the function exits before
                ' any tree nodes are built.
                If GetSQLRecordSet(rsSQLConnct, rsSQLrecordset, ADConnectionManager.GetSQLDBName(), "Select * from [" & ADConnectionManager.GetSQLTablesName() & "MainDBtblDomains] where 1=2") = False Then Exit Function
                objARKInfo.rsSQLConnct = rsSQLrecordset
            End If
            ' Both back ends pass the Access file path here; IsMDB tells the component which store
            ' to use.
            objARKInfo.GetDomainList(CurrentPath("NTFSSAMain.lst", True))
            If ADConnectionManager.BackEndDatabase <> mGlob.backendDatabase.MSAccess Then
                ' These objects are released and set to Nothing, so the cleanup block does not
                ' close them a second time.
                CloseRecordsetEx(rsSQLrecordset)
                CloseDBConnectionEx(rsSQLConnct)
                rsSQLrecordset = Nothing
                rsSQLConnct = Nothing
            End If
            objARKInfo = Nothing
        End If

        Conct = CreateObject("ADODB.Connection")
        Rcset = CreateObject("ADODB.Recordset")

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            Conct = CreateObject("ADODB.Connection")
            Rcset = CreateObject("ADODB.Recordset")
            bConnectStatus = OpenConnection(Conct, CurrentPath("NTFSSAmain.lst", True))
            ' A forward-only, read-only cursor is enough because the rows are read once, top to
            ' bottom.
            If bConnectStatus = True Then bRecordSetStatus = OpenRecordSet(Rcset, "Select * from [tblDomains]", Conct, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockReadOnly, CursorLocationEnum.adUseClient)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            bConnectStatus = OpenDBConnectionEx(Conct, ADConnectionManager.GetSQLDBName())
            If bConnectStatus = True Then bRecordSetStatus = OpenRecordsetEx(Conct, Rcset, "Select * from [" & ADConnectionManager.GetSQLTablesName() & "MainDBtblDomains]")
        End If

        If bConnectStatus = True Then
            If bRecordSetStatus = True Then
                Do While Not Rcset.EOF
                    If withRoot = True Then
                        If withRoot = True Then
                            ' The "Domains" group node is keyed "Slash", and it is created only
                            ' once per tree even though this check runs for every row.
                            If TreevList.Nodes.Item(0).Nodes.ContainsKey("Slash") = False Then
                                newnode = TreevList.Nodes.Item(0).Nodes.Add("Slash", "Domains", imageKey, imageKey)
                                ' The group node always shows the "dots" image, whatever imageKey
                                ' is passed in.
                                newnode.ImageKey = "dots"
                                newnode.SelectedImageKey = "dots"
                                newnode.NodeFont = New Font("Tahoma", 8, FontStyle.Bold)
                                newnode.Text &= ""
                            End If
                            If TreevList.Nodes.Item(0).Nodes.Item("Slash").Nodes.ContainsKey(Rcset("Domain Name").Value) = False Then newnodedm = TreevList.Nodes.Item(0).Nodes.Item("Slash").Nodes.Add(Rcset("Domain Name").Value, Rcset("Domain Name").Value, imageKey, imageKey)
                        Else
                            If TreevList.Nodes.ContainsKey("Slash") = False Then
                                newnode = TreevList.Nodes.Add("Slash", "Domains", imageKey, imageKey)
                                newnode.ImageKey = "dots"
                                newnode.SelectedImageKey = "dots"
                                newnode.NodeFont = New Font("Tahoma", 8, FontStyle.Bold)
                                newnode.Text &= ""
                            End If
                            If TreevList.Nodes.Item("Slash").Nodes.ContainsKey(Rcset("Domain Name").Value) = False AndAlso TreevList.Nodes.Item("Slash").Nodes.ContainsKey("D" & Rcset("Domain Name").Value) = False Then newnodedm = TreevList.Nodes.Item("Slash").Nodes.Add(Rcset("Domain Name").Value, Rcset("Domain Name").Value, imageKey, imageKey)
                        End If
                    Else
                        If TreevList.Nodes.ContainsKey("Slash") = False Then
                            newnode = TreevList.Nodes.Add("Slash", "Domains", imageKey, imageKey)
                            newnode.ImageKey = "dots"
                            newnode.SelectedImageKey = "dots"
                            newnode.NodeFont = New Font("Tahoma", 8, FontStyle.Bold)
                            newnode.Text &= ""
                        End If
                        ' Both the raw key and the "D"-prefixed key are checked. For example, the
                        ' domain "corp.local" renamed to "Dcorp.local" on an earlier pass makes
                        ' the second check True, so it is not added again.
                        If TreevList.Nodes.Item("Slash").Nodes.ContainsKey(Rcset("Domain Name").Value) = False AndAlso TreevList.Nodes.Item("Slash").Nodes.ContainsKey("D" & Rcset("Domain Name").Value) = False Then newnodedm = TreevList.Nodes.Item("Slash").Nodes.Add(Rcset("Domain Name").Value, Rcset("Domain Name").Value, imageKey, imageKey)
                    End If


                    If onlyDomains = False Then
                        ' Each domain node gets a single "Searching computers..." child, and the
                        ' key check stops repeated calls from stacking duplicates.
                        If newnodedm.Nodes.ContainsKey("Searching computers...") = False Then newnodedm.Nodes.Add("Searching computers...", "Searching computers...", "torch", "torch")
                        ' Only in the frmChooseComputers form is the node key prefixed with "D".
                        ' This is why the lookups above also test the prefixed form.
                        If TreevList.FindForm().Name = "frmChooseComputers" Then
                            newnodedm.Name = "D" & newnodedm.Text
                        End If
                    Else
                        newnodedm.Name = newnodedm.Text
                    End If

                    Rcset.MoveNext()
                Loop
            End If
        End If
        ' newnode refers to the "Domains" node only if that node was created during this call.
        newnode.Expand()
' This point is reached both by falling through after success and through Resume from EH, so the
' recordset and connection are closed in either case.
Err_Handler:
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            CloseRecordset(Rcset, True)
            CloseConnection(Conct)
        Else
            CloseRecordsetEx(Rcset)
            CloseDBConnectionEx(Conct)
            ' These are non-Nothing here only if an error struck between opening them for ARKInfo
            ' and releasing them above.
            If rsSQLrecordset IsNot Nothing Then CloseRecordsetEx(rsSQLrecordset)
            If rsSQLConnct IsNot Nothing Then CloseDBConnectionEx(rsSQLConnct)
        End If

        Exit Function
EH:

        WriteToLog(Err.Number, Err.Description, "mGlob", "GetDomainsEXWithSeperator")
        PopulateDomainTree = False
        ' Resume clears the error and continues at the cleanup block, so the function still
        ' returns, with False.
        Resume Err_Handler
    End Function

End Class
End Namespace
