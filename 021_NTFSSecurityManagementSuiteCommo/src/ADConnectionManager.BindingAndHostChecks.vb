' Binds to a domain's directory through the controller name returned by GetPDCName and reads that
' controller's forest name, fills a TreeView with domain nodes from a cached domain table in an
' Access or SQL Server back end, resolves stored credentials for a domain, builds SQL Server
' database and table names, and tests whether a host answers a WMI ping.
' GetADDomainsEXWithSeperator takes its SQL names from GetSQLTablesName and GetSQLDBName.
' IsComputerAvailable wraps IsHostAvailable, which needs WMIOpenObjectEx for its WMI connection.
' All methods are shared and report failures through WriteToLog and, for binding, message boxes
' rather than by throwing.
Imports System.Management
Imports System.Collections.Generic
Imports System.ServiceProcess
Imports System.DirectoryServices
Imports System.Runtime.InteropServices
Imports System.DirectoryServices.ActiveDirectory
Imports System.Windows

Partial Public Class ADConnectionManager

    Delegate Sub AddGridViewRowCallBack(ByVal ContentGrid As DataGridView, ByVal values() As Object)

    ''To Create Binding With The Out Put The DC Name
    Public Shared Function MakeBindingWithoutDCName(ByVal strDomainName As String, _
                                                    ByVal Username As String, _
                                                    ByVal Password As String, _
                                                    Optional ByVal IsLocal As Boolean = False, _
                                                    Optional ByVal ParentWindow As IWin32Window = Nothing, _
                                                    Optional ByRef strCuurentForestName As String = Nothing) As Boolean

        Dim strDomainControllerName As String = String.Empty
        Dim objDirectoryEntry_Domain As DirectoryEntry = New DirectoryServices.DirectoryEntry
        Dim blnReturn As Boolean = False
        Try

            If String.IsNullOrEmpty(strDomainControllerName) Then
                strDomainControllerName = GetPDCName(strDomainName, False)
                If Not String.IsNullOrEmpty(strDomainControllerName) Then
                    strDomainControllerName = strDomainControllerName.Replace("\\", "").Trim
                End If
            End If
            ' Without a controller name no bind is attempted; Exit Function returns the default
            ' False, and Finally still disposes the placeholder entry.
            If String.IsNullOrEmpty(strDomainControllerName) Then
                If Not ParentWindow Is Nothing Then
                    MessageBox.Show(ParentWindow, "The specified domain does not exist. Specify a valid domain name.", GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    MessageBox.Show("The specified domain does not exist. Specify a valid domain name.", GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
                Exit Function
            End If

            ' The placeholder entry created at declaration is disposed before it is replaced,
            ' leaving only the bound entry for Finally to dispose.
            objDirectoryEntry_Domain.Dispose()
            If IsLocal = False Then
                If Not String.IsNullOrEmpty(strDomainControllerName) Then
                    objDirectoryEntry_Domain = New DirectoryEntry("LDAP://" & strDomainControllerName, Username, Password)
                End If

            ElseIf IsLocal = True Then
                If Not String.IsNullOrEmpty(strDomainControllerName) Then
                    objDirectoryEntry_Domain = New DirectoryEntry("LDAP://" & strDomainControllerName)
                End If


            End If

            ' Reading Guid forces the DirectoryEntry to bind, so bad credentials or an unreachable
            ' controller raise here and are handled in Catch.
            If Not objDirectoryEntry_Domain Is Nothing AndAlso Not objDirectoryEntry_Domain.Guid.ToString Is Nothing AndAlso _
                Not String.IsNullOrEmpty(objDirectoryEntry_Domain.Guid.ToString) Then
                ' The forest is resolved through the same controller with the same credential
                ' choice as the LDAP bind, so the returned name is that controller's forest.
                Dim objDirectoryContext_Current As DirectoryContext
                If IsLocal = False Then
                    objDirectoryContext_Current = New DirectoryContext(DirectoryContextType.DirectoryServer, strDomainControllerName, Username, Password)
                Else
                    objDirectoryContext_Current = New DirectoryContext(DirectoryContextType.DirectoryServer, strDomainControllerName)
                End If
                Dim CurrentForest As Forest = Forest.GetForest(objDirectoryContext_Current)
                strCuurentForestName = CurrentForest.Name
                CurrentForest.Dispose()
                blnReturn = True
            End If
        Catch Ex As Exception
            ' Inside Catch the Err object reflects the caught exception; two codes get fixed
            ' messages and every other error shows the exception text.
            If Err.Number = &H80004005 Then
                If Not ParentWindow Is Nothing Then
                    MessageBox.Show(ParentWindow, "The specified domain does not exist. Specify a valid domain name.", GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    MessageBox.Show("The specified domain does not exist. Specify a valid domain name.", GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            ElseIf Err.Number = &H800704C3 Then
                If Not ParentWindow Is Nothing Then
                    MessageBox.Show(ParentWindow, "Logon failure : unknown username or bad password", GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    MessageBox.Show("Logon failure : unknown username or bad password", GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
                ' After the logon-failure message, any network connection held to \\controller is
                ' cancelled with the force flag set; its result is replaced by False below.
                If Not String.IsNullOrEmpty(strDomainControllerName) Then
                    Dim strComputerName As String = String.Empty
                    strComputerName = strDomainControllerName
                    If Not String.IsNullOrEmpty(strComputerName) Then
                        blnReturn = WNetCancelConnection2("\\" & strComputerName, 0, True)
                    End If
                End If
            Else
                If Not ParentWindow Is Nothing Then
                    MessageBox.Show(ParentWindow, Ex.Message, GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    MessageBox.Show(Ex.Message, GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End If
            ' Every failure is logged with the domain name and ends with a False result.
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "MakeBindingWithoutDCName for domain=" & strDomainName)
            blnReturn = False
        Finally
            If Not objDirectoryEntry_Domain Is Nothing Then
                objDirectoryEntry_Domain.Dispose()
            End If
        End Try
        Return blnReturn
    End Function


    ''' <summary>
    ''' Adds one node per domain row under a bold "Domains" node keyed "Slash"; with ABWithRoot that
    ''' node goes under ATree.Nodes(0), so the tree must already hold a root node. The result is
    ''' True even when the connection or query fails, since errors only reach the log.
    ''' </summary>
    Public Shared Function GetADDomainsEXWithSeperator(ByRef ATree As System.Windows.Forms.TreeView, ByRef ABOnlyDomains As Boolean, ByRef ABWithRoot As Boolean, _
                                                       ByRef AStr_SelPict As String, ByRef ABForced As Boolean) As Boolean
        On Error GoTo L1
        Dim Connection As Object = Nothing
        Dim Recordset As Object = Nothing
        Dim tnParent As New TreeNode
        Dim tnNewNode As New TreeNode
        Dim Ret As Boolean = False
        Dim LRet As Boolean = False
        GetADDomainsEXWithSeperator = True
        ' ABForced empties the cached domain and server tables of the active back end before the
        ' domain list is loaded again.
        If ABForced Then
            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                Zap("tblADDomains", CurrentPath("NTFSSAMain.lst", True), "")
                Zap("tblADServers", CurrentPath("NTFSSAMain.lst", True), "")
            ElseIf BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                ZapSQLTable("[" & GetSQLTablesName() & "MainDBtblADDomains]", GetSQLDBName, "")
                ZapSQLTable("[" & GetSQLTablesName() & "MainDBtblADServers]", GetSQLDBName, "")
            End If
        End If

        ' For SQL Server the table name gets a prefix: in single-DB mode on computer SRV1 it is
        ' "SRV1MainDB", giving [SRV1MainDBtblADDomains]; in other modes GetSQLTablesName is empty,
        ' giving [MainDBtblADDomains].
        Dim strMultiUserTbllPrfix As String = String.Empty
        If BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            strMultiUserTbllPrfix = GetSQLTablesName() & "MainDB"

        End If
        ''loading AD Domain list into Temp table
        LoadADDomainList()

        If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            Connection = CreateObject("ADODB.Connection")
            Recordset = CreateObject("ADODB.Recordset")
            Ret = OpenConnection(Connection, CurrentPath("NTFSSAMain.lst", True))
        ElseIf BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            Ret = OpenDBConnectionEx(Connection, GetSQLDBName())
        End If
        If Ret Then
            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                LRet = OpenRecordSet(Recordset, "Select distinct * from tblADDomains", Connection, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockReadOnly, mGlob.CursorLocationEnum.adUseClient)
            ElseIf BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                LRet = OpenRecordsetEx(Connection, Recordset, "Select distinct * from [" & strMultiUserTbllPrfix & "tblADDomains]")
            End If

            If LRet Then

                Do While Not Recordset.EOF

                    If ABWithRoot Then
                        If Not ATree.Nodes(0).Nodes.ContainsKey("Slash") Then
                            tnParent = ATree.Nodes(0).Nodes.Add("Slash", "Domains", AStr_SelPict, AStr_SelPict)
                            tnParent.ImageKey = "dots"
                            tnParent.SelectedImageKey = "dots"
                            tnParent.NodeFont = New Drawing.Font("Tahoma", 8, Drawing.FontStyle.Bold)

                            tnParent.Text &= ""
                        End If
                        ' Domain names serve as node keys, so a domain already in the tree is not
                        ' added a second time.
                        If Not ATree.Nodes(0).Nodes("Slash").Nodes.ContainsKey(Recordset("Domain Name").Value) Then
                            tnNewNode = ATree.Nodes(0).Nodes("Slash").Nodes.Add(Recordset("Domain Name").Value, Recordset("Domain Name").Value, AStr_SelPict, AStr_SelPict)
                        End If
                    Else
                        If Not ATree.Nodes.ContainsKey("Slash") Then
                            tnParent = ATree.Nodes.Add("Slash", "Domains", AStr_SelPict, AStr_SelPict)
                            tnParent.ImageKey = "dots"
                            tnParent.SelectedImageKey = "dots"
                            tnParent.NodeFont = New Drawing.Font("Tahoma", 8, Drawing.FontStyle.Bold)
                            tnParent.Text &= ""
                        End If

                        If Not ATree.Nodes("Slash").Nodes.ContainsKey(Recordset("Domain Name").Value) Then
                            tnNewNode = ATree.Nodes("Slash").Nodes.Add(Recordset("Domain Name").Value, Recordset("Domain Name").Value, AStr_SelPict, AStr_SelPict)
                        End If
                    End If
                    ' Unless only domains are wanted, each domain node gets one placeholder child,
                    ' so the TreeView shows it as expandable before any computers are listed.
                    If ABOnlyDomains = False Then
                        If Not tnNewNode.Nodes.ContainsKey("Searching computers...") Then
                            tnNewNode.Nodes.Add("Searching computers...", "Searching computers...", "torch", "torch")
                        End If
                    Else
                        ' In domains-only mode the node's key is set to its display text.
                        tnNewNode.Name = tnNewNode.Text
                    End If
                    Recordset.MoveNext()
                Loop
            End If
        End If
' Reached on normal completion and, through Resume L0, after an error, so the recordset and
' connection are closed on both paths with the helper for the active back end.
L0:
        If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            CloseRecordset(Recordset, True)
        Else
            CloseRecordsetEx(Recordset)
        End If
        If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            CloseConnection(Connection)
        Else
            CloseDBConnectionEx(Connection)
        End If
        Exit Function
L1:     WriteToLog(Err.Number, Err.Description, "mGlob", "GetDomainex")
        Resume L0
    End Function

    ''' <summary>
    ''' The user name and IsLocal flag are read from the connection table first, then the password
    ''' is looked up for that domain and user name; IsLocalBinding is updated only if both lookups
    ''' finish without an exception.
    ''' </summary>
    Public Shared Sub GetUserNamePasswordForDomain(ByVal strDomainName As String, ByRef strUserName As String, ByRef strPassword As String)
        Dim blnIsLocal As Boolean = False
        Try
            FindUserNameFromConnectionTable(strDomainName, strUserName, blnIsLocal)
            FindCredentailsOfConnectionManager(strDomainName, strUserName, strPassword)
            IsLocalBinding = blnIsLocal
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetUserNamePasswordForDomain")

        End Try
    End Sub

    ''' <summary>
    ''' Returns the local computer name only for a SQL Server back end in single-database mode and
    ''' an empty string otherwise; it is used as a table-name prefix.
    ''' </summary>
    Public Shared Function GetSQLTablesName() As String
        Dim strTemp As String = String.Empty
        Try
            If BackEndDatabase = mGlob.backendDatabase.SQLServer AndAlso SQLDatabaseCreation = mGlob.SQLDatabaseCreation.SingleDB Then
                strTemp = My.Computer.Name
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetSQLTablesName")
        End Try
        Return strTemp
    End Function
    ''' <summary>
    ''' Also copies DBNameforSQL into the shared NTFS_AUDITOR. With DBNameforSQL "Audit" on computer
    ''' SRV1, single-database mode gives "Audit" and any other mode "Audit-SRV1"; a non-SQL back end
    ''' gives an empty string.
    ''' </summary>
    Public Shared Function GetSQLDBName() As String
        Dim strReturnString As String = String.Empty
        Try
            If BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                strReturnString = DBNameforSQL 'sqlserver
                NTFS_AUDITOR = strReturnString
                If SQLDatabaseCreation = mGlob.SQLDatabaseCreation.SingleDB Then 'SingleDB
                    strReturnString = NTFS_AUDITOR
                Else
                    strReturnString = NTFS_AUDITOR & "-" & My.Computer.Name
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetSQLDBName")
        End Try
        Return strReturnString
    End Function
    ''' <summary>
    ''' Runs a Win32_PingStatus query through the local WMI service. lngStatusCode starts at -1 and
    ''' each returned row overwrites it, so the last row wins. True means a status was recorded,
    ''' including nonzero ones, so it shows the ping ran, not that the host answered.
    ''' </summary>
    Public Shared Function IsHostAvailable(ByVal strTargetHostName As String, ByRef lngStatusCode As Integer, ByRef varErrorInfo As Object) As Boolean
        On Error GoTo L1
        Dim objWMIService As Object = Nothing
        Dim objAllPingStatusFromWMI As Object = Nothing
        Dim objCurrentPingStatusFromWMI As Object = Nothing
        Dim blnReturn As Boolean
        lngStatusCode = -1
        If WMIOpenObjectEx(Nothing, "root\cimv2", Nothing, Nothing, objWMIService, varErrorInfo) = True Then
            objAllPingStatusFromWMI = objWMIService.ExecQuery("SELECT * FROM Win32_PingStatus WHERE Address = " & Quotes(strTargetHostName))
            For Each objCurrentPingStatusFromWMI In objAllPingStatusFromWMI
                ' A null StatusCode is replaced by a fixed nonzero code, which IsComputerAvailable
                ' treats as no answer.
                If Not IsDBNull(objCurrentPingStatusFromWMI.StatusCode) Then
                    lngStatusCode = objCurrentPingStatusFromWMI.StatusCode
                Else
                    lngStatusCode = &H2AFB
                End If
            Next
            If lngStatusCode >= 0 Then
                blnReturn = True
            End If
        End If
L0:
        IsHostAvailable = blnReturn
        objWMIService = Nothing
        objAllPingStatusFromWMI = Nothing
        Exit Function
' Any error is logged and returned in varErrorInfo as a two-element array of number and
' description, and the result is False.
L1:
        Dim lngErrorNumber As Integer = Err.Number
        Dim strErrorDescription As String = Err.Description
        mGlob.WriteToLog(lngErrorNumber, strErrorDescription, MODULE_NAME, "IsHostAvailable")
        ReDim varErrorInfo(1)
        varErrorInfo(0) = lngErrorNumber
        varErrorInfo(1) = strErrorDescription
        blnReturn = False
        Resume L0
    End Function

    ''' <summary>
    ''' Connects an SWbemLocator to strWMINameSpace on strHostName with the given credentials;
    ''' Nothing for host and credentials means the local computer under the current account. Any
    ''' remaining error fills varErrorInfo with number and description and yields False.
    ''' </summary>
    Public Shared Function WMIOpenObjectEx(ByVal strHostName As String, ByVal strWMINameSpace As String, ByVal strUserName As String, _
                                           ByVal strPassword As String, ByRef objBindedObjectReference As Object, ByRef varErrorInfo As Object) As Boolean
        ' With Resume Next, a failing COM call does not throw, so Err.Number is checked after each
        ' connect attempt instead.
        On Error Resume Next
        Dim lngErrorNumber As Integer
        Dim strErrorDescription As String
        Dim blnReturn As Boolean = True
        Dim objWbemScriptingSWbemLocator As Object
        WMIOpenObjectEx = True
        objWbemScriptingSWbemLocator = CreateObject("WbemScripting.SWbemLocator")
        If Not objWbemScriptingSWbemLocator Is Nothing Then
            Err.Clear()
            objBindedObjectReference = objWbemScriptingSWbemLocator.ConnectServer(strHostName, strWMINameSpace, strUserName, strPassword)
            ' For this one error code the connection is retried on the local computer without
            ' credentials; if the retry fails, that error is reported like any other.
            If Err.Number = &H80041064 Then
                Err.Clear()
                objBindedObjectReference = objWbemScriptingSWbemLocator.ConnectServer( , strWMINameSpace, Nothing, Nothing)
            End If
            If Err.Number <> 0 Then
                lngErrorNumber = Err.Number
                strErrorDescription = Err.Description
                ReDim varErrorInfo(1)
                varErrorInfo(0) = lngErrorNumber
                varErrorInfo(1) = strErrorDescription
                blnReturn = False
            End If
            ' The impersonation level is set on whatever connection was obtained, including one
            ' from the local retry.
            If Not objBindedObjectReference Is Nothing Then
                objBindedObjectReference.Security_.ImpersonationLevel = 3
            End If
        End If
        WMIOpenObjectEx = blnReturn
    End Function
    'function to check the computer availability
    Public Shared Function IsComputerAvailable(ByVal strHostName As String) As Boolean
        ' Returns False only when the ping ran and reported a nonzero status; if the WMI query
        ' could not run, the host counts as available, and an exception leaves the default False.
        Dim iStatusCode As Integer
        Dim bIsAvailable As Boolean
        Dim varErrorInfo As Object = Nothing
        Try
            bIsAvailable = IsHostAvailable(strHostName, iStatusCode, varErrorInfo)
            If bIsAvailable Then
                If iStatusCode > 0 Then
                    Return False
                Else
                    Return True
                End If
            Else
                Return True
            End If
        Catch ex As Exception
        Finally
            iStatusCode = 0
            varErrorInfo = Nothing
            bIsAvailable = False
        End Try
    End Function


    ''' <summary>
    ''' Looks up the user name and IsLocal flag by the table's primary key; if no row has that key,
    ''' it scans for a row whose Forest Name equals strDomainName and whose Domain Name equals
    ''' strHostName, ignoring case. If several rows match, the last one wins; if none match, the
    ''' ByRef outputs keep their incoming values.
    ''' </summary>
    Public Shared Sub FindNTFSCAUserNameFromConnectionTable(ByVal strDomainName As String, ByVal strHostName As String, ByRef strUsername As String, ByRef blnIsLocal As Boolean)
        Dim intRowIndex As Integer
        Try
            If Not String.IsNullOrEmpty(strDomainName) AndAlso ConnectionTable.Rows.Count > 0 Then
                ' Rows.Find returns Nothing when no row has the key, and IndexOf(Nothing) gives
                ' -1, which leads to the scan below.
                intRowIndex = ConnectionTable.Rows.IndexOf(ConnectionTable.Rows.Find(strDomainName))
                If intRowIndex > -1 Then
                    strUsername = ConnectionTable.Rows(intRowIndex).Item("User Name")
                    blnIsLocal = CType(ConnectionTable.Rows(intRowIndex).Item("Is LogonContext"), Boolean)
                ElseIf intRowIndex = -1 Then
                    For Each eachRow As DataRow In ConnectionTable.Rows
                        If String.Equals(eachRow.Item("Forest Name").ToString, strDomainName, StringComparison.InvariantCultureIgnoreCase) AndAlso _
                         String.Equals(eachRow.Item("Domain Name").ToString, strHostName, StringComparison.InvariantCultureIgnoreCase) Then
                            intRowIndex = ConnectionTable.Rows.IndexOf(eachRow)
                            strUsername = ConnectionTable.Rows(intRowIndex).Item("User Name")
                            blnIsLocal = CType(ConnectionTable.Rows(intRowIndex).Item("Is LogonContext"), Boolean)
                        End If
                    Next
                End If
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "FindUserNameFromConnectionTable")
        End Try
    End Sub

End Class
