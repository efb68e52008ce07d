' Saves the replace-permissions wizard's account lists and report-level options into database
' tables. Each routine follows the same sequence: it deletes the rows already stored under the
' task name, opens a connection, and opens an empty recordset on the table. It then adds one row
' per account, or one row of options, and closes the recordset before the connection. The plain
' versions use ADODB connections and the "tbl" tables. The SQL versions use the Ex helpers on the
' prefixed tables. The last routine picks between the two paths from the configured back-end
' database.
Imports NTFSSecurityManagementSuiteCommon
Imports NtfsSecurityReports.ReportHelpers

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmReplacePermissionsWizard
    Inherits Form

#Region "SaveAccountsList "

    ''' <summary>
    ''' Copies a ListView of accounts into tblReplaceUserAccountsList for one task. Clearing the
    ''' task's rows first means saving the same task again replaces its list instead of adding
    ''' duplicates. Under On Error Resume Next, any failing statement is skipped and the loop goes
    ''' on. A failed connection or recordset open leaves the table cleared of that task but with no
    ''' new rows.
    ''' </summary>
    Public Sub SaveUserAccountsListForScanProfileReplace(ByRef objListView As ListView, ByVal strTaskName As String, ByVal strReportID As String, ByVal strDBName As String)

        On Error Resume Next

        Dim lngnIndex As Short

        Dim objCon, objRS As Object
        Dim strServer As String

        objCon = Nothing
        objRS = Nothing

        DeleteTableRows("tblReplaceUserAccountsList", strDBName, "[TaskName] = " & Quotes(strTaskName))
        objCon = CreateObject("ADODB.Connection")
        If OpenConnection(objCon, strDBName) = True Then

            objRS = CreateObject("ADODB.Recordset")

            ' The condition 1=2 matches no rows, so the recordset carries only the table's columns
            ' and acts as an insert buffer for AddNew.
            If OpenRecordSet(objRS, "Select * from [tblReplaceUserAccountsList] where 1=2", objCon, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic) Then

                For lngnIndex = 0 To objListView.Items.Count - 1

                    objRS.AddNew()

                    ' A blank or whitespace-only task name leaves the TaskName column unset. The
                    ' deletion above still ran with that name as its filter.
                    If ISEmpty(Trim(strTaskName)) = False Then
                        objRS("TaskName").Value = strTaskName
                    End If

                    strServer = String.Empty

                    ' For a ListView item, the server comes from the Tag of its second column, and
                    ' the account name comes from the item's own Text.
                    strServer = objListView.Items(lngnIndex).SubItems(1).Tag

                    If Not String.IsNullOrEmpty(strServer) Then
                        ' Only a leading UNC prefix is removed: "\\FILESRV" is stored as
                        ' "FILESRV", while "FILESRV" or an empty Tag passes through unchanged.
                        If strServer.StartsWith("\\") Then
                            strServer = strServer.Remove(0, 2)
                        End If
                    End If

                    objRS("ServerName").Value = strServer

                    objRS("Account Name").Value = objListView.Items(lngnIndex).Text

                    objRS("ReportID").Value = strReportID

                    objRS.Update()

                Next
                ' Called only when the recordset opened. The connection is closed separately below
                ' whenever it opened.
                CloseRecordset(objRS, True)
            End If

            CloseConnection(objCon)
        End If

    End Sub
    ''' <summary>
    ''' Does the same job for a DataGridView into tblReplaceAccountsList. Here the server is kept on
    ''' the row's Tag and the account name is in the first cell.
    ''' </summary>
    Public Sub SaveAccountsListForScanProfileReplace(ByRef objListView As DataGridView, ByVal strTaskName As String, ByVal strReportID As String, ByVal strDBName As String)

        On Error Resume Next

        Dim lngnIndex As Short

        Dim objCon, objRS As Object
        Dim strServer As String

        objCon = Nothing
        objRS = Nothing

        DeleteTableRows("tblReplaceAccountsList", strDBName, "[TaskName] = " & Quotes(strTaskName))

        objCon = CreateObject("ADODB.Connection")
        If OpenConnection(objCon, strDBName) = True Then

            objRS = CreateObject("ADODB.Recordset")

            If OpenRecordSet(objRS, "Select * from [tblReplaceAccountsList] where 1=2", objCon, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic) Then

                For lngnIndex = 0 To objListView.Rows.Count - 1

                    ' Skips the grid's prompt row, which shows this exact text in its first cell
                    ' and is not an account. Any other text, including an empty cell, is saved as
                    ' a row.
                    If objListView.Rows(lngnIndex).Cells(0).Value = "Click here to add user or group accounts" Then
                        Continue For
                    End If

                    objRS.AddNew()

                    If ISEmpty(Trim(strTaskName)) = False Then
                        objRS("TaskName").Value = strTaskName
                    End If

                    strServer = String.Empty

                    ' Reads the server from the row's Tag, not from a cell, so rows added without
                    ' a Tag are stored with an empty ServerName.
                    strServer = objListView.Rows(lngnIndex).Tag

                    If Not String.IsNullOrEmpty(strServer) Then
                        If strServer.StartsWith("\\") Then
                            strServer = strServer.Remove(0, 2)
                        End If
                    End If

                    objRS("ServerName").Value = strServer

                    objRS("Account Name").Value = objListView.Rows(lngnIndex).Cells(0).Value

                    objRS("ReportID").Value = strReportID

                    objRS.Update()

                Next
                CloseRecordset(objRS, True)
            End If

            CloseConnection(objCon)
        End If

    End Sub
    ''' <summary>
    ''' Does the same job as the first ListView routine, but against
    ''' [PermissionManagertblReplaceUserAccountsList] through ZapSQLTable, OpenDBConnectionEx and
    ''' mGlob.OpenRecordsetEx. That recordset is closed with CloseRecordsetEx rather than
    ''' CloseRecordset.
    ''' </summary>
    Public Sub SaveUserAccountsListForScanProfileSQLReplace(ByRef objListView As ListView, ByVal strTaskName As String, ByVal strReportID As String, ByVal strDBName As String)

        On Error Resume Next

        Dim lngnIndex As Short

        Dim objCon, objRS As Object
        Dim strServer As String

        objCon = Nothing
        objRS = Nothing

        ' The task's old rows are removed before the connection used for inserting is opened. A
        ' failed open therefore leaves the task with no saved accounts.
        ZapSQLTable("[PermissionManagertblReplaceUserAccountsList]", strDBName, "[TaskName] = " & Quotes(strTaskName))
        If OpenDBConnectionEx(objCon, strDBName) Then
            If mGlob.OpenRecordsetEx(objCon, objRS, "Select * from [PermissionManagertblReplaceUserAccountsList] where 1=2") Then

                For lngnIndex = 0 To objListView.Items.Count - 1

                    objRS.AddNew()

                    If ISEmpty(Trim(strTaskName)) = False Then
                        objRS("TaskName").Value = strTaskName
                    End If

                    strServer = String.Empty

                    strServer = objListView.Items(lngnIndex).SubItems(1).Tag

                    If Not String.IsNullOrEmpty(strServer) Then
                        If strServer.StartsWith("\\") Then
                            strServer = strServer.Remove(0, 2)
                        End If
                    End If

                    objRS("ServerName").Value = strServer

                    objRS("Account Name").Value = objListView.Items(lngnIndex).Text

                    objRS("ReportID").Value = strReportID

                    objRS.Update()

                Next
                CloseRecordsetEx(objRS)
            End If

            CloseDBConnectionEx(objCon)
        End If

        ' Releases the recordset reference whether or not it was opened.
        objRS = Nothing

    End Sub
    ''' <summary>
    ''' Saves the DataGridView's accounts into [PermissionManagertblReplaceAccountsList] through the
    ''' Ex helpers. It keeps the same prompt-row skip and server-from-Tag rules as the plain grid
    ''' routine.
    ''' </summary>
    Public Sub SaveAccountsListForScanProfileSQLReplace(ByRef objListView As DataGridView, ByVal strTaskName As String, ByVal strReportID As String, ByVal strDBName As String)

        On Error Resume Next

        Dim lngnIndex As Short

        Dim objCon, objRS As Object
        Dim strServer As String

        objCon = Nothing
        objRS = Nothing

        ZapSQLTable("[PermissionManagertblReplaceAccountsList]", strDBName, "[TaskName] = " & Quotes(strTaskName))
        If OpenDBConnectionEx(objCon, strDBName) Then
            If mGlob.OpenRecordsetEx(objCon, objRS, "Select * from [PermissionManagertblReplaceAccountsList] where 1=2") Then

                For lngnIndex = 0 To objListView.Rows.Count - 1

                    ' The prompt text must match the grid's placeholder exactly, or the
                    ' placeholder is saved as an account.
                    If objListView.Rows(lngnIndex).Cells(0).Value = "Click here to add user or group accounts" Then
                        Continue For
                    End If

                    objRS.AddNew()

                    If ISEmpty(Trim(strTaskName)) = False Then
                        objRS("TaskName").Value = strTaskName
                    End If

                    strServer = String.Empty

                    strServer = objListView.Rows(lngnIndex).Tag

                    If Not String.IsNullOrEmpty(strServer) Then
                        If strServer.StartsWith("\\") Then
                            strServer = strServer.Remove(0, 2)
                        End If
                    End If

                    objRS("ServerName").Value = strServer

                    objRS("Account Name").Value = objListView.Rows(lngnIndex).Cells(0).Value

                    objRS("ReportID").Value = strReportID

                    objRS.Update()

                Next
                CloseRecordsetEx(objRS)
            End If

            CloseDBConnectionEx(objCon)
        End If

        objRS = Nothing

    End Sub
