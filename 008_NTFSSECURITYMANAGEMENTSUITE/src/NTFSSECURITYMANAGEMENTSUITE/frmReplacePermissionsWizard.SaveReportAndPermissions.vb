' Saves the replace-permissions wizard's choices to the Permission Manager database and reads
' settings back from the database and from form controls. Each save routine first deletes the rows
' for the task name. It then opens a connection and an empty recordset and appends new rows. Every
' step checks ADConnectionManager.BackEndDatabase to choose between ADODB on an Access file and
' the Ex helper routines on SQL Server. That same check picks the table names, where SQL Server
' names carry a prefix, and the close helpers, so each open branch must stay paired with its
' matching close branch. When a save fails, CloseOpenHandles releases whatever was opened, and the
' getter functions return plain strings or Integer-keyed dictionaries.
Imports System.Data.SqlClient
Imports NtfsSecurityReports

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmReplacePermissionsWizard
    Inherits Form

    ''' <summary>
    ''' Stores one summary row for the task in the replace-search reports table, replacing any
    ''' earlier row with the same TaskName. The three Booleans are written as "Y" or "N" text flags;
    ''' for example, blnLocalgroup True with blnGlobalGroup False gives LocalGroup "Y" and
    ''' GlobalGroup "N".
    ''' </summary>
    Private Sub SaveReportDetails(ByVal strTaskName As String, ByVal strDescription As String,
                                  ByVal strType As String, ByVal strConnectionProfile As String,
                                  ByVal blnUserGroups As Boolean, ByVal strShareProfile As String, ByVal blnLocalgroup As Boolean,
                                  ByVal blnGlobalGroup As Boolean)
        ' CreateApp holds the connection and AddApp the recordset; both start as Nothing so
        ' CloseOpenHandles can tell what was opened when the Catch runs.
        Dim CreateApp As Object = Nothing
        Dim AddApp As Object = Nothing
        Dim ADLogWrite As Boolean = False
        Dim rs As Boolean = False
        Try

            ' The delete runs before the connection is opened, so if the open later fails, the
            ' task is left with no report row at all.
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ReportHelpers.DeleteTableRows("tblReplaceSearchReports", StartupModule.GObj_DataHandler.DbName("Permission Manager"),
                "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName))
                CreateApp = CreateObject("ADODB.Connection")
                ADLogWrite = ReportHelpers.OpenConnection(CreateApp, StartupModule.GObj_DataHandler.DbName("Permission Manager"))
            Else
                ReportHelpers.ZapSQLTable("[PermissionManagertblReplaceSearchReports]", StartupModule.GObj_DataHandler.SingleSQLDbName("Permission Manager"),
                "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName))
                ' On SQL Server the helper receives CreateApp still set to Nothing and sets up the
                ' connection itself, so this branch has no CreateObject call.
                ADLogWrite = ReportHelpers.OpenDBConnectionEx(CreateApp, StartupModule.GObj_DataHandler.SingleSQLDbName("Permission Manager"))
            End If
            If ADLogWrite Then
                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    AddApp = CreateObject("ADODB.Recordset")
                    ' The filter 1=2 matches no rows, which gives an empty recordset that still
                    ' carries the table's columns, so AddNew can append without loading existing
                    ' data.
                    rs = ReportHelpers.OpenRecordSet(AddApp, "Select * from [tblReplaceSearchReports] where 1=2",
                                          CreateApp, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic)
                Else
                    rs = NTFSSecurityManagementSuiteCommon.mGlob.OpenRecordsetEx(CreateApp, AddApp,
                                          "Select * from [PermissionManagertblReplaceSearchReports] where 1=2")
                End If
                If rs Then
                    Err.Clear()
                    If Err.Number = 0 Then
                        ' Column names must match the table exactly; a missing column raises an
                        ' error that goes to the Catch, where CloseOpenHandles cancels the pending
                        ' row.
                        AddApp.AddNew()
                        AddApp("TaskName") = strTaskName
                        AddApp("Description") = strDescription
                        AddApp("TYPE") = strType
                        AddApp("UserProfile") = strConnectionProfile
                        AddApp("User") = IIf(blnUserGroups, "Y", "N")
                        AddApp("ShareProfile") = strShareProfile
                        AddApp("LocalGroup") = IIf(blnLocalgroup, "Y", "N")
                        AddApp("GlobalGroup") = IIf(blnGlobalGroup, "Y", "N")
                        AddApp.Update()
                    End If
                    ' The recordset is closed with the helper for the same backend it was opened
                    ' with, keeping each open and close pair on one backend.
                    If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        ReportHelpers.CloseRecordset(AddApp, True)
                    Else
                        ReportHelpers.CloseRecordsetEx(AddApp)
                    End If
                End If
                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseConnection(CreateApp)
                Else
                    ReportHelpers.CloseDBConnectionEx(CreateApp)
                End If
            End If
        Catch ex As Exception
            ' Err.Number and Err.Description carry the caught exception's details, so the log
            ' records the same failure the Catch received.
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmReplacePermissionWizard", "SaveReportDetails")
            CloseOpenHandles(AddApp, CreateApp)
        End Try

    End Sub

    ''' <summary>
    ''' Saves one row holding the apply-onto choice and whether inheritance is enabled, replacing
    ''' earlier rows for the task. Both ByRef parameters are only read here; Mode gets "Y" when
    ''' blnIsInheritanceEnabled is True and "N" otherwise.
    ''' </summary>
    Private Sub SaveSelectedApplyontoOption(ByVal strTaskName As String, ByRef strName As String, ByRef blnIsInheritanceEnabled As Boolean)
        Dim strMode As String
        Dim CreateApp As Object = Nothing
        Dim AddApp As Object = Nothing
        Dim ADLogWrite As Boolean = False
        Dim rs As Boolean = False
        strMode = String.Empty
        Try

            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ReportHelpers.DeleteTableRows("tblReplaceSelectedApplyontoOption", StartupModule.GObj_DataHandler.DbName("Permission Manager"),
                "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName))
                CreateApp = CreateObject("ADODB.Connection")
                ADLogWrite = ReportHelpers.OpenConnection(CreateApp, StartupModule.GObj_DataHandler.DbName("Permission Manager"))
            Else
                ' SQL Server table names carry the PermissionManager prefix while the Access file
                ' uses the bare name; the same pair of names appears in the recordset query below.
                ReportHelpers.ZapSQLTable("[PermissionManagertblReplaceSelectedApplyontoOption]", StartupModule.GObj_DataHandler.SingleSQLDbName("Permission Manager"),
                "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName))
                ADLogWrite = ReportHelpers.OpenDBConnectionEx(CreateApp, StartupModule.GObj_DataHandler.SingleSQLDbName("Permission Manager"))
            End If
            If ADLogWrite Then
                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    AddApp = CreateObject("ADODB.Recordset")
                    rs = ReportHelpers.OpenRecordSet(AddApp, "Select * from [tblReplaceSelectedApplyontoOption] where 1=2",
                                          CreateApp, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic)
                Else
                    rs = NTFSSecurityManagementSuiteCommon.mGlob.OpenRecordsetEx(CreateApp, AddApp,
                                          "Select * from [PermissionManagertblReplaceSelectedApplyontoOption] where 1=2")
                End If
                ' rs is False when the empty recordset could not be opened; in that case no row is
                ' added, but the connection is still closed below.
                If rs Then
                    strMode = IIf(blnIsInheritanceEnabled, "Y", "N")
                    Err.Clear()
                    If Err.Number = 0 Then
                        AddApp.AddNew()
                        AddApp("TaskName") = strTaskName
                        AddApp("Name") = strName
                        AddApp("Mode") = strMode
                        AddApp.Update()
                    End If
                    If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        ReportHelpers.CloseRecordset(AddApp, True)
                    Else
                        ReportHelpers.CloseRecordsetEx(AddApp)
                    End If
                End If
                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseConnection(CreateApp)
                Else
                    ReportHelpers.CloseDBConnectionEx(CreateApp)
                End If
            End If
        Catch ex As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmReplacePermissionWizard", "SaveSelectedApplyontoOption")
            CloseOpenHandles(AddApp, CreateApp)
        End Try
    End Sub

    ''' <summary>
    ''' Clears the task's old rows, then writes one row per entry of ApplyPermissionList under the
    ''' task name. With an empty list the old rows are still removed and nothing is inserted; for
    ''' example, three list entries give three rows that share the same TaskName.
    ''' </summary>
    Private Sub SaveSelectedPermissions(ByVal strTaskName As String)
        Dim CreateApp As Object = Nothing
        Dim AddApp As Object = Nothing
        Dim ADLogWrite As Boolean = False
        Dim rs As Boolean = False
        Dim Item As String
        Try

            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ReportHelpers.DeleteTableRows("tblReplaceSelectedPermissions", StartupModule.GObj_DataHandler.DbName("Permission Manager"),
                "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName))
                CreateApp = CreateObject("ADODB.Connection")
                ADLogWrite = ReportHelpers.OpenConnection(CreateApp, StartupModule.GObj_DataHandler.DbName("Permission Manager"))
            Else
                ReportHelpers.ZapSQLTable("[PermissionManagertblReplaceSelectedPermissions]", StartupModule.GObj_DataHandler.SingleSQLDbName("Permission Manager"),
                "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName))
                ADLogWrite = ReportHelpers.OpenDBConnectionEx(CreateApp, StartupModule.GObj_DataHandler.SingleSQLDbName("Permission Manager"))
            End If
            If ADLogWrite Then
                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    AddApp = CreateObject("ADODB.Recordset")
                    rs = ReportHelpers.OpenRecordSet(AddApp, "Select * from [tblReplaceSelectedPermissions] where 1=2",
                                          CreateApp, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic)
                Else
                    rs = NTFSSecurityManagementSuiteCommon.mGlob.OpenRecordsetEx(CreateApp, AddApp,
                                          "Select * from [PermissionManagertblReplaceSelectedPermissions] where 1=2")
                End If
                If rs Then
                    ' All rows go through the same open recordset, each AddNew followed by Update,
                    ' so one connection serves the whole list.
                    For Each Item In ApplyPermissionList
                        If Err.Number = 0 Then
                            AddApp.AddNew()
                            AddApp("TaskName") = strTaskName
                            AddApp("Name") = Item
                            AddApp.Update()
                        End If
                    Next
                    If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        ReportHelpers.CloseRecordset(AddApp, True)
                    Else
                        ReportHelpers.CloseRecordsetEx(AddApp)
                    End If
                End If
                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseConnection(CreateApp)
                Else
                    ReportHelpers.CloseDBConnectionEx(CreateApp)
                End If
            End If
        Catch ex As Exception
            ' With an optimistic, non-batch lock each Update writes its row at once, so rows
            ' updated before a failure stay in the table while CloseOpenHandles cancels any
            ' half-filled one.
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmReplacePermissionWizard", "SaveSelectedAdvancedPermissions")
            CloseOpenHandles(AddApp, CreateApp)
        End Try

    End Sub

    ''' <summary>
    ''' Scans the tree's top-level nodes and sorts each checked node's text into BasicPermissions or
    ''' AdvancedPermissions by its first letter, ignoring case. Text starting with "b" goes to the
    ''' basic list, text starting with "a" goes to the advanced list, and anything else is skipped.
    ''' The Contains checks keep each text in a list only once. Returns True when at least one
    ''' top-level node is checked.
    ''' </summary>
    Private Function CollectCheckedPermissions(ByRef objTreeView As TreeView) As Boolean
        Dim blnGetNode As Boolean
        blnGetNode = False
        For Each objBasicNode As TreeNode In objTreeView.Nodes
            If objBasicNode.Checked Then
                blnGetNode = True
                Dim strCode As String = objBasicNode.Text
                If (strCode.StartsWith("b", StringComparison.InvariantCultureIgnoreCase)) Then
                    If Not BasicPermissions.Contains(strCode) Then
                        BasicPermissions.Add(strCode)
                    End If
                ElseIf (strCode.StartsWith("a", StringComparison.InvariantCultureIgnoreCase)) Then
                    If Not AdvancedPermissions.Contains(strCode) Then
                        AdvancedPermissions.Add(strCode)
                    End If
                End If
            End If
            ' Every top-level node, checked or not, is passed with the current flag to the
            ' two-argument overload, so the flag handed down already reflects the checked nodes
            ' seen so far.
            CollectCheckedPermissions(objBasicNode, blnGetNode)
        Next
        Return blnGetNode
    End Function

    ''' <summary>
    ''' Reads the companion selection form and returns a one-entry dictionary keyed by source: key 0
    ''' holds the directory path when Domains is chosen, and key 1 holds the profile name when
    ''' Profile is chosen. The dictionary is empty when neither option is chosen or the placeholder
    ''' profile is still selected.
    ''' </summary>
    Public Function GetInputsFromUserListServerSelection(ByRef objfrmUserSel As frmUserListServerSelection) As Dictionary(Of Integer, String)
        Dim Dict_Return As New Dictionary(Of Integer, String)
        Try
            If (objfrmUserSel.DomainsRadioButton.Checked) Then 'Domains
                Dim ActiveDirectoryPath As String = String.Empty
                ' The path is the text of the first child under the node keyed "dc"; if that node
                ' or its child is missing, the access throws and the Catch returns the empty
                ' dictionary.
                ActiveDirectoryPath = objfrmUserSel.tvwSelected.Nodes("dc").FirstNode.Text
                Dict_Return.Add(0, ActiveDirectoryPath)
            ElseIf (objfrmUserSel.ProfileRadioButton.Checked) Then
                ' With no profile selected, SelectedItem is Nothing and ToString throws, so the
                ' Catch logs the error and the dictionary comes back empty.
                If objfrmUserSel.ProfileComboBox.SelectedItem.ToString() <> "--Select a Profile--" Then
                    Dict_Return.Add(1, (objfrmUserSel.ProfileComboBox.Text))
                End If
            End If
        Catch ex As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmReplacePermissionWizard", "GetInputsFromUserListServerSelection")
        End Try
        Return Dict_Return
    End Function

    ''' <summary>
    ''' Wraps LoadSelectedProfileForObjectEnum for the given report so callers get the same
    ''' Integer-keyed dictionary shape as GetInputsFromUserListServerSelection, with the mode as the
    ''' key and the loaded text as its value.
    ''' </summary>
    Public Function GetPrincipalSelectionInputs(ByVal strReportName As String) As Dictionary(Of Integer, String)
        Dim Dict_Return As New Dictionary(Of Integer, String)
        Dim intMode As Integer = 0
        Dim strValue As String = String.Empty
        Try
            LoadSelectedProfileForObjectEnum(intMode, strReportName, "Reports-Enumeration-UserGroups", strValue)
            ' Exactly one entry is added, so a caller can read its single key to learn which
            ' source the report used.
            Dict_Return.Add(intMode, strValue)
        Catch ex As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmReplacePermissionWizard", "GetPrincipalSelectionInputs")
        End Try

        Return Dict_Return
    End Function

    ''' <summary>
    ''' Loads the three level options for one report task and returns them through the ByRef flags;
    ''' a stored "Y" becomes True and any other value becomes False. Only
    ''' blnHideIdenticalPermissions is reset first, so when no row matches, blnIncludeFiles and
    ''' blnExactpermissions keep the values the caller passed in.
    ''' </summary>
    Public Sub GetSearchPermReportLevelOptions(ByVal strDBFullPath As String, ByVal strReportID As String,
                                               ByRef blnHideIdenticalPermissions As Boolean,
                                               ByRef blnIncludeFiles As Boolean, ByRef blnExactpermissions As Boolean)
        ' Any runtime error jumps to Cleanup, and normal completion also falls through to Cleanup,
        ' so the release code runs in both cases.
        On Error GoTo Cleanup
        Dim CreateApp As Object = Nothing
        Dim AddApp As Object = Nothing
        Dim objSqlConnection As New SqlConnection
        Dim cmdSQLCommand As SqlCommand

        blnHideIdenticalPermissions = False


        If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            CreateApp = CreateObject("ADODB.Connection")
            AddApp = CreateObject("ADODB.Recordset")
            If ReportHelpers.OpenConnection(CreateApp, strDBFullPath) Then
                ' Read-only, forward-only access is used because the routine reads at most the
                ' first matching row.
                If ReportHelpers.OpenRecordSet(AddApp,
                               "SELECT * FROM [tblFolderPermReportLevelOptions] " &
                               "WHERE [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strReportID), CreateApp,
                               ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockReadOnly) Then
                    ' EOF straight after opening means no row has this TaskName, so the flags keep
                    ' the values described above.
                    If Not (AddApp.EOF) Then
                        blnHideIdenticalPermissions = IIf(AddApp("Hide Identical Permissions").Value = "Y", True, False)
                        blnIncludeFiles = IIf(AddApp("Include Files").Value = "Y", True, False)
                        blnExactpermissions = IIf(AddApp("Show Exact Permissions").Value = "Y", True, False)
                    End If
                    ReportHelpers.CloseRecordset(AddApp, True)
                End If
                ReportHelpers.CloseConnection(CreateApp)
            End If
        ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            If ReportHelpers.OpenDBConnectionEx(CreateApp, strDBFullPath) Then
                ' On SQL Server this table name uses the PowerSearch prefix, not the
                ' PermissionManager prefix used by the save routines.
                If NTFSSecurityManagementSuiteCommon.mGlob.OpenRecordsetEx(CreateApp, AddApp,
                               "SELECT * FROM [PowerSearchtblFolderPermReportLevelOptions] " &
                               "WHERE [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strReportID)) Then

                    If Not (AddApp.EOF) Then
                        blnHideIdenticalPermissions = IIf(AddApp("Hide Identical Permissions").Value = "Y", True, False)
                        blnIncludeFiles = IIf(AddApp("Include Files").Value = "Y", True, False)
                        blnExactpermissions = IIf(AddApp("Show Exact Permissions").Value = "Y", True, False)
                    End If
                    ReportHelpers.CloseRecordsetEx(AddApp)
                End If
                ReportHelpers.CloseDBConnectionEx(CreateApp)
            End If
        End If
Cleanup:
        ' Cleanup repeats the backend check so that a jump from an error in either branch releases
        ' the handles with the matching method.
        If (NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then

            If (Not (AddApp Is Nothing)) Then
                ' An ADO State of zero means closed, so only objects that are still open are
                ' closed here.
                If (AddApp.State) Then
                    AddApp.Close()
                End If
            End If

            If (Not (CreateApp Is Nothing)) Then
                If (CreateApp.State) Then
                    CreateApp.Close()
                End If
            End If
            CreateApp = Nothing
            AddApp = Nothing

        ElseIf (NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer) Then

            ReportHelpers.CloseRecordsetEx(AddApp)
            If Not (CreateApp Is Nothing) Then ReportHelpers.CloseDBConnectionEx(CreateApp)
            cmdSQLCommand = Nothing
            objSqlConnection = Nothing

        End If
    End Sub

    ''' <summary>
    ''' Returns the caption of whichever of Deny or Allow is checked, with the "&amp;" access-key
    ''' marker removed; for example, "&amp;Deny" becomes "Deny". Returns String.Empty when neither
    ''' is checked.
    ''' </summary>
    Public Function GetSelectedAceType() As String
        Dim srtVal As String = String.Empty
        Try
            ' Deny is tested first, so it takes precedence over Allow.
            If DenyRadioButton.Checked Then
                srtVal = DenyRadioButton.Text.Replace("&", "")
            ElseIf AllowRadioButton.Checked Then
                srtVal = AllowRadioButton.Text.Replace("&", "")
            End If
        Catch ex As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmReplacePermissionWizard", "GetSelectedAceType")
        End Try

        Return srtVal
    End Function

    ''' <summary>
    ''' Returns the principal combo box text only when Replace All is chosen; otherwise it returns
    ''' String.Empty.
    ''' </summary>
    Public Function GetSelectedApplyonto() As String
        Dim objSelectedApplyonto As String = String.Empty
        Try
            If ReplaceAllRadioButton.Checked Then
                ' A case-insensitive match for the literal is returned in its exact spelling, so
                ' "this folder, subfolders and files" comes back as "This folder, subfolders and
                ' files"; any other text is returned unchanged.
                If Not String.Equals(PrincipalComboBox.Text.ToString(), "This folder, subfolders and files", StringComparison.InvariantCultureIgnoreCase) Then
                    objSelectedApplyonto = PrincipalComboBox.Text.ToString()
                Else
                    objSelectedApplyonto = "This folder, subfolders and files"
                End If
            End If
        Catch ex As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmReplacePermissionWizard", "GetSelectedApplyonto")
        End Try
        Return objSelectedApplyonto
    End Function

    ''' <summary>
    ''' Releases the recordset and connection after a failed save, using the same backend check as
    ''' the openers. Both parameters are ByRef and set to Nothing at the end, so the caller's
    ''' variables are cleared too.
    ''' </summary>
    Private Sub CloseOpenHandles(ByRef AddApp As Object, ByRef CreateApp As Object)
        ' Runs inside a Catch, so a failing close must not throw out of it.
        On Error Resume Next
        If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            If Not (AddApp Is Nothing) Then
                If (AddApp.State) Then
                    ' A nonzero EditMode means an AddNew or edit is still pending; CancelUpdate
                    ' discards it before the recordset is closed.
                    If (AddApp.EditMode <> 0) Then AddApp.CancelUpdate()
                    AddApp.Close()
                End If
            End If
            If Not (CreateApp Is Nothing) Then
                If (CreateApp.State) Then CreateApp.Close()
            End If
        Else
            ' On SQL Server the recordset helper is called whether or not AddApp was assigned,
            ' while the connection helper runs only when CreateApp is set.
            ReportHelpers.CloseRecordsetEx(AddApp)
            If Not (CreateApp Is Nothing) Then ReportHelpers.CloseDBConnectionEx(CreateApp)
        End If
        AddApp = Nothing
        CreateApp = Nothing
    End Sub

End Class
End Namespace
