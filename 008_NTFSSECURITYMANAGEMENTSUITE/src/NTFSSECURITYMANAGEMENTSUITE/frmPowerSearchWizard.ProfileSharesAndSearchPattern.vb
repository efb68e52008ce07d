' Manages share selection and sub-folder search patterns for the power search wizard form.
' Choosing a saved scan profile loads its share list into _profileShares and starts the status
' updater's "AddProfileShares" process. AddSharesFromProfile checks each share path, looks up the
' domain of its computer, confirms the path exists and adds a row for it. RemoveListItem removes
' shares from a list view and also removes them from the _selectedShares collection, which tracks
' the same entries. Search patterns are held as two string lists, start and end, which the pattern
' dialog edits and which are saved to and read from a per-task table in either an Access or a SQL
' back end. Methods with a Try block log failures through WriteToLog and do not raise them.
Imports NTFSSecurityManagementSuiteCommon
Imports Pelvera.Windows.Application.UI
Imports System.IO
Imports NtfsSecurityReports

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmPowerSearchWizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Adds one account row per distinct user name. The target grid depends on ACEOption, not on
    ''' the grid passed in: "DACL" goes to GridAccountList, and any other value goes to
    ''' GridSearchResults.
    ''' </summary>
    Private Sub AddCollectedUsersToListview(ByRef objListView As DataGridView, ByRef UserName As String, ByRef userDomain As String, ByVal folderName As String)
        Try
            If Me.ACEOption = "DACL" Then
                ' A row is added only when ListItemPresentBR does not find UserName in the grid.
                ' The match is on the name alone, so the same name under a different domain is not
                ' added again.
                If ReportHelpers.ListItemPresentBR(GridAccountList, UserName) = False Then
                    AddAccountRow(GridAccountList, UserName, userDomain, folderName)
                End If
            Else
                If ReportHelpers.ListItemPresentBR(GridSearchResults, UserName) = False Then
                    AddAccountRow(GridSearchResults, UserName, userDomain, folderName)
                End If
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "AddCollectedUsersToListview")
        End Try
    End Sub
    ''' <summary>
    ''' Removes every selected item from the list view, then selects a nearby item so the user can
    ''' keep removing entries with the keyboard or button.
    ''' </summary>
    Public Sub RemoveListItem(ByRef lvFolder As ListView)
        ' Holds the index of the last item removed. If nothing was selected, it stays at its
        ' default of 0.
        Dim ndx As Integer
        Try

            If lvFolder.SelectedItems.Count > 0 Then
                For Each lvItem As ListViewItem In lvFolder.SelectedItems
                    ndx = lvItem.Index
                    lvFolder.Items.Remove(lvItem)
                    ' _selectedShares is a VB Collection whose keys are the item texts, so
                    ' removing by text drops the matching share. The guard avoids calling Remove
                    ' on a collection that is Nothing or empty.
                    If IsNothing(_selectedShares) = False AndAlso _selectedShares.Count > 0 Then
                        _selectedShares.Remove(lvItem.Text)
                    End If
                Next
            End If

            If lvFolder.Items.Count > 0 Then
                ' Selects the item just before the last removed position. For example, removing
                ' index 3 from five items leaves four, and index 2 is then selected. Removing
                ' index 0 selects the new first item.
                If ndx <> -1 Then
                    If ndx > lvFolder.Items.Count Then
                        lvFolder.Items(ndx).Selected = True
                    ElseIf ndx > 0 Then
                        lvFolder.Items(ndx - 1).Selected = True
                    ElseIf ndx = 0 Then
                        lvFolder.Items(0).Selected = True
                    Else
                        lvFolder.Items(lvFolder.Items.Count - 1).Selected = True
                    End If
                Else
                    lvFolder.Items(lvFolder.Items.Count - 1).Selected = True
                End If
            End If
            ' Save is enabled only while GridFolderList has rows, whichever list view was passed
            ' in.
            SaveButton.Enabled = (GridFolderList.Rows.Count > 0)
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "RemoveListItem")
            ' If the selection logic throws, the last remaining item is selected so the view still
            ' has a selection.
            If lvFolder.Items.Count > 0 Then
                lvFolder.Items(lvFolder.Items.Count - 1).Selected = True
            End If
        End Try
    End Sub
    Private Sub ShowUserProfileTip(sender As Object, e As EventArgs) Handles RemoveButton.Click
        ReportHelpers.ShowTipForUserProfile(TipToolTip, AccountComboBox, AccountComboBox)
    End Sub
    ''' <summary>
    ''' Switches the wizard between DACL and SACL mode. Each mode brings its own panel to the front
    ''' and sets _reportKey. Any ACEOption value other than "DACL" or "SACL" leaves both the panels
    ''' and the key unchanged.
    ''' </summary>
    Private Sub OnAceOptionChanged(sender As Object, e As EventArgs)
        Try
            If Me.ACEOption = "DACL" Then
                FilterPanel.SendToBack()
                SummaryPanel.BringToFront()
                _reportKey = "Report255"
            ElseIf Me.ACEOption = "SACL" Then
                SummaryPanel.SendToBack()
                FilterPanel.BringToFront()
                _reportKey = "Report256"
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "optDACL_CheckedChanged")
        End Try
    End Sub
    Private Sub ShowSavedProfileTip(sender As Object, e As EventArgs) Handles ScanButton.Click
        ReportHelpers.ShowTipForUserProfile(TipToolTip, ScopeComboBox, ScopeComboBox)
    End Sub
    ''' <summary>
    ''' Runs when a saved profile is picked. The "--Select a Profile--" placeholder and empty text
    ''' do not load anything, but button states are refreshed in every case.
    ''' </summary>
    Private Sub LoadSavedProfileShares(sender As Object, e As EventArgs) Handles ScopeComboBox.SelectedIndexChanged
        Dim ProfileDetails As Collections.Generic.List(Of ShareDomainWrapper) = New Collections.Generic.List(Of ShareDomainWrapper)
        Try
            If ScopeComboBox.Items.Count > 0 Then
                If ScopeComboBox.Text.ToString() <> "--Select a Profile--" Then
                    If ScopeComboBox.Text.ToString() <> "" Then
                        ' GetSavedShareFolders fills ProfileDetails with the shares stored under
                        ' the chosen profile name. The list is then kept in _profileShares for the
                        ' background "AddProfileShares" process started on the next line.
                        ReportHelpers.GetSavedShareFolders(ScopeComboBox.Text, ProfileDetails)
                        _profileShares = ProfileDetails
                        objStatusUpdater.StartProcess(Nothing, "AddProfileShares", Nothing)
                    End If
                End If
            End If
            UpdateButtonStates()
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "cboSavedUserProfiiles")
        End Try
    End Sub

    ''' <summary>
    ''' Adds each valid, reachable share from a profile to objListView. Shares already in
    ''' GridFolderList are skipped. A share is also skipped if its computer's domain lookup has
    ''' failed earlier in this call. Each rejected share gets its own message box, and the loop
    ''' moves on to the next share.
    ''' </summary>
    Public Sub AddSharesFromProfile(ByRef objListView As DataGridView, dctUserAccounts As System.Collections.Generic.List(Of ShareDomainWrapper))
        ' Despite its name, this list only collects computers whose domain lookup failed. Later
        ' shares on those computers are skipped without another message. A successful lookup is
        ' not recorded, so the next share on the same computer is looked up again.
        Dim ComputersAlreadyValidated As Generic.List(Of String)
        Dim strShare As String
        Dim strErrMsg As String
        Dim strDomain As String
        Try
            Dim strComputerNAme As String = String.Empty
            Dim arrvalues As Object = Nothing
            Dim strError As String = String.Empty
            ComputersAlreadyValidated = New Generic.List(Of String)

            If dctUserAccounts.Count > 0 Then
                For Each lvu As ShareDomainWrapper In dctUserAccounts
                    objStatusUpdater.OnProcessStatusUpdate("Loading shares from the Scan profile")
                    strShare = lvu.SharePath
                    ' Removes one trailing backslash before validating and comparing. For example,
                    ' "\\srv\data\" becomes "\\srv\data". The row added later still uses the
                    ' untrimmed lvu.SharePath.
                    If Strings.Right(strShare, 1) = "\" Then
                        strShare = Mid$(strShare, 1, Len(strShare) - 1)
                    End If


                    If ReportHelpers.IsValidUNCPath(strShare) Then

                        If ReportHelpers.ListItemPresentBR(GridFolderList, strShare) = True Then
                            Continue For
                        End If
                        strDomain = String.Empty
                        strErrMsg = String.Empty
                        ' This lookup block runs only when GB_FullVersion is False. The identical
                        ' block after it runs in every edition.
                        If mGlob.GB_FullVersion = False Then
                            If NTFSSecurityManagementSuiteCommon.mGlob.GetComputerNameFromUncPath(strShare, strComputerNAme) = True Then
                                If ComputersAlreadyValidated.Contains(strComputerNAme) = False Then
                                    If NTFSSecurityManagementSuiteCommon.mGlob.GetComputerDomainName(strComputerNAme, Nothing, Nothing, True, Me.Handle.ToInt32, strDomain, strErrMsg, arrvalues) = False Then
                                        strError = "An unknown error occurred."
                                        If IsNothing(arrvalues) = False Then
                                            ' When the lookup fails and returns details, the
                                            ' second element of arrvalues is shown as the error
                                            ' text. Otherwise the generic message is kept.
                                            strError = CStr(arrvalues(1))
                                            arrvalues = Nothing
                                        End If
                                        MsgBox("Unable to determine domain name to which the computer belongs." &
                               vbNewLine & vbNewLine & "The following error occurred while connecting to " & Trim(strComputerNAme) & ":" & vbNewLine & strError, MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                                        ' Resets the profile box to its placeholder text after a
                                        ' failed lookup.
                                        Me.ScopeComboBox.Text = "--Select a Profile--"
                                        ComputersAlreadyValidated.Add(strComputerNAme)
                                        Continue For
                                    Else
                                        ' A lookup can succeed but return no domain. That share is
                                        ' then skipped, but the computer is not added to the
                                        ' failed list.
                                        If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strDomain) = True Then
                                            MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                                            Me.ScopeComboBox.Text = "--Select a Profile--"
                                            Continue For
                                        End If
                                    End If
                                End If
                            End If
                        End If
                        If NTFSSecurityManagementSuiteCommon.mGlob.GetComputerNameFromUncPath(strShare, strComputerNAme) = True Then
                            If ComputersAlreadyValidated.Contains(strComputerNAme) = False Then
                                If NTFSSecurityManagementSuiteCommon.mGlob.GetComputerDomainName(strComputerNAme, Nothing, Nothing, True, Me.Handle.ToInt32, strDomain, strErrMsg, arrvalues) = False Then
                                    strError = "An unknown error occurred."
                                    If IsNothing(arrvalues) = False Then
                                        strError = CStr(arrvalues(1))
                                        arrvalues = Nothing
                                    End If
                                    MsgBox("Unable to determine domain name to which the computer belongs." &
                            vbNewLine & vbNewLine & "The following error occurred while connecting to " & Trim(strComputerNAme) & ":" & vbNewLine & strError, MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                                    Me.ScopeComboBox.Text = "--Select a Profile--"
                                    ComputersAlreadyValidated.Add(strComputerNAme)
                                    Continue For
                                Else
                                    If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strDomain) = True Then
                                        MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                                        Me.ScopeComboBox.Text = "--Select a Profile--"
                                        Continue For
                                    End If
                                End If
                            End If
                        End If

                        ' Only shares whose computer is not in the failed list get as far as the
                        ' existence check.
                        If ComputersAlreadyValidated.Contains(strComputerNAme) = False Then
                            ' Creates the shared key collection on first use, so AddShareRow
                            ' always receives a collection it can add to.
                            If IsNothing(_selectedShares) = True Then
                                _selectedShares = New Collection
                            End If
                            ' A path is accepted if it exists as either a directory or a file.
                            If Directory.Exists(strShare) = False And File.Exists(strShare) = False Then
                                MsgBox("Unable to access """ & strShare & """", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                                Continue For

                            Else
                                ' The row takes its domain from the profile entry
                                ' (lvu.DomainName), not from the domain the lookup just returned.
                                AddShareRow(objListView, lvu.SharePath, _selectedShares, lvu.DomainName)
                            End If

                        End If
                    Else
                        ' Paths that IsValidUNCPath rejects are reported by their trimmed form and
                        ' skipped.
                        MsgBox("The share/folder UNC path """ & strShare & """ is incorrect.", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                        Continue For
                    End If
                Next
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "AddSharesFromProfile")
        End Try

    End Sub


    ''' <summary>
    ''' Fills the profile combo box before calling the base OnLoad, which raises the Load event, so
    ''' Load handlers already see the saved profiles.
    ''' </summary>
    Protected Overrides Sub OnLoad(e As EventArgs)
        Call ReportHelpers.LoadSavedShareProfiles(Me.ScopeComboBox)
        MyBase.OnLoad(e)
    End Sub


    Private Sub HandleNoOp2(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LocationChanged

    End Sub

    ''' <summary>
    ''' Opens the folder search pattern dialog with the current start and end lists filled in. When
    ''' the dialog closes, the form takes back whatever lists the dialog holds.
    ''' </summary>
    Private Sub OpenSearchPatternDialog(sender As Object, e As EventArgs) Handles ExportButton.Click
        Try
            Dim FolderSearchPattern As frmFolderSearchPattern
            FolderSearchPattern = Nothing
            FolderSearchPattern = New frmFolderSearchPattern
            FolderSearchPattern.DescriptionLabel.Text = "Enter search criteria to exclude sub-folders"

            ' For a loaded search, patterns saved under SearchReportName are merged into the
            ' current lists. Only new, non-blank values are appended, so entries already present
            ' are kept and not duplicated. Both lists must already exist, or the Count checks
            ' below throw and the dialog is not shown.
            If Me.IsSearchLoaded = True Then
                GetSelectedFolderSearchOptions(Me.SearchReportName, Me.SearchStartStringlist, Me.SearchEndStringlist)
            End If
            If SearchStartStringlist.Count <> 0 Then
                For Each strstart As String In SearchStartStringlist
                    ' Blank or whitespace-only entries are not shown. A list holding only blanks
                    ' therefore leaves its text box and buttons at their designer state, because
                    ' the Count = 0 checks below do not apply to it.
                    If String.IsNullOrWhiteSpace(strstart.Trim) = False Then
                        FolderSearchPattern.StartTextBox.Enabled = True
                        FolderSearchPattern.StartListView.Items.Add(strstart)
                        FolderSearchPattern.btnRemove.Enabled = True
                        FolderSearchPattern.btnReset.Enabled = True
                    End If
                Next
            End If
            If SearchEndStringlist.Count <> 0 Then
                For Each strEnd As String In SearchEndStringlist
                    If String.IsNullOrWhiteSpace(strEnd.Trim) = False Then
                        FolderSearchPattern.EndTextBox.Enabled = True
                        FolderSearchPattern.EndListView.Items.Add(strEnd)
                        FolderSearchPattern.btnEndRemove.Enabled = True
                        FolderSearchPattern.btnEndReset.Enabled = True
                    End If
                Next
            End If
            ' With no start patterns there is nothing to remove or reset, so those buttons are
            ' disabled. The end-pattern buttons follow the same rule.
            If SearchStartStringlist.Count = 0 Then
                FolderSearchPattern.btnRemove.Enabled = False
                FolderSearchPattern.btnReset.Enabled = False
            End If
            If SearchEndStringlist.Count = 0 Then
                FolderSearchPattern.btnEndRemove.Enabled = False
                FolderSearchPattern.btnEndReset.Enabled = False
            End If


            ' ShowDialog blocks until the dialog closes. The lists are then replaced with the
            ' dialog's lists however it was closed, and before the dialog is disposed.
            FolderSearchPattern.ShowDialog()
            Me.SearchStartStringlist = FolderSearchPattern.SearchStartStringList
            Me.SearchEndStringlist = FolderSearchPattern.SearchEndStringList


            FolderSearchPattern.Dispose()
            FolderSearchPattern = Nothing
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "btnSearchPattern_Click")
        End Try

    End Sub
    ''' <summary>
    ''' Replaces all saved patterns for strTaskName. Existing rows for the task are deleted first,
    ''' and then each pattern is written as its own row. The Access and SQL back ends use different
    ''' table names and helpers but follow the same steps.
    ''' </summary>
    Private Sub SaveFolderSearchOptions(ByVal strTaskName As String, ByVal SearchStartStringlist As List(Of String), ByVal SearchEndStringlist As List(Of String))
        Dim CnSavePowerSearchFolderSearchoption As Object
        Dim rsSavePowerSearchFolderSearchoption As Object
        Dim IsWbkQueryOpen As Boolean
        Dim IsConnectionOpen As Boolean
        Dim strStartString As String
        Dim strEndSting As String
        Try
            CnSavePowerSearchFolderSearchoption = Nothing
            rsSavePowerSearchFolderSearchoption = Nothing
            IsConnectionOpen = False
            IsWbkQueryOpen = False
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ' Rows are matched on TaskName, which is quoted by mGlob.Quotes. The SQL branch
                ' builds the table name from the GetSQLTablesName prefix plus a fixed suffix.
                Call ReportHelpers.DeleteTableRows("tblPowerSearchFolderSearchoption", StartupModule.GObj_DataHandler.DbName("Power Search"), "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName))
                CnSavePowerSearchFolderSearchoption = CreateObject("ADODB.Connection")
                IsConnectionOpen = ReportHelpers.OpenConnection(CnSavePowerSearchFolderSearchoption, StartupModule.GObj_DataHandler.DbName("Power Search"))
            Else
                Call ReportHelpers.ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName & "PowerSearchtblPowerSearchFolderSearchoption]", StartupModule.GObj_DataHandler.SingleSQLDbName("Power Search"), "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName))
                IsConnectionOpen = ReportHelpers.OpenDBConnectionEx(CnSavePowerSearchFolderSearchoption, StartupModule.GObj_DataHandler.SingleSQLDbName("Power Search"))
            End If

            If IsConnectionOpen Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    rsSavePowerSearchFolderSearchoption = CreateObject("ADODB.Recordset")
                    ' "where 1=2" returns no rows, which gives an empty recordset with the table's
                    ' columns so that AddNew can insert into it.
                    IsWbkQueryOpen = ReportHelpers.OpenRecordSet(rsSavePowerSearchFolderSearchoption, "Select * from [tblPowerSearchFolderSearchoption] where 1=2", CnSavePowerSearchFolderSearchoption, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic)
                Else
                    IsWbkQueryOpen = mGlob.OpenRecordsetEx(CnSavePowerSearchFolderSearchoption, rsSavePowerSearchFolderSearchoption, "Select * from [" & ADConnectionManager.GetSQLTablesName & "PowerSearchtblPowerSearchFolderSearchoption] where 1=2")
                End If
                If IsWbkQueryOpen Then
                    ' Each row sets either the start or the end column, never both. For example,
                    ' start patterns {"a","b"} and end pattern {"z"} produce three rows, and in
                    ' each row the column not set stays empty.
                    For Each strStartString In SearchStartStringlist
                        Err.Clear()
                        If Err.Number = 0 Then
                            rsSavePowerSearchFolderSearchoption.AddNew()
                            rsSavePowerSearchFolderSearchoption("TaskName") = strTaskName
                            rsSavePowerSearchFolderSearchoption("SearchStartString") = strStartString
                            rsSavePowerSearchFolderSearchoption.Update()
                        End If
                    Next
                    For Each strEndSting In SearchEndStringlist
                        Err.Clear()
                        If Err.Number = 0 Then
                            rsSavePowerSearchFolderSearchoption.AddNew()
                            rsSavePowerSearchFolderSearchoption("TaskName") = strTaskName
                            rsSavePowerSearchFolderSearchoption("SearchEndString") = strEndSting
                            rsSavePowerSearchFolderSearchoption.Update()
                        End If
                    Next
                    ' The recordset is closed before the connection. Each back end uses its own
                    ' pair of close helpers.
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        Call ReportHelpers.CloseRecordset(rsSavePowerSearchFolderSearchoption, True)
                    Else
                        Call ReportHelpers.CloseRecordsetEx(rsSavePowerSearchFolderSearchoption)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    Call ReportHelpers.CloseConnection(CnSavePowerSearchFolderSearchoption)
                Else
                    ReportHelpers.CloseDBConnectionEx(CnSavePowerSearchFolderSearchoption)
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "SavePowerSearchFolderSearchoption")
            ' On error, only the objects that were actually opened are closed. The flags record
            ' how far the method got.
            If IsWbkQueryOpen Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    Call ReportHelpers.CloseRecordset(rsSavePowerSearchFolderSearchoption, True)
                Else
                    Call ReportHelpers.CloseRecordsetEx(rsSavePowerSearchFolderSearchoption)
                End If
            End If
            If IsConnectionOpen Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    Call ReportHelpers.CloseConnection(CnSavePowerSearchFolderSearchoption)
                Else
                    ReportHelpers.CloseDBConnectionEx(CnSavePowerSearchFolderSearchoption)
                End If
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Appends the patterns saved for strTaskName to both lists passed in. The lists are not
    ''' cleared first, so values already present are kept, and both lists must be non-Nothing.
    ''' </summary>
    Public Sub GetSelectedFolderSearchOptions(ByVal strTaskName As String, ByRef SearchStartStringlist As List(Of String), ByRef SearchEndStringlist As List(Of String))
        Dim CnSavePowerSearchFolderSearchoption As Object
        Dim rsSavePowerSearchFolderSearchoption As Object
        Dim IsWbkQueryOpen As Boolean
        Dim IsConnectionOpen As Boolean
        Dim strStartString As String
        Dim strEndSting As String
        Try
            CnSavePowerSearchFolderSearchoption = Nothing
            rsSavePowerSearchFolderSearchoption = Nothing
            IsConnectionOpen = False
            IsWbkQueryOpen = False
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CnSavePowerSearchFolderSearchoption = CreateObject("ADODB.Connection")
                IsConnectionOpen = ReportHelpers.OpenConnection(CnSavePowerSearchFolderSearchoption, StartupModule.GObj_DataHandler.DbName("Power Search"))
            Else
                IsConnectionOpen = ReportHelpers.OpenDBConnectionEx(CnSavePowerSearchFolderSearchoption, StartupModule.GObj_DataHandler.SingleSQLDbName("Power Search"))
            End If

            If IsConnectionOpen Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    rsSavePowerSearchFolderSearchoption = CreateObject("ADODB.Recordset")
                    IsWbkQueryOpen = ReportHelpers.OpenRecordSet(rsSavePowerSearchFolderSearchoption, "Select * from [tblPowerSearchFolderSearchoption] where [TaskName]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName), CnSavePowerSearchFolderSearchoption, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic)
                Else
                    IsWbkQueryOpen = mGlob.OpenRecordsetEx(CnSavePowerSearchFolderSearchoption, rsSavePowerSearchFolderSearchoption, "Select * from [" & ADConnectionManager.GetSQLTablesName & "PowerSearchtblPowerSearchFolderSearchoption] where [TaskName]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName))
                End If
                If IsWbkQueryOpen Then

                    If Err.Number = 0 Then
                        ' Each row may carry a start value, an end value, or both, and each is
                        ' handled on its own. Rows written by SaveFolderSearchOptions fill only
                        ' one of the two columns.
                        Do While Not rsSavePowerSearchFolderSearchoption.Eof
                            If Not IsDBNull(rsSavePowerSearchFolderSearchoption("SearchStartString").value.ToString) Then
                                strStartString = rsSavePowerSearchFolderSearchoption("SearchStartString").value.ToString
                                If SearchStartStringlist.Contains(rsSavePowerSearchFolderSearchoption("SearchStartString").value.ToString) = False Then
                                    ' An empty column converts to an empty string through
                                    ' ToString, and this check then drops it. Values already in
                                    ' the list are also skipped, so the lists stay free of
                                    ' duplicates.
                                    If Not String.IsNullOrWhiteSpace(rsSavePowerSearchFolderSearchoption("SearchStartString").value.ToString) Then
                                        SearchStartStringlist.Add(rsSavePowerSearchFolderSearchoption("SearchStartString").value.ToString)
                                    End If
                                End If

                            End If
                            If Not IsDBNull(rsSavePowerSearchFolderSearchoption("SearchEndString").value.ToString) Then
                                strEndSting = rsSavePowerSearchFolderSearchoption("SearchEndString").value.ToString
                                If SearchEndStringlist.Contains(rsSavePowerSearchFolderSearchoption("SearchEndString").value.ToString) = False Then
                                    If Not String.IsNullOrWhiteSpace(rsSavePowerSearchFolderSearchoption("SearchEndString").value.ToString) Then
                                        SearchEndStringlist.Add(rsSavePowerSearchFolderSearchoption("SearchEndString").value.ToString)
                                    End If

                                End If
                            End If

                            rsSavePowerSearchFolderSearchoption.Movenext()
                        Loop
                    End If
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        Call ReportHelpers.CloseRecordset(rsSavePowerSearchFolderSearchoption, True)
                    Else
                        Call ReportHelpers.CloseRecordsetEx(rsSavePowerSearchFolderSearchoption)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    Call ReportHelpers.CloseConnection(CnSavePowerSearchFolderSearchoption)
                Else
                    ReportHelpers.CloseDBConnectionEx(CnSavePowerSearchFolderSearchoption)
                End If

            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "GetSelectedFolderSearchOptions")
        End Try
    End Sub
End Class
End Namespace