#End Region

#Region "Save Report level options"
    ''' <summary>
    ''' Stores one row of folder-permission report options for a task in
    ''' [PowerSearchtblFolderPermReportLevelOptions]. The Boolean flags are stored as "Y" or "N".
    ''' Unlike the list routines, errors jump to Err_Handler, which logs them and then runs the same
    ''' cleanup as a normal exit.
    ''' </summary>
    Public Sub SaveFolderPermBuiltinReportLevelOptionsSQLForSearch(ByVal strTaskName As String, ByVal strDBFullPath As String, ByVal strReportID As String, ByRef blnHideIdenticalPermissions As Boolean, ByRef IncludeFiles As Boolean, ByRef blnExactPermissions As Boolean)

        On Error GoTo Err_Handler

        Dim objCon, objRec As Object

        Dim strHideIdenticalPermissions, strIncludeFiles As String
        Dim strExactPermisions As String = String.Empty

        objCon = Nothing
        objRec = Nothing

        ' Both the database path and the report ID must be non-empty, or nothing is deleted or
        ' written. The task name is not checked here.
        If Not ISEmpty(strDBFullPath) And Not ISEmpty(strReportID) Then
            ZapSQLTable("[PowerSearchtblFolderPermReportLevelOptions]", strDBFullPath, "[TaskName] = " & Quotes(strTaskName))

            If OpenDBConnectionEx(objCon, strDBFullPath) = True Then
                If mGlob.OpenRecordsetEx(objCon, objRec, "SELECT * FROM [PowerSearchtblFolderPermReportLevelOptions] WHERE 1=2") Then
                    ' Each flag maps to a single letter: True becomes "Y" and False becomes "N".
                    ' For example, hide=True, files=False, exact=True gives "Y", "N", "Y".
                    strHideIdenticalPermissions = IIf(blnHideIdenticalPermissions = True, "Y", "N")
                    strIncludeFiles = IIf(IncludeFiles = True, "Y", "N")
                    strExactPermisions = IIf(blnExactPermissions = True, "Y", "N")

                    objRec.AddNew()

                    objRec("TaskName").Value = strTaskName
                    objRec("ReportID").Value = strReportID
                    objRec("Hide Identical Permissions").Value = strHideIdenticalPermissions
                    objRec("Include Files").Value = strIncludeFiles
                    objRec("Show Exact Permissions").Value = strExactPermisions

                    objRec.Update()
                    CloseRecordsetEx(objRec)
                End If
                CloseDBConnectionEx(objCon)
            End If
        End If
