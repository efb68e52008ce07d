' Collects the replace-permissions wizard's selections into the shared _permissionManagerInfo
' object, checks the chosen scan profile, and reads host and account lists from the backend
' database. Each database routine branches on ADConnectionManager.BackEndDatabase: MS Access goes
' through late-bound ADODB objects or OleDb, and SQL Server through ReportHelpers, mGlob helpers
' or SqlClient. Each one opens a connection, reads rows, then closes the recordset and the
' connection. BuildAccountTypeFilter turns enumeration tables into ListView items, fetching rows
' through GetDataTableBySQL and image indexes through DoObjIcon. Several routines log failures
' with WriteToLog or skip them with On Error Resume Next instead of raising them.
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports NTFSSecurityManagementSuiteCommon
Imports NTFSSecurityManagementSuiteCommon.mGlob
Imports NTFSSecurityManagementSuiteCommon.ADConnectionManager
Imports NtfsSecurityReports
Imports NtfsSecurityReports.ReportHelpers

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmReplacePermissionsWizard
    Inherits Form

    ''' <summary>
    ''' Copies the wizard's choices into _permissionManagerInfo and builds SelectedOptions, the
    ''' human-readable list of chosen options, then sets DialogResult to OK. Any runtime error jumps
    ''' to ErrHandler, which logs it and resumes at ErrExit without reaching the OK assignment, so
    ''' the dialog result is left as it was.
    ''' </summary>
    Private Sub PrepareFolderPermissionsReport(ByRef strReportFileName As String, ByRef grdview As DataGridView, ByRef trvsource As TreeView, strReportName As String)
        On Error GoTo ErrHandler
        Dim intRowCounter As Short
        Dim lngRecordCount As Integer
        Dim strSelectedAceTypes As String
        Dim strSharedFolderList As New List(Of String)
        Dim strSelectedApplyonto As String = String.Empty
        Dim strSelectedOptions As New List(Of String)
        Dim ReplaceAccounts As New List(Of String)
        Dim strApplyonLevel As New List(Of String)
        Dim strSelectedSearchAccounts As New List(Of String)
        Dim strSelectedAccounts As New List(Of String)

        Me.Refresh()
        Cursor.Current = Cursors.WaitCursor

        ' SharedFolderCounter is assigned this value, which stays 0 within this method.
        lngRecordCount = 0

        For intRowCounter = 0 To grdview.Rows.Count - 1
            ' Leaves the grid's "Click here to add shared folder" row out, so only real entries
            ' reach SharedFolderList.
            If grdview.Rows(intRowCounter).Cells(0).Value <> "Click here to add shared folder" Then
                strSharedFolderList.Add(grdview.Rows(intRowCounter).Cells(0).Value)
            End If
        Next

        ' The search box text becomes the single entry of SelectedReplaceAccounts. AccountsGrid
        ' rows go separately into SelectedAccounts.
        ReplaceAccounts.Add(SearchTextBox.Text.Trim())
        For Each dgRow As DataGridViewRow In AccountsGrid.Rows
            If Not String.IsNullOrEmpty(dgRow.Cells(0).Value.Trim) Then
                If dgRow.Cells(0).Value <> "Click here to add user or group accounts" Then
                    ' Duplicates are detected after trimming with List.Contains, which compares
                    ' ordinally. " Staff" and "Staff" collapse to one entry, but "staff" and
                    ' "Staff" are both kept.
                    If Not strSelectedAccounts.Contains(dgRow.Cells(0).Value.Trim) Then
                        strSelectedAccounts.Add(dgRow.Cells(0).Value.Trim())
                    End If
                End If
            End If
        Next

        If RecurseCheckBox.Checked = True Then
            ' Removing "&" drops the WinForms mnemonic marker, so the report shows the caption as
            ' the user sees it.
            strSelectedOptions.Add(RecurseCheckBox.Text.Replace("&", ""))
        End If
        If ApplyToAllCheckBox.Checked = True Then
            strSelectedOptions.Add(ApplyToAllCheckBox.Text.Replace("&", ""))
        End If

        _permissionManagerInfo.ReplaceLeafNodes = ReplaceLeafNodes
        _permissionManagerInfo.SearchStartStringList = SearchStartStringList

        ' Each prefix is numbered under a header line. For example, {"HR","Fin"} adds the header,
        ' then "1. HR" and "2. Fin".
        If SearchStartStringList.Count <> 0 Then
            strSelectedOptions.Add("Search sub-folders that start with: ")
            Dim Counter As Integer = 1
            For Each s In SearchStartStringList
                strSelectedOptions.Add(Counter & "." & Space(1) & s)
                Counter = Counter + 1
            Next
        End If

        _permissionManagerInfo.SearchEndStringList = SearchEndStringList

        If SearchEndStringList.Count <> 0 Then
            strSelectedOptions.Add("Search sub-folders that end with: ")
            Dim Counter As Integer = 1
            For Each s In SearchEndStringList
                strSelectedOptions.Add(Counter & "." & Space(1) & s)
                Counter = Counter + 1
            Next
        End If

        _permissionManagerInfo.Subfolderlevel = Subfolderlevel
        _permissionManagerInfo.ReplaceSuffix = ReplaceSuffix
        _permissionManagerInfo.ReplaceUptoNlevel = ReplaceUptoNlevel

        If _permissionManagerInfo.ReplaceUptoNlevel = True Then
            ' ReplaceSuffix is appended directly after the number. Level 2 with suffix "nd" gives
            ' "Include upto 2nd level of sub-folder(s) in the shared folder".
            strSelectedOptions.Add("Include upto " & _permissionManagerInfo.Subfolderlevel.ToString & _permissionManagerInfo.ReplaceSuffix & " level of sub-folder(s) in the shared folder")
        End If

        _permissionManagerInfo.ReplaceonNlevel = ReplaceonNlevel

        If _permissionManagerInfo.ReplaceonNlevel = True Then
            strSelectedOptions.Add("Include only " & _permissionManagerInfo.Subfolderlevel.ToString & _permissionManagerInfo.ReplaceSuffix & " level of sub-folder(s) in the shared folder")
        End If

        _permissionManagerInfo.ReplaceafterNlevel = ReplaceafterNlevel

        If _permissionManagerInfo.ReplaceafterNlevel = True Then
            strSelectedOptions.Add("Include folders after " & _permissionManagerInfo.Subfolderlevel.ToString & _permissionManagerInfo.ReplaceSuffix & " level of sub-folder(s) in the shared folder")
        End If

        ' The level and leaf-node lines are independent checks, so if several flags are True, each
        ' adds its own line.
        If _permissionManagerInfo.ReplaceLeafNodes = True Then
            strSelectedOptions.Add("Include only leaf nodes in the shared folder")
        End If

        If IncludeSubfoldersCheckBox.Checked = True Then
            strSelectedOptions.Add(IncludeSubfoldersCheckBox.Text.Replace("&", ""))
        End If

        strSelectedAceTypes = GetSelectedAceType()
        strSelectedApplyonto = GetSelectedApplyonto()

        _permissionManagerInfo.ApplyPermissions = ApplyPermissionList
        ' GroupsRequired, IsDialogCancelled and ReplaceExistPermissions are fixed values here, not
        ' read from any control.
        _permissionManagerInfo.SharedFolderCounter = lngRecordCount
        _permissionManagerInfo.GroupsRequired = False
        _permissionManagerInfo.SharedFolderList = strSharedFolderList
        _permissionManagerInfo.SelectedOptions = strSelectedOptions
        _permissionManagerInfo.IsDialogCancelled = False
        _permissionManagerInfo.SelectedAceTypes = strSelectedAceTypes
        _permissionManagerInfo.SelectedApplyonto = strSelectedApplyonto
        _permissionManagerInfo.SearchReportName = strReportName
        _permissionManagerInfo.SelectedReplaceAccounts = ReplaceAccounts
        _permissionManagerInfo.SelectedAccounts = strSelectedAccounts
        _permissionManagerInfo.ReplaceExistPermissions = True
        ' IIf returns Object, which is converted back to Boolean on assignment. The four level and
        ' leaf flags store the same values they were given earlier in this method.
        _permissionManagerInfo.ReplaceNewPermissions = IIf(RecurseCheckBox.Checked = True, True, False)
        _permissionManagerInfo.ReplaceUptoNlevel = IIf(ReplaceUptoNlevel = True, True, False)
        _permissionManagerInfo.ReplaceonNlevel = IIf(ReplaceonNlevel = True, True, False)
        _permissionManagerInfo.ReplaceafterNlevel = IIf(ReplaceafterNlevel = True, True, False)
        _permissionManagerInfo.ReplaceLeafNodes = IIf(ReplaceLeafNodes = True, True, False)
        ' ApplySubDirs follows ApplyToAllCheckBox and ApplySubFiles follows
        ' IncludeSubfoldersCheckBox, each True only for CheckState.Checked and not for
        ' Indeterminate.
        _permissionManagerInfo.ApplySubDirs = IIf(ApplyToAllCheckBox.CheckState = CheckState.Checked, True, False)
        _permissionManagerInfo.ApplySubFiles = IIf(IncludeSubfoldersCheckBox.CheckState = CheckState.Checked, True, False)

        'Unlock window
        ReportHelpers.LockWindowUpdate(0)

        ' On a form shown with ShowDialog, setting DialogResult closes the form and returns OK to
        ' the caller.
        DialogResult = DialogResult.OK

