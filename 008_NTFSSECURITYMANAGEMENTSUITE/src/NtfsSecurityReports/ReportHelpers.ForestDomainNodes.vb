' Fills a TreeView with domain names read from the suite's domain table, kept either in an Access
' file or in SQL Server depending on the configured back end. LoadDomainNodes can first empty the
' domain and server tables when clean is set. If the domain query reports no data, a late-bound
' component is asked to rebuild the list before it is read back. Each domain row becomes a
' top-level node, or a child of the first root when Category is set, and unless subtree scanning
' is on it gets a "Searching computers..." placeholder child. The normal path and the error path
' both reach one shared label that closes the connection and recordset.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.Win32
Imports NTFSSecurityManagementSuiteCommon

Namespace NtfsSecurityReports

Partial Module ReportHelpers

    '*Function to get the domain list with respect to the forest
    Private Function LoadDomainNodes(ByRef ShowOnlyDomain As TreeView, ByRef SubTreeScanning As Boolean _
                          , ByRef Category As Boolean, ByRef Value As String, ByRef clean As Boolean) As Boolean
        ' Any runtime error jumps to the handler, which logs it, returns False and resumes at the
        ' cleanup label so the domain list objects are still closed.
        On Error GoTo GetDomainEx_Error
        Dim blnOpen As Boolean
        Dim vDM As Object
        Dim zNTFSSADomainList_conn As Object
        Dim zNTFSSADomainList_rst As Object
        Dim ObjTreeNode As TreeNode = New TreeNode()
        Dim zSQLDomainList_conn As Object
        Dim zSQLDomainList_rst As Object
        Dim blnRecordsetOpen As Boolean
        Dim sReturnValue As String = String.Empty
        zSQLDomainList_conn = Nothing
        zSQLDomainList_rst = Nothing
        blnOpen = False
        blnRecordsetOpen = False
        ' Set to False only on the error path below, so the early exit still returns True.
        LoadDomainNodes = True
        ' Emptying both tables here happens before the HasData check below, and that check decides
        ' whether the component regenerates the list.
        If clean = True Then
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                DeleteTableRows("tblDomains", mGlob.CurrentPath("NTFSSAMain.lst", True), "")
                DeleteTableRows("tblServers", mGlob.CurrentPath("NTFSSAMain.lst", True), "")
                sReturnValue = NTFS_MDB_DOMAIN_QUERY
            ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                ReportHelpers.ZapSQLTable("[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + "MainDBtblDomains]", NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName(), "")
                ReportHelpers.ZapSQLTable("[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + "MainDBtblServers]", NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName(), "")
                sReturnValue = "Select * from [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + "MainDBtblDomains]"
            End If
        ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            sReturnValue = NTFS_MDB_DOMAIN_QUERY
        ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            sReturnValue = "Select * from [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + "MainDBtblDomains]"
        End If

        ' VB.IIf evaluates both arguments, so the SQL database name and the Access path are both
        ' computed whatever the back end; only the matching one is passed.
        If ReportHelpers.HasData(sReturnValue, VB.IIf(NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName(), mGlob.CurrentPath("NTFSSAMain.lst", True))) = False Then
            ' Only this image key stamps TreeLastRefreshed with the current time.
            If Value = "greencomputer" Then
                TreeLastRefreshed = Now
            End If

            ' The error log path is assigned before any other member of the component is used.
            vDM = CreateObject("NTFSSecSuiteSupport.ARKInfo")
            vDM.ErrorLogFileName = mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True)

            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                vDM.IsMDB = True
            Else
                vDM.IsMDB = False
                ' The condition 1=2 matches no rows, so the recordset carries the table's columns
                ' with no data; if opening it fails the function leaves early, still returning
                ' True, with nothing added to the tree.
                If GetSQLRecordSet(zSQLDomainList_conn, zSQLDomainList_rst, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName(), "Select * from [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + "MainDBtblDomains] where 1=2") = False Then
                    Exit Function
                End If
                vDM.rsSQLConnct = zSQLDomainList_rst
            End If
            vDM.GetDomainList(mGlob.CurrentPath("NTFSSAMain.lst", True))
            ' The SQL objects are closed and set to Nothing right after GetDomainList, so the
            ' error handler's Nothing checks skip them later.
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase <> mGlob.backendDatabase.MSAccess Then
                CloseRecordsetEx(zSQLDomainList_rst)
                CloseDBConnectionEx(zSQLDomainList_conn)
                zSQLDomainList_rst = Nothing
                zSQLDomainList_conn = Nothing
            End If
            vDM = Nothing

        End If

        zNTFSSADomainList_conn = CreateObject("ADODB.Connection")
        zNTFSSADomainList_rst = CreateObject("ADODB.Recordset")

        If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

            ' Open the DBPath
            zNTFSSADomainList_conn = CreateObject("ADODB.Connection")
            zNTFSSADomainList_rst = CreateObject("ADODB.Recordset")


            ' The list is read back through a connection named by the data handler, separate from
            ' the one used for the rebuild.
            blnOpen = ReportHelpers.OpenConnection(zNTFSSADomainList_conn, StartupModule.GObj_DataHandler.DbName("DomainList"))

            If blnOpen = True Then

                ' Forward-only and read-only are enough because each row is read once, in order.
                blnRecordsetOpen = ReportHelpers.OpenRecordSet(zNTFSSADomainList_rst, NTFS_MDB_DOMAIN_QUERY, zNTFSSADomainList_conn, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly)

            End If
        ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            blnOpen = ReportHelpers.OpenDBConnectionEx(zNTFSSADomainList_conn, StartupModule.GObj_DataHandler.SingleSQLDbName("DomainList"))
            If blnOpen = True Then
                blnRecordsetOpen = mGlob.OpenRecordsetEx(zNTFSSADomainList_conn, zNTFSSADomainList_rst, "Select * from [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + "MainDBtblDomains]")

            End If

        End If


        If blnOpen = True Then
            If blnRecordsetOpen = True Then
                ' Every row is visited once until EOF; an empty table leaves the tree as it was.
                Do Until zNTFSSADomainList_rst.EOF

                    If Category = True Then

                        'Function to view the domain name along with the forest name when the forest need chosen
                        If Category = True Then
                            ' With Category set, domains are added under the first root node,
                            ' which must already exist; otherwise Nodes(0) raises an error and the
                            ' function returns False.
                            If ShowOnlyDomain.Nodes(0).Nodes.ContainsKey(zNTFSSADomainList_rst("Domain Name").Value) = False Then
                                ObjTreeNode = ShowOnlyDomain.Nodes(0).Nodes.Add(zNTFSSADomainList_rst("Domain Name").Value, zNTFSSADomainList_rst("Domain Name").Value, Value, Value)


                            End If
                        Else

                            If ShowOnlyDomain.Nodes.ContainsKey(zNTFSSADomainList_rst("Domain Name").Value) = False Then
                                ObjTreeNode = ShowOnlyDomain.Nodes.Add("", zNTFSSADomainList_rst("Domain Name").Value, Value, Value)

                            End If
                        End If

                    Else

                        ' For a domain CORP on frmChooseComputers without subtree scanning, the
                        ' lookup key is "DCORP", which matches the Name the node receives further
                        ' down on an earlier load.
                        If ShowOnlyDomain.Nodes.ContainsKey(VB.IIf(SubTreeScanning = False AndAlso ShowOnlyDomain.FindForm().Name = "frmChooseComputers", "D", "") & zNTFSSADomainList_rst("Domain Name").Value) = False Then
                            ' Keyed by domain name; on the choose-computers form the Name gets its prefix further down.
                            ObjTreeNode = ShowOnlyDomain.Nodes.Add(zNTFSSADomainList_rst("Domain Name").Value, zNTFSSADomainList_rst("Domain Name").Value, Value, Value)

                        End If
                    End If

                    If SubTreeScanning = False Then

                        ' The placeholder is keyed by its own text, so a node that already has it
                        ' does not get a second one.
                        If ObjTreeNode.Nodes.ContainsKey("Searching computers...") = False Then
                            ObjTreeNode.Nodes.Add("Searching computers...", "Searching computers...", "torch", "torch")
                        End If
                        If (ShowOnlyDomain.FindForm().Name = "frmChooseComputers") Then
                            ' Prefixing with "D" gives the domain node a Name that differs from
                            ' its text on that form.
                            ObjTreeNode.Name = "D" & ObjTreeNode.Text
                        End If
                    Else
                        ' With subtree scanning, the Name stays the plain domain text and no
                        ' placeholder child is added.
                        ObjTreeNode.Name = ObjTreeNode.Text

                    End If
                    ' Without this step EOF would never be reached and the loop would not end.
                    zNTFSSADomainList_rst.MoveNext()
                Loop
            End If
        End If
GetDomainEx_Resume:
        ' The close routines are chosen by back end, matching how the connection and recordset
        ' were opened above.
        If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            'Close Domain list recordset
            ReportHelpers.CloseRecordset(zNTFSSADomainList_rst, True)

            'Close the connection
            ReportHelpers.CloseConnection(zNTFSSADomainList_conn)
        Else
            'Close Domain list recordset
            ReportHelpers.CloseRecordsetEx(zNTFSSADomainList_rst)

            'Close the connection
            ReportHelpers.CloseDBConnectionEx(zNTFSSADomainList_conn)
        End If
        Exit Function

GetDomainEx_Error:
        ' Err.Number and Err.Description are passed to the log before any cleanup call runs.
        mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "GetDomainEx")
        LoadDomainNodes = False
        ' Only the SQL rebuild objects that are still set are closed here; the domain list objects
        ' are closed after the Resume.
        If Not zSQLDomainList_rst Is Nothing Then CloseRecordsetEx(zSQLDomainList_rst)
        If Not zSQLDomainList_conn Is Nothing Then CloseDBConnectionEx(zSQLDomainList_conn)

        Resume GetDomainEx_Resume
    End Function

End Module
End Namespace
