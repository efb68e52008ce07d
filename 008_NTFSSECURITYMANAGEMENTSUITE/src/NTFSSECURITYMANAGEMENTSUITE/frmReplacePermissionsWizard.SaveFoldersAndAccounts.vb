' Writes the Replace Permissions wizard's selections (a chosen ACE name, shared folder lists and
' account lists) into per-task tables of the back-end database. The methods share one pattern.
' They delete the earlier rows for the task or report ID, open a connection, and open an empty
' recordset whose "where 1=2" filter fetches only the column layout. They then append one row per
' selected item with AddNew/Update, and close the recordset before the connection. Each method
' reads ADConnectionManager.BackEndDatabase to choose between the Access helpers with plain table
' names and the SQL Server "Ex" helpers with prefixed table names. No state is shared between the
' methods: each opens and closes its own connection.
Imports NTFSSecurityManagementSuiteCommon

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmReplacePermissionsWizard
    Inherits System.Windows.Forms.Form

    '***********************************************************************************************************
    'Name           :   SaveSelectedAceList
    'File Name      :   frmReplacePermissionsWizard.vb
    'Type           :   Private Sub
    'Parameters     :   1. strTaskName       : It Stores the task name.
    '                   2. strAceName        : Stores the ace name
    'Purpose        :   It is used to save selected ace list.
    '***********************************************************************************************************
    Private Sub SaveSelectedAceList( _
        ByVal strTaskName As String, _
        ByRef strAceName As String _
        )

        ' Replaces whatever rows the task already has in the selected-ACE table with one row
        ' holding strTaskName and strAceName. The database is the one DbName or SingleSQLDbName
        ' returns for "Permission Manager", not a caller-supplied name.
        Dim blnReturn As Boolean
        Dim objDBConnection As Object = Nothing
        Dim objDBRecordset As Object = Nothing
        blnReturn = False
        Dim blnIsOpen As Boolean = False

        Try

            ' The Access path deletes from the unprefixed table and opens an ADODB.Connection
            ' created here. The other path clears the "PermissionManager"-prefixed SQL table and
            ' opens through OpenDBConnectionEx.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ' The delete runs before the connection is opened. If the open then fails, the
                ' task is left with no selected-ACE row at all.
                NtfsSecurityReports.ReportHelpers.DeleteTableRows("tblReplaceSelectedAceTypes", _
                             NtfsSecurityReports.StartupModule.GObj_DataHandler.DbName("Permission Manager"), "[TaskName] = " + NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName))
                objDBConnection = CreateObject("ADODB.Connection")
                blnReturn = NtfsSecurityReports.ReportHelpers.OpenConnection(objDBConnection, _
                             NtfsSecurityReports.StartupModule.GObj_DataHandler.DbName("Permission Manager"))
            Else
                NtfsSecurityReports.ReportHelpers.ZapSQLTable("[PermissionManagertblReplaceSelectedAceTypes]", _
                             NtfsSecurityReports.StartupModule.GObj_DataHandler.SingleSQLDbName("Permission Manager"), "[TaskName] = " + NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName))
                blnReturn = NtfsSecurityReports.ReportHelpers.OpenDBConnectionEx(objDBConnection, NtfsSecurityReports.StartupModule.GObj_DataHandler.SingleSQLDbName("Permission Manager"))
            End If


            ' Nothing more runs when the connection did not open, because blnReturn keeps its
            ' initial False.
            If blnReturn Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    objDBRecordset = CreateObject("ADODB.Recordset")
                    ' The condition 1=2 matches no rows, so the recordset opens empty with just
                    ' the table's columns, ready for AddNew. It is forward-only with optimistic
                    ' locking.
                    blnIsOpen = NtfsSecurityReports.ReportHelpers.OpenRecordSet(objDBRecordset, _
                                "Select * from [tblReplaceSelectedAceTypes] where 1=2", _
                                objDBConnection, _
                                NtfsSecurityReports.ReportHelpers.CursorTypes.adOpenForwardOnly, _
                                NtfsSecurityReports.ReportHelpers.LockTypes.adLockOptimistic)

                Else
                    blnIsOpen = OpenRecordsetEx(objDBConnection, objDBRecordset, "Select * from [PermissionManagertblReplaceSelectedAceTypes] where 1=2")
                End If

                If blnIsOpen Then
                    Err.Clear()
                    If Err.Number = 0 Then
                        objDBRecordset.AddNew()
                        objDBRecordset("TaskName") = strTaskName
                        objDBRecordset("Name") = strAceName
                        objDBRecordset.Update()
                    End If
                    ' The recordset is closed with the helper that matches the backend that opened
                    ' it, and this happens before the connection is closed.
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        NtfsSecurityReports.ReportHelpers.CloseRecordset(objDBRecordset, True)
                    Else
                        NtfsSecurityReports.ReportHelpers.CloseRecordsetEx(objDBRecordset)
                    End If
                End If

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    NtfsSecurityReports.ReportHelpers.CloseConnection(objDBConnection)
                Else
                    NtfsSecurityReports.ReportHelpers.CloseDBConnectionEx(objDBConnection)
                End If
            End If

        Catch ex As Exception
            ' In VB.NET a caught exception also fills the Err object, so its number and
            ' description are logged here with the module and method names instead of being raised
            ' to the caller.
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmReplacePermissionWizard", "SaveSelectedAceList")
        End Try

    End Sub

    '***********************************************************************************************************
    'Name           :   SaveSharedFoldersList
    'File Name      :   frmReplacePermissionsWizard.vb
    'Type           :   Private Sub
    'Parameter      :   1. ListViewObj       : It Stores the list view object
    '                   2. strReportID       : It Stores report's id
    '                   3. strSubItems       : It Stores the sub items
    '                   4. strDBName         : It Stores the data base name
    'Purpose        :   It is used to save the shared folder information
    '***********************************************************************************************************
    Private Sub SaveSharedFoldersList( _
                ByRef ListViewObj As System.Windows.Forms.ListView, _
                ByRef strReportID As String, _
                ByRef strSubItems As Collection, _
                ByRef strDBName As String _
                )

        ' With On Error Resume Next a failing statement is skipped and execution goes on. The loop
        ' depends on this to find a missing collection key through Err.Number. This method only
        ' uses the Access helpers and plain table names, whatever the backend.
        On Error Resume Next

        Dim x As Short
        Dim objDBConnection As Object = Nothing
        Dim objIncludeSubFolders As SharedFolderInfo
        Dim objReplaceForm As Object = Nothing

        ' Old rows are removed by ReportID, not by task name. The delete runs even if the
        ' connection below fails to open.
        NtfsSecurityReports.ReportHelpers.DeleteTableRows("tblSharedFoldersList", strDBName, "[ReportID] = " + NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strReportID))

        objDBConnection = CreateObject("ADODB.Connection")

        If NtfsSecurityReports.ReportHelpers.OpenConnection(objDBConnection, strDBName) Then

            objReplaceForm = CreateObject("ADODB.Recordset")

            ' The recordset is schema-only (where 1=2), so every row it holds afterwards is one
            ' added by the loop.
            If NtfsSecurityReports.ReportHelpers.OpenRecordSet(objReplaceForm, "Select * from [tblSharedFoldersList] where 1=2", _
                objDBConnection, NtfsSecurityReports.ReportHelpers.CursorTypes.adOpenForwardOnly, NtfsSecurityReports.ReportHelpers.LockTypes.adLockOptimistic) Then
                Dim strHostName, strDomainName As String
                For x = 0 To ListViewObj.Items.Count - 1
                    ' Err is cleared so that Err.Number reflects only the Collection lookup on the
                    ' next line. A lookup by an item text that is not a key in strSubItems raises
                    ' an error, and that item is skipped without a row.
                    Err.Clear()
                    objIncludeSubFolders = strSubItems(ListViewObj.Items(x).Text)
                    If Err.Number = 0 Then
                        objReplaceForm.AddNew()
                        ' Takes the server part of a UNC path: the text between the leading two
                        ' characters and the next backslash. For "\\server\share", InStr finds "\"
                        ' at position 9, so Mid takes 9 - 3 = 6 characters from position 3, giving
                        ' "server".
                        strHostName = Mid(ListViewObj.Items(x).Text, 3, InStr(3, ListViewObj.Items(x).Text, "\") - 3)
                        ' The domain name is carried in the list item's ImageKey.
                        strDomainName = ListViewObj.Items(x).ImageKey
                        objReplaceForm("ServerName") = strHostName
                        objReplaceForm("Folder Path") = ListViewObj.Items(x).Text
                        ' Include-subfolders and folder level come from the SharedFolderInfo entry
                        ' stored under this folder path.
                        objReplaceForm("Include subFolders") = objIncludeSubFolders.IncludeSubFolders
                        objReplaceForm("Folder Level") = objIncludeSubFolders.SubFolderLevel
                        objReplaceForm("ReportID") = strReportID
                        objReplaceForm("DomainName") = strDomainName
                        objReplaceForm.Update()
                    End If
                Next

                ' This close only runs inside the branch where the recordset opened. The
                ' connection is closed after it in either case.
                NtfsSecurityReports.ReportHelpers.CloseRecordset(objReplaceForm, True)
            End If

            NtfsSecurityReports.ReportHelpers.CloseConnection(objDBConnection)

        End If
    End Sub

    '***********************************************************************************************************
    'Name           :   SaveSharedFoldersForReplace
    'File Name      :   frmReplacePermissionsWizard.vb
    'Type           :   Private Sub
    'Parameter      :   1. ListViewObj          : It Stores the data grid view object
    '                   2. strReportID          : It Stores the report's id
    '                   3. strTaskName          : It Stores the task name
    '                   4. strSubItems          : It Stores sub items
    '                   5. strDBName            : It Stores the data base name
    '                   6. strTablePrefix       : It Stores the prefix of the SQL table name
    '                   7. blnIncludeSubFolders : Value saved as "Include subFolders"
    '                   8. blnIncludeFiles      : Value saved as "Include Files"
    'Purpose        :   It is used to save the shared folder information
    '***********************************************************************************************************
    Private Sub SaveSharedFoldersForReplace( _
                ByRef ListViewObj As System.Windows.Forms.DataGridView, _
                ByRef strReportID As String, _
                ByRef strTaskName As String, _
                ByRef strSubItems As Collection, _
                ByRef strDBName As String, _
                ByVal strTablePrefix As String, _
                Optional ByVal blnIncludeSubFolders As Boolean = False, _
                Optional ByVal blnIncludeFiles As Boolean = False _
                )

        ' On Error Resume Next keeps the loop going past a failing statement. The row is still
        ' written with whatever values were already set.
        On Error Resume Next

        Dim x As Short
        Dim DbCon As Object = Nothing
        Dim Rs As Object = Nothing
        Dim objIncludeSubFolders As SharedFolderInfo
        Dim strFolderPath As String = String.Empty
        Dim strDomainName As String = String.Empty
        Dim blnReturn As Boolean = False
        Dim blnIsOpen As Boolean = False
        Dim blnIncludeSubFolder As Boolean
        Dim intSubFolderLevel As Short
        Dim strHostName As String
        strHostName = ""

        ' Both exits happen before any delete. A missing or empty grid therefore leaves the rows
        ' saved earlier for the task untouched.
        If ListViewObj Is Nothing Then
            Exit Sub
        ElseIf ListViewObj.Rows.Count = 0 Then
            Exit Sub
        End If

        ' Only MSAccess and SQLServer are handled. For any other BackEndDatabase value blnReturn
        ' stays False, and nothing is deleted or written.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            DbCon = CreateObject("ADODB.Connection")
            NtfsSecurityReports.ReportHelpers.DeleteTableRows("tblReplaceSharedFoldersList", strDBName, "[TaskName] = " + NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName))
            blnReturn = NtfsSecurityReports.ReportHelpers.OpenConnection(DbCon, strDBName)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            ' The SQL table name is built from strTablePrefix. For example, the prefix
            ' "PermissionManager" gives [PermissionManagertblReplaceSharedFoldersList]. The Access
            ' table name has no prefix.
            NtfsSecurityReports.ReportHelpers.ZapSQLTable("[" & strTablePrefix & "tblReplaceSharedFoldersList]", strDBName, "[TaskName] = " + NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName))
            blnReturn = NtfsSecurityReports.ReportHelpers.OpenDBConnectionEx(DbCon, strDBName)
        End If

        If blnReturn Then

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                Rs = CreateObject("ADODB.Recordset")
                blnIsOpen = NtfsSecurityReports.ReportHelpers.OpenRecordSet(Rs, "Select * from [tblReplaceSharedFoldersList] where 1=2", _
                         DbCon, NtfsSecurityReports.ReportHelpers.CursorTypes.adOpenForwardOnly, NtfsSecurityReports.ReportHelpers.LockTypes.adLockOptimistic)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                blnIsOpen = OpenRecordsetEx(DbCon, Rs, "Select * from [" & strTablePrefix & "tblReplaceSharedFoldersList] where 1=2")
            End If

            If blnIsOpen Then

                For x = 0 To ListViewObj.Rows.Count - 1
                    ' The grid's placeholder row has this prompt text in its first cell and is not
                    ' saved.
                    If ListViewObj.Rows.Item(x).Cells(0).Value = "Click here to add shared folder" Then
                        Continue For
                    End If
                    strFolderPath = ListViewObj.Rows.Item(x).Cells(0).Value
                    ' Gets the server name from the UNC path. For "\\fs01\data", the next "\"
                    ' after position 3 is at 7, so 4 characters from position 3 give "fs01".
                    strHostName = Mid(strFolderPath, 3, InStr(3, strFolderPath, "\") - 3)
                    ' The domain name for the folder is carried in the grid row's Tag.
                    strDomainName = ListViewObj.Rows.Item(x).Tag
                    ' The collection is looked up by the lower-cased path, so "\\FS01\Data" is
                    ' looked up as "\\fs01\data". When the lookup fails, the assignment is skipped
                    ' and objIncludeSubFolders keeps its previous value. The level then carries
                    ' over from the last matched row, or stays 0 if no row has matched yet.
                    objIncludeSubFolders = strSubItems.Item(LCase(strFolderPath))
                    If objIncludeSubFolders IsNot Nothing Then
                        blnIncludeSubFolder = objIncludeSubFolders.IncludeSubFolders
                        intSubFolderLevel = objIncludeSubFolders.SubFolderLevel
                    End If
                    Rs.AddNew()
                    Rs("TaskName").Value = strTaskName
                    Rs("ReportID").Value = strReportID
                    Rs("ServerName").Value = strHostName
                    Rs("Folder Path").Value = strFolderPath
                    ' Folder Level is per folder from the collection. Include subFolders and
                    ' Include Files come from the method's parameters and are the same for every
                    ' row written in this call.
                    Rs("Folder Level").Value = intSubFolderLevel
                    Rs("Include subFolders").Value = blnIncludeSubFolders
                    Rs("Include Files").Value = blnIncludeFiles
                    Rs("DomainName").Value = strDomainName
                    Rs.Update()
                Next

                ' The recordset is closed with the helper matching the backend that opened it,
                ' before the connection is closed below.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    NtfsSecurityReports.ReportHelpers.CloseRecordset(Rs, True)
                Else
                    NtfsSecurityReports.ReportHelpers.CloseRecordsetEx(Rs)
                End If

            End If


            ' This close is reached whenever the connection opened, even if the recordset did not.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                NtfsSecurityReports.ReportHelpers.CloseConnection(DbCon)
            Else
                NtfsSecurityReports.ReportHelpers.CloseDBConnectionEx(DbCon)
            End If

        End If

    End Sub

    '***********************************************************************************************************
    'Name           :   SaveUserAccountsListForReplace
    'File Name      :   frmReplacePermissionsWizard.vb
    'Type           :   Public Sub
    'Parameter      :   1. objListView       : It Stores list view object
    '                   2. strTaskName       : It Stores the task name
    '                   3. strReportID       : It Stores report's id
    '                   4. strHostName       : It Stores the host name
    '                   5. strDBName         : It Stores the data base name
    'Purpose        :   It is used to save the list of user accounts
    '***********************************************************************************************************
    Public Sub SaveUserAccountsListForReplace( _
            ByRef objListView As System.Windows.Forms.ListView, _
            ByVal strTaskName As String, _
            ByVal strReportID As String, _
            ByVal strHostName As String, _
            ByVal strDBName As String _
            )

        ' Replaces the task's rows in the user-accounts table with one row per ListView item, all
        ' sharing the given host name and report ID. There is no error handler here, so exceptions
        ' from the helpers or ADO reach the caller.
        Dim blnRet As Boolean
        Dim objDBRecordset As Object = Nothing
        Dim objDBConnection As Object = Nothing
        blnRet = False
        Dim blnIsOpen As Boolean = False

        ' The old rows for the task are deleted before the connection is opened. The SQL path uses
        ' the fixed "PermissionManager" prefix on the table name.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            NtfsSecurityReports.ReportHelpers.DeleteTableRows("tblReplaceUserAccountsList", _
                 strDBName, "[TaskName] = " + NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName))
            objDBConnection = CreateObject("ADODB.Connection")
            blnRet = NtfsSecurityReports.ReportHelpers.OpenConnection(objDBConnection, _
                     strDBName)
        Else
            NtfsSecurityReports.ReportHelpers.ZapSQLTable("[PermissionManagertblReplaceUserAccountsList]", _
                 strDBName, "[TaskName] = " + NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName))
            blnRet = NtfsSecurityReports.ReportHelpers.OpenDBConnectionEx(objDBConnection, _
                     strDBName)
        End If

        If blnRet Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objDBRecordset = CreateObject("ADODB.Recordset")
                ' The recordset is opened empty (where 1=2) so that rows can only be appended.
                blnIsOpen = NtfsSecurityReports.ReportHelpers.OpenRecordSet(objDBRecordset, _
                            "Select * from [tblReplaceUserAccountsList] where 1=2", _
                            objDBConnection, _
                            NtfsSecurityReports.ReportHelpers.CursorTypes.adOpenForwardOnly, _
                            NtfsSecurityReports.ReportHelpers.LockTypes.adLockOptimistic)
            Else
                blnIsOpen = OpenRecordsetEx(objDBConnection, objDBRecordset, "Select * from [PermissionManagertblReplaceUserAccountsList] where 1=2")
            End If

            If blnIsOpen Then
                Dim intCnt As Short
                ' Every item is saved, using the item's Text as the account name. Unlike the
                ' grid-based method, there is no placeholder row to skip.
                For intCnt = 0 To objListView.Items.Count - 1
                    objDBRecordset.AddNew()
                    ' TaskName is left unset when the task name is empty or only whitespace after
                    ' Trim. Other columns are still written.
                    If Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(Trim(strTaskName)) Then
                        objDBRecordset("TaskName").Value = strTaskName
                    End If
                    ' ServerName is the same strHostName for every row.
                    objDBRecordset("ServerName").Value = strHostName
                    objDBRecordset("Account Name").Value = objListView.Items.Item(intCnt).Text
                    objDBRecordset("ReportID").Value = strReportID
                    objDBRecordset.Update()
                Next

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    NtfsSecurityReports.ReportHelpers.CloseRecordset(objDBRecordset, True)
                Else
                    NtfsSecurityReports.ReportHelpers.CloseRecordsetEx(objDBRecordset)
                End If
            End If
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                NtfsSecurityReports.ReportHelpers.CloseConnection(objDBConnection)
            Else
                NtfsSecurityReports.ReportHelpers.CloseDBConnectionEx(objDBConnection)
            End If
        End If

        ' This second close runs on every path, including when the connection never opened and the
        ' recordset was never created.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            NtfsSecurityReports.ReportHelpers.CloseRecordset(objDBRecordset, True)
        Else
            NtfsSecurityReports.ReportHelpers.CloseRecordsetEx(objDBRecordset)
        End If
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            NtfsSecurityReports.ReportHelpers.CloseConnection(objDBConnection)
        Else
            NtfsSecurityReports.ReportHelpers.CloseDBConnectionEx(objDBConnection)
        End If


    End Sub

    '***********************************************************************************************************
    'Name           :   SaveAccountsListForReplace
    'File Name      :   frmReplacePermissionsWizard.vb
    'Type           :   Public Sub
    'Parameter      :   1. objListView       : It Stores the datagridview object
    '                   2. strTaskName       : It Stores the task name
    '                   3. strReportID       : It Stores the report's id
    '                   4. strHostName       : It Stores the host name
    '                   5. strDBName         : It Stores the data base name
    'Purpose        :   It is used to save the list of accounts
    '***********************************************************************************************************
    Public Sub SaveAccountsListForReplace( _
        ByRef objListView As System.Windows.Forms.DataGridView, _
        ByVal strTaskName As String, _
        ByVal strReportID As String, _
        ByVal strHostName As String, _
        ByVal strDBName As String _
        )

        ' Replaces the task's rows in the accounts table with one row per grid row, except the
        ' placeholder row. The ServerName falls back to each row's Tag when strHostName is empty.
        ' There is no error handler, so exceptions reach the caller.
        Dim blnRet As Boolean
        Dim objDBRecordset As Object = Nothing
        Dim objDBConnection As Object = Nothing
        blnRet = False
        Dim blnIsOpen As Boolean = False

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            ' The old rows for the task are deleted first, and the delete happens even if the
            ' connection below fails to open.
            NtfsSecurityReports.ReportHelpers.DeleteTableRows("tblReplaceAccountsList", _
                 strDBName, "[TaskName] = " + NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName))
            objDBConnection = CreateObject("ADODB.Connection")
            blnRet = NtfsSecurityReports.ReportHelpers.OpenConnection(objDBConnection, _
                     strDBName)
        Else
            NtfsSecurityReports.ReportHelpers.ZapSQLTable("[PermissionManagertblReplaceAccountsList]", _
                 strDBName, "[TaskName] = " + NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName))
            blnRet = NtfsSecurityReports.ReportHelpers.OpenDBConnectionEx(objDBConnection, _
                     strDBName)
        End If


        If blnRet Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objDBRecordset = CreateObject("ADODB.Recordset")
                blnIsOpen = NtfsSecurityReports.ReportHelpers.OpenRecordSet(objDBRecordset, _
                            "Select * from [tblReplaceAccountsList] where 1=2", _
                            objDBConnection, _
                            NtfsSecurityReports.ReportHelpers.CursorTypes.adOpenForwardOnly, _
                            NtfsSecurityReports.ReportHelpers.LockTypes.adLockOptimistic)
            Else
                ' On SQL Server the prefixed table is opened empty (where 1=2) through
                ' OpenRecordsetEx.
                blnIsOpen = OpenRecordsetEx(objDBConnection, objDBRecordset, "Select * from [PermissionManagertblReplaceAccountsList] where 1=2")
            End If

            If blnIsOpen Then
                Dim intCnt As Short
                For intCnt = 0 To objListView.Rows.Count - 1
                    ' The grid's prompt row for adding accounts holds this text in its first cell
                    ' and is skipped.
                    If objListView.Rows.Item(intCnt).Cells(0).Value = "Click here to add user or group accounts" Then
                        Continue For
                    End If
                    objDBRecordset.AddNew()
                    ' TaskName is only written when the task name is not blank after trimming.
                    If Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(Trim(strTaskName)) Then
                        objDBRecordset("TaskName").Value = strTaskName
                    End If

                    ' When no host name is passed in, each row's own Tag is saved.
                    objDBRecordset("ServerName").Value = strHostName
                    If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strHostName) Then
                        objDBRecordset("ServerName").Value = objListView.Rows.Item(intCnt).Tag
                    End If
                    ' The account name is taken from the grid row's first cell.
                    objDBRecordset("Account Name").Value = objListView.Rows.Item(intCnt).Cells(0).Value
                    objDBRecordset("ReportID").Value = strReportID
                    objDBRecordset.Update()
                Next

                ' The recordset is closed with the helper for the current backend, before the
                ' connection is closed.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    NtfsSecurityReports.ReportHelpers.CloseRecordset(objDBRecordset, True)
                Else
                    NtfsSecurityReports.ReportHelpers.CloseRecordsetEx(objDBRecordset)
                End If

            End If

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                NtfsSecurityReports.ReportHelpers.CloseConnection(objDBConnection)
            Else
                NtfsSecurityReports.ReportHelpers.CloseDBConnectionEx(objDBConnection)
            End If

        End If
        ' This close runs again on every path, whether or not the connection or the recordset were
        ' opened above.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            NtfsSecurityReports.ReportHelpers.CloseRecordset(objDBRecordset, True)
        Else
            NtfsSecurityReports.ReportHelpers.CloseRecordsetEx(objDBRecordset)
        End If
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            NtfsSecurityReports.ReportHelpers.CloseConnection(objDBConnection)
        Else
            NtfsSecurityReports.ReportHelpers.CloseDBConnectionEx(objDBConnection)
        End If
    End Sub

End Class
End Namespace
