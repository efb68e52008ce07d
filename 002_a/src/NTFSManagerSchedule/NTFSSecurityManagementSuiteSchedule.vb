#Region "Imports"

Imports vb = Microsoft.VisualBasic
Imports System
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports System.IO
Imports Microsoft.Win32
Imports System.Security.Principal
Imports System.Security.AccessControl
Imports System.Collections.Generic
Imports NTFSAuditorManager
Imports NTFSSecurityManagementSuiteCommon
Imports Pelvera.ReportServices

#End Region

Namespace NTFSManagerSchedule
Partial Friend Class frmManagerExport
    Inherits System.Windows.Forms.Form

#Region "Variables"

    ''' <summary>
    ''' On load, the form takes a task name from the command line and checks that the schedule XML,
    ''' the SQL Server settings XML and, for Access, the info database file exist. It then sets up
    ''' the shared ADConnectionManager for Access or SQL Server and reads the task's row to learn
    ''' its task type. Grant and Revoke tasks fetch a report category and user/share selection
    ''' flags, and the category picks between a progress-bar layout and a text-status layout.
    ''' Closing the form releases the export recordset and connection. Two helpers copy a task's
    ''' folder paths into a caller's array, from the shared-folder table or the revoke shared-folder
    ''' table.
    ''' </summary>
    Dim blnInUse As Boolean
    Dim strCheckType As String
    Dim objADOConnectionExport As Object
    Dim blnStartFlag As Boolean
    Dim ae As NTFSAuditorManager.DataHandler
    Dim intReportCategory As Short
    Dim blnHasReportRequiringUsersListSelection As Boolean
    Dim blnHasReportRequiringSharesListSelection As Boolean


