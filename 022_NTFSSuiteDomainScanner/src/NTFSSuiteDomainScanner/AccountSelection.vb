' Drives a wizard page on which the user names a profile and builds a three-column grid of user or
' group accounts (name, type, Remove link). Accounts arrive three ways: typed into the text box
' and checked by IsValidAccountNameForPermissionReport, picked from a browse dialog whose checked
' tree nodes are gathered into dctAccount inside the status updater's CollectUsers process, or
' copied from saved scan profiles. Validate gates finishing, Save copies the grid into
' UserProfInfoObject.SelectedUserAccounts, and Load in OperationMode 1 rebuilds the grid from that
' dictionary. Database helpers switch between an Access file and SQL Server on
' ADConnectionManager.BackEndDatabase.
Imports NTFSSecurityManagementSuiteCommon
Imports ComputerBrowser

Namespace NTFSSuiteDomainScanner
''' <summary>
''' The methods that read or write grid rows address columns by index, 0 for the account name, 1 for
''' the type and 2 for the Remove link, so that order is shared state across the whole class.
''' </summary>
Public Class AccountSelection
    Inherits Pelvera.Windows.Application.UI.FormView
    Implements Pelvera.Windows.Application.UI.IWizardViewTransition

    ''' <summary>
    ''' Backing field for UserProfInfoObject. Most Catch blocks read its ErrorLogFileName, so it
    ''' must be set before any handler can fail, which the constructor does first; a Nothing value
    ''' here would make the logging call itself throw.
    ''' </summary>
    Private objUserProfInfo As UserProfileInfo

    ''' <summary>
    ''' File name of the Access enumeration database; Collect joins it to UserProfInfoObject.AppPath
    ''' both to query the status table and to pass that path to EnumerateObjectsEx.
    ''' </summary>
    Public Const ENUMERATION As String = "Enumeration.ark"
    ''' <summary>
    ''' Passed as the module argument of every log write in this class, so log entries can be traced
    ''' back to this page.
    ''' </summary>
    Public Const MODULE_NAME As String = "AccountSelection"

#Region "Declaration"
    ''' <summary>
    ''' Declared WithEvents so objStatusUpdater_ProcessStart receives its ProcessStart event;
    ''' cmdBrowse_Click_Click starts the process named CollectUsers on it.
    ''' </summary>
    Private WithEvents objStatusUpdater As New Pelvera.Windows.Application.UI.ProcessStatusUpdater(True)
    ''' <summary>
    ''' Accounts gathered from the browse tree during one CollectUsers run, keyed by node text with
    ''' a two-item list: the node tag with the marker prefix removed, then the parent node's text.
    ''' ProcessStart replaces it with a new dictionary at the start of each run, and the gathering
    ''' methods keep the first entry when a key repeats.
    ''' </summary>
    Dim dctAccount As Dictionary(Of String, List(Of String))
    ''' <summary>
    ''' Tree chosen in the browse dialog; cmdBrowse_Click_Click assigns it before starting
    ''' CollectUsers, and ProcessStart walks it. If the dialog reports a button index other than 0
    ''' or 1, the tree from an earlier browse, or Nothing, is used instead.
    ''' </summary>
    Private trvServers As System.Windows.Forms.TreeView
#End Region

