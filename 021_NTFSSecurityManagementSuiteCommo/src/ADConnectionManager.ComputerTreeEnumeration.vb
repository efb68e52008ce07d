' Fills a Windows Forms TreeView with Active Directory domains read from the domain table of the
' configured back end (an Access file or SQL Server), and collects computer names for one domain
' from Active Directory. GetADDomainsEX can first clear the domain and server tables, then reads
' distinct domain rows and adds one node per domain, usually with a placeholder child for later
' expansion. GetADComputersInDomain checks, for each computer category switched on by shared
' flags, whether that domain already has rows of that type in the server table. Only when it has
' none does it call an enumerator and pass the returned name-to-type dictionary to
' SaveADComputerListToDB. The enumerators look up the domain's PDC name, run LDAP filters against
' it and keep only names that answer a ping, while the shared isCancelled flag is checked before
' querying and before saving.
Imports VB = Microsoft.VisualBasic
Imports System.DirectoryServices
Imports System.IO.FileStream
Imports NTFSSecurityManagementSuite.frmChooseComputers
Imports Microsoft.Win32
Imports System.Windows.Forms

Imports System.DirectoryServices.DirectoryEntry
Imports System.ServiceProcess.ServiceController
Imports Pelvera.Win32.Management.Manager
Imports System.ServiceProcess
Imports System.Security

Partial Public Class ADConnectionManager

    ''' <summary>
    ''' Adds domain nodes to ATree, either at top level or under its first root node, and returns
    ''' True only if the domain recordset was opened and read to the end. ABOnlyDomains decides
    ''' whether each node gets a "Searching computers..." placeholder and whether its key is
    ''' renamed. AStr_SelPict is used as both the normal and the selected image key.
    ''' </summary>
    Public Shared Function GetADDomainsEX(ByRef ATree As System.Windows.Forms.TreeView, ByRef ABOnlyDomains As Boolean, ByRef ABWithRoot As Boolean, ByRef AStr_SelPict As String, ByRef ABForced As Boolean) As Boolean
        ' Any runtime error jumps to Err_Handler, which logs it and resumes at Exit_Function, so
        ' the recordset and connection are closed on the success path and on the error path alike.
        On Error GoTo Err_Handler

        Dim vReturn As Boolean
        Dim vRes As Boolean
        Dim cnADOX As Object = Nothing
        Dim rsADOX As Object = Nothing

        Dim NewNode As New TreeNode

        vReturn = False
        ' This starts False and is set True only once the domain table has been read, so a
        ' failed open or a logged error returns False.
        GetADDomainsEX = False
        vRes = False

        ' Forcing clears both the domain table and the server table in whichever back end is
        ' active, and this happens before LoadADDomainList runs.
        If ABForced = True Then

            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                Zap("tblADDomains", CurrentPath("NTFSSAMain.lst", True), "")
                Zap("tblADServers", CurrentPath("NTFSSAMain.lst", True), "")
            ElseIf BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                ZapSQLTable("[" & GetSQLTablesName() & "MainDBtblADDomains]", GetSQLDBName(), "")
                ZapSQLTable("[" & GetSQLTablesName() & "MainDBtblADServers]", GetSQLDBName(), "")
            End If

        End If

        ' This is empty for Access and "MainDB" for SQL Server, so the SQL Server table name
        ' becomes the GetSQLTablesName prefix followed by "MainDBtblADDomains". That is the same
        ' name cleared on the forced path.
        Dim strSQLTables As Object = String.Empty

        If BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            strSQLTables = "MainDB"
        End If

        LoadADDomainList()

        ' If the back end is neither Access nor SQL Server, vReturn stays False, nothing is read
        ' and the function returns False, though the cleanup code still runs.
        If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            cnADOX = CreateObject("ADODB.Connection")
            rsADOX = CreateObject("ADODB.Recordset")

            vReturn = OpenConnection(cnADOX, CurrentPath("NTFSSAMain.lst", True))
        ElseIf BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            vReturn = OpenDBConnectionEx(cnADOX, GetSQLDBName())
        End If

        If vReturn = True Then
            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ' A forward-only, read-only cursor is enough because each row is read once, in
                ' order. DISTINCT removes fully duplicate rows, and the ContainsKey checks below
                ' guard against names that are already in the tree.
                vRes = OpenRecordSet(rsADOX, "Select distinct * from tblADDomains", cnADOX, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockReadOnly, CursorLocationEnum.adUseClient)
            ElseIf BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                vRes = OpenRecordsetEx(cnADOX, rsADOX, "Select distinct * from [" & GetSQLTablesName() & strSQLTables & "tblADDomains]")
            End If

            If vRes = True Then
                Do While Not rsADOX.EOF

                    Dim strNodeKey As String = rsADOX("Domain Name").Value
                    If ABOnlyDomains = False AndAlso ATree.FindForm.Name = "frmChooseComputers" Then
                        strNodeKey = "D" & strNodeKey
                    End If

                    ' With ABWithRoot, domains go under Nodes.Item(0), so the tree must already
                    ' hold a root node; otherwise the indexer throws and the error handler logs
                    ' it.
                    If ABWithRoot Then
                        If ATree.Nodes.Item(0).Nodes.ContainsKey(strNodeKey) = False Then
                            ' The node is first added with the plain domain name as both key and
                            ' text; only later is it renamed if the prefixed form is needed.
                            NewNode = ATree.Nodes.Item(0).Nodes.Add(rsADOX("Domain Name").Value, rsADOX("Domain Name").Value, AStr_SelPict, AStr_SelPict)
                        End If
                    Else
                        If ATree.Nodes.ContainsKey(strNodeKey) = False Then
                            NewNode = ATree.Nodes.Add(rsADOX("Domain Name").Value, rsADOX("Domain Name").Value, AStr_SelPict, AStr_SelPict)
                        End If
                    End If

                    If ABOnlyDomains = False Then

                        ' The placeholder child, shown with the "torch" image, marks a domain
                        ' whose computers have not been listed yet. The ContainsKey test stops
                        ' repeated calls from adding a second placeholder.
                        If NewNode.Nodes.ContainsKey("Searching computers...") = False Then

                            NewNode.Nodes.Add("Searching computers...", "Searching computers...", "torch", "torch")
                        End If

                        If ATree.FindForm.Name = "frmChooseComputers" Then
                            NewNode.Name = "D" & NewNode.Text
                        End If
                    Else
                        ' In domain-only mode the key is the plain text, which matches the
                        ' unprefixed key tested above.
                        NewNode.Name = NewNode.Text
                    End If

                    rsADOX.MoveNext()
                Loop
                GetADDomainsEX = True
            End If

        End If

