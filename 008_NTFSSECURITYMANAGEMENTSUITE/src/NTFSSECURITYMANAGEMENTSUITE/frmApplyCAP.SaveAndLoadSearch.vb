' Saves and reloads a named Apply-CAP search for the wizard form, in the "Permission Manager"
' database on either MS Access or SQL Server, as chosen by ADConnectionManager.BackEndDatabase.
' SaveSearch drives a save: it writes the folder grid rows, then the policy combo items, then the
' report details, and it can also collect the wizard results. Each table write first deletes the
' rows that have the same TaskName, then opens an empty recordset and appends one row per item.
' LoadExistingSearch runs the reverse path: it fills the name and description boxes and the
' profile, repopulates the folder grid, and calls LoadSelectedCAP to refill the policy combo and
' return the stored selection.
Imports NTFSSecurityManagementSuiteCommon
Imports NTFSSecurityManagementSuiteCommon.mGlob
Imports NtfsSecurityReports

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmApplyCAP
    Inherits Form

#Region "Save Search"

    ''' <summary>
    ''' strSearchReportName is ByRef so the caller gets back the name that was actually used. A
    ''' missing name becomes the placeholder text, so every unsaved search shares one TaskName and
    ''' each save replaces the rows of the one before.
    ''' </summary>
    Public Sub SaveSearch(ByVal blnProceedDataCollection As Boolean, Optional ByRef strSearchReportName As String = Nothing)

        Dim strSearchName As String = String.Empty
        Dim strSearchDescription As String = String.Empty
        Dim strAdditionalInfo As String = String.Empty
        Dim strCAPName As String = String.Empty

        Try
            ReportHelpers.LockWindowUpdate(Me.Handle.ToInt32)

            ReportHelpers.LockWindowUpdate(0)

            strSearchName = strSearchReportName
            If String.IsNullOrEmpty(strSearchName) Then
                strSearchName = "<New search(unsaved)>"
            End If

            ' The description is trimmed before it is stored, so leading or trailing spaces typed
            ' in the box are not kept.
            strSearchDescription = ReportDescriptionTextBox.Text.Trim()
            ' On Access the connection argument comes from DbName, and on SQL Server from
            ' SingleSQLDbName. The table prefix from GetTableResName is used only in the SQL
            ' Server branch. The checkbox flags count only Checked as true, so Indeterminate is
            ' saved as "N".
            Call SaveSharedFolders(FolderGrid,
                                   ApplyToSubFoldersCheck.CheckState = System.Windows.Forms.CheckState.Checked,
                                   IncludeFilesCheck.CheckState = System.Windows.Forms.CheckState.Checked,
                                   ReportHelpers.REPORT_ID,
                                   strSearchName,
                                   _pendingFolders,
                                   IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Permission Manager"),
                                       StartupModule.GObj_DataHandler.SingleSQLDbName("Permission Manager")), StartupModule.GObj_DataHandler.GetTableResName("Permission Manager"))

            ' If no policy is selected, an empty selected policy name is saved.
            Call SavePolicies(CapCombo, ReportHelpers.REPORT_ID, strSearchName, Convert.ToString(CapCombo.SelectedItem),
                              IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Permission Manager"),
                                  StartupModule.GObj_DataHandler.SingleSQLDbName("Permission Manager")), StartupModule.GObj_DataHandler.GetTableResName("Permission Manager"))

            ' The placeholder text means no profile was chosen, so strCAPName stays empty.
            If ScanProfileCombo.Text <> "--Select a Profile--" Then
                strCAPName = ScanProfileCombo.Text
            End If

            ' strAdditionalInfo is never assigned here, so report details are always saved with an
            ' empty additional-info value.
            Call SaveReportDetails(strSearchName, strSearchDescription, strAdditionalInfo, strCAPName)
            strSearchReportName = strSearchName

            ' Wizard results are collected only when the caller passes False.
            If blnProceedDataCollection = False Then
                Call CollectWizardResults(ReportHelpers.REPORT_ID, FolderGrid,
                                          CapCombo, strSearchName)
            End If

            ' This line is reached only when no exception was thrown, so a failed save leaves the
            ' unsaved-changes flag set.
            _hasUnsavedChanges = False
        Catch ex As Exception
            ' VB fills Err from the caught exception, so Err.Number and Err.Description describe
            ' ex.
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmApplyCAPWizard", "SaveSearch")
        End Try
    End Sub


    ''' <summary>
    ''' Replaces every tblApplyCAPSharedFoldersList row for the task name with one row per folder in
    ''' the grid. All the ByRef parameters are only read.
    ''' </summary>
    Private Sub SaveSharedFolders(ByRef dgSearchResult As DataGridView, ByRef blnResWebFolder As Boolean, ByRef blnIncludeFiles As Boolean, ByRef REPORT_ID As String,
                               ByRef strSearchName As String, ByRef m_SearchedFolders As Collection, ByRef strConnection As String, ByVal strTableResName As String)

        ' Resume Next skips any failing statement and runs the next one, so errors from a delete,
        ' a connection or a single row write are never reported to the caller.
        On Error Resume Next

        Dim connection As Object = Nothing

        ' The condition 1=2 matches no rows, which gives an empty recordset with the table's
        ' columns that is used only for AddNew.
        Dim strSQL As String = "Select * from [tblApplyCAPSharedFoldersList] where 1=2"
        Dim rs As Object = Nothing
        Dim b As Boolean = False
        Dim strDirectory As String = String.Empty
        Dim strSharedFolder As String = String.Empty
        Dim strDomainName As String = String.Empty
        Dim blnRecordExists As Boolean = False

        ' A null or empty grid returns before the delete, so rows saved earlier under this task
        ' name stay in place.
        If dgSearchResult Is Nothing Then Return
        If dgSearchResult.Rows.Count = 0 Then Exit Sub

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            connection = CreateObject("ADODB.Connection")
            ' On Access the old rows are deleted before the connection is opened. The SQL Server
            ' branch does the same on the prefixed table name.
            Call ReportHelpers.DeleteTableRows("tblApplyCAPSharedFoldersList", strConnection, "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strSearchName))
            b = ReportHelpers.OpenConnection(connection, strConnection)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            Call ReportHelpers.ZapSQLTable("[" & strTableResName & "tblApplyCAPSharedFoldersList]", strConnection, "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strSearchName))
            b = ReportHelpers.OpenDBConnectionEx(connection, strConnection)
        End If

        ' b stays False when the backend is neither type or the connection fails, and then nothing
        ' is written.
        If b Then

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                rs = CreateObject("ADODB.Recordset")
                blnRecordExists = ReportHelpers.OpenRecordSet(rs, strSQL, connection, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                blnRecordExists = mGlob.OpenRecordsetEx(connection, rs, "Select * from [" & strTableResName & "tblApplyCAPSharedFoldersList] where 1=2")
            End If

            If blnRecordExists Then
                Dim r As Integer
                ' Save current search details
                For r = 0 To dgSearchResult.Rows.Count - 1
                    ' The trailing "add" prompt row is not a folder and is skipped.
                    If dgSearchResult.Rows(r).Cells(0).Value = "Click here to add shared folder" Then
                        Continue For
                    End If
                    strDirectory = dgSearchResult.Rows(r).Cells(0).Value
                    ' The server name is read from a UNC path. For "\\srv01\share", InStr(3, ...,
                    ' "\") finds position 8, so Mid takes 8-3=5 characters starting at position 3,
                    ' which is "srv01".
                    strSharedFolder = Mid(strDirectory, 3, InStr(3, strDirectory, "\") - 3)
                    strDomainName = dgSearchResult.Rows(r).Cells(1).Value

                    rs.AddNew()
                    rs("TaskName").Value = strSearchName
                    rs("ReportID").Value = REPORT_ID
                    rs("ServerName").Value = strSharedFolder
                    rs("Folder Path").Value = strDirectory
                    ' The subfolder and file flags apply to the whole search, so every row gets
                    ' the same "Y" or "N" values.
                    rs("Include subFolders").Value = IIf(blnResWebFolder = True, "Y", "N")
                    rs("Include Files").Value = IIf(blnIncludeFiles = True, "Y", "N")
                    rs("DomainName").Value = strDomainName
                    rs.Update()
                Next

                ' Access recordsets and SQL Server recordsets are released through different
                ' helpers, to match how each was opened.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    Call ReportHelpers.CloseRecordset(rs, True)
                Else
                    ReportHelpers.CloseRecordsetEx(rs)
                End If
            End If

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                Call ReportHelpers.CloseConnection(connection)
            Else
                Call ReportHelpers.CloseDBConnectionEx(connection)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Stores every item in the policy combo, and each row repeats the selected policy name. For
    ''' example, items A and B with B selected give the rows (task, A, B) and (task, B, B).
    ''' LoadSelectedCAP reads these rows back.
    ''' </summary>
    Private Sub SavePolicies(ByRef objCombobox As ComboBox, ByRef REPORT_ID As String, ByRef strTaskName As String, ByRef strCAPName As String, ByRef strConnection As String, ByVal strTableResName As String)

        On Error Resume Next

        Dim connection As Object = Nothing

        Dim strSQL As String = "Select * from [tblCentralPolicyDetails] where 1=2"
        Dim rs As Object = Nothing
        Dim b As Boolean = False
        Dim strPolicyName As String = String.Empty
        Dim blnRecordExists As Boolean = False

        ' As with the folders, an empty combo returns before the delete, and the old policy rows
        ' for the task remain.
        If objCombobox Is Nothing Then Return
        If objCombobox.Items.Count = 0 Then Exit Sub

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            connection = CreateObject("ADODB.Connection")
            ' The delete is keyed on TaskName only, so the policy rows of a search with the same
            ' name are replaced.
            Call ReportHelpers.DeleteTableRows("tblCentralPolicyDetails", strConnection, "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName))
            b = ReportHelpers.OpenConnection(connection, strConnection)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            Call ReportHelpers.ZapSQLTable("[" & strTableResName & "tblCentralPolicyDetails]", strConnection, "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName))
            b = ReportHelpers.OpenDBConnectionEx(connection, strConnection)
        End If

        If b Then

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                rs = CreateObject("ADODB.Recordset")
                blnRecordExists = ReportHelpers.OpenRecordSet(rs, strSQL, connection, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                blnRecordExists = mGlob.OpenRecordsetEx(connection, rs, "Select * from [" & strTableResName & "tblCentralPolicyDetails] where 1=2")
            End If

            If blnRecordExists Then
                Dim r As Integer
                For r = 0 To objCombobox.Items.Count - 1
                    strPolicyName = objCombobox.Items(r).ToString()
                    rs.AddNew()
                    rs("TaskName").Value = strTaskName
                    rs("Policy Name").Value = strPolicyName
                    rs("Selected Policy").Value = strCAPName
                    rs.Update()

                Next

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    Call ReportHelpers.CloseRecordset(rs, True)
                Else
                    ReportHelpers.CloseRecordsetEx(rs)
                End If
            End If

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                Call ReportHelpers.CloseConnection(connection)
            Else
                Call ReportHelpers.CloseDBConnectionEx(connection)
            End If

        End If

    End Sub

#End Region

#Region "Load Existing Report"

    ''' <summary>
    ''' The steps run in order: report details first, then the name boxes, the folder grid and the
    ''' policy combo. Any exception stops the remaining steps and is only logged.
    ''' </summary>
    Public Sub LoadExistingSearch(ByVal strReportName As String)

        Dim blnResWebFolder As Boolean = False
        Dim capName As String = String.Empty
        Dim strDomainName As String = String.Empty
        Dim strSelectedCap As String = String.Empty

        Try
            ' GetReportDetailsforApplyCAP fills strSelectedCap, strDomainName and blnResWebFolder
            ' through its arguments.
            ReportHelpers.GetReportDetailsforApplyCAP(strReportName, strSelectedCap, strDomainName, blnResWebFolder)
            ' The value returned into strDomainName is shown in the description box.
            Call IntializeReportInfo(strReportName, strDomainName)

            ' The profile text is set only when the profile combo already has items.
            If ScanProfileCombo.Items.Count > 0 Then

                ScanProfileCombo.Text = strSelectedCap
            End If

            ' The grid is cleared first so that PopulateSharedFolders does not append to rows left
            ' from an earlier search.
            FolderGrid.Rows.Clear()

            Call PopulateSharedFolders(FolderGrid, ApplyToSubFoldersCheck, IncludeFilesCheck, strReportName, _pendingFolders)
            ' The policy combo is enabled while it is filled and a selection is made, then
            ' disabled, so a loaded search's policy cannot be changed from the form.
            CapCombo.Enabled = True
            Call LoadSelectedCAP(strReportName, CapCombo, capName)
            ' The stored selection is applied only if that name is among the combo's items.
            ' Otherwise the current selection is left as it is.
            If CapCombo.Items.Contains(capName) Then
                CapCombo.SelectedItem = capName
            End If
            CapCombo.Enabled = False


        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmApplyCAPWizard", "LoadExistingSearch")
        End Try

    End Sub


    ''' <summary>
    ''' The name box is made read-only, so a loaded search's name cannot be edited in the form.
    ''' </summary>
    Public Sub IntializeReportInfo(ByVal ReportName As String, ByVal ReportDescription As String)
        Try
            ReportNameTextBox.Text = ReportName


            ReportNameTextBox.ReadOnly = True
            ReportDescriptionTextBox.Text = ReportDescription

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmApplyCAPWizard", "IntializeReportInfo")
        End Try
    End Sub


    ''' <summary>
    ''' Adds each distinct stored policy name for the report to the combo. selecteditem ends up as
    ''' the Selected Policy value of the last row read, and it is left unchanged when no rows match.
    ''' </summary>
    Public Sub LoadSelectedCAP(ByVal ReportName As String, ByRef objCombobox As ComboBox, ByRef selecteditem As String)

        ' Resume Next lets the method always reach the unlock and cursor reset at the end, even if
        ' a query or a read fails.
        On Error Resume Next

        Dim strSQL As String = String.Empty
        Dim conn As Object = Nothing
        Dim rs As Object = Nothing
        Dim bConnection As Boolean = False
        Dim bRecordset As Boolean = False
        Dim strCapname As String
        Dim strDefaultTableResName As String = String.Empty

        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        ' Redrawing of the combo is suspended while items are added, and LockWindowUpdate(0) at
        ' the end releases it.
        ReportHelpers.LockWindowUpdate(objCombobox.Handle.ToInt32)

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            conn = CreateObject("ADODB.Connection")
            bConnection = ReportHelpers.OpenConnection(conn, StartupModule.GObj_DataHandler.DbName("Permission Manager"))
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            bConnection = ReportHelpers.OpenDBConnectionEx(conn, StartupModule.GObj_DataHandler.SingleSQLDbName("Permission Manager"))
            ' Only SQL Server needs the table prefix. On Access the table is queried by its plain
            ' name.
            strDefaultTableResName = StartupModule.GObj_DataHandler.GetTableResName("Permission Manager")
        End If

        If bConnection Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                rs = CreateObject("ADODB.Recordset")
                strSQL = "Select * from [tblCentralPolicyDetails] where [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(ReportName)
                bRecordset = ReportHelpers.OpenRecordSet(rs, strSQL, conn, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockReadOnly)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                strSQL = "Select * from [" & strDefaultTableResName & "tblCentralPolicyDetails] where [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(ReportName)

                bRecordset = mGlob.OpenRecordsetEx(conn, rs, strSQL)
            End If


            If bRecordset Then
                Do While Not rs.EOF

                    strCapname = rs("Policy Name").Value
                    selecteditem = rs("Selected Policy").Value
                    ' Any error raised while the two fields were read is cleared here, so it does
                    ' not remain in Err for later statements.
                    Err.Clear()
                    'Load the CAP name Combobox aswell
                    If objCombobox.Items.Contains(strCapname) = False Then
                        objCombobox.Items.Add(strCapname)
                    End If


                    rs.MoveNext()
                Loop

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    Call ReportHelpers.CloseRecordset(rs, True)
                Else
                    ReportHelpers.CloseRecordsetEx(rs)
                End If

            End If

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                Call ReportHelpers.CloseConnection(conn)
            Else
                Call ReportHelpers.CloseDBConnectionEx(conn)
            End If

        End If

        ' The lock is released and the wait cursor reset on every path, including when no
        ' connection was opened.
        ReportHelpers.LockWindowUpdate(0)
        Cursor.Current = System.Windows.Forms.Cursors.Default

    End Sub



#End Region

End Class
End Namespace
