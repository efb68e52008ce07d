' Saves a revoke-CAP search under a task name and loads it back into the wizard's controls. Each
' save routine first deletes the rows already stored for that task name, then opens a connection
' and an empty recordset and appends fresh rows, so saving the same task again replaces its rows
' instead of adding copies. At every step ADConnectionManager.BackEndDatabase picks the Access or
' SQL Server route: which delete helper, table name, open call and close call. On SQL Server the
' table names carry a prefix, which is either the fixed "PermissionManager" or the sResName passed
' in or looked up. LoadExistingSearch runs the reverse path: options, then report name and
' description, then shared folders, then, when ModeRadioButton is checked, the central policies
' and the selected one.
#Region " Imports "
Imports NTFSSecurityManagementSuiteCommon
Imports NTFSSecurityManagementSuiteCommon.mGlob
Imports NtfsSecurityReports
Imports NtfsSecurityReports.StartupModule

#End Region

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmRevokeCAP
    Inherits Form

#Region "Variables"

#End Region
    ''' <summary>
    ''' Writes a single row (TaskName, Description, TYPE, ShareProfile) to the report-search table
    ''' after removing any rows with the same TaskName. getConn and getRecordSet are set to True
    ''' only when an open succeeds, so the Catch block closes only what was actually opened.
    ''' </summary>
    Private Sub SaveReportDetails(ByVal TaskName As String, ByVal Description As String, ByVal Typ As String, ByVal Shareprofile As String)
        Dim objConnection As Object = Nothing
        Dim objRecordset As Object = Nothing
        Dim getConn As Boolean = False
        Dim getRecordSet As Boolean = False

        Try
            ' The old rows are deleted through a helper that takes the database name, not
            ' objConnection, so the delete happens before this method's own connection is opened.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                'Establish Connection
                ReportHelpers.DeleteTableRows("tblRevokeCAPSearchReports", GObj_DataHandler.DbName("Permission Manager"), "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(TaskName))
                objConnection = CreateObject("ADODB.Connection")
                getConn = ReportHelpers.OpenConnection(objConnection, GObj_DataHandler.DbName("Permission Manager"))
            Else
                ' This SQL Server table name uses the fixed "PermissionManager" prefix.
                ' SaveCentralPolicyDetails and SaveSharedFolders instead receive their prefix as
                ' sResName.
                ReportHelpers.ZapSQLTable("[PermissionManagertblRevokeCAPSearchReports]", GObj_DataHandler.SingleSQLDbName("Permission Manager"), "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(TaskName))
                getConn = ReportHelpers.OpenDBConnectionEx(objConnection, GObj_DataHandler.SingleSQLDbName("Permission Manager"))

            End If

            If getConn = True Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    objRecordset = CreateObject("ADODB.Recordset")
                    ' "where 1=2" matches no rows, so the recordset comes back empty and only
                    ' supplies the field layout that AddNew needs. The optimistic lock lets Update
                    ' write the new row.
                    getRecordSet = ReportHelpers.OpenRecordSet(objRecordset, "Select * from [tblRevokeCAPSearchReports] where 1=2", objConnection, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic)
                Else
                    getRecordSet = OpenRecordsetEx(objConnection, objRecordset, "Select * from [PermissionManagertblRevokeCAPSearchReports] where 1=2")
                End If
                If getRecordSet = True Then
                    Err.Clear()
                    If Err.Number = 0 Then
                        objRecordset.AddNew()
                        objRecordset("TaskName") = TaskName
                        objRecordset("Description") = Description
                        objRecordset("TYPE") = Typ
                        objRecordset("ShareProfile") = Shareprofile
                        objRecordset.Update()
                    End If
                    ' The recordset is closed before the connection, each with the helper that
                    ' matches the backend used to open it.
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        ReportHelpers.CloseRecordset(objRecordset, True)
                    Else
                        ReportHelpers.CloseRecordsetEx(objRecordset)
                    End If
                End If

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseConnection(objConnection)
                Else
                    ReportHelpers.CloseDBConnectionEx(objConnection)
                End If
            End If
        Catch ex As Exception
            ' Inside a Catch, Visual Basic fills the Err object from the caught exception, so
            ' Err.Number and Err.Description describe that exception in the log entry.
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokeCAPWizard", "SaveReportDetails")
            If getRecordSet = True Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseRecordset(objRecordset, True)
                Else
                    ReportHelpers.CloseRecordsetEx(objRecordset)
                End If
            End If
            If getConn = True Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseConnection(objConnection)
                Else
                    ReportHelpers.CloseDBConnectionEx(objConnection)
                End If
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Writes one row per item in cboCentralPolicies for ReportName, and every row carries the same
    ''' SelectedPolicy. For example, items "A", "B", "C" with SelectedPolicy "B" produce three rows,
    ''' each with Selected Policy "B". With On Error Resume Next, a failing step is skipped and
    ''' execution moves on, and nothing is logged.
    ''' </summary>
    Private Sub SaveCentralPolicyDetails(ByRef cboCentralPolicies As ComboBox, ByRef CentralPolicyName As String, ByRef ReportName As String, ByRef SelectedPolicy As String, ByRef DB As String, sResName As String)
        On Error Resume Next
        Dim getConnection As Boolean
        Dim RowCount As Short
        Dim RecordSet As Object
        Dim objConnection As Object = Nothing
        Dim PolicyName As String = String.Empty
        Dim tRevokeCentralPolicies As String
        Dim vSelectedPolicy As String = String.Empty
        RecordSet = Nothing
        getConnection = False
        Dim getRecordSet As Boolean = False
        ' A null or empty combo returns before the delete runs, so rows saved earlier for
        ' ReportName stay in place.
        If cboCentralPolicies Is Nothing Then Exit Sub
        If cboCentralPolicies.Items.Count = 0 Then Exit Sub
        ' Only MSAccess and SQLServer are handled. For any other backend nothing is deleted,
        ' getConnection stays False, and no rows are written.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            objConnection = CreateObject("ADODB.Connection")
            ReportHelpers.DeleteTableRows("tblRevokeCentralPolicyDetails", DB, "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(ReportName))
            getConnection = ReportHelpers.OpenConnection(objConnection, DB)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            ReportHelpers.ZapSQLTable("[" & sResName & "tblRevokeCentralPolicyDetails]", DB, "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(ReportName))
            getConnection = ReportHelpers.OpenDBConnectionEx(objConnection, DB)
        End If

        If getConnection = True Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                RecordSet = CreateObject("ADODB.Recordset")
                getRecordSet = ReportHelpers.OpenRecordSet(RecordSet, "Select * from [tblRevokeCentralPolicyDetails] where 1=2", objConnection, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                ' The table name is sResName joined directly to "tblRevokeCentralPolicyDetails"
                ' inside the brackets. The same prefix must be used by the delete above and by
                ' LoadSelectedCAP when it reads.
                getRecordSet = OpenRecordsetEx(objConnection, RecordSet, "Select * from [" & sResName & "tblRevokeCentralPolicyDetails] where 1=2")
            End If
            If getRecordSet = True Then
                ' Rows are appended in combo order. Each item's ToString text becomes the Policy
                ' Name.
                For RowCount = 0 To cboCentralPolicies.Items.Count - 1
                    tRevokeCentralPolicies = cboCentralPolicies.Items(RowCount).ToString()
                    RecordSet.AddNew()
                    RecordSet("TaskName").Value = ReportName
                    RecordSet("Policy Name").Value = tRevokeCentralPolicies
                    RecordSet("Selected Policy").Value = SelectedPolicy
                    RecordSet.Update()
                Next
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseRecordset(RecordSet, True)
                Else
                    ReportHelpers.CloseRecordsetEx(RecordSet)
                End If
            End If
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ReportHelpers.CloseConnection(objConnection)
            Else
                ReportHelpers.CloseDBConnectionEx(objConnection)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Stores one row per DataGridView row for ReportName. Column 0 is the folder path and column 1
    ''' is the domain name. ReportID and the IncludeSubFolders and IncludeFiles flags are the same
    ''' on every row, with the flags written as "Y" or "N". A null grid or a grid with no rows
    ''' returns before anything is deleted.
    ''' </summary>
    Private Sub SaveSharedFolders(ByRef grdObj As DataGridView, ByRef IncludeSubFolders As Boolean, ByRef IncludeFiles As Boolean, ByRef ReportID As String, ByRef ReportName As String, ByRef CAPcollection As Collection, ByRef DB As String, ByVal sResName As String)
        On Error Resume Next

        Dim getConnection As Boolean
        Dim RowCount As Short
        Dim RecordSet As Object
        Dim objConnection As Object = Nothing
        Dim TreeViewsi As String = String.Empty
        Dim ServerName As String = String.Empty
        Dim DomFolderName As String = String.Empty
        RecordSet = Nothing
        getConnection = False
        Dim getRecordSet As Boolean = False
        If grdObj Is Nothing Then Exit Sub
        If grdObj.Rows.Count = 0 Then Exit Sub
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            objConnection = CreateObject("ADODB.Connection")
            ReportHelpers.DeleteTableRows("tblRevokeCAPSharedFoldersList", DB, "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(ReportName))
            getConnection = ReportHelpers.OpenConnection(objConnection, DB)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            ReportHelpers.ZapSQLTable("[" & sResName & "tblRevokeCAPSharedFoldersList]", DB, "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(ReportName))
            getConnection = ReportHelpers.OpenDBConnectionEx(objConnection, DB)
        End If

        If getConnection = True Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                RecordSet = CreateObject("ADODB.Recordset")
                getRecordSet = ReportHelpers.OpenRecordSet(RecordSet, "Select * from [tblRevokeCAPSharedFoldersList] where 1=2", objConnection, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                getRecordSet = OpenRecordsetEx(objConnection, RecordSet, "Select * from [" & sResName & "tblRevokeCAPSharedFoldersList] where 1=2")
            End If
            If getRecordSet = True Then
                For RowCount = 0 To grdObj.Rows.Count - 1
                    ' The placeholder row that shows this prompt text is skipped, so it is never
                    ' saved as a folder.
                    If grdObj.Rows(RowCount).Cells(0).Value = "Click here to add shared folder" Then
                        Continue For
                    Else
                        TreeViewsi = CType(grdObj.Rows(RowCount).Cells(0).Value, String)
                    End If
                    ' ServerName is the text between the leading "\\" and the next backslash. For
                    ' "\\FS1\Data", InStr(3, ..., "\") returns 6, the length is 6 - 3 = 3, and Mid
                    ' from position 3 gives "FS1". If a path has no backslash after the second
                    ' character, Mid raises, On Error Resume Next skips the assignment, and
                    ' ServerName stays empty for that row.
                    ServerName = String.Empty
                    ServerName = Mid(TreeViewsi, 3, (InStr(3, TreeViewsi, "\") - 3))
                    ' The domain comes from the second column of the same row. An empty cell
                    ' converts to Nothing and is stored as is.
                    DomFolderName = CType(grdObj.Rows(RowCount).Cells(1).Value, String)
                    RecordSet.AddNew()
                    RecordSet("TaskName").Value = ReportName
                    RecordSet("ReportID").Value = ReportID
                    RecordSet("ServerName").Value = ServerName
                    RecordSet("Folder Path").Value = TreeViewsi
                    ' IIf evaluates both branches and returns an Object. Here it simply yields "Y"
                    ' for True and "N" for False.
                    RecordSet("Include subFolders").Value = IIf(IncludeSubFolders, "Y", "N")
                    RecordSet("Include Files").Value = IIf(IncludeFiles, "Y", "N")
                    RecordSet("DomainName").Value = DomFolderName
                    RecordSet.Update()
                Next
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseRecordset(RecordSet, True)
                Else
                    ReportHelpers.CloseRecordsetEx(RecordSet)
                End If
            End If
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ReportHelpers.CloseConnection(objConnection)
            Else
                ReportHelpers.CloseDBConnectionEx(objConnection)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Replaces the options row for TaskName with one row holding two "Y"/"N" flags: RevokeCAP and
    ''' RevokeSpecifiedCAP. It uses the same delete, empty-recordset, AddNew and cleanup pattern as
    ''' SaveReportDetails, including the fixed "PermissionManager" prefix on SQL Server.
    ''' </summary>
    Private Sub SaveSelectedOptions(ByVal TaskName As String, ByRef blnRevokeCAP As Boolean, ByRef blnRevokeSpecifiedcap As Boolean)
        Dim objConnection As Object = Nothing
        Dim objRecordset As Object = Nothing
        Dim getConn As Boolean = False
        Dim getRecordSet As Boolean = False
        Dim tblRevokeCAP, tRevokeSpecifiedcap As String

        tblRevokeCAP = String.Empty
        tRevokeSpecifiedcap = String.Empty


        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                'Establish Connection
                ReportHelpers.DeleteTableRows("tblRevokeCAPOptions", GObj_DataHandler.DbName("Permission Manager"), "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(TaskName))
                objConnection = CreateObject("ADODB.Connection")
                getConn = ReportHelpers.OpenConnection(objConnection, GObj_DataHandler.DbName("Permission Manager"))
            Else
                ReportHelpers.ZapSQLTable("[PermissionManagertblRevokeCAPOptions]", GObj_DataHandler.SingleSQLDbName("Permission Manager"), "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(TaskName))
                getConn = ReportHelpers.OpenDBConnectionEx(objConnection, GObj_DataHandler.SingleSQLDbName("Permission Manager"))

            End If

            If getConn = True Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    objRecordset = CreateObject("ADODB.Recordset")
                    getRecordSet = ReportHelpers.OpenRecordSet(objRecordset, "Select * from [tblRevokeCAPOptions] where 1=2", objConnection, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic)
                Else
                    getRecordSet = OpenRecordsetEx(objConnection, objRecordset, "Select * from [PermissionManagertblRevokeCAPOptions] where 1=2")
                End If
                If getRecordSet = True Then
                    ' The Boolean flags are turned into the single-character "Y"/"N" form that the
                    ' save routines use for every flag column.
                    tblRevokeCAP = IIf(blnRevokeCAP = True, "Y", "N")
                    tRevokeSpecifiedcap = IIf(blnRevokeSpecifiedcap = True, "Y", "N")

                    Err.Clear()
                    If Err.Number = 0 Then
                        objRecordset.AddNew()
                        objRecordset("TaskName") = TaskName
                        objRecordset("RevokeCAP") = tblRevokeCAP
                        objRecordset("RevokeSpecifiedCAP") = tRevokeSpecifiedcap
                        objRecordset.Update()
                    End If
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        ReportHelpers.CloseRecordset(objRecordset, True)
                    Else
                        ReportHelpers.CloseRecordsetEx(objRecordset)
                    End If
                End If

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseConnection(objConnection)
                Else
                    ReportHelpers.CloseDBConnectionEx(objConnection)
                End If
            End If
        Catch ex As Exception
            ' Only a failure raised as an exception reaches this log call. The helpers' Boolean
            ' results are checked in the Try block and are never logged.
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokeCAPWizard", "SaveSelectedOptions")
            If getRecordSet = True Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseRecordset(objRecordset, True)
                Else
                    ReportHelpers.CloseRecordsetEx(objRecordset)
                End If
            End If
            If getConn = True Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseConnection(objConnection)
                Else
                    ReportHelpers.CloseDBConnectionEx(objConnection)
                End If
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Restores a saved search into the form in a fixed order: the options, then the report name
    ''' and description, then the shared-folder grid, and finally, in one mode, the central-policy
    ''' combo. Any exception stops the remaining steps and is logged. Steps already done are left in
    ''' place.
    ''' </summary>
    Public Sub LoadExistingSearch(ByVal strReportName As String)
        Dim ConnectionOpened As Boolean = False
        Dim ActiveDirReportID As Dictionary(Of String, List(Of String))
        Dim ActiveDirReportlst As List(Of String)
        ActiveDirReportID = New Dictionary(Of String, List(Of String))
        ActiveDirReportlst = New List(Of String)
        Dim strSelectedCAPProfile As String = String.Empty
        Dim DefaultReportDescription As String = String.Empty
        Dim DefaultReportName As String = String.Empty
        Dim tClientID As String = String.Empty
        Dim DefaultClientID As String = String.Empty

        Try
            'Load Selected options that are required for the selected reportname
            LoadSelectedOptions(strReportName)

            'Load Report and Report Description
            ReportHelpers.GetReportDetailsforRevokeCAP(strReportName, DefaultReportName, DefaultReportDescription, ConnectionOpened)
            ' DefaultReportName and DefaultReportDescription start empty and are read after the
            ' call above. The name text box always shows strReportName, and the fetched
            ' description goes to the scope box.
            IntializeReportInfo(strReportName, DefaultReportDescription)
            If DomainComboBox.Items.Count > 0 Then
                ' DomainComboBox gets the fetched name only when it already has items. Otherwise
                ' its text is left unchanged.
                DomainComboBox.Text = DefaultReportName
            End If
            'Load Shared Folders
            PermissionGrid.Rows.Clear()
            ' The grid is cleared first so that loading a second search does not add rows on top
            ' of the first one's rows.
            LoadSharedFolders(PermissionGrid, ConfirmCheckBox, IncludeCheckBox, strReportName, SelectedShares)
            ' The combo is enabled while LoadSelectedCAP fills it and the selection is applied,
            ' then disabled again. The stored selection is applied only when it is one of the
            ' combo's items. This avoids setting SelectedItem to a value that is not in the list.
            If ModeRadioButton.Checked = True Then
                ReportComboBox.Enabled = True
                LoadSelectedCAP(strReportName, ReportComboBox, strSelectedCAPProfile)
                If ReportComboBox.Items.Contains(strSelectedCAPProfile) Then
                    ReportComboBox.SelectedItem = strSelectedCAPProfile
                End If
                ReportComboBox.Enabled = False
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokeCAPWizard", "LoadExistingSearch")
            Exit Sub
        End Try
    End Sub


#Region "Functions"

    ''' <summary>
    ''' Adds each saved Policy Name for ReportName to objCombobox, skipping names already present,
    ''' so loading twice does not duplicate items. selecteditem gets the Selected Policy from the
    ''' last row read. Because SaveCentralPolicyDetails writes the same value on every row, any row
    ''' gives the same result. On Error Resume Next lets the method reach the final unlock and
    ''' cursor reset even after a failure.
    ''' </summary>
    Public Sub LoadSelectedCAP(ByVal ReportName As String, ByRef objCombobox As ComboBox, ByRef selecteditem As String)
        On Error Resume Next
        Dim getConnection As Boolean
        Dim objConnection As Object = Nothing
        Dim objSelectedCAPRecordset As Object = Nothing
        getConnection = False
        Dim getResordset As Boolean = False
        Dim strsql As String
        Dim Polic As String
        Dim sResName As String = String.Empty

        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Dim Ws As IntPtr = objCombobox.Handle

        ' LockWindowUpdate stops the combo from redrawing while items are added. Windows allows
        ' only one locked window at a time, and the lock is released at the end by passing 0.
        ReportHelpers.LockWindowUpdate(Ws.ToInt32)

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            objConnection = CreateObject("ADODB.Connection")
            getConnection = ReportHelpers.OpenConnection(objConnection, GObj_DataHandler.DbName("Permission Manager"))

        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            getConnection = ReportHelpers.OpenDBConnectionEx(objConnection, GObj_DataHandler.SingleSQLDbName("Permission Manager"))
            ' Unlike the save routines, which receive the prefix as a parameter, this method looks
            ' up the SQL Server table prefix itself.
            sResName = GObj_DataHandler.GetTableResName("Permission Manager")

        End If

        If getConnection = True Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objSelectedCAPRecordset = CreateObject("ADODB.Recordset")
                strsql = "Select * from [tblRevokeCentralPolicyDetails] where [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(ReportName)
                ' The rows are only read, so a forward-only, read-only recordset is enough.
                getResordset = ReportHelpers.OpenRecordSet(objSelectedCAPRecordset, strsql, objConnection, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockReadOnly)

            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then

                strsql = "Select * from [" & sResName & "tblRevokeCentralPolicyDetails] where [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(ReportName)
                getResordset = OpenRecordsetEx(objConnection, objSelectedCAPRecordset, strsql)

            End If

            If getResordset = True Then
                Do While Not objSelectedCAPRecordset.EOF
                    Polic = CType(objSelectedCAPRecordset("Policy Name").Value, String)
                    ' Each row overwrites selecteditem. With rows ("A","B"), ("B","B") it ends as
                    ' "B", and the combo gains "A" and "B" unless they are already present.
                    selecteditem = CType(objSelectedCAPRecordset("Selected Policy").Value, String)
                    Err.Clear()
                    If Not objCombobox.Items.Contains(Polic) Then objCombobox.Items.Add(Polic)
                    objSelectedCAPRecordset.MoveNext()
                Loop

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseRecordset(objSelectedCAPRecordset, True)
                Else
                    ReportHelpers.CloseRecordsetEx(objSelectedCAPRecordset)
                End If
            End If

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ReportHelpers.CloseConnection(objConnection)
            Else
                ReportHelpers.CloseDBConnectionEx(objConnection)
            End If
        End If

        ' Called on every path, including when no connection opened, so the combo is never left
        ' locked. The cursor is also restored here.
        ReportHelpers.LockWindowUpdate(0)
        System.Windows.Forms.Cursor.Current = Cursors.Default
    End Sub


    ''' <summary>
    ''' Shows the loaded task's name in a read-only name box so it cannot be edited, and puts the
    ''' description in the scope box. Any exception is logged, and the method returns without
    ''' rethrowing.
    ''' </summary>
    Public Sub IntializeReportInfo(ByVal ReportName As String, ByVal ReportDescription As String)
        Try
            ReportNameTextBox.Text = ReportName
            ReportNameTextBox.ReadOnly = True
            ScopeTextBox.Text = ReportDescription

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokeCAPWizard", "IntializeReportInfo")
            Exit Sub
        End Try
    End Sub

#End Region

End Class
End Namespace
