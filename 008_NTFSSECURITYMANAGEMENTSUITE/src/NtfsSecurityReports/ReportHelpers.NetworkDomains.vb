' Fills a TreeView with network domain nodes read from the suite's domain table, which is kept
' either in an Access database or in SQL Server, depending on the configured backend. A forced
' call first empties the stored domain and server tables. Whenever the domain query then finds
' nothing, the ARKInfo support object is asked to enumerate the network's domains, and only
' afterwards are the stored rows read back into the tree. Errors jump to a handler that logs them
' and resumes at the shared cleanup block, which closes the connections and recordsets the active
' backend used.
Imports System.Windows.Forms
Imports NTFSSecurityManagementSuiteCommon
Imports NtfsSecurityReports.StartupModule

Namespace NtfsSecurityReports
Partial Module ReportHelpers

    'Refresh time

    Public Function GetDomains(ByRef ATree As TreeView, ByRef ABOnlyDomains As Boolean, ByRef ABWithRoot As Boolean, ByRef AStr_SelPict As String, ByRef ABForced As Boolean) As Boolean
        ' Any runtime error, including a failed tree or form lookup, is logged at L1, and control
        ' then resumes at L0 so the database objects are still closed.
        On Error GoTo L1

        ' Refers to the last node added by the loop below; it is reassigned only when a new domain
        ' node is created.
        Dim LO_DomNode As New TreeNode()
        Dim STR_Query As String
        Dim BO_COnexOk As Boolean
        Dim BO_DataExists As Boolean
        Dim BO_GetDomains As Boolean

        Dim LO_connDomains As Object = Nothing
        Dim LO_RsDomains As Object = Nothing

        Dim LO_ARKInfo As Object
        Dim LO_MyDBConnection As Object
        Dim LO_MyRecordSet As Object

        STR_Query = String.Empty
        LO_MyDBConnection = Nothing
        LO_MyRecordSet = Nothing
        BO_COnexOk = False
        BO_DataExists = False
        BO_GetDomains = True

        ' Emptying both the domain and server tables leaves the later data check with nothing to
        ' find, so the network is enumerated again.
        If ABForced Then

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                '-----Delete data in MDB
                Call DeleteTableRows("tblDomains", CurrentPath("NTFSSAMain.lst", True), "")
                Call DeleteTableRows("tblServers", CurrentPath("NTFSSAMain.lst", True), "")
                STR_Query = NTFS_MDB_DOMAIN_QUERY
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then

                '-----Delete data in MSSQLServer
                Call ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName & "MainDBtblDomains]", ADConnectionManager.GetSQLDBName, "")
                Call ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName & "MainDBtblServers]", ADConnectionManager.GetSQLDBName, "")
                STR_Query = "Select * from [" & ADConnectionManager.GetSQLTablesName & "MainDBtblDomains]"

            End If

        Else

            'No delete data
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                'Only for MDB
                STR_Query = NTFS_MDB_DOMAIN_QUERY

            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                'For SQSrv
                STR_Query = "Select * from [" & ADConnectionManager.GetSQLTablesName & "MainDBtblDomains]"

            End If

        End If

        ' The check runs against the SQL database name or the MDB file path, chosen by backend;
        ' the network is queried only when no stored domains are found.
        If Not HasData(STR_Query, CStr(IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer, ADConnectionManager.GetSQLDBName, CurrentPath("NTFSSAMain.lst", True)))) Then

            ' Refresh time is recorded only for trees using the "greencomputer" image, and only
            ' when a fresh enumeration is about to run.
            If AStr_SelPict = "greencomputer" Then
                TreeLastRefreshed = Now
            End If

            LO_ARKInfo = CreateObject("NTFSSecSuiteSupport.ARKInfo")
            With LO_ARKInfo
                .ErrorLogFileName = CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True)
            End With

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                LO_ARKInfo.IsMDB = True

            Else

                LO_ARKInfo.IsMDB = False
                ' The "where 1=2" filter returns no rows but carries the table's columns, and that
                ' empty recordset is handed to ARKInfo as its SQL target; if it cannot be opened,
                ' the method returns without filling the tree.
                If Not GetSQLRecordSet(LO_MyDBConnection, LO_MyRecordSet, ADConnectionManager.GetSQLDBName, "Select * from [" & ADConnectionManager.GetSQLTablesName & "MainDBtblDomains] where 1=2") Then
                    Return BO_GetDomains
                End If
                LO_ARKInfo.rsSQLConnct = LO_MyRecordSet

            End If

            '-----Get the domains in the network
            Call LO_ARKInfo.GetDomainList(CurrentPath("NTFSSAMain.lst", True))
            '-----Close the database
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                ' These are closed and cleared before the read below opens its own connection to
                ' the same table.
                Call CloseRecordsetEx(LO_MyRecordSet)
                Call CloseDBConnectionEx(LO_MyDBConnection)
                LO_MyRecordSet = Nothing
                LO_MyDBConnection = Nothing
            End If
            LO_ARKInfo = Nothing
        End If

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

            LO_connDomains = CreateObject("ADODB.Connection")
            LO_RsDomains = CreateObject("ADODB.Recordset")
            BO_COnexOk = OpenConnection(LO_connDomains, GObj_DataHandler.DbName("DomainList"))

            If BO_COnexOk Then
                ' A forward-only, read-only recordset is enough because the rows are walked once
                ' from start to end.
                BO_DataExists = OpenRecordSet(LO_RsDomains, NTFS_MDB_DOMAIN_QUERY, LO_connDomains, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly)
            End If

        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then

            BO_COnexOk = OpenDBConnectionEx(LO_connDomains, GObj_DataHandler.SingleSQLDbName("DomainList"))

            If BO_COnexOk Then
                BO_DataExists = mGlob.OpenRecordsetEx(LO_connDomains, LO_RsDomains, "Select * from [" & ADConnectionManager.GetSQLTablesName & "MainDBtblDomains]")
            End If

        End If

        If BO_COnexOk Then

            If BO_DataExists Then

                Do While Not LO_RsDomains.EOF

                    ' With a root, domains become children of the first top-level node; otherwise
                    ' they are added at top level. A domain such as CORP is skipped when either
                    ' key CORP or DCORP already exists, because the choose-computers form stores
                    ' domain keys with the D prefix.
                    If ABWithRoot Then
                        If Not ATree.Nodes(0).Nodes.ContainsKey(LO_RsDomains("Domain Name").Value) AndAlso Not ATree.Nodes(0).Nodes.ContainsKey("D" & LO_RsDomains("Domain Name").Value) Then
                            LO_DomNode = ATree.Nodes(0).Nodes.Add(LO_RsDomains("Domain Name").Value, LO_RsDomains("Domain Name").Value, AStr_SelPict, AStr_SelPict)
                        End If
                    Else
                        If Not ATree.Nodes.ContainsKey(LO_RsDomains("Domain Name").Value) AndAlso Not ATree.Nodes.ContainsKey("D" & LO_RsDomains("Domain Name").Value) Then
                            LO_DomNode = ATree.Nodes.Add(LO_RsDomains("Domain Name").Value, LO_RsDomains("Domain Name").Value, AStr_SelPict, AStr_SelPict)
                        End If
                    End If

                    ' In full mode each domain gets a single "Searching computers..." placeholder
                    ' child with the torch image, so the node shows an expander before its
                    ' computers are loaded.
                    If ABOnlyDomains = False Then
                        If Not LO_DomNode.Nodes.ContainsKey("Searching computers...") Then
                            LO_DomNode.Nodes.Add("Searching computers...", "Searching computers...", "torch", "torch")
                        End If

                        ' FindForm returns the containing form; the key is renamed after the
                        ' duplicate check above, which is why that check also looks for the
                        ' prefixed key.
                        If ATree.FindForm.Name = "frmChooseComputers" Then
                            '-----add prefix to avoid overrite on nodes in chooseComputers form
                            LO_DomNode.Name = "D" & LO_DomNode.Text
                        End If
                    Else
                        '-----when we just show the domains in chooseComputers form
                        LO_DomNode.Name = LO_DomNode.Text
                    End If

                    LO_RsDomains.MoveNext()

                Loop

            End If

        End If

' Reached both after normal completion and through Resume L0 from the error handler; it closes the
' objects of the active backend.
L0:

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

            CloseRecordset(LO_RsDomains, True)
            CloseConnection(LO_connDomains)

        Else

            CloseRecordsetEx(LO_RsDomains)
            CloseDBConnectionEx(LO_connDomains)
            ' On SQL Server the schema recordset and its connection are closed here as well,
            ' covering an error raised before they were closed after enumeration.
            CloseRecordsetEx(LO_MyRecordSet)
            CloseDBConnectionEx(LO_MyDBConnection)

        End If

        Return BO_GetDomains

L1:

        ' The error is logged under the module name "mGlob" and the function name, and execution
        ' then continues at the cleanup block instead of reaching the caller.
        WriteToLog(Err.Number, Err.Description, "mGlob", "GetDomains")
        Resume L0
    End Function

End Module
End Namespace
