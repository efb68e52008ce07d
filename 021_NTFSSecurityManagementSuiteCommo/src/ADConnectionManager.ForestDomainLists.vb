' Fills forest and domain combo boxes from a domain cache table kept in the back-end database,
' which is either an Access file or SQL Server. When that cache is empty, or a forced refresh has
' cleared it, the cache is reloaded from Active Directory. Forests are reached through the
' System.DirectoryServices.ActiveDirectory Forest class, using the current forest, a named domain
' controller or a forest name, with credentials used only when both user name and password are
' given. Each domain's NetBIOS name comes from GetNetBiosDomainName. The shared ConnectionTable
' holds one profile row per domain, keyed by Domain Name; ReadExistingDomainConnections loads it
' from XML, and SaveInConnectionTableForEnumDomains adds or replaces rows. In the database
' methods, BackEndDatabase decides the table names and which open/close helper pair runs, so each
' pair must stay matched.
Imports System.Collections.Generic
Imports System.DirectoryServices
Imports System.DirectoryServices.ActiveDirectory
Imports System.Security
Imports System.Security.Principal
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Partial Public Class ADConnectionManager
    ''' <summary>
    ''' Adds each forest found in the cached domain table to cboForest, skipping names the combo
    ''' already holds, so repeated calls add no duplicates. With ABForced set, both cache tables are
    ''' emptied first; the HasData check then fails and LoadADDomainList queries AD again. Any error
    ''' jumps to L1, is logged, and resumes at L0 so the recordset and connection are still closed.
    ''' The result is True in every case because blnRetVal is never changed after it is set.
    ''' </summary>
    Public Shared Function GetDomainsandForestComboAD(ByRef cboForest As ComboBox, ByRef ABOnlyDomains As Boolean, _
                                 ByRef ABWithRoot As Boolean, ByRef AStr_SelPict As String, _
                                 ByRef ABForced As Boolean) As Boolean
        'GetDomainsorForestComboAD
        On Error GoTo L1
        Dim BConnected As Boolean
        Dim BDataFound As Boolean
        ' Late-bound ADO objects. Only the Access branch creates them here with CreateObject; the
        ' SQL Server branch passes them to the Ex helpers as they are.
        Dim objADOConnection, objRS As Object
        Dim blnRetVal As Boolean
        ' Stays empty for Access, so "[" & strTableName & "tblADDomains]" becomes plain
        ' [tblADDomains]. For SQL Server it becomes the configured prefix plus "MainDB", so a
        ' prefix X gives [XMainDBtblADDomains], the same name the forced-refresh branch clears.
        Dim strTableName As Object = String.Empty
        objADOConnection = Nothing
        objRS = Nothing
        BConnected = False
        BDataFound = False
        blnRetVal = True
        If ABForced Then
            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                Zap("tblADDomains", CurrentPath("NTFSSAMain.lst", True), "")
                Zap("tblADServers", CurrentPath("NTFSSAMain.lst", True), "")
            ElseIf BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                ZapSQLTable("[" & GetSQLTablesName() & "MainDBtblADDomains]", GetSQLDBName(), "")
                ZapSQLTable("[" & GetSQLTablesName() & "MainDBtblADServers]", GetSQLDBName(), "")
            End If
        End If
        If (BackEndDatabase = mGlob.backendDatabase.SQLServer) Then
            strTableName = GetSQLTablesName() & "MainDB"
        End If
        ' IIf chooses the Access file path or the SQL database name as the target. Being a
        ' function, IIf evaluates both CurrentPath and GetSQLDBName whichever back end is active.
        If Not (HasData("Select * from [" & strTableName & "tblADDomains]", IIf(BackEndDatabase = mGlob.backendDatabase.MSAccess, CurrentPath("NTFSSAMain.lst", True), GetSQLDBName()))) Then
            Call LoadADDomainList()
        End If
        If (BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
            objADOConnection = CreateObject("ADODB.Connection")
            objRS = CreateObject("ADODB.Recordset")
            ' A False result here skips all reading, and the combo keeps whatever items it already
            ' had.
            BConnected = OpenConnection(objADOConnection, CurrentPath("NTFSSAMain.lst", True))
        ElseIf (BackEndDatabase = mGlob.backendDatabase.SQLServer) Then ' for SQL
            BConnected = OpenDBConnectionEx(objADOConnection, GetSQLDBName())
        End If

        If (BConnected) Then
            If (BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                ' "distinct *" removes only rows that are identical in every column, so a forest
                ' still appears once per domain. The Contains check in the loop collapses those
                ' repeats.
                BDataFound = OpenRecordSet(objRS, "Select distinct * from tblADDomains", objADOConnection, _
                    CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockReadOnly, CursorLocationEnum.adUseClient)
            ElseIf (BackEndDatabase = mGlob.backendDatabase.SQLServer) Then
                BDataFound = OpenRecordsetEx(objADOConnection, objRS, "Select distinct * from [" & strTableName & "tblADDomains]")
            End If
            If (BDataFound) Then
                While Not (objRS.EOF)
                    ' For example, rows for domains A and B in the same forest F add F once: the
                    ' first row adds it and the second row finds it already present.
                    If Not (cboForest.Items.Contains(objRS("Forest Name").Value)) Then
                        cboForest.Items.Add(objRS("Forest Name").Value)
                    End If

                    objRS.MoveNext()

                End While
            End If
        End If
' Reached both after normal completion and through Resume L0 after an error, so these close
' helpers may receive objects that were never opened.
L0:
        If (BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
            CloseRecordset(objRS, True)
        Else
            CloseRecordsetEx(objRS)
        End If
        If (BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
            CloseConnection(objADOConnection)
        Else
            CloseDBConnectionEx(objADOConnection)
        End If
        GetDomainsandForestComboAD = blnRetVal
        Exit Function
L1:
        WriteToLog(Err.Number, Err.Description, "NTFS AUDTIOR-mGlob", "GetDomainsandForestComboAD")
        Resume L0
    End Function


    ''' <summary>
    ''' Follows the same cache-refresh, connect and close steps as GetDomainsandForestComboAD, but
    ''' reads only the rows whose Forest Name equals strForestName. It adds each Domain Name that is
    ''' not already in cbodomain. The combo is not cleared here, so a caller switching forests must
    ''' clear it first, or the earlier forest's domains stay listed. The result is always True.
    ''' </summary>
    Public Shared Function GetDomainsForSelectedForestComboAD(ByVal strForestName As String, ByRef cbodomain As ComboBox, ByRef ABOnlyDomains As Boolean, _
                                  ByRef ABWithRoot As Boolean, ByRef AStr_SelPict As String, _
                                  ByRef ABForced As Boolean) As Boolean
        'GetDomainsorForestComboAD
        On Error GoTo L1
        Dim BConnected As Boolean
        Dim BDataFound As Boolean
        Dim objADOConnection, objRS As Object
        Dim blnRetVal As Boolean
        Dim strTableName As Object = String.Empty

        objADOConnection = Nothing
        objRS = Nothing
        BConnected = False
        BDataFound = False
        blnRetVal = True
        ' Each forced call empties and reloads both cache tables again, even when the forest combo
        ' has just done the same.
        If ABForced Then
            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                Zap("tblADDomains", CurrentPath("NTFSSAMain.lst", True), "")
                Zap("tblADServers", CurrentPath("NTFSSAMain.lst", True), "")
            ElseIf BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                ZapSQLTable("[" & GetSQLTablesName() & "MainDBtblADDomains]", GetSQLDBName(), "")
                ZapSQLTable("[" & GetSQLTablesName() & "MainDBtblADServers]", GetSQLDBName(), "")
            End If
        End If
        If (BackEndDatabase = mGlob.backendDatabase.SQLServer) Then
            strTableName = GetSQLTablesName() & "MainDB"
        End If
        If Not (HasData("Select * from [" & strTableName & "tblADDomains]", IIf(BackEndDatabase = mGlob.backendDatabase.MSAccess, CurrentPath("NTFSSAMain.lst", True), GetSQLDBName()))) Then
            Call LoadADDomainList()
        End If
        If (BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
            objADOConnection = CreateObject("ADODB.Connection")
            objRS = CreateObject("ADODB.Recordset")
            BConnected = OpenConnection(objADOConnection, CurrentPath("NTFSSAMain.lst", True))
        ElseIf (BackEndDatabase = mGlob.backendDatabase.SQLServer) Then ' for SQL
            BConnected = OpenDBConnectionEx(objADOConnection, GetSQLDBName())
        End If

        If (BConnected) Then
            If (BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                ' The forest name is embedded as a literal through Quotes. The SQL Server branch
                ' below builds the same filter against the prefixed table name.
                BDataFound = OpenRecordSet(objRS, "Select distinct * from tblADDomains where [Forest Name]=" & Quotes(strForestName), objADOConnection, _
                    CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockReadOnly, CursorLocationEnum.adUseClient)
            ElseIf (BackEndDatabase = mGlob.backendDatabase.SQLServer) Then ' for SQL
                BDataFound = OpenRecordsetEx(objADOConnection, objRS, "Select distinct * from [" & strTableName & "tblADDomains] where [Forest Name]=" & Quotes(strForestName))
            End If

            If (BDataFound) Then
                While Not (objRS.EOF)
                    If Not (cbodomain.Items.Contains(objRS("Domain Name").Value)) Then
                        cbodomain.Items.Add(objRS("Domain Name").Value)
                    End If
                    objRS.MoveNext()
                End While
                blnRetVal = True
            End If
        End If
L0:
        If (BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
            CloseRecordset(objRS, True)
        Else
            CloseRecordsetEx(objRS)
        End If

        If (BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
            CloseConnection(objADOConnection)
        Else
            CloseDBConnectionEx(objADOConnection)
        End If

        GetDomainsForSelectedForestComboAD = blnRetVal
        Exit Function
L1:
        WriteToLog(Err.Number, Err.Description, "NTFS AUDTIOR-mGlob", "GetDomainsForSelectedForestComboAD")
        Resume L0
    End Function
    ''' <summary>
    ''' Loads a saved connection-profile XML file into a DataSet and makes its "Profile Details"
    ''' table the shared ConnectionTable. A missing file, or a file without tables, returns early
    ''' and leaves ConnectionTable as it was. The file must contain a table of that exact name:
    ''' otherwise the indexer returns Nothing, and the exception from the next member access is only
    ''' logged.
    ''' </summary>
    Public Shared Sub ReadExistingDomainConnections(ByVal strFilePath As String)
        Dim dsProfile As New DataSet("CONNECTIONPROFILE")
        Dim rowcollection As System.Data.DataRow
        Dim tblarray() As System.Data.DataRow
        Try
            If Not IO.File.Exists(strFilePath) Then
                Exit Sub
            End If
            dsProfile.ReadXml(strFilePath)
            If (dsProfile.Tables.Count <= 0) Then
                Exit Sub
            End If
            If dsProfile.Tables.Count > 0 Then
                ConnectionTable = dsProfile.Tables("Profile Details")
                If (ConnectionTable.Columns.Contains("Domain Name")) Then
                    ' The key lets SaveInConnectionTableForEnumDomains use
                    ' Rows.Contains(DomainName). Setting it raises an exception, which is logged,
                    ' if the file holds two rows with the same domain name.
                    ConnectionTable.PrimaryKey = New DataColumn() {ConnectionTable.Columns("Domain Name")}
                End If

                tblarray = ConnectionTable.Select("[Domain Name]<>''")
                For Each rowcollection In tblarray
                Next
            End If
            If (ConnectionTable.Rows.Count > 0) Then
            End If
            Exit Sub
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ReadExistingDomainConnections")
        Finally
            tblarray = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Records one connection profile per domain in ConnectionTable and returns whether a row was
    ''' written. If the table has no columns yet, the seven-column schema is built with Domain Name
    ''' as the primary key. An existing row for the domain is replaced only in edit mode; otherwise
    ''' it is kept and False is returned. When IsSaveAplet is False, the user name, password and
    ''' logon-context flag also go to SaveInTempTable. On an exception the error is logged and the
    ''' default False is returned.
    ''' </summary>
    Public Shared Function SaveInConnectionTableForEnumDomains(ByVal DomainName As String, ByVal ForestName As String, _
                                                 ByVal OptionSelected As Integer, ByVal IsLogonContext As Boolean, _
                                                 ByVal Username As String, ByVal IsSaveAplet As Boolean, _
                                                 ByVal Status As String, ByVal password As String, Optional ByVal IsEditMode As Boolean = False) As Boolean
        Dim Row As System.Data.DataRow
        Dim rowcollection As System.Data.DataRow
        Dim Rows() As System.Data.DataRow
        Dim NewRow1 As System.Data.DataRow
        Dim blnAddInDataTable As Boolean = True
        Try
            ' With no rows there is nothing to collide with, so the row is added without a
            ' duplicate check. Columns loaded from XML are reused as they stand, and the new row
            ' must fit that schema. ConnectionTable must already exist.
            If ConnectionTable.Rows.Count <= 0 Then
                If (ConnectionTable.Columns.Count = 0) Then
                    ConnectionTable.Columns.Add("Domain Name", Type.GetType("System.String"))
                    ' The key is set at once, so adding a second row with the same Domain Name
                    ' throws instead of silently duplicating.
                    ConnectionTable.PrimaryKey = New DataColumn() {ConnectionTable.Columns("Domain Name")}
                    ConnectionTable.Columns.Add("Option Selected", Type.GetType("System.Int32"))
                    ConnectionTable.Columns.Add("Is LogonContext", Type.GetType("System.Boolean"))
                    ConnectionTable.Columns.Add("User Name", Type.GetType("System.String"))
                    ConnectionTable.Columns.Add("Is Credential Saved", Type.GetType("System.Boolean"))
                    ConnectionTable.Columns.Add("Connection Status", Type.GetType("System.String"))
                    ConnectionTable.Columns.Add("Forest Name", Type.GetType("System.String"))
                End If
                Row = ConnectionTable.NewRow
                Row("Domain Name") = DomainName
                Row("Option Selected") = OptionSelected
                Row("Is LogonContext") = IsLogonContext
                Row("User Name") = Username
                Row("Is Credential Saved") = IsSaveAplet
                Row("Connection Status") = Status
                Row("Forest Name") = ForestName
                ConnectionTable.Rows.Add(Row)
                Row = Nothing
                If Not IsSaveAplet Then
                    Call SaveInTempTable(DomainName, Username, password, IsLogonContext, False)
                End If
            Else
                ' The key is set again because Rows.Contains(key) requires a primary key, and a
                ' table read from XML may not have one.
                ConnectionTable.PrimaryKey = New DataColumn() {ConnectionTable.Columns("Domain Name")}
                ' The lookup follows the table's CaseSensitive setting, which defaults to False,
                ' so "CORP" matches an existing "corp" row.
                If (ConnectionTable.Rows.Contains(DomainName)) Then
                    If (IsEditMode) Then
                        Rows = Nothing
                        ' The matching rows are removed before the re-add so the new row does not
                        ' violate the primary key.
                        Rows = ConnectionTable.Select("[Domain Name]=" & Quotes(DomainName))
                        For Each rowcollection In Rows
                            ConnectionTable.Rows.Remove(rowcollection)
                        Next
                    Else
                        ' This is a duplicate outside edit mode: the old row stays untouched,
                        ' nothing goes to SaveInTempTable, and the method returns False.
                        blnAddInDataTable = False
                    End If
                End If
                If (blnAddInDataTable) Then
                    NewRow1 = ConnectionTable.NewRow
                    NewRow1("Domain Name") = DomainName
                    NewRow1("Option Selected") = OptionSelected
                    NewRow1("Is LogonContext") = IsLogonContext
                    NewRow1("User Name") = Username
                    NewRow1("Is Credential Saved") = IsSaveAplet
                    NewRow1("Connection Status") = Status
                    NewRow1("Forest Name") = ForestName
                    ConnectionTable.Rows.Add(NewRow1)
                    NewRow1 = Nothing
                    If Not IsSaveAplet Then
                        Call SaveInTempTable(DomainName, Username, password, IsLogonContext, False)
                    End If
                End If
            End If
            ' AcceptChanges commits the adds and removals, leaving every row Unchanged with no
            ' pending deletions.
            ConnectionTable.AcceptChanges()
            ' For example, a new domain returns True. An existing domain returns False with
            ' IsEditMode False, and True with IsEditMode True, after its row is replaced.
            SaveInConnectionTableForEnumDomains = blnAddInDataTable
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SaveInConnectionTableForEnumDomains")
        End Try
    End Function

    ''' <summary>
    ''' Enumerates the domains of a forest and inserts each resolvable NetBIOS name, with the forest
    ''' name, into the cached tblADDomains table. It also mirrors each domain into ConnectionTable
    ''' as a "Not Connected" profile with the logon-context and saved-credential flags set. The
    ''' forest is found through strDcName as a directory-server context, or is the current forest
    ''' when strDcName is empty. blnCleanUp empties only the domains table, not the servers table.
    ''' Errors are logged, and the recordset and connection are closed in Catch.
    ''' </summary>
    Public Shared Sub GetADDomainListUsingContextFromForest(ByVal blnCleanUp As Boolean, ByVal blnIsCurrentDomain As Boolean, ByVal strDcName As String, _
                       ByVal UserName As String, ByVal Password As String, ByVal IsLogonContext As Boolean)
        Dim objDomain As Domain
        Dim colDomains As DomainCollection
        Dim objcurforest As Forest
        Dim deDomain As New DirectoryEntry
        Dim objADOConnection As Object = Nothing
        Dim objRecordset As Object = Nothing
        Dim bConnected As Boolean = False
        Dim blnFound As Boolean = False
        Try
            If blnCleanUp Then
                If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    Zap("tblADDomains", CurrentPath("NTFSSAMain.lst", True), "")
                Else
                    ZapSQLTable("[" & GetSQLTablesName() & "MainDBtblADDomains]", GetSQLDBName(), "")
                End If
            End If

            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objADOConnection = CreateObject("ADODB.Connection")
                objRecordset = CreateObject("ADODB.Recordset")
                bConnected = OpenConnection(objADOConnection, CurrentPath("NTFSSAMain.lst", True))
            ElseIf BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                bConnected = OpenDBConnectionEx(objADOConnection, GetSQLDBName())
            End If
            If bConnected Then
                If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ' "where 1=2" opens an empty recordset that still carries the table's columns.
                    ' It is used only for AddNew and Update inserts, which is why Access gets an
                    ' optimistic lock rather than read-only.
                    blnFound = OpenRecordSet(objRecordset, "select * from [tblADDomains] where 1=2", objADOConnection, _
                            CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockOptimistic, CursorLocationEnum.adUseClient)
                ElseIf BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    blnFound = OpenRecordsetEx(objADOConnection, objRecordset, "select * from [" & GetSQLTablesName() & "MainDBtblADDomains] where 1=2")

                End If
                If blnFound Then
                    Dim objDomainCtx As DirectoryContext = Nothing
                    Dim strADDomainName As String = String.Empty
                    If Not String.IsNullOrEmpty(strDcName) Then
                        If Not String.IsNullOrEmpty(UserName) AndAlso Not String.IsNullOrEmpty(Password) Then
                            ' Both user name and password must be non-empty; if either is missing,
                            ' the context binds with the calling process's identity.
                            objDomainCtx = New DirectoryContext(DirectoryContextType.DirectoryServer, strDcName, UserName, Password)
                        Else
                            objDomainCtx = New DirectoryContext(DirectoryContextType.DirectoryServer, strDcName)
                        End If
                        objcurforest = Forest.GetForest(objDomainCtx)
                    Else
                        objcurforest = Forest.GetCurrentForest()
                    End If
                    colDomains = objcurforest.Domains()
                    For Each objDomain In colDomains
                        strADDomainName = String.Empty
                        ' Domains whose NetBIOS name comes back empty are skipped, so they appear
                        ' neither in the table nor in ConnectionTable.
                        strADDomainName = ADConnectionManager.GetNetBiosDomainName(objDomain.Name.ToString(), strDcName, UserName, Password, Nothing)
                        If Not String.IsNullOrEmpty(strADDomainName) Then
                            objRecordset.Addnew()
                            objRecordset("Domain Name") = strADDomainName
                            ' Forest Name receives the forest's name (objcurforest.Name), and the
                            ' same value goes to the connection table.
                            objRecordset("Forest Name") = objcurforest.Name
                            objRecordset.Update()
                            ' IsSaveAplet is True, so SaveInTempTable is not called. IsEditMode is
                            ' False, so a profile that already exists for this domain is kept and
                            ' the call returns False.
                            ADConnectionManager.SaveInConnectionTableForEnumDomains(strADDomainName, objcurforest.Name, 0, True, "", True, "Not Connected", "", False)
                        End If
                    Next objDomain
                End If
                If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseRecordset(objRecordset, True)
                Else
                    CloseRecordsetEx(objRecordset)
                End If
            End If
            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseConnection(objADOConnection)
            Else
                CloseDBConnectionEx(objADOConnection)
            End If
            ' Exit Sub still runs Finally, which only drops the references. Closing happens in the
            ' normal path above or in Catch.
            Exit Sub
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetADDomainListUsingContextFromForest")
            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseRecordset(objRecordset, True)
                CloseConnection(objADOConnection)
            Else
                CloseRecordsetEx(objRecordset)
                CloseDBConnectionEx(objADOConnection)
            End If
        Finally
            If objADOConnection IsNot Nothing Then
                objADOConnection = Nothing
            End If
            If objRecordset IsNot Nothing Then
                objRecordset = Nothing
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Uses the same forest lookup as GetADDomainListUsingContextFromForest but writes nothing to
    ''' the database. It returns a dictionary that maps each NetBIOS domain name to the forest name,
    ''' keeping the first entry when two domains resolve to the same name. On failure it shows the
    ''' error text in an information box, owned by ParentWindow when one is given, logs it, and
    ''' returns whatever was gathered before the error, possibly an empty dictionary.
    ''' </summary>
    Public Shared Function GetADDomainListFromForest(ByVal blnIsCurrentDomain As Boolean, ByVal strDcName As String, _
                                                     ByVal UserName As String, ByVal Password As String, Optional ByVal ParentWindow As IWin32Window = Nothing) As Dictionary(Of String, String)
        Dim objDomain As Domain
        Dim colDomains As DomainCollection
        Dim objcurforest As Forest
        Dim deDomain As New DirectoryEntry
        Dim objADOConnection As Object = Nothing
        Dim objRecordset As Object = Nothing
        Dim bConnected As Boolean = False
        Dim blnFound As Boolean = False
        Dim objDomainsDL As New Dictionary(Of String, String)
        Try
            If Not String.IsNullOrEmpty(strDcName) Then
                Dim objDomainCtx As DirectoryContext
                If Not String.IsNullOrEmpty(UserName) AndAlso Not String.IsNullOrEmpty(Password) Then
                    objDomainCtx = New DirectoryContext(DirectoryContextType.DirectoryServer, strDcName, UserName, Password)
                Else
                    objDomainCtx = New DirectoryContext(DirectoryContextType.DirectoryServer, strDcName)
                End If
                objcurforest = Forest.GetForest(objDomainCtx)
            Else
                objcurforest = Forest.GetCurrentForest()
            End If
            colDomains = objcurforest.Domains()
            For Each objDomain In colDomains
                Dim strADDomainName As String = String.Empty
                ' strDcName is passed for each domain's NetBIOS lookup, and no owner window is
                ' given.
                strADDomainName = GetNetBiosDomainName(objDomain.Name.ToString(), strDcName, UserName, Password, Nothing)
                If Not String.IsNullOrEmpty(strADDomainName) Then
                    If Not objDomainsDL.ContainsKey(strADDomainName) Then
                        objDomainsDL.Add(strADDomainName, objcurforest.Name)
                    End If
                End If
            Next objDomain
        Catch ex As Exception
            If ParentWindow IsNot Nothing Then
                MessageBox.Show(ParentWindow, Err.Description, mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                MessageBox.Show(Err.Description, mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetADDomainListFromForest")
        Finally
            If objADOConnection IsNot Nothing Then
                objADOConnection = Nothing
            End If
            If objRecordset IsNot Nothing Then
                objRecordset = Nothing
            End If
        End Try
        Return objDomainsDL
    End Function

    Public Shared Function EnumerateDomainUsingForestName() As Boolean
        Dim blnSuccess As Boolean = False
        Try
            blnSuccess = True
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "EnumerateDomainsUsingForestName")
        End Try
        Return blnSuccess
    End Function
    ''' <summary>
    ''' Get Stored Passwords for domain
    ''' </summary>
    Public Shared Function GetStoredPasswordsForDomain(ByVal strDomainName As String) As List(Of String)
        Dim lstPasswords As New List(Of String)
        Dim lstProfiles As New List(Of String)
        Dim strArrValue() As String
        Dim strCred As String
        Dim strdom As String
        Try
            lstProfiles = ProfileManagment.GetProfiles()
            For Each strCred In lstProfiles
                If strCred.Contains("\") Then
                    strArrValue = strCred.Split("\"c)
                    If Not (strArrValue Is Nothing) And strArrValue.Length > 0 Then
                        strdom = strArrValue(0).ToString()
                        If String.Equals(strdom, strDomainName, StringComparison.InvariantCultureIgnoreCase) Then
                            lstPasswords.Add(strCred)
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetStoredPasswordsForDomain")
        End Try
        Return lstPasswords
    End Function
    ''' <summary>
    ''' Works like GetADDomainListFromForest but binds by forest name with a Forest context rather
    ''' than through a domain controller, and an empty strForestName falls back to the current
    ''' forest. Errors are only logged, with no message box, and any domains collected before the
    ''' failure are still returned.
    ''' </summary>
    Public Shared Function GetADDomainListUsingForestName(ByVal strDCName As String, ByVal blnIsCurrentDomain As Boolean, _
                                                          ByVal strForestName As String, _
                                                   ByVal UserName As String, ByVal Password As String, _
                                                          ByVal IsLogonContext As Boolean, Optional ByVal ParentWindow As IWin32Window = Nothing) As Dictionary(Of String, String)
        Dim objDomain As Domain
        Dim colDomains As DomainCollection
        Dim objcurforest As Forest
        Dim deDomain As New DirectoryEntry
        Dim objADOConnection As Object = Nothing
        Dim objRecordset As Object = Nothing
        Dim bConnected As Boolean = False
        Dim blnFound As Boolean = False
        Dim objDomainsDL As New Dictionary(Of String, String)
        Try
            If Not String.IsNullOrEmpty(strForestName) Then
                Dim objDomainCtx As DirectoryContext
                If Not String.IsNullOrEmpty(UserName) AndAlso Not String.IsNullOrEmpty(Password) Then
                    objDomainCtx = New DirectoryContext(DirectoryContextType.Forest, strForestName, UserName, Password)
                Else
                    objDomainCtx = New DirectoryContext(DirectoryContextType.Forest, strForestName)
                End If
                objcurforest = Forest.GetForest(objDomainCtx)
            Else
                objcurforest = Forest.GetCurrentForest()
            End If
            colDomains = objcurforest.Domains
            For Each objDomain In colDomains
                Dim strNetbiosDomain As String = String.Empty
                Dim objCurrentDomain As Domain = objDomain
                ' Here the forest name, not a domain controller name, is passed as the second
                ' argument, and ParentWindow is forwarded to the lookup.
                strNetbiosDomain = GetNetBiosDomainName(objDomain.Name.ToString(), strForestName, UserName, Password, ParentWindow)
                If Not String.IsNullOrEmpty(strNetbiosDomain) Then
                    If Not objDomainsDL.ContainsKey(strNetbiosDomain) Then
                        objDomainsDL.Add(strNetbiosDomain, objcurforest.Name)
                    End If
                End If
            Next objDomain
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetADDomainListUsingForestName")
        Finally
            If objADOConnection IsNot Nothing Then
                objADOConnection = Nothing
            End If
            If objRecordset IsNot Nothing Then
                objRecordset = Nothing
            End If
        End Try
        Return objDomainsDL
    End Function

End Class
