' Saves Power Search wizard settings to the report database and renames rows keyed by task name.
' Every step branches on the backend. MS Access uses an ADODB connection created here and plain
' table names. SQL Server uses table names prefixed with ADConnectionManager.GetSQLTablesName plus
' a further part. Each save method first deletes the task's rows and opens a connection. It then
' opens an empty recordset that carries the table's columns, appends new rows, and closes
' recordset and connection with the helper that matches the backend. The two update methods
' instead run a single UPDATE that moves rows from the task name held in _lastSearchTerm to a new
' name.
Imports NTFSSecurityManagementSuiteCommon
Imports NtfsSecurityReports

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmPowerSearchWizard
    Inherits System.Windows.Forms.Form

#Region " For Powersearch Custom Field "

    ''' <summary>
    ''' Writes one tblSharedFoldersList row for each real grid row. Column 0 of the grid holds the
    ''' path, column 1 the include-subfolders flag and column 2 the level, and the row Tag holds the
    ''' domain. An entry in SharedFolderColl for the same path takes precedence over the grid's
    ''' columns 1 and 2. Tabborderlevel is only used on SQL Server, as part of the table name.
    ''' </summary>
    Private Sub SaveSharedFolderListForSearch(ByRef DataGridView As DataGridView,
                                                    ByRef strReportID As String,
                                                    ByRef strTaskName As String,
                                                    ByRef SharedFolderColl As Collection,
                                       ByRef strDBFullPath As String, ByVal Tabborderlevel As String)


        ' Resume Next keeps the loop going past a failing row, including a collection lookup for a
        ' path that has no entry.
        On Error Resume Next
        Dim IncludeSubfolders As Boolean
        Dim subFolderLevel As Int16
        Dim objMyConn As Object = Nothing
        Dim blnIsEnumShare As Boolean
        Dim intLoop As Int16
        Dim FolderInfoRef As SharedFolderInfo
        Dim strServerName As String = String.Empty
        Dim strFolderPath As String = String.Empty
        Dim LsDomain As String = String.Empty
        Dim blnIsDBOpened As Boolean
        Dim blnHasRecords As Boolean
        Dim ss() As String

        blnIsEnumShare = False
        ' A Nothing or empty grid exits before the delete, so the task's existing rows stay in the
        ' table.
        If DataGridView Is Nothing Then
            Exit Sub
        ElseIf DataGridView.Rows.Count = 0 Then
            Exit Sub
        End If
        Dim RsSharedFoldersList As Object = Nothing
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            objMyConn = CreateObject("ADODB.Connection")
            'Zap Table before saving Scope Level information  
            ReportHelpers.DeleteTableRows("tblSharedFoldersList", strDBFullPath, "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName))
            ' The connection opens only after the delete, so a failed open leaves the task with no
            ' saved rows at all.
            blnIsDBOpened = ReportHelpers.OpenConnection(objMyConn, strDBFullPath)
        Else
            'Zap Table before saving Scope Level information  
            ReportHelpers.ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName & Tabborderlevel & "tblSharedFoldersList]", strDBFullPath, "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName))
            blnIsDBOpened = ReportHelpers.OpenDBConnectionEx(objMyConn, strDBFullPath)
        End If
        If blnIsDBOpened Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                RsSharedFoldersList = CreateObject("ADODB.Recordset")
                ' The condition 1=2 matches no row, giving an empty forward-only recordset with
                ' the table's columns that AddNew can append to.
                blnHasRecords = ReportHelpers.OpenRecordSet(RsSharedFoldersList, "Select * from [tblSharedFoldersList] where 1=2",
                                                       objMyConn,
                                                        ReportHelpers.CursorTypes.adOpenForwardOnly,
                                                        ReportHelpers.LockTypes.adLockOptimistic)
            Else
                blnHasRecords = mGlob.OpenRecordsetEx(objMyConn, RsSharedFoldersList, "Select * from [" & ADConnectionManager.GetSQLTablesName & Tabborderlevel & "tblSharedFoldersList] where 1=2")
            End If
            ' If the recordset cannot be opened, no rows are written, but the connection is still
            ' closed below.
            If blnHasRecords Then
                For intLoop = 0 To DataGridView.Rows.Count - 1
                    ' The placeholder row that invites the user to add an entry is skipped and
                    ' never stored.
                    If DataGridView.Rows(intLoop).Cells(0).Value = "Click here to add server or shared folder" Then
                        'do nothing
                    Else

                        ' A path shown with the " (All Shares)" suffix is cut at the first "(" and
                        ' trimmed, so "\\srv01 (All Shares)" becomes "\\srv01". The cleaned text
                        ' is written back into the grid cell, so the grid itself changes.
                        If DataGridView.Rows(intLoop).Cells(0).Value.Contains(" (All Shares)") Then
                            ss = DataGridView.Rows(intLoop).Cells(0).Value.Split("(")
                            DataGridView.Rows(intLoop).Cells(0).Value = ss(0).Trim()
                        End If
                        ' When the helper returns True, the server is the text from position 3 up
                        ' to the next backslash. For "\\srv01\share", InStr from position 3 finds
                        ' "\" at 8, so Mid takes 8-3=5 characters, giving "srv01". The row is not
                        ' flagged for share enumeration.
                        If NTFSSecurityManagementSuiteCommon.mGlob.GetComputerNameFromUncPath(DataGridView.Rows(intLoop).Cells(0).Value, strServerName) Then
                            strServerName = Mid(DataGridView.Rows(intLoop).Cells(0).Value, 3, InStr(3, DataGridView.Rows(intLoop).Cells(0).Value, "\") - 3)
                            blnIsEnumShare = False
                        Else

                            ' Otherwise the whole entry is treated as a server name with its
                            ' leading backslashes removed ("\\srv01" gives "srv01"), and the row
                            ' is flagged for share enumeration.
                            strServerName = DataGridView.Rows(intLoop).Cells(0).Value
                            strServerName = strServerName.TrimStart(New Char() {Chr(92)})
                            blnIsEnumShare = True
                        End If

                        strFolderPath = DataGridView.Rows(intLoop).Cells(0).Value
                        LsDomain = DataGridView.Rows(intLoop).Tag
                        ' Reset first because, under Resume Next, a lookup of a missing key raises
                        ' an error and the assignment is skipped. Without this reset, the previous
                        ' row's folder info would be reused.
                        FolderInfoRef = Nothing
                        ' The collection is keyed by lowercase path, so the grid text is
                        ' lowercased for the lookup.
                        FolderInfoRef = SharedFolderColl.Item(LCase$(strFolderPath))
                        If Not FolderInfoRef Is Nothing Then
                            IncludeSubfolders = FolderInfoRef.IncludeSubFolders
                            subFolderLevel = FolderInfoRef.SubFolderLevel
                        Else
                            ' Grid columns are read only when the grid has more than two rows.
                            ' Otherwise IncludeSubfolders and subFolderLevel keep the previous
                            ' row's values, which are False and 0 on the first row.
                            If DataGridView.Rows.Count > 2 Then
                                IncludeSubfolders = DataGridView.Rows(intLoop).Cells(1).Value
                            End If

                            If DataGridView.Rows.Count > 2 Then
                                ' "All" is stored as level 0, and any other text is converted to
                                ' the Int16 level.
                                If DataGridView.Rows(intLoop).Cells(2).Value = "All" Then
                                    subFolderLevel = 0
                                Else
                                    subFolderLevel = DataGridView.Rows(intLoop).Cells(2).Value
                                End If
                            End If
                        End If
                        ' TaskName and ReportID are the same for every appended row, and only the
                        ' path-derived fields differ per row.
                        RsSharedFoldersList.AddNew()
                        RsSharedFoldersList("TaskName").Value = strTaskName
                        RsSharedFoldersList("ReportID").Value = strReportID
                        RsSharedFoldersList("ServerName").Value = strServerName
                        RsSharedFoldersList("Folder Path").Value = strFolderPath
                        RsSharedFoldersList("Folder Level").Value = subFolderLevel
                        RsSharedFoldersList("Include subFolders").Value = IncludeSubfolders
                        RsSharedFoldersList("DomainName").Value = LsDomain
                        RsSharedFoldersList("IsEnumerateShare").Value = blnIsEnumShare
                        RsSharedFoldersList.Update()

                    End If
                Next
                ' Each close helper is paired with its backend's open helper.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseRecordset(RsSharedFoldersList, True)
                Else
                    ReportHelpers.CloseRecordsetEx(RsSharedFoldersList)
                End If

            End If
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ReportHelpers.CloseConnection(objMyConn)
            Else
                ReportHelpers.CloseDBConnectionEx(objMyConn)
            End If

        End If


    End Sub

    ''' <summary>
    ''' Replaces the task's single row of folder-permission report options. Each Boolean choice is
    ''' stored as "Y" or "N", and strCustomFields is stored exactly as given.
    ''' </summary>
    Public Sub SaveFolderPermBuiltinReportLevelOptionsForSearch(ByVal strTaskName As String,
                                                ByVal strDBFullPath As String,
                                                ByVal strReportID As String,
                                                ByRef blnHideIdenticalPermissions As Boolean,
                                                ByRef blnIncludeFiles As Boolean,
                                                ByRef blnExactPermissions As Boolean,
                                                ByRef strCustomFields As String,
                               Optional ByRef Exact As Boolean = False,
                               Optional ByVal NotExact As Boolean = False)


        ' Any error jumps to L1, which logs it and resumes at L0 so the objects are still closed.
        On Error GoTo L1
        Dim CnMain As Object = Nothing
        Dim RsMain As Object = Nothing
        Dim blnIsDBOpened As Boolean
        Dim blnHasRecords As Boolean = False
        Dim eStrHideIdenticalPermissions As String
        Dim eStrIncludeFiles As String
        Dim eStrExactPermissions As String
        Dim Exactperm As String
        Dim NotExactperm As String


        ' When either the database path or the report ID is empty, nothing is deleted or written.
        If Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strDBFullPath) And Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strReportID) Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ReportHelpers.DeleteTableRows("[tblFolderPermReportLevelOptions]", strDBFullPath, "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName))
                CnMain = CreateObject("ADODB.Connection")
                blnIsDBOpened = ReportHelpers.OpenConnection(CnMain, strDBFullPath)
            Else
                ' On SQL Server the table name is the prefix followed by "PowerSearch", without
                ' the extra level part that the shared-folder save uses.
                ReportHelpers.ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName & "PowerSearchtblFolderPermReportLevelOptions]", strDBFullPath, "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName))
                blnIsDBOpened = ReportHelpers.OpenDBConnectionEx(CnMain, strDBFullPath)
            End If
            If blnIsDBOpened Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    RsMain = CreateObject("ADODB.Recordset")
                    blnHasRecords = ReportHelpers.OpenRecordSet(RsMain, "SELECT * FROM [tblFolderPermReportLevelOptions]" & " WHERE 1=2",
                                                        CnMain,
                                                        ReportHelpers.CursorTypes.adOpenForwardOnly,
                                                        ReportHelpers.LockTypes.adLockOptimistic)
                Else
                    blnHasRecords = mGlob.OpenRecordsetEx(CnMain, RsMain, "SELECT * FROM [" & ADConnectionManager.GetSQLTablesName & "PowerSearchtblFolderPermReportLevelOptions]" & " WHERE 1=2")
                End If
                If blnHasRecords Then
                    ' For example, blnHideIdenticalPermissions True and blnIncludeFiles False
                    ' store "Y" and "N" respectively.
                    eStrHideIdenticalPermissions = IIf(blnHideIdenticalPermissions, "Y", "N")
                    eStrIncludeFiles = IIf(blnIncludeFiles, "Y", "N")
                    eStrExactPermissions = IIf(blnExactPermissions, "Y", "N")
                    Exactperm = IIf(Exact, "Y", "N")
                    NotExactperm = IIf(NotExact, "Y", "N")
                    RsMain.AddNew()
                    RsMain("TaskName").Value = strTaskName
                    RsMain("ReportID").Value = strReportID
                    RsMain("Hide Identical Permissions").Value = eStrHideIdenticalPermissions
                    RsMain("Include Files").Value = eStrIncludeFiles
                    RsMain("Show Exact Permissions").Value = eStrExactPermissions
                    RsMain("Exact").value = Exactperm
                    RsMain("Not Exact").value = NotExactperm
                    RsMain("CustomFields") = strCustomFields
                    RsMain.Update()
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        ReportHelpers.CloseRecordset(RsMain, True)
                    Else
                        ReportHelpers.CloseRecordsetEx(RsMain)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseConnection(CnMain)
                Else
                    ReportHelpers.CloseDBConnectionEx(CnMain)
                End If
            End If
        End If

' L0 is reached both after normal completion and, through Resume L0, after a logged error. It
' closes whichever recordset and connection objects the variables still hold.
L0:
        If Not RsMain Is Nothing Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ReportHelpers.CloseRecordset(RsMain, True)
            Else
                ReportHelpers.CloseRecordsetEx(RsMain)
            End If
        End If

        If Not CnMain Is Nothing Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ReportHelpers.CloseConnection(CnMain)
            Else
                ReportHelpers.CloseDBConnectionEx(CnMain)
            End If
        End If

        Exit Sub

' The log entry names this method so the failing save can be located.
L1:
        mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "SaveFolderPermBuiltinReportLevelOptionsForSearch")
        Resume L0
    End Sub
    ''' <summary>
    ''' Renames the task in the host-list table, so every row whose TaskName equals _lastSearchTerm
    ''' gets strNewTaskName. Access opens the Power Search database file from DbName. SQL Server
    ''' uses SingleSQLDbName and places the GetTableResName value between the prefix and the table
    ''' name.
    ''' </summary>
    Private Sub UpdateServersForSearchReports(ByVal strCurrentTaskName As String, ByVal strNewTaskName As String)
        Try
            Dim blnIsDBOpened As Boolean
            Dim CnMain As Object = Nothing
            Dim strTableName As String = String.Empty
            Dim strSQL As String = String.Empty
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CnMain = CreateObject("ADODB.Connection")
                blnIsDBOpened = ReportHelpers.OpenConnection(CnMain, StartupModule.GObj_DataHandler.DbName("Power Search"))
                strSQL = "Update [tblHostsListForObjectEnum] Set [TaskName]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strNewTaskName) & "where [TaskName]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(_lastSearchTerm)

            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                blnIsDBOpened = ReportHelpers.OpenDBConnectionEx(CnMain, StartupModule.GObj_DataHandler.SingleSQLDbName("Power Search"))
                strTableName = StartupModule.GObj_DataHandler.GetTableResName("Power Search")
                strSQL = "Update [" & ADConnectionManager.GetSQLTablesName & strTableName & "tblHostsListForObjectEnum] Set [TaskName]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strNewTaskName) & "where [TaskName]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(_lastSearchTerm)

            End If
            ' With a backend other than Access or SQL Server, blnIsDBOpened stays False and no SQL
            ' is run.
            If blnIsDBOpened Then
                ' Finally closes the connection even when Execute throws, and the outer Catch then
                ' logs the error.
                Try
                    CnMain.Execute(strSQL)
                Finally
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        ReportHelpers.CloseConnection(CnMain)
                    Else
                        ReportHelpers.CloseDBConnectionEx(CnMain)
                    End If
                End Try
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "UpdateServersForSearchReports")
        End Try
    End Sub
    ''' <summary>
    ''' Same rename as the host-list method, applied to the host input settings table, with rows
    ''' matched on _lastSearchTerm.
    ''' </summary>
    Private Sub UpdateHostSettingsForSearchReports(ByVal strCurrentTaskName As String, ByVal strNewTaskName As String)
        Try
            Dim blnIsDBOpened As Boolean
            Dim CnMain As Object = Nothing
            Dim strTableName As String = String.Empty
            Dim strSQL As String = String.Empty
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CnMain = CreateObject("ADODB.Connection")
                blnIsDBOpened = ReportHelpers.OpenConnection(CnMain, StartupModule.GObj_DataHandler.DbName("Power Search"))
                strSQL = "Update [tblReportHostInputSettings] Set [TaskName]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strNewTaskName) & "where [TaskName]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(_lastSearchTerm)

            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                blnIsDBOpened = ReportHelpers.OpenDBConnectionEx(CnMain, StartupModule.GObj_DataHandler.SingleSQLDbName("Power Search"))
                strTableName = StartupModule.GObj_DataHandler.GetTableResName("Power Search")
                strSQL = "Update [" & ADConnectionManager.GetSQLTablesName & strTableName & "tblReportHostInputSettings] Set [TaskName]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strNewTaskName) & "where [TaskName]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(_lastSearchTerm)

            End If

            If blnIsDBOpened Then
                Try
                    CnMain.Execute(strSQL)
                Finally
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        ReportHelpers.CloseConnection(CnMain)
                    Else
                        ReportHelpers.CloseDBConnectionEx(CnMain)
                    End If
                End Try
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "UpdateHostSettingsForSearchReports")
        End Try
    End Sub
    ''' <summary>
    ''' Replaces the task's rows in strTableName with one row for each name in StrListOfPrivilege.
    ''' An empty list just clears the task's rows, and each entry adds its own row, duplicates
    ''' included.
    ''' </summary>
    Private Sub SaveSelectedAceList(ByVal strTableName As String,
                               ByVal strTaskName As String,
                               ByRef StrListOfPrivilege As List(Of String))
        Try


            Dim blnIsDBOpened As Boolean
            Dim CnPerm As Object = Nothing
            Dim RsPerm As Object = Nothing
            Dim blnHasRecords As Boolean = False
            Dim Name As String
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ReportHelpers.DeleteTableRows(strTableName, StartupModule.GObj_DataHandler.DbName("Power Search"), "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName))
                CnPerm = CreateObject("ADODB.Connection")
                blnIsDBOpened = ReportHelpers.OpenConnection(CnPerm, StartupModule.GObj_DataHandler.DbName("Power Search"))
            Else
                ' On SQL Server the table is the prefix, then "PowerSearch", then strTableName, in
                ' the single Power Search database.
                ReportHelpers.ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName & "PowerSearch" & strTableName & "]", StartupModule.GObj_DataHandler.SingleSQLDbName("Power Search"), "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName))
                blnIsDBOpened = ReportHelpers.OpenDBConnectionEx(CnPerm, StartupModule.GObj_DataHandler.SingleSQLDbName("Power Search"))
            End If
            If blnIsDBOpened Then
                ' The nested Finally blocks close the recordset before the connection, and both
                ' run even if appending a row throws.
                Try
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    RsPerm = CreateObject("ADODB.Recordset")
                    blnHasRecords = ReportHelpers.OpenRecordSet(RsPerm, "Select * from [" & strTableName & "] where 1=2",
                                                       CnPerm,
                                                        ReportHelpers.CursorTypes.adOpenForwardOnly,
                                                        ReportHelpers.LockTypes.adLockOptimistic)
                Else
                    blnHasRecords = mGlob.OpenRecordsetEx(CnPerm, RsPerm, "Select * from [" & ADConnectionManager.GetSQLTablesName & "PowerSearch" & strTableName & "] where 1=2")
                End If

                If blnHasRecords Then
                    Try
                    ' Each name becomes one row holding only the task name and that name, written
                    ' through the fields' default Value property.
                    For Each Name In StrListOfPrivilege
                        Err.Clear()
                        If Err.Number = 0 Then


                            RsPerm.AddNew()
                            RsPerm("TaskName") = strTaskName
                            RsPerm("Name") = Name
                            RsPerm.Update()
                        End If
                    Next
                    Finally

                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        ReportHelpers.CloseRecordset(RsPerm, True)
                    Else
                        ReportHelpers.CloseRecordsetEx(RsPerm)
                    End If
                    End Try

                End If
                Finally
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseConnection(CnPerm)
                Else
                    ReportHelpers.CloseDBConnectionEx(CnPerm)
                End If
                End Try
            End If


        Catch ex As Exception
            ' The exception is logged through the Err object, and the caller sees no error.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "SaveSelectedAceList")
        End Try
    End Sub

#End Region

End Class
End Namespace
