' Reads and writes saved search selections and scan-profile computer lists in the back-end
' database. It supports two back ends: Access, through ADODB objects made with CreateObject and
' opened by OpenConnection/OpenRecordSet, and SQL, through OpenDBConnectionEx/OpenRecordsetEx with
' table names built from GetSQLTablesName plus a resource part. Each loader opens a connection and
' a recordset, walks the recordset forward to Eof, then closes both with the helper pair for the
' same back end. Loaders add to lists owned by the caller, skip values already present, and log
' any error through WriteToLog. One routine replaces a profile's stored computer list, and another
' joins a grid's column headers into a list.
Imports System.Data.OleDb
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports Pelvera.Common.ReportManager
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic

Imports Pelvera.Common.Logger
Imports Pelvera.Common
Imports Microsoft.Win32
Imports System.ServiceProcess
Imports System.Threading
Imports Pelvera.Common.XmlProcessing
Imports Pelvera.NTFSSecurityManagement.UI.Forms.Forms
Imports Pelvera.Windows.ActiveDirectory
Imports System.DirectoryServices
Imports System.Collections.Generic
Imports Pelvera.NTFSAuditor.Analyser
Imports NTFSSecurityManagementSuiteCommon
Imports Pelvera.NTFSSuite.DomainScanner
Imports Pelvera.NTFSManager.AccessTemplate
Imports Pelvera.NTFSManager.Analyser

Imports Microsoft.VisualBasic.FileIO

Imports Pelvera.NTFSAuditor.Collector

Namespace NtfsSecurityReports
Partial Module ReportHelpers

#Region "Declarations"

#Region "Constants"

