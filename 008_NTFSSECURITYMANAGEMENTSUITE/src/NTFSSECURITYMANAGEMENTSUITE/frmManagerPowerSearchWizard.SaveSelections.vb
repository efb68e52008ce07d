' Persists the choices made in the manager power search wizard for one task, writing each kind of
' selection to its own table in either an Access database or a SQL back end. Every routine follows
' the same sequence: remove the rows already stored under the task name, open a connection, open
' an empty recordset on the target table, append rows, then close the recordset and the
' connection. The back-end choice is read from ADConnectionManager.BackEndDatabase at each branch
' point, and the SQL tables carry a ManagerPowerSearch prefix that the Access tables lack.
' Failures are not raised to the caller; they are written to the log under the routine's name.
Imports System.ComponentModel
Imports VB = Microsoft.VisualBasic
Imports NTFSSecurityManagementSuiteCommon
Imports NtfsSecurityReports
Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmManagerPowerSearchWizard
    Inherits System.Windows.Forms.Form

    '''<summary>
    '''Saving Selected Ace Types To DataBase
    '''</summary>
    Private Sub SaveSelectedAceList(ByVal strTaskName As String, ByRef lstSelectedTypes As List(Of String))
        ' Gates the whole write phase; when the connection cannot be opened nothing is inserted
        ' and nothing is closed, yet the rows removed just before stay removed.
        Dim bIsConOpen As Boolean = False
        ' Held as Object so the ADO connection and recordset are used through late binding;
        ' members such as AddNew, Update and the field indexer are resolved at run time.
        Dim cnSaveSelectedAceList As Object = Nothing
        Dim rsSaveSelectedAceList As Object = Nothing
        Dim bIsRecordsetOpen As Boolean = False
        ' Each list item is read into this String variable, so items are stored in the Name column
        ' as text.
        Dim strSelectedType As String

        Try
            ' The back end decides both the helper functions and the table names; the same test is
            ' repeated at each later step, so the Access and SQL halves of every step have to stay
            ' paired when either is changed.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                ' Clearing the task's existing rows before inserting makes a save replace the
                ' earlier selection instead of adding to it; saving the same task twice with [A,
                ' B] leaves two rows, not four. The task name passes through Quotes before it is
                ' joined into the filter text.
                ReportHelpers.DeleteTableRows("tblSelectedAceTypes", StartupModule.Gobj_Manager_DataHandler.DbName("Manager Power Search"), "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName))

                cnSaveSelectedAceList = CreateObject("ADODB.Connection")

                ' The connection is opened only after the delete, so a failed open leaves the task
                ' with no stored ACE types at all.
                bIsConOpen = ReportHelpers.OpenConnection(cnSaveSelectedAceList, StartupModule.Gobj_Manager_DataHandler.DbName("Manager Power Search"))
            Else

                ' SQL side of the same task-scoped removal, aimed at the prefixed table in the
                ' single SQL database rather than the Access file.
                ReportHelpers.ZapSQLTable("[ManagerPowerSearchtblSelectedAceTypes]", StartupModule.Gobj_Manager_DataHandler.SingleSQLDbName("Manager Power Search"), "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName))

                ' Unlike the Access branch, no connection object is created before this call; the
                ' variable is handed to OpenDBConnectionEx while still Nothing.
                bIsConOpen = ReportHelpers.OpenDBConnectionEx(cnSaveSelectedAceList, StartupModule.Gobj_Manager_DataHandler.SingleSQLDbName("Manager Power Search"))
            End If

            If bIsConOpen Then

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                    rsSaveSelectedAceList = CreateObject("ADODB.Recordset")

                    ' The condition 1=2 matches no row, so the recordset comes back empty but
                    ' carries the table's columns, which is all AddNew needs and avoids reading
                    ' existing data. A forward-only cursor with optimistic locking is enough
                    ' because rows are only appended.
                    bIsRecordsetOpen = ReportHelpers.OpenRecordSet(rsSaveSelectedAceList, "Select * from [tblSelectedAceTypes] where 1=2", cnSaveSelectedAceList, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic)
                Else

                    ' The SQL helper takes the connection first and the recordset second, the
                    ' reverse of the Access helper's argument order, and is not given a cursor or
                    ' lock type here.
                    bIsRecordsetOpen = OpenRecordsetEx(cnSaveSelectedAceList, rsSaveSelectedAceList, "Select * from [ManagerPowerSearchtblSelectedAceTypes] where 1=2")
                End If

                ' If the recordset fails to open, the loop and the recordset close are skipped,
                ' but the connection below is still closed.
                If bIsRecordsetOpen Then

                    ' One row per list entry, in list order; an empty list inserts nothing, so
                    ' after the delete above the task is left with no ACE type rows.
                    For Each strSelectedType In lstSelectedTypes

                        Err.Clear()

                        If Err.Number = 0 Then

                            ' AddNew starts a blank row, the two fields are filled, and Update
                            ' writes it before the next item; the same recordset object serves for
                            ' all rows.
                            rsSaveSelectedAceList.AddNew()
                            rsSaveSelectedAceList("TaskName") = strTaskName
                            rsSaveSelectedAceList("Name") = strSelectedType
                            rsSaveSelectedAceList.Update()

                        End If

                    Next

                    ' The recordset is released by the close helper that matches the helper that
                    ' opened it.
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                        ReportHelpers.CloseRecordset(rsSaveSelectedAceList, True)

                    Else

                        ReportHelpers.CloseRecordsetEx(rsSaveSelectedAceList)
                    End If

                End If

                ' The connection is closed whether or not the recordset opened, but only within
                ' the branch where the open succeeded.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                    ReportHelpers.CloseConnection(cnSaveSelectedAceList)
                Else

                    ReportHelpers.CloseDBConnectionEx(cnSaveSelectedAceList)
                End If
            End If
        Catch ex As Exception
            ' The error is reported from the VB Err object rather than from ex, and the routine
            ' then returns normally, so the caller continues with its next step after logging.
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "SaveSelectedAceList")
        End Try

    End Sub

    '''<summary>
    '''Saving Selected BasicPermissions To DataBase
    '''</summary>
    Private Sub SaveSelectedBasicPermissions(ByVal strTaskName As String)
        ' Same delete-then-append sequence as the ACE type routine, but the items come from the
        ' class-level BasicPermissions collection instead of a parameter, so that collection has
        ' to be filled before this is called.
        Dim bIsConOpen As Boolean = False
        Dim cnSaveBasicPermissions As Object = Nothing
        Dim rsSaveBasicPermissions As Object = Nothing
        Dim bIsRecordsetOpen As Boolean = False
        Dim strSelectedType As String
        Try

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                ' Removes the task's earlier basic permission rows so the new selection replaces
                ' them.
                ReportHelpers.DeleteTableRows("tblSelectedBasicPermissions", StartupModule.Gobj_Manager_DataHandler.DbName("Manager Power Search"), "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName))

                cnSaveBasicPermissions = CreateObject("ADODB.Connection")

                bIsConOpen = ReportHelpers.OpenConnection(cnSaveBasicPermissions, StartupModule.Gobj_Manager_DataHandler.DbName("Manager Power Search"))
            Else


                ' SQL counterpart of the removal, on the prefixed basic permissions table.
                ReportHelpers.ZapSQLTable("[ManagerPowerSearchtblSelectedBasicPermissions]", StartupModule.Gobj_Manager_DataHandler.SingleSQLDbName("Manager Power Search"), "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName))

                bIsConOpen = ReportHelpers.OpenDBConnectionEx(cnSaveBasicPermissions, StartupModule.Gobj_Manager_DataHandler.SingleSQLDbName("Manager Power Search"))
            End If

            If bIsConOpen Then

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                    rsSaveBasicPermissions = CreateObject("ADODB.Recordset")

                    ' Schema-only empty recordset, opened the same way as for the ACE types.
                    bIsRecordsetOpen = ReportHelpers.OpenRecordSet(rsSaveBasicPermissions, "Select * from [tblSelectedBasicPermissions] where 1=2", cnSaveBasicPermissions, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic)
                Else

                    bIsRecordsetOpen = OpenRecordsetEx(cnSaveBasicPermissions, rsSaveBasicPermissions, "Select * from [ManagerPowerSearchtblSelectedBasicPermissions] where 1=2")
                End If

                If bIsRecordsetOpen Then

                    ' Each entry of BasicPermissions becomes one row with TaskName and Name; three
                    ' entries give three rows for the task, and an empty collection leaves the
                    ' task with none.
                    For Each strSelectedType In BasicPermissions

                        If Err.Number = 0 Then

                            ' Each row is completed and written with Update before the loop moves
                            ' to the next entry.
                            rsSaveBasicPermissions.AddNew()
                            rsSaveBasicPermissions("TaskName") = strTaskName
                            rsSaveBasicPermissions("Name") = strSelectedType
                            rsSaveBasicPermissions.Update()

                        End If

                    Next

                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                        ' Access recordsets are closed with the extra True argument, as in the
                        ' other routines.
                        ReportHelpers.CloseRecordset(rsSaveBasicPermissions, True)
                    Else

                        ReportHelpers.CloseRecordsetEx(rsSaveBasicPermissions)
                    End If

                End If

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                    ' Connection close is paired with the open helper chosen for the same back
                    ' end.
                    ReportHelpers.CloseConnection(cnSaveBasicPermissions)
                Else

                    ReportHelpers.CloseDBConnectionEx(cnSaveBasicPermissions)
                End If
            End If
        Catch ex As Exception
            ' The log entry names this routine, so errors from the four selection savers can be
            ' told apart.
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "SaveSelectedBasicPermissions")
        End Try
    End Sub

    '''<summary>
    '''Saving Selected AdvancedPermissions To DataBase
    '''</summary>
    Private Sub SaveSelectedAdvancedPermissions(ByVal strTaskName As String)
        ' Locals follow the same pattern as the other savers; the connection flag decides whether
        ' any writing or closing happens.
        Dim bIsConOpen As Boolean = False
        Dim cnSaveAdvancedPermissions As Object = Nothing
        Dim rsSaveAdvancedPermissions As Object = Nothing
        Dim bIsRecordsetOpen As Boolean = False
        Dim strSelectedType As String
        Try

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ' Clears the task's earlier advanced permission rows in the Access table before
                ' the new ones are written.
                ReportHelpers.DeleteTableRows("tblSelectedAdvancedPermissions", StartupModule.Gobj_Manager_DataHandler.DbName("Manager Power Search"), "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName))

                cnSaveAdvancedPermissions = CreateObject("ADODB.Connection")

                bIsConOpen = ReportHelpers.OpenConnection(cnSaveAdvancedPermissions, StartupModule.Gobj_Manager_DataHandler.DbName("Manager Power Search"))
            Else


                ' SQL counterpart of the removal, on the prefixed advanced permissions table.
                ReportHelpers.ZapSQLTable("[ManagerPowerSearchtblSelectedAdvancedPermissions]", StartupModule.Gobj_Manager_DataHandler.SingleSQLDbName("Manager Power Search"), "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName))

                bIsConOpen = ReportHelpers.OpenDBConnectionEx(cnSaveAdvancedPermissions, StartupModule.Gobj_Manager_DataHandler.SingleSQLDbName("Manager Power Search"))
            End If

            If bIsConOpen Then

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                    rsSaveAdvancedPermissions = CreateObject("ADODB.Recordset")

                    ' The 1=2 filter again yields an empty recordset used only for appending.
                    bIsRecordsetOpen = ReportHelpers.OpenRecordSet(rsSaveAdvancedPermissions, "Select * from [tblSelectedAdvancedPermissions] where 1=2", cnSaveAdvancedPermissions, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic)
                Else

                    bIsRecordsetOpen = OpenRecordsetEx(cnSaveAdvancedPermissions, rsSaveAdvancedPermissions, "Select * from [ManagerPowerSearchtblSelectedAdvancedPermissions] where 1=2")
                End If


                If bIsRecordsetOpen Then

                    ' AdvancedPermissions is read from the class, not passed in; whatever it holds
                    ' at call time is what gets saved, one row per entry.
                    For Each strSelectedType In AdvancedPermissions

                        If Err.Number = 0 Then

                            rsSaveAdvancedPermissions.AddNew()
                            rsSaveAdvancedPermissions("TaskName") = strTaskName
                            rsSaveAdvancedPermissions("Name") = strSelectedType
                            rsSaveAdvancedPermissions.Update()

                        End If

                    Next

                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                        ' Recordset closed before the connection it was opened on.
                        ReportHelpers.CloseRecordset(rsSaveAdvancedPermissions, True)
                    Else

                        ReportHelpers.CloseRecordsetEx(rsSaveAdvancedPermissions)
                    End If

                End If

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                    ReportHelpers.CloseConnection(cnSaveAdvancedPermissions)
                Else

                    ReportHelpers.CloseDBConnectionEx(cnSaveAdvancedPermissions)
                End If
            End If
        Catch ex As Exception
            ' Logged with this routine's name; nothing is re-raised.
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "SaveSelectedAdvancedPermissions")
        End Try
    End Sub

    ''' <summary>
    ''' Saving Selected CommonPermissions To DataBase
    ''' </summary>
    Private Sub SaveSelectedCommonPermissions(ByVal strTaskName As String)
        ' Stores the common permission selection under the task name, again by removing old rows
        ' and appending new ones.
        Dim bIsConOpen As Boolean = False
        Dim cnSaveCommonPermissions As Object = Nothing
        Dim rsSaveCommonPermissions As Object = Nothing
        Dim bIsRecordsetOpen As Boolean = False
        Dim strSelectedType As String
        Try

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                ' Clears rows in the Access table for this task only; other tasks' rows are
                ' untouched by the filter.
                ReportHelpers.DeleteTableRows("tblSelectedCommonPermissions", StartupModule.Gobj_Manager_DataHandler.DbName("Manager Power Search"), "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName))

                cnSaveCommonPermissions = CreateObject("ADODB.Connection")

                bIsConOpen = ReportHelpers.OpenConnection(cnSaveCommonPermissions, StartupModule.Gobj_Manager_DataHandler.DbName("Manager Power Search"))
            Else

                ' SQL counterpart of the removal, on the prefixed common permissions table.
                ReportHelpers.ZapSQLTable("[ManagerPowerSearchtblSelectedCommonPermissions]", StartupModule.Gobj_Manager_DataHandler.SingleSQLDbName("Manager Power Search"), "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName))

                bIsConOpen = ReportHelpers.OpenDBConnectionEx(cnSaveCommonPermissions, StartupModule.Gobj_Manager_DataHandler.SingleSQLDbName("Manager Power Search"))
            End If

            If bIsConOpen Then

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                    rsSaveCommonPermissions = CreateObject("ADODB.Recordset")

                    ' Empty recordset with the table's columns, opened for appending.
                    bIsRecordsetOpen = ReportHelpers.OpenRecordSet(rsSaveCommonPermissions, "Select * from [tblSelectedCommonPermissions] where 1=2", cnSaveCommonPermissions, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic)
                Else

                    bIsRecordsetOpen = OpenRecordsetEx(cnSaveCommonPermissions, rsSaveCommonPermissions, "Select * from [ManagerPowerSearchtblSelectedCommonPermissions] where 1=2")
                End If


                If bIsRecordsetOpen Then

                    ' CommonPermissions is a class-level collection; each of its entries becomes
                    ' one row with TaskName and Name.
                    For Each strSelectedType In CommonPermissions

                        If Err.Number = 0 Then

                            rsSaveCommonPermissions.AddNew()
                            rsSaveCommonPermissions("TaskName") = strTaskName
                            rsSaveCommonPermissions("Name") = strSelectedType
                            rsSaveCommonPermissions.Update()

                        End If

                    Next

                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                        ReportHelpers.CloseRecordset(rsSaveCommonPermissions, True)
                    Else

                        ' SQL recordsets use the Ex close helper, matching OpenRecordsetEx.
                        ReportHelpers.CloseRecordsetEx(rsSaveCommonPermissions)
                    End If

                End If

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                    ReportHelpers.CloseConnection(cnSaveCommonPermissions)
                Else

                    ReportHelpers.CloseDBConnectionEx(cnSaveCommonPermissions)
                End If
            End If
        Catch ex As Exception
            ' Logged with this routine's name and then swallowed.
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "SaveSelectedCommonPermissions")
        End Try
    End Sub

    ''' <summary>
    ''' Modified SavePowerSearchFolderSearchoption With List(Of String)
    ''' </summary>
    Private Sub SavePowerSearchFolderSearchoption(ByVal strTaskName As String, ByVal ColSearchStartString As Generic.List(Of String), ByVal ColSearchEndString As Generic.List(Of String))
        ' Stores the start and end search strings of a task in one shared table, using the same
        ' delete-then-append sequence.
        Dim bIsConOpen As Boolean = False
        Dim cnSaveFolderSearchoption As Object = Nothing
        Dim rsSaveFolderSearchoption As Object = Nothing
        Dim bIsRecordsetOpen As Boolean = False
        Dim CString As String
        Try

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                ' Both lists share this table, so a single delete clears the task's start and end
                ' strings together.
                ReportHelpers.DeleteTableRows("tblPowerSearchFolderSearchoption", StartupModule.Gobj_Manager_DataHandler.DbName("Manager Power Search"), "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName))

                cnSaveFolderSearchoption = CreateObject("ADODB.Connection")

                bIsConOpen = ReportHelpers.OpenConnection(cnSaveFolderSearchoption, StartupModule.Gobj_Manager_DataHandler.DbName("Manager Power Search"))
            Else

                ' SQL counterpart of the removal, on the prefixed folder search option table.
                ReportHelpers.ZapSQLTable("[ManagerPowerSearchtblPowerSearchFolderSearchoption]", StartupModule.Gobj_Manager_DataHandler.SingleSQLDbName("Manager Power Search"), "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName))

                bIsConOpen = ReportHelpers.OpenDBConnectionEx(cnSaveFolderSearchoption, StartupModule.Gobj_Manager_DataHandler.SingleSQLDbName("Manager Power Search"))
            End If

            If bIsConOpen Then

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                    rsSaveFolderSearchoption = CreateObject("ADODB.Recordset")

                    ' Empty recordset opened only to append rows for both lists.
                    bIsRecordsetOpen = ReportHelpers.OpenRecordSet(rsSaveFolderSearchoption, "Select * from [tblPowerSearchFolderSearchoption] where 1=2", cnSaveFolderSearchoption, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic)
                Else

                    bIsRecordsetOpen = OpenRecordsetEx(cnSaveFolderSearchoption, rsSaveFolderSearchoption, "Select * from [ManagerPowerSearchtblPowerSearchFolderSearchoption] where 1=2")
                End If

                If bIsRecordsetOpen Then

                    ' Start strings are written first, each as its own row with only
                    ' SearchStartString set; the end column is not assigned on these rows.
                    For Each CString In ColSearchStartString

                        Err.Clear()

                        If Err.Number = 0 Then

                            rsSaveFolderSearchoption.AddNew()
                            rsSaveFolderSearchoption("TaskName") = strTaskName
                            rsSaveFolderSearchoption("SearchStartString") = CString
                            rsSaveFolderSearchoption.Update()

                        End If

                    Next

                    ' End strings follow as separate rows with only SearchEndString set, so start
                    ' and end values are never paired on one row. With starts [A, B] and ends [C],
                    ' the task ends up with three rows: A, B, then C.
                    For Each CString In ColSearchEndString

                        Err.Clear()

                        If Err.Number = 0 Then

                            rsSaveFolderSearchoption.AddNew()
                            rsSaveFolderSearchoption("TaskName") = strTaskName
                            rsSaveFolderSearchoption("SearchEndString") = CString
                            rsSaveFolderSearchoption.Update()

                        End If

                    Next

                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                        ' Both loops share this single recordset, closed once after the second
                        ' loop.
                        ReportHelpers.CloseRecordset(rsSaveFolderSearchoption, True)
                    Else

                        ReportHelpers.CloseRecordsetEx(rsSaveFolderSearchoption)
                    End If

                End If

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                    ReportHelpers.CloseConnection(cnSaveFolderSearchoption)
                Else

                    ReportHelpers.CloseDBConnectionEx(cnSaveFolderSearchoption)
                End If
            End If
        Catch ex As Exception
            ' Logged with this routine's name; a failure part way through can leave only some of
            ' the strings stored.
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "SavePowerSearchFolderSearchoption")
        End Try
    End Sub

    ''' <summary>
    ''' Saving ReportDetails For Manager PowerSearch
    ''' </summary>
    Private Sub SaveReportDetails(ByVal strTaskName As String, ByVal strDescription As String, ByVal strType As String, ByVal nInheritance As Integer, ByVal strIsUserProfile As String, ByVal IsUser As Boolean, ByVal IsLocalGroup As Boolean, ByVal IsGlobalGroup As Boolean, ByVal strSearchFor As String, ByVal strIsBasic As String)
        ' Writes the single summary row of a task's search settings, replacing any row already
        ' stored under the task name.
        Dim bIsConOpen As Boolean = False
        Dim cnSaveReportDetails As Object = Nothing
        Dim rsSaveReportDetails As Object = Nothing
        Dim bIsRecordsetOpen As Boolean = False
        Try

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                ' Removes the task's previous summary row so that exactly one stays after the
                ' save.
                ReportHelpers.DeleteTableRows("tblSearchReports", StartupModule.Gobj_Manager_DataHandler.DbName("Manager Power Search"), "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName))

                cnSaveReportDetails = CreateObject("ADODB.Connection")

                bIsConOpen = ReportHelpers.OpenConnection(cnSaveReportDetails, StartupModule.Gobj_Manager_DataHandler.DbName("Manager Power Search"))
            Else

                ' SQL counterpart of the removal, on the prefixed search reports table.
                ReportHelpers.ZapSQLTable("[ManagerPowerSearchtblSearchReports]", StartupModule.Gobj_Manager_DataHandler.SingleSQLDbName("Manager Power Search"), "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName))

                bIsConOpen = ReportHelpers.OpenDBConnectionEx(cnSaveReportDetails, StartupModule.Gobj_Manager_DataHandler.SingleSQLDbName("Manager Power Search"))
            End If

            If bIsConOpen Then

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                    rsSaveReportDetails = CreateObject("ADODB.Recordset")

                    ' Empty recordset used to append the one summary row.
                    bIsRecordsetOpen = ReportHelpers.OpenRecordSet(rsSaveReportDetails, "Select * from [tblSearchReports] where 1=2", cnSaveReportDetails, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic)
                Else

                    bIsRecordsetOpen = OpenRecordsetEx(cnSaveReportDetails, rsSaveReportDetails, "Select * from [ManagerPowerSearchtblSearchReports] where 1=2")
                End If


                If bIsRecordsetOpen Then

                    Err.Clear()

                    If Err.Number = 0 Then

                        ' Exactly one row is appended here, unlike the other routines, which loop
                        ' over a list.
                        rsSaveReportDetails.AddNew()
                        rsSaveReportDetails("TaskName") = strTaskName
                        rsSaveReportDetails("Description") = strDescription
                        rsSaveReportDetails("TYPE") = strType
                        ' The inheritance mode is stored as the integer it was given; the user
                        ' profile and IsBasic strings are copied unchanged.
                        rsSaveReportDetails("Inheritance Mode") = nInheritance
                        rsSaveReportDetails("UserProfile") = strIsUserProfile
                        ' The three Boolean flags are stored as "Y" or "N"; for example IsUser
                        ' True and IsLocalGroup False give User = Y and LocalGroup = N.
                        rsSaveReportDetails("User") = IIf(IsUser = True, "Y", "N")
                        rsSaveReportDetails("LocalGroup") = IIf(IsLocalGroup = True, "Y", "N")
                        rsSaveReportDetails("GlobalGroup") = IIf(IsGlobalGroup = True, "Y", "N")
                        ' strSearchFor is stored in the ReportType column rather than a column of
                        ' the same name.
                        rsSaveReportDetails("ReportType") = strSearchFor
                        rsSaveReportDetails("IsBasic") = strIsBasic

                        ' One Update writes all ten fields of the summary row together.
                        rsSaveReportDetails.Update()

                    End If

                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                        ReportHelpers.CloseRecordset(rsSaveReportDetails, True)
                    Else

                        ReportHelpers.CloseRecordsetEx(rsSaveReportDetails)
                    End If

                End If

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                    ReportHelpers.CloseConnection(cnSaveReportDetails)
                Else

                    ReportHelpers.CloseDBConnectionEx(cnSaveReportDetails)
                End If
            End If
        Catch ex As Exception
            ' Logged with this routine's name; the caller is not told whether the summary row was
            ' written.
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "SaveReportDetails")
        End Try
    End Sub
End Class
End Namespace
