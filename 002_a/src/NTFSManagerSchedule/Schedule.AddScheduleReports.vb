' Records the outcome of NTFS permission grant and revoke tasks as single rows in a "ViewReport"
' table, looks up the report category of a scheduled manager task, and checks whether a folder's
' access control list can be read. Both Add methods follow the same path: they flatten their input
' lists into comma-separated text and build a status message. They then open an Access (Jet/ADODB)
' or SQL Server connection, chosen by ADConnectionManager.BackEndDatabase, open an empty recordset
' on the table, add one row, and close the recordset and then the connection. The category lookup
' copies this module's backend settings into the shared ADConnectionManager, so those settings
' stay in effect for the Add methods that follow. Every method catches its own exceptions and logs
' them or writes them out, so callers get no exception back.
Imports System.ComponentModel
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Threading
Imports System.Globalization
Imports System.Xml.XPath

Imports Pelvera.Common.NTFSReport
Imports NTFSSecurityManagementSuiteCommon
Imports NTFSSecurityManagementSuiteCommon.ADManager
Imports NTFSSecurityManagementSuiteCommon.ADConnectionManager
Imports NTFSSecurityManagementSuiteCommon.ReportConsolidationControl
Imports NTFSSecurityManagementSuiteCommon.ExcludeControl

Imports NTFSManagerAnalyser

Imports Microsoft.Win32
Imports System.Threading.Thread
Imports System.Net.Mail