#End Region

    ''' <summary>
    ''' Replaces the stored host list of one scan profile. The profile's old rows are deleted first,
    ''' then one row is inserted per host. The result is True only when the insert loop finishes. A
    ''' missing profile type, a failed computer lookup or an open failure all return False, and the
    ''' deleted rows stay deleted.
    ''' </summary>
    Function SaveComputerListForScanProfileSQL(ByVal strDatabaseName As String, ByVal strProfileName As String, ByVal strDomainName As String, ByVal StrResName As String) As Boolean
        ' Any runtime error jumps to L1, which logs it and resumes at L0. Cleanup and the return
        ' assignment therefore run on both the success path and the error path.
        On Error GoTo L1
        Dim intCount As Integer
        Dim ComputerListArray As Object
        Dim ScanProfileType As NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileTypeEnum
        Dim DBCn As Object = Nothing
        Dim DBRs As Object = Nothing
        Dim blnReturnVal As Boolean
        SaveComputerListForScanProfileSQL = False
        ' Nothing is deleted or written unless ISEmpty reports the trimmed profile name as
        ' non-empty, so a blank or all-space name returns False at once.
        If ISEmpty(Trim$(strProfileName)) = False Then
            ' The bracketed table name is the SQL prefix, then StrResName, then
            ' tblProfileComputerList. For example, prefix "X_" and StrResName "R" give
            ' [X_RtblProfileComputerList]. Only rows whose Profile Name matches are removed.
            Call ZapSQLTable("[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & StrResName & "tblProfileComputerList]", strDatabaseName, "[Profile Name] = " & Quotes(strProfileName))
            ' ScanProfileType is filled ByRef here and written unchanged into every row inserted
            ' below.
            If GetScanProfileType(strProfileName, ScanProfileType) Then
                ' ComputerListArray is filled ByRef with the host names. The current path and the
                ' error log path are passed along for the helper's own use.
                If ComputerBrowser.AppHelpers.GetComputerListForScanProfile(strProfileName, strDomainName, ComputerListArray, Nothing, CurrentPath(), CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log")) = True Then
                    If IsNothing(ComputerListArray) = False Then
                        If OpenDBConnectionEx(DBCn, strDatabaseName) = True Then
                            ' WHERE 1=2 matches no rows. It opens an empty recordset that still
                            ' carries the table's columns, so AddNew/Update can insert without
                            ' reading existing data.
                            If NTFSSecurityManagementSuiteCommon.mGlob.OpenRecordsetEx(DBCn, DBRs, "SELECT * FROM [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & StrResName & "tblProfileComputerList] WHERE 1=2") = True Then
                                ' UBound gives the last index, so a three-host array runs the loop
                                ' for indexes 0 to 2 and inserts three rows.
                                For intCount = 0 To UBound(ComputerListArray)
                                    DBRs.AddNew()
                                    DBRs("Profile Name") = strProfileName
                                    DBRs("Profile Type") = ScanProfileType
                                    DBRs("Domain Name") = strDomainName
                                    DBRs("Host Name") = ComputerListArray(intCount)
                                    ' Each Update saves one row before the next AddNew starts.
                                    DBRs.Update()
                                Next
                                blnReturnVal = True
                                Call CloseRecordsetEx(DBRs)
                            End If
                            Call CloseDBConnectionEx(DBCn)
                        End If
                    End If
                End If
            End If
        End If
L0:
        ' On the error path the recordset and connection may still be open. Here they are closed
        ' if the variables are not Nothing, so cleanup happens whichever way control reached L0.
        If IsNothing(DBRs) = False Then Call CloseRecordsetEx(DBRs)
        If IsNothing(DBCn) = False Then Call CloseDBConnectionEx(DBCn)
        SaveComputerListForScanProfileSQL = blnReturnVal
        Exit Function
L1:
        Call NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "SaveComputerListForScanProfileSQL")
        Resume L0
    End Function

    ''' <summary>
    ''' Joins the header texts of every grid column in column order. With blnIncludeSetBrace False
    ''' each header is bracketed, so Name and Path give "[Name],[Path]". With True the same headers
    ''' give "Name,Path". A grid with no columns returns Nothing.
    ''' </summary>
    Function PrepareCommaSeparatedColumnsListFromGrid(ByRef GrdData As DataGridView, Optional ByVal blnIncludeSetBrace As Boolean = False) As String
        Dim i As Short
        Dim strOut As String = Nothing
        If GrdData.ColumnCount > 0 Then
            If blnIncludeSetBrace = False Then
                ' strOut starts as Nothing, and VB string concatenation treats Nothing as an empty
                ' string, so the first header needs no special case.
                strOut = strOut & "[" & GrdData.Columns(0).HeaderText & "]"
                For i = 1 To GrdData.ColumnCount - 1
                    strOut = strOut & ",[" & GrdData.Columns(i).HeaderText & "]"
                Next
            Else
                strOut = strOut & GrdData.Columns(0).HeaderText
                For i = 1 To GrdData.ColumnCount - 1
                    strOut = strOut & "," & GrdData.Columns(i).HeaderText
                Next
            End If
        End If
        PrepareCommaSeparatedColumnsListFromGrid = strOut
    End Function

#Region "Load Power Search Saved Tasks"

    ''' <summary>
    ''' Returns the saved searches stored for POWER_SEARCH. The list object is created before any
    ''' database work, so a failed open or a caught error still returns a list, empty or partly
    ''' filled.
    ''' </summary>
    Public Function LoadSavedSearchReports() As List(Of PowerSearchInfo)
        Dim blnReturnVal As Boolean
        Dim DBCn As Object = Nothing, DBRs As Object = Nothing
        Dim SavedSearchList As List(Of PowerSearchInfo)
        blnReturnVal = False
        Dim blnRecordsetOpened As Boolean = False

        SavedSearchList = New List(Of PowerSearchInfo)()
        Dim objPowerSearch As PowerSearchInfo
        Try
            ' The back end is checked again before every open and close. This keeps the Access
            ' helpers paired with Access objects and the SQL helpers paired with SQL objects.
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                DBCn = CreateObject("ADODB.Connection")
                blnReturnVal = OpenConnection(DBCn, GObj_DataHandler.DbName(POWER_SEARCH))
            Else
                blnReturnVal = OpenDBConnectionEx(DBCn, GObj_DataHandler.SingleSQLDbName(POWER_SEARCH))
            End If
            If blnReturnVal = True Then
                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    DBRs = CreateObject("ADODB.Recordset")
                    blnRecordsetOpened = OpenRecordSet(DBRs, "Select * from [" & "tblSearchReports" & "]", DBCn, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    blnRecordsetOpened = NTFSSecurityManagementSuiteCommon.mGlob.OpenRecordsetEx(DBCn, DBRs, "Select * from [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & GObj_DataHandler.GetTableResName(POWER_SEARCH) & "tblSearchReports" & "]")
                End If
                If blnRecordsetOpened = True Then
                    Err.Clear()
                    Do While Not DBRs.Eof
                        ' Rows with a null TaskName are skipped outright and produce no entry.
                        If IsDBNull(DBRs("TaskName").value) = False Then
                            objPowerSearch = New PowerSearchInfo()
                            ' A row whose TaskName equals UNSAVED_SEARCH, compared without regard
                            ' to case, is left out. The object made for it is discarded, so the
                            ' list holds only named searches.
                            If String.Equals(CStr(DBRs("TaskName").value), UNSAVED_SEARCH, StringComparison.InvariantCultureIgnoreCase) = False Then
                                With objPowerSearch
                                    .SearchName = DBRs("TaskName").value.ToString
                                    .SearchDescription = DBRs("Description").value.ToString
                                    .SearchType = DBRs("ReportType").value.ToString
                                End With
                                SavedSearchList.Add(objPowerSearch)
                            End If
                        End If
                        ' MoveNext sits outside both conditions, so skipped rows still advance the
                        ' cursor and the loop reaches Eof.
                        DBRs.MoveNext()
                    Loop
                    If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        Call CloseRecordset(DBRs, True)
                    Else
                        Call CloseRecordsetEx(DBRs)
                    End If
                End If
                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    Call CloseConnection(DBCn)
                Else
                    Call CloseDBConnectionEx(DBCn)
                End If
            End If
        Catch ex As Exception
            ' Inside a Catch, VB fills Err from the caught exception, so Err.Number and
            ' Err.Description describe that exception when they are logged.
            Call NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "LoadSavedSearchReports")
        End Try
        LoadSavedSearchReports = SavedSearchList
    End Function

