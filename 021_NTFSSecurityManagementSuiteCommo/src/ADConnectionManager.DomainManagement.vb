' Manages the domain connection entries kept in the shared ConnectionTable and TempProfileTable,
' and the domain and computer lists cached in the tblADDomains and tblADServers tables. Some
' methods move data between these tables and a DataGridView or ComboBox: they edit an entry
' through a dialog, select a row, mask a stored password, bind to a server and record the new
' status. Others check a domain against the back end, or enumerate computers and save them when
' nothing is cached yet. BackEndDatabase decides whether queries go to an Access file or to SQL
' Server, where table names get a prefix. Errors are logged through WriteToLog and not rethrown,
' so callers get the default result.
Imports System.DirectoryServices
Imports DocumentFormat.OpenXml.Wordprocessing
Imports Pelvera.Common.Logging
Imports Pelvera.Common.SecurityAccounts
Imports System.Security
Imports Pelvera.Win32.ActiveDirectory

Partial Public Class ADConnectionManager

#Region "Domain Management"

    ''' <summary>
    ''' Finds the first ConnectionTable row for the domain and copies its columns into a
    ''' ConnectionSelInfo (0 domain name, 1 mode flag, 2 connect flag, 3 user name, 4 store flag).
    ''' It then shows frmEnumeration modally with that info and reloads the grid afterwards. Nothing
    ''' happens when ConnectionTable is empty. When no row matches, no dialog is shown but the grid
    ''' is still reloaded.
    ''' </summary>
    Public Shared Sub EditExistingConnection(ByVal strDomainName As String, ByVal dgConnectEntries As Windows.Forms.DataGridView)
        Dim dr As DataRow
        Dim drColl() As DataRow
        Dim objConnectionInfo As New ConnectionSelInfo
        Dim objfrmEnumeration As frmEnumeration = New frmEnumeration
        Try
            If ConnectionTable.Rows.Count > 0 Then
                processupdater.OnProcessStatusUpdate("Collecting existing connection information...")
                drColl = ConnectionTable.Select("[Domain Name]=" & Quotes(strDomainName))
                For Each dr In drColl
                    processupdater.OnProcessStatusUpdate("Loading connection information...")
                    objConnectionInfo.OperationMode = 1
                    ' Column 1 decides which of SelectDomain or EnterDomainName is set; the domain
                    ' name from column 0 is copied in both branches.
                    If String.Equals(dr(1).ToString(), "1", StringComparison.InvariantCultureIgnoreCase) Then
                        objConnectionInfo.SelectDomain = True
                        Dim intSel As Integer = -1
                        objConnectionInfo.DomainName = dr(0).ToString()
                    Else
                        objConnectionInfo.EnterDomainName = True
                        objConnectionInfo.DomainName = dr(0).ToString()
                    End If
                    ' Flags are stored as text and compared case-insensitively with "True", so any
                    ' other value, including an empty one, becomes False.
                    If String.Equals(dr(2).ToString(), "True", StringComparison.InvariantCultureIgnoreCase) Then
                        objConnectionInfo.Connect = True
                    Else
                        objConnectionInfo.Connect = False
                    End If

                    If String.Equals(CStr(dr(4)), "True", StringComparison.InvariantCultureIgnoreCase) Then
                        objConnectionInfo.StoreApplet = True
                    Else
                        objConnectionInfo.StoreApplet = False
                    End If

                    objConnectionInfo.UserName = dr(3).ToString()
                    ' ConnectInfo must be assigned before ShowDialog so the dialog opens with the
                    ' stored values.
                    objfrmEnumeration.ConnectInfo = objConnectionInfo
                    'shows the text in the title of the dialog box
                    objfrmEnumeration.Text = "Edit domain"
                    objfrmEnumeration.ShowDialog()
                    objfrmEnumeration.Dispose()
                    objfrmEnumeration = Nothing
                    ' Only the first matching row is edited, even if the filter returns several.
                    Exit For
                Next
                ' Reloading after the dialog closes makes any change made in it visible in the
                ' grid.
                LoadExistingConnection(dgConnectEntries)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "EditExistingConnection")
        Finally
            ' Disposes the form when the loop did not already do so, for example when no row
            ' matched or an exception was raised.
            If objfrmEnumeration IsNot Nothing Then
                objfrmEnumeration.Dispose()
            End If
            objfrmEnumeration = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Scans every cell of each row for a value equal to DomainToProcess and selects the row where
    ''' it was found. count starts at 0, so an empty domain or a domain not found selects the first
    ''' row. Example: the name sits in a cell of row 2, so count becomes 2 and Rows(2) is selected.
    ''' An empty grid selects nothing.
    ''' </summary>
    Public Shared Sub SelectDomainInGrid(ByVal dgConnectEntries As Windows.Forms.DataGridView, ByVal DomainToProcess As String)
        Dim count As Long = 0
        Dim blnDomainFound As Boolean = False
        Try
            If dgConnectEntries.Rows.Count > 0 Then
                If Not String.IsNullOrEmpty(DomainToProcess) Then
                    For Inx As Integer = 0 To dgConnectEntries.Rows.Count - 1
                        For Each dgc As Windows.Forms.DataGridViewCell In dgConnectEntries.Rows(Inx).Cells
                            If dgc.Value = DomainToProcess Then
                                count = Inx
                                blnDomainFound = True
                                Exit For
                            End If
                            If blnDomainFound Then
                                Exit For
                            End If
                        Next
                    Next
                End If
                dgConnectEntries.Rows(CInt(count)).Selected = True
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SelectDomainInGrid")
        End Try
    End Sub


    ''' <summary>
    ''' Returns through Password one asterisk per character of the stored password, never the
    ''' password itself. Example: a stored "abc12" gives "*****". A saved profile is read first
    ''' through ProfileManagment. Otherwise column 2 of the TempProfileTable row keyed by the domain
    ''' name is used. An empty profile name or no match gives an empty string.
    ''' </summary>
    Public Shared Sub SetPassWordChar(ByVal strProfileName As String, ByRef Password As String, ByVal StrDomainName As String)
        Dim strPasswordChar As String
        Dim strTempProfileName As String = String.Empty
        strPasswordChar = String.Empty
        Dim StrPassword As String = String.Empty
        Try
            strTempProfileName = strProfileName
            If Not String.IsNullOrEmpty(strTempProfileName) Then
                If ProfileManagment.IsProfileExists(strTempProfileName) Then
                    StrPassword = ProfileManagment.GetPasswordForProfile(strTempProfileName)
                    For Each chrPassword As Char In StrPassword
                        strPasswordChar &= "*"
                    Next
                Else
                    ' Rows.Contains and Rows.Find look up by the table's primary key, which
                    ' RemoveEntryFromTempTable sets to the Domain Name column.
                    If TempProfileTable.Rows.Count > 0 AndAlso TempProfileTable.Rows.Contains(StrDomainName) Then
                        Dim dr As DataRow = TempProfileTable.Rows.Find(StrDomainName)
                        If dr IsNot Nothing Then
                            StrPassword = dr(2).ToString
                            For Each chrPassword As Char In StrPassword
                                strPasswordChar &= "*"
                            Next
                        End If
                    End If
                End If
            End If
            ' Assigned only when no exception occurred; after an error the caller's Password keeps
            ' its old value.
            Password = strPasswordChar
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SetPassWordChar")
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the domain's ConnectionTable row has a Connection Status of
    ''' "Connected", ignoring case. In that case it also writes the row's User Name into
    ''' strUserName. In every other case strUserName is left unchanged.
    ''' </summary>
    Public Shared Function IsDomainConnected(ByVal strDomainName As String, ByRef strUserName As String) As Boolean
        Dim blnIsConnected As Boolean = False
        Dim intConnectedItem As Integer
        Try
            If Not String.IsNullOrEmpty(strDomainName) AndAlso ConnectionTable.Rows.Count > 0 Then
                ' Find yields Nothing for an absent key and IndexOf then gives -1, which the
                ' following check treats as not connected.
                intConnectedItem = ConnectionTable.Rows.IndexOf(ConnectionTable.Rows.Find(strDomainName))
                If intConnectedItem > -1 AndAlso String.Equals(CStr(ConnectionTable.Rows(intConnectedItem).Item("Connection Status")), "Connected", StringComparison.InvariantCultureIgnoreCase) Then
                    blnIsConnected = True
                    strUserName = CStr(ConnectionTable.Rows(intConnectedItem).Item("User Name"))
                End If
            End If
            Return blnIsConnected
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "IsDomainConnected")
        End Try
        ' Reached only after an exception has been logged.
        Return False
    End Function

    ''' <summary>
    ''' Binds with the credentials held in ServerEnumUserName and ServerEnumPassword, then sets the
    ''' text and colour of the ConnectionStatus cell in the selected grid row. At least one row must
    ''' be selected, otherwise SelectedRows(0) throws and the error is only logged.
    ''' </summary>
    Public Shared Sub ConnectToServer(ByVal strDomainName As String, ByVal IsLocal As Boolean, ByVal parent As System.Windows.Forms.IWin32Window, ByVal dgConnectEntries As Windows.Forms.DataGridView)
        Try
            Dim strNewUserName As String = ServerEnumUserName  '' User Name
            Dim strNewPassword As String = ServerEnumPassword  '' Password

            If MakeBinding(strDomainName, strNewUserName, strNewPassword, IsLocal, parent, Nothing, False) Then
                dgConnectEntries.SelectedRows(0).Cells("ConnectionStatus").Value = "Connected"
                dgConnectEntries.SelectedRows(0).Cells("ConnectionStatus").Style.ForeColor = System.Drawing.Color.Green
                ' On success the credentials are saved to the temp table and ConnectionTable is
                ' marked Connected. IsDomainConnected and SetPassWordChar read these values back.
                SaveInTempTable(strDomainName, ServerEnumUserName, ServerEnumPassword, IsLocal, False)
                UpdateConnectionTable(strDomainName, "Connected")
            Else
                dgConnectEntries.SelectedRows(0).Cells("ConnectionStatus").Value = "Not Connected"
                dgConnectEntries.SelectedRows(0).Cells("ConnectionStatus").Style.ForeColor = System.Drawing.Color.Red
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ConnectToServer")
        End Try
    End Sub

    ''' <summary>
    ''' Removes every TempProfileTable row whose Domain Name matches. Nothing happens when the table
    ''' is Nothing or has no rows.
    ''' </summary>
    Public Shared Sub RemoveEntryFromTempTable(ByVal DomainName As String)
        Dim RemoveTemp As Boolean
        Dim drColl() As DataRow
        Dim dr As DataRow
        Try
            RemoveTemp = True
            If Not TempProfileTable Is Nothing AndAlso TempProfileTable.Rows.Count > 0 Then
                ' The key is set on each call so that Rows.Contains can search by domain name.
                ' Setting it throws if the column holds duplicate names, and that error is logged.
                TempProfileTable.PrimaryKey = New DataColumn() {TempProfileTable.Columns("Domain Name")}
                If TempProfileTable.Rows.Contains(DomainName) Then
                    drColl = Nothing
                    drColl = TempProfileTable.Select("[Domain Name]=" & Quotes(DomainName))
                    For Each dr In drColl
                        TempProfileTable.Rows.Remove(dr)
                    Next

                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "RemoveEntryFromTempTable")
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when tblADDomains in the active back end has at least one row for the domain,
    ''' and False when it has none or an error occurs.
    ''' </summary>
    Public Shared Function IsValidDomainName(ByVal DomainName As String) As Boolean
        Dim IsValidDomain As Boolean = False
        Dim ConnectionString As String
        Dim ConnectionString1 As String
        Dim strSQLTableName As Object = String.Empty
        ' On SQL Server the table name gets a prefix inside the brackets: if GetSQLTablesName
        ' returns "dbo_", the query reads [dbo_MainDBtblADDomains]. On Access the prefix stays
        ' empty, giving [tblADDomains].
        If BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            strSQLTableName = GetSQLTablesName() & "MainDB"
        End If
        Try
            ConnectionString = "Select [Domain Name] from [" & strSQLTableName & "tblADDomains] where [Domain Name]=" & Quotes(DomainName)
            ' IIf evaluates both arguments, so CurrentPath and GetSQLDBName are both called
            ' whatever the back end. The result is the Access file path or the SQL database name
            ' passed to HasData.
            ConnectionString1 = IIf(BackEndDatabase = mGlob.backendDatabase.MSAccess, CurrentPath("NTFSSAMain.lst", True), GetSQLDBName())
            If HasData(ConnectionString, ConnectionString1) Then
                IsValidDomain = True
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "IsValidDomainName")
        End Try
        Return IsValidDomain
    End Function

    ''' <summary>
    ''' Runs the same lookup as IsValidDomainName and gives the same result for the same domain
    ''' name.
    ''' </summary>
    Public Shared Function CheckIsValidDomainName(ByVal DomainName As String, ByVal strHostName As String, ByVal UserName As String, ByVal strPassword As String) As Boolean
        Dim IsValidDomain As Boolean = False
        Dim ConnectionString As String
        Dim ConnectionString1 As String
        Dim strSQLTableName As Object = String.Empty
        If BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            strSQLTableName = GetSQLTablesName() & "MainDB"
        End If
        Try
            ConnectionString = "Select [Domain Name] from [" & strSQLTableName & "tblADDomains] where [Domain Name]=" & Quotes(DomainName)
            ConnectionString1 = IIf(BackEndDatabase = mGlob.backendDatabase.MSAccess, CurrentPath("NTFSSAMain.lst", True), GetSQLDBName())
            If HasData(ConnectionString, ConnectionString1) Then
                IsValidDomain = True
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CheckIsValidDomainName")
        End Try
        Return IsValidDomain
    End Function

    ''' <summary>
    ''' Adds the distinct domain names from tblADDomains to the combo box, skipping names it already
    ''' holds. The function is set to True at the start and never changed, so it returns True even
    ''' after a logged error. Errors jump to L1, which logs them and resumes at L0 so the recordset
    ''' and connection are still closed.
    ''' </summary>
    Public Shared Function GetDomainsComboAD(ByRef cboReference As Windows.Forms.ComboBox, ByRef ABOnlyDomains As Boolean, ByRef ABWithRoot As Boolean, ByRef AStr_SelPict As String, ByRef ABForced As Boolean) As Boolean
        On Error GoTo L1
        Dim cn As Object = Nothing
        Dim rs As Object = Nothing
        Dim blnIsConnected As Boolean = False
        Dim blnOpenRecordSetResult As Boolean = False
        Dim strSQLTableName As Object = String.Empty
        GetDomainsComboAD = True
        ' A forced call empties both tblADDomains and tblADServers, so the HasData check below
        ' finds nothing and the domain list is rebuilt.
        If ABForced Then
            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                Zap("tblADDomains", CurrentPath("NTFSSAMain.lst", True), "")
                Zap("tblADServers", CurrentPath("NTFSSAMain.lst", True), "")
            ElseIf BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                ZapSQLTable("[" & GetSQLTablesName() & "MainDBtblADDomains]", GetSQLDBName(), "")
                ZapSQLTable("[" & GetSQLTablesName() & "MainDBtblADServers]", GetSQLDBName(), "")
            End If
        End If

        If BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            strSQLTableName = GetSQLTablesName() & "MainDB"
        End If
        Dim SqlString As String
        Dim strTargetFile As String
        SqlString = "Select * from [" & strSQLTableName & "tblADDomains]"
        strTargetFile = IIf(BackEndDatabase = mGlob.backendDatabase.MSAccess, CurrentPath("NTFSSAMain.lst", True), GetSQLDBName())
        ' An empty domain table is filled through LoadADDomainList before it is read.
        If Not HasData(SqlString, strTargetFile) Then '' not data
            LoadADDomainList()
        End If
        ' On Access the ADODB objects are created by late binding. On SQL Server, cn and rs start
        ' as Nothing and are handed to OpenDBConnectionEx and OpenRecordsetEx.
        If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            cn = CreateObject("ADODB.Connection")
            rs = CreateObject("ADODB.Recordset")
            blnIsConnected = OpenConnection(cn, CurrentPath("NTFSSAMain.lst", True))
        ElseIf BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            blnIsConnected = OpenDBConnectionEx(cn, GetSQLDBName())
        End If

        If blnIsConnected Then

            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                blnOpenRecordSetResult = OpenRecordSet(rs, "Select distinct * from tblADDomains", cn, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockReadOnly, mGlob.CursorLocationEnum.adUseClient)
            ElseIf BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                blnOpenRecordSetResult = OpenRecordsetEx(cn, rs, "Select distinct * from [" & strSQLTableName & "tblADDomains]")
            End If
            If blnOpenRecordSetResult Then
                Do While Not rs.EOF
                    If cboReference.Items.Contains(rs("Domain Name").Value) = False Then
                        cboReference.Items.Add(rs("Domain Name").Value)
                    End If
                    ' MoveNext advances to the next record so the loop reaches EOF.
                    rs.MoveNext()
                Loop


            End If
        End If
' Cleanup runs on the normal path and after any error; the recordset is closed before its
' connection.
L0:
        If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            CloseRecordset(rs, True)
        Else
            CloseRecordsetEx(rs)
        End If
        If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            CloseConnection(cn)
        Else
            CloseDBConnectionEx(cn)
        End If
        Exit Function
L1:
        WriteToLog(Err.Number, Err.Description, "NTFS AUDTIOR-mGlob", "GetDomainsComboAD")
        Resume L0
    End Function
    ''' <summary>
    ''' For each category switched on by IsADDomainControllers, IsADServers and IsADWorkstations,
    ''' checks tblADServers for rows of that Server Type in the domain. When there are none, it
    ''' enumerates that category from the directory and saves the result. The domain is ANodeDomain
    ''' when ABWithRoot is set and ANodeDomain is not Nothing, otherwise AStr_DomainName. The
    ''' function returns True once the domain is chosen, even if later steps fail and are logged.
    ''' </summary>
    Public Shared Function GetADComputersInDomainForCombo(ByVal strDCName As String, ByVal UserName As String, ByVal Password As String, ByVal LocalBinding As Boolean, ByRef ANodeDomain As String, ByRef ABWithSelectedPicture As Boolean, ByRef AStr_SelPict As String, Optional ByRef AStr_DomainName As String = "", Optional ByRef ABWithRoot As Boolean = True) As Boolean

        '' Variable declaration.
        Dim blnResult As Boolean
        Dim cn As Object = Nothing
        Dim rs As Object = Nothing
        Dim objTreeNode As New Windows.Forms.TreeNode
        Dim strSQLTableName As Object = Nothing
        Dim SqlString As String
        Dim strTargetFile As String

        Try
            Dim strDomain As String
            If ABWithRoot And Not ANodeDomain Is Nothing Then
                strDomain = ANodeDomain
            Else
                strDomain = AStr_DomainName
            End If
            blnResult = True

            '' Enumerate Domain Computers.
            processupdater.OnProcessStatusUpdate("Enumerating servers....")
            processupdater.OnProcessStatusUpdate("Enumerating servers in domain" & Space(1) & strDomain)

            '' MainDb is constant value.
            strSQLTableName = String.Empty
            If BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                strSQLTableName = GetSQLTablesName() & "MainDB"
            End If

            Dim CRs As Dictionary(Of String, String)

            '' If User Choices Domain Controllers Load DC Domain Controllers.
            If IsADDomainControllers Then
                ' Single quotes are doubled for the SQL literal: a domain written a'b becomes
                ' 'a''b'.
                SqlString = "Select * from [" & strSQLTableName & "tblADServers" & "] where [Domain Name]='" & Replace(strDomain, "'", "''") & "'" & " AND [Server Type] = 'DC'"
                strTargetFile = IIf(BackEndDatabase = mGlob.backendDatabase.MSAccess, CurrentPath("NTFSSAMain.lst", True), GetSQLDBName())
                'if there is no data in the table
                If Not HasData(SqlString, strTargetFile) Then
                    CRs = EnumerateDCComputersTreeNode(strDomain, UserName, Password, LocalBinding)
                    ' A cancelled enumeration is not saved, so the next call still finds no cached
                    ' rows and enumerates again.
                    If (Not isCancelled) Then
                        SaveADComputerListToDB(strDomain, CRs)
                    End If
                End If
            End If

            '' If User Choices Servers Load Servers.
            If IsADServers Then
                SqlString = "Select * from [" & strSQLTableName & "tblADServers" & "] where [Domain Name]='" & Replace(strDomain, "'", "''") & "'" & " AND [Server Type] = 'Server'"
                strTargetFile = IIf(BackEndDatabase = mGlob.backendDatabase.MSAccess, CurrentPath("NTFSSAMain.lst", True), GetSQLDBName())
                If Not HasData(SqlString, strTargetFile) Then
                    ' Same cache check and save as for domain controllers, for the Server type.
                    CRs = EnumerateServerComputersTreeNode(strDomain, UserName, Password, LocalBinding)
                    If (Not isCancelled) Then
                        SaveADComputerListToDB(strDomain, CRs)
                    End If
                End If

            End If

            '' If User Choices Workstations Load Workstations.
            If IsADWorkstations Then
                SqlString = "Select * from [" & strSQLTableName & "tblADServers" & "] where [Domain Name]='" & Replace(strDomain, "'", "''") & "'" & " AND [Server Type] = 'Workstation'"
                strTargetFile = IIf(BackEndDatabase = mGlob.backendDatabase.MSAccess, CurrentPath("NTFSSAMain.lst", True), GetSQLDBName())
                If Not HasData(SqlString, strTargetFile) Then
                    ' Same pattern again for the Workstation type; each category is cached on its
                    ' own.
                    CRs = EnumerateWorkstationComputersTreeNode(strDomain, UserName, Password, LocalBinding)
                    If (Not isCancelled) Then
                        SaveADComputerListToDB(strDomain, CRs)
                    End If
                End If
            End If

            processupdater.OnProcessStatusUpdate("Loading computers...")

        Catch ex As Exception
            ' Errors are logged under the "mGlob" module name, and blnResult keeps the value it
            ' had.
            WriteToLog(Err.Number, Err.Description, "mGlob", "GetADComputersInDomainForCombo")
        End Try
        Return blnResult
    End Function

#End Region
End Class