' Reached by falling through after a normal run and by Resume after an error. It closes whichever
' objects are still set.
Exit_Handler:
        If Not objRec Is Nothing Then CloseRecordsetEx(objRec)
        If Not objCon Is Nothing Then CloseDBConnectionEx(objCon)
        Exit Sub
Err_Handler:
        ' Logs the error number and text under this form and routine name before resuming at
        ' cleanup, so the caller never sees the error.
        mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmReplacePermissionWizard", "SaveFolderPermBuiltinReportLevelOptionsSQLForSearch")
        Resume Exit_Handler
    End Sub
    ''' <summary>
    ''' Same option save as the SQL routine, but the target follows
    ''' ADConnectionManager.BackEndDatabase. With MSAccess it uses [tblFolderPermReportLevelOptions]
    ''' through DeleteTableRows and ADODB objects. Otherwise it uses the PowerSearch table through
    ''' the Ex helpers.
    ''' </summary>
    Public Sub SaveFolderPermBuiltinReportLevelOptionsForSearch(ByVal strTaskName As String, ByVal strDBFullPath As String, ByVal strReportID As String, ByRef blnHideIdenticalPermissions As Boolean, ByRef blnIncludeFiles As Boolean, ByRef blnExactPermissions As Boolean)

        On Error GoTo Err_Handler
        Dim retVal As Boolean

        Dim objCon, objRec As Object

        Dim retValRS As Boolean
        Dim strExactPermissions, strIncludeFiles, strHideIdenticalPermissions As String

        objCon = Nothing
        objRec = Nothing
        ' retVal records whether the connection opened and retValRS whether the recordset opened.
        ' Either one being False skips the writes that depend on it.
        retVal = False
        retValRS = False

        If Not ISEmpty(strDBFullPath) And Not ISEmpty(strReportID) Then
            ' The back-end is checked again at each open and close so that every object is
            ' released by the helper family that created it. Mixing CloseRecordset with an
            ' Ex-opened recordset is avoided this way.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                DeleteTableRows("[tblFolderPermReportLevelOptions]", strDBFullPath, "[TaskName] = " & Quotes(strTaskName))
                objCon = CreateObject("ADODB.Connection")
                retVal = OpenConnection(objCon, strDBFullPath)
            Else
                ZapSQLTable("[PowerSearchtblFolderPermReportLevelOptions]", strDBFullPath, "[TaskName] = " & Quotes(strTaskName))
                retVal = OpenDBConnectionEx(objCon, strDBFullPath)
            End If
            If retVal = True Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    objRec = CreateObject("ADODB.Recordset")
                    retValRS = OpenRecordSet(objRec, "SELECT * FROM [tblFolderPermReportLevelOptions] WHERE 1=2", objCon, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    retValRS = mGlob.OpenRecordsetEx(objCon, objRec, "SELECT * FROM [PowerSearchtblFolderPermReportLevelOptions] WHERE 1=2")
                End If

                ' Only one options row is written per call, so a task holds a single row after the
                ' earlier deletion.
                If retValRS = True Then
                    strHideIdenticalPermissions = IIf(blnHideIdenticalPermissions = True, "Y", "N")
                    strIncludeFiles = IIf(blnIncludeFiles = True, "Y", "N")
                    strExactPermissions = IIf(blnExactPermissions = True, "Y", "N")

                    objRec.AddNew()

                    objRec("TaskName").Value = strTaskName
                    objRec("ReportID").Value = strReportID
                    objRec("Hide Identical Permissions").Value = strHideIdenticalPermissions
                    objRec("Include Files").Value = strIncludeFiles
                    objRec("Show Exact Permissions").Value = strExactPermissions

                    objRec.Update()

                    ' The close helper chosen here must match the open helper chosen above.
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(objRec, True)
                    Else
                        CloseRecordsetEx(objRec)
                    End If
                End If

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(objCon)
                Else
                    CloseDBConnectionEx(objCon)
                End If
            End If
        End If
' Runs on both success and error. It chooses the close helper by the same back-end test, so
' objects opened on either path are released consistently.
Exit_Handler:
        If Not objRec Is Nothing Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseRecordset(objRec, True)
            Else
                CloseRecordsetEx(objRec)
            End If

        End If
        If Not objCon Is Nothing Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseConnection(objCon)
            Else
                CloseDBConnectionEx(objCon)
            End If
        End If
        Exit Sub
Err_Handler:
        ' After logging, control returns to Exit_Handler, so a failure mid-write still closes the
        ' connection. Rows already deleted for the task stay deleted.
        mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmReplacePermissionWizard", "SaveFolderPermBuiltinReportLevelOptionsForSearch")
        Resume Exit_Handler
    End Sub
#End Region
End Class
End Namespace
