' Restores a saved manager power search into the wizard form. LoadExistingSearch reads the
' report's stored details and uses them to set the scope radio buttons, the principal list, the
' report-level check boxes, the folder grid and the remaining selections.
' GetSearchPermReportLevelOptions reads three Y/N flags, and LoadSharedFolderGrid merges the
' report's stored folder rows into the shared folder collection and the results grid, using
' FindFolderRow to locate existing grid rows by path. Each database method checks BackEndDatabase
' on every call, so the MS Access and SQL Server branches use different connection helpers and
' table names.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports NTFSSecurityManagementSuiteCommon
Imports NTFSSecurityManagementSuiteCommon.ADConnectionManager
Imports NtfsSecurityReports

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmManagerPowerSearchWizard

    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs the restore in a fixed order: report details and scope first, then principals,
    ''' report-level flags, folders, folder search strings, control states, ACE types, permissions
    ''' and report info. Any exception skips all later steps.
    ''' </summary>
    Public Sub LoadExistingSearch(ByVal strReportName As String)
        Dim strStartString As String = String.Empty
        Dim ColUsers As New Dictionary(Of String, List(Of String))
        Dim blnHideIdenticalPermissions As Boolean = False
        Dim blnuserEnumMode As Boolean = False
        Dim blnIncludeFiles As Boolean = False
        Dim blnExactpermissions As Boolean = False
        Dim DistinguishedName As String = String.Empty
        Dim strSearchDetails As String = String.Empty
        Dim UserEnumMode As Integer = 0
        Dim EnumModestring As String = String.Empty
        Dim IsADSearchstring As String = String.Empty
        Try
            ' Fills the ByRef locals and the IsUser, IsLocalGroup and IsGlobalGroup values passed
            ' with them, which are not declared in this method. The branches below depend on
            ' UserEnumMode and IsADSearchstring from this call.
            Call ReportHelpers.GetManagerReportDetails(strReportName, blnuserEnumMode, UserEnumMode, strSearchDetails, DistinguishedName, IsUser, IsLocalGroup, IsGlobalGroup, EnumModestring, IsADSearchstring)
            ' Maps 0, 1 and 2 to the default, custom and none radio buttons. Any other value
            ' leaves the scope buttons as they were.
            If UserEnumMode = 0 Then
                ScopeDefaultRadioButton.Checked = True
            ElseIf UserEnumMode = 1 Then
                ScopeCustomRadioButton.Checked = True
            ElseIf UserEnumMode = 2 Then
                ScopeNoneRadioButton.Checked = True
            End If
            ' Only an exact "Y" selects folder scope. Any other value, including an empty one,
            ' selects all.
            If IsADSearchstring = "Y" Then
                ScopeFolderRadioButton.Checked = True
            Else
                ScopeAllRadioButton.Checked = True
            End If

            ' Get existing user  or group list 
            If blnuserEnumMode = False Then
                ' Principals are reloaded only when blnuserEnumMode is False. When it is True, the
                ' current SelectedUserEnumMode and summary grid are kept. Clear empties the
                ' existing dictionary object before the variable is pointed at the new one.
                SelectedUserEnumMode.Clear()
                SelectedUserEnumMode = GetPrincipalSelectionInputs(strReportName)
                ' VB's IIf evaluates both arguments, so DbName and SingleSQLDbName are both called
                ' whatever the backend. Only the matching result is passed on.
                Call LoadAccountsIntoGrid(Me.SummaryGrid, strReportName, IIf(BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.Gobj_Manager_DataHandler.DbName("Manager Power Search"), StartupModule.Gobj_Manager_DataHandler.SingleSQLDbName("Manager Power Search")))
            End If

            ' The final state comes from the loaded flag two lines below. That flag is False when
            ' no option row exists for the report.
            chkHideIdenticalPermissions.CheckState = System.Windows.Forms.CheckState.Checked
            Call GetSearchPermReportLevelOptions(IIf(BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.Gobj_Manager_DataHandler.DbName("Manager Power Search"), StartupModule.Gobj_Manager_DataHandler.SingleSQLDbName("Manager Power Search")), strReportName, blnHideIdenticalPermissions, blnIncludeFiles, blnExactpermissions)
            chkHideIdenticalPermissions.Checked = blnHideIdenticalPermissions
            ShowAdvancedCheckBox.Checked = blnIncludeFiles
            ListAllCheckBox.Checked = blnExactpermissions


            ' GetFolders list
            If _sharedFolderCollection Is Nothing Then _sharedFolderCollection = New Microsoft.VisualBasic.Collection

            ' Load SelectedFolders 
            If (AnyHostMissingStatus(strReportName, "Reports-Enumeration-Shares", IIf(BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.Gobj_Manager_DataHandler.DbName("Enumerator"), StartupModule.Gobj_Manager_DataHandler.SingleSQLDbName("Enumerator")))) Then
                ' Host credentials are loaded only when AnyHostMissingStatus reports a missing
                ' host status in the Enumerator database.
                Call LoadHostCredentials(strReportName)
            End If

            ' The guard fills the folder grid only once per form instance. A later call, even for
            ' another report, does not reload the folders.
            If Not _folderListLoaded Then
                Call LoadSharedFolderGrid(ResultsGrid, strReportName, _sharedFolderCollection)
                _folderListLoaded = True
            End If

            ' Fills SearchStartStringlist and SearchEndStringlist from the report's stored folder
            ' search options.
            Call GetSelectedFolderSearchOptions(strReportName, SearchStartStringlist, SearchEndStringlist)

            ' Runs after the folders and options are loaded, so the control states reflect the
            ' restored search.
            Call UpdateControlStates()

            ' Enum AceTypes 
            Call InitializeSelectedAceType(strReportName)

            'Enum permission
            Call InitializePermissionSelection(strReportName)
            'Enum Report Info
            Call IntializeReportInfo(strReportName, DistinguishedName)

            ' Or does not short-circuit, so the shared-folder check runs even when the grid
            ' already has rows.
            cmdCancel.Enabled = Me.ResultsGrid.Rows.Count > 0 Or ReportHelpers.IsAnySharedFolderSelectedInListviewBR(ResultsGrid)
        Catch ex As Exception
            ' The error is logged from the Err object, not from ex.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "LoadExistingSearch")
        End Try

    End Sub

    ''' <summary>
    ''' Returns a dictionary with a single entry, keyed by the enum mode and holding its text. If
    ''' loading fails, the error is logged and an empty dictionary is returned.
    ''' </summary>
    Public Function GetPrincipalSelectionInputs(ByVal strReportName As String) As Dictionary(Of Integer, String)

        Dim PrincipalTypeSelectionInput As New Dictionary(Of Integer, String)
        Dim intEnumMode As Integer = 0
        Dim strEnumMode As String = String.Empty
        Try
            Call LoadSelectedProfileForObjectEnum(intEnumMode, strReportName, "Reports-Enumeration-UserGroups", strEnumMode)
            PrincipalTypeSelectionInput.Add(intEnumMode, strEnumMode)
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "GetPrincipalSelectionInputs")
        End Try
        Return PrincipalTypeSelectionInput
    End Function


    ''' <summary>
    ''' Writes into the three ByRef flags from the first option row whose TaskName matches
    ''' strReportID. Only blnHideIdenticalPermissions is reset to False, so the other two keep the
    ''' caller's values when no row is found.
    ''' </summary>
    Public Sub GetSearchPermReportLevelOptions(ByVal strDBFullPath As String, ByVal strReportID As String, ByRef blnHideIdenticalPermissions As Boolean, ByRef blnIncludeFiles As Boolean, ByRef blnExactpermissions As Boolean)
        On Error GoTo ErrorHandler
        Dim objConnection
        Dim RsTab
        Dim objSQLCMD As SqlCommand
        Dim ObjSQLCon As New SqlConnection
        blnHideIdenticalPermissions = False

        ' Access reads tblFolderPermReportLevelOptions; SQL Server reads the same data from the
        ' table with the ManagerPowerSearch prefix.
        If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            objConnection = CreateObject("ADODB.Connection")
            RsTab = CreateObject("ADODB.Recordset")
            If ReportHelpers.OpenConnection(objConnection, strDBFullPath) = True Then
                If ReportHelpers.OpenRecordSet(RsTab, ("SELECT * FROM [tblFolderPermReportLevelOptions] WHERE [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strReportID)), objConnection, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockReadOnly) Then
                    If Not RsTab.EOF Then
                        ' A column value of "Y" gives True and anything else gives False. For
                        ' example, "N" leaves the check box cleared.
                        blnHideIdenticalPermissions = IIf(RsTab("Hide Identical Permissions").Value = "Y", True, False)
                        blnIncludeFiles = IIf(RsTab("Include Files").Value = "Y", True, False)
                        blnExactpermissions = IIf(RsTab("Show Exact Permissions").Value = "Y", True, False)
                    End If
                    ReportHelpers.CloseRecordset(RsTab, True)
                End If
                ReportHelpers.CloseConnection(objConnection)
            End If
        ElseIf BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            If ReportHelpers.OpenDBConnectionEx(objConnection, strDBFullPath) = True Then
                If (mGlob.OpenRecordsetEx(objConnection, RsTab, ("SELECT * FROM [ManagerPowerSearchtblFolderPermReportLevelOptions] WHERE [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strReportID))) = True) Then
                    If Not RsTab.EOF Then
                        blnHideIdenticalPermissions = IIf(RsTab("Hide Identical Permissions").Value = "Y", True, False)
                        blnIncludeFiles = IIf(RsTab("Include Files").Value = "Y", True, False)
                        blnExactpermissions = IIf(RsTab("Show Exact Permissions").Value = "Y", True, False)
                    End If
                    ReportHelpers.CloseRecordsetEx(RsTab)
                End If
                ReportHelpers.CloseDBConnectionEx(objConnection)
            End If
        End If

        ' Skips the logging step, so success and failure both end in the same cleanup block.
        GoTo LineExit

ErrorHandler:
        mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "GetSearchPermReportLevelOptions")
LineExit:
        ' Cleanup runs on both paths. On Access, the State checks close only objects that are
        ' still open, because the helpers may already have closed them.
        If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            If RsTab IsNot Nothing Then
                If RsTab.State Then
                    RsTab.Close()
                End If
            End If
            If objConnection IsNot Nothing Then
                If objConnection.State Then
                    objConnection.Close()
                End If
            End If
            objConnection = Nothing
            RsTab = Nothing
        ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            ' The SQL Server branch always goes through the close helpers, so a connection left
            ' open by an error is still released.
            ReportHelpers.CloseRecordsetEx(RsTab)
            ReportHelpers.CloseDBConnectionEx(objConnection)
            objSQLCMD = Nothing
        End If
    End Sub

    ''' <summary>
    ''' On Error Resume Next keeps the loop going past failures. Err.Number is read right after the
    ''' collection lookup to tell whether the folder is already known.
    ''' </summary>
    Private Sub LoadSharedFolderGrid(ByRef lstFolderlist As DataGridView, ByRef strReportName As String, ByRef colSharedFolders As Microsoft.VisualBasic.Collection)
        On Error Resume Next
        Dim intRowIndex As Integer
        Dim objSharedFolder As SharedFolderInfo
        Dim objConnection
        Dim RsTab
        Dim intSelFolderLevel As Short
        Dim strFolderLevel As String = String.Empty
        Dim blnIncludeSubfolders As Boolean
        Dim blnSearchStartString As Boolean = False
        Dim blnEndStringExists As Boolean = False
        Dim blnisRSAvil As Boolean
        Dim strfolpath As String
        Dim strSQLQuery As String
        Dim TMp_Manager_Report As String = String.Empty

        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        ' Suspends repainting of the grid while rows are added. The call that passes 0 near the
        ' end turns repainting back on.
        Call ReportHelpers.LockWindowUpdate(lstFolderlist.Handle.ToInt32)

        If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            objConnection = CreateObject("ADODB.Connection")
            ' blnSearchStartString holds whether the connection opened, and blnEndStringExists
            ' whether the recordset opened.
            blnSearchStartString = ReportHelpers.OpenConnection(objConnection, StartupModule.Gobj_Manager_DataHandler.DbName("Manager Power Search"))
        ElseIf BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            blnSearchStartString = ReportHelpers.OpenDBConnectionEx(objConnection, StartupModule.Gobj_Manager_DataHandler.SingleSQLDbName("Manager Power Search"))
            ' Only SQL Server gets a table prefix, so on Access the query reads plain
            ' tblSharedFoldersList.
            TMp_Manager_Report = StartupModule.Gobj_Manager_DataHandler.GetTableResName("Manager Power Search")
        End If

        strSQLQuery = "Select * from [" & TMp_Manager_Report & "tblSharedFoldersList] where [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strReportName)
        If blnSearchStartString = True Then
            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                RsTab = CreateObject("ADODB.Recordset")
                blnEndStringExists = ReportHelpers.OpenRecordSet(RsTab, strSQLQuery, objConnection, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockReadOnly)
            ElseIf BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                blnEndStringExists = mGlob.OpenRecordsetEx(objConnection, RsTab, strSQLQuery)
            End If

            If blnEndStringExists = True Then
                blnisRSAvil = RsTab.EOF
                While Not RsTab.EOF
                    strfolpath = RsTab("Folder Path").Value
                    ' Clears any earlier error so that the check below reflects only the
                    ' collection lookup. Indexing a Collection with a missing key raises an error.
                    Err.Clear()

                    ' Keys of a VB Collection are compared case-insensitively, so a path added
                    ' with any casing is found here.
                    objSharedFolder = colSharedFolders(LCase(strfolpath))
                    If Err.Number = 0 Then
                        objSharedFolder.IncludeSubFolders = RsTab("Include subFolders").Value
                        objSharedFolder.SubFolderLevel = RsTab("Folder Level").Value

                        ' For a folder already in the collection, SetIncludeSubFolders updates its
                        ' row and settings. FindFolderRow returns Nothing if no grid row has that
                        ' path.
                        Call SetIncludeSubFolders(FindFolderRow(lstFolderlist, strfolpath), strfolpath, RsTab("Include subfolders").Value, RsTab("Folder Level").Value, colSharedFolders)

                    Else
                        objSharedFolder = New SharedFolderInfo
                        blnIncludeSubfolders = RsTab("Include subFolders").Value
                        objSharedFolder.IncludeSubFolders = blnIncludeSubfolders
                        intSelFolderLevel = RsTab("Folder Level").Value
                        objSharedFolder.SharedFolderName = RsTab("Folder Path").Value

                        ' The level column shows the level number when subfolders are included,
                        ' for example 3 gives "3". Level 0 gives "All", and excluded subfolders
                        ' give "Not Applicable". A negative level keeps whatever text the previous
                        ' row set.
                        If blnIncludeSubfolders = True Then
                            If intSelFolderLevel > 0 Then
                                objSharedFolder.SubFolderLevel = intSelFolderLevel
                                strFolderLevel = intSelFolderLevel
                            ElseIf intSelFolderLevel = 0 Then
                                objSharedFolder.SubFolderLevel = 0
                                strFolderLevel = "All"
                            End If
                        Else
                            strFolderLevel = "Not Applicable"
                        End If
                        ' The collection key is the folder path as stored, which makes the lookup
                        ' above find it on a later pass.
                        colSharedFolders.Add(objSharedFolder, objSharedFolder.SharedFolderName)
                        ' Columns 0 to 4 hold the path, the subfolder flag, the level text, and
                        ' the Edit and Remove links styled as underlined blue text.
                        intRowIndex = lstFolderlist.Rows.Add()
                        lstFolderlist.Rows(intRowIndex).Cells(0).Value = objSharedFolder.SharedFolderName
                        lstFolderlist.Rows(intRowIndex).Cells(1).Value = blnIncludeSubfolders
                        lstFolderlist.Rows(intRowIndex).Cells(2).Value = strFolderLevel
                        lstFolderlist.Rows(intRowIndex).Cells(3).Value = "Edit..."
                        lstFolderlist.Rows(intRowIndex).Cells(3).Style.ForeColor = Color.Blue
                        lstFolderlist.Rows(intRowIndex).Cells(3).Style.Font = New Font("Arial", 8, FontStyle.Underline)
                        lstFolderlist.Rows(intRowIndex).Cells(4).Value = "Remove"
                        lstFolderlist.Rows(intRowIndex).Cells(4).Style.ForeColor = Color.Blue
                        lstFolderlist.Rows(intRowIndex).Cells(4).Style.Font = New Font("Arial", 8, FontStyle.Underline)
                    End If
                    ' Clears errors raised while handling this row so they cannot affect the
                    ' lookup check for the next row.
                    Err.Clear()
                    RsTab.MoveNext()
                End While

                If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    Call ReportHelpers.CloseRecordset(RsTab, True)
                Else
                    ReportHelpers.CloseRecordsetEx(RsTab)
                End If
            End If

            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ReportHelpers.CloseConnection(objConnection)
            Else
                ReportHelpers.CloseDBConnectionEx(objConnection)
            End If
        End If


        ' Unlocks window updates and restores the cursor. Under Resume Next, this runs even if
        ' loading failed.
        Call ReportHelpers.LockWindowUpdate(0)
        System.Windows.Forms.Cursor.Current = Cursors.Default

    End Sub

    ''' <summary>
    ''' Scans the grid rows in order and returns the first whose column 0 matches the path, ignoring
    ''' case. Returns Nothing when no row matches.
    ''' </summary>
    Private Function FindFolderRow(ByVal lstFolderlist As DataGridView, ByVal strfolpath As String) As DataGridViewRow
        For Each objRow As DataGridViewRow In lstFolderlist.Rows
            If LCase(CStr(objRow.Cells(0).Value)) = LCase(strfolpath) Then Return objRow
        Next
        Return Nothing
    End Function

End Class
End Namespace