#End Region

    ''' <summary>
    ''' Each check that fails before the database is opened clears blnStartFlag and returns. A
    ''' failed database open instead calls End and stops the process.
    ''' </summary>
    Private Sub NTFSSecurityManagementSuiteSchedule_CheckDb(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        blnInUse = False
        blnStartFlag = True
        blnRefreshStatus = True
        ' The category starts unknown. Only a Grant or Revoke task can change it, through the
        ' helper further down, so every other task type takes the progress-bar branch.
        intReportCategory = ReportCategory.PERMISSIONS_UNKNOWN

        objDH.CheckDb("ViewReport")

        ' Command() returns the whole command-line argument string, and all of it is used as the
        ' task name.
        strTaskName = Command()

        Text = "PelveraNTFSSecurityManagementSuite - Task Scheduler - " & strTaskName

        If Not TaskExists() Then
            blnStartFlag = False
            Exit Sub
        End If

        Dim bIsRestore As Boolean
        Dim sDBType As String = String.Empty

        ' It starts false and is passed to FindTaskBackEndDB. For SQL Server it later picks
        ' single-database or multiple-database creation.
        bIsRestore = False

        If Len(Dir(mGlob.CurrentPath("Schedules.XML"))) = 0 Then
            Call WriteToLogFile(mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log"), 0, "Could not find the Schedule database information(XML).", "Schedule", "form_load", Nothing)
            blnStartFlag = False
            Exit Sub
        End If

        sDBType = FindTaskBackEndDB(mGlob.CurrentPath("Schedules.XML"), strTaskName, bIsRestore)

        ' An empty back-end type is treated as a failure to start, and nothing is logged here.
        If String.IsNullOrEmpty(sDBType) Then
            blnStartFlag = False
            Exit Sub
        End If

        ' This check runs for Access tasks too, so a missing SQLServerDetails.xml stops an Access
        ' task as well.
        If Len(Dir(System.IO.Path.Combine(mGlob.CurrentPath("Settings"), "SQLServerDetails.xml"))) = 0 Then
            Call WriteToLogFile(mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log"), 0, "Could not find the Schedule database information(XML).", "Schedule", "form_load", Nothing)
            blnStartFlag = False
            Exit Sub
        End If

        Dim sDBname As String

        Dim bUseSQLAuthentication As Boolean = False

        ' Only the exact string "MDB" selects Access. Any other non-empty value, such as "mdb" or
        ' "SQL", selects SQL Server.
        If sDBType = "MDB" Then
            BackEndDatabase = mGlob.backendDatabase.MSAccess
        Else
            BackEndDatabase = mGlob.backendDatabase.SQLServer
        End If

        If BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer

            ' A restore task uses the single-database mode and every other task uses the
            ' multiple-database mode.
            If bIsRestore = True Then
                ADConnectionManager.SQLDatabaseCreation = mGlob.SQLDatabaseCreation.SingleDB
            Else
                ADConnectionManager.SQLDatabaseCreation = mGlob.SQLDatabaseCreation.MultipleDB
            End If

            sDBname = Utilities.FindDatabaseSettings(System.IO.Path.Combine(mGlob.CurrentPath("Settings"), "SQLServerDetails.xml"), bUseSQLAuthentication, SQLServerName, SQLServerUserName, Nothing)

            ' With SQL authentication the mode is 0 and no password is looked up here. Otherwise
            ' the mode is 1 and the password comes from the stored profile for the user name.
            If bUseSQLAuthentication = True Then
                CurrentAuthMode = 0
            Else
                CurrentAuthMode = 1
                SQLServerUserPassword = ProfileManagment.GetPasswordForProfile(SQLServerUserName)
            End If

        End If


        ' The Access database file is checked only after both XML files have passed.
        If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            If Len(Dir(mGlob.CurrentPath("NTFSManagerInfo.src"), vbNormal)) = 0 Then
                Call WriteToLogFile(mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log"), 0, "Could not find the Schedule information database.", "Schedule", "form_load", Nothing)
                blnStartFlag = False
                Exit Sub
            End If
        End If

        LblStatus.Text = "Initializing..."

        txtStatus.Text = "Initializing..."

        ' These settings must be copied into ADConnectionManager before any query below is built
        ' from GetSQLTablesName or GetSQLDBName. For Access, the SQL fields are copied with
        ' whatever values they already hold.
        ADConnectionManager.BackEndDatabase = BackEndDatabase
        ADConnectionManager.SQLServerName = SQLServerName
        ADConnectionManager.SQLServerUserName = SQLServerUserName
        ADConnectionManager.SQLServerUserPassword = SQLServerUserPassword
        ADConnectionManager.CurrentAuthMode = CurrentAuthMode

        If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            ' End stops the program at once, so the FormClosed cleanup does not run on this path.
            If OpenRecordBase("Select * from tblScheduleMain where lcase(TaskName) = " & Quotes(LCase(strTaskName)), mGlob.CurrentPath("NTFSManagerInfo.src")) = False Then
                End
            End If
        Else
            ' Both sides are lowercased, so a task name of "Nightly" matches a stored "NIGHTLY".
            ' The table name is the tables prefix followed by "InfotblScheduleMain".
            If OpenRecordBase("Select * from [" & ADConnectionManager.GetSQLTablesName & "InfotblScheduleMain] where LOWER(TaskName) = " & Quotes(LCase(strTaskName)), ADConnectionManager.GetSQLDBName) = False Then
                End
            End If
        End If

        If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            ' On Access the form opens its own Jet connection. ADO value 3 is a client-side
            ' cursor, and 2 and 3 in the Open call are a dynamic cursor with optimistic locking.
            objADOConnectionExport = vb.CreateObject("ADODB.Connection")
            objADORecordsetExport = vb.CreateObject("ADODB.Recordset")
            objADOConnectionExport.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & mGlob.CurrentPath("NTFSManagerInfo.src"))
            objADORecordsetExport.CursorLocation = 3
            objADORecordsetExport.Open("Select * from tblScheduleMain where lcase(TaskName) = " & Quotes(LCase(strTaskName)), objADOConnectionExport, 2, 3)
        Else
            ' On SQL Server a failed connection ends the process through End.
            If OpenDBConnectionEx(objADOConnectionExport, ADConnectionManager.GetSQLDBName) = True Then
                Call OpenRecordsetEx_WithLocation(objADOConnectionExport, objADORecordsetExport, "Select * from [" & ADConnectionManager.GetSQLTablesName & "InfotblScheduleMain] where LOWER(TaskName) = " & Quotes(LCase(strTaskName)), CursorLocationEnum.adUseClient)
            Else
                End
            End If
        End If

        strCheckType = objADORecordsetExport("TaskType").value

        ' The recordset is closed straight after TaskType is read, so the same object can be
        ' reopened on the schedules table below.
        objADORecordsetExport.Close()

        ' Grant and Revoke tasks make the same call, and both pass the Access file path.
        If strCheckType = "Grant Permissions" Then

            Call GetManagerScheduledReportUserAndShareListSelectionProperties(strTaskName, mGlob.CurrentPath("NTFSManagerInfo.src"), intReportCategory, blnHasReportRequiringUsersListSelection, blnHasReportRequiringSharesListSelection)
        ElseIf strCheckType = "Revoke Permissions" Then

            Call GetManagerScheduledReportUserAndShareListSelectionProperties(strTaskName, mGlob.CurrentPath("NTFSManagerInfo.src"), intReportCategory, blnHasReportRequiringUsersListSelection, blnHasReportRequiringSharesListSelection)

        End If

        ' For an unknown category, the task's rows in the schedules table size the progress bar.
        ' With no rows, the unload handler is called by hand before End, because End skips the
        ' FormClosed event.
        If intReportCategory = ReportCategory.PERMISSIONS_UNKNOWN Then

            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objADORecordsetExport.Open("Select * From tblSchedules Where lcase(TaskName) = " & Quotes(LCase(strTaskName)), objADOConnectionExport, 2, 3)
            Else
                Call OpenRecordsetEx_WithLocation(objADOConnectionExport, objADORecordsetExport, "Select * From [" & ADConnectionManager.GetSQLTablesName & "InfotblSchedules] Where LOWER(TaskName) = " & Quotes(LCase(strTaskName)), CursorLocationEnum.adUseClient)
            End If

            If objADORecordsetExport.EOF Then
                NTFSSecurityManagementSuiteSchedule_UnloadForm(Me, New FormClosedEventArgs(CloseReason.UserClosing))
                End
            End If

            objProgressBar = New FennodexProgressControl

            objProgressBar.Initialize()
            ' The client-side cursor gives a real RecordCount, and the bar allows two steps per
            ' row. For example, 5 schedule rows give a maximum of 10.
            objProgressBar.Maximum = objADORecordsetExport.recordcount * 2

            objADORecordsetExport.Close()


            ' This layout shows the progress bar and status label and hides the two text boxes.
            txtStatus.Visible = False
            txtFolderName.Visible = False
            fennodexProgBar.Visible = True
            LblStatus.Visible = True

        ElseIf intReportCategory = ReportCategory.PERMISSIONS_GRANT Or intReportCategory = ReportCategory.PERMISSIONS_REVOKE Then
            ' Grant and Revoke tasks show status in the cleared text boxes and use a fixed
            ' progress maximum of 6. The form is shown, repainted and brought forward at once. Any
            ' other category changes none of the layout.
            txtStatus.Text = ""
            txtFolderName.Text = ""
            txtStatus.Visible = True
            txtFolderName.Visible = True
            LblStatus.Visible = False

            objProgressBar = New FennodexProgressControl

            objProgressBar.Initialize()
            objProgressBar.Maximum = 6
            Show()
            Refresh()
            BringToFront()
        End If

    End Sub


    ''' <summary>
    ''' When IncludeBackSlash is true, a backslash is added only if the startup path lacks one, so
    ''' "C:\App" and "a.txt" give "C:\App\a.txt". When it is false, the parts are joined as they
    ''' are, giving "C:\Appa.txt".
    ''' </summary>
    Function ProgramFilePath(ByRef AStr_FileName As String, Optional ByVal IncludeBackSlash As Boolean = True) As String
        If (IncludeBackSlash = True) Then
            ProgramFilePath = Application.StartupPath & IIf(Strings.Right(Application.StartupPath, 1) <> "\", "\", "") & AStr_FileName
        Else
            ProgramFilePath = Application.StartupPath & AStr_FileName
        End If
    End Function

    ''' <summary>
    ''' This runs on FormClosed and is also called directly before End when no schedule rows exist.
    ''' </summary>
    Private Sub NTFSSecurityManagementSuiteSchedule_UnloadForm(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        CloseRecordset(objADORecordsetExport, True)
        CloseConnection(objADOConnectionExport)

    End Sub

#Region "Shared Folder List"

    ''' <summary>
    ''' For Access, AStr_DatabasePath is a file path. For SQL Server it is the database name given
    ''' to OpenDBConnectionEx, and the table name is the tables prefix, then TargetServer, then the
    ''' table. The function returns True only when at least one folder path was read. When there are
    ''' no rows, the caller's array is left as it was.
    ''' </summary>
    Private Function PrepareRevokeSharedFoldersList(ByVal AStr_ReportID As String, ByVal AStr_TaskName As String, ByVal AStr_DatabasePath As String, ByRef AByRef_ArrayList As Object, ByVal TargetServer As String) As Boolean

        Dim bOpenConnection As Object = Nothing
        Dim bOpenRecordSet As Object = Nothing
        Dim iIndex As Short
        Dim blnData As Boolean

        Try
            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                bOpenConnection = vb.CreateObject("ADODB.Connection")
                bOpenConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & AStr_DatabasePath)
            Else
                OpenDBConnectionEx(bOpenConnection, AStr_DatabasePath)
            End If

            blnData = False

            ' State is tested as a Boolean, so any non-zero (open) state counts as open.
            If bOpenConnection.State Then
                If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    bOpenRecordSet = vb.CreateObject("ADODB.Recordset")
                    bOpenRecordSet.CursorLocation = 3
                    bOpenRecordSet.Open("Select [Folder Path] from [tblRevokeManagerSharedFoldersList] where [ReportID] = " & Quotes(AStr_ReportID) & " And [TaskName] = " & Quotes(AStr_TaskName), bOpenConnection, 0, 1)
                Else
                    Call OpenRecordsetEx_WithLocation(bOpenConnection, bOpenRecordSet, "Select [Folder Path] from [" & ADConnectionManager.GetSQLTablesName & TargetServer & "tblRevokeManagerSharedFoldersList] where [ReportID] = " & Quotes(AStr_ReportID) & " And [TaskName] = " & Quotes(AStr_TaskName), CursorLocationEnum.adUseClient)

                End If


                If bOpenRecordSet.State Then
                    If Not bOpenRecordSet.EOF Then
                        ' The array is sized from RecordCount, which the client cursor makes
                        ' exact. For example, 3 rows give indices 0 to 2.
                        ReDim AByRef_ArrayList(bOpenRecordSet.recordcount - 1)

                        blnData = True
                    End If

                    ' The index starts at -1, so the first increment writes slot 0.
                    iIndex = -1

                    Do While Not bOpenRecordSet.EOF
                        iIndex = iIndex + 1
                        AByRef_ArrayList(iIndex) = bOpenRecordSet("Folder Path").Value
                        bOpenRecordSet.MoveNext()
                    Loop

                    ' //close the recordset
                    bOpenRecordSet.Close()
                End If

                ' //close the connection
                bOpenConnection.Close()
            End If

            Return blnData

        Catch e As Exception
            ' Once the error is logged, the function returns without a value, so the caller
            ' receives False.
            Call WriteToLogFile(ReportExportFolderPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log"), vb.Err.Number, vb.Err.Description, "Schedule", "PrepareRevokeSharedFoldersList", Nothing)
        Finally
            ' On the normal path both objects are already closed. This check skips objects that
            ' are Nothing or closed (State 0) and closes only those still open after an exception.
            If bOpenRecordSet IsNot Nothing AndAlso bOpenRecordSet.State <> 0 Then bOpenRecordSet.Close()
            If bOpenConnection IsNot Nothing AndAlso bOpenConnection.State <> 0 Then bOpenConnection.Close()
            bOpenRecordSet = Nothing
            bOpenConnection = Nothing
        End Try
    End Function

    ''' <summary>
    ''' This works the same way as the revoke version but reads tblManagerSharedFoldersList. It
    ''' returns True only when rows were copied into the caller's array.
    ''' </summary>
    Private Function PrepareSharedFoldersList(ByVal AStr_ReportID As String, ByVal AStr_TaskName As String, ByVal AStr_DatabasePath As String, ByRef AByRef_ArrayList As Object, ByVal TargetServer As String) As Boolean

        Dim bOpenConnection As Object = Nothing
        Dim bOpenRecordSet As Object = Nothing
        Dim iIndex As Short
        Dim blnData As Boolean

        Try
            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                bOpenConnection = vb.CreateObject("ADODB.Connection")
                bOpenConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & AStr_DatabasePath)
            Else
                OpenDBConnectionEx(bOpenConnection, AStr_DatabasePath)
            End If

            blnData = False

            If bOpenConnection.State Then
                If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    bOpenRecordSet = vb.CreateObject("ADODB.Recordset")
                    bOpenRecordSet.CursorLocation = 3
                    bOpenRecordSet.Open("Select [Folder Path] from [tblManagerSharedFoldersList] where [ReportID] = " & Quotes(AStr_ReportID) & " And [TaskName] = " & Quotes(AStr_TaskName), bOpenConnection, 0, 1)
                Else
                    Call OpenRecordsetEx_WithLocation(bOpenConnection, bOpenRecordSet, "Select [Folder Path] from [" & ADConnectionManager.GetSQLTablesName & TargetServer & "tblManagerSharedFoldersList] where [ReportID] = " & Quotes(AStr_ReportID) & " And [TaskName] = " & Quotes(AStr_TaskName), CursorLocationEnum.adUseClient)
                End If


                If bOpenRecordSet.State Then
                    If Not bOpenRecordSet.EOF Then
                        ' The array gets one slot per row, sized from the client-cursor
                        ' RecordCount.
                        ReDim AByRef_ArrayList(bOpenRecordSet.recordcount - 1)

                        blnData = True
                    End If

                    iIndex = -1

                    ' Rows are copied in recordset order, each into the next slot.
                    Do While Not bOpenRecordSet.EOF
                        iIndex = iIndex + 1
                        AByRef_ArrayList(iIndex) = bOpenRecordSet("Folder Path").Value
                        bOpenRecordSet.MoveNext()
                    Loop

                    ' //close the recordset
                    bOpenRecordSet.Close()
                End If

                ' //close the connection
                bOpenConnection.Close()
            End If

            Return blnData

        Catch e As Exception
            ' When an exception is logged, the function returns False.
            Call WriteToLogFile(ReportExportFolderPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log"), vb.Err.Number, vb.Err.Description, "Schedule", "PrepareSharedFoldersList", Nothing)
        Finally
            ' Only objects that are still open are closed, because the normal path has already
            ' closed both.
            If bOpenRecordSet IsNot Nothing AndAlso bOpenRecordSet.State <> 0 Then bOpenRecordSet.Close()
            If bOpenConnection IsNot Nothing AndAlso bOpenConnection.State <> 0 Then bOpenConnection.Close()
            bOpenRecordSet = Nothing

            bOpenConnection = Nothing
        End Try
    End Function

#End Region

End Class
End Namespace
