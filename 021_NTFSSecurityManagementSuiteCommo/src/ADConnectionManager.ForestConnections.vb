' Keeps an in-memory list of forest connection profiles and their credentials, and uses it to bind
' to forest domain controllers and copy each forest's domains into a domain table in either an
' Access file or a SQL Server database. ForestConnectionTable holds one row per DC name with logon
' context, user name, saved-credential flag and connection status, while ForestTempProfileTable
' holds the user name, password and local flag for the same DC names; both are keyed on DC Name
' and their columns are built on the first save. EstablishLDAPForestConnection and ConnectToForest
' resolve credentials into the shared ForestEnumUserName and ForestEnumPassword fields, mark the
' selected grid row and write the status back. GetConnectedForestEntries then walks the rows
' marked Connected and hands each to GetADDomainListForConnectedEntries, which enumerates that
' forest's domains and inserts the NetBIOS names not yet stored.
Imports System.DirectoryServices
Imports System.CodeDom.Compiler
Imports System.Management
Imports System.Runtime.InteropServices
Imports System.Security.Principal
Imports System.Collections.Generic
Imports System.DirectoryServices.ActiveDirectory
Imports System.Drawing
Imports System.Windows.Forms

Partial Public Class ADConnectionManager

    ''' <summary>
    ''' Adds or replaces the profile row for DomainName. It returns False when the user declines to
    ''' overwrite an existing profile, or when an exception is logged, because the return value is
    ''' only assigned after AcceptChanges. With IsEditMode an existing row is replaced without
    ''' asking; otherwise a duplicate raises a Yes/No prompt owned by parent. When IsSaveAplet is
    ''' False, the user name and password are also kept in the temporary profile table so later
    ''' connects can reuse them.
    ''' </summary>
    Public Shared Function SaveInForestConnectionTable(ByVal parent As System.Windows.Forms.IWin32Window, ByVal DomainName As String, ByVal OptionSelected As Integer, ByVal IsLogonContext As Boolean, ByVal Username As String, ByVal IsSaveAplet As Boolean, ByVal Status As String, ByVal password As String, Optional ByVal IsEditMode As Boolean = False) As Boolean

        Dim blnSuccess As Boolean = True
        Dim objDataRow, objDataRow1 As DataRow
        Dim objDataRowEdit() As DataRow
        Dim objDataRowEdit1 As DataRow
        Dim objDataRowAdd() As DataRow
        Dim objDataRowAdd1 As DataRow

        Try
            ' An empty table takes the short path: no duplicate can exist, so the row is added
            ' without any lookup or prompt.
            If ForestConnectionTable.Rows.Count <= 0 Then
                ' The schema is created only once; a table that already has columns but no rows
                ' keeps them and goes straight to adding the row.
                If ForestConnectionTable.Columns.Count = 0 Then
                    ForestConnectionTable.Columns.Add("DC Name", Type.GetType("System.String"))
                    ' The primary key on DC Name lets Rows.Contains and Rows.Find look rows up by
                    ' domain controller name elsewhere in this class, and it makes a second row
                    ' with the same name fail on Add.
                    ForestConnectionTable.PrimaryKey = New DataColumn() {ForestConnectionTable.Columns("DC Name")}

                    ' Column order matters: GetConnectedForestEntries reads these by position,
                    ' with 0 DC Name, 2 Is LogonContext, 3 User Name and 5 Connection Status.
                    ForestConnectionTable.Columns.Add("Option Selected", Type.GetType("System.Int32"))
                    ForestConnectionTable.Columns.Add("Is LogonContext", Type.GetType("System.Boolean"))
                    ForestConnectionTable.Columns.Add("User Name", Type.GetType("System.String"))
                    ForestConnectionTable.Columns.Add("Is Credential Saved", Type.GetType("System.Boolean"))
                    ForestConnectionTable.Columns.Add("Connection Status", Type.GetType("System.String"))
                End If
                objDataRow = ForestConnectionTable.NewRow
                objDataRow("DC Name") = DomainName
                objDataRow("Option Selected") = OptionSelected
                objDataRow("Is LogonContext") = IsLogonContext
                objDataRow("User Name") = Username
                objDataRow("Is Credential Saved") = IsSaveAplet
                objDataRow("Connection Status") = Status
                ForestConnectionTable.Rows.Add(objDataRow)
                objDataRow = Nothing
                ' Credentials are copied to the temporary profile table only when the Is
                ' Credential Saved value is False.
                If IsSaveAplet = False Then
                    SaveInForestTempTable(DomainName, Username, password, IsLogonContext)
                End If
            Else
                ' Rows.Contains needs a primary key, and setting it here guarantees one however
                ' the table was filled.
                ForestConnectionTable.PrimaryKey = New DataColumn() {ForestConnectionTable.Columns("DC Name")}
                If ForestConnectionTable.Rows.Contains(DomainName) Then
                    If IsEditMode Then
                        objDataRowAdd = Nothing
                        ' Brackets are needed because the column name contains a space. Select
                        ' returns an array, so removing rows while looping over it does not change
                        ' the collection being enumerated.
                        objDataRowAdd = ForestConnectionTable.Select("[DC Name]=" & Quotes(DomainName))
                        For Each objDataRowAdd1 In objDataRowAdd
                            ForestConnectionTable.Rows.Remove(objDataRowAdd1)
                        Next
                    Else
                        ' Answering No leaves the existing row in place and makes the method
                        ' return False; Yes removes it so the new values replace it below.
                        If MessageBox.Show(parent, "The profile already exist. Do you want to update it?", GStr_MsgCap, MessageBoxButtons.YesNo, MessageBoxIcon.Information) = DialogResult.No Then
                            blnSuccess = False
                        Else
                            objDataRowEdit = Nothing
                            objDataRowEdit = ForestConnectionTable.Select("[DC Name]=" & Quotes(DomainName))
                            For Each objDataRowEdit1 In objDataRowEdit

                                ForestConnectionTable.Rows.Remove(objDataRowEdit1)
                            Next
                        End If
                    End If
                End If

                ' This is reached for new names, for edit-mode replacement and after a Yes answer.
                ' The removed row is rebuilt from the arguments rather than updated in place, so
                ' every column takes the new values. Example: an existing dc1 row with status Not
                ' Connected, saved again with Status Connected, ends as one dc1 row marked
                ' Connected.
                If blnSuccess Then
                    objDataRow1 = ForestConnectionTable.NewRow
                    objDataRow1("DC Name") = DomainName
                    objDataRow1("Option Selected") = OptionSelected
                    objDataRow1("Is LogonContext") = IsLogonContext
                    objDataRow1("User Name") = Username
                    objDataRow1("Is Credential Saved") = IsSaveAplet
                    objDataRow1("Connection Status") = Status
                    ForestConnectionTable.Rows.Add(objDataRow1)
                    objDataRow1 = Nothing
                    If IsSaveAplet = False Then
                        SaveInForestTempTable(DomainName, Username, password, IsLogonContext)
                    End If
                End If
            End If
            ' AcceptChanges marks the added rows Unchanged, so the table carries no pending edits
            ' between saves.
            ForestConnectionTable.AcceptChanges()
            SaveInForestConnectionTable = blnSuccess
        Catch eSaveInForestConnectionTable As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SaveInForestConnectionTable")
        End Try
    End Function
    ''' <summary>
    ''' Stores the user name, password and local flag for one DC name, replacing any earlier entry
    ''' for that name without prompting. FindCredentialsofForestConnectionManager and
    ''' EstablishLDAPForestConnection read these values back by column position: 1 user name, 2
    ''' password, 3 IsLocal.
    ''' </summary>
    Public Shared Sub SaveInForestTempTable(ByVal DcName As String, ByVal Username As String, ByVal strpassword As String, ByVal IsLocal As Boolean)
        Dim objDataRow, objDataRow1 As DataRow
        Dim objDataRowAdd() As DataRow
        Dim objDataRowAdd1 As DataRow
        Dim blnSuccess As Boolean
        Try
            If ForestTempProfileTable.Rows.Count <= 0 Then
                If ForestTempProfileTable.Columns.Count <= 0 Then
                    ForestTempProfileTable.Columns.Add("DC Name", Type.GetType("System.String"))
                    ForestTempProfileTable.PrimaryKey = New DataColumn() {ForestTempProfileTable.Columns("DC Name")}
                    ForestTempProfileTable.Columns.Add("User Name", Type.GetType("System.String"))
                    ForestTempProfileTable.Columns.Add("Password", Type.GetType("System.String"))
                    ' IsLocal is a String column, so the Boolean argument is stored as its text,
                    ' such as True or False, which EstablishLDAPForestConnection later compares
                    ' case-insensitively to TRUE.
                    ForestTempProfileTable.Columns.Add("IsLocal", Type.GetType("System.String"))
                End If
                objDataRow = ForestTempProfileTable.NewRow
                objDataRow("DC Name") = DcName
                objDataRow("User Name") = Username
                objDataRow("Password") = strpassword
                objDataRow("IsLocal") = IsLocal
                ForestTempProfileTable.Rows.Add(objDataRow)
                objDataRow = Nothing
            Else
                blnSuccess = True

                ForestTempProfileTable.PrimaryKey = New DataColumn() {ForestTempProfileTable.Columns("DC Name")}
                ' An existing entry is always dropped before the new one is added, so the last
                ' caller's credentials win. Because blnSuccess is set True just above, the add
                ' below runs in every non-empty case.
                If ForestTempProfileTable.Rows.Contains(DcName) Then

                    objDataRowAdd = Nothing
                    objDataRowAdd = ForestTempProfileTable.Select("[DC Name]=" & Quotes(DcName))
                    For Each objDataRowAdd1 In objDataRowAdd
                        ForestTempProfileTable.Rows.Remove(objDataRowAdd1)
                    Next
                End If

                If blnSuccess Then
                    objDataRow1 = ForestTempProfileTable.NewRow
                    objDataRow1("DC Name") = DcName
                    objDataRow1("User Name") = Username
                    objDataRow1("Password") = strpassword
                    objDataRow1("IsLocal") = IsLocal
                    ForestTempProfileTable.Rows.Add(objDataRow1)
                    objDataRow1 = Nothing
                End If
            End If
            ForestTempProfileTable.AcceptChanges()
        Catch eSaveInForestConnectionTable As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SaveInForestTempTable")
        End Try
    End Sub
    ''' <summary>
    ''' Sets blnIsLocal from the Is LogonContext column of the row keyed by strDcName. When the name
    ''' is empty, the table is empty or no row matches, blnIsLocal keeps the value the caller passed
    ''' in.
    ''' </summary>
    Public Shared Sub FindLogonContextFromForestConnectionTable(ByVal strDcName As String, ByRef blnIsLocal As Boolean)
        Dim intSearchRowIndex As Integer
        Try
            If String.IsNullOrEmpty(strDcName) = False AndAlso ForestConnectionTable.Rows.Count > 0 Then
                ' Rows.Find returns Nothing for a missing key, and IndexOf(Nothing) gives -1,
                ' which the check below treats as not found.
                intSearchRowIndex = ForestConnectionTable.Rows.IndexOf(ForestConnectionTable.Rows.Find(strDcName))
                If intSearchRowIndex > -1 Then
                    blnIsLocal = CType(ForestConnectionTable.Rows(intSearchRowIndex).Item("Is LogonContext"), Boolean)
                End If
            End If
        Catch eRef As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "FindLogonContextFromForestConnectionTable")
        End Try
    End Sub
    ''' <summary>
    ''' Resolves a password for a DC connection. A stored profile for strUserName is preferred;
    ''' otherwise the method falls back to the temporary profile table keyed by strDcName. If
    ''' neither source has an entry, strPassword is left unchanged, which is why callers clear it
    ''' first.
    ''' </summary>
    Public Shared Sub FindCredentialsofForestConnectionManager(ByVal strDcName As String, ByVal strUserName As String, ByRef strPassword As String)
        Dim dr As DataRow
        Try
            If ProfileManagment.IsProfileExists(strUserName) = True Then
                strPassword = ProfileManagment.GetPasswordForProfile(strUserName)
            Else
                If ForestTempProfileTable.Rows.Count > 0 AndAlso ForestTempProfileTable.Rows.Contains(strDcName) Then
                    dr = ForestTempProfileTable.Rows.Find(strDcName)
                    If dr IsNot Nothing Then
                        ' Column 2 is Password in the layout built by SaveInForestTempTable.
                        strPassword = dr(2).ToString()
                    End If
                End If
            End If
        Catch eFind As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "FindCredentialsofForestConnectionManager")
        End Try
    End Sub
    ''' <summary>
    ''' Copies the domains of the current machine's forest into the tblADDomains table of whichever
    ''' backend is configured, skipping names already present. Unlike
    ''' GetADDomainListForConnectedEntries, it takes no DC name or credentials, so the forest is
    ''' reached under the current user's context, and it never empties the table first.
    ''' </summary>
    Public Sub LoadADDomainListFromConnectedEntries()
        Dim objConn As New DirectoryEntry()
        Dim objCon As Object = Nothing
        Dim objRs As Object = Nothing
        Dim blnOpen As Boolean = False
        Dim blnSuccess As Boolean = False
        Dim strSQL As String = String.Empty
        Try

            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objCon = CreateObject("ADODB.Connection")
                objRs = CreateObject("ADODB.Recordset")
                ' The Access path creates late-bound ADODB connection and recordset objects before
                ' opening the file; the SQL Server path creates neither here.
                blnOpen = OpenConnection(objCon, CurrentPath("NTFSSAMain.lst", True))
            ElseIf BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                blnOpen = OpenDBConnectionEx(objCon, GetSQLDBName())
            End If

            If blnOpen Then
                If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ' The where 1=2 condition matches no rows, so the recordset opens empty but
                    ' with the table's columns, ready for AddNew.
                    blnSuccess = OpenRecordSet(objRs, "select * from [tblADDomains] where 1=2", objCon, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockOptimistic, CursorLocationEnum.adUseClient)
                ElseIf BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    blnSuccess = OpenRecordsetEx(objCon, objRs, "select * from [" & GetSQLTablesName() & "MainDBtblADDomains] where 1=2")
                End If

                If blnSuccess Then

                    Dim currentForest As Forest = Forest.GetCurrentForest()
                    Dim domains As DomainCollection = currentForest.Domains
                    For Each d As Domain In domains
                        Dim strNetBIOSDomainName As String = String.Empty
                        ' Each DNS domain name from the forest is turned into its NetBIOS name,
                        ' which is the value stored and checked for duplicates.
                        strNetBIOSDomainName = GetNetBiosDomainName(d.Name.ToString(), String.Empty, String.Empty, String.Empty, Nothing)
                        If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                            strSQL = "Select * from [tblADDomains] where [Domain Name]=" & Quotes(strNetBIOSDomainName)
                        Else
                            strSQL = "Select * from [" & GetSQLTablesName() & "MainDBtblADDomains] where [Domain Name]=" & Quotes(strNetBIOSDomainName)
                        End If

                        ' A row is added only when no row with that Domain Name exists and the
                        ' NetBIOS lookup returned a name. HasData gets the Access file path or the
                        ' SQL database name to match the backend. Because And does not
                        ' short-circuit, HasData is queried even when the name is empty.
                        If Not HasData(strSQL, IIf(BackEndDatabase = mGlob.backendDatabase.MSAccess, CurrentPath("NTFSSAMain.lst", True), GetSQLDBName())) And String.IsNullOrEmpty(strNetBIOSDomainName) = False Then
                            objRs.Addnew()
                            objRs("Domain Name") = strNetBIOSDomainName
                            objRs("Forest Name") = d.Name.ToString()
                            objRs.Update()
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadADDomainListFromConnectedEntries")
        Finally
            Try
                ' The recordset is closed only when the connection opened. The connection close
                ' runs either way, and its errors are logged separately so the references below
                ' are still released.
                If blnOpen Then
                    If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(objRs, True)
                    Else
                        CloseRecordsetEx(objRs)
                    End If
                End If
                If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(objCon)
                Else
                    CloseDBConnectionEx(objCon)
                End If
            Catch exClose As Exception
                WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadADDomainListFromConnectedEntries")
            End Try
            If objCon IsNot Nothing Then
                objCon = Nothing
            End If
            If objRs IsNot Nothing Then
                objRs = Nothing
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Loads the domain table from every forest profile whose status is Connected, using the
    ''' credentials found for each DC. Rows are read by position (0 DC Name, 2 Is LogonContext, 3
    ''' User Name, 5 Connection Status), so this depends on the column order set in
    ''' SaveInForestConnectionTable. The shared ForestEnumUserName and ForestEnumPassword fields are
    ''' overwritten for each row and keep the last row's values afterwards.
    ''' </summary>
    Public Shared Sub GetConnectedForestEntries()
        Dim strConnectionStatus As String = String.Empty
        Dim blnIsLocal As Boolean = False
        Dim strDCName As String = String.Empty
        Dim dr As DataRow
        Try

            If ForestConnectionTable.Rows.Count > 0 Then
                For Each dr In ForestConnectionTable.Rows
                    If dr IsNot Nothing Then
                        ForestEnumUserName = dr(3).ToString()
                        strConnectionStatus = dr(5).ToString()
                        ' Is LogonContext is a Boolean column; its text form, True or False, is
                        ' converted back to a Boolean here.
                        blnIsLocal = CType(dr(2).ToString(), Boolean)
                        strDCName = dr(0).ToString()
                        ' The password is cleared for each row because
                        ' FindCredentialsofForestConnectionManager leaves it unchanged when it
                        ' finds nothing, which would otherwise pass on the previous DC's password.
                        ForestEnumPassword = String.Empty
                        ' This comparison is case-sensitive, unlike the one in
                        ' IsDomainControlerConnected, so only the exact text Connected qualifies.
                        If String.Equals(strConnectionStatus, "Connected") Then
                            FindCredentialsofForestConnectionManager(strDCName, ForestEnumUserName, ForestEnumPassword)
                            ' Rows without both a user name and a password are skipped, including
                            ' logon-context rows whose password was never stored. Cleanup is
                            ' passed as False, so each forest's domains are added to those already
                            ' loaded.
                            If Not String.IsNullOrEmpty(ForestEnumUserName) AndAlso Not String.IsNullOrEmpty(ForestEnumPassword) Then
                                'Retrieve Forest DomainList
                                GetADDomainListForConnectedEntries(False, blnIsLocal, strDCName, ForestEnumUserName, ForestEnumPassword)
                            End If
                        End If
                    End If
                Next
            End If
        Catch eGet As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetConnectedForestEntries")
        End Try
    End Sub
    ''' <summary>
    ''' Inserts the domains of one forest into the domain table, first emptying the table when
    ''' blnCleanUp is True. An empty strDcName means the current forest; otherwise the forest is
    ''' reached through that domain controller. The same DC name and credentials are passed to
    ''' GetNetBiosDomainName for each domain.
    ''' </summary>
    Public Shared Sub GetADDomainListForConnectedEntries(ByVal blnCleanUp As Boolean, ByVal blnIsLocalConnection As Boolean, ByVal strDcName As String, ByVal UserName As String, ByVal Password As String)
        Dim objConn As New DirectoryEntry()
        Dim objCon As Object = Nothing
        Dim objRs As Object = Nothing
        Dim blnOpen As Boolean = False
        Dim blnSuccess As Boolean = False
        Dim strSQL As String = String.Empty
        Dim objForest As ActiveDirectory.Forest
        Dim strTableName As String = String.Empty
        Dim strWhereClause As String = String.Empty
        Dim strNetBIOSDomainName As String = String.Empty
        Try
            If blnCleanUp = True Then
                If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ' Emptying happens before the connection is opened, so the table is cleared
                    ' even if opening then fails.
                    Zap("tblADDomains", CurrentPath("NTFSSAMain.lst", True), "")
                Else
                    ZapSQLTable("[" & GetSQLTablesName() + "MainDBtblADDomains]", GetSQLDBName(), "")
                End If
            End If

            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objCon = CreateObject("ADODB.Connection")
                objRs = CreateObject("ADODB.Recordset")
                blnOpen = OpenConnection(objCon, CurrentPath("NTFSSAMain.lst", True))
            ElseIf BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                blnOpen = OpenDBConnectionEx(objCon, GetSQLDBName())
            End If

            If blnOpen Then
                If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    blnSuccess = OpenRecordSet(objRs, "Select * from [tblADDomains] where 1=2", objCon, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockOptimistic, CursorLocationEnum.adUseClient)
                ElseIf BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    blnSuccess = OpenRecordsetEx(objCon, objRs, "Select * from [" & GetSQLTablesName() & "MainDBtblADDomains] where 1=2")
                End If

                If blnSuccess Then
                    If Not String.IsNullOrEmpty(strDcName) Then
                        Dim objDirectoryContext As ActiveDirectory.DirectoryContext
                        ' Explicit credentials are used only for a non-local connection that has
                        ' both a user name and a password. Example: local flag False with user
                        ' admin and a password gives a context with those credentials; a local
                        ' flag of True, or either value empty, falls back to the calling user's
                        ' identity for the same server.
                        If blnIsLocalConnection = False AndAlso Not String.IsNullOrEmpty(UserName) AndAlso Not String.IsNullOrEmpty(Password) Then
                            objDirectoryContext = New ActiveDirectory.DirectoryContext(ActiveDirectory.DirectoryContextType.DirectoryServer, strDcName, UserName, Password)
                        Else
                            objDirectoryContext = New ActiveDirectory.DirectoryContext(ActiveDirectory.DirectoryContextType.DirectoryServer, strDcName)
                        End If
                        ' Forest.GetForest throws when the server cannot be reached or the
                        ' credentials are rejected; the exception is logged and nothing is
                        ' inserted.
                        objForest = ActiveDirectory.Forest.GetForest(objDirectoryContext)
                    Else
                        objForest = ActiveDirectory.Forest.GetCurrentForest()
                    End If

                    ' Get all the domains of the above forest
                    Dim dmc As DomainCollection = objForest.Domains
                    For Each d As Domain In dmc
                        strNetBIOSDomainName = String.Empty
                        strTableName = String.Empty
                        strWhereClause = String.Empty
                        strNetBIOSDomainName = GetNetBiosDomainName(d.Name.ToString(), strDcName, UserName, Password, Nothing)

                        If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                            strTableName = "[tblADDomains]"
                            ' The duplicate check uses the upper-cased NetBIOS name, while the
                            ' inserted row keeps the name as returned.
                            strWhereClause = "[Domain Name]=" & Quotes(strNetBIOSDomainName.ToUpper())
                            strSQL = "Select distinct [Domain Name] from [tblADDomains] where [Domain Name]=" & Quotes(strNetBIOSDomainName.ToUpper())
                        Else
                            strTableName = "[" & GetSQLTablesName() & "MainDBtblADDomains]"
                            strSQL = "Select distinct [Domain Name] from [" & GetSQLTablesName() & "MainDBtblADDomains] where [Domain Name]=" & Quotes(strNetBIOSDomainName.ToUpper())
                            strWhereClause = "[Domain Name]=" & Quotes(strNetBIOSDomainName.ToUpper())
                        End If

                        ' Uses the same insertion rule as LoadADDomainListFromConnectedEntries:
                        ' names already present and empty names are skipped.
                        If Not HasData(strSQL, IIf(BackEndDatabase = mGlob.backendDatabase.MSAccess, CurrentPath("NTFSSAMain.lst", True), GetSQLDBName())) And String.IsNullOrEmpty(strNetBIOSDomainName) = False Then
                            objRs.Addnew()
                            objRs("Domain Name") = strNetBIOSDomainName
                            objRs("Forest Name") = d.Name.ToString()
                            objRs.Update()
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetADDomainListForConnectedEntries")
        Finally
            Try
                If blnOpen Then
                    If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(objRs, True)
                    Else
                        CloseRecordsetEx(objRs)
                    End If
                End If
                If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(objCon)
                Else
                    CloseDBConnectionEx(objCon)
                End If
            Catch exClose As Exception
                WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetADDomainListForConnectedEntries")
            End Try
            If objCon IsNot Nothing Then
                objCon = Nothing
            End If
            If objRs IsNot Nothing Then
                objRs = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Returns True and sets strUserName when the row for strDCName has a Connection Status of
    ''' Connected in any letter case. For a missing name, an empty table, another status or a logged
    ''' exception, it returns False and leaves strUserName unchanged.
    ''' </summary>
    Public Shared Function IsDomainControlerConnected(ByVal strDCName As String, ByRef strUserName As String) As Boolean
        Dim blnDCConnected As Boolean = False
        Dim intSearchRowIndex As Integer
        Try

            If String.IsNullOrEmpty(strDCName) = False AndAlso ForestConnectionTable.Rows.Count > 0 Then
                intSearchRowIndex = ForestConnectionTable.Rows.IndexOf(ForestConnectionTable.Rows.Find(strDCName))
                If intSearchRowIndex > -1 Then
                    If String.Equals(CType(ForestConnectionTable.Rows(intSearchRowIndex).Item("Connection Status"), String), "Connected", StringComparison.InvariantCultureIgnoreCase) Then
                        blnDCConnected = True
                        strUserName = CType(ForestConnectionTable.Rows(intSearchRowIndex).Item("User Name"), String)
                    End If
                End If
            End If
            IsDomainControlerConnected = blnDCConnected
        Catch eIsDomainEx As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "IsDomainControlerConnected")
        End Try
    End Function

    ''' <summary>
    ''' Shows the frmForestManager dialog modally and then, whatever the dialog result, refreshes
    ''' the domain table from the connected forest entries. Returns True once both steps finish; an
    ''' exception is logged under the EnumerateDomainsInForest name and gives False.
    ''' </summary>
    Public Shared Function EnumerateDomainsInForest_temp() As Boolean
        Dim objfrmForestManager As frmForestManager
        Dim blnSuccess As Boolean = False
        Try
            objfrmForestManager = New frmForestManager()
            objfrmForestManager.ShowDialog()

            GetConnectedForestEntries()
            objfrmForestManager.Dispose()
            objfrmForestManager = Nothing
            blnSuccess = True
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "EnumerateDomainsInForest")
        End Try
        EnumerateDomainsInForest_temp = blnSuccess
    End Function

    ''' <summary>
    ''' Returns True only when the frmAddDomainsFromForest dialog closes with OK; any other result
    ''' or a logged exception gives False.
    ''' </summary>
    Public Shared Function EnumerateDomainsInForest() As Boolean
        Dim objfrmAddDomainsFromForest As frmAddDomainsFromForest
        Dim blnSuccess As Boolean = False
        Try
            objfrmAddDomainsFromForest = New frmAddDomainsFromForest()

            If objfrmAddDomainsFromForest.ShowDialog() = DialogResult.OK Then
                blnSuccess = True
            End If
            objfrmAddDomainsFromForest = Nothing

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "EnumerateDomainsInForest")
        End Try
        EnumerateDomainsInForest = blnSuccess
    End Function

    ''' <summary>
    ''' Binds to strDCName with the credentials already placed in ForestEnumUserName and
    ''' ForestEnumPassword, so callers must set those fields first. On success, the selected grid
    ''' row's status cell turns green, the credentials are written to the temporary profile table
    ''' and the connection table status is set to Connected. On failure, only the grid cell changes.
    ''' The grid needs a selected row, otherwise the exception is logged.
    ''' </summary>
    Public Shared Sub ConnectToForest(ByVal strDCName As String, ByVal IsLocal As Boolean, ByVal parent As System.Windows.Forms.IWin32Window, ByVal dgConnectEntries As DataGridView)
        Try
            If MakeForestBinding(strDCName, ForestEnumUserName, ForestEnumPassword, IsLocal, parent) Then
                dgConnectEntries.SelectedRows(0).Cells("forestConnectionStatus").Value = "Connected"
                dgConnectEntries.SelectedRows(0).Cells("forestConnectionStatus").Style.ForeColor = Color.Green
                SaveInForestTempTable(strDCName, ForestEnumUserName, ForestEnumPassword, IsLocal)
                UpdateForestConnectionTable(strDCName, "Connected")
            Else
                dgConnectEntries.SelectedRows(0).Cells("forestConnectionStatus").Value = "Not Connected"
                dgConnectEntries.SelectedRows(0).Cells("forestConnectionStatus").Style.ForeColor = Color.Red
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ConnectToForest")
        End Try
    End Sub

    ''' <summary>
    ''' Connects the profile selected in the grid and reports progress through processupdater. When
    ''' a stored profile exists for the user name, its password is used and the return value is True
    ''' on a successful bind. Otherwise credentials come from the connection and temporary profile
    ''' tables or a password prompt, and the outcome shows only in the grid, so the method returns
    ''' False on that path.
    ''' </summary>
    Public Shared Function EstablishLDAPForestConnection(ByVal dgConnectEntries As DataGridView) As Boolean
        Dim blnSucess As Boolean = False
        Dim strDCName, strUserName, strPassword As String
        Dim blnIsLocal As Boolean = False
        Try
            processupdater.OnProcessStatusUpdate("Connecting...")
            processupdater.OnProcessStatusUpdate("Initializing connection....")
            ' The shared credential fields are cleared first so values from a previous connection
            ' are never reused.
            ForestEnumUserName = String.Empty
            ForestEnumPassword = String.Empty
            If dgConnectEntries.Rows.Count > 0 AndAlso dgConnectEntries.SelectedRows.Count > 0 Then
                strDCName = dgConnectEntries.SelectedRows(0).Cells("forestDCName").Value.ToString()
                strUserName = dgConnectEntries.SelectedRows(0).Cells("forestUserName").Value.ToString()
                strPassword = String.Empty
                If ProfileManagment.IsProfileExists(strUserName) Then
                    strPassword = ProfileManagment.GetPasswordForProfile(strUserName)
                    ' Profile-based bindings are always made as non-local, using the profile's
                    ' password.
                    If MakeForestBinding(strDCName, strUserName, strPassword, False, processupdater.UpdaterUI) Then
                        processupdater.OnProcessStatusUpdate("Binding to domain controller:" & Space(1) & strDCName)
                        dgConnectEntries.SelectedRows(0).Cells("forestConnectionStatus").Value = "Connected"
                        dgConnectEntries.SelectedRows(0).Cells("forestConnectionStatus").Style.BackColor = Color.Green
                        ForestEnumUserName = strUserName
                        ForestEnumPassword = strPassword
                        processupdater.OnProcessStatusUpdate("Updating connection information....")
                        UpdateForestConnectionTable(strDCName, "Connected")
                        blnSucess = True
                    Else
                        dgConnectEntries.SelectedRows(0).Cells("forestConnectionStatus").Value = "Not Connected"
                        dgConnectEntries.SelectedRows(0).Cells("forestConnectionStatus").Style.ForeColor = Color.Red
                    End If
                Else
                    ' The logon-context flag from the connection table is the default. A
                    ' temp-table entry for the DC can then replace the user name and password and
                    ' can switch the flag to local, but never back to non-local.
                    FindLogonContextFromForestConnectionTable(strDCName, blnIsLocal)
                    ForestEnumUserName = strUserName
                    If ForestTempProfileTable IsNot Nothing Then
                        If ForestTempProfileTable.Rows.Count > 0 Then
                            Dim dr As DataRow = ForestTempProfileTable.Rows.Find(strDCName)
                            If dr IsNot Nothing Then
                                ForestEnumUserName = dr(1).ToString()
                                ForestEnumPassword = dr(2).ToString()
                                ' Example: a temp entry of admin, pw and False keeps blnIsLocal as
                                ' read from the connection table, and because pw is present no
                                ' prompt is shown.
                                If String.Equals(dr(3).ToString(), "TRUE", StringComparison.InvariantCultureIgnoreCase) Then
                                    blnIsLocal = True
                                End If
                            End If
                        End If
                    Else
                        FindLogonContextFromForestConnectionTable(strDCName, blnIsLocal)
                    End If

                    ' A password prompt appears only for non-local connections that still lack a
                    ' password. Cancelling leaves the password empty, so the check below skips the
                    ' connection attempt.
                    If blnIsLocal = False AndAlso String.IsNullOrEmpty(ForestEnumPassword) Then
                        Dim objfrmPasswordConnect = New frmPasswordConnect(strDCName, strUserName)
                        objfrmPasswordConnect.IsForestEnum = True
                        If objfrmPasswordConnect.ShowDialog(processupdater.UpdaterUI) = DialogResult.OK Then
                            ForestEnumUserName = strUserName
                            ForestEnumPassword = objfrmPasswordConnect.txtPassword.Text
                        End If
                        objfrmPasswordConnect.Dispose()
                    End If
                    If blnIsLocal = False Then
                        If Not String.IsNullOrEmpty(ForestEnumUserName) AndAlso Not String.IsNullOrEmpty(ForestEnumPassword) Then
                            ConnectToForest(strDCName, blnIsLocal, processupdater.UpdaterUI, dgConnectEntries)
                        End If
                    Else
                        ' Local connections bind with whatever the shared fields hold, even when
                        ' they are empty.
                        ConnectToForest(strDCName, blnIsLocal, processupdater.UpdaterUI, dgConnectEntries)
                    End If
                End If
            End If
        Catch eEstablishLDAPForestConnection As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "EstablishLDAPForestConnection")
        End Try
        EstablishLDAPForestConnection = blnSucess
    End Function

End Class