ErrExit:

        ' Both the success path and the error path pass through here, so the cursor and window
        ' updating are restored either way.
        Cursor.Current = Cursors.Default
        ReportHelpers.LockWindowUpdate(0)

        Exit Sub
ErrHandler:
        WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmReplacePermissionWizard", "PrepareFolderPermissionsReport")
        ' Resume ErrExit clears the error and continues at the cleanup label.
        Resume ErrExit

    End Sub

    ''' <summary>
    ''' Returns True once the selected profile's computers have been read and, when there are any,
    ''' stored with ReplaceHostsForObjectEnum under strFileName and
    ''' "Reports-Enumeration-UserGroups". An empty computer list still returns True. In restricted
    ''' mode, False is returned for the "--Select a Profile--" entry, for an empty selection, or for
    ''' a profile that fails IsValidScanProfileDomainList. Exceptions, such as a Nothing
    ''' SelectedItem, are logged and give False.
    ''' </summary>
    Private Function ValidateProfileAndStoreServers(ByVal strFileName As String) As Boolean
        Dim strComputerList As New List(Of String)
        Dim objException As Exception

        ' False is the default, so every early Exit Function and every caught exception reports
        ' failure.
        ValidateProfileAndStoreServers = False

        Try
            If GB_FullVersion = False Then
                ' Or evaluates both operands, so both comparisons run even when the first one
                ' matches.
                If ModeComboBox.SelectedItem.ToString = "--Select a Profile--" Or _
                    ModeComboBox.SelectedItem.ToString = String.Empty Then
                    Exit Function
                Else
                    If IsValidScanProfileDomainList(ModeComboBox.SelectedItem.ToString) = False Then
                        ShowAppEvalDomainRestrictionMessage()
                        ValidateProfileAndStoreServers = False
                        Exit Function
                    End If
                    GetComputerListView(ModeComboBox.SelectedItem.ToString, strComputerList)
                    If strComputerList.Count > 0 Then
                        ReplaceHostsForObjectEnum(strFileName, "Reports-Enumeration-UserGroups", strComputerList, ModeComboBox.SelectedItem.ToString)
                    End If
                End If
            Else
                ' The full version skips the placeholder and domain checks and goes straight to
                ' the profile's computer list.
                GetComputerListView(ModeComboBox.SelectedItem.ToString, strComputerList)

                If strComputerList.Count > 0 Then
                    ReplaceHostsForObjectEnum(strFileName, "Reports-Enumeration-UserGroups", strComputerList, ModeComboBox.SelectedItem.ToString)
                End If

            End If


            ValidateProfileAndStoreServers = True

        Catch exp As Exception
            objException = exp
            ' Inside a Catch block VB fills the Err object from the caught exception, so
            ' Err.Number and Err.Description describe exp.
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmReplacePermissionWizard", "ValidateProfileAndStoreServers")
        End Try

    End Function

    ''' <summary>
    ''' Looks up tblHostsListForObjectEnum rows for a task and enumeration type and returns the
    ''' selection through the ByRef arguments. A positive HostOption means a profile, so ProfileName
    ''' is returned; otherwise the row's Host Name is returned. Every row overwrites both outputs,
    ''' so the last row read wins. With no rows, or a failed connection, the arguments keep their
    ''' incoming values.
    ''' </summary>
    Private Sub LoadSelectedProfileForObjectEnum(ByRef intHostCounter As Integer, ByVal strFileName As String, ByVal strEnumObjectType As String, ByRef strProfileName As String)
        Dim cons As Object = Nothing
        Dim rsSearhPaths As Object = Nothing
        Dim blnEOF As Boolean = False
        Dim blnConStatus As Boolean = False, blnSearchStatus As Boolean = False, strSQL As String = Nothing
        Dim strTableName As String = ""

        Try

            Cursor.Current = Cursors.WaitCursor
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                cons = CreateObject("ADODB.Connection")
                blnConStatus = ReportHelpers.OpenConnection(cons, StartupModule.GObj_DataHandler.DbName("Power Search"))
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                blnConStatus = ReportHelpers.OpenDBConnectionEx(cons, StartupModule.GObj_DataHandler.SingleSQLDbName("Power Search"))
                ' Only SQL Server gets a table-name prefix. Under Access strTableName stays "", so
                ' the query names tblHostsListForObjectEnum directly.
                strTableName = StartupModule.GObj_DataHandler.GetTableResName("Power Search")
            End If

            ' The task name and object type are joined into the SQL text through Quotes rather
            ' than passed as parameters.
            strSQL = "Select distinct * from [" & strTableName & "tblHostsListForObjectEnum] where [TaskName] = " & _
                        Quotes(strFileName) & _
                        " And [Enum Object Type] = " & _
                        Quotes(strEnumObjectType)

            If blnConStatus = True Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    rsSearhPaths = CreateObject("ADODB.Recordset")
                    blnSearchStatus = ReportHelpers.OpenRecordSet(rsSearhPaths, strSQL, cons, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly)
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    blnSearchStatus = OpenRecordsetEx(cons, rsSearhPaths, strSQL)
                End If

                If blnSearchStatus = True Then
                    blnEOF = rsSearhPaths.EOF

                    Do While Not rsSearhPaths.EOF
                        If Not IsDBNull(rsSearhPaths("HostOption").Value) Then
                            ' A null HostOption counts as 0, which sends the row down the Host
                            ' Name branch.
                            intHostCounter = rsSearhPaths("HostOption").Value
                        Else
                            intHostCounter = 0
                        End If
                        If intHostCounter > 0 Then
                            If Not IsDBNull(rsSearhPaths("ProfileName").Value) Then
                                strProfileName = rsSearhPaths("ProfileName").Value
                            Else
                                strProfileName = ""
                            End If
                        Else
                            If Not IsDBNull(rsSearhPaths("Host Name").Value) Then
                                strProfileName = rsSearhPaths("Host Name").Value
                            Else
                                strProfileName = ""
                            End If
                        End If
                        rsSearhPaths.MoveNext()
                    Loop

                    ' The recordset and connection are closed with the helper that matches the
                    ' backend that opened them.
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        ReportHelpers.CloseRecordset(rsSearhPaths, True)
                    Else
                        ReportHelpers.CloseRecordsetEx(rsSearhPaths)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseConnection(cons)
                Else
                    ReportHelpers.CloseDBConnectionEx(cons)
                End If
            End If

            ReportHelpers.LockWindowUpdate(0)

            Cursor.Current = Cursors.Default

        Catch exp As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmReplacePermissionWizard", "LoadSelectedProfileForObjectEnum")
        End Try

    End Sub


    ''' <summary>
    ''' Clears lstView, then adds one item per tblAccountsList row for the task. Under SQL Server
    ''' the table is named PowerSearchtblAccountsList. Each item's key is the lowercased account
    ''' name, its text is the stored name, and its Tag holds ServerName. This method has no error
    ''' handler, so failures reach the caller. If the connection fails to open, the list is simply
    ''' left empty.
    ''' </summary>
    Private Sub LoadAccountsIntoListView(ByRef lstView As ListView, ByRef strFileName As String, ByRef strDBName As String)
        Dim cons As Object = Nothing
        Dim rsSearhPaths As Object = Nothing
        Dim blnConStatus As Boolean = False
        Dim blnSearchStatus As Boolean = False
        Dim objItem As ListViewItem

        lstView.Items.Clear()

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            cons = CreateObject("ADODB.Connection")
            blnConStatus = ReportHelpers.OpenConnection(cons, strDBName)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            blnConStatus = ReportHelpers.OpenDBConnectionEx(cons, strDBName)
        End If

        If blnConStatus = True Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                rsSearhPaths = CreateObject("ADODB.Recordset")
                blnSearchStatus = ReportHelpers.OpenRecordSet(rsSearhPaths, "Select * from [tblAccountsList] where [TaskName] = " & Quotes(strFileName), cons, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                blnSearchStatus = OpenRecordsetEx(cons, rsSearhPaths, "Select * from [PowerSearchtblAccountsList] where [TaskName] = " & Quotes(strFileName))
            End If
            If blnSearchStatus = True Then
                Do While Not rsSearhPaths.EOF
                    objItem = lstView.Items.Add(LCase(rsSearhPaths("Account Name").Value), _
                                                rsSearhPaths("Account Name").Value, "")
                    objItem.Tag = rsSearhPaths("ServerName").Value
                    rsSearhPaths.MoveNext()
                Loop
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseRecordset(rsSearhPaths, True)
                Else
                    ReportHelpers.CloseRecordsetEx(rsSearhPaths)
                End If
            End If
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ReportHelpers.CloseConnection(cons)
            Else
                ReportHelpers.CloseDBConnectionEx(cons)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Binds objgrdview to a DataTable named "ResultTable" that holds the account name, type and
    ''' server for one server. strServerName is given without leading backslashes, and "\\" is
    ''' prepended, so "FS01" is matched as "\\FS01". On Error Resume Next skips any failing step,
    ''' which can leave the grid unbound.
    ''' </summary>
    Public Sub LoadDCAllAccountsListToListView(ByRef objgrdview As Windows.Forms.DataGridView, ByRef strServerName As String, ByRef strDBName As String)
        On Error Resume Next

        Dim SQLCommand As String = String.Empty

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            ' OleDb parameters are positional, so the "@ServerName" name added below only fills
            ' this "?" by order.
            SQLCommand = "Select [Account Name],[Account Type],[ServerName] from [tblDCAllAccounts] where [ServerName] = ?"
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            ' Under SQL Server the table is qualified with strDBName and dbo, so the connection
            ' below is opened with an empty database name.
            SQLCommand = "Select [Account Name],[Account Type],[ServerName] from [" + strDBName + "].dbo.[EnumerationtblDCAllAccounts] where [ServerName] = @ServerName"
        End If

        Dim conn As OleDbConnection = Nothing
        Dim conn1 As SqlConnection = Nothing
        Dim da As OleDbDataAdapter = Nothing
        Dim ds As DataSet
        Dim da1 As SqlDataAdapter

        ' Clearing the binding first means a failed load shows no rows instead of the previous
        ' server's rows.
        objgrdview.DataSource = Nothing

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            If OpenOLEDBConnection(conn, strDBName) = True Then
                da = New OleDbDataAdapter(SQLCommand, conn)
                da.SelectCommand.Parameters.AddWithValue("@ServerName", "\\" & strServerName)
                ds = New DataSet()
                da.Fill(ds, "ResultTable")
                objgrdview.DataSource = ds.Tables("ResultTable")
            End If

            CloseOLEDBConnection(conn)

        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            If ReportHelpers.OpenSQLConnection(conn1, "") = True Then
                da1 = New SqlDataAdapter(SQLCommand, conn1)
                da1.SelectCommand.Parameters.AddWithValue("@ServerName", "\\" & strServerName)
                ds = New DataSet()
                da1.Fill(ds, "ResultTable")
                objgrdview.DataSource = ds.Tables("ResultTable")
                da1 = Nothing
            End If
            ReportHelpers.CloseSQLConnection(conn1, False)

        End If
    End Sub



    ''' <summary>
    ''' Fills lstView with accounts from the task's enumeration tables whose Available column is
    ''' 'No', limited to the account types flagged. The query runs only under SQL Server. Under
    ''' Access the table stays empty and nothing is added. On Error Resume Next skips failing steps.
    ''' </summary>
    Private Sub BuildAccountTypeFilter(ByVal strFileName As String, ByRef lstView As ListView, ByRef strDBName As String, ByRef strServerName As String, blnLocalUsers As Boolean, blnLocalGroup As Boolean, blnGlobalGroup As Boolean)
        On Error Resume Next
        Dim QryGroups As String = ""

        If blnLocalUsers = True Then QryGroups = QryGroups & "'User',"
        If blnLocalGroup = True Then QryGroups = QryGroups & "'Local Group',"
        If blnGlobalGroup = True Then QryGroups = QryGroups & "'Global Group',"

        ' Trims the trailing comma. For example, the User and Global Group flags give
        ' "'User','Global Group',", which becomes "'User','Global Group'".
        If Not ISEmpty(QryGroups) Then QryGroups = Strings.Left(QryGroups, Len(QryGroups) - 1)

        PlaceholderStep()

        ' The first SELECT returns member accounts of groups whose Member Type is 'Local Group',
        ' joining A.SubGroup to B.Group Name. The second returns the groups themselves. UNION
        ' removes rows repeated across the two halves. Every table name is built as the
        ' GetTableResName(strFileName) result followed by an underscore and the table.
        Dim SQL As String = " Select Distinct A.[Account Name] as [Account Name],A.[Account Type] as [Account Type] From [" & StartupModule.GObj_DataHandler.GetTableResName(strFileName) & "_tblObjectEnumGrpMemberUsers] A " & _
                            " Inner Join [" & StartupModule.GObj_DataHandler.GetTableResName(strFileName) & "_tblObjectEnumGroupMemberships] B " & _
                            " on A.[SubGroup] = B.[Group Name] " & _
                            " Where B.[Member Type] = 'Local Group' " & _
                            " And A.[Account Type] In (" & QryGroups & ")" & _
                            " And A.[Available] = 'No' " & _
                            " Union " & _
                            " Select [Group Name] as [Account Name], [Member Type] as [Account Type] " & _
                            " from [" & StartupModule.GObj_DataHandler.GetTableResName(strFileName) & "_tblObjectEnumGroupmemberships] " & _
                            " Where [Member Type] In (" & QryGroups & ")" & _
                            " And [Available] = 'No' "

        Dim dtChangeParent As New DataTable()
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            dtChangeParent = GetDataTableBySQL(SQL, strDBName)
        End If

        Dim objItem As Object
        Dim AccountType As Integer = 0
        Dim strAccountName As String
        Dim strAccountType As String
        Dim strAccountServer As String
        Dim strAccount As String = Nothing


        For Each row As DataRow In dtChangeParent.Rows
            strAccountName = row.Item(0).ToString()
            strAccountType = row.Item(1).ToString()
            strAccountServer = strServerName

            ' Maps stored types to display categories for DoObjIcon. For example, "Global Group"
            ' becomes "Domain Groups" and image 2, and "User" becomes "Domain Users" and image 0.
            ' Unmatched types pass through unchanged and get image 0.
            Select Case strAccountType
                Case "Local Group"
                    strAccountType = "Local Groups"
                Case "Global Group"
                    strAccountType = "Domain Groups"
                Case "User"
                    strAccountType = "Domain Users"
            End Select
            ' strServerName is used for every row, so the item key is, for example, "FS01\Staff",
            ' while the item shows only "Staff" and carries the server as a sub-item.
            strAccount = strAccountServer + "\" + strAccountName

            objItem = lstView.Items.Add(strAccount, _
                                        strAccountName, _
                                            DoObjIcon(strAccountType, AccountType))

            objItem.SubItems.Add(strAccountServer)

        Next

    End Sub

    ''' <summary>The rows a query returns from the SQL Server database strDBName (an empty table when it cannot be opened).</summary>
    Private Function GetDataTableBySQL(ByVal strSQL As String, ByVal strDBName As String) As DataTable
        Dim objCn As System.Data.SqlClient.SqlConnection = Nothing
        Dim dtResult As New DataTable
        ' If the connection cannot be opened, dtResult stays the new empty table, so callers can
        ' loop over Rows without a Nothing check.
        If mGlob.OpenSQLConnection(objCn, strDBName) Then
            dtResult = mGlob.OpenDataTableWithQuery(strSQL, objCn, "GetDataTableBySQL")
            ' The DataTable keeps its rows in memory, so closing the connection right after the
            ' query does not affect the returned data.
            mGlob.CloseSQLConnection(objCn)
        End If
        Return dtResult
    End Function

    ''' <summary>The account list's image index for a display category: 0 users, 1 local groups, 2 domain groups; AccountType gets the same number.</summary>
    Private Function DoObjIcon(ByVal strAccountType As String, ByRef AccountType As Integer) As Integer
        Select Case strAccountType
            Case "Local Groups"
                AccountType = 1
            Case "Domain Groups"
                AccountType = 2
            ' "Domain Users", and any other text, falls here and gives image 0.
            Case Else
                AccountType = 0
        End Select
        Return AccountType
    End Function
End Class
End Namespace
