' Reads and writes the small status and settings records used by the report views. Each data
' method checks ADConnectionManager.BackEndDatabase to choose between an Access file opened
' through late-bound ADODB objects and a SQL database whose table names start with the
' GetSQLTablesName prefix. The same back-end check also picks the matching close helpers, and most
' methods repeat those closes in a Finally block. Collection dates come from a status table keyed
' by host or domain, and the startup flag comes from tblCustomPropertySettings. The applied domain
' scan profile lives in a list table that SetDomainProfileStatus empties and refills and
' GetDomainProfileStatus reads back.
Imports NTFSSecurityManagementSuiteCommon
Imports NTFSSecurityManagementSuiteCommon.Common


Namespace NtfsSecurityReports
Partial Module ReportHelpers

    ''' <summary>
    ''' Fills ReportGenerated and Status through GetReportStatusWithTableName for one of three fixed
    ''' resource keys. Any other key leaves both ByRef values untouched. The body assigns no return
    ''' value, so callers read the outcome from the ByRef outputs.
    ''' </summary>
    Public Function GetReportCollectionDate(ByVal strResource As String, ByRef ReportGenerated As String, ByRef Status As String) As Boolean
        Dim strQuery As String = String.Empty
        Try
            If strResource = "Resources-Folders" Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ' Folder scans are keyed by host in UNC style: for host SRV1 the Src filter is
                    ' built from \\SRV1, and Quotes wraps it before it is joined into the query.
                    strQuery = "Select ReportStatus,ReportDate from tblStatus Where Src=" & Quotes("\\" & GObj_DataHandler.GStr_Host) & " And ReportName = " & Quotes("Folders")
                    ' This branch only runs on Access, so the IIf yields DbName("Resources") here.
                    ' IIf evaluates both of its arguments, so SingleSQLDbName is called as well.
                    Call GetReportStatusWithTableName(strQuery, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, GObj_DataHandler.DbName("Resources"), GObj_DataHandler.SingleSQLDbName("Resources")), ReportGenerated, Status)
                Else
                    ' On SQL the status table name is the configured prefix joined with
                    ' ResourcetblStatus. The brackets keep the combined name as one identifier.
                    strQuery = "Select ReportStatus,ReportDate from [" & ADConnectionManager.GetSQLTablesName() & "ResourcetblStatus] Where Src=" & Quotes("\\" & GObj_DataHandler.GStr_Host) & " And ReportName = " & Quotes("Folders")
                    Call GetReportStatusWithTableName(strQuery, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, GObj_DataHandler.DbName("Resources"), GObj_DataHandler.SingleSQLDbName("Resources")), ReportGenerated, Status)
                End If

            ElseIf strResource = "Resources-Files" Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ' This is the same lookup as for folders and differs only in the ReportName
                    ' filter value.
                    strQuery = "Select ReportStatus,ReportDate from tblStatus Where Src=" & Quotes("\\" & GObj_DataHandler.GStr_Host) & " And ReportName = " & Quotes("Files")
                    Call GetReportStatusWithTableName(strQuery, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, GObj_DataHandler.DbName("Resources"), GObj_DataHandler.SingleSQLDbName("Resources")), ReportGenerated, Status)
                Else
                    strQuery = "Select ReportStatus,ReportDate from [" & ADConnectionManager.GetSQLTablesName() & "ResourcetblStatus] Where Src=" & Quotes("\\" & GObj_DataHandler.GStr_Host) & " And ReportName = " & Quotes("Files")
                    Call GetReportStatusWithTableName(strQuery, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, GObj_DataHandler.DbName("Resources"), GObj_DataHandler.SingleSQLDbName("Resources")), ReportGenerated, Status)
                End If

            ElseIf strResource = "Domains-Shares" Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ' Share reports are keyed by the bare domain name, without the leading
                    ' backslashes used for hosts, and are read from the Domains database instead
                    ' of Resources.
                    strQuery = "Select ReportStatus,ReportDate from tblStatus Where Src=" & Quotes(GObj_DataHandler.GStr_Domain) & " And ReportName = " & Quotes("Shares")
                    Call GetReportStatusWithTableName(strQuery, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, GObj_DataHandler.DbName("Domains"), GObj_DataHandler.SingleSQLDbName("Domains")), ReportGenerated, Status)
                Else
                    ' On SQL, share status is read from the StandardDomtblStatus table under the
                    ' same prefix.
                    strQuery = "Select ReportStatus,ReportDate from [" & ADConnectionManager.GetSQLTablesName() & "StandardDomtblStatus] Where Src=" & Quotes(GObj_DataHandler.GStr_Domain) & " And ReportName = " & Quotes("Shares")
                    Call GetReportStatusWithTableName(strQuery, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, GObj_DataHandler.DbName("Domains"), GObj_DataHandler.SingleSQLDbName("Domains")), ReportGenerated, Status)
                End If
            End If
        Catch ex As Exception
            ' The legacy Err object mirrors the caught exception for logging. Nothing resets the
            ' ByRef outputs on failure.
            Call NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetReportCollectionDate")
        End Try
    End Function


    ''' <summary>
    ''' Asks whether to re-collect a report that already has a collection date. Only a Yes answer
    ''' sets ShowDialog and blnForced to True, and nothing here sets them to False, so callers must
    ''' initialise both flags.
    ''' </summary>
    Public Sub MakeForcedRefresh(ByVal ReportGeneratedDate As String, ByRef ShowDialog As Boolean, ByRef blnForced As Boolean)
        Dim strReportDate As String = String.Empty
        Dim Result As New DialogResult
        Try
            ' The prompt is skipped for non-interactive runs (GStr_Interactive other than "Y") and
            ' for reports with no recorded date.
            If GObj_DataHandler.GStr_Interactive = "Y" AndAlso String.IsNullOrEmpty(ReportGeneratedDate) = False Then
                ' CDate parses using the current culture; a string it cannot parse throws and ends
                ' up in the Catch. The output shows day, abbreviated month, year and 12-hour time
                ' with AM/PM.
                strReportDate = CDate(ReportGeneratedDate).ToString("dd MMM, yyyy, hh:mm:ss tt")
                Result = MessageBox.Show("The report has been collected on " & strReportDate & ". Do you want to refresh the report?", GStr_MsgCap, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                If Result = Windows.Forms.DialogResult.Yes Then
                    Dim intCount As Integer = FilterForm.lbConditions.Items.Count
                    ShowDialog = True
                    blnForced = True
                End If
            End If
        Catch ex As Exception
            Call NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "MakeForcedRefresh")
        End Try
    End Sub


    ''' <summary>
    ''' Reads the Startup row of tblCustomPropertySettings from the Filter database into
    ''' strShowActionPane. Returns True when the recordset held at least one row, even if none of
    ''' them is Startup. Returns False when the connection or recordset cannot be opened, or when an
    ''' exception occurs.
    ''' </summary>
    Public Function GetStartupWizardSetting(Optional ByRef strShowActionPane As String = "", Optional ByRef strAutoHideMode As String = "") As Boolean
        Dim blnRet As Boolean
        Dim objConnection As Object = Nothing
        Dim objRS As Object = Nothing
        Dim blnOpen As Boolean = False
        Dim blnValue As Boolean = False
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ' On the Access path the ADODB connection and recordset are created here by late
                ' binding, before the helpers open them.
                objConnection = CreateObject("ADODB.Connection")
                objRS = CreateObject("ADODB.Recordset")
                blnValue = OpenConnection(objConnection, GObj_DataHandler.DbName("Filter"))
            Else
                blnValue = OpenDBConnectionEx(objConnection, GObj_DataHandler.SingleSQLDbName("Filter"))
            End If
            If blnValue Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    'get the startup flag
                    blnOpen = OpenRecordSet(objRS, "Select * from tblCustomPropertySettings", objConnection, CursorTypes.adOpenDynamic, LockTypes.adLockPessimistic)
                Else
                    ' The SQL table name stacks two prefixes: the global table prefix and the
                    ' Filter resource prefix from GetTableResName.
                    blnOpen = mGlob.OpenRecordsetEx(objConnection, objRS, "Select * from [" & ADConnectionManager.GetSQLTablesName() & GObj_DataHandler.GetTableResName("Filter") & "tblCustomPropertySettings]")

                End If

                If blnOpen Then
                    Do While Not objRS.EOF
                        ' Only the Startup property is copied and other rows are skipped. If
                        ' several Startup rows exist, the last one read wins.
                        Select Case objRS("Property Name").Value
                            Case "Startup"
                                strShowActionPane = objRS("Property Value").Value
                        End Select
                        objRS.MoveNext()
                        ' Set inside the loop, so it stays False when the table is empty.
                        blnRet = True
                    Loop
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                        CloseRecordset(objRS, True)
                    Else
                        CloseRecordsetEx(objRS)
                    End If

                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(objConnection)
                Else
                    CloseDBConnectionEx(objConnection)
                End If

            End If

        Catch ex As Exception
            ' The error is not logged here; the caller only sees False, and strShowActionPane may
            ' already hold a value read before the failure.
            blnRet = False
        Finally
            ' Runs on every exit, including a failure before anything opened, so both back ends
            ' get their own close helpers called again.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseRecordset(objRS, True)
            Else
                CloseRecordsetEx(objRS)
            End If

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseConnection(objConnection)
            Else
                CloseDBConnectionEx(objConnection)
            End If
        End Try
        Return blnRet
    End Function
    ''' <summary>
    ''' Writes Y or N into the existing Startup property row. An UPDATE that matches no row changes
    ''' nothing, so this never creates the flag. The ByRef argument is only read.
    ''' </summary>
    Public Sub SetStartupWizardVisibleSetting(ByRef blnActionPaneAlertSetting As Boolean)
        Dim objConnection As Object = Nothing
        Dim objRS As Object = Nothing

        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objConnection = CreateObject("ADODB.Connection")
                objRS = CreateObject("ADODB.Recordset")
                If OpenConnection(objConnection, GObj_DataHandler.DbName("Filter")) Then
                    ' adExecuteNoRecords tells ADO that the UPDATE returns no rowset. The
                    ' recordset created above plays no part in the write.
                    objConnection.Execute("Update tblCustomPropertySettings set [Property Value] = '" & IIf(blnActionPaneAlertSetting, "Y", "N") & "' WHERE [Property Name] = 'Startup'", , adExecuteNoRecords)
                    CloseConnection(objConnection)
                End If
            Else
                If OpenDBConnectionEx(objConnection, GObj_DataHandler.SingleSQLDbName("Filter")) Then
                    ' Runs the same statement against the SQL table built from the global prefix
                    ' and the Filter resource prefix.
                    objConnection.Execute("Update [" & ADConnectionManager.GetSQLTablesName() & GObj_DataHandler.GetTableResName("Filter") & "tblCustomPropertySettings] set [Property Value] = '" & IIf(blnActionPaneAlertSetting, "Y", "N") & "' WHERE [Property Name] = 'Startup'", , adExecuteNoRecords)
                    CloseDBConnectionEx(objConnection)
                End If
            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "SetStartupWizardVisibleSetting")
        Finally
            ' The Access close helpers run here whichever back end was used.
            CloseRecordset(objRS, True)
            CloseConnection(objConnection)
        End Try
    End Sub


    ''' <summary>
    ''' Opens the configuration dialog modally with the enumeration node preselected. strNodeName is
    ''' not read, and nothing happens while the dialog is already visible.
    ''' </summary>
    Public Sub ShowEnumerationSettings(ByVal strNodeName As String)
        Try
            If NTFSSECURITYMANAGEMENTSUITE.frmConfigurationSettings.Visible = False Then
                NTFSSECURITYMANAGEMENTSUITE.frmConfigurationSettings.ToSelectNodeTag = "enumeration"
                NTFSSECURITYMANAGEMENTSUITE.frmConfigurationSettings.ShowDialog()
                ' Setting the default form instance to Nothing makes the next reference build a
                ' fresh form, so the preselected node tag does not carry over.
                NTFSSECURITYMANAGEMENTSUITE.frmConfigurationSettings = Nothing
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "ShowEnumerationSettings")
        End Try
    End Sub
    ''' <summary>
    ''' Works like ShowEnumerationSettings, but the caller chooses the node to preselect through
    ''' strNodeName.
    ''' </summary>
    Public Sub ShowDatabaseSettings(ByVal strNodeName As String)
        Try
            If NTFSSECURITYMANAGEMENTSUITE.frmConfigurationSettings.Visible Then Exit Sub
            NTFSSECURITYMANAGEMENTSUITE.frmConfigurationSettings.ToSelectNodeTag = strNodeName
            NTFSSECURITYMANAGEMENTSUITE.frmConfigurationSettings.ShowDialog()
            NTFSSECURITYMANAGEMENTSUITE.frmConfigurationSettings = Nothing
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "ShowDatabaseSettings")
        End Try
    End Sub
    ''' <summary>
    ''' Records strProfileName as the applied domain scan profile by emptying the profile list table
    ''' and then inserting a single row. The Access info file and the SQL info table both use the
    ''' column Profile Name.
    ''' </summary>
    Public Sub SetDomainProfileStatus(ByVal strProfileName As String)
        Dim objConnection As Object = Nothing
        Dim objRS As Object = Nothing
        Dim strAVSQuery As String = String.Empty
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objConnection = CreateObject("ADODB.Connection")
                objRS = CreateObject("ADODB.Recordset")
                'clear the profile list
                DeleteTableRows("[tblDomainScanProfileList]", mGlob.CurrentPath("NTFSSAinfo.src", True), "")
                If OpenConnection(objConnection, mGlob.CurrentPath("NTFSSAinfo.src", True)) Then
                    ' The 1=2 filter returns no rows. That gives an empty recordset with the
                    ' table's columns, used only for AddNew.
                    strAVSQuery = "Select * from [tblDomainScanProfileList] where 1=2"
                    If OpenRecordSet(objRS, strAVSQuery, objConnection, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic) Then
                        objRS.AddNew()
                        objRS("Profile Name") = strProfileName
                        objRS.Update()
                    End If

                    CloseRecordset(objRS, True)
                End If

                CloseConnection(objConnection)
            Else

                'clear the profile list
                ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName() & "InfotblDomainScanProfileList]", ADConnectionManager.GetSQLDBName(), "")
                If OpenDBConnectionEx(objConnection, ADConnectionManager.GetSQLDBName()) Then
                    ' On SQL the list lives in the prefixed InfotblDomainScanProfileList table in
                    ' the main SQL database, not in a per-resource database.
                    strAVSQuery = "Select * from [" & ADConnectionManager.GetSQLTablesName() & "InfotblDomainScanProfileList] where 1=2"
                    If mGlob.OpenRecordsetEx(objConnection, objRS, strAVSQuery) Then
                        objRS.AddNew()
                        objRS("Profile Name") = strProfileName
                        objRS.Update()
                    End If

                    CloseRecordsetEx(objRS)

                End If
                CloseDBConnectionEx(objConnection)
            End If

        Catch ex As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetDomainProfileStatus")
        Finally
            ' The close helpers run again on every exit, whether or not the insert succeeded.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseRecordset(objRS, True)
                CloseConnection(objConnection)
            Else
                CloseRecordsetEx(objRS)
                CloseDBConnectionEx(objConnection)
            End If
        End Try

    End Sub
    ''' <summary>
    ''' Empties the applied-profile table, so GetDomainProfileStatus then reports no profile.
    ''' </summary>
    Public Sub ClearDomainProfile(Optional ByVal blnCustomRefresh As Boolean = False)
        Try
            'clear the profile list
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                DeleteTableRows("[tblDomainScanProfileList]", mGlob.CurrentPath("NTFSSAinfo.src", True), "")
            Else
                ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName() & "InfotblDomainScanProfileList]", ADConnectionManager.GetSQLDBName(), "")
            End If
            ' Passing True skips this tree-view refresh, for callers that refresh in their own
            ' way.
            If blnCustomRefresh = False Then RefreshData(116, NTFSSecurityManagementSuiteCommon.mVariables.SourceControlEnum.SourceControlTreeView)
        Catch ex As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "ClearDomainProfile")
        End Try
    End Sub
    ''' <summary>
    ''' Shows the applied profile name in the status label: profile Finance gives "Applied profile -
    ''' [Finance]". Nothing or an empty name gives "No profile applied". Any exception is ignored.
    ''' </summary>
    Public Sub SetAppliedProfileStatus(ByVal ProfileName As String, ByRef tslStatus As ToolStripLabel)
        Try
            If String.IsNullOrEmpty(ProfileName) = False Then
                tslStatus.Text = "Applied profile - [" & ProfileName & "]"
            Else
                tslStatus.Text = "No profile applied"
            End If

        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Reads the applied domain scan profile into strProfileName and returns True when the list had
    ''' at least one row. With several rows the last one read wins. With none, strProfileName keeps
    ''' its incoming value and the result is False.
    ''' </summary>
    Public Function GetDomainProfileStatus(ByRef strProfileName As String) As Boolean
        Dim blnRet As Boolean
        Dim objConnection As Object = Nothing
        Dim objRS As Object = Nothing
        Dim blnValue As Boolean = False
        Dim blnOpen As Boolean = False
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objConnection = CreateObject("ADODB.Connection")
                objRS = CreateObject("ADODB.Recordset")
                ' The Access path opens the same info file that SetDomainProfileStatus writes;
                ' Windows file names ignore letter case.
                blnValue = OpenConnection(objConnection, mGlob.CurrentPath("NTFSSAInfo.src", True))
            Else
                blnValue = OpenDBConnectionEx(objConnection, ADConnectionManager.GetSQLDBName)

            End If

            If blnValue Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    blnOpen = OpenRecordSet(objRS, "Select * from [tblDomainScanProfileList]", objConnection, CursorTypes.adOpenDynamic, LockTypes.adLockPessimistic)
                Else
                    blnOpen = mGlob.OpenRecordsetEx(objConnection, objRS, "Select * from [" & ADConnectionManager.GetSQLTablesName() & "InfotblDomainScanProfileList]")

                End If

                If blnOpen Then
                    Do While Not objRS.EOF
                        strProfileName = objRS("Profile Name").Value
                        objRS.MoveNext()
                        ' Set inside the loop, so an empty list leaves the result False.
                        blnRet = True
                    Loop
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(objRS, True)
                    Else
                        CloseRecordsetEx(objRS)
                    End If

                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(objConnection)
                Else
                    CloseDBConnectionEx(objConnection)
                End If
            End If

        Catch ex As Exception
            ' Failures are both logged and reported as False, so callers cannot tell an empty list
            ' from an error.
            blnRet = False
            Call mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetDomainProfileStatus")
        Finally
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseRecordset(objRS, True)
            Else
                CloseRecordsetEx(objRS)
            End If

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseConnection(objConnection)
            Else
                CloseDBConnectionEx(objConnection)
            End If

        End Try
        Return blnRet
    End Function

End Module
End Namespace
