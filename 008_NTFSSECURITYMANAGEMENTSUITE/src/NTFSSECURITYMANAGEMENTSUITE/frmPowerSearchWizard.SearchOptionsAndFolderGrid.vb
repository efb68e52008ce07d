' Loads saved settings for a Power Search task from either an Access or a SQL Server back end,
' chosen by ADConnectionManager.BackEndDatabase. GetSearchPermReportLevelOptions reads one options
' row into ByRef flags. FillSharedFoldersGrid reads the task's shared-folder rows into two places:
' the caller's Collection of SharedFolderInfo objects and the shares DataGridView. When a folder
' is already in the collection, it updates that entry and its grid row instead of adding a new
' row. FindSharedFolderRow finds that grid row by its displayed text.
Imports System.Data.SqlClient
Imports NTFSSecurityManagementSuiteCommon
Imports NtfsSecurityReports

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmPowerSearchWizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Fills the ByRef outputs from the first row whose TaskName matches strReportID, mapping each
    ''' "Y" column to True and any other value to False. Only blnHideIdenticalPermissions is reset
    ''' up front. If no row exists, the other outputs keep whatever the caller passed in.
    ''' </summary>
    Public Sub GetSearchPermReportLevelOptions(ByVal strDBFullPath As String, ByVal strReportID As String, ByRef blnHideIdenticalPermissions As Boolean, _
                                ByRef blnIncludeFiles As Boolean, ByRef blnExactpermissions As Boolean, ByRef CustomFields As String, Optional ByRef Exact As Boolean = False, Optional ByRef NotExact As Boolean = False)

        ' Any runtime error jumps straight to LEH, which logs it and releases the ADO objects. The
        ' normal path also falls through into LEH, where Err.Number is 0, so nothing is logged.
        On Error GoTo LEH
        Dim RPT_CN As Object = Nothing
        Dim rs As Object = Nothing
        Dim objSqlCommand As SqlCommand
        Dim objSqlConn As New SqlConnection
        blnHideIdenticalPermissions = False

        ' The Access branch uses late-bound ADODB objects and the plain table name. The SQL Server
        ' branch uses the helper Ex methods and a table name prefixed by GetSQLTablesName plus
        ' "PowerSearch".
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            RPT_CN = CreateObject("ADODB.Connection")
            rs = CreateObject("ADODB.Recordset")
            If ReportHelpers.OpenConnection(RPT_CN, strDBFullPath) Then
                If ReportHelpers.OpenRecordSet(rs, "SELECT * FROM [" & "tblFolderPermReportLevelOptions] WHERE [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strReportID), RPT_CN, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockReadOnly) Then
                    If Not rs.EOF Then
                        blnHideIdenticalPermissions = IIf(rs("Hide Identical Permissions").Value = "Y", True, False)
                        blnIncludeFiles = IIf(rs("Include Files").Value = "Y", True, False)
                        blnExactpermissions = IIf(rs("Show Exact Permissions").Value = "Y", True, False)
                        Exact = IIf(rs("Exact").Value = "Y", True, False)
                        NotExact = IIf(rs("Not Exact").Value = "Y", True, False)
                        CustomFields = rs("CustomFields").Value.ToString
                    End If
                    ReportHelpers.CloseRecordset(rs, True)
                End If
                ReportHelpers.CloseConnection(RPT_CN)
            End If
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            If ReportHelpers.OpenDBConnectionEx(RPT_CN, strDBFullPath) Then
                If mGlob.OpenRecordsetEx(RPT_CN, rs, "SELECT * FROM [" & ADConnectionManager.GetSQLTablesName & "PowerSearchtblFolderPermReportLevelOptions] WHERE [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strReportID)) Then
                    If Not rs.EOF Then
                        blnHideIdenticalPermissions = IIf(rs("Hide Identical Permissions").Value = "Y", True, False)
                        blnIncludeFiles = IIf(rs("Include Files").Value = "Y", True, False)
                        blnExactpermissions = IIf(rs("Show Exact Permissions").Value = "Y", True, False)
                        Exact = IIf(rs("Exact").Value = "Y", True, False)
                        NotExact = IIf(rs("Not Exact").Value = "Y", True, False)
                        CustomFields = rs("CustomFields").Value.ToString
                    End If
                    ReportHelpers.CloseRecordsetEx(rs)
                End If
                ReportHelpers.CloseDBConnectionEx(RPT_CN)
            End If
        End If
LEH:
        If Err.Number <> 0 Then NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "GetSearchPermReportLevelOptions")
        ' This cleanup runs again after the normal close. The Access objects are closed only if
        ' their State is nonzero, so objects that were already closed are left alone.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            If Not rs Is Nothing Then
                If rs.State Then rs.Close()
            End If
            If Not RPT_CN Is Nothing Then
                If RPT_CN.State Then RPT_CN.Close()
            End If
            RPT_CN = Nothing
            rs = Nothing
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            ReportHelpers.CloseRecordsetEx(rs)
            ReportHelpers.CloseDBConnectionEx(RPT_CN)
            objSqlCommand = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Reads every tblSharedFoldersList row for strSearchID. A folder not yet in colSharesAndInfo
    ''' gets a new SharedFolderInfo and a new grid row. An existing entry has its subfolder settings
    ''' overwritten, and its row is updated through SetIncludeSubFolders.
    ''' </summary>
    Private Sub FillSharedFoldersGrid(ByRef objSharesGrid As DataGridView, ByRef strSearchID As String, ByRef colSharesAndInfo As Collection)

        ' Resume Next drives the collection lookup below: a missing key raises an error instead of
        ' returning Nothing. It also means execution always reaches the LockWindowUpdate(0) and
        ' cursor reset at the end.
        On Error Resume Next
        Dim strSharedFolderName As String, blnValue As Boolean, intCurRowID As Integer
        Dim ADOConn As Object = Nothing, rsShares As Object = Nothing, blnNullValues As Boolean, strSubFolderLevelText As String = String.Empty, oSFInfo As SharedFolderInfo
        Dim blnADOP As Boolean = False, blnADORS As Boolean = False, SQLStr As String = String.Empty, strSharedSubFolderLevel As Short, strRemoteComputerName As String = String.Empty, strAdminPrivShareName As String = ""

        Cursor.Current = Cursors.WaitCursor

        ' Stops the grid from repainting while rows are added. The call at the end of the method
        ' passes 0 to allow repainting again.
        ReportHelpers.LockWindowUpdate(objSharesGrid.Handle.ToInt32)

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            ADOConn = CreateObject("ADODB.Connection")
            blnADOP = ReportHelpers.OpenConnection(ADOConn, StartupModule.GObj_DataHandler.DbName("Power Search"))
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            blnADOP = ReportHelpers.OpenDBConnectionEx(ADOConn, StartupModule.GObj_DataHandler.SingleSQLDbName("Power Search"))
            SQLStr = StartupModule.GObj_DataHandler.GetTableResName("Power Search")
        End If
        ' For Access, SQLStr is still empty here, so the table name is just the GetSQLTablesName
        ' prefix plus tblSharedFoldersList. For SQL Server, the GetTableResName result is placed
        ' between the prefix and the table name.
        SQLStr = "Select * from [" & ADConnectionManager.GetSQLTablesName & SQLStr & "tblSharedFoldersList] where [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strSearchID)
        If blnADOP Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                rsShares = CreateObject("ADODB.Recordset")
                blnADORS = ReportHelpers.OpenRecordSet(rsShares, SQLStr, ADOConn, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockReadOnly)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                blnADORS = mGlob.OpenRecordsetEx(ADOConn, rsShares, SQLStr)
            End If
            If blnADORS Then
                blnNullValues = rsShares.EOF
                While Not rsShares.EOF
                    strSharedFolderName = rsShares("Folder Path").Value

                    ' If the path is not split into a computer name, the grid shows the whole
                    ' stored path with " (All Shares)" appended. FindSharedFolderRow must search
                    ' with that same suffix.
                    If Not NTFSSecurityManagementSuiteCommon.mGlob.GetComputerNameFromUncPath(strSharedFolderName, strRemoteComputerName) Then
                        strRemoteComputerName = strSharedFolderName
                        strAdminPrivShareName = " (All Shares)"
                    Else
                        strAdminPrivShareName = ""
                    End If

                    ' Clearing first ensures that Err.Number after the lookup reflects only this
                    ' Item call. A leftover error would otherwise send a known folder down the
                    ' new-entry branch.
                    Err.Clear()
                    ' The lookup key is lower-cased, but Add stores the original path as the key.
                    ' This still matches because VB Collection keys compare case-insensitively.
                    oSFInfo = CType(colSharesAndInfo.Item(LCase(strSharedFolderName)), SharedFolderInfo)
                    If Err.Number = 0 Then
                        ' existing one
                        oSFInfo.IncludeSubFolders = rsShares("Include subFolders").Value
                        oSFInfo.SubFolderLevel = rsShares("Folder Level").Value
                        SetIncludeSubFolders(FindSharedFolderRow(objSharesGrid, oSFInfo.SharedFolderName & strAdminPrivShareName), strSharedFolderName, rsShares("Include subfolders").Value, rsShares("Folder Level").Value, colSharesAndInfo)
                    Else
                        ' not added yet
                        oSFInfo = New SharedFolderInfo
                        blnValue = rsShares("Include subFolders").Value
                        oSFInfo.IncludeSubFolders = blnValue
                        strSharedSubFolderLevel = rsShares("Folder Level").Value
                        oSFInfo.SharedFolderName = rsShares("Folder Path").Value

                        ' Level text shown in column 2: with subfolders included, level 3 shows
                        ' "3" and level 0 shows "All". Without subfolders it shows "Not
                        ' Applicable", and SubFolderLevel is left at its default.
                        If blnValue Then
                            If strSharedSubFolderLevel > 0 Then
                                ' set oInfo as level
                                oSFInfo.SubFolderLevel = strSharedSubFolderLevel
                                strSubFolderLevelText = strSharedSubFolderLevel
                            ElseIf strSharedSubFolderLevel = 0 Then
                                ' set oInfo as whole folder
                                oSFInfo.SubFolderLevel = 0
                                strSubFolderLevelText = "All"
                            End If
                        Else
                            ' set oInfo as no subfolder
                            strSubFolderLevelText = "Not Applicable"
                        End If

                        ' Add would fail on a duplicate key, but this branch is only reached when
                        ' the lookup just failed, so the key is new.
                        colSharesAndInfo.Add(oSFInfo, oSFInfo.SharedFolderName)
                        intCurRowID = objSharesGrid.Rows.Add
                        ' Column layout: 0 is the display name used for row lookups, 1 is the
                        ' include-subfolders flag, 2 is the level text, and 3 and 4 hold "Edit..."
                        ' and "Remove" text styled to look like links.
                        objSharesGrid.Rows(intCurRowID).Cells(0).Value = oSFInfo.SharedFolderName & strAdminPrivShareName
                        objSharesGrid.Rows(intCurRowID).Cells(1).Value() = blnValue
                        objSharesGrid.Rows(intCurRowID).Cells(2).Value() = strSubFolderLevelText
                        objSharesGrid.Rows(intCurRowID).Cells(3).Value = "Edit..."
                        objSharesGrid.Rows(intCurRowID).Cells(4).Value = "Remove"

                        objSharesGrid.Rows(intCurRowID).Cells(3).Style.ForeColor = Color.Blue
                        objSharesGrid.Rows(intCurRowID).Cells(3).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
                        objSharesGrid.Rows(intCurRowID).Cells(4).Style.ForeColor = Color.Blue
                        objSharesGrid.Rows(intCurRowID).Cells(4).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
                    End If
                    ' Clears any error from the row just handled so that the next row's lookup
                    ' starts clean.
                    Err.Clear()
                    rsShares.MoveNext()
                End While
                ' Each back end is closed with its own helper pair, matching how it was opened
                ' above.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseRecordset(rsShares, True)
                Else
                    ReportHelpers.CloseRecordsetEx(rsShares)
                End If
            End If
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ReportHelpers.CloseConnection(ADOConn)
            Else
                ReportHelpers.CloseDBConnectionEx(ADOConn)
            End If
        End If

        ReportHelpers.LockWindowUpdate(0)

        Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Compares the column 0 text case-insensitively with strCellText and returns the first
    ''' matching row. Returns Nothing when no row matches. An empty cell converts to "" through
    ''' CStr, so it only matches an empty search text.
    ''' </summary>
    Private Function FindSharedFolderRow(ByVal objGrid As DataGridView, ByVal strCellText As String) As DataGridViewRow
        For Each objRow As DataGridViewRow In objGrid.Rows
            If LCase(CStr(objRow.Cells(0).Value)) = LCase(strCellText) Then Return objRow
        Next
        Return Nothing
    End Function

End Class
End Namespace
