' Reads and writes a Y/N configuration-pane flag held in a property-settings table, using ADO
' against an Access Filter database or a prefixed SQL Server table depending on the connection
' manager's back-end setting. It also writes the connection manager's settings to an XML settings
' file. InitializeEnumSettings reads that flag through GetConfigPaneSetting and the enumeration
' mode from the XML file. It applies both to the connection manager and, when it exists, the
' configuration settings form. The remaining helpers build a table-name array, probe whether a SQL
' Server accepts a connection, open and close SqlClient connections, and delete table rows. Each
' routine opens and closes its own connections; the shared state is the connection manager's
' properties.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports VB = Microsoft.VisualBasic
Imports System.Xml
Imports Microsoft.VisualBasic.Compatibility
Imports NTFSSecurityManagementSuiteCommon

Namespace NtfsSecurityReports
Partial Module ReportHelpers

    '==========================================================================
    'Routine Name: SetConfigPaneVisibleSetting
    '
    '    Purpose:  This routine set the value for ShowConfigPane in the
    '              Filter DB or tblCustomPropertySettings tables
    '
    '
    ' Parameters: blnActionPaneAlertSetting - either True or False
    '
    '      Return: Nothing
    '==========================================================================
    Public Sub SetConfigPaneVisibleSetting(ByRef blnActionPaneAlertSetting As Boolean)

        ' These ADO objects are created only in the Access branch; the SQL branch hands the
        ' still-Nothing connection to OpenDBConnectionEx.
        Dim objTempConnection As Object = Nothing
        Dim objTempRS As Object = Nothing

        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                objTempConnection = CreateObject("ADODB.Connection")
                objTempRS = CreateObject("ADODB.Recordset")

                If OpenConnection(objTempConnection, StartupModule.GObj_DataHandler.DbName("Filter")) Then
                    ' True becomes 'Y' and False becomes 'N'; readers compare against "Y", so
                    ' anything else reads as off. Only the ShowConfigPane row changes, and if that
                    ' row is missing no row is inserted. adExecuteNoRecords tells ADO not to build
                    ' a result recordset.
                    objTempConnection.Execute("Update tblCustomPropertySettings set [Property Value] = '" & IIf(blnActionPaneAlertSetting, "Y", "N") & "' WHERE [Property Name] = 'ShowConfigPane'", , adExecuteNoRecords)
                    CloseConnection(objTempConnection)
                End If

            Else

                If OpenDBConnectionEx(objTempConnection, StartupModule.GObj_DataHandler.SingleSQLDbName("Filter")) Then
                    ' The table name is the GetSQLTablesName prefix plus the Filter resource name,
                    ' bracketed as one identifier; for example prefix P and resource R give
                    ' [PRtblCustomPropertySettings].
                    objTempConnection.Execute("Update [" & ADConnectionManager.GetSQLTablesName() & StartupModule.GObj_DataHandler.GetTableResName("Filter") & "tblCustomPropertySettings] set [Property Value] = '" & IIf(blnActionPaneAlertSetting, "Y", "N") & "' WHERE [Property Name] = 'ShowConfigPane'", , adExecuteNoRecords)

                    CloseDBConnectionEx(objTempConnection)
                End If


            End If
        Catch ex As Exception
            ' Errors are logged and not rethrown, so the caller gets no sign that the update
            ' failed.
            Call WriteToLog(Err.Number, Err.Description, "mGlob", "SetConfigPaneVisibleSetting")

        Finally
            ' This cleanup runs on success and failure alike and uses CloseConnection for both
            ' back ends.
            CloseRecordset(objTempRS)
            CloseConnection(objTempConnection)

        End Try

    End Sub

    '==========================================================================
    'Routine Name: SetEnumerationSetting
    '
    '    Purpose:  This routine writes the value for EnumerationMode in the
    '              SQLServerDetails.xml file
    '
    '
    ' Parameters: None
    '
    '      Return: Nothing
    '==========================================================================
    Public Sub SetEnumerationSetting()

        Dim objTempConnection As Object = Nothing
        Dim objTempRS As Object = Nothing
        Try

            ' Writes the whole settings set, not only the enumeration mode, with every value read
            ' from the connection manager at call time, so callers must set those properties
            ' first. A DisplayModules value of 0 is written as "ShowAll" and any other value as
            ' "LicensedOnly". Windows authentication becomes True and any other mode False.
            CheckandCreateDatabaseSettings(IO.Path.Combine(CurrentPath("Settings"), "SQLServerDetails.xml"), _
                                           IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, MDB_DATABASE, SQL_DATABASE), _
                                           IIf(ADConnectionManager.CurrentAuthMode = mGlob.AuthenticationMode.WindowsAuthentication, True, False), _
                                           ADConnectionManager.SQLServerName, _
                                           ADConnectionManager.SQLServerUserName, _
                                           ADConnectionManager.EnumerationMode, _
                                           ADConnectionManager.SQLDatabaseCreation, ADConnectionManager.LastlogonFilterDate, _
                                           ADConnectionManager.IncludeLastlogonFilterDate, IIf(ADConnectionManager.DisplayModules = 0, "ShowAll", "LicensedOnly"), _
                                           ADConnectionManager.IsADDomainControllers, ADConnectionManager.IsADServers, ADConnectionManager.IsADWorkstations, False)

        Catch ex As Exception
            ' Failures are logged only; the XML file may be left unwritten without the caller
            ' knowing.
            Call WriteToLog(Err.Number, Err.Description, "mGlob", "SetEnumerationSetting")

        Finally
            ' The close helper is chosen by back end, matching the Access or SQL helper pair used
            ' elsewhere in this module.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseRecordset(objTempRS)
            Else
                CloseRecordsetEx(objTempRS)
            End If
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseConnection(objTempConnection)
            Else
                CloseDBConnectionEx(objTempConnection)
            End If

        End Try

    End Sub

    '==========================================================================
    'Routine Name: GetConfigPaneSetting
    '
    '    Purpose:  This routine gets the value for ShowConfigPane in the
    '              Filter DB or tblCustomPropertySettings tables
    '              
    '
    ' Parameters: strShowActionPane = Variable that receives the ShowConfigPane value
    '             strAutoHideMode = Variable that receives the EnumMode value
    '
    '
    '      Return: 'True - if at least one setting row was read.
    '              'False - otherwise or if an execution error occurs.
    '==========================================================================
    Public Function GetConfigPaneSetting(Optional ByRef strShowActionPane As String = "", _
                                                  Optional ByRef strAutoHideMode As String = "") As Boolean
        Dim objFilterConnection As Object = Nothing
        Dim objFilterRS As Object = Nothing

        ' This holds whether the recordset opened; the function's own result is set separately,
        ' inside the row loop.
        Dim blnReturnValue As Boolean = False
        Dim blnFilterConOpen As Boolean = False
        Dim temp_PrptmyName As Object

        Try
            ' Access opens the Filter database by file name, and other back ends open the single
            ' SQL Filter database; both paths set blnFilterConOpen from the open helper's result.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objFilterConnection = CreateObject("ADODB.Connection")
                objFilterRS = CreateObject("ADODB.Recordset")
                blnFilterConOpen = OpenConnection(objFilterConnection, StartupModule.GObj_DataHandler.DbName("Filter"))

            Else
                blnFilterConOpen = OpenDBConnectionEx(objFilterConnection, StartupModule.GObj_DataHandler.SingleSQLDbName("Filter"))

            End If

            If blnFilterConOpen Then

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ' Access reads the whole table through a dynamic cursor with pessimistic
                    ' locking, while SQL reads through OpenRecordsetEx using the prefixed table
                    ' name.
                    blnReturnValue = OpenRecordSet(objFilterRS, "Select * from tblCustomPropertySettings", objFilterConnection, CursorTypes.adOpenDynamic, LockTypes.adLockPessimistic)
                Else
                    blnReturnValue = OpenRecordsetEx(objFilterConnection, objFilterRS, _
                                                      "Select * from [" & ADConnectionManager.GetSQLTablesName() & StartupModule.GObj_DataHandler.GetTableResName("Filter") & "tblCustomPropertySettings]")
                End If

                If blnReturnValue Then
                    ' Every row is scanned; if a name appears twice, the later row's value wins.
                    ' Rows with other names are skipped but still count as read. For example, rows
                    ' (ShowConfigPane, Y) and (EnumMode, 1) give "Y" and "1" and return True. An
                    ' empty table leaves both ByRef arguments at the caller's values and returns
                    ' False.
                    While Not objFilterRS.EOF
                        temp_PrptmyName = objFilterRS("Property Name").Value
                        If temp_PrptmyName = "ShowConfigPane" Then
                            strShowActionPane = objFilterRS("Property Value").Value

                        ElseIf temp_PrptmyName = "EnumMode" Then
                            strAutoHideMode = objFilterRS("Property Value").Value
                        End If
                        objFilterRS.MoveNext()
                        ' The result turns True on the first row read and stays False when the
                        ' table is empty or the recordset fails to open.
                        GetConfigPaneSetting = True
                    End While
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(objFilterRS)
                    Else
                        CloseRecordsetEx(objFilterRS)
                    End If
                End If

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(objFilterConnection)
                Else
                    CloseDBConnectionEx(objFilterConnection)
                End If
            End If

        Catch ex As Exception
            ' An exception returns False even if some rows were already read, so the ByRef
            ' arguments may hold values from those rows.
            GetConfigPaneSetting = False

        Finally
            ' This cleanup runs on every path, including exceptions, and picks the close helper by
            ' back end.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseRecordset(objFilterRS)
            Else
                CloseRecordsetEx(objFilterRS)
            End If
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseConnection(objFilterConnection)
            Else
                CloseDBConnectionEx(objFilterConnection)
            End If

        End Try

    End Function


    '==========================================================================
    'Routine Name: InitializeEnumSettings
    '
    '    Purpose:  This routine reads the ShowConfigPane value from
    '              GetConfigPaneSetting() and the enumeration settings from
    '              the SQLServerDetails.xml file, then applies them to the
    '              connection manager and the configuration settings form
    '
    ' Parameters: None
    '
    '      Return: Nothing
    '        Date: 06/01/2010
    '==========================================================================
    Public Sub InitializeEnumSettings()
        Dim intEnumMode As Integer
        Dim strShowActionPane As String = String.Empty
        Dim strAutoHidePane As String = String.Empty
        Dim blnIsADDC As Boolean = False
        Dim blnIsADSrvs As Boolean = False
        Dim blnIsADWstns As Boolean = False

        Try
            ' The return value is ignored; when the read fails, strShowActionPane stays empty,
            ' which is not "Y", so the Else branch runs.
            GetConfigPaneSetting(strShowActionPane, strAutoHidePane)

            'Getting the Enumeration Settings
            StartupModule.FindEnumMode(IO.Path.Combine(CurrentPath("Settings"), "SQLServerDetails.xml"), intEnumMode) ' 0- licensed only / 1- specific - AD

            ' The three AD flags are read from the XML file only in mode 1; otherwise they stay
            ' False and are written to the form as unchecked.
            If intEnumMode = 1 Then
                StartupModule.FindEnumSettingsforAD(IO.Path.Combine(CurrentPath("Settings"), "SQLServerDetails.xml"), blnIsADDC, blnIsADSrvs, blnIsADWstns)
            End If

            ' Both branches map mode 0 to domain enumeration and any other value, for example 2,
            ' to AD mode, and both update the form the same way. Only this "Y" branch also copies
            ' the three AD flags into the connection manager.
            If CBool(IIf(strShowActionPane = "Y", True, False)) Then
                If intEnumMode = 0 Then
                    ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.NTFS_DOMAIN_ENUMERATION
                Else
                    ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.ADModeEnumeration
                    ADConnectionManager.IsADDomainControllers = blnIsADDC
                    ADConnectionManager.IsADServers = blnIsADSrvs
                    ADConnectionManager.IsADWorkstations = blnIsADWstns
                End If

                ' Domain enumeration checks EnableOptionRadio and AD mode checks
                ' DisableOptionRadio. When the form reference is Nothing, only the connection
                ' manager changes.
                If ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.NTFS_DOMAIN_ENUMERATION Then
                    If NTFSSECURITYMANAGEMENTSUITE.frmConfigurationSettings IsNot Nothing Then
                        NTFSSECURITYMANAGEMENTSUITE.frmConfigurationSettings.EnableOptionRadio.Checked = True
                    End If

                ElseIf ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.ADModeEnumeration Then
                    If NTFSSECURITYMANAGEMENTSUITE.frmConfigurationSettings IsNot Nothing Then
                        NTFSSECURITYMANAGEMENTSUITE.frmConfigurationSettings.DisableOptionRadio.Checked = True
                    End If
                    If NTFSSECURITYMANAGEMENTSUITE.frmConfigurationSettings IsNot Nothing Then
                        NTFSSECURITYMANAGEMENTSUITE.frmConfigurationSettings.DomainControllersCheckBox.Checked = blnIsADDC
                    End If
                    If NTFSSECURITYMANAGEMENTSUITE.frmConfigurationSettings IsNot Nothing Then
                        NTFSSECURITYMANAGEMENTSUITE.frmConfigurationSettings.ServersCheckBox.Checked = blnIsADSrvs
                    End If
                    If NTFSSECURITYMANAGEMENTSUITE.frmConfigurationSettings IsNot Nothing Then
                        NTFSSECURITYMANAGEMENTSUITE.frmConfigurationSettings.WorkstationsCheckBox.Checked = blnIsADWstns
                    End If
                End If

            Else
                ' Here the connection manager's AD flags keep their previous values, while the
                ' form's checkboxes still receive the values read from the XML file.
                If intEnumMode = 0 Then
                    ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.NTFS_DOMAIN_ENUMERATION
                Else
                    ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.ADModeEnumeration
                End If

                If ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.NTFS_DOMAIN_ENUMERATION Then
                    If NTFSSECURITYMANAGEMENTSUITE.frmConfigurationSettings IsNot Nothing Then
                        NTFSSECURITYMANAGEMENTSUITE.frmConfigurationSettings.EnableOptionRadio.Checked = True
                    End If
                ElseIf ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.ADModeEnumeration Then
                    If NTFSSECURITYMANAGEMENTSUITE.frmConfigurationSettings IsNot Nothing Then
                        NTFSSECURITYMANAGEMENTSUITE.frmConfigurationSettings.DisableOptionRadio.Checked = True
                    End If
                    If NTFSSECURITYMANAGEMENTSUITE.frmConfigurationSettings IsNot Nothing Then
                        NTFSSECURITYMANAGEMENTSUITE.frmConfigurationSettings.DomainControllersCheckBox.Checked = blnIsADDC
                    End If
                    If NTFSSECURITYMANAGEMENTSUITE.frmConfigurationSettings IsNot Nothing Then
                        NTFSSECURITYMANAGEMENTSUITE.frmConfigurationSettings.ServersCheckBox.Checked = blnIsADSrvs
                    End If
                    If NTFSSECURITYMANAGEMENTSUITE.frmConfigurationSettings IsNot Nothing Then
                        NTFSSECURITYMANAGEMENTSUITE.frmConfigurationSettings.WorkstationsCheckBox.Checked = blnIsADWstns
                    End If

                End If
            End If

        Catch ex As Exception
            ' Any failure stops the remaining steps, so the connection manager and form may be
            ' only partly updated; the error is logged.
            Call WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "InitializeEnumSettings")

        End Try

    End Sub

    ''' <summary>
    ''' Untyped, so the property returns Object. "Domains-Summary" yields a one-element array; for
    ''' any other name arrTab stays Nothing, and that is what is passed to VB6.CopyArray.
    ''' </summary>
    Public ReadOnly Property GetTables(ByVal tabname As String)
        Get
            Dim arrTab() As String = Nothing
            Dim varTPath As String
            varTPath = String.Empty
            ' The "StandardDom" segment is added only for SQL Server. For example, prefix X gives
            ' [XStandardDomtblDomainSummary] on SQL Server and [XtblDomainSummary] on other back
            ' ends.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                varTPath = "StandardDom"
            End If

            Select Case tabname
                Case "Domains-Summary"
                    ReDim arrTab(0)
                    arrTab(0) = "[" & ADConnectionManager.GetSQLTablesName() & varTPath & "tblDomainSummary]"


            End Select

            GetTables = VB6.CopyArray(arrTab)
        End Get
    End Property

    '==========================================================================
    'Routine Name: CheckSQLExistence
    '
    '    Purpose:  This routine checks if SQL Server exists or not
    '
    ' Parameters: strServerName - Server to check for existence.
    '             DatabaseName - Database to find.
    '
    '      Return: 'True - if SQL exists
    '              'False - SQL doesn't exist
    '        Date: 06/01/2010
    '==========================================================================
    Public Function CheckSQLExistence(ByVal strServerName As String, ByVal DatabaseName As String, _
                                      Optional ByVal iAuthMode As Integer = 0, _
                                      Optional ByVal strUserName As String = Nothing, Optional ByVal strPassword As String = Nothing) As Boolean
        Dim Lint_Error As Integer
        Dim Lstr_Error As String
        Dim Lstr_ConnectionString As String
        Dim objConnectionObject As Object
        Lint_Error = 0
        Lstr_Error = String.Empty
        Lstr_ConnectionString = String.Empty
        CheckSQLExistence = False
        objConnectionObject = Nothing

        Try
            objConnectionObject = CreateObject("ADODB.Connection")
            ' iAuthMode 1 uses a SQL login with the supplied user name and password, and 0 uses
            ' integrated Windows security. Any other value leaves the connection string unset
            ' before Open is called.
            If iAuthMode = 1 Then

                ' The connection targets the Master catalog, so success means the server accepted
                ' a login to Master.
                objConnectionObject.ConnectionString = "Provider=sqloledb;Data Source=" & strServerName & ";Initial Catalog=Master;User ID=" & strUserName & ";Password=" & strPassword
            ElseIf iAuthMode = 0 Then

                objConnectionObject.ConnectionString = "Provider=sqloledb;Data Source=" & strServerName & ";Initial Catalog=Master;Integrated Security=SSPI"
            End If
            objConnectionObject.open()
            ' This is reached only when Open returns without raising, so True means a live
            ' connection was made.
            CheckSQLExistence = True

        Catch ex As Exception
            Lint_Error = Err.Number
            Lstr_Error = Err.Description
            CheckSQLExistence = False

            ' A failure is both logged and shown to the user in a modal message box carrying the
            ' error number and text, and the function then returns False.
            Call WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "CheckSQLExistence")

            MessageBox.Show("Error occured while opening connection " & vbCrLf & _
                                Lint_Error & vbCrLf & _
                                Lstr_Error, _
                                "PelveraNTFSSecurityManagementSuite", MessageBoxButtons.OK, _
                                MessageBoxIcon.Asterisk)
        Finally
            ' Runs after either outcome, so the probe connection is closed before returning.
            CloseConnection(objConnectionObject)
        End Try
    End Function

    ''' <summary>
    ''' Builds a SqlClient connection string from the connection manager and opens it against
    ''' strDatabaseName, which defaults to Master. If the back end is not SQL Server, it returns
    ''' False without touching the ByRef argument.
    ''' </summary>
    Public Function OpenSQLConnection(ByRef objConnectionObject As SqlClient.SqlConnection, _
                             Optional ByVal strDatabaseName As String = "Master") As Boolean
        OpenSQLConnection = False

        Dim strSqlConnectionstring As String = String.Empty
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                ' If the auth mode is neither SQL nor Windows, the string stays empty, so Open
                ' throws. That error is logged and the function returns False.
                If ADConnectionManager.CurrentAuthMode = mGlob.AuthenticationMode.SQLAuthentication Then
                    strSqlConnectionstring = "Data Source=" & ADConnectionManager.SQLServerName & ";Initial Catalog=" & strDatabaseName & ";User ID=" & ADConnectionManager.SQLServerUserName & ";Password=" & ADConnectionManager.SQLServerUserPassword
                ElseIf ADConnectionManager.CurrentAuthMode = mGlob.AuthenticationMode.WindowsAuthentication Then
                    strSqlConnectionstring = "Data Source=" & ADConnectionManager.SQLServerName & ";Initial Catalog=" & strDatabaseName & ";Integrated Security=SSPI"

                End If
                ' The caller's reference is replaced with the new open connection, and the caller
                ' owns it from here, typically closing it with CloseSQLConnection.
                objConnectionObject = New SqlClient.SqlConnection(strSqlConnectionstring)
                objConnectionObject.Open()
                OpenSQLConnection = True

            End If

        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "OpenSQLConnection")
            OpenSQLConnection = False
        Finally

        End Try

    End Function

    ''' <summary>
    ''' Returns True only when it actually closed an open connection; Nothing or an already-closed
    ''' connection gives False. SetNothing clears the caller's reference in Finally, even if Close
    ''' threw.
    ''' </summary>
    Public Function CloseSQLConnection(ByRef objConnectionObject As SqlClient.SqlConnection, _
                                        Optional ByVal SetNothing As Boolean = False) As Boolean
        CloseSQLConnection = False
        Try
            If Not (objConnectionObject Is Nothing) Then
                If objConnectionObject.State = ConnectionState.Open Then
                    objConnectionObject.Close()
                    CloseSQLConnection = True

                End If
            End If

        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "CloseSQLConnection")
            CloseSQLConnection = False
        Finally
            If SetNothing = True Then
                objConnectionObject = Nothing
            End If

        End Try


    End Function

    ''' <summary>
    ''' Deletes every row of Astr_TableName in the named database, or only matching rows when
    ''' astrCondition is non-empty. For example, table T with condition "x=1" runs "Delete from T
    ''' Where x=1". The function returns True only if the connection opened and the delete ran, and
    ''' stays False otherwise.
    ''' </summary>
    Public Function ZapSQLTable(ByVal Astr_TableName As String, ByVal Astr_DbName As String, Optional ByVal astrCondition As String = "") As Boolean

        Dim LstrSQLQuery As String
        Dim objSQLConnection As Object
        LstrSQLQuery = String.Empty

        objSQLConnection = Nothing
        Try
            If OpenDBConnectionEx(objSQLConnection, Astr_DbName) Then
                objSQLConnection.Execute("Delete from " & Astr_TableName & IIf(Len(astrCondition) > 0, " Where " & astrCondition, ""), , adExecuteNoRecords)
                ZapSQLTable = True

            End If
            ' Called whether or not the connection opened.
            CloseDBConnectionEx(objSQLConnection)

        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "ZapSQLTable")
            ' On error, the connection is closed only if it was assigned; the function result
            ' stays False.
            If Not (objSQLConnection Is Nothing) Then CloseDBConnectionEx(objSQLConnection)

        End Try
    End Function

End Module
End Namespace
