Imports NTFSSecurityManagementSuiteCommon

Namespace NtfsSecurityReports
Partial Module ReportHelpers

    ''' <summary>
    ''' A report window's node was chosen (or its view changed): the window becomes the data
    ''' handler's form and its report is shown through ShowReport, which fills ReportGenerated and
    ''' ReportStatus.
    ''' </summary>
    Public Sub NodeClicked(ByRef AFrm As Object, ByVal ABForced As Boolean, ByRef ReportGenerated As String, ByRef ReportStatus As String, ByVal ShowDialog As Boolean)
        If AFrm Is Nothing Then Exit Sub
        GObj_DataHandler.GFrm = AFrm
        ShowReport(ABForced, ShowDialog, ReportGenerated, ReportStatus)
    End Sub

    ''' <summary>The results panel takes the width the tree leaves, starting at APanelLeft.</summary>
    Public Sub SetWidth(ByRef AFrm As Object, ByVal APanelLeft As Integer)
        With AFrm
            .PannelRes.Width = .ClientSize.Width - APanelLeft
        End With
    End Sub

    ''' <summary>
    ''' Fills the tree with the domains (no profile given) or with the scan profiles' computers,
    ''' the named profile's node selected.
    ''' </summary>
    Public Sub LoadDomainsForProfile(ByVal strProfileName As String, ByRef ATTreeView As TreeView, ByRef ABOnlyDomains As Boolean, Optional ByRef ABWithRoot As Boolean = True, Optional ByRef AStr_SelPict As String = "computers")
        If ISEmpty(strProfileName) Then
            FillTreeWithDomains(ATTreeView, ABOnlyDomains, ABWithRoot, AStr_SelPict, True)
        Else
            FillTreeWithScanProfileComputers(ATTreeView, ABOnlyDomains, ABWithRoot, AStr_SelPict, True)
            Dim objFound() As TreeNode = ATTreeView.Nodes.Find(strProfileName, True)
            If objFound.Length > 0 Then ATTreeView.SelectedNode = objFound(0)
        End If
    End Sub

    ''' <summary>
    ''' Reads a report's saved criteria (tblCriteria1/tblCriteria2 of the schedule database) into
    ''' arrays; the second list is read only when strCriteria2Mode is empty.
    ''' </summary>
    Public Sub GetCriteriaSettings(ByVal strReportID As String, ByRef vCriteria1 As Object, ByRef vCriteria2 As Object, ByVal strCriteria2Mode As String)
        vCriteria1 = ReadCriteriaValues(strReportID, "tblCriteria1", "Criteria1").ToArray()
        If strCriteria2Mode = "" Then
            vCriteria2 = ReadCriteriaValues(strReportID, "tblCriteria2", "Criteria2").ToArray()
        End If
    End Sub

    Private Function ReadCriteriaValues(ByVal strReportID As String, ByVal strTable As String, ByVal strColumn As String) As List(Of String)
        Dim lstValues As New List(Of String)
        Dim con As Object = Nothing
        Dim rst As Object = Nothing
        Dim blnOpen As Boolean
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                con = CreateObject("ADODB.Connection")
                If Not OpenConnection(con, GObj_DataHandler.DbName("TempScheduleInfo")) Then Return lstValues
                rst = CreateObject("ADODB.Recordset")
                blnOpen = OpenRecordSet(rst, "Select [" & strColumn & "] from [" & strTable & "] where [ReportID] = " & Quotes(strReportID), con, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly)
            Else
                If Not OpenDBConnectionEx(con, GObj_DataHandler.SingleSQLDbName("TempScheduleInfo")) Then Return lstValues
                blnOpen = mGlob.OpenRecordsetEx(con, rst, "Select [" & strColumn & "] from [" & ADConnectionManager.GetSQLTablesName() & GObj_DataHandler.GetTableResName("TempScheduleInfo") & strTable & "] where [ReportID] = " & Quotes(strReportID))
            End If
            If blnOpen Then
                Do While Not rst.EOF
                    lstValues.Add(rst(strColumn).Value.ToString())
                    rst.MoveNext()
                Loop
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetCriteriaSettings")
        Finally
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                If rst IsNot Nothing Then CloseRecordset(rst)
                If con IsNot Nothing Then CloseConnection(con)
            Else
                If rst IsNot Nothing Then CloseRecordsetEx(rst)
                If con IsNot Nothing Then CloseDBConnectionEx(con)
            End If
        End Try
        Return lstValues
    End Function

    ''' <summary>
    ''' Copies a task's rows of one table between two Access databases, as the SQL movers do: in
    ''' "Temp" mode the task's source rows replace the whole target table, otherwise every source
    ''' row replaces the task's target rows. Rows are written under TaskName (when given).
    ''' </summary>
    Private Sub CopyTaskTableRows(ByVal En As String, ByVal Sm As String, ByVal Dm As String, ByVal strTable As String, ByVal TaskName As String)
        Dim SrcCon As Object = CreateObject("ADODB.Connection")
        Dim DCon As Object = CreateObject("ADODB.Connection")
        Dim SrcRS As Object = CreateObject("ADODB.Recordset")
        Dim SrcSQL As String
        Dim blnInTrans As Boolean = False
        Try
            If Not OpenConnection(SrcCon, Sm) Then Exit Sub
            If Not OpenConnection(DCon, Dm) Then Exit Sub
            DCon.BeginTrans()
            blnInTrans = True
            If En = "Temp" Then
                SrcSQL = "Select * from [" & strTable & "] Where [TaskName] = " & Quotes(TaskName)
                DCon.Execute("Delete from [" & strTable & "]", , adExecuteNoRecords)
            Else
                SrcSQL = "Select * from [" & strTable & "]"
                DCon.Execute("Delete from [" & strTable & "] Where [TaskName] = " & Quotes(TaskName), , adExecuteNoRecords)
            End If
            If OpenRecordSet(SrcRS, SrcSQL, SrcCon, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly) Then InsertTaskRows(SrcRS, DCon, "[" & strTable & "]", TaskName)
            DCon.CommitTrans()
            blnInTrans = False
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "mGlob", "CopyTaskTableRows")
            If blnInTrans Then DCon.RollbackTrans()
        Finally
            CloseRecordset(SrcRS)
            CloseConnection(DCon)
            CloseConnection(SrcCon)
        End Try
    End Sub

    ''' <summary>
    ''' Inserts each row of SrcRS into strTable (bracketed) of DCon, under TaskName when given in
    ''' place of the row's own TaskName.
    ''' </summary>
    Private Sub InsertTaskRows(ByVal SrcRS As Object, ByVal DCon As Object, ByVal strTable As String, ByVal TaskName As String)
        Dim strColumns As String
        Dim strValues As String
        Do While Not SrcRS.EOF
            strColumns = IIf(ISEmpty(TaskName), "", "[TaskName]")
            strValues = IIf(ISEmpty(TaskName), "", Quotes(TaskName))
            For i As Integer = 0 To SrcRS.Fields.Count - 1
                If SrcRS.Fields(i).Name <> "TaskName" Then
                    strColumns = strColumns & IIf(strColumns = "", "", ",") & "[" & SrcRS.Fields(i).Name & "]"
                    strValues = strValues & IIf(strValues = "", "", ",") & Quotes(SrcRS.Fields(i).Value.ToString())
                End If
            Next
            DCon.Execute("Insert into " & strTable & "(" & strColumns & ") values(" & strValues & ")")
            SrcRS.MoveNext()
        Loop
    End Sub

    ''' <summary>Access twin of MoveCriteriaInfoOfReportsForTask2: both criteria tables.</summary>
    Private Sub MoveCriteriaInfoOfReportsForTask(ByRef En As String, ByRef Sm As String, ByRef Dm As String, Optional ByRef TaskName As String = "")
        CopyTaskTableRows(En, Sm, Dm, "tblCriteria1", TaskName)
        CopyTaskTableRows(En, Sm, Dm, "tblCriteria2", TaskName)
    End Sub

    ''' <summary>Access twin of MoveCustomDataForTask2: the custom list, under the task "Task".</summary>
    Private Sub MoveCustomDataForTask(ByRef En As String, ByRef Sm As String, ByRef Dm As String)
        CopyTaskTableRows(En, Sm, Dm, "tbltCustomList", "Task")
    End Sub

    ''' <summary>
    ''' SQL twin of MoveSettingsInfoOfPermissionsReportForTask: report options and hosts always,
    ''' accounts, shared folders and specific levels when their flags are set.
    ''' </summary>
    Private Sub MoveSettingsInfoOfPermissionsReportForTask2(ByRef Type As String, ByRef CurrentDBName As String, ByRef BackupDbName As String, Optional TaskName As String = "", Optional blnTafleFstReports As Boolean = False, Optional blnTblFld_Shrd As Boolean = False, Optional bltTafleFIdPerSmry As Boolean = False)
        Dim SrcCon As Object = Nothing
        Dim DCon As Object = Nothing
        Dim SrcRS As Object = Nothing
        Dim lstTables As New List(Of String) From {"tblFolderPermReportLevelOptions", "tblHostsListForObjectEnum"}
        Dim strTable As String
        Dim blnInTrans As Boolean = False
        If blnTafleFstReports Then lstTables.Add("tblAccountsList")
        If blnTblFld_Shrd Then lstTables.Add("tblSharedFoldersList")
        If bltTafleFIdPerSmry Then lstTables.Add("tblFolderPermSpecificLevels")
        Try
            If Not OpenDBConnectionEx(SrcCon, CurrentDBName) Then Exit Sub
            If Not OpenDBConnectionEx(DCon, BackupDbName) Then Exit Sub
            ' One transaction on DCon, rolled back on error; the rows are read through DCon too, as
            ' both names give the same SQL database and tables.
            DCon.BeginTrans()
            blnInTrans = True
            For Each strName As String In lstTables
                strTable = "[" & ADConnectionManager.GetSQLTablesName() & "Info" & strName & "]"
                If Type = "Temp" Then
                    DCon.Execute("Delete from " & strTable, , adExecuteNoRecords)
                    If Not mGlob.OpenRecordsetEx(DCon, SrcRS, "Select * from " & strTable & " Where [TaskName] = " & Quotes(TaskName)) Then Continue For
                Else
                    DCon.Execute("Delete from " & strTable & " Where [TaskName] = " & Quotes(TaskName), , adExecuteNoRecords)
                    If Not mGlob.OpenRecordsetEx(DCon, SrcRS, "Select * from " & strTable) Then Continue For
                End If
                InsertTaskRows(SrcRS, DCon, strTable, TaskName)
                CloseRecordsetEx(SrcRS)
                SrcRS = Nothing
            Next
            DCon.CommitTrans()
            blnInTrans = False
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "mGlob", "MoveSettingsInfoOfPermissionsReportForTaskSQL")
            If blnInTrans Then DCon.RollbackTrans()
        Finally
            If SrcRS IsNot Nothing Then CloseRecordsetEx(SrcRS)
            If DCon IsNot Nothing Then CloseDBConnectionEx(DCon)
            If SrcCon IsNot Nothing Then CloseDBConnectionEx(SrcCon)
        End Try
    End Sub


    ''' <summary>
    ''' A new task's name: not empty, none of the characters a task name cannot hold, and no
    ''' task of that name in the Task Scheduler yet (each failure is told to the user).
    ''' </summary>
    Public Function IsTaskNameValid(ByVal strTaskName As String, ByVal strMode As String) As Boolean
        If ISEmpty(Trim(strTaskName)) Then
            MsgBox("Enter a task name.", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
            Return False
        End If
        If strTaskName.IndexOfAny("\/:*?""<>|".ToCharArray()) >= 0 Then
            MsgBox("A task name cannot contain any of the following characters: \ / : * ? "" < > |", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
            Return False
        End If
        If strMode = "Create" AndAlso New PelveraTaskScheduler.ScheduleTaskSettings().IsTaskExists(Trim(strTaskName)) Then
            MsgBox("A task with the name " & Quotes(Trim(strTaskName)) & " already exists.", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' The day of a monthly task must exist in every selected month (months given by name, e.g.
    ''' "Jan, Feb"); otherwise the user is told and the day is set to the nearest valid one.
    ''' </summary>
    Public Function ValidDayofMonth(ByVal strMonths As String, ByRef intDay As Short) As Boolean
        Dim intMaxDay As Short = 31
        For intMonth As Integer = 1 To 12
            If InStr(1, strMonths & "", MonthName(intMonth, True), CompareMethod.Text) > 0 Then
                intMaxDay = Math.Min(intMaxDay, CShort(Date.DaysInMonth(2000, intMonth)))
            End If
        Next
        If intDay < 1 Or intDay > intMaxDay Then
            MsgBox("The day must be between 1 and " & intMaxDay & " for the selected months.", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
            intDay = IIf(intDay < 1, 1, intMaxDay)
            Return False
        End If
        Return True
    End Function

End Module
End Namespace