Exit_Function:

        ' Cleanup picks the close routines that match the back end used to open the objects,
        ' mirroring the open calls above.
        If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            Call CloseRecordset(rsADOX, True)
        Else
            Call CloseRecordsetEx(rsADOX)
        End If

        If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            Call CloseConnection(cnADOX)
        Else
            Call CloseDBConnectionEx(cnADOX)
        End If

        Exit Function

Err_Handler:
        ' Resume clears the error and continues at Exit_Function, so the function returns with its
        ' value still False.
        WriteToLog(Err.Number, Err.Description, "mGlob", "GetDomainex")
        Resume Exit_Function

    End Function


    ''' <summary>
    ''' Collects computers for one domain into the back-end server table and returns True unless an
    ''' exception escapes. Each enabled category (domain controllers, servers, workstations) is
    ''' enumerated only when the table holds no rows of that type for the domain, so cached lists
    ''' are reused.
    ''' </summary>
    Public Shared Function GetADComputersInDomain(ByVal UserName As String, ByVal Password As String, ByVal LocalBinding As Boolean, ByRef ATree As System.Windows.Forms.TreeView, ByRef ANodeDomain As System.Windows.Forms.TreeNode, ByRef ABWithSelectedPicture As Boolean, ByRef AStr_SelPict As String, Optional ByRef AStr_DomainName As String = "", Optional ByRef ABWithRoot As Boolean = True) As Boolean
        Dim strDomainName As String
        GetADComputersInDomain = Nothing

        Dim cnADOX = Nothing
        Dim rsADOX = Nothing

        Dim NewNode As TreeNode = New TreeNode
        Dim myWSSName As Object = Nothing
        Try

            ' With ABWithRoot True and a domain node passed, for example a node with text
            ' "corp.local", the name comes from that node. Otherwise AStr_DomainName is used,
            ' which defaults to an empty string.
            If ABWithRoot = True And ANodeDomain Is Nothing = False Then
                strDomainName = ANodeDomain.Text
            Else
                strDomainName = AStr_DomainName
            End If


            ' This is set to True before any work, and an exception after this point is logged and
            ' the function returns False.
            GetADComputersInDomain = True

            ' Progress text goes to the shared processupdater, first in general terms and then
            ' with the domain name appended.
            processupdater.OnProcessStatusUpdate("Enumerating servers....")
            processupdater.OnProcessStatusUpdate("Enumerating servers in domain" & Space(1) & strDomainName)

            Dim strSQLTables As Object = String.Empty

            If BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                strSQLTables = "MainDB"
            End If

            ' Single quotes are doubled for the SQL literal, so "o'hara.local" becomes
            ' 'o''hara.local'. IIf evaluates both branches, so CurrentPath and GetSQLDBName are
            ' both called whichever back end is active; only the matching result is passed to
            ' HasData.
            If IsADDomainControllers = True Then
                If HasData("Select * from [" & GetSQLTablesName() & strSQLTables & "tblADServers] where [Domain Name]='" & Replace(strDomainName, "'", "''") & "'" & " AND [Server Type] = 'DC'", IIf(BackEndDatabase = mGlob.backendDatabase.MSAccess, CurrentPath("NTFSSAMain.lst", True), GetSQLDBName())) = False Then
                    Dim serverList = EnumerateDCComputersTreeNode(strDomainName, UserName, Password, LocalBinding)
                    ' When the user has cancelled, the enumerated list is discarded instead of
                    ' saved, and the next category can still be checked.
                    If isCancelled = False Then
                        SaveADComputerListToDB(strDomainName, serverList)
                    End If
                End If
            End If

            ' Member servers follow the same cache-then-enumerate pattern, keyed on Server Type
            ' 'Server'.
            If IsADServers = True Then
                If HasData("Select * from [" & GetSQLTablesName() & strSQLTables & "tblADServers] where [Domain Name]='" & Replace(strDomainName, "'", "''") & "'" & " AND [Server Type] = 'Server'", IIf(BackEndDatabase = mGlob.backendDatabase.MSAccess, CurrentPath("NTFSSAMain.lst", True), GetSQLDBName())) = False Then
                    Dim serverList = EnumerateServerComputersTreeNode(strDomainName, UserName, Password, LocalBinding)
                    If isCancelled = False Then
                        SaveADComputerListToDB(strDomainName, serverList)
                    End If
                End If
            End If

            ' Workstations follow the same pattern, keyed on Server Type 'Workstation'.
            If IsADWorkstations = True Then
                If HasData("Select * from [" & GetSQLTablesName() & strSQLTables & "tblADServers] where [Domain Name]='" & Replace(strDomainName, "'", "''") & "'" & " AND [Server Type] = 'Workstation'", IIf(BackEndDatabase = mGlob.backendDatabase.MSAccess, CurrentPath("NTFSSAMain.lst", True), GetSQLDBName())) = False Then
                    Dim serverList = EnumerateWorkstationComputersTreeNode(strDomainName, UserName, Password, LocalBinding)
                    If isCancelled = False Then
                        SaveADComputerListToDB(strDomainName, serverList)
                    End If
                End If
            End If

            processupdater.OnProcessStatusUpdate("Loading computers...")

        Catch ex As Exception
            ' Any failure in lookup, enumeration or saving is logged, and the result is turned
            ' back to False.
            WriteToLog(Err.Number, Err.Description, "mGlob", "GetADComputersInDomain")
            GetADComputersInDomain = False
        End Try

    End Function

    ''' <summary>
    ''' Builds one dictionary of reachable computer names mapped to "DC", "WorkStation" or "Server"
    ''' for the domain, querying only the categories that are enabled and have no cached rows.
    ''' Errors are logged rather than thrown, so the caller always gets a dictionary, possibly
    ''' partial or empty.
    ''' </summary>
    Public Shared Function EnumerateComputersTreeNode(strDomainName As String, UserName As String, Password As String, IsLocalBinding As Boolean) As Dictionary(Of String, String)

        EnumerateComputersTreeNode = New Dictionary(Of String, String)
        Dim sPDCName As String = String.Empty 'PDC name
        Dim oComputers() As String = Nothing 'domain controller computers
        Dim sWorkstations() As String = Nothing
        Dim sServer() As String = Nothing 'member server computers
        Dim sDisabledTemp() As String = Nothing

        Dim strSQLTables As String = String.Empty

        Try

            processupdater.OnProcessStatusUpdate("Binding to domain:" & Space(1) & strDomainName)

            ' The PDC name is used as the LDAP server, and any "\\" is removed, so "\\DC01"
            ' becomes "DC01".
            sPDCName = GetPDCName(strDomainName, False)

            If BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                strSQLTables = "MainDB"
            End If

            ' If the operation was cancelled before querying, the function returns the empty
            ' dictionary created above.
            If isCancelled = False Then
                '1.2.840.113556.1.4.803 
                'userAccountControl:1.2.840.113556.1.4.803
                If IsLocalBinding = False Then

                    ' Binding with credentials needs a PDC name; when none was found, nothing is
                    ' queried and the dictionary stays empty.
                    If Not String.IsNullOrEmpty(sPDCName) Then
                        If Not String.IsNullOrEmpty(sPDCName) Then
                            sPDCName = sPDCName.Replace("\\", "").Trim
                        End If
                        Try
                            ' 1.2.840.113556.1.4.803 is the LDAP bitwise-AND matching rule, so
                            ' this filter matches computer objects whose userAccountControl has
                            ' the 8192 bit set, which the code labels domain controllers.
                            If IsADDomainControllers = True And HasData("Select * from [" & GetSQLTablesName() & strSQLTables & "tblADServers] where [Domain Name]='" & Replace(strDomainName, "'", "''") & "'" & " AND [Server Type] = 'DC'", IIf(BackEndDatabase = mGlob.backendDatabase.MSAccess, CurrentPath("NTFSSAMain.lst", True), GetSQLDBName())) = False Then
                                oComputers = FindObjectsFromAD(sPDCName, UserName, Password, "(&(objectCategory=computer)(userAccountControl:1.2.840.113556.1.4.803:=8192))") 'domain controllers
                            End If

                            If IsADWorkstations = True And HasData("Select * from [" & GetSQLTablesName() & strSQLTables & "tblADServers] where [Domain Name]='" & Replace(strDomainName, "'", "''") & "'" & " AND [Server Type] = 'Workstation'", IIf(BackEndDatabase = mGlob.backendDatabase.MSAccess, CurrentPath("NTFSSAMain.lst", True), GetSQLDBName())) = False Then
                                ' The wildcard excludes any operatingSystem containing "server",
                                ' and under LDAP negation a computer with no operatingSystem value
                                ' also matches. The 8192 bit is excluded as well, so domain
                                ' controllers are not listed again.
                                sWorkstations = FindObjectsFromAD(sPDCName, UserName, Password, "(&(objectCategory=computer)(!(operatingSystem=*server*))(!(userAccountControl:1.2.840.113556.1.4.803:=8192)))") 'domain computers
                            End If

                            If IsADServers = True And HasData("Select * from [" & GetSQLTablesName() & strSQLTables & "tblADServers] where [Domain Name]='" & Replace(strDomainName, "'", "''") & "'" & " AND [Server Type] = 'Server'", IIf(BackEndDatabase = mGlob.backendDatabase.MSAccess, CurrentPath("NTFSSAMain.lst", True), GetSQLDBName())) = False Then
                                ' Servers are computers whose operatingSystem contains "server"
                                ' and whose userAccountControl lacks the 8192 bit.
                                sServer = FindObjectsFromAD(sPDCName, UserName, Password, "(&(objectCategory=computer)(operatingSystem=*server*)(!(userAccountControl:1.2.840.113556.1.4.803:=8192)))") 'domain Servers
                            End If

                        Catch ex As Exception

                            ' The three queries share one Try, so a failure in one skips the
                            ' queries after it, while arrays already filled are kept and still
                            ' processed below.
                            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "Get DomianControllers for: " & sPDCName)
                        End Try
                    End If
                Else

                    ' Local binding passes empty credentials and runs the queries even when no PDC
                    ' name was found.
                    If Not String.IsNullOrEmpty(sPDCName) Then
                        sPDCName = sPDCName.Replace("\\", "").Trim
                    End If

                    Try
                        If IsADDomainControllers = True And HasData("Select * from [" & GetSQLTablesName() & strSQLTables & "tblADServers] where [Domain Name]='" & Replace(strDomainName, "'", "''") & "'" & " AND [Server Type] = 'DC'", IIf(BackEndDatabase = mGlob.backendDatabase.MSAccess, CurrentPath("NTFSSAMain.lst", True), GetSQLDBName())) = False Then
                            oComputers = FindObjectsFromAD(sPDCName, "", "", "(&(objectCategory=computer)(userAccountControl:1.2.840.113556.1.4.803:=8192))") 'domain controllers
                        End If

                        If IsADWorkstations = True And HasData("Select * from [" & GetSQLTablesName() & strSQLTables & "tblADServers] where [Domain Name]='" & Replace(strDomainName, "'", "''") & "'" & " AND [Server Type] = 'Workstation'", IIf(BackEndDatabase = mGlob.backendDatabase.MSAccess, CurrentPath("NTFSSAMain.lst", True), GetSQLDBName())) = False Then
                            sWorkstations = FindObjectsFromAD(sPDCName, "", "", "(&(objectCategory=computer)(!(operatingSystem=*server*))(!(userAccountControl:1.2.840.113556.1.4.803:=8192)))") 'domain computers
                        End If

                        If IsADServers = True And HasData("Select * from [" & GetSQLTablesName() & strSQLTables & "tblADServers] where [Domain Name]='" & Replace(strDomainName, "'", "''") & "'" & " AND [Server Type] = 'Server'", IIf(BackEndDatabase = mGlob.backendDatabase.MSAccess, CurrentPath("NTFSSAMain.lst", True), GetSQLDBName())) = False Then
                            sServer = FindObjectsFromAD(sPDCName, "", "", "(&(objectCategory=computer)(operatingSystem=*server*)(!(userAccountControl:1.2.840.113556.1.4.803:=8192)))") 'domain Servers
                        End If

                    Catch ex As Exception
                        WriteToLog(Err.Number, Err.Description, MODULE_NAME, "Get DomianControllers for: " & sPDCName)
                    End Try
                End If

                'enumerate Domain Controllers
                If oComputers Is Nothing = False Then
                    Dim strDCandServerName As String
                    ' Domain controllers are processed first. Because ContainsKey skips names
                    ' already present, a name returned by more than one query keeps the label it
                    ' got first.
                    For Each strDCandServerName In oComputers

                        If EnumerateComputersTreeNode.ContainsKey(strDCandServerName) = False Then
                            Try
                                ' A host that does not answer is dropped silently, while a ping
                                ' that throws, for example for an unresolvable name, is logged as
                                ' skipped. Keys use the default case-sensitive comparer, so names
                                ' differing only in case are kept as separate entries.
                                If (My.Computer.Network.Ping(strDCandServerName)) Then
                                    EnumerateComputersTreeNode.Add(strDCandServerName, "DC")
                                End If
                            Catch ex As Exception
                                WriteToLog(0, """" & strDCandServerName & """" & " is skipped because it is no longer available in network.", MODULE_NAME, "EnumerateComputersTreeNode for domain=" & strDomainName)
                            End Try
                        End If

                    Next
                End If

                'enumerate workstations
                If sWorkstations Is Nothing = False Then
                    Dim strWorkstationName As String

                    ' Workstations are stored with the label "WorkStation".
                    For Each strWorkstationName In sWorkstations

                        If EnumerateComputersTreeNode.ContainsKey(strWorkstationName) = False Then
                            Try
                                If (My.Computer.Network.Ping(strWorkstationName)) Then
                                    EnumerateComputersTreeNode.Add(strWorkstationName, "WorkStation")
                                End If
                            Catch ex As Exception
                                WriteToLog(0, """" & strWorkstationName & """" & " is skipped because it is no longer available in network.", MODULE_NAME, "EnumerateComputersTreeNode for domain=" & strDomainName)
                            End Try
                        End If


                    Next
                End If


                'enumerate servers
                If sServer Is Nothing = False Then
                    Dim strServerName As String

                    ' Servers are checked last and get the "Server" label only if the name was not
                    ' already added.
                    For Each strServerName In sServer

                        If EnumerateComputersTreeNode.ContainsKey(strServerName) = False Then
                            Try
                                If (My.Computer.Network.Ping(strServerName)) Then
                                    EnumerateComputersTreeNode.Add(strServerName, "Server")
                                End If
                            Catch ex As Exception
                                WriteToLog(0, """" & strServerName & """" & " is skipped because it is no longer available in network.", MODULE_NAME, "EnumerateComputersTreeNode for domain=" & strDomainName)
                            End Try
                        End If

                    Next
                End If


            End If

        Catch ex As Exception
            ' An unexpected error is logged, and the dictionary is returned with whatever entries
            ' were added before it occurred.
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "EnumerateComputersTreeNode for domain=" & strDomainName)

        Finally
            ' Clearing the arrays has no effect on the returned dictionary, which is held
            ' separately in the function's return value.
            oComputers = Nothing

            sWorkstations = Nothing

            sServer = Nothing

        End Try



    End Function

    ''' <summary>
    ''' Domain-controller-only version of EnumerateComputersTreeNode, called by
    ''' GetADComputersInDomain, which has already checked the server table for cached DC rows. This
    ''' method checks only the IsADDomainControllers flag and returns reachable names mapped to
    ''' "DC".
    ''' </summary>
    Public Shared Function EnumerateDCComputersTreeNode(strDomainName As String, UserName As String, Password As String, IsLocalBinding As Boolean) As Dictionary(Of String, String)

        EnumerateDCComputersTreeNode = New Dictionary(Of String, String)
        Dim sPDCName As String = String.Empty 'PDC name
        Dim oComputers() As String = Nothing 'domain controller computers
        Dim sDisabledTemp() As String = Nothing

        Try

            processupdater.OnProcessStatusUpdate("Binding to domain:" & Space(1) & strDomainName)

            sPDCName = GetPDCName(strDomainName, False)

            ' A cancellation seen after the PDC lookup returns an empty dictionary.
            If isCancelled = False Then

                '1.2.840.113556.1.4.803 
                'userAccountControl:1.2.840.113556.1.4.803
                If IsLocalBinding = False Then

                    ' Binding with credentials needs a PDC name, so an empty name leaves the
                    ' dictionary empty.
                    If Not String.IsNullOrEmpty(sPDCName) Then

                        If Not String.IsNullOrEmpty(sPDCName) Then
                            sPDCName = sPDCName.Replace("\\", "").Trim
                        End If
                        Try
                            If IsADDomainControllers = True Then
                                oComputers = FindObjectsFromAD(sPDCName, UserName, Password, "(&(objectCategory=computer)(userAccountControl:1.2.840.113556.1.4.803:=8192))") 'domain controllers
                            End If

                        Catch ex As Exception
                            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "Get DomianControllers for: " & sPDCName)
                        End Try
                    End If

                Else

                    ' Local binding strips "\\" from the name and queries with empty credentials
                    ' even when the name is empty.
                    If Not String.IsNullOrEmpty(sPDCName) Then
                        sPDCName = sPDCName.Replace("\\", "").Trim
                    End If

                    Try
                        If IsADDomainControllers = True Then
                            oComputers = FindObjectsFromAD(sPDCName, "", "", "(&(objectCategory=computer)(userAccountControl:1.2.840.113556.1.4.803:=8192))") 'domain controllers
                        End If

                    Catch ex As Exception
                        WriteToLog(Err.Number, Err.Description, MODULE_NAME, "Get DomianControllers for: " & sPDCName)
                    End Try
                End If


                'enumerate Domain Controllers
                If oComputers Is Nothing = False Then
                    Dim strDCandServerName As String
                    ' Each name is pinged once, and duplicate names from the query are skipped by
                    ' the ContainsKey test.
                    For Each strDCandServerName In oComputers

                        If EnumerateDCComputersTreeNode.ContainsKey(strDCandServerName) = False Then
                            Try
                                If (My.Computer.Network.Ping(strDCandServerName)) Then
                                    EnumerateDCComputersTreeNode.Add(strDCandServerName, "DC")
                                End If
                            Catch ex As Exception
                                WriteToLog(0, """" & strDCandServerName & """" & " is skipped because it is no longer available in network.", MODULE_NAME, "EnumerateDCComputersTreeNode for domain=" & strDomainName)
                            End Try
                        End If

                    Next
                End If
            End If

        Catch ex As Exception
            ' Errors outside the per-query and per-ping handlers are logged here, and the caller
            ' still receives the dictionary built so far.
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "EnumerateDCComputersTreeNode for domain=" & strDomainName)

        Finally

            oComputers = Nothing
        End Try


    End Function
End Class
