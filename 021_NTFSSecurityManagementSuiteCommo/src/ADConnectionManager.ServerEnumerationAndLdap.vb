' Builds and caches lists of Active Directory computers per domain. GetADComputersInDomainsEx
' checks the tblADServers table for each enabled category (domain controllers, servers,
' workstations). Only when that category has no rows for the domain does it enumerate it and pass
' the result to SaveADComputerListToDB. Server and workstation enumeration resolve the PDC name,
' run an LDAP search through FindObjectsFromAD, and keep only hosts that answer a ping.
' FindObjectsFromAD reads defaultNamingContext from RootDSE through ADSI, then searches that
' naming context with a DirectorySearcher. The shared IsAD* flags, isCancelled and BackEndDatabase
' steer every step, and the two Where helpers turn the same flags into SQL filter fragments.
Option Explicit On
Imports System.ServiceProcess
Imports System.Security.AccessControl
Imports System.IO
Imports System.DirectoryServices
Imports System.DirectoryServices.ActiveDirectory
Partial Public Class ADConnectionManager

    ''' <summary>
    ''' Returns a dictionary keyed by host name with the value "Server". It is empty when the
    ''' operation is cancelled, when IsADServers is off, when the search fails, or when no host
    ''' answers a ping. Errors are logged and never rethrown.
    ''' </summary>
    Public Shared Function EnumerateServerComputersTreeNode(strDomainName As String, UserName As String, Password As String, IsLocalBinding As Boolean) As Dictionary(Of String, String)

        Dim dcComputerItems As Dictionary(Of String, String) = New Dictionary(Of String, String)()
        Dim strPDCName As String = String.Empty
        Dim strADComputers As String() = Nothing
        Dim strComputerListFromFolder As String() = Nothing
        Try
            processupdater.OnProcessStatusUpdate("Binding to domain:" & Space(1) & strDomainName)
            ' The PDC lookup runs before the cancel check, so a cancel that arrives during the
            ' lookup still leaves the dictionary empty.
            strPDCName = mGlob.GetPDCName(strDomainName, False)
            If isCancelled = True Then
            Else
                ' With non-local binding, the supplied credentials are used, and the search runs
                ' only if a PDC name was found. Local binding passes empty credentials, so the
                ' lower layers bind as the current user, and it searches even when the PDC name is
                ' empty.
                If IsLocalBinding = False Then

                    If String.IsNullOrEmpty(strPDCName) = False Then
                        If String.IsNullOrEmpty(strPDCName) = False Then
                            ' VB strings do not escape backslashes, so this removes the literal
                            ' "\\" UNC prefix, e.g. "\\DC01" becomes "DC01".
                            strPDCName = strPDCName.Replace("\\", "").Trim()
                        End If
                        Try

                            ''AD=
                            If IsADServers = True Then
                                strADComputers = Nothing
                                ' The filter keeps computer objects whose operatingSystem contains
                                ' "server". It excludes any whose userAccountControl has the 8192
                                ' bit set, tested with the LDAP bitwise-AND matching rule. In AD
                                ' that bit marks domain controller accounts, so DCs are not listed
                                ' as plain servers.
                                strADComputers = FindObjectsFromAD(strPDCName, UserName, Password, "(&(objectCategory=computer)(operatingSystem=*server*)(!(userAccountControl:1.2.840.113556.1.4.803:=8192)))")
                            End If
                            ''end AD
                        Catch ex As Exception
                            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "Get DomianControllers for: " & strPDCName)
                        End Try
                    End If
                Else
                    If String.IsNullOrEmpty(strPDCName) = False Then
                        strPDCName = strPDCName.Replace("\\", "").Trim()
                    End If
                    Try

                        ''AD=
                        If IsADServers = True Then
                            strADComputers = Nothing
                            strADComputers = FindObjectsFromAD(strPDCName, "", "", "(&(objectCategory=computer)(operatingSystem=*server*)(!(userAccountControl:1.2.840.113556.1.4.803:=8192)))")
                        End If
                        ''end AD
                    Catch ex As Exception
                        WriteToLog(Err.Number, Err.Description, MODULE_NAME, "Get DomianControllers for: " & strPDCName)
                    End Try
                End If
                If Not strADComputers Is Nothing Then
                    For Each strComputer As String In strADComputers
                        ' Search results can repeat a name, and Dictionary.Add throws on a
                        ' duplicate key, so names already added are skipped.
                        If Not dcComputerItems.ContainsKey(strComputer) Then
                            Try
                                ' Ping returns False when there is no reply, and such hosts are
                                ' dropped silently. Only a thrown exception, for example an
                                ' unresolvable name, reaches the log line below. Pinging one host
                                ' at a time makes this loop as slow as the number of unreachable
                                ' hosts times the ping timeout.
                                If My.Computer.Network.[Ping](strComputer) Then
                                    dcComputerItems.Add(strComputer, "Server")
                                End If
                            Catch ex As Exception
                                WriteToLog(0, String.Concat("""" & strComputer & """ is skipped because it is no longer available in network."), MODULE_NAME, "EnumerateServerComputersTreeNode for domain=" & strDomainName)
                            End Try
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "EnumerateServerComputersTreeNode for domain=" & strDomainName)
        Finally
            strADComputers = Nothing
        End Try
        Return dcComputerItems
    End Function

    ''' <summary>
    ''' Mirrors EnumerateServerComputersTreeNode but gated on IsADWorkstations, with the server
    ''' filter negated. Each reachable host gets the value "WorkStation".
    ''' </summary>
    Public Shared Function EnumerateWorkstationComputersTreeNode(strDomainName As String, UserName As String, Password As String, IsLocalBinding As Boolean) As Dictionary(Of String, String)

        Dim dcComputerItems As Dictionary(Of String, String) = New Dictionary(Of String, String)()
        Dim strPDCName As String = String.Empty
        Dim strADComputers As String() = Nothing
        Dim strComputerListFromFolder As String() = Nothing
        Try
            processupdater.OnProcessStatusUpdate("Binding to domain:" & Space(1) & strDomainName)

            strPDCName = mGlob.GetPDCName(strDomainName, False)
            If isCancelled = True Then
            Else

                If IsLocalBinding = False Then

                    If String.IsNullOrEmpty(strPDCName) = False Then
                        If String.IsNullOrEmpty(strPDCName) = False Then
                            strPDCName = strPDCName.Replace("\\", "").Trim()
                        End If
                        Try

                            ''AD=
                            If IsADWorkstations = True Then
                                ' This filter is the same as the server one except that
                                ' operatingSystem must not contain "server". Computer objects with
                                ' no operatingSystem value also pass the negation.
                                strADComputers = FindObjectsFromAD(strPDCName, UserName, Password, "(&(objectCategory=computer)(!(operatingSystem=*server*))(!(userAccountControl:1.2.840.113556.1.4.803:=8192)))")
                            End If
                            ''end AD
                        Catch ex As Exception
                            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "Get DomianControllers for: " & strPDCName)
                        End Try
                    End If
                Else
                    If String.IsNullOrEmpty(strPDCName) = False Then
                        strPDCName = strPDCName.Replace("\\", "").Trim()
                    End If
                    Try

                        ''AD=
                        If IsADWorkstations = True Then
                            strADComputers = FindObjectsFromAD(strPDCName, "", "", "(&(objectCategory=computer)(!(operatingSystem=*server*))(!(userAccountControl:1.2.840.113556.1.4.803:=8192)))")
                        End If
                        ''end AD
                    Catch ex As Exception
                        WriteToLog(Err.Number, Err.Description, MODULE_NAME, "Get DomianControllers for: " & strPDCName)
                    End Try
                End If
                If Not strADComputers Is Nothing Then

                    For Each strComputer As String In strADComputers
                        If Not dcComputerItems.ContainsKey(strComputer) Then
                            Try
                                If My.Computer.Network.[Ping](strComputer) Then
                                    dcComputerItems.Add(strComputer, "WorkStation")
                                End If
                            Catch ex As Exception
                                WriteToLog(0, String.Concat("""" & strComputer & """ is skipped because it is no longer available in network."), MODULE_NAME, "EnumerateWorkstationComputersTreeNode for domain=" & strDomainName)


                            End Try
                        End If
                    Next

                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "EnumerateWorkstationComputersTreeNode for domain=" & strDomainName)
        Finally
            strADComputers = Nothing
        End Try

        Return dcComputerItems
    End Function

    ''' <summary>
    ''' Returns one name per search hit. The result is an empty array, not Nothing, when the naming
    ''' context or the directory entry cannot be obtained, and Nothing only when an exception is
    ''' caught. Credentials are passed to both the ADSI RootDSE bind and the DirectoryEntry bind.
    ''' </summary>
    Public Shared Function FindObjectsFromAD(strHostName As String, strUserName As String, strPassowrd As String, strLDAPFilter As String) As String()
        Dim objSearchResultCollection As SearchResultCollection = Nothing
        Dim objDirectorySearcher As DirectorySearcher = Nothing
        Dim objDirectoryEntry As System.DirectoryServices.DirectoryEntry = Nothing
        Try
            Dim strNamingContext As String = ""
            Dim strList As String() = New String(-1) {}
            ' The naming context comes back ByRef as a full LDAP path built against strHostName,
            ' so the search is rooted at the domain's top on that same server.
            GetDefaultNamingContext(strHostName, strUserName, strPassowrd, strNamingContext)
            If Not String.IsNullOrEmpty(strNamingContext) Then
                '::Open Directory Entry Object
                If OpenDirectoryEntryObject(strNamingContext, strUserName, strPassowrd, AuthenticationTypes.Secure, objDirectoryEntry) = True Then
                    If OpenDirectorySearcher(objDirectoryEntry, _
                                             SearchScope.Subtree, _
                                             New String() {"name", "cn"}, _
                                             strLDAPFilter, _
                                             objDirectorySearcher) = True Then

                        objSearchResultCollection = objDirectorySearcher.FindAll()
                        If Not objSearchResultCollection Is Nothing Then
                            ' The array is sized once to the hit count and filled by index n. This
                            ' relies on enumeration yielding exactly Count results.
                            Array.Resize(strList, objSearchResultCollection.Count)
                            Dim n As Integer = 0
                            For Each resSearchResult As SearchResult In objSearchResultCollection
                                ' The "name" value is preferred and "cn" is used when it is empty.
                                ' Both were requested in PropertiesToLoad. If a result lacks the
                                ' property, indexing (0) throws and the whole call returns
                                ' Nothing.
                                strList(n) = resSearchResult.Properties("name")(0)
                                If String.IsNullOrEmpty(strList(n)) = True Then
                                    strList(n) = resSearchResult.Properties("cn")(0)
                                End If
                                n += 1
                            Next

                            objSearchResultCollection.Dispose()
                        End If
                    End If
                    objDirectoryEntry.Close()
                    objDirectoryEntry.Dispose()
                End If
            End If
            Return strList
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "FindObjectsFromAD")
            Return Nothing
        Finally
            ' The Finally disposes whatever is still held, so exits through Return or Catch
            ' release the search, searcher and entry as well.
            If objSearchResultCollection IsNot Nothing Then objSearchResultCollection.Dispose()
            If objDirectorySearcher IsNot Nothing Then objDirectorySearcher.Dispose()
            If objDirectoryEntry IsNot Nothing Then objDirectoryEntry.Dispose()
        End Try
    End Function

    Public Shared Function GetDefaultNamingContext(strServerName As String, strUserName As String, strPassword As String, ByRef strDefaultNamingContext As String) As Boolean
        Dim blnResult As Boolean
        Try
            Dim ADsPath As String = ""
            strDefaultNamingContext = String.Empty
            If GetNamingContextDistinguishedName(strServerName, strUserName, strPassword, "defaultNamingContext", ADsPath) Then
                strDefaultNamingContext = "LDAP://" & strServerName & "/" & ADsPath

                blnResult = True
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetDefaultNamingContext")
            blnResult = False
            strDefaultNamingContext = String.Empty
        Finally
            ' Assigning the function name in Finally makes blnResult the return value on both the
            ' success and the Catch paths.
            GetDefaultNamingContext = blnResult
        End Try
    End Function

    ''' <summary>
    ''' Binds to the server's RootDSE and reads one attribute by name, such as
    ''' "defaultNamingContext", into the ByRef Object. The Get call is late-bound, so its type is
    ''' only known at run time.
    ''' </summary>
    Public Shared Function GetNamingContextDistinguishedName(strServerName As String, strUserName As String, strPassword As String, strNamingContextName As String, ByRef strNamingContextDistinguishedName As Object) As Boolean
        Dim blnResult As Boolean
        Dim objBindedObjectReference As Object = Nothing
        Dim strADsPath As String
        Try
            blnResult = False
            strNamingContextDistinguishedName = Nothing
            strADsPath = "LDAP://" & strServerName & "/RootDSE"

            ' ADsOpenObjectEx swallows its own errors and returns False, so a failed bind leaves
            ' the result Nothing and the function returns False without reaching the Catch.
            If ADsOpenObjectEx(strADsPath, strUserName, strPassword, objBindedObjectReference) Then
                strNamingContextDistinguishedName = objBindedObjectReference.[Get](strNamingContextName)
                blnResult = True
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetNamingContextDistinguishedName")
            blnResult = False
            strNamingContextDistinguishedName = Nothing
        Finally
            GetNamingContextDistinguishedName = blnResult
        End Try
    End Function

    ''' <summary>
    ''' Binds an ADSI object by path through COM late binding. The function starts as True and is
    ''' set to False only in the Catch, so any bind failure is logged and reported as False.
    ''' </summary>
    Public Shared Function ADsOpenObjectEx(strAdsPath As String, _
                                           strUserName As String, _
                                           strPassword As String, _
                                           ByRef objBindedObjectReference As Object) As Boolean
        Dim objADsOpenObject As Object
        Try
            ADsOpenObjectEx = True
            ' A blank or whitespace user name binds with the caller's own security context.
            ' Otherwise the LDAP: namespace object's OpenDSObject binds with explicit credentials,
            ' and flag 1 is ADSI's secure-authentication option.
            If String.IsNullOrWhiteSpace(strUserName) Then
                objBindedObjectReference = GetObject(strAdsPath)
            Else
                objADsOpenObject = GetObject("LDAP:")

                objBindedObjectReference = objADsOpenObject.OpenDSObject(strAdsPath, _
                                                                         strUserName, _
                                                                         strPassword, _
                                                                         1)
            End If
        Catch ex As Exception
            ADsOpenObjectEx = False
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ADsOpenObjectEx")
        Finally
            objADsOpenObject = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds a DirectoryEntry for the path and returns True. An empty path returns False, the
    ''' function's default value, and leaves the ByRef entry untouched.
    ''' </summary>
    Public Shared Function OpenDirectoryEntryObject(ADsPath As String, _
                                                    strUserName As String, _
                                                    strPassword As String, _
                                                    AuthenticationMode As AuthenticationTypes, _
                                                    ByRef objDirectoryEntry As System.DirectoryServices.DirectoryEntry) As Boolean
        Dim strFunctionName As String
        Try
            If String.IsNullOrEmpty(ADsPath) = False Then
                ' Only an exactly empty user name picks default credentials here. A
                ' whitespace-only name, which ADsOpenObjectEx treats as blank, still goes down the
                ' explicit-credential path.
                If strUserName = "" Then
                    objDirectoryEntry = New DirectoryEntry(ADsPath)
                Else
                    objDirectoryEntry = New DirectoryEntry(ADsPath,
                                                           strUserName,
                                                           strPassword,
                                                           AuthenticationMode)
                End If
                OpenDirectoryEntryObject = True
            End If
        Catch ex As Exception
            strFunctionName = String.Format("OpenDirectoryEntryObject " & _
                                             " Binding to the object path '" & ADsPath & "'" & _
                                             " using credential '" & strUserName & "'")
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, strFunctionName)
            OpenDirectoryEntryObject = False
        End Try
    End Function

    ''' <summary>
    ''' Creates and configures a DirectorySearcher over the given entry. No query runs until the
    ''' caller calls FindAll, so this step fails only if construction or setting a property throws.
    ''' </summary>
    Public Shared Function OpenDirectorySearcher(objDirectoryEntry As System.DirectoryServices.DirectoryEntry, _
                                                 SearchScopeMode As DirectoryServices.SearchScope, _
                                                 PropertiesToLoad() As String, _
                                                 FilterString As String, _
                                                 ByRef objDirectorySearcher As DirectorySearcher) As Boolean
        Try
            objDirectorySearcher = New DirectorySearcher(objDirectoryEntry)
            With objDirectorySearcher
                .SearchScope = SearchScopeMode
                ' Passing Nothing leaves PropertiesToLoad empty, which makes the searcher return
                ' all properties.
                If PropertiesToLoad Is Nothing = False Then
                    .PropertiesToLoad.AddRange(PropertiesToLoad)
                End If
                ' A nonzero PageSize turns on paged searching, so result sets larger than the
                ' server's size limit are still returned in full. ServerPageTimeLimit caps the
                ' server's time per page, not the whole search.
                .PageSize = 1000
                .Filter = FilterString
                .ServerPageTimeLimit = TimeSpan.FromSeconds(10)
            End With
            OpenDirectorySearcher = True
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "OpenDirectorySearcher")
            OpenDirectorySearcher = False
        End Try
    End Function

    ''' <summary>
    ''' Appends one row per dictionary entry to tblADServers (Access) or to the prefixed
    ''' MainDBtblADServers table (SQL Server). It never deletes or updates rows, so calling it twice
    ''' for the same domain and type duplicates rows. The HasData check in GetADComputersInDomainsEx
    ''' is what prevents that.
    ''' </summary>
    Public Shared Sub SaveADComputerListToDB(strDomainName As String, dcComputerItems As Dictionary(Of String, String))
        Dim Cn As Object = Nothing
        Dim Rs As Object = Nothing
        Dim bDone As Boolean = False
        Dim Flag As Boolean = False
        Dim strComputerType As String
        Dim strKey As String
        Try
            ' Only the Access branch creates the ADODB objects here. The SQL Server branch leaves
            ' Rs as Nothing for OpenRecordsetEx to supply.
            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                Cn = CreateObject("ADODB.Connection")
                Rs = CreateObject("ADODB.Recordset")
                bDone = OpenConnection(Cn, CurrentPath("NTFSSAMain.lst", True))
            ElseIf BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                bDone = OpenDBConnectionEx(Cn, GetSQLDBName())
            End If


            If bDone = True Then
                If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ' The always-false "where 1=2" opens the table with its columns but no rows,
                    ' giving an empty updatable recordset used only for AddNew.
                    Flag = OpenRecordSet(Rs, "Select * from [tblADServers] where 1=2", Cn, CursorTypeEnum.adOpenForwardOnly, _
                         LockTypeEnum.adLockOptimistic, CursorLocationEnum.adUseClient)
                ElseIf BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    Flag = OpenRecordsetEx(Cn, Rs, "Select * from [" & GetSQLTablesName() & "MainDBtblADServers] where 1=2")
                End If

                If Flag = True Then
                    For Each strKey In dcComputerItems.Keys
                        processupdater.OnProcessStatusUpdate("Loading computers...")
                        strComputerType = String.Empty
                        ' TryGetValue fills strComputerType with the entry's value, "DC", "Server"
                        ' or "WorkStation" depending on the enumerator that built the dictionary.
                        dcComputerItems.TryGetValue(strKey, strComputerType)

                        ' Entries with an empty host name are skipped rather than written.
                        If String.IsNullOrEmpty(strKey) = False Then
                            Rs.Addnew()
                            Rs("Domain Name") = strDomainName
                            Rs("Host Name") = strKey
                            Rs("Server Type") = strComputerType
                            Rs.Update()

                        End If
                    Next
                End If
                If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    Call CloseRecordset(Rs, True)
                Else
                    Call CloseRecordsetEx(Rs)
                End If
            End If
            ' The connection is closed on every non-exception path, even when opening the
            ' recordset failed. The Catch repeats the recordset and connection closes.
            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                Call CloseConnection(Cn)
            Else
                Call CloseDBConnectionEx(Cn)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SaveADComputerListToDB")
            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                Call CloseRecordset(Rs, True)
                Call CloseConnection(Cn)
            Else
                Call CloseRecordsetEx(Rs)
                Call CloseDBConnectionEx(Cn)
            End If
        Finally
            If Cn Is Nothing = False Then
                Cn = Nothing
            End If
            If Rs Is Nothing = False Then
                Rs = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Builds one bracketed OR group to append after an existing WHERE condition. The first enabled
    ''' flag opens the group with " AND (" and each later one adds " OR ". For example, with DCs and
    ''' workstations enabled the result is " AND ([Server Type] = 'DC' OR [Server Type] =
    ''' 'Workstation')". With no flag enabled the result is just ")".
    ''' </summary>
    Public Shared Function Where() As String
        Dim strWhere As String = String.Empty
        Dim strTemp As String = String.Empty
        Dim blnFlag As Boolean = False
        Try
            If IsADDomainControllers = True Then
                strWhere = strWhere & " AND ([Server Type] = 'DC'"
                blnFlag = True
            End If
            If IsADServers = True Then
                If blnFlag = True Then
                    strWhere = strWhere & " OR [Server Type] = 'Server'"
                Else
                    strWhere = strWhere & " AND ([Server Type] = 'Server'"
                    blnFlag = True
                End If
            End If
            If IsADWorkstations = True Then
                If blnFlag = True Then
                    strWhere = strWhere & " OR [Server Type] = 'Workstation'"
                Else
                    strWhere = strWhere & " AND ([Server Type] = 'Workstation'"
                End If
            End If
            strTemp = strWhere & ")"
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "Where")
        End Try
        Return strTemp
    End Function

    ''' <summary>
    ''' Rebuilds the shared lstofstrHasData list with one " AND [Server Type] = ..." fragment per
    ''' enabled flag, in DC, Server, Workstation order. The return value is always the empty string,
    ''' so callers must read the list instead.
    ''' </summary>
    Public Shared Function WhereQueryforHasData() As String
        Dim strWhere As String = String.Empty
        Dim strTemp As String = String.Empty
        lstofstrHasData = New List(Of String)
        Try
            If IsADDomainControllers = True Then
                strWhere = " AND [Server Type] = 'DC'"
                lstofstrHasData.Add(strWhere)
            End If
            If IsADServers = True Then
                strWhere = " AND [Server Type] = 'Server'"
                lstofstrHasData.Add(strWhere)

            End If
            If IsADWorkstations = True Then
                strWhere = " AND [Server Type] = 'Workstation'"
                lstofstrHasData.Add(strWhere)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "WhereQueryforHasData")
        End Try
        Return strTemp
    End Function

    ''' <summary>
    ''' Fills tblADServers for one domain, category by category, and always returns True. The
    ''' tree-view parameters are only used to take the domain name from ANodeDomain.Text when
    ''' ABWithRoot is set and the node exists; otherwise AStr_DomainName is used.
    ''' </summary>
    Public Shared Function GetADComputersInDomainsEx(UserName As String, Password As String, LocalBinding As Boolean, ByRef ATree As System.Windows.Forms.TreeView, ByRef ANodeDomain As System.Windows.Forms.TreeNode, ByRef ABWithSelectedPicture As Boolean, ByRef AStr_SelPict As String, Optional ByRef AStr_DomainName As String = "", Optional ByRef ABWithRoot As Boolean = True) As Boolean
        ' Any run-time error jumps to L0. Normal completion also falls through to L0, so the log
        ' call there runs on every exit with whatever Err holds.
        On Error GoTo L0
        Dim dcComputerItems As Dictionary(Of String, String)
        Dim Flag As Boolean = True
        Dim strDomainName As String
        Dim strSQLQuery As String
        If ABWithRoot = True And ANodeDomain Is Nothing = False Then
            strDomainName = ANodeDomain.Text
        Else
            strDomainName = AStr_DomainName
        End If

        processupdater.OnProcessStatusUpdate("Enumerating servers....")

        processupdater.OnProcessStatusUpdate("Enumerating servers in" & Space(1) & strDomainName)

        Dim HasData As Object = String.Empty

        If BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            ' The SQL Server tables carry a "MainDB" infix, so the queried name becomes
            ' GetSQLTablesName() & "MainDB" & "tblADServers". For Access both parts are expected
            ' to add nothing, giving "tblADServers".
            HasData = "MainDB"
        End If



        If IsADDomainControllers = True Then

            ' Single quotes in the domain name are doubled before being embedded in the SQL
            ' literal, e.g. O'Neil becomes O''Neil.
            strSQLQuery =
            "Select * from [" & GetSQLTablesName() & HasData & "tblADServers] where [Domain Name]='" & Replace(strDomainName, "'", "''") & "'" &
            " AND [Server Type] = 'DC'"
            ' The enumeration runs only if no row exists for this domain and type. Once a category
            ' is saved, later calls skip the directory entirely until those rows are removed.
            If mGlob.HasData(strSQLQuery, IIf(BackEndDatabase = mGlob.backendDatabase.MSAccess, mGlob.CurrentPath("NTFSSAMain.lst", True), GetSQLDBName())) = False Then
                dcComputerItems = ADConnectionManager.EnumerateDCComputersTreeNode(strDomainName, UserName, Password, LocalBinding)
                ' Results are not saved after a cancel, which keeps the HasData check false so the
                ' category is enumerated again next time.
                If isCancelled = False Then
                    Call SaveADComputerListToDB(strDomainName, dcComputerItems)
                End If
            End If
        End If

        If IsADServers = True Then

            strSQLQuery =
            "Select * from [" & GetSQLTablesName() & HasData & "tblADServers] where [Domain Name]='" & Replace(strDomainName, "'", "''") & "'" &
            " AND [Server Type] = 'Server'"
            If mGlob.HasData(strSQLQuery, IIf(BackEndDatabase = mGlob.backendDatabase.MSAccess, mGlob.CurrentPath("NTFSSAMain.lst", True), GetSQLDBName())) = False Then
                ' Server and workstation enumeration each bind and search independently, so with
                ' both flags on, the PDC lookup and LDAP bind happen twice.
                dcComputerItems = EnumerateServerComputersTreeNode(strDomainName, UserName, Password, LocalBinding)
                If isCancelled = False Then
                    Call SaveADComputerListToDB(strDomainName, dcComputerItems)
                End If
            End If
        End If


        If IsADWorkstations = True Then


            strSQLQuery =
            "Select * from [" & GetSQLTablesName() & HasData & "tblADServers] where [Domain Name]='" & Replace(strDomainName, "'", "''") & "'" &
            " AND [Server Type] = 'Workstation'"
            If mGlob.HasData(strSQLQuery, IIf(BackEndDatabase = mGlob.backendDatabase.MSAccess, mGlob.CurrentPath("NTFSSAMain.lst", True), GetSQLDBName())) = False Then
                dcComputerItems = EnumerateWorkstationComputersTreeNode(strDomainName, UserName, Password, LocalBinding)
                If isCancelled = False Then
                    Call SaveADComputerListToDB(strDomainName, dcComputerItems)
                End If
            End If
        End If
L0:
        Call WriteToLog(Err.Number, Err.Description, "mGlob", "GetADComputersInDomainEx")
        Return Flag
    End Function

End Class
