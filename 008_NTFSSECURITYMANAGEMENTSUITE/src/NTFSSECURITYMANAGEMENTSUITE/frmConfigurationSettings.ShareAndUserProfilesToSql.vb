' Configures SQL Server as the back end and moves locally saved share and user profile data into
' SQL tables. The setup routine reads the server and credentials from the form, writes the SQL
' settings file, stores the password through ProfileManagment and pushes the values into
' ADConnectionManager before starting the "SQLDB" status process. The three copy routines share
' one pattern: empty the destination SQL table, open a local .dat file through late-bound ADODB,
' read a forward-only, read-only recordset into a DataTable, then pass that table to CopyToSqlDb.
' Every routine acts only when the back end is SQL Server, and each logs any exception instead of
' raising it.
Imports System.Data.SqlClient
Imports System.DirectoryServices
Imports System.IO
Imports System.ServiceProcess
Imports NTFSSecurityManagementSuiteCommon
Imports Pelvera.Windows.Application.UI

Namespace NTFSSECURITYMANAGEMENTSUITE
    Partial Public Class frmConfigurationSettings
        Inherits Form


#Region "Thread Related Variables"
#End Region

#Region "Database Related Functions/Procedures"
        ''' <summary>
        ''' Takes the server, user name and password from the form's text controls. Choosing the
        ''' radio button switches the stored authentication mode and whether Kerberos is checked.
        ''' </summary>
        Public Function CreatePreliminarySQLDatabases() As Boolean
            Dim lServer As String = String.Empty
            Dim lUsername As String = String.Empty
            Dim lPassword As String = String.Empty
            Dim lCheckKerberos As Boolean
            Dim lFilePath As String = String.Empty
            lCheckKerberos = False
            Try
                ' When the back end is not SQL Server, none of the settings, credentials or status
                ' process are touched.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    lServer = OwnerTextBox.Text.Trim
                    lUsername = PrincipalComboBox.Text.Trim
                    lPassword = PrincipalTextBox.Text.Trim
                    ' The checked radio button means Windows authentication, and only that mode
                    ' sets the Kerberos flag passed to the settings writer. Any other state falls
                    ' back to SQL authentication.
                    If NoInheritRadio.Checked = True Then
                        ADConnectionManager.CurrentAuthMode = mGlob.AuthenticationMode.WindowsAuthentication
                        lCheckKerberos = True
                    Else
                        ADConnectionManager.CurrentAuthMode = mGlob.AuthenticationMode.SQLAuthentication
                    End If
                    ' The settings XML sits under the "Settings" folder resolved by
                    ' mGlob.CurrentPath, so the file name here must match wherever the settings
                    ' are read back.
                    lFilePath = Path.Combine(mGlob.CurrentPath("Settings", True), "SQLServerDetails.xml")
                    ' DisplayModules is turned into the text "ShowAll" for
                    ' ModulesToDisplay.ShowAll and "LicensedOnly" for every other value. The
                    ' remaining arguments copy the current ADConnectionManager enumeration and
                    ' filter settings into the file unchanged.
                    mGlob.CheckandCreateDatabaseSettings(lFilePath, "SQL", lCheckKerberos, lServer, lUsername, ADConnectionManager.EnumerationMode, CBool(ADConnectionManager.SQLDatabaseCreation), ADConnectionManager.LastlogonFilterDate, ADConnectionManager.IncludeLastlogonFilterDate, CStr(IIf(ADConnectionManager.DisplayModules = mGlob.ModulesToDisplay.ShowAll, "ShowAll", "LicensedOnly")), ADConnectionManager.IsADDomainControllers, ADConnectionManager.IsADServers, ADConnectionManager.IsADWorkstations, False)
                    ' The profile has to be added before the lookup below. ADConnectionManager
                    ' keeps the password that the profile store returns, not the raw text from the
                    ' form.
                    ProfileManagment.AddProfile(lUsername, lPassword)
                    ADConnectionManager.SQLServerName = lServer
                    ADConnectionManager.SQLServerUserName = lUsername
                    ADConnectionManager.SQLServerUserPassword = ProfileManagment.GetPasswordForProfile(lUsername)
                    ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer
                    ' Runs only after the settings file, profile and connection properties are all
                    ' in place, so the "SQLDB" process sees the new server and credentials.
                    statusupdater.StartProcess(Me, "SQLDB", Nothing)
                    ' Reached only if every earlier step succeeded. An exception skips it and
                    ' leaves the flag as it was.
                    _isInitialized = True
                End If
            Catch ex As Exception
                ' The exception is logged through the VB Err object and swallowed, so callers get
                ' no error from a failed setup.
                mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CreatePreliminarySQLDatabases")
            End Try
        End Function

        ''' <summary>
        ''' Copies rows from the tblShareSavedProfileDetails table of SavedShareProfile.dat into the
        ''' matching SQL table under the "SCPRSHARE" prefix.
        ''' </summary>
        Private Sub CopyShareSavedProfileDetails()
            Dim lCheckSourceAccess As Object
            Dim lCheckDestAccess As Object
            Dim lCheckSourceOpen As Boolean
            Dim lCheckDestOpen As Boolean
            Dim lSql As String
            Dim lMyDBName As String = String.Empty
            Dim lFSFileName As String = String.Empty
            Dim lDt As DataTable
            Dim lRow As DataRow
            lCheckSourceAccess = Nothing
            lCheckDestAccess = Nothing
            lCheckSourceOpen = False
            lCheckDestOpen = False
            lDt = New System.Data.DataTable
            lRow = Nothing
            ' Column names must equal the source field names, because each row is filled by field
            ' name. A source field with no matching column throws, and the error is logged before
            ' CopyToSqlDb runs.
            Dim lCol1 As New DataColumn("Profile Name", System.Type.GetType("System.String"))
            Dim lCol2 As New DataColumn("Share Path", System.Type.GetType("System.String"))
            Dim lCol3 As New DataColumn("Domain Name", System.Type.GetType("System.String"))
            Try
                lDt.Columns.Add(lCol1)
                lDt.Columns.Add(lCol2)
                lDt.Columns.Add(lCol3)
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    lMyDBName = ADConnectionManager.GetSQLDBName
                    lFSFileName = mGlob.CurrentPath("SavedShareProfile.dat", True)
                    ' The destination is emptied before the source is opened. If the file cannot
                    ' be opened or read, the SQL table is left empty. The table name joins
                    ' GetSQLTablesName, the prefix and the table name, which are the same prefix
                    ' and table name handed to CopyToSqlDb.
                    NtfsSecurityReports.ReportHelpers.ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName & "SCPRSHAREtblShareSavedProfileDetails]", lMyDBName, "")
                    lSql = "SELECT * FROM [tblShareSavedProfileDetails]"
                    lCheckSourceAccess = CreateObject("ADODB.Connection")
                    ' OpenConnection reports success as a Boolean. On False, the routine ends
                    ' quietly with only the clear done.
                    lCheckSourceOpen = NtfsSecurityReports.ReportHelpers.OpenConnection(lCheckSourceAccess, lFSFileName)
                    If lCheckSourceOpen = True Then
                        lCheckDestAccess = CreateObject("ADODB.Recordset")
                        ' A forward-only, read-only cursor is enough because the rows are read
                        ' once, in order, and never changed.
                        lCheckDestOpen = NtfsSecurityReports.ReportHelpers.OpenRecordSet(lCheckDestAccess, lSql, lCheckSourceAccess, NtfsSecurityReports.ReportHelpers.CursorTypes.adOpenForwardOnly, NtfsSecurityReports.ReportHelpers.LockTypes.adLockReadOnly)
                        If lCheckDestOpen = True Then
                            ' An empty source table skips the loop, and CopyToSqlDb is still
                            ' called with a DataTable that has columns but no rows.
                            While lCheckDestAccess.EOF = False
                                lRow = lDt.NewRow
                                For lRw As Integer = 0 To (lCheckDestAccess.Fields.Count - 1)
                                    ' Values are copied field by field into the column of the same
                                    ' name. For a source with three fields, for example, one pass
                                    ' fills "Profile Name", "Share Path" and "Domain Name".
                                    lRow.Item(lCheckDestAccess.Fields.Item(lRw).Name) = lCheckDestAccess.Fields.Item(lRw).Value
                                Next
                                lDt.Rows.Add(lRow)
                                lCheckDestAccess.MoveNext()
                            End While
                            ' Runs only after every source row has been buffered, and before the
                            ' recordset is closed.
                            CopyToSqlDb(lDt, "tblShareSavedProfileDetails", "SCPRSHARE")
                            NtfsSecurityReports.ReportHelpers.CloseRecordset(lCheckDestAccess, True)
                        End If
                        ' Closed whenever it was opened, even if the recordset failed to open.
                        NtfsSecurityReports.ReportHelpers.CloseConnection(lCheckSourceAccess)
                    End If
                End If
            Catch ex As Exception
                ' Errors are logged under this routine's name and not rethrown.
                mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CopyShareSavedProfileDetails")
            Finally
                ' Releases the COM and table references on every exit path, including after a
                ' logged error.
                lCheckSourceAccess = Nothing                                : lCheckDestAccess = Nothing
                lCheckSourceOpen = False                                    : lCheckDestOpen = False
                lDt = Nothing                                               : lMyDBName = Nothing                   : lFSFileName = Nothing
                lRow = Nothing                                              : lCol1 = Nothing                       : lCol2 = Nothing               : lCol3 = Nothing
            End Try
        End Sub
        ''' <summary>
        ''' Copies tblUserSavedProfileDetails from SavedUserProfile.dat into the SQL table under the
        ''' "SCPRUSER" prefix, following the same clear, read and bulk-copy steps as the share
        ''' routine.
        ''' </summary>
        Private Sub CopyUserSavedProfileDetails()
            Dim lCheckSourceAccess As Object
            Dim lCheckDestAccess As Object
            Dim lCheckSourceOpen As Boolean
            Dim lCheckDestOpen As Boolean
            Dim lSql As String
            Dim lMyDBName As String = String.Empty
            Dim lFSFileName As String = String.Empty
            Dim lDt As DataTable
            Dim lRow As DataRow
            lCheckSourceAccess = Nothing
            lCheckDestAccess = Nothing
            lCheckSourceOpen = False
            lCheckDestOpen = False
            lDt = New System.Data.DataTable
            lRow = Nothing
            Dim lCol1 As New DataColumn("Profile Name", System.Type.GetType("System.String"))
            ' "Profile Type" is typed Int32, so a source value that cannot convert to an integer
            ' throws during row filling and is caught by the handler below.
            Dim lCol2 As New DataColumn("Profile Type", System.Type.GetType("System.Int32"))
            Dim lCol3 As New DataColumn("Scan Profile Name", System.Type.GetType("System.String"))
            Dim lCol4 As New DataColumn("Account Name", System.Type.GetType("System.String"))
            Dim lCol5 As New DataColumn("Account Type", System.Type.GetType("System.String"))
            Dim lCol6 As New DataColumn("Host Name", System.Type.GetType("System.String"))
            Try
                lDt.Columns.Add(lCol1)
                lDt.Columns.Add(lCol2)
                lDt.Columns.Add(lCol3)
                lDt.Columns.Add(lCol4)
                lDt.Columns.Add(lCol5)
                lDt.Columns.Add(lCol6)

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    lMyDBName = ADConnectionManager.GetSQLDBName
                    ' This routine and CopyUserSavedProfiles read the same file, each from a
                    ' different table.
                    lFSFileName = mGlob.CurrentPath("SavedUserProfile.dat", True)
                    ' Empties only this table; the saved-profiles table in the same prefix is
                    ' cleared by its own routine.
                    NtfsSecurityReports.ReportHelpers.ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName & "SCPRUSERtblUserSavedProfileDetails]", lMyDBName, "")
                    lSql = "SELECT * FROM [tblUserSavedProfileDetails]"
                    lCheckSourceAccess = CreateObject("ADODB.Connection")
                    lCheckSourceOpen = NtfsSecurityReports.ReportHelpers.OpenConnection(lCheckSourceAccess, lFSFileName)
                    If lCheckSourceOpen = True Then
                        lCheckDestAccess = CreateObject("ADODB.Recordset")
                        lCheckDestOpen = NtfsSecurityReports.ReportHelpers.OpenRecordSet(lCheckDestAccess, lSql, lCheckSourceAccess, NtfsSecurityReports.ReportHelpers.CursorTypes.adOpenForwardOnly, NtfsSecurityReports.ReportHelpers.LockTypes.adLockReadOnly)
                        If lCheckDestOpen = True Then
                            While lCheckDestAccess.EOF = False
                                lRow = lDt.NewRow
                                For lRw As Integer = 0 To (lCheckDestAccess.Fields.Count - 1)
                                    lRow.Item(lCheckDestAccess.Fields.Item(lRw).Name) = lCheckDestAccess.Fields.Item(lRw).Value
                                Next
                                lDt.Rows.Add(lRow)
                                lCheckDestAccess.MoveNext()
                            End While
                            ' The table name and "SCPRUSER" prefix must match the names used in
                            ' the clear above, or the rows land beside the table that was emptied.
                            CopyToSqlDb(lDt, "tblUserSavedProfileDetails", "SCPRUSER")
                            NtfsSecurityReports.ReportHelpers.CloseRecordset(lCheckDestAccess, True)
                        End If
                        NtfsSecurityReports.ReportHelpers.CloseConnection(lCheckSourceAccess)
                    End If
                End If
            Catch ex As Exception
                ' Failures are logged under this routine's name and not rethrown.
                mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CopyUserSavedProfileDetails")
            Finally
                lCheckSourceAccess = Nothing                                : lCheckDestAccess = Nothing
                lCheckSourceOpen = False                                    : lCheckDestOpen = False
                lDt = Nothing                                               : lMyDBName = Nothing                   : lFSFileName = Nothing
                lRow = Nothing                                              : lCol1 = Nothing                       : lCol2 = Nothing               : lCol3 = Nothing
                lCol4 = Nothing                                             : lCol5 = Nothing                       : lCol6 = Nothing
            End Try

        End Sub

        ''' <summary>
        ''' Copies tblUserSavedProfiles from SavedUserProfile.dat into SQL under the "SCPRUSER"
        ''' prefix. Its nine columns include three Boolean flags for account and group kinds.
        ''' </summary>
        Private Sub CopyUserSavedProfiles()
            Dim lCheckSourceAccess As Object
            Dim lCheckDestAccess As Object
            Dim lCheckSourceOpen As Boolean
            Dim lCheckDestOpen As Boolean
            Dim lSql As String
            Dim lMyDBName As String = String.Empty
            Dim lFSFileName As String = String.Empty
            Dim lDt As DataTable
            Dim lRow As DataRow
            lCheckSourceAccess = Nothing
            lCheckDestAccess = Nothing
            lCheckSourceOpen = False
            lCheckDestOpen = False
            lDt = New System.Data.DataTable
            lRow = Nothing
            Dim lCol1 As New DataColumn("Profile Name", System.Type.GetType("System.String"))
            Dim lCol2 As New DataColumn("Profile Type", System.Type.GetType("System.Int32"))
            Dim lCol3 As New DataColumn("Scan Profile Name", System.Type.GetType("System.String"))
            Dim lCol4 As New DataColumn("Version", System.Type.GetType("System.String"))
            ' The three Boolean columns take each source value as it is, so a value that cannot
            ' convert to Boolean throws while the row is being filled.
            Dim lCol5 As New DataColumn("Is UserAccount", System.Type.GetType("System.Boolean"))
            Dim lCol6 As New DataColumn("Is LocalGroup", System.Type.GetType("System.Boolean"))
            Dim lCol7 As New DataColumn("Is GlobalGroup", System.Type.GetType("System.Boolean"))
            Dim lCol8 As New DataColumn("Host Name", System.Type.GetType("System.String"))
            Dim lCol9 As New DataColumn("Domain Name", System.Type.GetType("System.String"))

            Try
                lDt.Columns.Add(lCol1)
                lDt.Columns.Add(lCol2)
                lDt.Columns.Add(lCol3)
                lDt.Columns.Add(lCol4)
                lDt.Columns.Add(lCol5)
                lDt.Columns.Add(lCol6)
                lDt.Columns.Add(lCol7)
                lDt.Columns.Add(lCol8)
                lDt.Columns.Add(lCol9)

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    lMyDBName = ADConnectionManager.GetSQLDBName
                    lFSFileName = mGlob.CurrentPath("SavedUserProfile.dat", True)
                    ' The destination is emptied before the source is opened, so if the file
                    ' cannot be opened or read, the SQL table is left empty.
                    NtfsSecurityReports.ReportHelpers.ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName & "SCPRUSERtblUserSavedProfiles]", lMyDBName, "")
                    lSql = "SELECT * FROM [tblUserSavedProfiles]"
                    lCheckSourceAccess = CreateObject("ADODB.Connection")
                    lCheckSourceOpen = NtfsSecurityReports.ReportHelpers.OpenConnection(lCheckSourceAccess, lFSFileName)
                    If lCheckSourceOpen = True Then
                        lCheckDestAccess = CreateObject("ADODB.Recordset")
                        lCheckDestOpen = NtfsSecurityReports.ReportHelpers.OpenRecordSet(lCheckDestAccess, lSql, lCheckSourceAccess, NtfsSecurityReports.ReportHelpers.CursorTypes.adOpenForwardOnly, NtfsSecurityReports.ReportHelpers.LockTypes.adLockReadOnly)
                        If lCheckDestOpen = True Then
                            While lCheckDestAccess.EOF = False
                                lRow = lDt.NewRow
                                For lRw As Integer = 0 To (lCheckDestAccess.Fields.Count - 1)
                                    ' Same name-based copy as the other routines. For example, a
                                    ' source field named "Is LocalGroup" fills the column of that
                                    ' name, whatever its position.
                                    lRow.Item(lCheckDestAccess.Fields.Item(lRw).Name) = lCheckDestAccess.Fields.Item(lRw).Value
                                Next
                                lDt.Rows.Add(lRow)
                                lCheckDestAccess.MoveNext()
                            End While
                            ' Buffered rows are handed to CopyToSqlDb with the same table name and
                            ' prefix used for the clear above.
                            CopyToSqlDb(lDt, "tblUserSavedProfiles", "SCPRUSER")
                            NtfsSecurityReports.ReportHelpers.CloseRecordset(lCheckDestAccess, True)
                        End If
                        NtfsSecurityReports.ReportHelpers.CloseConnection(lCheckSourceAccess)
                    End If
                End If
            Catch ex As Exception
                ' Failures are logged under this routine's name and not rethrown.
                mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CopyUserSavedProfiles")
            Finally
                lCheckSourceAccess = Nothing                                : lCheckDestAccess = Nothing
                lCheckSourceOpen = False                                    : lCheckDestOpen = False
                lDt = Nothing                                               : lMyDBName = Nothing                   : lFSFileName = Nothing
                lRow = Nothing                                              : lCol1 = Nothing                       : lCol2 = Nothing               : lCol3 = Nothing
                lCol4 = Nothing                                             : lCol5 = Nothing                       : lCol6 = Nothing               : lCol7 = Nothing
                lCol8 = Nothing                                             : lCol9 = Nothing
            End Try
        End Sub
#End Region

    End Class
End Namespace
