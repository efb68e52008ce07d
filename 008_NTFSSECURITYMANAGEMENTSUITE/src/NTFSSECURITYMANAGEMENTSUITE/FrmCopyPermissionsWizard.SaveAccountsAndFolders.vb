' Saves the copy-permissions wizard's selections to database tables, so a saved task can be stored
' and later read back by task name. Each method follows the same order: it deletes the rows
' already stored for the task, opens a connection, and opens an empty recordset. It then appends
' one row per grid or list row and closes the recordset and the connection.
' ADConnectionManager.BackEndDatabase picks between the Access path (ADODB objects through the
' ReportHelpers open and close calls) and the SQL Server path (the "Ex" helpers), and it is read
' again at each step. The account methods read a five-column ListView. The folder methods read a
' DataGridView plus a Collection of SharedFolderInfo values keyed by lower-cased folder path.
Imports System.xml
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet
Imports NTFSSecurityManagementSuiteCommon
Imports System.IO
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports Pelvera.NTFSManager.Analyser
Imports System.Data.SqlClient
Imports Pelvera.NTFSManager.DynamicAccessControl
Imports Microsoft.Win32
Imports Pelvera.Common.ActiveDirectoryManager
Imports Pelvera.Common.Win32
Imports NtfsSecurityReports

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class FrmCopyPermissionsWizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Replaces the saved account entries for strTaskName with one row per ListView item. The item
    ''' text is the account name, and SubItems 1 to 4 give access type, rights, inheritance and
    ''' apply-to. An item with fewer than five columns raises ArgumentOutOfRangeException, and this
    ''' method does not catch it.
    ''' </summary>
    Public Sub SaveAccountsListForCopy(ByRef objListView As ListView, ByVal strTaskName As String, ByVal strReportID As String, ByVal strHostName As String, ByVal strDBName As String)
        Dim bmkmappedtoRow As Object
        ' The loop counter is Short, so a list of more than 32768 items makes the Count - 1 bound
        ' overflow Short when the loop starts.
        Dim rowIndex As Short
        Dim objConnection As Object
        bmkmappedtoRow = Nothing
        objConnection = Nothing
        Dim bolConnect As Boolean = False
        Dim blnRecordOpened As Boolean = False

        ' The delete runs before the connection opens and filters on TaskName, so saving the same
        ' task again replaces its rows instead of adding to them. The name goes into the filter
        ' text through mGlob.Quotes.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            Call ReportHelpers.DeleteTableRows("tblCopySelectedAccounts", strDBName, "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName))
            objConnection = CreateObject("ADODB.Connection")
            bolConnect = ReportHelpers.OpenConnection(objConnection, strDBName)
        Else
            Call ReportHelpers.ZapSQLTable("[PermissionManagertblCopySelectedAccounts]", strDBName, "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName))
            bolConnect = ReportHelpers.OpenDBConnectionEx(objConnection, strDBName)
        End If


        If bolConnect Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                bmkmappedtoRow = CreateObject("ADODB.Recordset")
                ' "where 1=2" is never true, so the recordset opens with the table's columns and
                ' no rows. AddNew can then append without reading existing data. A forward-only
                ' cursor is enough because rows are only added.
                blnRecordOpened = ReportHelpers.OpenRecordSet(bmkmappedtoRow, "Select * from [tblCopySelectedAccounts]" & " where 1=2", objConnection, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic)
            Else
                ' The SQL Server path opens the same empty recordset through the helper, which
                ' takes the connection first and the recordset second.
                blnRecordOpened = mGlob.OpenRecordsetEx(objConnection, bmkmappedtoRow, "Select * from [PermissionManagertblCopySelectedAccounts]" & " where 1=2")

            End If

            ' If the recordset does not open, no rows are written, but the delete above has
            ' already removed the task's earlier rows.
            If blnRecordOpened Then
                For rowIndex = 0 To objListView.Items.Count - 1
                    bmkmappedtoRow.AddNew()
                    ' When the trimmed task name counts as empty under ISEmpty, the TaskName
                    ' column is not assigned for that row.
                    If Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(Trim(strTaskName)) Then
                        bmkmappedtoRow("TaskName").Value = strTaskName
                    End If
                    bmkmappedtoRow("Account Name").Value = objListView.Items(rowIndex).Text
                    bmkmappedtoRow("Access Type").value = objListView.Items(rowIndex).SubItems(1).Text
                    bmkmappedtoRow("Rights").value = objListView.Items(rowIndex).SubItems(2).Text
                    bmkmappedtoRow("IsInherited").value = objListView.Items(rowIndex).SubItems(3).Text
                    bmkmappedtoRow("ApplyTo").Value = objListView.Items(rowIndex).SubItems(4).Text
                    bmkmappedtoRow("ReportID").Value = strReportID
                    ' Update commits each row before the next one starts. A failure partway
                    ' through leaves the earlier rows saved.
                    bmkmappedtoRow.Update()

                Next
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    Call ReportHelpers.CloseRecordset(bmkmappedtoRow, True)
                Else
                    Call ReportHelpers.CloseRecordsetEx(bmkmappedtoRow)
                End If
            End If


            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                Call ReportHelpers.CloseConnection(objConnection)
            Else
                Call ReportHelpers.CloseDBConnectionEx(objConnection)
            End If

        End If


        ' These closes sit outside the bolConnect block, so they run whether or not the connection
        ' opened. When it did open, they follow the closes made inside the block.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            Call ReportHelpers.CloseRecordset(bmkmappedtoRow, True)
        Else
            Call ReportHelpers.CloseRecordsetEx(bmkmappedtoRow)
        End If

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            Call ReportHelpers.CloseConnection(objConnection)
        Else
            Call ReportHelpers.CloseDBConnectionEx(objConnection)
        End If


    End Sub
    ''' <summary>
    ''' Writes the accounts list to the SQL Server table PermissionManagertblCopyAccountsList
    ''' whatever BackEndDatabase holds. Unlike the method above, it also stores strHostName as
    ''' ServerName on every row. Any exception is caught, logged and followed by closing the
    ''' recordset and the connection, so callers never see it.
    ''' </summary>
    Public Sub SaveAccountsListSQLforCopy(ByRef objListView As ListView, ByVal strTaskName As String, ByVal strReportID As String, ByVal strHostName As String, ByVal strDBName As String)
        Dim bmkMappedToRow As Object
        ' As above, the Short counter means a list whose Count - 1 exceeds 32767 overflows when
        ' the loop starts.
        Dim rowIndex As Short
        Dim objConnection As Object
        bmkMappedToRow = Nothing
        objConnection = Nothing
        Dim bolConnect As Boolean = False
        Dim blnRecordOpened As Boolean = False
        Try
            ' The task's old rows are removed before the connection opens, so an open failure
            ' after this point still leaves the task with no saved accounts.
            Call ReportHelpers.ZapSQLTable("[PermissionManagertblCopyAccountsList]", strDBName, "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName))
            bolConnect = ReportHelpers.OpenDBConnectionEx(objConnection, strDBName)
            If bolConnect Then
                blnRecordOpened = mGlob.OpenRecordsetEx(objConnection, bmkMappedToRow, "Select * from [PermissionManagertblCopyAccountsList]" & " where 1=2")
                If blnRecordOpened Then
                    For rowIndex = 0 To objListView.Items.Count - 1

                        bmkMappedToRow.AddNew()
                        If Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(Trim(strTaskName)) Then
                            bmkMappedToRow("TaskName").Value = strTaskName
                        End If
                        bmkMappedToRow("ServerName").Value = strHostName
                        bmkMappedToRow("Account Name").Value = objListView.Items(rowIndex).Text
                        bmkMappedToRow("Access Type").value = objListView.Items(rowIndex).SubItems(1).Text
                        bmkMappedToRow("Rights").value = objListView.Items(rowIndex).SubItems(2).Text
                        bmkMappedToRow("IsInherited").value = objListView.Items(rowIndex).SubItems(3).Text
                        ' ApplyTo is stored only when GetCheckedItem names a directory that exists
                        ' at save time. Otherwise the column is left unassigned. The check runs
                        ' again for each row.
                        If IO.Directory.Exists(GetCheckedItem) = True Then
                            bmkMappedToRow("ApplyTo").Value = objListView.Items(rowIndex).SubItems(4).Text
                        End If

                        bmkMappedToRow("ReportID").Value = strReportID
                        bmkMappedToRow.Update()
                    Next
                    Call ReportHelpers.CloseRecordsetEx(bmkMappedToRow)
                End If
                Call ReportHelpers.CloseDBConnectionEx(objConnection)
            End If
        Catch ex As Exception
            ' Inside a Catch block, the Err object carries the caught exception, so its number and
            ' description are what get logged.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "SaveAccountsListSQLforGrant")
            ' The closes inside the Try are skipped when an exception is thrown before them, so
            ' the Catch closes the recordset and the connection itself.
            Call ReportHelpers.CloseRecordsetEx(bmkMappedToRow)
            Call ReportHelpers.CloseDBConnectionEx(objConnection)
        Finally
            ' Finally clears the recordset reference on both the normal and the exception path.
            bmkMappedToRow = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Saves each source folder grid row for the task to tblCopySourceFoldersList, named strPrefix
    ''' plus tblCopySourceFoldersList on SQL Server. The folder path comes from column 1 and the
    ''' domain from the row's Tag. Include-subfolders and folder level come from sfDomane, with the
    ''' grid's own columns used when no scope entry exists.
    ''' </summary>
    Private Sub SaveSourceFoldersList(ByRef objsourceFolder As DataGridView, ByRef strReportID As String, ByRef strTaskName As String, ByRef sfDomane As Collection, ByRef strDBName As String, ByVal strPrefix As String)
        ' With Resume Next, any runtime error moves on to the next statement. A bad row is written
        ' with whatever values were already set instead of stopping the save, and no failure
        ' reaches the caller.
        On Error Resume Next
        Dim rowcount As Short
        Dim intFolderLevel As Short
        Dim objConnection As Object
        Dim objrecordset As Object
        objConnection = Nothing
        objrecordset = Nothing
        Dim bolSelectedSFlagInDB As Boolean
        Dim bolconnect As Boolean = False
        Dim blnRecordOpened As Boolean = False
        Dim strFolderPath As String = String.Empty
        Dim strServerName As String = String.Empty
        Dim para As SharedFolderInfo
        Dim SFDomain As String = String.Empty
        If objsourceFolder Is Nothing Then
            Exit Sub
        End If
        ' A grid with exactly one row returns before the delete below, so rows saved earlier for
        ' the task are kept. A grid with zero rows passes this check, deletes those rows and then
        ' writes nothing.
        If objsourceFolder.Rows.Count = 1 Then
            Exit Sub
        End If
        ' Only the MSAccess and SQLServer values have a branch. Any other backend leaves
        ' bolconnect False, so nothing is deleted or written.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            objConnection = CreateObject("ADODB.Connection")
            Call ReportHelpers.DeleteTableRows("tblCopySourceFoldersList", strDBName, "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName))

            bolconnect = ReportHelpers.OpenConnection(objConnection, strDBName)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            ' strPrefix is joined to the table name inside the brackets. For example, the prefix
            ' "PermissionManager" gives [PermissionManagertblCopySourceFoldersList].
            Call ReportHelpers.ZapSQLTable("[" & strPrefix & "tblCopySourceFoldersList]", strDBName, "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName))
            bolconnect = ReportHelpers.OpenDBConnectionEx(objConnection, strDBName)

        End If
        If bolconnect Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objrecordset = CreateObject("ADODB.Recordset")
                blnRecordOpened = ReportHelpers.OpenRecordSet(objrecordset, "Select * from [tblCopySourceFoldersList]" & " where 1=2", objConnection, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                blnRecordOpened = mGlob.OpenRecordsetEx(objConnection, objrecordset, "Select * from [" & strPrefix & "tblCopySourceFoldersList]" & " where 1=2")
            End If

            If blnRecordOpened Then

                For rowcount = 0 To objsourceFolder.Rows.Count - 1
                    ' The row that shows this prompt text is skipped, so it is never stored as a
                    ' folder.
                    If objsourceFolder.Rows(rowcount).Cells(1).Value <> "Click here to add shared folder" Then
                        strFolderPath = objsourceFolder.Rows(rowcount).Cells(1).Value
                        ' Takes the server from a UNC path. For "\\srv01\share", InStr finds the
                        ' backslash at position 8, so Mid(path, 3, 5) gives "srv01". A path with
                        ' no backslash after the server makes the length negative. Mid then fails
                        ' and strServerName stays empty for that row.
                        strServerName = String.Empty
                        strServerName = Mid(strFolderPath, 3, InStr(3, strFolderPath, "\") - 3)
                        ' The row's Tag is converted implicitly to a String and stored as the
                        ' domain name.
                        SFDomain = objsourceFolder.Rows(rowcount).Tag
                        'using sharedFolderInfo instance and through chash to get the user specified values in the scope window
                        para = Nothing
                        para = CType(sfDomane.Item(LCase(strFolderPath)), SharedFolderInfo)
                        ' Scope is looked up by the lower-cased path. A missing key raises an
                        ' error that Resume Next skips, so para stays Nothing.
                        If Not para Is Nothing Then
                            bolSelectedSFlagInDB = para.IncludeSubFolders
                            intFolderLevel = para.SubFolderLevel
                        Else
                            ' Without a scope entry, the flag and level are False and 0, or come
                            ' from the grid's fourth and fifth columns when the row has more than
                            ' three cells.
                            bolSelectedSFlagInDB = False
                            intFolderLevel = 0
                            If objsourceFolder.Rows(rowcount).Cells.Count > 3 Then
                                ' The fourth cell is converted implicitly to Boolean. If that
                                ' conversion fails, Resume Next skips the assignment and the flag
                                ' stays False.
                                bolSelectedSFlagInDB = objsourceFolder.Rows(rowcount).Cells(3).Value
                            End If
                            If objsourceFolder.Rows(rowcount).Cells.Count > 3 Then
                                ' "All" is stored as level 0, the same value used when no scope
                                ' exists. Other text converts implicitly, so "2" gives 2, while
                                ' text that cannot convert is skipped and leaves 0.
                                If objsourceFolder.Rows(rowcount).Cells(4).Value = "All" Then
                                    intFolderLevel = 0
                                Else
                                    intFolderLevel = objsourceFolder.Rows(rowcount).Cells(4).Value
                                End If
                            End If
                        End If
                        ' Every field is set and then committed by Update before the next row.
                        ' ServerName is empty when the Mid call above failed.
                        objrecordset.AddNew()
                        objrecordset("TaskName").Value = strTaskName
                        objrecordset("ReportID").Value = strReportID
                        objrecordset("ServerName").Value = strServerName
                        objrecordset("Folder Path").Value = strFolderPath
                        objrecordset("Folder Level").Value = intFolderLevel
                        objrecordset("Include subFolders").Value = bolSelectedSFlagInDB
                        objrecordset("DomainName").Value = SFDomain
                        objrecordset.Update()
                    End If
                Next
                ' The recordset is closed with the helper that matches the backend it was opened
                ' with.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    Call ReportHelpers.CloseRecordset(objrecordset, True)
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    Call ReportHelpers.CloseRecordsetEx(objrecordset)
                End If
            End If

            ' The connection is closed only inside the bolconnect block, after the recordset.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                Call ReportHelpers.CloseConnection(objConnection)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                Call ReportHelpers.CloseDBConnectionEx(objConnection)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Saves target folder grid rows for the task to tblCopyTargetFoldersList, named strPrefix plus
    ''' tblCopyTargetFoldersList on SQL Server. It follows the same steps as the source save, but
    ''' reads the path from column 0 and takes scope only from sfDomane.
    ''' </summary>
    Private Sub SaveTargetFoldersList(ByRef objsourceFolder As DataGridView, ByRef strReportID As String, ByRef strTaskName As String, ByRef sfDomane As Collection, ByRef strDBName As String, ByVal strPrefix As String)
        ' As in the source save, errors skip to the next statement, so a failing row is written
        ' with partial values or not at all.
        On Error Resume Next
        Dim rowcount As Short
        Dim intFolderLevel As Short
        Dim objConnection As Object
        Dim objrecordset As Object
        objConnection = Nothing
        objrecordset = Nothing
        Dim bolSelectedSFlagInDB As Boolean
        Dim bolconnect As Boolean = False
        Dim blnRecordOpened As Boolean = False
        Dim strFolderPath As String = String.Empty
        Dim strServerName As String = String.Empty
        Dim para As SharedFolderInfo
        Dim SFDomain As String = String.Empty
        If objsourceFolder Is Nothing Then
            Exit Sub
        End If

        ' A grid with exactly one row returns here before any delete, so the task's earlier target
        ' rows are kept.
        If objsourceFolder.Rows.Count = 1 Then
            Exit Sub
        End If

        ' Only the MSAccess and SQLServer values have a branch. Any other backend writes nothing.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            objConnection = CreateObject("ADODB.Connection")
            Call ReportHelpers.DeleteTableRows("tblCopyTargetFoldersList", strDBName, "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName))
            bolconnect = ReportHelpers.OpenConnection(objConnection, strDBName)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            Call ReportHelpers.ZapSQLTable("[" & strPrefix & "tblCopyTargetFoldersList]", strDBName, "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName))
            bolconnect = ReportHelpers.OpenDBConnectionEx(objConnection, strDBName)
        End If
        If bolconnect Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objrecordset = CreateObject("ADODB.Recordset")
                blnRecordOpened = ReportHelpers.OpenRecordSet(objrecordset, "Select * from [tblCopyTargetFoldersList]" & " where 1=2", objConnection, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                blnRecordOpened = mGlob.OpenRecordsetEx(objConnection, objrecordset, "Select * from [" & strPrefix & "tblCopyTargetFoldersList]" & " where 1=2")
            End If

            If blnRecordOpened Then
                For rowcount = 0 To objsourceFolder.Rows.Count - 1
                    ' The prompt row is matched by its text in column 0 and skipped.
                    If objsourceFolder.Rows(rowcount).Cells(0).Value <> "Click here to add shared folder" Then
                        strFolderPath = objsourceFolder.Rows(rowcount).Cells(0).Value
                        strServerName = String.Empty
                        ' For "\\fs2\data", InStr finds the backslash at position 6, so Mid(path,
                        ' 3, 3) gives "fs2". Resetting strServerName first keeps a previous row's
                        ' server from being reused when Mid fails.
                        strServerName = Mid(strFolderPath, 3, InStr(3, strFolderPath, "\") - 3)
                        ' The domain name is the row's Tag, converted implicitly to a String.
                        SFDomain = objsourceFolder.Rows(rowcount).Tag
                        'using sharedFolderInfo instance and through chash to get the user specified values in the scope window
                        para = Nothing
                        ' Setting para to Nothing on the line above keeps a previous row's scope
                        ' from being reused when this lookup fails and the error is skipped.
                        para = CType(sfDomane.Item(LCase(strFolderPath)), SharedFolderInfo)
                        ' When no scope entry is found, the flag and level are saved as False
                        ' and 0.
                        If Not para Is Nothing Then
                            bolSelectedSFlagInDB = para.IncludeSubFolders
                            intFolderLevel = para.SubFolderLevel
                        Else
                            bolSelectedSFlagInDB = False
                            intFolderLevel = 0
                        End If
                        ' Each folder row is appended and committed before the next. TaskName and
                        ' ReportID are written even when they are empty.
                        objrecordset.AddNew()
                        objrecordset("TaskName").Value = strTaskName
                        objrecordset("ReportID").Value = strReportID
                        objrecordset("ServerName").Value = strServerName
                        objrecordset("Folder Path").Value = strFolderPath
                        objrecordset("Folder Level").Value = intFolderLevel
                        objrecordset("Include subFolders").Value = bolSelectedSFlagInDB
                        objrecordset("DomainName").Value = SFDomain
                        objrecordset.Update()
                    End If
                Next
                ' The recordset is closed with the helper that matches its backend.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    Call ReportHelpers.CloseRecordset(objrecordset, True)
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    Call ReportHelpers.CloseRecordsetEx(objrecordset)
                End If
            End If

            ' The connection is closed last, after the recordset.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                Call ReportHelpers.CloseConnection(objConnection)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                Call ReportHelpers.CloseDBConnectionEx(objConnection)
            End If
        End If
    End Sub

End Class
End Namespace