Namespace NTFSManagerSchedule
Partial Friend Class frmManagerExport
    Inherits System.Windows.Forms.Form


    'Create objects for datahandler classes
    Dim objDM As New NTFSManagerAnalyser.DataHandler

    ''' <summary>
    ''' Supplies the database names that both Add methods open, through DbName("ViewReport") for
    ''' Access and SingleSQLDbName("ViewReport") for SQL Server.
    ''' </summary>
    Dim objDH As New NTFSAuditorManager.DataHandler


    Dim ProgressStatus As FennodexProgressControl = Nothing

    Dim retDict As New Dictionary(Of String, String)

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Reads the scheduled report rows for strTaskName, ordered by report name. It asks
    ''' PermissionAnalyser for the category of the first row's report and hands the category back
    ''' through objReportCategory. strSelection, objUserList and objShareList are not read or set
    ''' here.
    ''' </summary>
    Private Sub GetManagerScheduledReportUserAndShareListSelectionProperties(ByRef strTaskName As String, ByRef strSelection As String, Optional ByRef objReportCategory As Object = Nothing, Optional ByRef objUserList As Object = Nothing, Optional ByRef objShareList As Object = Nothing)
        Dim blnUserSelection As Boolean
        Dim dbConnection As Object = Nothing
        Dim objAnalyser As PermissionAnalyser
        Dim rsData As Object = Nothing
        blnUserSelection = False
        Dim blnShareSelection As Boolean = False
        Try
            Dim reportCategoryID As ReportCategory
            Dim ex As Exception
            Dim strLogFile As String
            Try
                ' An Access backend opens the Jet database file found through CurrentPath. Any
                ' other backend opens the SQL database named by GetSQLDBName.
                If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    dbConnection = CreateObject("ADODB.Connection") 'ADODB.Connection 
                    dbConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & CurrentPath("NTFSManagerInfo.src", True))
                Else
                    OpenDBConnectionEx(dbConnection, GetSQLDBName)
                End If

                ' A nonzero ADODB State means the object is open, so the query is skipped when the
                ' connection failed to open.
                If dbConnection.State Then
                    If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        rsData = CreateObject("ADODB.Recordset") 'ADODB.Recordset 
                        ' Cursor type 0 and lock type 1 are ADODB's forward-only cursor and
                        ' read-only lock. The task name is quoted by Quotes and joined into the
                        ' SQL text.
                        rsData.Open("Select [TaskName], [Report Name], [Export], [Export Path], [Export Format] from [tblManagerScheduledReports] where taskname=" & Quotes(strTaskName) & " order by [Report Name]", dbConnection, 0, 1)
                    Else
                        ' On SQL Server the table name carries the prefix from GetSQLTablesName
                        ' followed by "Info".
                        OpenRecordsetEx(dbConnection, rsData, "Select [TaskName], [Report Name], [Export], [Export Path], [Export Format] from [" & ADConnectionManager.GetSQLTablesName() & "InfotblManagerScheduledReports] where taskname=" & Quotes(strTaskName) & " order by [Report Name]")
                    End If

                    If rsData.State Then
                        If Not rsData.EOF Then
                            objAnalyser = New PermissionAnalyser
                            ' These assignments change shared state before the analyser runs, and
                            ' they are not restored afterward.
                            ADConnectionManager.BackEndDatabase = BackEndDatabase
                            ADConnectionManager.SQLServerName = SQLServerName
                            ADConnectionManager.SQLServerUserName = SQLServerUserName
                            ADConnectionManager.SQLServerUserPassword = SQLServerUserPassword
                            ADConnectionManager.CurrentAuthMode = CurrentAuthMode
                            reportCategoryID = ReportCategory.PERMISSIONS_UNKNOWN
                            ' Only the first row is read, which is the report name that sorts
                            ' first alphabetically. The PERMISSIONS_UNKNOWN default is always
                            ' replaced by the analyser's return value.
                            reportCategoryID = objAnalyser.GetReportCategoryIDForReport(rsData("Report Name").Value)

                            ' The optional ByRef parameter defaults to Nothing, so a caller must
                            ' pass a non-Nothing placeholder to get the category back. If the
                            ' argument is omitted, the lookup result is discarded.
                            If Not IsNothing(objReportCategory) Then
                                objReportCategory = reportCategoryID
                            End If
                            objAnalyser = Nothing
                        End If
                        rsData.Close()
                    End If
                    dbConnection.Close()
                End If
            Catch ex
                ' Failures go to the suite's error log file in the report export folder and are
                ' not rethrown.
                strLogFile = "PelveraNTFSSecurityManagementSuiteErrorLog.Log"
                Call WriteToLogFile(ReportExportFolderPath(strLogFile), Err.Number, Err.Description, "Mglob", "GetManagerScheduledReportUserAndShareListSelectionProperties", "")
            End Try
        Finally
            ' The Finally block closes the objects again in case an exception skipped the normal
            ' close. State is checked because the recordset may already be closed.
            If Not IsNothing(rsData) Then
                If rsData.State Then
                    rsData.Close()
                End If

                rsData = Nothing
            End If
            If dbConnection.State Then
                dbConnection.Close()
            End If
            dbConnection = Nothing
            objAnalyser = Nothing
        End Try
    End Sub


    ''' <summary>
    ''' Returns True when the directory's access control can be read. Any exception, such as a
    ''' missing path or denied access, writes a line with the error description to swWriter and
    ''' returns False.
    ''' </summary>
    Public Function ValidateFolderPathPermissions(ByVal SharepathToValidate As String, ByRef swWriter As System.IO.StreamWriter) As Boolean
        Dim dirSecurity As System.Security.AccessControl.DirectorySecurity
        ValidateFolderPathPermissions = False
        Try
            dirSecurity = System.IO.Directory.GetAccessControl(SharepathToValidate)
            ValidateFolderPathPermissions = True
            dirSecurity = Nothing
        Catch e As Exception
            swWriter.WriteLine("Accessing path " & SharepathToValidate & " resulted in error :" & Err.Description)
            ValidateFolderPathPermissions = False
        End Try
        Return ValidateFolderPathPermissions
    End Function


    Public Sub AddGrantScheduleReport(ByVal Managertask As String, ByVal pathlst As List(Of String), ByVal selectedAccountlist As List(Of String), ByVal permissions As List(Of String), ByVal ACEtype As String, ByVal Applyontotype As String, ByVal SelectedOptions As List(Of String), ByVal IsErrorFreeStatus As Boolean, ByVal ErrorDescription As List(Of String))
        Dim dbConnection As Object = Nothing
        Dim rsData As Object = Nothing
        Dim sAccounts As String = Nothing
        Dim ExportStatus As Boolean = False
        Dim sPath As String = Nothing
        Dim sPermissions As String = Nothing
        Dim sActionperformed As String = Nothing
        Dim dateandtimenow As String = Nothing
        Dim strACEOption As String = Nothing
        Dim strStatus As String = Nothing
        Dim tempoption As Char
        Try
            Dim dt As DateTime = DateTime.Now
            ' "G" with the invariant culture gives month/day/year followed by a long time. The
            ' result has no braces, so String.Format returns it unchanged.
            dateandtimenow = String.Format(dt.ToString("G", CultureInfo.InvariantCulture))
            ' sPermissions starts as Nothing, and Nothing compares equal to "" in VB, so no
            ' separator goes before the first item. For example, ["Read","Write"] becomes "Read,
            ' Write".
            For Each p In permissions
                If Not (sPermissions = "") Then
                    sPermissions = sPermissions & ", "
                End If
                sPermissions = sPermissions & p
            Next
            For Each eachOption In SelectedOptions
                ' Each option gets a trailing period if it lacks one, and options are joined with
                ' a space. For example, ["Apply to subfolders","Replace."] becomes "Apply to
                ' subfolders. Replace.". An empty option string makes Substring throw, so the
                ' Catch logs it and no row is written.
                tempoption = eachOption.Substring(eachOption.Length - 1, 1)
                If Not (tempoption = ".") Then
                    eachOption = eachOption & "."
                End If
                If Not (sActionperformed = "") Then
                    sActionperformed = sActionperformed & " "
                End If
                sActionperformed = sActionperformed & eachOption
            Next

            For Each p In pathlst
                If Not (sPath = "") Then
                    sPath = sPath & ", "
                End If
                sPath = sPath & p
            Next
            For Each a In selectedAccountlist
                If Not (sAccounts = "") Then
                    sAccounts = sAccounts & ", "
                End If
                sAccounts = sAccounts & a
            Next
            ' On success, any ErrorDescription entries are appended after the success text with no
            ' separator. On failure, the text is a header line, "Errors: ", and then the entries
            ' run together.
            If IsErrorFreeStatus Then
                strStatus = "Task Completed Successfully. "
                If ErrorDescription.Count Then
                    For Each s In ErrorDescription
                        strStatus = strStatus & s
                    Next
                End If
            Else
                strStatus = "Task completed with the following errors." & vbCrLf
                strStatus = strStatus & "Errors: "
                For Each s In ErrorDescription
                    strStatus = strStatus & s
                Next
            End If

            ' Branches on the shared ADConnectionManager setting, which
            ' GetManagerScheduledReportUserAndShareListSelectionProperties may have set.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                'Create the connection file...
                dbConnection = CreateObject("ADODB.Connection") 'ADODB.Connection 
                ExportStatus = OpenConnection(dbConnection, objDH.DbName("ViewReport"))
            Else
                ExportStatus = OpenDBConnectionEx(dbConnection, objDH.SingleSQLDbName("ViewReport"))
            End If

            If ExportStatus Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    rsData = CreateObject("ADODB.Recordset") 'ADODB.Recordset 
                    ' The "where 1=2" filter returns no rows, which gives an empty, updatable
                    ' recordset with the table's columns for AddNew. The Access path asks for an
                    ' optimistic lock and a server-side cursor.
                    ExportStatus = OpenRecordSet(rsData, "Select * from [tblViewReport] where 1=2", dbConnection, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockOptimistic, CursorLocationEnum.adUseServer)
                Else
                    ' On SQL Server the same table is named ViewReporttblViewReport.
                    ExportStatus = OpenRecordsetEx(dbConnection, rsData, "Select * from [ViewReporttblViewReport] where 1=2")
                End If
                If ExportStatus Then

                    Err.Clear()
                    If Err.Number = 0 Then
                        ' Each call writes exactly one row, and Update commits it.
                        rsData.AddNew()
                        rsData("TaskName") = Managertask
                        rsData("Share Path") = sPath
                        rsData("Account Name") = sAccounts
                        rsData("Permissions") = sPermissions
                        rsData("AccessType") = ACEtype
                        rsData("ApplyOnTo") = Applyontotype
                        rsData("Action Performed") = sActionperformed
                        rsData("Date") = dateandtimenow
                        rsData("Task Status") = strStatus
                        rsData.Update()
                    End If
                    ' The close calls must match the backend that opened the objects. The
                    ' recordset is closed before its connection.
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        Call CloseRecordset(rsData, True)
                    Else
                        Call CloseRecordsetEx(rsData)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    Call CloseConnection(dbConnection)
                Else
                    Call CloseDBConnectionEx(dbConnection)
                End If
            End If
        Catch exp As Exception
            ' Any failure, including a failed insert, is only logged, so the caller cannot tell
            ' whether the row was written.
            Call WriteToLog(Err.Number, Err.Description, "Schedule", "AddGrantScheduleReport")
        End Try
    End Sub

    ''' <summary>
    ''' Works like AddGrantScheduleReport, with four differences. The Permissions column records old
    ''' and new permissions, and the account list can come from lstOfEntries. Orphaned SIDs are
    ''' added to the accounts, and the access type is derived from a list.
    ''' </summary>
    Public Sub AddRevokeScheduleReport(ByVal Managertask As String, ByVal pathlst As List(Of String), ByVal selectedAccountlist As List(Of String), ByVal permissions As List(Of String), ByVal ACEtype As List(Of String), ByVal Applyontotype As String, ByVal selectedoptions As List(Of String), ByVal IsErrorFreeStatus As Boolean, ByVal ErrorDescription As List(Of String), ByVal OrphanedSIDs As List(Of String), ByVal strACEOption As String, lstOfEntries As Dictionary(Of List(Of String), List(Of String)))
        Dim dbConnection As Object = Nothing
        Dim rsData As Object = Nothing
        Dim sAccounts As String = Nothing
        Dim ExportStatus As Boolean = False
        Dim oldPermission As String = Nothing
        Dim sPermissions As String = Nothing
        Dim dateandtimenow As String = Nothing
        Dim strStatus As String = Nothing
        Dim sAceType As String = Nothing
        Dim tempAction As String = Nothing
        Dim tempoption As Char
        Dim tempAcc As String = Nothing
        Dim tempPath As String = Nothing
        Dim tmpACCexist As New List(Of String)
        Dim tmpPermExist As New List(Of String)
        Try
            Dim dt As DateTime = DateTime.Now
            dateandtimenow = String.Format(dt.ToString("G", CultureInfo.InvariantCulture))
            For Each p In permissions
                If Not (sPermissions = "") Then
                    sPermissions = sPermissions & ", "
                End If
                sPermissions = sPermissions & p
            Next
            ' Only the values of lstOfEntries are read. Index 1 holds a permission, and
            ' tmpPermExist removes repeats. For example, values ["A","Read"], ["B","Read"] and
            ' ["C","Modify"] give "Read, Modify". A value list with fewer than two items throws,
            ' so the Catch logs it and no row is written.
            For Each data As KeyValuePair(Of List(Of String), List(Of String)) In lstOfEntries
                If Not tmpPermExist.Contains(data.Value(1).ToString) Then
                    If Not (oldPermission = "") Then
                        oldPermission = oldPermission & ", "
                    End If
                    oldPermission = oldPermission & data.Value(1).ToString
                    tmpPermExist.Add(data.Value(1).ToString)
                End If
            Next
            ' For example, the permissions ["Full Control"] with the entries above give "Old
            ' Permission(s): Read, Modify --> New Permission(s): Full Control". If lstOfEntries is
            ' empty, the old part is blank.
            oldPermission = "Old Permission(s): " & oldPermission & " --> New Permission(s): " & sPermissions

            ' A non-empty strACEOption (the replace entry type) overrides the list. Otherwise "Both" wins
            ' over "Allow", which wins over "Deny". With none of them, sAceType stays Nothing.
            If String.IsNullOrEmpty(strACEOption) Then
                If ACEtype.Contains("Both") Then

                    sAceType = "Allow & Deny"
                ElseIf ACEtype.Contains("Allow") Then
                    sAceType = "Allow"
                ElseIf ACEtype.Contains("Deny") Then
                    sAceType = "Deny"
                End If
            Else
                sAceType = strACEOption
            End If

            For Each eachOption In selectedoptions
                tempoption = eachOption.Substring(eachOption.Length - 1, 1)
                If Not (tempoption = ".") Then
                    eachOption = eachOption & "."
                End If
                If Not (tempAction = "") Then
                    tempAction = tempAction & " "
                End If
                tempAction = tempAction & eachOption

            Next
            For Each p In pathlst
                If Not (tempPath = "") Then
                    tempPath = tempPath & ", "
                End If
                tempPath = tempPath & p
            Next
            ' With no accounts selected, the accounts come from index 0 of each entry value with
            ' duplicates dropped. For example, ["A","Read"], ["A","Modify"] and ["B","Read"] give
            ' "A, B".
            If selectedAccountlist.Count() = 0 Then
                For Each data As KeyValuePair(Of List(Of String), List(Of String)) In lstOfEntries
                    If Not tmpACCexist.Contains(data.Value(0).ToString) Then
                        If Not (tempAcc = "") Then
                            tempAcc = tempAcc & ", "
                        End If
                        tempAcc = tempAcc & data.Value(0).ToString
                        tmpACCexist.Add(data.Value(0).ToString)
                    End If
                Next
            Else
                For Each a In selectedAccountlist
                    If Not (tempAcc = "") Then
                        tempAcc = tempAcc & ", "
                    End If
                    tempAcc = tempAcc & a
                Next
            End If
            ' Orphaned SIDs are appended after the accounts with the same separator. They are not
            ' checked against accounts already listed.
            If OrphanedSIDs.Count Then
                For Each v In OrphanedSIDs
                    If Not (tempAcc = "") Then
                        tempAcc = tempAcc & ", "
                    End If
                    tempAcc = tempAcc & v
                Next
            End If
            ' Unlike the grant method, a successful run records no ErrorDescription text.
            If IsErrorFreeStatus Then
                strStatus = "Task Completed Successfully"
            Else
                strStatus = "Task completed with the following errors." & vbCrLf
                strStatus = strStatus & "Errors: "
                For Each s In ErrorDescription
                    strStatus = strStatus & s
                Next
            End If
            ' Opens the same ViewReport database as the grant method, chosen by the same backend
            ' setting.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                'Create the connection file...
                dbConnection = CreateObject("ADODB.Connection") 'ADODB.Connection 

                ExportStatus = OpenConnection(dbConnection, objDH.DbName("ViewReport"))
            Else
                ExportStatus = OpenDBConnectionEx(dbConnection, objDH.SingleSQLDbName("ViewReport"))
            End If


            If ExportStatus Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    rsData = CreateObject("ADODB.Recordset") 'ADODB.Recordset 
                    ' Uses the same empty "where 1=2" recordset so a new row can be added.
                    ExportStatus = OpenRecordSet(rsData, "Select * from [tblViewReport] where 1=2", dbConnection, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockOptimistic, CursorLocationEnum.adUseServer)
                Else
                    ExportStatus = OpenRecordsetEx(dbConnection, rsData, "Select * from [ViewReporttblViewReport] where 1=2")
                End If
                If ExportStatus Then

                    Err.Clear()
                    If Err.Number = 0 Then
                        ' The Permissions column gets the old-to-new text. AccessType gets
                        ' sAceType, which is still Nothing when ACEtype has none of the three
                        ' values and strACEOption is empty.
                        rsData.AddNew()
                        rsData("TaskName") = Managertask
                        rsData("Share Path") = tempPath
                        rsData("Account Name") = tempAcc
                        rsData("Permissions") = oldPermission
                        rsData("AccessType") = sAceType
                        rsData("ApplyOnTo") = Applyontotype
                        rsData("Action Performed") = tempAction
                        rsData("Date") = dateandtimenow
                        rsData("Task Status") = strStatus
                        rsData.Update()
                    End If
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        Call CloseRecordset(rsData, True)
                    Else
                        Call CloseRecordsetEx(rsData)
                    End If
                End If

                ' The connection is closed after the recordset, on whichever backend opened it.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    Call CloseConnection(dbConnection)
                Else
                    Call CloseDBConnectionEx(dbConnection)
                End If
            End If
        Catch exp As Exception
            ' Failures are only logged, as in the grant method.
            Call WriteToLog(Err.Number, Err.Description, "Schedule", "AddRevokeScheduleReport")
        End Try
    End Sub


End Class
End Namespace
