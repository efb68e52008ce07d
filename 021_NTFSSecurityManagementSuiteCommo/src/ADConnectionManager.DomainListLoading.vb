' Keeps the stored list of Active Directory domains and the forest connection grid up to date. The
' domain table is tblADDomains for Access or a prefixed MainDBtblADDomains for SQL Server, picked
' by BackEndDatabase. Each loader opens an ADO connection and an empty recordset, lists the
' domains of a forest, turns each DNS name into a NetBIOS name through GetNetBiosDomainName, and
' adds rows with AddNew/Update. It closes the recordset before the connection, with the Finally
' block as a second chance. The forest helpers show a creation dialog, refill a DataGridView from
' the shared ForestConnectionTable, test an LDAP bind to a domain controller, and remove rows from
' ForestTempProfileTable.
Imports System.DirectoryServices.ActiveDirectory
Imports System.IO
Imports System.DirectoryServices
Imports System.Windows.Forms

Partial Public Class ADConnectionManager

    '//here is the based on active directory load all the ad domains
    Public Shared Sub LoadADDomainList()
        ' Loads every domain of the current forest into the domain table and adds each domain to
        ' the connection list through SaveInConnectionTableForEnumDomains. It then copies
        ' non-server rows of ConnectionTable that are not yet stored. Errors are written to the
        ' log and never rethrown.
        Dim objRootDSE As New System.DirectoryServices.DirectoryEntry
        Dim blnADOresult As Boolean = False
        Dim blnADORs_ADDomains As Boolean = False
        Dim qstADOConnect As Object = Nothing
        Dim qstADORs_ADDomains As Object = Nothing

        Dim objDomainCollection As System.DirectoryServices.ActiveDirectory.DomainCollection
        Dim odomain As System.DirectoryServices.ActiveDirectory.Domain
        Dim objForest As System.DirectoryServices.ActiveDirectory.Forest
        Dim strADDomainNetbiosName As String

        Dim strCondition As String = String.Empty
        Dim strFilePath As String = String.Empty
        Dim drConn() As DataRow
        Dim drfoundConn As DataRow
        Dim bIsServer As Boolean
        Dim currentDomainName As String

        Try

            strFilePath = System.IO.Path.Combine(mGlob.CurrentPath("Settings", True), "ConnectionDetails.xml")

            ' For Access, the ADO COM objects are created late-bound and the database file is
            ' opened. For SQL Server, OpenDBConnectionEx fills qstADOConnect. For any other
            ' BackEndDatabase value, blnADOresult stays False and nothing is loaded, but the
            ' connection close below still runs.
            If (BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                qstADOConnect = CreateObject("ADODB.Connection")
                qstADORs_ADDomains = CreateObject("ADODB.Recordset")
                blnADOresult = OpenConnection(qstADOConnect, CurrentPath("NTFSSAMain.lst", True))
            ElseIf (BackEndDatabase = mGlob.backendDatabase.SQLServer) Then
                blnADOresult = OpenDBConnectionEx(qstADOConnect, GetSQLDBName)
            End If

            If blnADOresult Then

                If (BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                    ' The condition 1=2 returns no rows, so the recordset only serves as an insert
                    ' target that exposes the table's columns without reading existing data.
                    blnADORs_ADDomains = mGlob.OpenRecordSet(qstADORs_ADDomains, "select * from [tblADDomains] where 1=2", qstADOConnect, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockOptimistic, CursorLocationEnum.adUseClient)
                ElseIf (BackEndDatabase = mGlob.backendDatabase.SQLServer) Then
                    blnADORs_ADDomains = mGlob.OpenRecordsetEx(qstADOConnect, qstADORs_ADDomains, "select * from [" & GetSQLTablesName() & "MainDBtblADDomains] where 1=2")
                End If

                If blnADORs_ADDomains Then
                    objForest = Forest.GetCurrentForest()

                    objDomainCollection = objForest.Domains

                    For Each odomain In objDomainCollection
                        strADDomainNetbiosName = String.Empty
                        ' With no forest name or credentials, the lookup binds to the default
                        ' RootDSE. The result is the DNS name itself when no NetBIOS name is
                        ' found, and an empty string when the lookup throws.
                        strADDomainNetbiosName = GetNetBiosDomainName(odomain.Name.ToString, String.Empty, String.Empty, String.Empty)

                        If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                            ' The existence check compares the uppercased NetBIOS name, while the
                            ' insert below stores the name in the case it was returned.
                            strCondition = "Select * from [tblADDomains] where [Domain Name]=" & mGlob.Quotes(strADDomainNetbiosName.ToUpper)
                        Else
                            strCondition = "Select * from [" & GetSQLTablesName() & "MainDBtblADDomains] where [Domain Name]=" & mGlob.Quotes(strADDomainNetbiosName.ToUpper)
                        End If

                        ' HasData gets the query plus a database identifier rather than the open
                        ' connection. IIf evaluates both CurrentPath and GetSQLDBName whichever
                        ' backend is active. A row is added only when nothing matches and the name
                        ' is not empty.
                        If Not mGlob.HasData(strCondition,
                                         IIf(BackEndDatabase = mGlob.backendDatabase.MSAccess, mGlob.CurrentPath("NTFSSAMain.lst", True), GetSQLDBName)) AndAlso
                        Not String.IsNullOrEmpty(strADDomainNetbiosName) Then
                            qstADORs_ADDomains.Addnew()
                            qstADORs_ADDomains("Domain Name") = strADDomainNetbiosName
                            qstADORs_ADDomains.Update()
                        End If

                        '//load all the domains in the connection list
                        SaveInConnectionTableForEnumDomains(strADDomainNetbiosName, odomain.Name.ToString, 0, True, "", True, "Not Connected", "", False)
                    Next odomain

                    '//load in case of multiple domains
                    If ADConnectionManager.ConnectionTable.Rows.Count > 0 Then
                        ' Making Domain Name the primary key requires unique, non-null values in
                        ' that column. If they repeat, the assignment throws and the outer Catch
                        ' ends the method before the copy loop.
                        If ADConnectionManager.ConnectionTable.Columns.Contains("Domain Name") Then
                            ADConnectionManager.ConnectionTable.PrimaryKey =
                                  New DataColumn() {ADConnectionManager.ConnectionTable.Columns("Domain Name")}
                        End If

                        ' Rows with an empty Domain Name are left out, so only named connections
                        ' are considered.
                        drConn = ADConnectionManager.ConnectionTable.Select("[Domain Name]<>''")
                        For Each drfoundConn In drConn
                            bIsServer = False
                            ' A DBNull IsServer counts as not a server. Only rows that are not
                            ' servers are copied into the domain table.
                            If (IsDBNull(drfoundConn("IsServer"))) Then
                                bIsServer = False
                            Else
                                bIsServer = drfoundConn("IsServer")
                            End If

                            If Not bIsServer Then

                                ' This loop uppercases both the lookup value and the stored value,
                                ' so names taken from ConnectionTable are always stored uppercase.
                                currentDomainName = drfoundConn("Domain Name")

                                If (BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                                    strCondition = "Select * from [tblADDomains] where [Domain Name]=" & mGlob.Quotes(currentDomainName.ToUpper)
                                Else
                                    strCondition = "Select * from [" & GetSQLTablesName() & "MainDBtblADDomains] where [Domain Name]=" & mGlob.Quotes(currentDomainName.ToUpper)
                                End If

                                If Not mGlob.HasData(strCondition,
                                             IIf(BackEndDatabase = mGlob.backendDatabase.MSAccess, mGlob.CurrentPath("NTFSSAMain.lst", True), GetSQLDBName)) AndAlso
                                    Not String.IsNullOrEmpty(currentDomainName) Then
                                    qstADORs_ADDomains.Addnew()
                                    qstADORs_ADDomains("Domain Name") = currentDomainName.ToUpper
                                    qstADORs_ADDomains.Update()
                                End If
                            End If
                        Next
                    End If
                End If
                ' The recordset is closed only when the connection opened. The connection close
                ' below runs either way.
                If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseRecordset(qstADORs_ADDomains, True)
                Else
                    CloseRecordsetEx(qstADORs_ADDomains)
                End If
            End If
            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseConnection(qstADOConnect)
            Else
                CloseDBConnectionEx(qstADOConnect)
            End If
            ' Clearing both references after a normal close stops the Finally block from closing
            ' them a second time. After an exception they are still set, so Finally closes them.
            qstADORs_ADDomains = Nothing
            qstADOConnect = Nothing
        Catch ex As Exception
            '// common error handler
            mGlob.WriteToLog(Err.Number, Err.Description,
             MODULE_NAME, "LoadADDomainList")
        Finally
            If qstADORs_ADDomains IsNot Nothing Then
                If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseRecordset(qstADORs_ADDomains, True)
                Else
                    CloseRecordsetEx(qstADORs_ADDomains)
                End If
                qstADORs_ADDomains = Nothing
            End If
            If qstADOConnect IsNot Nothing Then
                If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(qstADOConnect)
                Else
                    CloseDBConnectionEx(qstADOConnect)
                End If
                qstADOConnect = Nothing
            End If
        End Try
    End Sub

    Public Shared Sub LoadADDomainList_te()
        ' Works like LoadADDomainList but also writes the domain's DNS name into Forest Name and
        ' checks for an existing row without uppercasing. It leaves ConnectionTable alone and
        ' calls GetConnectedForestEntries after the loop. Its errors are logged under the name
        ' LoadADDomainList.
        Dim objRootDSE As New System.DirectoryServices.DirectoryEntry
        Dim blnADOresult As Boolean = False
        Dim blnADORs_ADDomains As Boolean = False
        Dim qstADOConnect As Object = Nothing
        Dim qstADORs_ADDomains As Object = Nothing

        Dim objDomainCollection As System.DirectoryServices.ActiveDirectory.DomainCollection
        Dim odomain As System.DirectoryServices.ActiveDirectory.Domain
        Dim objForest As System.DirectoryServices.ActiveDirectory.Forest
        Dim strADDomainNetbiosName As String

        Dim strCondition As String = String.Empty


        Try

            '// open Connection
            If (BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                qstADOConnect = CreateObject("ADODB.Connection")
                qstADORs_ADDomains = CreateObject("ADODB.Recordset")
                blnADOresult = OpenConnection(qstADOConnect, CurrentPath("NTFSSAMain.lst", True))
            ElseIf (BackEndDatabase = mGlob.backendDatabase.SQLServer) Then
                blnADOresult = OpenDBConnectionEx(qstADOConnect, GetSQLDBName)
            End If

            '// if successful, open empty recordset
            If blnADOresult Then

                '// select the records on the tblADDomains table
                If (BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                    blnADORs_ADDomains = mGlob.OpenRecordSet(qstADORs_ADDomains, "select * from [tblADDomains] where 1=2", qstADOConnect, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockOptimistic, CursorLocationEnum.adUseClient)
                ElseIf (BackEndDatabase = mGlob.backendDatabase.SQLServer) Then
                    blnADORs_ADDomains = mGlob.OpenRecordsetEx(qstADOConnect, qstADORs_ADDomains, "select * from [" & GetSQLTablesName() & "MainDBtblADDomains] where 1=2")
                End If

                If blnADORs_ADDomains Then
                    objForest = Forest.GetCurrentForest()

                    objDomainCollection = objForest.Domains

                    For Each odomain In objDomainCollection
                        strADDomainNetbiosName = String.Empty
                        strADDomainNetbiosName = GetNetBiosDomainName(odomain.Name.ToString, String.Empty, String.Empty, String.Empty)

                        If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                            ' The match uses the name exactly as returned, so a stored row that
                            ' differs only in case does not stop a new insert.
                            strCondition = "Select * from [tblADDomains] where [Domain Name]=" & mGlob.Quotes(strADDomainNetbiosName)
                        Else
                            strCondition = "Select * from [" & GetSQLTablesName() & "MainDBtblADDomains] where [Domain Name]=" & mGlob.Quotes(strADDomainNetbiosName)
                        End If

                        If Not mGlob.HasData(strCondition,
                                             IIf(BackEndDatabase = mGlob.backendDatabase.MSAccess, mGlob.CurrentPath("NTFSSAMain.lst", True), GetSQLDBName)) AndAlso
                            Not String.IsNullOrEmpty(strADDomainNetbiosName) Then
                            qstADORs_ADDomains.Addnew()
                            qstADORs_ADDomains("Domain Name") = strADDomainNetbiosName
                            ' Forest Name receives the DNS name of each domain (odomain.Name), not
                            ' the name of the forest root.
                            qstADORs_ADDomains("Forest Name") = odomain.Name.ToString
                            qstADORs_ADDomains.Update()
                        End If

                    Next odomain
                    ' Runs only when the recordset opened, after every domain of the current
                    ' forest has been processed and while the recordset is still open.
                    GetConnectedForestEntries()
                End If
                If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseRecordset(qstADORs_ADDomains, True)
                Else
                    CloseRecordsetEx(qstADORs_ADDomains)
                End If
            End If
            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseConnection(qstADOConnect)
            Else
                CloseDBConnectionEx(qstADOConnect)
            End If
            qstADORs_ADDomains = Nothing
            qstADOConnect = Nothing
        Catch ex As Exception
            '// common error handler
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadADDomainList")
        Finally
            If qstADORs_ADDomains IsNot Nothing Then
                If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseRecordset(qstADORs_ADDomains, True)
                Else
                    CloseRecordsetEx(qstADORs_ADDomains)
                End If
                qstADORs_ADDomains = Nothing
            End If
            If qstADOConnect IsNot Nothing Then
                If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(qstADOConnect)
                Else
                    CloseDBConnectionEx(qstADOConnect)
                End If
                qstADOConnect = Nothing
            End If
        End Try

    End Sub

    '//load the domains using the forest context
    Public Shared Sub GetADDomainListUsingContext(ByVal blnCleanUp As Boolean, ByVal blnIsCurrentDomain As Boolean,
                                                  ByVal strDcName As String, ByVal UserName As String, ByVal Password As String)


        ' Fills the domain table from the forest that a named DC belongs to, or from the current
        ' forest when strDcName is empty. There is no HasData check here, so an insert is
        ' attempted for every domain whether or not it is already stored. A clean rebuild relies
        ' on blnCleanUp being True.
        Dim objRootDSE As New System.DirectoryServices.DirectoryEntry
        Dim qstADOConnect As Object = Nothing
        Dim qstADORs_ADDomains As Object = Nothing
        Dim blnADOresult As Boolean = False
        Dim blnADORs_ADDomains As Boolean = False

        Dim objDomainCollection As System.DirectoryServices.ActiveDirectory.DomainCollection
        Dim odomain As System.DirectoryServices.ActiveDirectory.Domain
        Dim objForest As System.DirectoryServices.ActiveDirectory.Forest
        Dim strADDomainNetbiosName As String

        Dim objDirectoryContexts As DirectoryContext

        Try

            '//for store mode zap table data
            If blnCleanUp Then
                If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ' The table is emptied through Zap or ZapSQLTable, each with its own database
                    ' argument, before this method opens its own connection.
                    Zap("tblADDomains", mGlob.CurrentPath("NTFSSAMain.lst", True), "")
                Else
                    ZapSQLTable("[" & GetSQLTablesName() & "MainDBtblADDomains]", GetSQLDBName, "")
                End If
            End If

            '// open Connection
            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                qstADOConnect = CreateObject("ADODB.Connection")
                qstADORs_ADDomains = CreateObject("ADODB.Recordset")
                blnADOresult = OpenConnection(qstADOConnect, CurrentPath("NTFSSAMain.lst", True))
            ElseIf BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                blnADOresult = OpenDBConnectionEx(qstADOConnect, GetSQLDBName)
            End If

            '// if successful, open empty recordset
            If blnADOresult Then
                If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    blnADORs_ADDomains =
                    OpenRecordSet(qstADORs_ADDomains,
                                  "select * from [tblADDomains] where 1=2",
                                  qstADOConnect, CursorTypeEnum.adOpenForwardOnly,
                                  LockTypeEnum.adLockOptimistic,
                                  CursorLocationEnum.adUseClient)
                ElseIf BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    blnADORs_ADDomains =
                        OpenRecordsetEx(qstADOConnect, qstADORs_ADDomains, "select * from [" & GetSQLTablesName() & "MainDBtblADDomains] where 1=2")
                End If
                If blnADORs_ADDomains Then

                    If Not String.IsNullOrEmpty(strDcName) Then

                        ' Credentials are used only when both the user name and the password are
                        ' non-empty. Otherwise the DC context binds as the current user.
                        If Not String.IsNullOrEmpty(UserName) AndAlso Not String.IsNullOrEmpty(Password) Then
                            objDirectoryContexts = New DirectoryContext(DirectoryContextType.DirectoryServer, strDcName, UserName, Password)
                        Else
                            objDirectoryContexts = New DirectoryContext(DirectoryContextType.DirectoryServer, strDcName)
                        End If
                        ' A DirectoryServer context names one DC, and GetForest returns the whole
                        ' forest that DC belongs to, so its Domains collection can include domains
                        ' other than the DC's own.
                        objForest = Forest.GetForest(objDirectoryContexts)

                    Else
                        objForest = Forest.GetCurrentForest()
                    End If
                    objDomainCollection = objForest.Domains
                    For Each odomain In objDomainCollection
                        strADDomainNetbiosName = String.Empty
                        ' strDcName is passed as the forest-name argument, so the NetBIOS lookup
                        ' finds a PDC through it and binds there with the same credentials.
                        strADDomainNetbiosName = GetNetBiosDomainName(odomain.Name.ToString, strDcName, UserName, Password)
                        ' An empty name means the lookup threw. That domain is skipped, and its
                        ' error has already been shown and logged by GetNetBiosDomainName.
                        If Not String.IsNullOrEmpty(strADDomainNetbiosName) Then
                            qstADORs_ADDomains.Addnew()
                            qstADORs_ADDomains("Domain Name") = strADDomainNetbiosName
                            qstADORs_ADDomains("Forest Name") = odomain.Name.ToString
                            qstADORs_ADDomains.Update()
                        End If
                    Next odomain
                End If

                If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseRecordset(qstADORs_ADDomains, True)
                Else
                    CloseRecordsetEx(qstADORs_ADDomains)
                End If
            End If
            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseConnection(qstADOConnect)
            Else
                CloseDBConnectionEx(qstADOConnect)
            End If
            qstADORs_ADDomains = Nothing
            qstADOConnect = Nothing
        Catch ex As Exception
            '// common error handler
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetADDomainListUsingContext")
        Finally
            If qstADORs_ADDomains IsNot Nothing Then
                If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseRecordset(qstADORs_ADDomains, True)
                Else
                    CloseRecordsetEx(qstADORs_ADDomains)
                End If
                qstADORs_ADDomains = Nothing

            End If
            If qstADOConnect IsNot Nothing Then
                If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(qstADOConnect)
                Else
                    CloseDBConnectionEx(qstADOConnect)
                End If
                qstADOConnect = Nothing
            End If
        End Try

    End Sub

    '//Gets the netbios domain name for the given dns domain name
    '//use the configuration partition object to get the netbios domain name.

    Public Shared Function GetNetBiosDomainName(ByVal dnsDomainName As String,
                                                ByVal strForestName As String, ByVal UserName As String, ByVal Password As String,
                                                Optional ByVal ParentWindow As IWin32Window = Nothing) As String

        ' Turns a DNS domain name into its NetBIOS name. It reads configurationNamingContext from
        ' RootDSE, either on the PDC found for strForestName or on the default server. It then
        ' searches the direct children of cn=Partitions for a crossRef whose dnsRoot equals the
        ' name. It returns that crossRef's netbiosname, the DNS name unchanged when none matches,
        ' or an empty string after an exception.
        Dim DnsNetBiosName As String = String.Empty
        Dim deSearchRoot As DirectoryEntry = Nothing
        Dim deConfigurationNC As DirectoryEntry = Nothing
        Dim searcher As DirectorySearcher = Nothing

        Dim strConfigurationNC As String = String.Empty
        Dim strPDCName As String = String.Empty
        Dim objSR As System.DirectoryServices.SearchResult

        Try
            If Not String.IsNullOrEmpty(strForestName) Then
                ' A returned PDC name such as "\\DC01" becomes "DC01", because every "\\" pair is
                ' removed and the rest is trimmed before it goes into an LDAP path.
                strPDCName = GetPDCName(strForestName, False)
                If Not String.IsNullOrEmpty(strPDCName) Then
                    strPDCName = strPDCName.Replace("\\", "").Trim
                End If
            End If

            If Not String.IsNullOrEmpty(strPDCName) Then
                If Not String.IsNullOrEmpty(UserName) AndAlso Not String.IsNullOrEmpty(Password) Then
                    ' Credentials are applied only when both are non-empty, and ServerBind tells
                    ' ADSI the path names a specific server. The Partitions entry below uses the
                    ' same credentials without ServerBind.
                    deConfigurationNC = New DirectoryEntry("LDAP://" & strPDCName & "/RootDSE", UserName, Password, AuthenticationTypes.ServerBind)
                Else
                    deConfigurationNC = New DirectoryEntry("LDAP://" & strPDCName & "/RootDSE")
                End If
            Else
                '//Fetch the context from rootdse.
                deConfigurationNC = New DirectoryEntry("LDAP://RootDSE")
            End If

            ' Properties(...)(0) throws when the attribute is absent or the bind fails. Control
            ' then goes to the Catch, which shows a message and leaves the result empty.
            strConfigurationNC = deConfigurationNC.Properties("configurationNamingContext")(0).ToString()

            '//search on forest wide configuration container to get the netbios name 
            '//for this domain.

            If Not String.IsNullOrEmpty(strPDCName) Then
                If Not String.IsNullOrEmpty(UserName) AndAlso Not String.IsNullOrEmpty(Password) Then
                    deSearchRoot = New DirectoryEntry("LDAP://" & strPDCName & "/cn=Partitions," & strConfigurationNC, UserName, Password)
                Else
                    deSearchRoot = New DirectoryEntry("LDAP://" & strPDCName & "/cn=Partitions," & strConfigurationNC)
                End If
            Else
                '//Fetch the context from rootdse.
                deSearchRoot = New DirectoryEntry("LDAP://cn=Partitions," & strConfigurationNC)
            End If

            ' OneLevel scope returns only the direct children of cn=Partitions, which is where
            ' crossRef objects are held.
            searcher = New DirectorySearcher(deSearchRoot)

            '//get all first level subordinates.
            searcher.SearchScope = System.DirectoryServices.SearchScope.OneLevel

            '//The netbios domain name is stored is in this attribute
            searcher.PropertiesToLoad.Add("netbiosname")

            ' The netBIOSName=* term keeps only crossRef objects that have a NetBIOS name, such as
            ' those for domains.
            searcher.Filter = "(&(objectcategory=Crossref)(dnsRoot=" & dnsDomainName & ")(netBIOSName=*))"

            ' FindOne returns the first match or Nothing, so at most one crossRef is used even if
            ' several match.
            objSR = searcher.FindOne

            If Not objSR Is Nothing Then
                '// When the netbios name is found, take it.
                DnsNetBiosName = objSR.Properties("netbiosname")(0).ToString()
            Else
                ' Returning the DNS name unchanged means callers get a non-empty value even when
                ' no NetBIOS name exists, and they cannot tell the two cases apart.
                DnsNetBiosName = dnsDomainName
            End If

        Catch ex As Exception
            ' A message box is shown for every failure. Since the loaders call this once per
            ' domain, a bad server can raise one dialog per domain.
            If ParentWindow IsNot Nothing Then
                MessageBox.Show(ParentWindow, ex.Message, GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                MessageBox.Show(ex.Message, GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
            '//Call the common error handler procedure.
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetNetbiosDomainName")
        Finally
            ' Disposal runs on both success and failure. Each entry is checked for Nothing because
            ' the exception may come before it is created.
            If searcher IsNot Nothing Then searcher.Dispose()
            If deSearchRoot IsNot Nothing Then deSearchRoot.Dispose()
            If deConfigurationNC IsNot Nothing Then deConfigurationNC.Dispose()
        End Try

        Return DnsNetBiosName

    End Function

    Public Shared Sub MakeNewForestConnection(ByVal dgGrid As DataGridView)
        ' The grid is reloaded only when the enumeration dialog, opened in Create mode, returns
        ' OK. Cancelling leaves the grid as it is.
        Try
            Dim objfrmForestEntry As New frmForestEnumeration()
            objfrmForestEntry.OperationMode = frmEnumeration.Mode.Create
            If objfrmForestEntry.ShowDialog() = DialogResult.OK Then
                LoadExistingForestConnection(dgGrid)
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "MakeNewForestConnection")
        End Try
    End Sub

    Public Shared Sub LoadExistingForestConnection(ByRef dgStore As DataGridView)

        ' Rebuilds the grid from ForestConnectionTable rows that have a non-empty DC Name. The
        ' grid must have columns named forestDCName, forestUserName, forestPassword and
        ' forestConnectionStatus.
        Dim aExpResult() As DataRow
        Try
            ' An empty table still clears the grid, so removing the last connection also removes
            ' its row from the display.
            If ForestConnectionTable.Rows.Count <= 0 Then
                dgStore.Rows.Clear()
                Exit Sub
            End If

            dgStore.Rows.Clear()
            Dim arExpResult As DataRow
            Dim intPrevCount As Integer
            Dim strPwdChar As String

            '//load the store settings based on the store

            aExpResult = ForestConnectionTable.Select("[DC Name]<>" & mGlob.Quotes(""))

            ' intPrevCount is the index of the row just added. After Clear, the first added row is
            ' at 0, the next at 1, and so on, so it stays in step with Rows.Add.
            intPrevCount = 0
            For Each arExpResult In aExpResult
                dgStore.Rows.Add()
                dgStore.Rows(intPrevCount).Cells("forestDCName").Value = arExpResult("DC Name").ToString
                dgStore.Rows(intPrevCount).Cells("forestUserName").Value = arExpResult("User Name").ToString
                ' Resetting strPwdChar before each call keeps a value from the previous row out of
                ' this row's password cell. Whatever SetPassWordChar writes is what gets
                ' displayed.
                strPwdChar = String.Empty
                SetPassWordChar(arExpResult("User Name").ToString, strPwdChar, arExpResult("DC Name").ToString)
                dgStore.Rows(intPrevCount).Cells("forestPassword").Value = strPwdChar
                dgStore.Rows(intPrevCount).Cells("forestConnectionStatus").Value = arExpResult("Connection Status").ToString
                ' Only an exact, case-sensitive "Connected" is shown in green. Any other status,
                ' including an empty one, is shown in red.
                If (String.Equals(arExpResult("Connection Status").ToString, "Connected")) Then
                    dgStore.Rows(intPrevCount).Cells("forestConnectionStatus").Style.ForeColor = Drawing.Color.Green
                Else
                    dgStore.Rows(intPrevCount).Cells("forestConnectionStatus").Style.ForeColor = Drawing.Color.Red
                End If
                intPrevCount = intPrevCount + 1
            Next
            dgStore.Refresh()
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadExistingForestConnection")
        Finally
            ' Erase sets the array variable to Nothing on both the normal path and the error path.
            Erase aExpResult
        End Try

    End Sub

    Public Shared Function MakeForestBinding(ByVal strDCName As String,
                                             ByVal Username As String, ByVal Password As String, Optional ByVal IsLocal As Boolean = False,
                                             Optional ByVal ParentWindow As IWin32Window = Nothing) As Boolean
        ' Reports whether an LDAP bind to RootDSE works. It binds to the given DC with credentials
        ' when both are non-empty, to the default RootDSE when no DC is given, or to the given DC
        ' with no credentials when IsLocal is set. It returns True only when the bound entry gives
        ' a non-empty Guid string.
        Dim deMainContainer As DirectoryEntry = Nothing
        Dim blnBinding As Boolean = False

        Try
            If Not IsLocal Then
                If Not String.IsNullOrEmpty(strDCName) Then
                    If Not String.IsNullOrEmpty(Username) AndAlso Not String.IsNullOrEmpty(Password) Then
                        deMainContainer = New DirectoryEntry("LDAP://" & strDCName & "/RootDSE", Username, Password, AuthenticationTypes.ServerBind)
                    Else
                        deMainContainer = New DirectoryEntry("LDAP://" & strDCName & "/RootDSE")
                    End If
                Else
                    deMainContainer = New DirectoryEntry("LDAP://RootDSE")
                End If
            Else
                ' With IsLocal set, Username and Password are ignored and the bind runs as the
                ' current user.
                deMainContainer = New DirectoryEntry("LDAP://" & strDCName & "/RootDSE")
            End If

            If Not deMainContainer Is Nothing Then
                ' A DirectoryEntry binds only when first used, so reading Guid is what actually
                ' contacts the server. An unreachable server or rejected credentials surface here
                ' as an exception.
                If Not deMainContainer.Guid.ToString Is Nothing Then
                    If Not String.IsNullOrEmpty(deMainContainer.Guid.ToString) Then
                        blnBinding = True
                    End If
                End If
            End If
        Catch ex As Exception
            ' The two recognised error numbers get the fixed messages shown. Any other error shows
            ' the exception text. Every case is logged and returns False.
            If Err.Number = -2147467259 Then
                If ParentWindow IsNot Nothing Then
                    MessageBox.Show(ParentWindow, "The specified domain does not exist. Specify a valid domain name.", GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    MessageBox.Show("The specified domain does not exist. Specify a valid domain name.", GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            ElseIf Err.Number = -2147023677 Then
                If ParentWindow IsNot Nothing Then
                    MessageBox.Show(ParentWindow, "Logon failure : unknown username or bad password", GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    MessageBox.Show("Logon failure : unknown username or bad password", GStr_MsgCap, MessageBoxButtons.OK,
                                MessageBoxIcon.Information)
                End If
            Else
                If ParentWindow IsNot Nothing Then
                    MessageBox.Show(ParentWindow, ex.Message, GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    MessageBox.Show(ex.Message, GStr_MsgCap, MessageBoxButtons.OK,
                                MessageBoxIcon.Information)
                End If
            End If

            ' The DC name is added to the procedure label in the log, so entries for different
            ' servers can be told apart.
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "MakeForestBinding for DC=" & strDCName)
            blnBinding = False
        Finally
            If deMainContainer IsNot Nothing Then deMainContainer.Dispose()
        End Try
        Return blnBinding

    End Function

    Public Shared Sub RemoveEntryFromForestTempTable(ByVal DomainName As String)
        ' Removes the rows whose DC Name equals the given value, even though the parameter is
        ' called DomainName. Nothing happens when the table is Nothing or empty, and errors are
        ' logged.
        Dim bFind As Boolean
        Dim drFind() As DataRow
        Dim drFoundInst As DataRow
        Try
            bFind = True
            If ForestTempProfileTable IsNot Nothing AndAlso ForestTempProfileTable.Rows.Count > 0 Then
                ' Rows.Contains looks rows up by primary key, so DC Name is made the key on every
                ' call. If DC Name values repeat or are null, this assignment throws and the error
                ' is only logged.
                ForestTempProfileTable.PrimaryKey = New DataColumn() {ForestTempProfileTable.Columns("DC Name")}
                If ForestTempProfileTable.Rows.Contains(DomainName) Then
                    drFind = Nothing
                    ' Select copies the matching rows into an array, so rows can be removed from
                    ' the table without changing the collection the loop is going through.
                    drFind = ForestTempProfileTable.Select("[DC Name]=" & mGlob.Quotes(DomainName))
                    For Each drFoundInst In drFind
                        ForestTempProfileTable.Rows.Remove(drFoundInst)
                    Next
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "RemoveEntryFromForestTempTable")
        End Try
    End Sub

End Class
