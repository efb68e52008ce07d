Imports NTFSSecurityManagementSuiteCommon.mVariables

Namespace NtfsSecurityReports
Partial Module ReportHelpers

    ' The report host-input routines (tblReportHostInputSettings of the schedule databases), as the
    ' copies in 022's ComputerBrowser\ComputerTreeForm.ScanProfileAndDomainTree/.ReportHostInputOptions.vb hold them; there they sit in a form
    ' class that nothing calls them on.

    ''' <summary>
    ''' The host-input table of the schedule store (TempScheduleInfo for a scheduled run, Schedule
    ''' otherwise) and, in strDBName, its database. Only the SQL back ends add the store's resource
    ''' name to the table name: "[" prefix, resource, "tblReportHostInputSettings]".
    ''' </summary>
    Private Function ReportHostInputTable(ByVal blnFromSchedule As Boolean, ByRef strDBName As String) As String
        Dim strStore As String = If(blnFromSchedule, "TempScheduleInfo", "Schedule")
        Dim strSingleSQLTableName As String = String.Empty
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            strDBName = GObj_DataHandler.DbName(strStore)
        Else
            strDBName = GObj_DataHandler.SingleSQLDbName(strStore)
            strSingleSQLTableName = GObj_DataHandler.GetTableResName(strStore)
        End If
        Return "[" & ADConnectionManager.GetSQLTablesName & strSingleSQLTableName & "tblReportHostInputSettings]"
    End Function

        ''' <summary>
        ''' Deletes the stored host-input setting for the report (and task), then writes a new one
        ''' only for HostInputOptionFromScanProfile.
        ''' </summary>
        Public Sub SaveReportHostInputOption(ByRef strReportName As String, ByRef strTaskName As String, ByRef blnFromSchedule As Boolean, ByRef ReportHostInputOption As mVariables.ReportHostInputOptionEnum, ByRef strProfileName As String, ByRef ScanProfileType As mVariables.ScanProfileTypeEnum)
            Dim strTableName As String
            Dim strSQLConnectionName As String = String.Empty
            Dim strCriteria As String

            strTableName = ReportHostInputTable(blnFromSchedule, strSQLConnectionName)
            strCriteria = "[Report Name] = " & mGlob.Quotes(strReportName)

            ' If a schedule has an empty task name, no task filter is added, so every row for the
            ' report is deleted.
            If blnFromSchedule Then
                If Not mGlob.ISEmpty(strTaskName) Then
                    strCriteria = strCriteria & " And [TaskName] = " & mGlob.Quotes(strTaskName)
                End If
            Else
                ' Outside schedules, only rows without a task are matched, so scheduled settings
                ' for the same report are kept.
                strCriteria = strCriteria & " AND [TaskName] IS NULL"

            End If
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                Zap(strTableName, strSQLConnectionName, strCriteria)
            Else
                ZapSQLTable(strTableName, strSQLConnectionName, strCriteria)

            End If
            ' For any other option, the row deleted above is not replaced.
            If ReportHostInputOption = mVariables.ReportHostInputOptionEnum.HostInputOptionFromScanProfile Then
                SetReportHostInputOption(strReportName, strTaskName, blnFromSchedule, ReportHostInputOption, strProfileName, ScanProfileType)
            End If
        End Sub
    ''' <summary>
    ''' Stores one host-input row for a report, with its task name when one is given.
    ''' blnFromSchedule picks the TempScheduleInfo store over Schedule. Errors are logged and
    ''' swallowed, so the caller cannot tell whether the row was written.
    ''' </summary>
    Public Sub SetReportHostInputOption(ByVal strReportName As String, ByVal strTaskName As String, ByVal blnFromSchedule As Boolean, ByVal HostInputOption As ReportHostInputOptionEnum, ByVal strProfileName As String, ByVal ProfileType As ScanProfileTypeEnum)
        On Error GoTo L1
        Dim ConnObject As Object = Nothing
        Dim ReportHostInputRSTObject As Object = Nothing
        Dim blnFound As Boolean = False
        Dim blnRecOpen As Boolean = False
        Dim strSQLStatement As String
        Dim strDBName As String = String.Empty
        Dim strReportHostInputTableName As String

        strReportHostInputTableName = ReportHostInputTable(blnFromSchedule, strDBName)

        ' ** Firstly, clear previous input (if any) for this report
        strSQLStatement = "Delete from " & strReportHostInputTableName & " WHERE [Report Name] = " & mGlob.Quotes(strReportName)
        ' The task filter is added only for a non-empty task name. Without it the delete removes
        ' this report's rows for every task.
        If Not mGlob.ISEmpty(strTaskName) = True Then
            strSQLStatement = strSQLStatement & " And [TaskName] = " & mGlob.Quotes(strTaskName)
        End If

        ' ** Only for Access database
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            ConnObject = CreateObject("ADODB.Connection")
            ' ** Open up connection
            blnFound = OpenConnection(ConnObject, strDBName)
            If blnFound = True Then
                ReportHostInputRSTObject = CreateObject("ADODB.Recordset")
                ' WHERE 1=2 opens an empty recordset that only carries the table's columns for
                ' AddNew, without loading any rows.
                blnRecOpen = OpenRecordSet(ReportHostInputRSTObject, "SELECT * FROM " & strReportHostInputTableName & " WHERE 1=2", ConnObject)
            End If
        Else
            ' ** Open up connection
            blnFound = OpenDBConnectionEx(ConnObject, strDBName)
            If blnFound = True Then
                ' ** Open Recordset
                blnRecOpen = OpenRecordsetEx(ConnObject, ReportHostInputRSTObject, "SELECT * FROM " & strReportHostInputTableName & " WHERE 1=2")
            End If
        End If
        If blnFound = True Then
            ' ** Execute SQL
            ConnObject.Execute(strSQLStatement, , adExecuteNoRecords)
            ' ** Add new report record
            If blnRecOpen = True Then
                ReportHostInputRSTObject.AddNew()
                ReportHostInputRSTObject("Report Name") = strReportName
                ReportHostInputRSTObject("Host Input Option") = HostInputOption
                ' TaskName is only written when one is given, matching the filter used for the
                ' delete.
                If Not mGlob.ISEmpty(strTaskName) = True Then ReportHostInputRSTObject("TaskName") = strTaskName
                ReportHostInputRSTObject("Profile Name") = strProfileName
                ReportHostInputRSTObject("Profile Type") = ProfileType
                ReportHostInputRSTObject.Update()
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseRecordset(ReportHostInputRSTObject)
                Else
                    CloseRecordsetEx(ReportHostInputRSTObject)
                End If
            End If
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseConnection(ConnObject)
            Else
                CloseDBConnectionEx(ConnObject)
            End If
        End If
' Both the normal path and the error path (via Resume L0) end here, so the close helpers can run a
' second time. They can also get Nothing if the error came before the objects were created.
L0:
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            CloseRecordset(ReportHostInputRSTObject)
        Else
            CloseRecordsetEx(ReportHostInputRSTObject)
        End If
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            CloseConnection(ConnObject)
        Else
            CloseDBConnectionEx(ConnObject)
        End If

        Exit Sub
L1:
        WriteToLog(Err.Number, Err.Description, "mGlob", "SetReportHostInputOption")
        Resume L0

    End Sub
    Public Sub LoadSelectedScanProfile(ByVal strProfileName As String, ByRef ScanProfilesComboBox As Windows.Forms.ComboBox)
        Dim lngProfileIndex As Short
        On Error GoTo L1
        ' A blank or whitespace-only name leaves the combo box as it is and shows no message.
        If Not mGlob.ISEmpty(Trim(strProfileName)) Then
            If mGlob.IsItemPresentInList(ScanProfilesComboBox, strProfileName, lngProfileIndex) = True Then
                If lngProfileIndex >= 0 Then
                    ' The match is shown by setting Text; lngProfileIndex is only tested for a
                    ' non-negative value.
                    ScanProfilesComboBox.Text = strProfileName
                End If
            Else
                ' Only reached for a non-blank name that is not in the list.
                MsgBox("The Profile " & mGlob.Quotes(strProfileName) & " was not found.", MsgBoxStyle.Exclamation Or vbOKOnly, GStr_MsgCap)
            End If
        End If
L0:
        Exit Sub
L1:
        WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-DomainScanner-frmEnterpriseWithShare", "LoadSelectedScanProfile")
        Resume L0

    End Sub
    ''' <summary>
    ''' Returns the stored host-input option for a report, with task name and store chosen as in
    ''' SetReportHostInputOption. When nothing is found, the result is HostInputOptionFromNetwork with the
    ''' profile outputs left at their defaults.
    ''' </summary>
    Public Function GetReportHostInputOption(ByVal strReportName As String, ByVal strTaskName As String, ByVal blnFromSchedule As Boolean, ByRef strProfileName As String, ByRef ProfileType As ScanProfileTypeEnum) As Short

        On Error GoTo L1

        Dim ConnObject As Object = Nothing
        Dim ReportHostInputRSTObject As Object = Nothing
        Dim blnFound As Boolean = False
        Dim blnRecOpen As Boolean = False
        Dim strDBName As String = String.Empty
        Dim strReportHostInputTableName As String
        Dim strCriteria As String
        Dim iReportHostInputOption As Short

        ' The outputs are reset first, so a missing row or a failed read still leaves defined
        ' values in the caller's variables.
        strProfileName = Nothing
        ProfileType = ScanProfileTypeEnum.spTypeUnknown

        strReportHostInputTableName = ReportHostInputTable(blnFromSchedule, strDBName)

        ' ** Get desired option
        strCriteria = " WHERE [Report Name] = " & mGlob.Quotes(strReportName)
        ' Without a task name, any row for the report can match, whatever its task.
        If Not mGlob.ISEmpty(strTaskName) = True Then
            strCriteria = strCriteria & " And [TaskName] = " & mGlob.Quotes(strTaskName)
        End If

        ' ** Only for Access database
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            ConnObject = CreateObject("ADODB.Connection")
            ' ** Open up connection
            blnFound = OpenConnection(ConnObject, strDBName)
            If blnFound = True Then
                ReportHostInputRSTObject = CreateObject("ADODB.Recordset")
                blnRecOpen = OpenRecordSet(ReportHostInputRSTObject, "SELECT [Host Input Option], [Profile Name], [Profile Type] FROM " & strReportHostInputTableName & strCriteria, ConnObject, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockReadOnly)
            End If
        Else
            ' ** Open up connection
            blnFound = OpenDBConnectionEx(ConnObject, strDBName)
            If blnFound = True Then
                ' ** Open Recordset
                blnRecOpen = OpenRecordsetEx(ConnObject, ReportHostInputRSTObject, "SELECT [Host Input Option], [Profile Name], [Profile Type] FROM " & strReportHostInputTableName & strCriteria)
            End If
        End If

        ' Set after the connection attempt. An error raised before this line resumes at L0 with
        ' iReportHostInputOption still 0.
        iReportHostInputOption = ReportHostInputOptionEnum.HostInputOptionFromNetwork
        If blnFound = True Then
            If blnRecOpen = True Then
                ' Only the first matching row is read, and the query sets no order.
                If Not ReportHostInputRSTObject.EOF Then
                    iReportHostInputOption = ReportHostInputRSTObject("Host Input Option").Value
                    strProfileName = ReportHostInputRSTObject("Profile Name").Value
                    ' The stored Profile Type is converted to Integer before it is assigned to the
                    ' enum output.
                    ProfileType = CInt(ReportHostInputRSTObject("Profile Type").Value)
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseRecordset(ReportHostInputRSTObject)
                Else
                    CloseRecordsetEx(ReportHostInputRSTObject)
                End If
            End If
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseConnection(ConnObject)
            Else
                CloseDBConnectionEx(ConnObject)
            End If
        End If
L0:
        ' Assigned before cleanup, so the option already read is returned even if an error
        ' follows.
        GetReportHostInputOption = iReportHostInputOption

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            CloseRecordset(ReportHostInputRSTObject)
        Else
            CloseRecordsetEx(ReportHostInputRSTObject)
        End If
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            CloseConnection(ConnObject)
        Else
            CloseDBConnectionEx(ConnObject)
        End If

        Exit Function
L1:
        WriteToLog(Err.Number, Err.Description, "mGlob", "GetReportHostInputOption")
        Resume L0


    End Function

End Module
End Namespace
