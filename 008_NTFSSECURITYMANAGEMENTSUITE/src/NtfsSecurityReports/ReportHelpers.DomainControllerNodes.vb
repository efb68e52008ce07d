' Fills a Windows Forms tree with the domain controllers of one domain. It reads them from the
' back-end database, which is an Access file or SQL Server depending on
' ADConnectionManager.BackEndDatabase. FillTreeWithComputers_OnlyDC is the entry point: it locks
' painting, then chooses a reader by enumeration mode. GetComputersInDomain_OnlyDC reads
' tblServers and first runs a COM enumeration when that table holds no rows for the domain, while
' AddNodes_OnlyDC reads only tblADServers as it stands. Both readers build nodes the same way:
' with a root domain node they replace its placeholder child, otherwise they rebuild the whole
' tree at top level.
Imports NTFSSecurityManagementSuiteCommon

Namespace NtfsSecurityReports
Partial Module ReportHelpers

#Region " Fields and Structures"
#End Region
    ''' <summary>
    ''' Lists the DCs of one domain from tblServers, filling that table first through a COM
    ''' enumeration component when it holds no rows for the domain. The result is set to True before
    ''' any database work and no later line changes it, so callers get True even when an error was
    ''' logged or the SQL Server recordset could not be opened.
    ''' </summary>
    Public Function GetComputersInDomain_OnlyDC(ByRef ATree As TreeView, ByRef ANodeDomain As TreeNode, ByRef ABWithSelectedPicture As Boolean, ByRef AStr_SelPict As String, Optional ByRef AStr_DomainName As String = "", Optional ByRef ABWithRoot As Boolean = True) As Boolean
        ' Any runtime error jumps to L1, which logs it and resumes at L0, so the recordset and
        ' connection are still closed.
        On Error GoTo L1
        Dim Str_TemSQL As String = String.Empty
        Dim Result As Boolean
        Dim Str_DomainName As String
        Dim ObjADSearch As Object
        Dim objADConnect As Object = Nothing
        Dim objADServersRS As Object = Nothing
        Dim NodX As TreeNode
        Dim ObjConnectSQL As Object
        Dim rsSQLConnect As Object
        Dim Int_Count As Short
        Dim connectionState As Boolean
        ObjConnectSQL = Nothing
        rsSQLConnect = Nothing
        Result = False
        connectionState = False

        ' The domain node's text names the domain only when ABWithRoot is True and a node is
        ' given; in every other case AStr_DomainName is used, so a call without a root must pass
        ' the name.
        If ABWithRoot And Not ANodeDomain Is Nothing Then
            Str_DomainName = ANodeDomain.Text
        Else
            Str_DomainName = AStr_DomainName
        End If
        GetComputersInDomain_OnlyDC = True
        ' Picks the tblServers query text for the active back end; the SQL Server table name is
        ' the table-name prefix + "MainDB" + "tblServers", inside brackets.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            Str_TemSQL = NTFS_MDB_COMPUTER_QUERY
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            Str_TemSQL = "Select * from [" + ADConnectionManager.GetSQLTablesName + "MainDB" + "tblServers" & "]"
        End If
        ' Enumeration runs only when tblServers has no row for this domain, so once a domain is
        ' listed it is read from the table from then on. Single quotes in the name are doubled for
        ' the SQL literal, e.g. O'Brien becomes O''Brien. IIf evaluates both branches, so the file
        ' path and the SQL database name are both computed before one is chosen.
        If Not HasData(Str_TemSQL + " where [Domain Name]='" + Replace(Str_DomainName, "'", "''") + "'", IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, CurrentPath("NTFSSAMain.lst", True), ADConnectionManager.GetSQLDBName)) Then
            ObjADSearch = CreateObject("NTFSSecSuiteSupport.ARKInfo")
            ObjADSearch.ErrorLogFileName = CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True)
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ObjADSearch.IsMDB = True
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                ObjADSearch.IsMDB = False
                ' The 1=2 condition matches no rows, so this recordset hands the component only
                ' the tblServers columns and an open connection; if it cannot be opened the
                ' function exits at once, still returning True.
                If Not GetSQLRecordSet(ObjConnectSQL, rsSQLConnect, ADConnectionManager.GetSQLDBName(), "Select * from [" + ADConnectionManager.GetSQLTablesName + "MainDB" + "tblServers] where 1=2") Then Exit Function
                ObjADSearch.rsSQLConnct = rsSQLConnect
            End If
            ' The Access file path is passed for both back ends; IsMDB, set above, is what tells
            ' the component which one is in use.
            ObjADSearch.GetComputersInDomain(Str_DomainName, CurrentPath("NTFSSAMain.lst", True), 0)
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                ' The schema recordset and its connection are closed here, because L0 closes only
                ' the handles opened below.
                CloseRecordsetEx(rsSQLConnect)
                CloseDBConnectionEx(ObjConnectSQL)
            End If
            ObjADSearch = Nothing
        End If
        'Adding Computers as Children of Each Domain
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            objADConnect = CreateObject("ADODB.Connection")
            objADServersRS = CreateObject("ADODB.Recordset")
            OpenConnection(objADConnect, CurrentPath("NTFSSAMain.lst", True))
            ' Both back ends filter on [Server Type]='DC', so any non-DC rows in tblServers are
            ' left out of the tree.
            OpenRecordSet(objADServersRS, "Select * from tblServers where [Domain Name]='" + Replace(Str_DomainName, "'", "''") + "' and [Server Type]='DC'", objADConnect, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            If OpenDBConnectionEx(objADConnect, ADConnectionManager.GetSQLDBName) Then
                OpenRecordsetEx(objADConnect, objADServersRS, "Select * from [" + ADConnectionManager.GetSQLTablesName + "MainDB" + "tblServers] where [Domain Name]='" & Replace(Str_DomainName, "'", "''") & "' and [Server Type]='DC'")
            End If
        End If
        Int_Count = 0
        ' Root mode expects the domain node to already hold a placeholder as its first child. An
        ' empty result relabels that placeholder and gives both it and the domain error icons,
        ' while any row removes it before the hosts are added.
        If ABWithRoot And Not ANodeDomain Is Nothing Then
            If objADServersRS.EOF Then
                ANodeDomain.FirstNode.Text = "No Servers/Workstations found"
                ANodeDomain.ImageKey = "domainerror"
                ANodeDomain.FirstNode.ImageKey = "computererror"
                ANodeDomain.FirstNode.SelectedImageKey = "computererror"
            Else
                ANodeDomain.Nodes(0).Remove()
                While Not (objADServersRS.EOF)
                    ' Each host becomes a child whose key is "D" + domain text + "\" + host name.
                    ' For example, domain CORP and host DC01 give key DCORP\DC01 with text DC01.
                    ' AStr_SelPict is used as both image and selected image unless
                    ' ABWithSelectedPicture overrides the latter.
                    NodX = ANodeDomain.Nodes.Add("D" & ANodeDomain.Text & "\" & objADServersRS("Host Name").value, objADServersRS("Host Name").value, AStr_SelPict, AStr_SelPict)
                    If ABWithSelectedPicture Then
                        NodX.SelectedImageKey = "greencomputersel"
                    End If
                    objADServersRS.MoveNext()
                End While
            End If
        Else
            ' Without a root node the tree is cleared, and the hosts, or a single keyless error
            ' node, go in at the top level.
            ATree.Nodes.Clear()
            If objADServersRS.EOF Then
                ATree.Nodes.Add("", "No Servers/Workstations found", "domainerror")
            Else
                While Not (objADServersRS.EOF)
                    NodX = ATree.Nodes.Add("D" & Str_DomainName & "\" & objADServersRS("Host Name").Value, objADServersRS("Host Name").Value, AStr_SelPict, AStr_SelPict)
                    If ABWithSelectedPicture Then
                        NodX.SelectedImageKey = "greencomputersel"
                    End If
                    objADServersRS.MoveNext()
                End While
            End If
        End If
' Cleanup is reached both after a normal run and from the error handler; any back end other than
' Access takes the SQL Server close calls.
L0:     If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            CloseRecordset(objADServersRS, True)
            CloseConnection(objADConnect)
        Else
            CloseRecordsetEx(objADServersRS)
            CloseDBConnectionEx(objADConnect)
        End If
        Exit Function
' The error number and description are written to the log under the name mGlob, then control
' resumes at L0.
L1:     WriteToLog(Err.Number, Err.Description, "mGlob", "GetComputersInDomain_OnlyDC")
        Resume L0
    End Function
    ''' <summary>
    ''' Refreshes one domain's DC list in the tree, showing a wait cursor and locking window
    ''' painting for the whole run. The enumeration mode picks the source: domain enumeration goes
    ''' through GetComputersInDomain_OnlyDC and tblServers, AD mode may run an enumeration before
    ''' reading tblADServers, and any other mode reads tblADServers as it stands.
    ''' </summary>
    Public Sub FillTreeWithComputers_OnlyDC(ByRef ATTreeView As TreeView, ByRef ANodeDomain As TreeNode, Optional ByRef ABWithSelectedPicture As Boolean = True, Optional ByRef AStr_SelPict As String = "greencomputer", Optional ByRef AStr_DomainName As String = "", Optional ByRef ABWithRoot As Boolean = True)
        Dim Str_DomainName As String
        Dim Str_TableName As String
        Dim Result As Boolean
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        ATTreeView.ImageList = MainForm.img16by16
        ATTreeView.Refresh()
        ' LockWindowUpdate on the owning form stops repainting while nodes are added;
        ' LockWindowUpdate(0) releases it near the end, and Processing is set for the same span.
        LockWindowUpdate(ATTreeView.FindForm.Handle.ToInt32())
        Processing = True
        If ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.NTFS_DOMAIN_ENUMERATION Then
            GetComputersInDomain_OnlyDC(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
        ElseIf ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.ADModeEnumeration Then
            Str_DomainName = String.Empty
            ' Uses the same domain-name rule as the readers: node text only with ABWithRoot and a
            ' node, otherwise AStr_DomainName.
            If ABWithRoot And Not ANodeDomain Is Nothing Then
                Str_DomainName = ANodeDomain.Text
            Else
                Str_DomainName = AStr_DomainName
            End If
            Str_TableName = String.Empty
            ' Str_TableName stays empty for Access; for SQL Server it puts MainDB between the
            ' table prefix and tblADServers in the delete below.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then Str_TableName = "MainDB"
            ' When GetBindingOptions succeeds for the domain, the stored credentials are loaded
            ' and an enumeration is started before the nodes are read.
            If ADConnectionManager.GetBindingOptions(Str_DomainName, False, Nothing, True) Then
                ' The shared user name and password are cleared first, so values left from an
                ' earlier domain are not reused; after GetBindingCredentials, the value left in
                ' Result becomes IsLocalBinding.
                ADConnectionManager.ServerEnumUserName = String.Empty
                ADConnectionManager.ServerEnumPassword = String.Empty
                Result = False
                ADConnectionManager.GetBindingCredentials(Str_DomainName, ADConnectionManager.ServerEnumUserName, ADConnectionManager.ServerEnumPassword, Result)
                ADConnectionManager.IsLocalBinding = Result
                ' ShowStatusEnumeration gets the same tree arguments as AddNodes_OnlyDC and runs
                ' before it, so the nodes come from tblADServers as the enumeration left it.
                ADConnectionManager.ShowStatusEnumeration("enumerate", ADConnectionManager.ServerEnumUserName, ADConnectionManager.ServerEnumPassword, ADConnectionManager.IsLocalBinding, ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
                AddNodes_OnlyDC(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
            Else
                ' Without binding options, the domain's rows in tblADServers are deleted first, so
                ' the AddNodes_OnlyDC call that follows finds none and shows the "No
                ' Servers/Workstations found" markers instead of stale hosts.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    DeleteTableRows("tblADServers", CurrentPath("NTFSSAMain.lst", True), "[Domain Name]=" + Quotes(Str_DomainName))
                Else
                    ZapSQLTable("[" + ADConnectionManager.GetSQLTablesName + Str_TableName + "tblADServers]", ADConnectionManager.GetSQLDBName(), "[Domain Name]=" + Quotes(Str_DomainName))
                End If
                AddNodes_OnlyDC(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
                'domainerror for WMI
                If (Not ANodeDomain Is Nothing AndAlso ANodeDomain.ImageKey = "domainerror") Then
                    ANodeDomain.FirstNode.Text = "No Servers/Workstations found"
                    ANodeDomain.ImageKey = "domainerror"
                    ANodeDomain.FirstNode.ImageKey = "computererror"
                    ANodeDomain.FirstNode.SelectedImageKey = "computererror"
                End If
            End If
        Else
            ' Any other enumeration mode does no enumeration or deletion and just shows what
            ' tblADServers already holds for the domain.
            AddNodes_OnlyDC(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
            If (Not ANodeDomain Is Nothing AndAlso ANodeDomain.ImageKey = "domainerror") Then
                ANodeDomain.FirstNode.Text = "No Servers/Workstations found"
                ANodeDomain.ImageKey = "domainerror"
                ANodeDomain.FirstNode.ImageKey = "computererror"
                ANodeDomain.FirstNode.SelectedImageKey = "computererror"
            End If
        End If

        ' On every path that reaches the end, the owning form is enabled, Processing is cleared,
        ' painting is unlocked and the default cursor is restored.
        ATTreeView.FindForm().Enabled = True
        Processing = False
        LockWindowUpdate(0)
        System.Windows.Forms.Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Lists the domain controllers stored in tblADServers for one domain, with the same tree
    ''' layout as GetComputersInDomain_OnlyDC but with no enumeration. Any exception is logged and
    ''' swallowed; the tree may be left partly filled, and the handles are closed.
    ''' </summary>
    Public Sub AddNodes_OnlyDC(ByRef ATree As TreeView, ByRef ANodeDomain As TreeNode, ByRef ABWithSelectedPicture As Boolean, ByRef AStr_SelPict As String, Optional ByRef AStr_DomainName As String = "", Optional ByRef ABWithRoot As Boolean = True)
        Dim Result As Boolean
        Dim TNXX As TreeNode
        Dim Loc_Ds_NTFSMD As New Object
        Dim ObjConnect As Object = Nothing
        Dim ObjReSet As Object = Nothing
        Dim Str_DomainName As String = String.Empty
        Dim Int_Count As Short
        Result = False
        Dim ConnectionState As Boolean = False

        'Adding Computers as Children of Each Domain
        Try

            If ABWithRoot And Not ANodeDomain Is Nothing Then
                Str_DomainName = ANodeDomain.Text
            Else
                Str_DomainName = AStr_DomainName
            End If

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ObjConnect = CreateObject("ADODB.Connection")
                ObjReSet = CreateObject("ADODB.Recordset")
                ' Result records whether the connection opened; when it did not, no recordset is
                ' opened and the tree is left unchanged, though the connection close below still
                ' runs.
                Result = OpenConnection(ObjConnect, CurrentPath("NTFSSAMain.lst", True))
            Else
                Result = OpenDBConnectionEx(ObjConnect, ADConnectionManager.GetSQLDBName)
            End If
            If Result Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ' Reads tblADServers rather than tblServers, with the same DC filter and quote
                    ' doubling as GetComputersInDomain_OnlyDC; for SQL Server the table name is
                    ' prefix + "MainDB" + "tblADServers".
                    ConnectionState = OpenRecordSet(ObjReSet, "Select * from tblADServers where [Domain Name]='" + Replace(Str_DomainName, "'", "''") + "' and [Server Type]='DC'", ObjConnect, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly)
                Else
                    ConnectionState = OpenRecordsetEx(ObjConnect, ObjReSet, "Select * from [" + ADConnectionManager.GetSQLTablesName + "MainDB" + "tblADServers] where [Domain Name]='" + Replace(Str_DomainName, "'", "''") + "' and [Server Type]='DC'")
                End If
                ' ConnectionState holds whether the recordset opened; only then is the tree
                ' touched, and the recordset close below runs either way.
                If ConnectionState Then
                    Int_Count = 0
                    If ABWithRoot And Not ANodeDomain Is Nothing Then
                        If ObjReSet.EOF Then
                            ANodeDomain.FirstNode.Text = "No Servers/Workstations found"
                            ANodeDomain.ImageKey = "domainerror"
                            ANodeDomain.FirstNode.ImageKey = "computererror"
                            ANodeDomain.FirstNode.SelectedImageKey = "computererror"
                        Else
                            ' The placeholder child is removed only when at least one DC row
                            ' exists; an empty result keeps it and relabels it instead.
                            ANodeDomain.Nodes(0).Remove()
                            While Not (ObjReSet.EOF)
                                ' Uses the same key as the tblServers reader: "D" + domain node
                                ' text + "\" + host name.
                                TNXX = ANodeDomain.Nodes.Add("D" & ANodeDomain.Text & "\" & ObjReSet("Host Name").value, ObjReSet("Host Name").value, AStr_SelPict, AStr_SelPict)
                                If ABWithSelectedPicture Then
                                    TNXX.SelectedImageKey = "greencomputersel"
                                End If
                                ObjReSet.MoveNext()
                            End While
                        End If
                    Else
                        ATree.Nodes.Clear()
                        If ObjReSet.EOF Then
                            ATree.Nodes.Add("", "No Servers/Workstations found", "domainerror")
                        Else
                            While Not (ObjReSet.EOF)
                                TNXX = ATree.Nodes.Add("D" & Str_DomainName & "\" & ObjReSet("Host Name").Value, ObjReSet("Host Name").Value, AStr_SelPict, AStr_SelPict)
                                If ABWithSelectedPicture Then
                                    TNXX.SelectedImageKey = "greencomputersel"
                                End If
                                ObjReSet.MoveNext()
                            End While
                        End If
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseRecordset(ObjReSet, True)
                Else
                    CloseRecordsetEx(ObjReSet)
                End If
            End If
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseConnection(ObjConnect)
            Else
                CloseDBConnectionEx(ObjConnect)
            End If
        Catch Er As Exception
            ' In a Catch block, VB also fills the Err object from the caught exception, so
            ' Err.Number and Err.Description describe it here.
            WriteToLog(Err.Number, Err.Description, "mGlob", "AddNodes_OnlyDC")
            ' Handles are closed again in the handler because the exception may have come before
            ' the normal close calls ran.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseRecordset(ObjReSet, True)
                CloseConnection(ObjConnect)
            Else
                CloseRecordsetEx(ObjReSet)
                CloseDBConnectionEx(ObjConnect)
            End If
            If Not ObjConnect Is Nothing Then
                ObjConnect = Nothing
            End If
            If Not ObjReSet Is Nothing Then
                ObjReSet = Nothing
            End If
        Finally
        End Try
    End Sub

End Module
End Namespace