#Region "Property"

    Public Property UserProfInfoObject() As UserProfileInfo
        Get
            Return objUserProfInfo
        End Get
        Set(ByVal value As UserProfileInfo)
            objUserProfInfo = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' The profile object is assigned before anything else so handlers that log have a target;
    ''' InitializeItems must follow InitializeComponent because it configures grdSelectedAccounts,
    ''' which InitializeComponent creates.
    ''' </summary>
    Public Sub New(ByVal viewName As String, ByVal objUserProfInfoObject As UserProfileInfo)
        MyBase.New(viewName)

        UserProfInfoObject = objUserProfInfoObject
        InitializeComponent()

        InitializeItems()
    End Sub

    ''' <summary>
    ''' Every property of the shared ToolTip1 is reset on each call, so a title or icon from an
    ''' earlier message does not carry over to the next one. The tip is anchored to objWindow and
    ''' shown for 10000 milliseconds, that is ten seconds.
    ''' </summary>
    Private Sub ShowTooltip(ByVal strMessage As String, ByVal objWindow As IWin32Window, Optional ByVal strTitle As String = "", Optional ByRef enmIcon As ToolTipIcon = ToolTipIcon.None)
        With ToolTip1
            .ToolTipTitle = strTitle
            .ToolTipIcon = enmIcon
            .ShowAlways = False
            .IsBalloon = False
            .BackColor = Color.AliceBlue
            .Show(strMessage, objWindow, 10000)
        End With
    End Sub

    ''' <summary>
    ''' The examples describe the Domain\Account shape that IsValidAccountNameForPermissionReport
    ''' accepts: one backslash with text on both sides. Bare well-known names such as Everyone are
    ''' accepted as well, although the tip does not list them.
    ''' </summary>
    Private Sub cmdInfo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdInfo.Click
        ShowTooltip("Enter user or group account names for which you" & vbCrLf & _
                    "would like to view/change permissions on files/folders. " & vbCrLf & vbCrLf & _
                    "Example. " & vbCrLf & _
                    "For Builtin account, BUILTIN\Administrators" & vbCrLf & _
                    "For domain account, <Domain Name>\<account Name>" & vbCrLf & _
                    "For Local account, <Server Name>\<Account name>", txtSpecifyAccountName, "Specify User/Group Accounts", ToolTipIcon.Info)
    End Sub

#Region " Finish,Cancel,Back,Next Button Properties "

    ''' <summary>
    ''' Together with the properties below, the page reports no Back and no Next step, only Finish
    ''' and Cancel.
    ''' </summary>
    Public ReadOnly Property SupportsBack() As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.SupportsBack
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property SupportsCancel() As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.SupportsCancel
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property SupportsFinish() As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.SupportsFinish
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property SupportsNext() As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.SupportsNext
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property ValidateOnBack() As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.ValidateOnBack
        Get
            Return False
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Checks in order: profile name not blank, at least one grid row, then, outside OperationMode
    ''' 1, that no saved profile has the same name. Each failure shows a tooltip or message box and
    ''' returns False. Example: a new profile named Weekly when Weekly is already saved gives the
    ''' Profile already exists tooltip. MyBase.Validate is reached only when an exception is
    ''' swallowed by the empty Catch.
    ''' </summary>
    Public Overrides Function Validate() As Boolean
        Try
            If Not String.IsNullOrEmpty(txtProfileName.Text.Trim) Then

                ' Rows.Count counts only real accounts here, since InitializeItems turns off the
                ' grid's user-add row.
                If grdSelectedAccounts.Rows.Count > 0 Then
                    ' In OperationMode 1, Load has filled the grid from a stored profile and made
                    ' the name read-only, so the duplicate-name lookup is skipped and the name is
                    ' accepted as it is.
                    If UserProfInfoObject.OperationMode = 1 Then
                        Return True
                    End If
                    'Else, before store information check whether the profile already exist. If yes throw error
                    'else it is new profile. Store the information.
                    If IsSavedProfileExists(UserProfInfoObject.DatabasePath, txtProfileName.Text.Trim) = False Then
                        Return True
                    Else
                        ShowTooltip("Profile already exists.", txtProfileName, "Pelvera NTFS Security Management Suite", ToolTipIcon.Info)
                        Return False
                    End If
                Else
                    MessageBox.Show("Select atleast one user/group account.", "Pelvera NTFS Security Management Suite", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Return False
                End If
            Else
                ShowTooltip("Profile name cannot be empty.", txtProfileName, "Pelvera NTFS Security Management Suite", ToolTipIcon.Warning)
                Return False
            End If
        Catch ex As Exception
        Finally
            ' Finally runs before each Return above, so IsDirty becomes True whether validation
            ' passes, fails or throws.
            IsDirty = True
        End Try

        Return MyBase.Validate()
    End Function

    ''' <summary>
    ''' Queues each server in varServers that has no Enumeration-UserGroups row in the status table,
    ''' looks up credentials for the domain in its key, then runs the enumeration component once per
    ''' queued server. The backend decides whether the component is handed SQL Server recordsets or
    ''' left in Access mode. The result is True on every path, including early exits and caught
    ''' exceptions, because it is assigned before any work starts.
    ''' </summary>
    Public Function Collect(ByRef varServers As Dictionary(Of String, String), ByVal AppDatapath As String, ByVal ErrorLogFilePath As String) As Boolean
        Dim arrFileNameWithFullPath(), arrDomainNames(), arrPasswords() As String
        Dim objARKInfo, rsAllAccounts, objAccountsRs, rsStatus, rsErrorInfo As Object
        arrPasswords = Nothing
        rsAllAccounts = Nothing
        objAccountsRs = Nothing
        rsStatus = Nothing
        rsErrorInfo = Nothing
        Dim arrInstanceNames As String = String.Empty
        Try
            Collect = True
            Dim vrKey, vrServerName, UserName, Password As String
            Dim intCount1, intCount As Short
            ' -1 means nothing is queued yet. Each queued server increments it and grows the three
            ' arrays with ReDim Preserve, so intCount is the new slot: with three servers of which
            ' one already has a status row, it ends at 1 and the arrays hold two entries.
            intCount = -1

            ' The status table lives in the SQL database under the prefix returned by
            ' GetSQLTablesName, or as tblstatus inside the Access file named by ENUMERATION.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                arrInstanceNames = "[" & ADConnectionManager.GetSQLTablesName & "Enumerationtblstatus]"
            Else
                arrInstanceNames = "[tblstatus]"
            End If
            For Each vrKey In varServers.Keys
                vrServerName = String.Empty
                ' The dictionary value is the server name; the key, which may start with a domain
                ' and a backslash, is used below for the credential lookup.
                varServers.TryGetValue(vrKey, vrServerName)
                ' A server is queued only when this query finds no row. HasData also returns False
                ' on errors, so a server whose status cannot be read is queued as well. IIf
                ' evaluates both of its arguments, so the Access path is built even on SQL Server.
                If HasData("Select [ReportStatus] from " & arrInstanceNames & " where [Src] = " & mGlob.Quotes("\\" & vrServerName) & " And [ReportName] = " & mGlob.Quotes("Enumeration-UserGroups"), _
                           IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, System.IO.Path.Combine(UserProfInfoObject.AppPath, ENUMERATION), ADConnectionManager.GetSQLDBName)) = False Then
                    intCount = CShort(intCount + 1)
                    ReDim Preserve arrFileNameWithFullPath(intCount), arrDomainNames(intCount), arrPasswords(intCount)
                    arrFileNameWithFullPath(intCount) = vrServerName
                    UserName = String.Empty
                    Password = String.Empty
                    Dim DomName As String
                    DomName = String.Empty

                    ' The domain is the key text before its first backslash, e.g. key CORP\FS01
                    ' gives CORP; a key without a backslash leaves the domain empty for the
                    ' lookup.
                    If InStr(vrKey, "\") <> 0 Then
                        DomName = Mid(vrKey, 1, InStr(vrKey, "\") - 1)
                    End If
                    ' Fills UserName and Password by reference with the credentials held for that
                    ' domain.
                    Call ADConnectionManager.GetUserNamePasswordForDomain(DomName, UserName, Password)


                    ' arrDomainNames receives the user name returned for the domain and is later
                    ' passed as the user argument of EnumerateObjectsEx.
                    arrDomainNames(intCount) = UserName
                    arrPasswords(intCount) = Password
                End If
            Next vrKey
            ' When no server needs enumeration the COM component is not created at all, and the
            ' function still returns True.
            If intCount = -1 Then
                Exit Function
            End If

            ' Late-bound creation by ProgID; if the component is not registered, CreateObject
            ' throws and the Catch logs the error.
            objARKInfo = CreateObject("NTFSSecSuiteSupport.ARKInfo")
            objARKInfo.bstrInteractive = "Y"
            objARKInfo.ErrorLogFileName = UserProfInfoObject.ErrorLogFileName
            objARKInfo.IsMDB = True

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                ' The where 1=2 filter returns no rows, giving recordsets that carry only the
                ' table's columns for the component. Each call passes rsAllAccounts as its first
                ' argument, and a failed open leaves early with the function's True result.
                If Not mGlob.GetSQLRecordSet(rsAllAccounts, objAccountsRs, ADConnectionManager.GetSQLDBName, "Select * from [" & ADConnectionManager.GetSQLTablesName & "EnumerationtblAllAccounts] where 1=2") Then Exit Function
                If Not mGlob.GetSQLRecordSet(rsAllAccounts, rsStatus, ADConnectionManager.GetSQLDBName, "Select * from [" & ADConnectionManager.GetSQLTablesName & "EnumerationtblStatus] where 1=2") Then Exit Function
                If Not mGlob.GetSQLRecordSet(rsAllAccounts, rsErrorInfo, ADConnectionManager.GetSQLDBName, "Select * from [" & ADConnectionManager.GetSQLTablesName & "EnumerationtblError] where 1=2") Then Exit Function

                ' These properties move the component off the Access file and onto the three
                ' recordsets opened above.
                objARKInfo.IsMDB = False
                objARKInfo.rsSQLConnct = objAccountsRs
                objARKInfo.rsStatus = rsStatus
                objARKInfo.rsErrorInfo = rsErrorInfo
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objARKInfo.IsMDB = True

            End If

            ' UBound equals the final intCount, so the loop visits every queued server in the
            ' order the dictionary produced them.
            For intCount1 = 0 To UBound(arrFileNameWithFullPath)
                ' The Access file path is passed on both backends; arrDomainNames and arrPasswords
                ' supply the credentials looked up for this server's domain.
                objARKInfo.EnumerateObjectsEx(arrFileNameWithFullPath(intCount1), "Enumeration-UserGroups", System.IO.Path.Combine(UserProfInfoObject.AppPath, ENUMERATION), arrDomainNames(intCount1), arrPasswords(intCount1))
            Next intCount1

        Catch ex As Exception
            ' Err.Number and Err.Description are filled from the caught exception by the VB
            ' runtime, so the log gets the failing step's details.
            AppHelpers.WriteToLogFile(UserProfInfoObject.ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "Collect", String.Empty)
        Finally

            ' Releases the COM reference and the server queue on every exit, including after an
            ' exception.
            objARKInfo = Nothing

            arrFileNameWithFullPath = Nothing
        End Try
    End Function

    'Function to check whether a table has data or not.
    Public Function HasData_ls(ByRef AStr_Query As String, ByRef AStr_DbFullName As String) As Boolean
        ' Access-only version of HasData: it opens the file through the Jet provider whatever the
        ' backend is. On a runtime error control jumps to L1, logs under the name HasData, then
        ' resumes at L0 so the close helpers still run, and the result stays False.
        On Error GoTo L1
        Dim AObj_Con As Object
        Dim AObj_Rs As Object
        AObj_Con = CreateObject("ADODB.Connection")
        AObj_Rs = CreateObject("ADODB.Recordset")
        AObj_Con.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & AStr_DbFullName)

        ' ADO State is nonzero while the object is open, so a failed open skips the query and the
        ' function returns False.
        If AObj_Con.State Then
            AObj_Rs.Open(AStr_Query, AObj_Con, ScanConstants.CursorTypeEnum.adOpenForwardOnly, ScanConstants.LockTypeEnum.adLockReadOnly)
            If AObj_Rs.State Then
                ' EOF right after Open means the query returned no rows, so the result is True
                ' only when at least one row exists.
                HasData_ls = Not AObj_Rs.EOF
                AObj_Rs.Close()
            End If
            AObj_Con.Close()
        End If
        ' On the normal path the references are cleared here, so the helpers at L0 receive
        ' Nothing; on the error path they receive objects that may still be open.
        AObj_Con = Nothing
        AObj_Rs = Nothing
L0:
        mGlob.CloseRecordset(AObj_Rs, True)
        mGlob.CloseConnection(AObj_Con)
        Exit Function
L1:
        AppHelpers.WriteToLogFile(UserProfInfoObject.ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "HasData", String.Empty)
        Resume L0
    End Function

    ''' <summary>
    ''' Returns True when the query yields at least one row. For Access, AStr_DbFullName is a file
    ''' path opened through Jet; for SQL Server it is a database name handed to
    ''' mGlob.OpenDBConnectionEx. Any other backend value, a failed open or an exception leaves the
    ''' default False. Collect uses it to see whether a server already has an enumeration status
    ''' row.
    ''' </summary>
    Public Function HasData(ByRef AStr_Query As String, ByRef AStr_DbFullName As String) As Boolean
        Dim ObjCon As Object
        Dim ObjRs As Object
        ObjCon = Nothing
        ObjRs = Nothing
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ObjCon = CreateObject("ADODB.Connection")
                ObjRs = CreateObject("ADODB.Recordset")
                ObjCon.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & AStr_DbFullName)

                If ObjCon.State Then
                    ' A read-only, forward-only cursor is enough because only the presence of a
                    ' first row matters.
                    ObjRs.Open(AStr_Query, ObjCon, ScanConstants.CursorTypeEnum.adOpenForwardOnly, ScanConstants.LockTypeEnum.adLockReadOnly)
                    If ObjRs.State Then
                        HasData = Not ObjRs.EOF
                        ObjRs.Close()
                    End If
                    ObjCon.Close()
                End If

                mGlob.CloseRecordset(ObjRs, True)
                mGlob.CloseConnection(ObjCon)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                If mGlob.OpenDBConnectionEx(ObjCon, AStr_DbFullName) Then
                    If mGlob.OpenRecordsetEx(ObjCon, ObjRs, AStr_Query) Then

                        If ObjRs.State Then

                            HasData = Not ObjRs.EOF
                            mGlob.CloseRecordsetEx(ObjRs)
                        End If
                    End If
                    mGlob.CloseDBConnectionEx(ObjCon)
                End If
            End If
        Catch ex As Exception
            AppHelpers.WriteToLogFile(UserProfInfoObject.ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "HasData", "")
        Finally
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ObjCon = Nothing
                ObjRs = Nothing
            End If
            ' The SQL objects are closed again here so they are released even when an exception
            ' skipped the closes inside the Try block.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                mGlob.CloseRecordsetEx(ObjRs)
                mGlob.CloseDBConnectionEx(ObjCon)

            End If
        End Try
    End Function

    ''' <summary>
    ''' Fills objgrdview with the accounts stored for one server, matched on ServerName \\server.
    ''' strFilter is placed unquoted inside IN (...), so the caller must pass an already-quoted,
    ''' comma-separated list of account types; rows are ordered by name only when a filter is given.
    ''' On Error Resume Next skips any failing step, which can leave the grid without a data source.
    ''' </summary>
    Public Sub LoadAllAccountsListToListView_t(ByRef objgrdview As DataGridView, ByRef strServerName As String, ByRef strFilter As String, ByRef strDBName As String)
        On Error Resume Next
        Dim strQuery As String = String.Empty
        Dim objOLEDBAdapter As OleDb.OleDbDataAdapter
        Dim objOLEDBConnection As OleDb.OleDbConnection
        Dim objSQLConnection As SqlClient.SqlConnection
        Dim objDataSet As DataSet
        Dim objSQLDataAdapter As SqlClient.SqlDataAdapter
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            If mGlob.ISEmpty(strFilter) Then
                strQuery = "Select [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName] = " & mGlob.Quotes("\\" & strServerName)
            Else
                strQuery = "Select [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName] = " & mGlob.Quotes("\\" & strServerName) & " And [Account Type] in (" & strFilter & ") order by [Account Name]"
            End If
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            If mGlob.ISEmpty(strFilter) Then
                ' On SQL Server strDBName names the database inside a three-part table name; on
                ' Access it is the file path handed to OpenOLEDBConnection below.
                strQuery = "Select [Account Name],[Account Type],[ServerName] from [" & strDBName & "].dbo.[tblAllAccounts] where [ServerName] = " & mGlob.Quotes("\\" & strServerName)
            Else
                strQuery = "Select [Account Name],[Account Type],[ServerName] from [" & strDBName & "].dbo.[tblAllAccounts] where [ServerName] = " & mGlob.Quotes("\\" & strServerName) & " And [Account Type] in (" & strFilter & ") order by [Account Name]"
            End If
        End If
        objOLEDBConnection = Nothing
        objOLEDBAdapter = Nothing
        objSQLConnection = Nothing

        ' Cleared before loading so a failed load shows an empty grid rather than the previous
        ' server's rows.
        objgrdview.DataSource = Nothing
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            If AppHelpers.OpenOLEDBConnection(objOLEDBConnection, strDBName) Then
                objOLEDBAdapter = New OleDb.OleDbDataAdapter(strQuery, objOLEDBConnection)
                objDataSet = New DataSet
                objOLEDBAdapter.Fill(objDataSet, "ResultTable")
                objgrdview.DataSource = objDataSet.Tables("ResultTable")
            End If
            AppHelpers.CloseOLEDBConnection(objOLEDBConnection)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            ' The connection helper gets an empty argument; the query's three-part name selects
            ' the database.
            If mGlob.OpenSQLConnection(objSQLConnection, String.Empty) Then
                objSQLDataAdapter = New SqlClient.SqlDataAdapter(strQuery, objSQLConnection)
                objDataSet = New DataSet
                objSQLDataAdapter.Fill(objDataSet, "ResultTable")
                objgrdview.DataSource = objDataSet.Tables("ResultTable")
                objSQLDataAdapter = Nothing
            End If
            mGlob.CloseSQLConnection(objSQLConnection, False)
        End If
    End Sub

    ''' <summary>
    ''' Copies a grid row into a ListView item whose key and text are the account name in cell 0;
    ''' cell 1 becomes the second column's text and cell 2 its Tag. A cell holding Nothing makes
    ''' ToString throw, which the Catch logs.
    ''' </summary>
    Private Sub AddSelectedRowsToListView(ByRef objListView As ListView, ByRef objRow As DataGridViewRow)
        Try
            With objRow
                Dim objItem As ListViewItem = objListView.Items.Add(.Cells(0).Value.ToString(), .Cells(0).Value.ToString(), "")
                If objItem.SubItems.Count > 1 Then
                    'Row is being modified
                    objItem.SubItems(0).Text = .Cells(1).Value.ToString()
                    objItem.SubItems(0).Tag = .Cells(2).Value.ToString()
                Else
                    Dim objLvwSubItem As New ListViewItem.ListViewSubItem
                    objLvwSubItem.Text = .Cells(1).Value.ToString()
                    objLvwSubItem.Tag = .Cells(2).Value.ToString()
                    ' Inserting at index 1 places the sub-item in the second column, after index
                    ' 0, which holds the item's own text.
                    objItem.SubItems.Insert(1, objLvwSubItem)
                End If
            End With

        Catch ex As Exception
            AppHelpers.WriteToLogFile(UserProfInfoObject.ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "AddSelectedRowsToListView", String.Empty)
        End Try
    End Sub

    ''' <summary>
    ''' Looks up by item key, which AddSelectedRowsToListView sets to the account name. An empty
    ''' name returns False, and On Error Resume Next turns any failure into False as well.
    ''' </summary>
    Public Function ListItemPresent(ByVal objListView As ListView, ByVal strAccountName As String) As Boolean
        On Error Resume Next
        Dim blnIsPresent As Boolean
        Dim objLvwItem As New ListViewItem

        If Not mGlob.ISEmpty(strAccountName) Then
            Err.Clear()
            blnIsPresent = objListView.Items.ContainsKey(strAccountName)
            If blnIsPresent = True Then
                ListItemPresent = True
            End If
        End If
    End Function

    ''' <summary>
    ''' Scans every cell of every row, not just the name column, and compares case-insensitively
    ''' after removing an (All Shares) suffix. Example: a cell holding CORP\Admins (All Shares) is
    ''' split at the opening parenthesis and trimmed to CORP\Admins, which matches corp\admins. An
    ''' empty name returns False. The add methods call it to keep each account name once in the
    ''' grid.
    ''' </summary>
    Public Function ListItemPresentBR(ByRef objListView As DataGridView, ByRef strAccountName As String) As Boolean
        On Error Resume Next
        Dim blnIsPresent As Boolean

        If Not mGlob.ISEmpty(strAccountName) Then
            Err.Clear()
            Dim intRowCount, intColumnCount As Integer
            Dim arrValue() As String
            Dim objTemp As String
            For intRowCount = 0 To objListView.Rows.Count - 1
                For intColumnCount = 0 To objListView.ColumnCount - 1
                    ' Cells without a value are skipped, so ToString below is not called on
                    ' Nothing.
                    If Not objListView.Rows(intRowCount).Cells(intColumnCount).Value = Nothing Then
                        objTemp = objListView.Rows(intRowCount).Cells(intColumnCount).Value.ToString
                        If objListView.Rows(intRowCount).Cells(intColumnCount).Value.ToString.Contains(" (All Shares)") Then
                            arrValue = objTemp.Split(CChar("("))
                            objTemp = arrValue(0).Trim
                        End If

                        ' The loop does not stop on a match; later cells are still compared, but
                        ' once the result is True it stays True.
                        blnIsPresent = String.Equals(objTemp, strAccountName, StringComparison.InvariantCultureIgnoreCase)
                        If blnIsPresent = True Then
                            ListItemPresentBR = True
                        End If
                    End If
                Next intColumnCount
            Next intRowCount
        End If
    End Function

    Private Sub PerformRemove(ByRef objListView As ListView, ByRef intIndex As Integer)
        objListView.Items.RemoveAt(intIndex)
    End Sub
    ''' <summary>
    ''' Removes the ListView's selected items, then selects the item now at the last removed index,
    ''' or the one before it when that index is past the end. Example: with five items and the last
    ''' one, index 4, removed, four remain and index 3 is selected. The parameter hides the form's
    ''' grid of the same name.
    ''' </summary>
    Public Sub RemoveListItem(ByRef grdSelectedAccounts As ListView)
        Dim lvItem As ListViewItem
        Dim intIndex As Integer = 0
        Try
            If grdSelectedAccounts.SelectedItems.Count > 0 Then
                For Each lvItem In grdSelectedAccounts.SelectedItems
                    intIndex = lvItem.Index
                    grdSelectedAccounts.Items.Remove(lvItem)
                Next lvItem
            End If

            If grdSelectedAccounts.Items.Count > 0 Then
                If intIndex <> -1 Then
                    'If Account not in the last row
                    If intIndex < grdSelectedAccounts.Items.Count Then
                        grdSelectedAccounts.Items(intIndex).Selected = True
                    Else
                        grdSelectedAccounts.Items(intIndex - 1).Selected = True
                    End If
                Else
                    'Account in the last row
                    grdSelectedAccounts.Items(grdSelectedAccounts.Items.Count - 1).Selected = True
                End If
            End If
            'Disable Remove button if last account is removed
            cmdRemoveAccntFromList.Enabled = grdSelectedAccounts.Items.Count > 0
        Catch ex As Exception
            ' If removal fails, the last remaining item is selected so the list still has a
            ' selection.
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "RemoveListItem")
            If grdSelectedAccounts.Items.Count > 0 Then
                'Account in the last row
                grdSelectedAccounts.Items(grdSelectedAccounts.Items.Count - 1).Selected = True
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Leaving the page needs no cleanup; the grid keeps its rows for a later Save.
    ''' </summary>
    Public Overrides Sub Deactivate()
    End Sub

    ''' <summary>
    ''' The grid is copied into the profile object first, so the base Save runs with the current
    ''' profile name and account list.
    ''' </summary>
    Public Overrides Sub [Save]()
        StoreSelectedAccounts()
        MyBase.Save()
    End Sub

    ''' <summary>
    ''' Adds the trimmed text-box entry when it passes IsValidAccountNameForPermissionReport and is
    ''' not already in the grid. Example: CORP\Sales is added with an empty type, Sales alone shows
    ''' the format tooltip, and a second CORP\Sales shows the already-exists tooltip. Afterwards the
    ''' Remove button follows whether any rows exist, and focus returns to the text box. Pressing
    ''' Enter in that box runs this same handler.
    ''' </summary>
    Private Sub cmdAddAccount_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAddAccount.Click
        Dim blnValidAccount As Boolean
        Dim intIndex As Integer
        Dim strAccountName As String = String.Empty
        Try

            strAccountName = Trim(txtSpecifyAccountName.Text)
            If Not String.IsNullOrEmpty(strAccountName) Then
                ' Blank input skips validation and leaves blnValidAccount False, so it gets the
                ' invalid-format tooltip.
                blnValidAccount = IsValidAccountNameForPermissionReport(strAccountName)
            End If
            If blnValidAccount = True Then
                If ListItemPresentBR(grdSelectedAccounts, strAccountName) = False Then
                    intIndex = grdSelectedAccounts.Rows.Add()
                    grdSelectedAccounts.Rows(intIndex).Cells(0).Value = strAccountName
                    ' Typed accounts get an empty type and no Tag; StoreSelectedAccounts saves
                    ' such rows with an empty list.
                    grdSelectedAccounts.Rows(intIndex).Cells(1).Value = ""
                    ' Column 2 holds the Remove link text; the blue underlined style makes it look
                    ' like a link, and the CellClick handler removes the row when this cell is
                    ' clicked.
                    grdSelectedAccounts.Rows(intIndex).Cells(2).Value = "Remove"
                    grdSelectedAccounts.Rows(intIndex).Cells(2).Style.ForeColor = System.Drawing.Color.Blue
                    grdSelectedAccounts.Rows(intIndex).Cells(2).Style.Font = New System.Drawing.Font("Microsoft Sans Serif", 8, System.Drawing.FontStyle.Underline)
                    grdSelectedAccounts.ClearSelection()
                    txtSpecifyAccountName.Text = String.Empty
                Else
                    ShowTooltip(mGlob.Quotes(strAccountName) & " already exists in the list.", txtSpecifyAccountName, "Pelvera NTFS Security Management Suite", ToolTipIcon.Info)
                    ShowTooltip(mGlob.Quotes(strAccountName) & " already exists in the list.", txtSpecifyAccountName, "Pelvera NTFS Security Management Suite", ToolTipIcon.Info)
                End If
            Else
                ShowTooltip("Enter a valid account name in Domain Name\Account Name format.", txtSpecifyAccountName, "Pelvera NTFS Security Management Suite", ToolTipIcon.Info)
                ShowTooltip("Enter a valid account name in Domain Name\Account Name format.", txtSpecifyAccountName, "Pelvera NTFS Security Management Suite", ToolTipIcon.Info)
            End If
            'Enable Remove button if items are available in Selected List
            If grdSelectedAccounts.Rows.Count > 0 Then
                cmdRemoveAccntFromList.Enabled = True
                ' ClearSelection above already deselected the rows; this keeps the first row
                ' unselected after the add as well.
                grdSelectedAccounts.Rows(0).Selected = False
            Else
                cmdRemoveAccntFromList.Enabled = False
            End If
            If txtSpecifyAccountName.Enabled = True Then
                txtSpecifyAccountName.Focus()
            End If
        Catch ex As Exception
            AppHelpers.WriteToLogFile(UserProfInfoObject.ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "cmdAddAccount_Click", String.Empty)
        End Try

    End Sub

    ''' <summary>
    ''' Accepts only the Domain\Account form. The trimmed name needs exactly one backslash that is
    ''' neither first nor last, no space beside it, an account part other than a dot, none of the
    ''' characters in HasInvalidAccountNameChars, and differing domain and account parts. Examples:
    ''' CORP\Sales passes; \Sales, CORP\, CORP \Sales, A\B\C, CORP\., CORP\Sa+les and CORP\CORP
    ''' fail. Any exception is logged and gives False.
    ''' </summary>
    Public Function IsValidAccountName(ByVal strAccountName As String) As Boolean
        Try
            IsValidAccountName = False
            Dim strDominName, strServerName, strAccntNameWithDomain As String
            Dim strTempAccntName As String = Trim(strAccountName)
            Dim colIndex As Short
            'Check if the user has not provided domain name at all
            colIndex = CShort(strTempAccntName.IndexOf("\"))
            If (Not String.IsNullOrEmpty(strTempAccntName)) AndAlso (colIndex > 0) AndAlso (colIndex <> strTempAccntName.Length - 1) Then
                strDominName = strTempAccntName.Substring(0, colIndex)
                strServerName = strTempAccntName.Substring(colIndex + 1)
                If (Not strDominName.EndsWith(Space(1))) AndAlso (Not strServerName.StartsWith(Space(1))) Then
                    strAccntNameWithDomain = Trim(strDominName) & "\" & Trim(strServerName)
                    'And make sure the string doesnt contain more '\'
                    If strAccntNameWithDomain.IndexOf("\") = strAccntNameWithDomain.LastIndexOf("\") Then
                        If strAccntNameWithDomain.Substring(strAccntNameWithDomain.IndexOf("\") + 1) <> "." Then
                            If HasInvalidAccountNameChars(strAccntNameWithDomain) = False Then
                                ' Mid$ up to the first backslash gives the domain and Mid$ after
                                ' the last gives the account, so a name like CORP\CORP, with equal
                                ' parts, is rejected.
                                If Not (Mid$(strAccntNameWithDomain, 1, InStr(1, strAccntNameWithDomain, "\") - 1) = Mid$(strAccntNameWithDomain, InStrRev(strAccntNameWithDomain, "\") + 1)) Then
                                    Return True
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            AppHelpers.WriteToLogFile(UserProfInfoObject.ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "IsValidAccountNamer", String.Empty)
            IsValidAccountName = False
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Returns True when the name contains any of / " [ ] : | &lt; &gt; + = ; , ? * @. The
    ''' backslash is not in the set, so the Domain\Account separator passes. A Nothing argument
    ''' throws, is logged and yields False.
    ''' </summary>
    Public Function HasInvalidAccountNameChars(ByVal strAccountName As String) As Boolean
        Try
            'http://technet.microsoft.com/en-us/library/bb726984.aspx
            HasInvalidAccountNameChars = False
            If strAccountName.IndexOfAny(New Char() {"/"c, Chr(34), "["c, "]"c, ":"c, "|"c, "<"c, ">"c, "+"c, "="c, ";"c, ","c, "?"c, "*"c, "@"c}) = -1 Then
                HasInvalidAccountNameChars = False
            Else
                HasInvalidAccountNameChars = True
            End If

        Catch ex As Exception
            AppHelpers.WriteToLogFile(UserProfInfoObject.ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "HasInvalidAccountNameChars", String.Empty)
        End Try
    End Function

    ''' <summary>
    ''' Rewrites UserProfInfoObject from the grid: the trimmed profile name, then one
    ''' SelectedUserAccounts entry per distinct name in column 0. Rows with a type store the list
    ''' [type, row Tag]; typed-in rows with no type store an empty list. Example: a row CORP\Sales
    ''' with type Group and Tag FS01 becomes CORP\Sales mapped to [Group, FS01]. LoadSelectedItems
    ''' reads these lists back in the same order.
    ''' </summary>
    Public Sub StoreSelectedAccounts()
        Try
            Dim row As DataGridViewRow
            UserProfInfoObject.ProfileName = txtProfileName.Text.Trim
            ' Cleared first so accounts removed from the grid do not survive in the profile.
            UserProfInfoObject.SelectedUserAccounts.Clear()
            If grdSelectedAccounts.Rows.Count > 0 Then

                For Each row In grdSelectedAccounts.Rows
                    ' When a name appears in more than one row, the first row's values are kept.
                    If UserProfInfoObject.SelectedUserAccounts.ContainsKey(CType(row.Cells(0).Value, String)) = False Then
                        If Not String.IsNullOrEmpty(CType(row.Cells(1).Value, String)) Then
                            Dim objList As New List(Of String)
                            objList.Add(CType(row.Cells(1).Value, String))
                            objList.Add(CType(row.Tag, String))
                            UserProfInfoObject.SelectedUserAccounts.Add(CType(row.Cells(0).Value, String), objList)
                            objList = Nothing
                        Else
                            Dim objList1 As New List(Of String)
                            UserProfInfoObject.SelectedUserAccounts.Add(CType(row.Cells(0).Value, String), objList1)
                        End If
                    End If
                Next row
            End If

        Catch ex As Exception
            AppHelpers.WriteToLogFile(UserProfInfoObject.ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "StoreSelectedAccounts", String.Empty)
        End Try
    End Sub

    'Initialize grid controls
    Public Sub InitializeItems()

        ' No user-add row, so Rows.Count is the account count used by Validate and the
        ' Remove-button logic; read-only so cells change only through code and the Remove cell
        ' acts as a link.
        grdSelectedAccounts.AllowUserToAddRows = False
        grdSelectedAccounts.AllowUserToResizeRows = False
        grdSelectedAccounts.ReadOnly = True
        grdSelectedAccounts.RowHeadersVisible = False

        ' Rows and columns are rebuilt from scratch, so calling this again, as Load does, empties
        ' the grid. Other methods address the columns by index 0, 1 and 2, so this order must
        ' stay.
        grdSelectedAccounts.Rows.Clear()
        grdSelectedAccounts.Columns.Clear()
        grdSelectedAccounts.Columns.Add("Account Name", "Account Name")
        grdSelectedAccounts.Columns.Add("Account Type", "Account Type")
        grdSelectedAccounts.Columns.Add("Remove", "Remove")
        grdSelectedAccounts.Columns(2).Width = 75
    End Sub

    ''' <summary>
    ''' Counts rows in strTableName, optionally filtered by strCondition, returning 0 when the
    ''' connection does not open or no row comes back, and -1 after a runtime error. strCondition is
    ''' appended raw after Where. The error handler logs only when a log file name is set, then
    ''' resumes at L0 for cleanup.
    ''' </summary>
    Public Function GetRecordCount(ByVal strTableName As String, ByVal strDatabase As String, Optional ByVal strCondition As String = "") As Integer
        On Error GoTo L1
        Dim blnOpenOK As Boolean
        Dim objSQLRecordset, objSQLConnection As Object
        Dim intRecCount As Integer
        objSQLConnection = Nothing
        objSQLRecordset = Nothing
        blnOpenOK = False
        Dim DeleteFlag As Boolean = False
        intRecCount = 0
        ' Access opens strDatabase as a file through mGlob.OpenConnection; other backends go
        ' through mGlob.OpenDBConnectionEx.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            blnOpenOK = mGlob.OpenConnection(objSQLConnection, strDatabase)
        Else
            blnOpenOK = mGlob.OpenDBConnectionEx(objSQLConnection, strDatabase)
        End If

        If blnOpenOK = True Then
            ' Example: table [tblUserSavedProfiles] with condition [Profile Name]= and a quoted
            ' name runs Select distinct count(*) as Field1 from [tblUserSavedProfiles] Where
            ' [Profile Name]= followed by that quoted name.
            objSQLRecordset = objSQLConnection.Execute("Select distinct count(*) as Field1 from " & strTableName & IIf(Len(strCondition) > 0, " Where " & strCondition, ""))
            If Not objSQLRecordset Is Nothing Then
                If objSQLRecordset.State Then
                    If Not objSQLRecordset.EOF Then
                        ' count(*) yields a single row, so Field1 carries the count; the EOF test
                        ' covers a recordset that comes back empty anyway.
                        intRecCount = CInt(objSQLRecordset("Field1").Value)

                    End If
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        mGlob.CloseRecordset(objSQLRecordset, True)
                    Else
                        mGlob.CloseRecordsetEx(objSQLRecordset)
                    End If
                End If
            End If

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                mGlob.CloseConnection(objSQLConnection)
            Else
                mGlob.CloseDBConnectionEx(objSQLConnection)
            End If
        End If
' Reached both after the normal path and through Resume L0 from the handler; the repeated closes
' let the error path release what it left open.
L0:
        GetRecordCount = intRecCount

        If Not objSQLConnection Is Nothing Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                mGlob.CloseConnection(objSQLConnection)
            Else
                mGlob.CloseDBConnectionEx(objSQLConnection)
            End If
        End If
        If Not objSQLConnection Is Nothing Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                mGlob.CloseRecordset(objSQLRecordset, True)
            Else
                mGlob.CloseRecordsetEx(objSQLRecordset)
            End If
        End If
        Exit Function
L1:
        If Not mGlob.ISEmpty(UserProfInfoObject.ErrorLogFileName) Then AppHelpers.WriteToLogFile(UserProfInfoObject.ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "GetRecordCount", Nothing)
        ' -1 marks failure; IsSavedProfileExists treats any nonzero count as an existing profile,
        ' so a failed lookup is reported to the user as a duplicate name.
        intRecCount = -1
        Resume L0
    End Function

    ''' <summary>
    ''' Counts saved profiles whose Profile Name equals strProfileName, in tblUserSavedProfiles on
    ''' Access or the prefixed SCPRUSERtblUserSavedProfiles table on SQL Server. Validate passes
    ''' UserProfInfoObject.DatabasePath as strDbNAme.
    ''' </summary>
    Private Function IsSavedProfileExists(ByVal strDbNAme As String, ByVal strProfileName As String) As Boolean
        Dim IsProfExists As Boolean
        Dim strQuery As String = String.Empty
        Dim strTablename As String = String.Empty
        Try
            strQuery = "[Profile Name]=" & mGlob.Quotes(strProfileName)
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                strTablename = "[tblUserSavedProfiles]"
            Else
                strTablename = "[" & ADConnectionManager.GetSQLTablesName & "SCPRUSERtblUserSavedProfiles]"
            End If
            If GetRecordCount(strTablename, strDbNAme, strQuery) <> 0 Then
                IsProfExists = True
            Else
                IsProfExists = False
            End If

        Catch ex As Exception
            AppHelpers.WriteToLogFile(UserProfInfoObject.ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "IsSavedProfileExists", Nothing)
        End Try
        Return IsProfExists
    End Function

    ''' <summary>
    ''' Only OperationMode 1 rebuilds the grid from UserProfInfoObject.SelectedUserAccounts and
    ''' locks the profile name; in other modes the grid keeps whatever it already holds. The base
    ''' Load runs in both cases unless an exception is logged first.
    ''' </summary>
    Public Overrides Sub Load()
        Try
            If UserProfInfoObject.OperationMode = 1 Then
                'Reinitialize view and load the view
                InitializeItems()
                grdSelectedAccounts.Rows.Clear()
                For Each sKey As String In UserProfInfoObject.SelectedUserAccounts.Keys
                    Dim objList As New List(Of String)
                    ' TryGetValue replaces objList with the stored list for this key, so the new
                    ' list created above is only a placeholder.
                    UserProfInfoObject.SelectedUserAccounts.TryGetValue(sKey, objList)
                    LoadSelectedItems(grdSelectedAccounts, sKey, objList)
                Next
                txtProfileName.ReadOnly = True
                ' A read-only TextBox is drawn with the control background by default; setting
                ' White keeps the name box white while it is locked.
                txtProfileName.BackColor = Color.White
                txtProfileName.Text = UserProfInfoObject.ProfileName
            End If

            MyBase.Load()
        Catch ex As Exception
            AppHelpers.WriteToLogFile(UserProfInfoObject.ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "Load", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' strAccounType holds the type for cell 1, then the value for the row Tag. StoreSelectedAccounts
    ''' keeps a typed-in account with an empty list; its row then gets an empty type and no Tag, as
    ''' cmdAddAccount_Click adds it. Names already present in the grid are skipped.
    ''' </summary>
    Public Sub LoadSelectedItems(ByRef objlistview As DataGridView, ByRef strAccountName As String, ByVal strAccounType As List(Of String))
        Try
            If ListItemPresentBR(objlistview, strAccountName) = False Then
                Dim intRow As Integer = objlistview.Rows.Add()
                objlistview.Rows(intRow).Cells(0).Value = strAccountName
                objlistview.Rows(intRow).Cells(1).Value = If(strAccounType.Count > 0, strAccounType(0).ToString, "")
                objlistview.Rows(intRow).Cells(2).Value = "Remove"
                objlistview.Rows(intRow).Cells(2).Style.ForeColor = System.Drawing.Color.Blue
                objlistview.Rows(intRow).Cells(2).Style.Font = New System.Drawing.Font("Microsoft Sans Serif", 8, System.Drawing.FontStyle.Underline)
                If strAccounType.Count > 1 Then objlistview.Rows(intRow).Tag = strAccounType(1).ToString
                objlistview.ClearSelection()
            End If
        Catch ex As Exception
            AppHelpers.WriteToLogFile(UserProfInfoObject.ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "LoadSelectedItems", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Enter in the focused box runs the Add button's handler directly, with a placeholder sender
    ''' and empty event arguments, which that handler does not read.
    ''' </summary>
    Private Sub txtSpecifyAccountName_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtSpecifyAccountName.KeyDown
        Try
            If e.KeyCode = Keys.Enter AndAlso txtSpecifyAccountName.Focused = True Then
                cmdAddAccount_Click(New Object, New System.EventArgs)
            End If
        Catch ex As Exception
            AppHelpers.WriteToLogFile(UserProfInfoObject.ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "txtSpecifyAccountName_KeyDown", Nothing)
        End Try
    End Sub
    Private Sub txtFind_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Try

            If e.KeyCode = Keys.Enter Then
            End If
        Catch ex As Exception
            AppHelpers.WriteToLogFile(UserProfInfoObject.ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "txtFind_KeyDown", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the account-source dialog; on OK, button index 0 picks its server user-list tree and
    ''' index 1 its scan-profile tree, then the CollectUsers process gathers checked accounts from
    ''' that tree. The Remove button and the first-row selection are refreshed afterwards whether or
    ''' not OK was pressed.
    ''' </summary>
    Private Sub cmdBrowse_Click_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBrowse.Click
        Dim frmAccLoadDlg1 As frmAccLoadDlg = New frmAccLoadDlg
        Dim dlgPermRepResult As DialogResult = New DialogResult

        Try
            dlgPermRepResult = frmAccLoadDlg1.ShowDialog
            If dlgPermRepResult = Windows.Forms.DialogResult.OK Then

                If frmAccLoadDlg1.SelectedButtonIndex = 0 Then
                    trvServers = frmAccLoadDlg1.tvwUserListServers
                ElseIf frmAccLoadDlg1.SelectedButtonIndex = 1 Then
                    trvServers = frmAccLoadDlg1.tvwScanProfiles
                End If

                ' CollectUsers is the process name that objStatusUpdater_ProcessStart switches on.
                objStatusUpdater.StartProcess(Nothing, "CollectUsers", Nothing)
            End If

            frmAccLoadDlg1 = Nothing
            'Enable Remove button if items are available in Selected List
            If grdSelectedAccounts.Rows.Count > 0 Then
                cmdRemoveAccntFromList.Enabled = True
                grdSelectedAccounts.Rows(0).Selected = True
            Else
                cmdRemoveAccntFromList.Enabled = False
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cmdBrowse_Click_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Walks the tree's top-level nodes, adding each checked account node straight to the grid, and
    ''' calls SearchSharesSubNodesUsers on every node to handle its descendants. A node counts when
    ''' its ImageKey is checked1, its Tag is not server or scanserver, and the Tag starts with the
    ''' marker prefix. CollectSelectedUsers1 is the variant used by the CollectUsers process, which
    ''' collects into dctAccount instead.
    ''' </summary>
    Public Sub CollectSelectedUsers(ByRef trvShareFolder As System.Windows.Forms.TreeView, ByVal blnIsCanelled As Boolean, ByVal blnCollect As Boolean)
        Dim tvNode As System.Windows.Forms.TreeNode
        Dim strValue As String = String.Empty
        Dim blnExists As Boolean = False
        Dim lngCounter As Integer = 0

        Dim strPresentServer As String = String.Empty
        Try
            For Each tvNode In trvShareFolder.Nodes
                'During collect share operation, if give only selected flag will be true.
                If Not tvNode Is Nothing And tvNode.ImageKey = "checked1" And Not (tvNode.Tag = "server" Or tvNode.Tag = "scanserver") Then
                    strPresentServer = CStr(tvNode.Tag)
                End If
                If tvNode.ImageKey = "checked1" And Not (tvNode.Tag = "server" Or tvNode.Tag = "scanserver") Then
                    strValue = CStr(tvNode.Tag)
                    Dim FolderName As String
                    ' The tag with the marker prefix removed and trimmed becomes the Account Type
                    ' cell, and the parent node's text becomes the row Tag.
                    FolderName = strValue.Replace("*$^&@", "").Trim
                    If blnIsCanelled = False AndAlso Not String.IsNullOrEmpty(strValue) AndAlso strValue.StartsWith("*$^&@") Then
                        ' Account nodes are expected to have a parent; a marked top-level node has
                        ' none, and the resulting exception ends the whole walk through the Catch.
                        AddAccountsToGrid(grdSelectedAccounts, tvNode.Text, FolderName, tvNode.Parent.Text) 'For User
                    End If
                End If
                SearchSharesSubNodesUsers(tvNode, blnIsCanelled, blnCollect) 'To Check Node and Sub Nodes
            Next tvNode
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CollectSelectedUsers")
        End Try
    End Sub

    ''' <summary>
    ''' Handles one node and its subtree: a marked account node goes to the grid, and a checked node
    ''' tagged UserList loads the saved profile named by its text and adds all of its accounts.
    ''' Children are checked in the loop below and again when the recursive call reaches them; the
    ''' grid's duplicate check keeps each name once.
    ''' </summary>
    Public Sub SearchSharesSubNodesUsers(ByRef PresentNode As System.Windows.Forms.TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)
        Dim tnod As System.Windows.Forms.TreeNode

        Dim strValue As String = String.Empty
        Dim strPresentServer As String = String.Empty
        Dim blnPresent As Boolean = False
        Dim lngCounter As Integer = 0
        ' Created fresh for each call; GetSavedUserAccounts fills it by reference before
        ' AddAccountsFromProfile reads it.
        Dim dctScanProfiles As New Dictionary(Of String, List(Of String))
        Try

            If Not PresentNode Is Nothing And PresentNode.ImageKey = "checked1" And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                strPresentServer = CStr(PresentNode.Tag)
            End If
            If PresentNode.ImageKey = "checked1" And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                strValue = CStr(PresentNode.Tag)
            End If
            Dim NodeServer As String
            NodeServer = strValue.Replace("*$^&@", "").Trim
            If blnIsCancelled = False AndAlso Not String.IsNullOrEmpty(strValue) AndAlso strValue.StartsWith("*$^&@") Then
                AddAccountsToGrid(grdSelectedAccounts, PresentNode.Text, NodeServer, PresentNode.Parent.Text) 'For User
            ElseIf blnIsCancelled = False AndAlso Not String.IsNullOrEmpty(strValue) AndAlso PresentNode.Tag = "UserList" Then
                GetSavedUserAccounts(PresentNode.Text, dctScanProfiles)
                AddAccountsFromProfile(grdSelectedAccounts, dctScanProfiles)
            End If
            If PresentNode.Nodes.Count > 0 Then
                For Each tnod In PresentNode.Nodes
                    If Not tnod Is Nothing Then
                        strPresentServer = String.Empty
                        strPresentServer = CStr(tnod.Tag)
                        strValue = String.Empty
                        If tnod.ImageKey = "checked1" And Not (tnod.Tag = "server" Or tnod.Tag = "scanserver") Then
                            strValue = CStr(tnod.Tag)
                            Dim FolderName As String
                            FolderName = strValue.Replace("*$^&@", "").Trim
                            If blnIsCancelled = False AndAlso Not String.IsNullOrEmpty(strValue) AndAlso strValue.StartsWith("*$^&@") Then
                                AddAccountsToGrid(grdSelectedAccounts, tnod.Text, FolderName, tnod.Parent.Text) 'For User
                            End If
                        End If
                    End If
                    ' Recurses into every child whether or not it is checked, so marked nodes are
                    ' found at any depth, even under unchecked parents.
                    SearchSharesSubNodesUsers(tnod, blnIsCancelled, blnCollect) 'To handle sub nodes
                Next
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SearchSharesSubNodes")
        End Try
    End Sub

    'Add accounts to Selected Accounts grid.
    Private Sub AddAccountsToGrid(ByRef objgrdview As DataGridView, ByRef strNode As String, ByRef strobjfolder As String, ByVal strServer As String)
        Try
            ' The name is checked against the form's grid; when it is new, the row is added and
            ' then selected as the last row.
            If ListItemPresentBR(grdSelectedAccounts, strNode) = False Then
                AddSelectedAccountToSelectedGridView(grdSelectedAccounts, strNode, strobjfolder, strServer)
                grdSelectedAccounts.Rows(grdSelectedAccounts.Rows.Count - 1).Selected = True
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AddCollectedUsersToListview")
        End Try
    End Sub

    'Add accounts to Selected Accounts grid.
    Private Sub AddSelectedAccountToSelectedGridView(ByRef objgrdview As DataGridView, ByVal strParent As String, ByVal strobjfolder As String, ByVal strServer As String)
        Dim objGrid As DataGridView = objgrdview
        Dim intIndex As Integer

        ' Off the grid's owning thread, Invoke runs the row creation on that thread and waits for
        ' it, so intIndex is set before Invoke returns.
        If objgrdview.InvokeRequired Then
            objgrdview.Invoke(New MethodInvoker(Sub()
                                                    intIndex = objGrid.Rows.Add()
                                                    objGrid.Rows(intIndex).Cells(0).Value = strParent
                                                    objGrid.Rows(intIndex).Cells(1).Value = strobjfolder
                                                    objGrid.Rows(intIndex).Cells(2).Value = "Remove"
                                                    objGrid.Rows(intIndex).Cells(2).Style.ForeColor = System.Drawing.Color.Blue
                                                    objGrid.Rows(intIndex).Cells(2).Style.Font = New System.Drawing.Font("Microsoft Sans Serif", 8, System.Drawing.FontStyle.Underline)
                                                    objGrid.Rows(intIndex).Tag = strServer
                                                    objGrid.ClearSelection()

                                                End Sub))
        Else
            ' On the owning thread the Remove cell gets its text but not the blue underlined style
            ' that the other branch applies.
            intIndex = objgrdview.Rows.Add()
            objgrdview.Rows(intIndex).Cells(0).Value = strParent
            objgrdview.Rows(intIndex).Cells(1).Value = strobjfolder
            objgrdview.Rows(intIndex).Cells(2).Value = "Remove"

            objgrdview.Rows(intIndex).Tag = strServer
            objgrdview.ClearSelection()
        End If
    End Sub

    Private Sub lblSelectedAccounts_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblSelectedAccounts.Click

    End Sub

    Private Sub txtSpecifyAccountName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSpecifyAccountName.TextChanged

    End Sub
    ''' <summary>
    ''' Bare well-known names such as Everyone or Authenticated Users are accepted without a domain;
    ''' anything else must pass the same Domain\Account rules as IsValidAccountName. Example:
    ''' Everyone passes here although IsValidAccountName rejects it. IsWellKnownSID sees the
    ''' untrimmed text, while the domain checks use the trimmed copy.
    ''' </summary>
    Public Function IsValidAccountNameForPermissionReport(ByVal strAccountName As String) As Boolean
        Try
            IsValidAccountNameForPermissionReport = False

            Dim strDomainName, strServerName, strAccntNameWithDomain As String
            Dim strTempAccntName As String = Trim(strAccountName)
            Dim colIndex As Short
            If Not IsWellKnownSID(strAccountName) Then
                'Check if the user has not provided domain name at all
                colIndex = CShort(strTempAccntName.IndexOf("\"))
                If (Not String.IsNullOrEmpty(strTempAccntName)) AndAlso (colIndex > 0) AndAlso (colIndex <> strTempAccntName.Length - 1) Then
                    strDomainName = strTempAccntName.Substring(0, colIndex)
                    strServerName = strTempAccntName.Substring(colIndex + 1)
                    If (Not strDomainName.EndsWith(Space(1))) AndAlso (Not strServerName.StartsWith(Space(1))) Then
                        strAccntNameWithDomain = Trim(strDomainName) & "\" & Trim(strServerName)
                        'And make sure the string doesnt contain more '\'
                        If strAccntNameWithDomain.IndexOf("\") = strAccntNameWithDomain.LastIndexOf("\") Then
                            If strAccntNameWithDomain.Substring(strAccntNameWithDomain.IndexOf("\") + 1) <> "." Then
                                If HasInvalidAccountNameChars(strAccntNameWithDomain) = False Then
                                    If Not (Mid$(strAccntNameWithDomain, 1, InStr(1, strAccntNameWithDomain, "\") - 1) = Mid$(strAccntNameWithDomain, InStrRev(strAccntNameWithDomain, "\") + 1)) Then
                                        Return True
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            Else
                Return True
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "IsValidAccountNameForPermisionsReports")
            IsValidAccountNameForPermissionReport = False
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Exact, case-insensitive comparison against a fixed list of well-known principal names with
    ''' no domain part, so everyone matches here, while NT AUTHORITY\SYSTEM does not match and goes
    ''' through the Domain\Account rules instead.
    ''' </summary>
    Public Function IsWellKnownSID(ByVal InputName As String) As Boolean
        Dim IsWellKnwnSID As Boolean = False
        Try
            'http://technet.microsoft.com/en-us/library/bb726984.aspx
            If String.Equals(InputName, "Everyone", StringComparison.InvariantCultureIgnoreCase) Then
                IsWellKnwnSID = True
            ElseIf String.Equals(InputName, "Null Authority", StringComparison.InvariantCultureIgnoreCase) Then
                IsWellKnwnSID = True
            ElseIf String.Equals(InputName, "Nobody", StringComparison.InvariantCultureIgnoreCase) Then
                IsWellKnwnSID = True
            ElseIf String.Equals(InputName, "World Authority", StringComparison.InvariantCultureIgnoreCase) Then
                IsWellKnwnSID = True
            ElseIf String.Equals(InputName, "Local Authority", StringComparison.InvariantCultureIgnoreCase) Then
                IsWellKnwnSID = True
            ElseIf String.Equals(InputName, "Local", StringComparison.InvariantCultureIgnoreCase) Then
                IsWellKnwnSID = True
            ElseIf String.Equals(InputName, "Console Logon", StringComparison.InvariantCultureIgnoreCase) Then
                IsWellKnwnSID = True
            ElseIf String.Equals(InputName, "Creator Authority", StringComparison.InvariantCultureIgnoreCase) Then
                IsWellKnwnSID = True
            ElseIf String.Equals(InputName, "Creator Owner", StringComparison.InvariantCultureIgnoreCase) Then
                IsWellKnwnSID = True
            ElseIf String.Equals(InputName, "Creator Group", StringComparison.InvariantCultureIgnoreCase) Then
                IsWellKnwnSID = True
            ElseIf String.Equals(InputName, "Creator Owner Server", StringComparison.InvariantCultureIgnoreCase) Then
                IsWellKnwnSID = True
            ElseIf String.Equals(InputName, "Creator Group Server", StringComparison.InvariantCultureIgnoreCase) Then
                IsWellKnwnSID = True
            ElseIf String.Equals(InputName, "Owner Rights", StringComparison.InvariantCultureIgnoreCase) Then
                IsWellKnwnSID = True
            ElseIf String.Equals(InputName, "Non-unique Authority", StringComparison.InvariantCultureIgnoreCase) Then
                IsWellKnwnSID = True
            ElseIf String.Equals(InputName, "NT Authority", StringComparison.InvariantCultureIgnoreCase) Then
                IsWellKnwnSID = True
            ElseIf String.Equals(InputName, "Dialup", StringComparison.InvariantCultureIgnoreCase) Then
                IsWellKnwnSID = True
            ElseIf String.Equals(InputName, "Network", StringComparison.InvariantCultureIgnoreCase) Then
                IsWellKnwnSID = True
            ElseIf String.Equals(InputName, "Batch", StringComparison.InvariantCultureIgnoreCase) Then
                IsWellKnwnSID = True
            ElseIf String.Equals(InputName, "Interactive", StringComparison.InvariantCultureIgnoreCase) Then
                IsWellKnwnSID = True
            ElseIf String.Equals(InputName, "Logon Session", StringComparison.InvariantCultureIgnoreCase) Then
                IsWellKnwnSID = True
            ElseIf String.Equals(InputName, "Service", StringComparison.InvariantCultureIgnoreCase) Then
                IsWellKnwnSID = True
            ElseIf String.Equals(InputName, "Anonymous", StringComparison.InvariantCultureIgnoreCase) Then
                IsWellKnwnSID = True
            ElseIf String.Equals(InputName, "Proxy", StringComparison.InvariantCultureIgnoreCase) Then 'Win2000, NT Only
                IsWellKnwnSID = True
            ElseIf String.Equals(InputName, "Principal Self", StringComparison.InvariantCultureIgnoreCase) Then
                IsWellKnwnSID = True
            ElseIf String.Equals(InputName, "Authenticated Users", StringComparison.InvariantCultureIgnoreCase) Then 'NT
                IsWellKnwnSID = True
            ElseIf String.Equals(InputName, "Restricted Code", StringComparison.InvariantCultureIgnoreCase) Then 'Win2003 or higher only
                IsWellKnwnSID = True
            ElseIf String.Equals(InputName, "Terminal Server Users", StringComparison.InvariantCultureIgnoreCase) Then 'Win2003 or higher only
                IsWellKnwnSID = True
            ElseIf String.Equals(InputName, "Remote Interactive Logon", StringComparison.InvariantCultureIgnoreCase) Then 'Win2003 or higher only
                IsWellKnwnSID = True
            ElseIf String.Equals(InputName, "This Organization", StringComparison.InvariantCultureIgnoreCase) Then
                IsWellKnwnSID = True
            ElseIf String.Equals(InputName, "Local System", StringComparison.InvariantCultureIgnoreCase) Then
                IsWellKnwnSID = True
            ElseIf String.Equals(InputName, "NT Authority", StringComparison.InvariantCultureIgnoreCase) Then
                IsWellKnwnSID = True
            ElseIf String.Equals(InputName, "Service", StringComparison.InvariantCultureIgnoreCase) Then
                IsWellKnwnSID = True
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "IsWellKnownSID")
        End Try
        Return IsWellKnwnSID
    End Function

    ''' <summary>
    ''' Wired to CellClick, so any click in a Remove cell, column 2, removes that row; clicks on the
    ''' header row, index -1, are ignored.
    ''' </summary>
    Private Sub grdSelectedAccounts_CellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdSelectedAccounts.CellClick
        Try

            If e.RowIndex <> -1 AndAlso e.ColumnIndex = 2 AndAlso grdSelectedAccounts.Rows.Count > 0 Then
                grdSelectedAccounts.Rows.RemoveAt(e.RowIndex)
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "grdSelectedAccounts_CellContentClick")
        End Try
    End Sub

    ''' <summary>
    ''' Loads a saved profile's accounts into dctUserAccount through a UserProfile object pointed at
    ''' the current application folder and error log. Returns True only when GetProfileDetails
    ''' succeeds; the callers in this class ignore the result and add whatever the dictionary holds.
    ''' </summary>
    Public Function GetSavedUserAccounts(ByVal ProfileName As String, ByRef dctUserAccount As Dictionary(Of String, List(Of String))) As Boolean
        Dim IsSucess As Boolean = False
        Dim objUserProfile As New UserProfile
        Try
            objUserProfile.AppPath = mGlob.CurrentPath("", False)
            objUserProfile.ErrorLogFileName = mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True)
            If objUserProfile.GetProfileDetails(ProfileName, dctUserAccount) = True Then
                IsSucess = True
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetSavedUserAccounts")
        End Try
        Return IsSucess
    End Function

    ''' <summary>
    ''' Adds each profile account not already in the grid, with list item 0 as the type and item 1
    ''' as the row Tag. Each list needs at least two entries; an empty list, as
    ''' StoreSelectedAccounts saves for typed-in accounts, throws on objList(0), and the Catch stops
    ''' the remaining keys.
    ''' </summary>
    Public Sub AddAccountsFromProfile(ByRef objListView As DataGridView, ByVal dctUserAccounts As Dictionary(Of String, List(Of String)))
        Dim intIndex As Integer
        Dim objGrid As DataGridView
        Try

            If dctUserAccounts.Keys.Count > 0 Then
                For Each sKey As String In dctUserAccounts.Keys
                    Dim objList As New List(Of String)
                    dctUserAccounts.TryGetValue(sKey, objList)
                    If ListItemPresentBR(objListView, sKey) = False Then
                        If objListView.InvokeRequired Then
                            ' The lambda captures objGrid, sKey and objList; because Invoke waits
                            ' for it, they still hold this iteration's values when it runs.
                            objGrid = objListView
                            objListView.Invoke(New MethodInvoker(Sub()
                                                                     intIndex = objGrid.Rows.Add()
                                                                     objGrid.Rows(intIndex).Cells(0).Value = sKey
                                                                     objGrid.Rows(intIndex).Cells(1).Value = objList(0).ToString
                                                                     objGrid.Rows(intIndex).Cells(2).Value = "Remove"
                                                                     objGrid.Rows(intIndex).Cells(2).Style.ForeColor = System.Drawing.Color.Blue
                                                                     objGrid.Rows(intIndex).Cells(2).Style.Font = New System.Drawing.Font("Microsoft Sans Serif", 8, System.Drawing.FontStyle.Underline)
                                                                     objGrid.Rows(intIndex).Tag = objList(1).ToString
                                                                     objGrid.ClearSelection()

                                                                 End Sub))
                        Else
                            intIndex = objListView.Rows.Add()
                            objListView.Rows(intIndex).Cells(0).Value = sKey
                            objListView.Rows(intIndex).Cells(1).Value = objList(0).ToString
                            objListView.Rows(intIndex).Cells(2).Value = "Remove"
                            objListView.Rows(intIndex).Cells(2).Style.ForeColor = System.Drawing.Color.Blue
                            objListView.Rows(intIndex).Cells(2).Style.Font = New System.Drawing.Font("Microsoft Sans Serif", 8, System.Drawing.FontStyle.Underline)
                            objListView.Rows(intIndex).Tag = objList(1).ToString
                            objListView.ClearSelection()
                        End If
                    End If

                Next
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AddAccountFromProfile")
        End Try
    End Sub

    ''' <summary>
    ''' Restores the default cursor when the mouse leaves a cell, undoing the hand set by
    ''' CellMouseMove.
    ''' </summary>
    Private Sub grdSelectedAccounts_CellMouseLeave(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdSelectedAccounts.CellMouseLeave
        grdSelectedAccounts.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Shows a hand over Remove cells only; moving over the header row, index -1, leaves the cursor
    ''' as it was.
    ''' </summary>
    Private Sub grdSelectedAccounts_CellMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles grdSelectedAccounts.CellMouseMove
        Try

            If e.RowIndex <> -1 Then
                If e.ColumnIndex = 2 Then
                    If grdSelectedAccounts.Rows(e.RowIndex).Cells(2).Value = "Remove" Then
                        grdSelectedAccounts.Cursor = Cursors.Hand
                    Else
                        grdSelectedAccounts.Cursor = Cursors.Default
                    End If
                Else
                    grdSelectedAccounts.Cursor = Cursors.Default
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "grdSelectedAccounts_CellMouseMove")
        End Try
    End Sub

    ''' <summary>
    ''' Runs the CollectUsers process with cancel disabled and progress shown as a marquee. Checked
    ''' accounts are first gathered into a new dctAccount, then added to the grid one by one with a
    ''' counter such as Adding user or group accounts 3 of 10. Accounts from checked saved-profile
    ''' nodes are written to the grid during gathering, so they appear first and later duplicates
    ''' are skipped. Exceptions here are swallowed.
    ''' </summary>
    Private Sub objStatusUpdater_ProcessStart(ByVal sender As System.Object, ByVal e As Pelvera.Windows.Application.UI.ProcessStartEventArgs) Handles objStatusUpdater.ProcessStart
        objStatusUpdater.CanCancel = False
        objStatusUpdater.MarqueeStyle = True
        Dim intCountTemp As Integer = 0
        Dim intTotalCount As Integer
        Try
            Select Case e.ProcessName
                Case "CollectUsers"
                    dctAccount = New Dictionary(Of String, List(Of String))
                    CollectSelectedUsers1(trvServers, False, False)
                    If dctAccount.Count > 0 Then
                        Dim strParent As String = ""
                        intTotalCount = dctAccount.Count
                        For Each objPair As KeyValuePair(Of String, List(Of String)) In dctAccount
                            intCountTemp += 1

                            objStatusUpdater.OnProcessStatusUpdate("Adding user or group accounts " & intCountTemp & " of " & intTotalCount)
                            Dim lst As List(Of String) = objPair.Value
                            strParent = objPair.Key
                            ' lst(0) is the tag text with the marker removed, used as the type,
                            ' and lst(1) the parent node text, used as the row Tag.
                            AddAccountsToGrid(grdSelectedAccounts, objPair.Key, lst(0).ToString(), lst(1).ToString())
                        Next
                    End If

                ' No work is done for this process name.
                Case "AddUsersToGridview"

            End Select
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Same top-level walk and node test as CollectSelectedUsers, but marked account nodes are
    ''' recorded in dctAccount, keeping the first occurrence, instead of being added to the grid.
    ''' dctAccount must already exist; ProcessStart creates it just before this call.
    ''' </summary>
    Public Sub CollectSelectedUsers1(ByRef trvShareFolder As System.Windows.Forms.TreeView, ByVal blnIsCanelled As Boolean, ByVal blnCollect As Boolean)
        Dim tvNode As System.Windows.Forms.TreeNode
        Dim strValue As String = String.Empty
        Dim blnExists As Boolean = False
        Dim lngCounter As Integer = 0

        Dim strPresentServer As String = String.Empty
        Try
            For Each tvNode In trvShareFolder.Nodes
                'During collect share operation, if give only selected flag will be true.
                If Not tvNode Is Nothing And tvNode.ImageKey = "checked1" And Not (tvNode.Tag = "server" Or tvNode.Tag = "scanserver") Then
                    strPresentServer = CStr(tvNode.Tag)
                End If
                If tvNode.ImageKey = "checked1" And Not (tvNode.Tag = "server" Or tvNode.Tag = "scanserver") Then
                    strValue = CStr(tvNode.Tag)
                    Dim FolderName As String
                    FolderName = strValue.Replace("*$^&@", "").Trim
                    If blnIsCanelled = False AndAlso Not String.IsNullOrEmpty(strValue) AndAlso strValue.StartsWith("*$^&@") Then
                        If Not dctAccount.ContainsKey(tvNode.Text) Then
                            Dim lstAccounts As New List(Of String)
                            lstAccounts.Add(FolderName)
                            lstAccounts.Add(tvNode.Parent.Text)
                            dctAccount.Add(tvNode.Text, lstAccounts)
                        End If
                    End If
                End If
                SearchSharesSubNodesUsers1(tvNode, blnIsCanelled, blnCollect) 'To Check Node and Sub Nodes

            Next tvNode
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CollectSelectedUsers")
        End Try
    End Sub

    ''' <summary>
    ''' Recursive counterpart of SearchSharesSubNodesUsers that records marked account nodes in
    ''' dctAccount, while checked UserList nodes still load their saved profile straight into the
    ''' grid and report a loading status.
    ''' </summary>
    Public Sub SearchSharesSubNodesUsers1(ByRef PresentNode As System.Windows.Forms.TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)
        Dim tnod As System.Windows.Forms.TreeNode

        Dim strValue As String = String.Empty
        Dim strPresentServer As String = String.Empty
        Dim blnPresent As Boolean = False
        Dim lngCounter As Integer = 0
        Dim dctScanProfiles As New Dictionary(Of String, List(Of String))
        Try

            If Not PresentNode Is Nothing And PresentNode.ImageKey = "checked1" And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                strPresentServer = CStr(PresentNode.Tag)
            End If
            If PresentNode.ImageKey = "checked1" And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                strValue = CStr(PresentNode.Tag)
            End If
            Dim NodeServer As String
            NodeServer = strValue.Replace("*$^&@", "").Trim
            If blnIsCancelled = False AndAlso Not String.IsNullOrEmpty(strValue) AndAlso strValue.StartsWith("*$^&@") Then
                If Not dctAccount.ContainsKey(PresentNode.Text) Then
                    Dim lstAccounts As New List(Of String)
                    lstAccounts.Add(NodeServer)
                    lstAccounts.Add(PresentNode.Parent.Text)
                    dctAccount.Add(PresentNode.Text, lstAccounts)
                End If

            ElseIf blnIsCancelled = False AndAlso Not String.IsNullOrEmpty(strValue) AndAlso PresentNode.Tag = "UserList" Then
                ' Status text appears here only for saved-profile nodes; account nodes are
                ' reported later by the add loop in ProcessStart.
                objStatusUpdater.OnProcessStatusUpdate("Loading... user and group accounts from scan profiles")
                GetSavedUserAccounts(PresentNode.Text, dctScanProfiles)
                AddAccountsFromProfile(grdSelectedAccounts, dctScanProfiles)
            End If
            If PresentNode.Nodes.Count > 0 Then
                For Each tnod In PresentNode.Nodes
                    If Not tnod Is Nothing Then
                        strPresentServer = String.Empty
                        strPresentServer = CStr(tnod.Tag)
                        strValue = String.Empty
                        If tnod.ImageKey = "checked1" And Not (tnod.Tag = "server" Or tnod.Tag = "scanserver") Then
                            strValue = CStr(tnod.Tag)
                            Dim FolderName As String
                            FolderName = strValue.Replace("*$^&@", "").Trim
                            If blnIsCancelled = False AndAlso Not String.IsNullOrEmpty(strValue) AndAlso strValue.StartsWith("*$^&@") Then
                                If Not dctAccount.ContainsKey(tnod.Text) Then
                                    Dim lstAccounts As New List(Of String)
                                    lstAccounts.Add(FolderName)
                                    lstAccounts.Add(tnod.Parent.Text)
                                    dctAccount.Add(tnod.Text, lstAccounts)
                                End If
                            End If
                        End If
                    End If
                    SearchSharesSubNodesUsers1(tnod, blnIsCancelled, blnCollect) 'To handle sub nodes
                Next
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SearchSharesSubNodes")
        End Try
    End Sub
End Class
End Namespace