#End Region

#Region "User Selection Functions"

    'Load Selected User Accounts From Database
    Public Sub GetSelectedAceList(ByVal strTableName As String, ByVal strTaskName As String, ByRef lstItems As List(Of String))
        ' Adds to lstItems the distinct Name values of the rows in strTableName whose TaskName
        ' matches strTaskName. The caller must pass a list that already exists. Entries already in
        ' it are kept and are never added twice.
        Dim blnReturnVal As Boolean
        Dim DBCn As Object = Nothing, DBRs As Object = Nothing
        blnReturnVal = False
        Dim blnRecordsetOpened As Boolean = False
        Dim strAccountName As String
        Try
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                DBCn = CreateObject("ADODB.Connection")
                blnReturnVal = OpenConnection(DBCn, GObj_DataHandler.DbName(POWER_SEARCH))
            Else
                blnReturnVal = OpenDBConnectionEx(DBCn, GObj_DataHandler.SingleSQLDbName(POWER_SEARCH))
            End If
            If blnReturnVal = True Then
                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    DBRs = CreateObject("ADODB.Recordset")
                    ' The task name goes through Quotes before it is put into the WHERE clause.
                    ' The Access table name is used as given, while the SQL branch prefixes it the
                    ' same way LoadSavedSearchReports does.
                    blnRecordsetOpened = OpenRecordSet(DBRs, "Select * from [" & strTableName & "] where [TaskName]=" & Quotes(strTaskName), DBCn, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    blnRecordsetOpened = NTFSSecurityManagementSuiteCommon.mGlob.OpenRecordsetEx(DBCn, DBRs, "Select * from [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & GObj_DataHandler.GetTableResName(POWER_SEARCH) & strTableName & "] where [TaskName]=" & Quotes(strTaskName))
                End If
                If blnRecordsetOpened = True Then
                    ' Rows are read only while the legacy Err object shows no pending error.
                    If Err.Number = 0 Then
                        Do While Not DBRs.Eof
                            ' The field value is converted with ToString first, and
                            ' DBNull.ToString gives an empty string. A null Name therefore arrives
                            ' here as "" and is not filtered out by the IsDBNull test on the next
                            ' line.
                            strAccountName = DBRs("Name").value.ToString
                            If IsDBNull(strAccountName) = False Then
                                ' List.Contains compares strings ordinally and is case-sensitive,
                                ' so "Admin" and "admin" are both kept.
                                If lstItems.Contains(strAccountName) = False Then
                                    lstItems.Add(strAccountName)
                                End If
                            End If
                            DBRs.Movenext()
                        Loop
                    End If

                    If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        Call CloseRecordset(DBRs, True)
                    Else
                        Call CloseRecordsetEx(DBRs)
                    End If
                End If
                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    Call CloseConnection(DBCn)
                Else
                    Call CloseDBConnectionEx(DBCn)
                End If
            End If
        Catch ex As Exception
            Call NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetSelectedAceList")
        End Try
    End Sub

#End Region

#Region "User selection functions with relationship operator"

    ''' <summary>
    ''' Reads the start and end search strings saved for one task from the PERMISSION_MANAGER
    ''' database. Each column goes into its own list and is de-duplicated independently, so list
    ''' positions do not pair up row by row. For example, rows (A,X) and (A,Y) give start list [A]
    ''' and end list [X,Y].
    ''' </summary>
    Public Sub GetSelectedFolderSearch(ByVal strTaskName As String, ByRef SearchStartStringList As List(Of String), ByRef SearchEndStringList As List(Of String))
        Dim blnReturnVal As Boolean
        Dim DBCn As Object = Nothing, DBRs As Object = Nothing
        blnReturnVal = False
        Dim blnRecordsetOpened As Boolean = False
        Dim strSearchStartString As String, strSearchEndtring As String
        Try
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then ' backend - MS Access
                DBCn = CreateObject("ADODB.Connection")
                blnReturnVal = OpenConnection(DBCn, GObj_DataHandler.DbName(PERMISSION_MANAGER))
            Else
                blnReturnVal = OpenDBConnectionEx(DBCn, GObj_DataHandler.SingleSQLDbName(PERMISSION_MANAGER))
            End If
            If blnReturnVal = True Then
                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    DBRs = CreateObject("ADODB.Recordset")
                    blnRecordsetOpened = OpenRecordSet(DBRs, "Select * from [" & "tblRevokeFoldersearch" & "] where [TaskName]=" & Quotes(strTaskName), DBCn, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    ' The SQL table name here is a fixed literal with no GetSQLTablesName prefix,
                    ' unlike the POWER_SEARCH loaders.
                    blnRecordsetOpened = NTFSSecurityManagementSuiteCommon.mGlob.OpenRecordsetEx(DBCn, DBRs, "Select * from [" & "PermissionManagertblRevokeFolderSearch" & "] where [TaskName]=" & Quotes(strTaskName))
                End If
                If blnRecordsetOpened = True Then
                    If Err.Number = 0 Then
                        Do While Not DBRs.Eof

                            ' Because the value has already been turned into a string, a null
                            ' SearchStartString reaches the list as an empty string, at most once
                            ' per list.
                            If IsDBNull(DBRs("SearchStartString").value.ToString) = False Then
                                strSearchStartString = DBRs("SearchStartString").value.ToString
                                If SearchStartStringList.Contains(DBRs("SearchStartString").value.ToString) = False Then
                                    SearchStartStringList.Add(DBRs("SearchStartString").value.ToString)
                                End If
                            End If

                            ' The end string is handled apart from the start string, so a row can
                            ' add to one list and not the other when only one of its values is
                            ' new.
                            If IsDBNull(DBRs("SearchEndString").value.ToString) = False Then
                                strSearchEndtring = DBRs("SearchEndString").value.ToString
                                If SearchEndStringList.Contains(DBRs("SearchEndString").value.ToString) = False Then
                                    SearchEndStringList.Add(DBRs("SearchEndString").value.ToString)
                                End If
                            End If

                            DBRs.Movenext()
                        Loop
                    End If
                    If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        Call CloseRecordset(DBRs, True)
                    Else
                        Call CloseRecordsetEx(DBRs)
                    End If

                End If
                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    Call CloseConnection(DBCn)
                Else
                    Call CloseDBConnectionEx(DBCn)
                End If
            End If
        Catch ex As Exception
            Call NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetSelectedFolderSearch")
        End Try
    End Sub

    ''' <summary>
    ''' Works like GetSelectedFolderSearch but reads the POWER_SEARCH database. It also drops empty
    ''' and whitespace-only values, so a null or blank column adds nothing to either list.
    ''' </summary>
    Public Sub GetSelectedFolderSearchOptions(ByVal strTaskName As String, ByRef SearchStartStringList As List(Of String), ByRef SearchEndStringList As List(Of String))
        Dim blnReturnVal As Boolean
        Dim DBCn As Object = Nothing, DBRs As Object = Nothing
        blnReturnVal = False
        Dim blnRecordsetOpened As Boolean = False
        Dim strSearchStartString As String, strSearchEndtring As String
        Try
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then ' backend - MS Access
                DBCn = CreateObject("ADODB.Connection")
                blnReturnVal = OpenConnection(DBCn, GObj_DataHandler.DbName(POWER_SEARCH))
            Else
                blnReturnVal = OpenDBConnectionEx(DBCn, GObj_DataHandler.SingleSQLDbName(POWER_SEARCH))
            End If
            If blnReturnVal = True Then
                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    DBRs = CreateObject("ADODB.Recordset")
                    blnRecordsetOpened = OpenRecordSet(DBRs, "Select * from [" & "tblPowerSearchFolderSearchoption" & "] where [TaskName]=" & Quotes(strTaskName), DBCn, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    ' The SQL name joins the tables prefix with a fixed "PowerSearch" part, not
                    ' with the resource name that GetTableResName would return.
                    blnRecordsetOpened = NTFSSecurityManagementSuiteCommon.mGlob.OpenRecordsetEx(DBCn, DBRs, "Select * from [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & "PowerSearchtblPowerSearchFolderSearchoption" & "] where [TaskName]=" & Quotes(strTaskName))
                End If
                If blnRecordsetOpened = True Then
                    If Err.Number = 0 Then
                        Do While Not DBRs.Eof

                            If IsDBNull(DBRs("SearchStartString").value.ToString) = False Then
                                strSearchStartString = DBRs("SearchStartString").value.ToString
                                If SearchStartStringList.Contains(DBRs("SearchStartString").value.ToString) = False Then
                                    ' The blank test runs after the Contains test. Either way a
                                    ' whitespace value is never added, so the order does not
                                    ' change the result.
                                    If String.IsNullOrWhiteSpace(DBRs("SearchStartString").value.ToString) = False Then
                                        SearchStartStringList.Add(DBRs("SearchStartString").value.ToString)
                                    End If
                                End If
                            End If

                            If IsDBNull(DBRs("SearchEndString").value.ToString) = False Then
                                strSearchEndtring = DBRs("SearchEndString").value.ToString
                                If SearchEndStringList.Contains(DBRs("SearchEndString").value.ToString) = False Then
                                    If String.IsNullOrWhiteSpace(DBRs("SearchEndString").value.ToString) = False Then
                                        SearchEndStringList.Add(DBRs("SearchEndString").value.ToString)
                                    End If
                                End If
                            End If
                            ' The cursor moves on for every row, including rows that added
                            ' nothing, so the loop always ends at Eof.
                            DBRs.Movenext()
                        Loop
                    End If
                    If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        Call CloseRecordset(DBRs, True)
                    Else
                        Call CloseRecordsetEx(DBRs)
                    End If
                End If
                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    Call CloseConnection(DBCn)
                Else
                    Call CloseDBConnectionEx(DBCn)
                End If
            End If
        Catch ex As Exception
            Call NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetSelectedFolderSearchOptions")
        End Try
    End Sub

#End Region

#End Region

End Module
End Namespace
