' Lists the saved Manager Power Search entries and lets the user delete, inspect or edit one, or
' turn it into the settings object the caller uses to run the report. ReloadReports drives the
' list: it fetches name/description pairs, fills the ListView through AddReportsToListView, then
' calls EnableManipulationItems to turn the four action buttons on or off depending on whether
' real entries are shown. Both the Run path and the edit-then-run path go through
' PrepareFolderPermissionsReport, which reads each stored setting for the search and writes it
' into MObjReportInfo. The caller must therefore assign MObjReportInfo before those buttons are
' used. Deletion clears the search's rows from a fixed set of tables on whichever back end is
' active and then reloads the list. The placeholder text NO_REPORT links list filling and button
' enabling: both treat it as an empty list.
Imports NTFSSecurityManagementSuiteCommon
Imports NtfsSecurityReports
Imports System.Runtime.InteropServices
Imports System.ComponentModel

Namespace NTFSSECURITYMANAGEMENTSUITE
''' <summary>
''' Form to display the Search Main window
''' </summary>
''' <remarks>This class represents the Search Main Form</remarks>
Public Class frmManagerSearchMain

    ''' <summary>
    ''' Passed as the module tag with every WriteToLog call here, and as the error source when
    ''' GetSearchPermReportLevelOptions re-raises a failure.
    ''' </summary>
    Public Const MODULE_NAME As String = "NTFSMANAGER-Main-frmSearchMain"

#Region "Property Variables"

    ''' <summary>
    ''' Reset to False once RemoveSearch has deleted a search.
    ''' </summary>
    Private mblnIsSearchLoaded As Boolean = False
    ''' <summary>
    ''' Backing field for MObjReportInfo; the Run and edit-then-run handlers write the prepared
    ''' search into whatever object this holds.
    ''' </summary>
    Private lobjReportInfo As BuiltinReportSelectionInfo
    ''' <summary>
    ''' These three flags are written back by GetManagerReportDetails.
    ''' PrepareFolderPermissionsReport passes the IsUser, IsLocalGroup and IsGlobalGroup properties
    ''' ByRef, and VB copies the result into each property after the call returns.
    ''' </summary>
    Private mblnIsUser As Boolean = False
    Private mblnIsLocalGroup As Boolean = False
    Private mblnIsGlobalGroup As Boolean = False

#End Region

#Region "Property Procedures"

    ''' <summary>
    ''' Indicates if the existing search is loaded into the wizard
    ''' </summary>
    ''' <value>Boolean value</value>
    ''' <returns>Boolean value</returns>
    ''' <remarks>Indicates if the existing search is loaded into the wizard</remarks>
    Public Property IsSearchLoaded() As Boolean
        Get
            Return mblnIsSearchLoaded
        End Get
        Set(ByVal value As Boolean)
            mblnIsSearchLoaded = value
        End Set
    End Property

    ''' <summary>
    ''' BuiltinReportSelectionInfo object containing search details
    ''' </summary>
    ''' <value>BuiltinReportSelectionInfo object</value>
    ''' <returns>BuiltinReportSelectionInfo object</returns>
    ''' <remarks>BuiltinReportSelectionInfo object containing search details</remarks>
    Public Property MObjReportInfo() As BuiltinReportSelectionInfo
        Get
            Return lobjReportInfo
        End Get
        Set(ByVal value As BuiltinReportSelectionInfo)
            lobjReportInfo = value
        End Set
    End Property

    Public Property IsUser() As Boolean
        Get
            Return mblnIsUser
        End Get
        Set(ByVal value As Boolean)
            mblnIsUser = value
        End Set
    End Property

    Public Property IsLocalGroup() As Boolean
        Get
            Return mblnIsLocalGroup
        End Get
        Set(ByVal value As Boolean)
            mblnIsLocalGroup = value
        End Set
    End Property

    Public Property IsGlobalGroup() As Boolean
        Get
            Return mblnIsGlobalGroup
        End Get
        Set(ByVal value As Boolean)
            mblnIsGlobalGroup = value
        End Set
    End Property

#End Region

#Region "Private Variables"

    ''' <summary>
    ''' Private string to store no search constant
    ''' </summary>
    ''' <remarks>Private string to store no search constant</remarks>
    Public Const NO_REPORT As String = "No saved search(s) found. "

#End Region

#Region "Form Events"

    ''' <summary>
    ''' Event to handle form load
    ''' </summary>
    ''' <param name="sender">Source that triggered the event</param>
    ''' <param name="e">Event Arguments</param>
    ''' <remarks>Triggers while form loading</remarks>
    Private Sub frmSearchMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Filling the list on load also sets the buttons' starting state, because ReloadReports
        ' ends with EnableManipulationItems.
        Try
            ' Reload the saved searches
            ReloadReports()
        Catch ex As Exception
            'Write into log
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "frmSearchMain_Load")
        End Try
    End Sub

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Procedure to add reports to the Listview
    ''' </summary>
    ''' <remarks>Procedure to add reports to the Listview</remarks>
    Public Sub AddReportsToListView(ByVal DctItems As Dictionary(Of String, String))
        Try
            ' Clear the ListView
            lstSavedReports.Items.Clear()
            Dim strSearchName As String
            Dim strSearchDescription As String
            ' With at least one entry the list gets real rows; with none it gets a single
            ' NO_REPORT row, which the selection step below and EnableManipulationItems treat as
            ' an empty list. If every entry is skipped by the filters below, the list stays empty
            ' with no placeholder, and the buttons are still disabled because the item count is
            ' zero.
            If DctItems.Count > 0 Then
                For Each strSearchName In DctItems.Keys
                    strSearchDescription = String.Empty
                    ' Each key comes from DctItems itself, so the lookup finds it and
                    ' strSearchDescription takes the stored description.
                    DctItems.TryGetValue(strSearchName, strSearchDescription)
                    ' The unsaved-search sentinel entry, matched regardless of case, and empty
                    ' names are left out of the list.
                    If Not (String.Equals(strSearchName, "<New search(unsaved)>", StringComparison.InvariantCultureIgnoreCase)) Then
                        If Not (String.IsNullOrEmpty(strSearchName)) Then

                            ' The search name is both the item key and its visible text, and the
                            ' item shows the image keyed "report" from the ListView's image list.
                            Dim lvwitems As ListViewItem = lstSavedReports.Items.Add(strSearchName, strSearchName, "report")
                            ' An item just added with only text has one subitem, index 0, holding
                            ' that text. So the Else branch normally runs and inserts the
                            ' description at index 1, the second column.
                            If (lvwitems.SubItems.Count > 1) Then
                                lvwitems.SubItems(0).Text = strSearchDescription
                            Else
                                Dim objlvwsubitem As New ListViewItem.ListViewSubItem()
                                objlvwsubitem.Text = strSearchDescription
                                lvwitems.SubItems.Insert(1, objlvwsubitem)
                            End If
                        End If
                    End If
                Next
            Else
                ' The placeholder row has no key, image or description.
                Dim lstItem As New ListViewItem()
                lstItem.Text = NO_REPORT
                lstSavedReports.Items.Add(lstItem)
            End If

            ' Select the very first report
            If (lstSavedReports.Items.Count > 0) Then
                ' The placeholder row is never auto-selected, so an initial selection always names
                ' a real search.
                If Not String.Equals(lstSavedReports.Items(0).Text, NO_REPORT, StringComparison.InvariantCultureIgnoreCase) Then
                    lstSavedReports.Items(0).Selected = True
                End If
            End If
        Catch ex As Exception
            'Write into log
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AddReportsToListView")
        End Try
    End Sub

    ''' <summary>
    ''' Procedure to reload the saved searches
    ''' </summary>
    ''' <remarks>Procedure to reload the saved searches</remarks>
    Public Sub ReloadReports()
        Dim DctSavedSearches As Dictionary(Of String, String) = New Dictionary(Of String, String)
        ' Order matters here: the list must be filled before EnableManipulationItems runs, because
        ' that method decides from the list's current first row.
        Try

            ' Get the list of saved searches
            DctSavedSearches = ReportHelpers.LoadManagerSavedSearchReports()

            'Add reports to the listview
            Call AddReportsToListView(DctSavedSearches)

            ' Enable the required buttons in the UI if searches are there in the list
            ' Else disable all of them.
            Call EnableManipulationItems()
        Catch ex As Exception
            'Write into log
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ReloadReports")
        End Try
    End Sub

    ''' <summary>
    ''' Procedure to enable the buttons for report manipulation
    ''' </summary>
    ''' <remarks>Procedure to enable the buttons for report manipulation</remarks>
    Public Sub EnableManipulationItems()
        Try
            ' Buttons are enabled only when the first row is a real search rather than the
            ' NO_REPORT placeholder. Since this branch already requires at least one item, each
            ' IIf below yields True.
            If lstSavedReports.Items.Count > 0 AndAlso Not String.Equals(lstSavedReports.Items(0).Text, NO_REPORT, StringComparison.InvariantCultureIgnoreCase) Then
                EditButton.Enabled = IIf(lstSavedReports.Items.Count > 0, True, False)
                DeleteButton.Enabled = IIf(lstSavedReports.Items.Count > 0, True, False)
                DetailsButton.Enabled = IIf(lstSavedReports.Items.Count > 0, True, False)
                GenerateButton.Enabled = IIf(lstSavedReports.Items.Count > 0, True, False)
            Else
                EditButton.Enabled = False
                DeleteButton.Enabled = False
                DetailsButton.Enabled = False
                GenerateButton.Enabled = False
            End If
        Catch ex As Exception
            'Write into log
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "EnableManipulationItems")
        End Try
    End Sub

    ''' <summary>
    ''' Procedure to prepare the selected search report
    ''' </summary>
    ''' <param name="strSearchName">String containing the selected search name</param>
    ''' <param name="IobjReportInfo">Report selection object to fill</param>
    ''' <remarks>Procedure to prepare the selected search report</remarks>
    Private Sub PrepareFolderPermissionsReport(ByRef strSearchName As String, ByRef IobjReportInfo As BuiltinReportSelectionInfo)
        ' An error anywhere below jumps to ErrPart, which logs it, marks the run as failed and
        ' resumes at ExitPart. That way the cursor and window cleanup still happen before the
        ' failure is rethrown.
        On Error GoTo ErrPart
        ' These locals are filled ByRef by the ReportHelpers readers below. Boolean locals start
        ' False, so an option the readers do not set stays off.
        Dim strSelectedAceTypes As List(Of String) = New List(Of String)
        Dim strSelectedBasicPerm As List(Of String) = New List(Of String)
        Dim strSelectedAdvPerm As List(Of String) = New List(Of String)
        Dim strSelectedCommonPerm As List(Of String) = New List(Of String)
        Dim blnIncludeFiles As Boolean
        Dim blnHideIdenticalPermissions As Boolean
        Dim blnExactPermissions As Boolean
        Dim blnShowNestedChildGroups As Boolean
        Dim intInheritanceMode As Integer
        Dim strSearchStartFolder As String = String.Empty
        Dim strSearchEndFolder As String = String.Empty
        Dim strRange As String = String.Empty
        Dim strAllDepth As String = String.Empty
        Dim strIsBasic As String = String.Empty
        Dim StrSearchStartFolderlist As List(Of String) = New List(Of String)
        Dim StrSearchEndFolderlist As List(Of String) = New List(Of String)
        Dim objShareFolderCollection() As Object = Nothing
        Dim blnFailed As Boolean = False

        ' Repaints the form before the wait cursor is set, so the window is drawn while the reads
        ' below run.
        Me.Refresh()
        Cursor.Current = Cursors.WaitCursor

        ' The database name depends on the back end: DbName for MS Access, SingleSQLDbName
        ' otherwise. IIf evaluates both arguments, so both name lookups run whichever one is used.
        ' The search name is passed as the report ID and matched against the TaskName column.
        Me.GetSearchPermReportLevelOptions(IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.Gobj_Manager_DataHandler.DbName("Manager Power Search"), StartupModule.Gobj_Manager_DataHandler.SingleSQLDbName("Manager Power Search")), strSearchName, blnHideIdenticalPermissions, blnIncludeFiles, blnExactPermissions)
        ReportHelpers.GetManagerSavedShareFolderList(strSearchName, objShareFolderCollection)
        ReportHelpers.GetManagerSelectedAceList(strSearchName, strSelectedAceTypes)
        ReportHelpers.GetManagerSelectedBasicPermissions(strSearchName, strSelectedBasicPerm)
        ReportHelpers.GetManagerSelectedAdvancedPermissions(strSearchName, strSelectedAdvPerm)
        ReportHelpers.GetManagerSelectedCommonPermissions(strSearchName, strSelectedCommonPerm)
        ReportHelpers.GetManagerSelectedFolderSearchOptions(strSearchName, StrSearchStartFolderlist, StrSearchEndFolderlist)
        ReportHelpers.GetManagerReportDetails(strSearchName, blnShowNestedChildGroups, intInheritanceMode, strSearchStartFolder, strSearchEndFolder, IsUser, IsLocalGroup, IsGlobalGroup, strRange, strIsBasic)

        ' Only a stored "Y" marks a basic search; any other value, including empty, gives IsBasic
        ' False.
        If (strIsBasic = "Y") Then
            IobjReportInfo.IsBasic = True
        Else
            IobjReportInfo.IsBasic = False
        End If

        ' SharedFolderCounter holds the array's upper bound as text, not its length: three folders
        ' at indexes 0 to 2 give "2". If the collection is still Nothing here, UBound raises an
        ' error and control goes to ErrPart.
        IobjReportInfo.SharedFolderCounter = CStr(UBound(objShareFolderCollection))
        ' GroupsRequired is always cleared and IsDialogCancelled reset, so the filled object reads
        ' as a completed selection.
        IobjReportInfo.GroupsRequired = False
        IobjReportInfo.SharedFolderList = objShareFolderCollection

        IobjReportInfo.IsDialogCancelled = False
        IobjReportInfo.SelectedAceTypes = strSelectedAceTypes

        IobjReportInfo.BasicPermissions = strSelectedBasicPerm
        ' ReportKey comes from the shared ReportHelpers.REPORT_ID constant rather than from the
        ' search, so each prepared search carries the same key.
        IobjReportInfo.ReportKey = ReportHelpers.REPORT_ID
        IobjReportInfo.AdvancedPermissions = strSelectedAdvPerm
        IobjReportInfo.CommonPermissions = strSelectedCommonPerm
        IobjReportInfo.SearchReportName = strSearchName
        IobjReportInfo.IncludeFiles = blnIncludeFiles
        IobjReportInfo.ExactPermissions = blnExactPermissions

        IobjReportInfo.InheritanceMode = intInheritanceMode
        IobjReportInfo.SearchStartStringlist = StrSearchStartFolderlist
        IobjReportInfo.SearchEndStringlist = StrSearchEndFolderlist
        ReportHelpers.LockWindowUpdate(0)
        ' Closing happens here, before the callers set their DialogResult. Execution then falls
        ' through into ExitPart, so the cleanup below runs on success as well as on failure.
        Me.Close()
ExitPart:
        ' Cleanup shared by both paths: release the local folder array, restore the default cursor
        ' and repeat the LockWindowUpdate(0) call.
        If (Not IsNothing(objShareFolderCollection)) Then Erase objShareFolderCollection
        Cursor.Current = Cursors.Default
        ReportHelpers.LockWindowUpdate(0)
        If blnFailed Then
            ' The local handler is switched off before throwing; otherwise ErrPart would trap the
            ' Throw itself. The exception makes cmdGenerate_Click and cmdEdit_Click skip marking
            ' the report as ready.
            On Error GoTo 0
            Throw New ApplicationException("Failed to prepare search '" & strSearchName & "'.")
        End If
        Exit Sub

ErrPart:
        'Write into log
        WriteToLog(Err.Number, Err.Description, MODULE_NAME, "PrepareFolderPermissionsReport")
        blnFailed = True
        ' Resume clears the error and continues at ExitPart, where blnFailed triggers the rethrow.
        Resume ExitPart
    End Sub


    ''' <summary>
    ''' Runs the selected search by preparing MObjReportInfo from the stored settings, tagging it as
    ''' a Manager Power Search permission report, and closing with DialogResult OK. If preparation
    ''' fails, the exception skips these steps and is only logged, so the form stays open without a
    ''' result.
    ''' </summary>
    Private Sub cmdGenerate_Click(ByVal sender As Object, ByVal e As EventArgs) Handles GenerateButton.Click
        Dim strSearchName As String = String.Empty
        Try
            If lstSavedReports.SelectedItems.Count > 0 Then
                strSearchName = lstSavedReports.SelectedItems(0).Text
                ' MObjReportInfo is never created in this form; the caller must assign it before
                ' Run is clicked. If it is Nothing, the first member write in
                ' PrepareFolderPermissionsReport fails, is logged, and is then thrown into the
                ' Catch below.
                Call Me.PrepareFolderPermissionsReport(strSearchName, MObjReportInfo)
                ' This category differs from the "Permission Manager" category set by the
                ' edit-then-run path in cmdEdit_Click.
                MObjReportInfo.ReportCategory = "Manager Power Search"
                MObjReportInfo.IspermissionReport = True
                MObjReportInfo.IsSearchReport = True
                MObjReportInfo.SearchReportName = strSearchName
                Me.DialogResult = DialogResult.OK
                Me.Close()
            Else
                MessageBox.Show("Select a search to run.", "Pelvera NTFS Security Management Suite", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch exErr As Exception
            'Write into log.
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cmdGenerate_Click")
        End Try

    End Sub

    ''' <summary>
    ''' Gets the report level options while opening the report for modifying
    ''' </summary>
    ''' <param name="strDBFullPath">strDBFullPath full path string(Input)</param>
    ''' <param name="strReportID">Report ID string(Input)</param>
    ''' <param name="blnHideIdenticalPermissions">Boolean to hide identical permissions(Output)</param>
    ''' <param name="blnIncludeFiles">Boolean to include files(Output)</param>
    ''' <param name="blnExactpermissions">Boolean to exact permissions(Output)</param>
    ''' <remarks> Gets the report level options while opening the report for modifying </remarks>
    Public Sub GetSearchPermReportLevelOptions(ByVal strDBFullPath As String, _
                                           ByVal strReportID As String, _
                                           ByRef blnHideIdenticalPermissions As Boolean, _
                                               ByRef blnIncludeFiles As Boolean, _
                                               ByRef blnExactpermissions As Boolean)
        ' Any error jumps straight to ExitPart, which is both the normal exit and the error
        ' handler. It logs the error, closes whatever ADO objects are open, and re-raises so the
        ' caller's own handler sees the failure.
        On Error GoTo ExitPart
        Dim objConn As Object = Nothing
        Dim objRS As Object = Nothing

        ' Only this output is reset. blnIncludeFiles and blnExactpermissions keep their incoming
        ' values when no row is found or the connection fails.
        blnHideIdenticalPermissions = False

        ' For MS Access, late-bound ADODB objects read tblFolderPermReportLevelOptions from the
        ' given path, forward-only and read-only. For SQL Server, the helper connection reads the
        ' same table under the ManagerPowerSearch prefix. Any other back end leaves the outputs
        ' untouched apart from the reset above.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            objConn = CreateObject("ADODB.Connection")
            objRS = CreateObject("ADODB.Recordset")
            If ReportHelpers.OpenConnection(objConn, strDBFullPath) Then
                If ReportHelpers.OpenRecordSet(objRS, "SELECT * FROM [tblFolderPermReportLevelOptions] WHERE [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strReportID), objConn, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockReadOnly) Then
                    If Not objRS.EOF Then
                        ' Each option is stored as a text flag, and only "Y" turns it on.
                        blnHideIdenticalPermissions = IIf(objRS("Hide Identical Permissions").Value = ("Y"), True, False)
                        blnIncludeFiles = IIf(objRS("Include Files").Value = ("Y"), True, False)
                        blnExactpermissions = IIf(objRS("Show Exact Permissions").Value = ("Y"), True, False)
                    End If
                    ReportHelpers.CloseRecordset(objRS, True)
                End If

                ReportHelpers.CloseConnection(objConn)
            End If
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            If ReportHelpers.OpenDBConnectionEx(objConn, strDBFullPath) Then
                If (mGlob.OpenRecordsetEx(objConn, objRS, "SELECT * FROM [ManagerPowerSearchtblFolderPermReportLevelOptions] WHERE [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strReportID))) Then
                    If Not objRS.EOF Then
                        blnHideIdenticalPermissions = IIf(objRS("Hide Identical Permissions").Value = "Y", True, False)
                        blnIncludeFiles = IIf(objRS("Include Files").Value = "Y", True, False)
                        blnExactpermissions = IIf(objRS("Show Exact Permissions").Value = ("Y"), True, False)
                    End If
                    ReportHelpers.CloseRecordsetEx(objRS)
                End If

                ReportHelpers.CloseDBConnectionEx(objConn)
            End If
        End If

ExitPart:
        ' Err is copied first, so the original number and text are what get logged and re-raised
        ' after the cleanup below.
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If intErrNumber <> 0 Then WriteToLog(intErrNumber, strErrDescription, MODULE_NAME, "GetSearchPermReportLevelOptions")
        If Not objRS Is Nothing Then
            ' State is read late-bound; a nonzero value means the object is still open, so only
            ' open objects are closed.
            If objRS.State Then objRS.Close()
        End If
        If Not objConn Is Nothing Then
            If objConn.State Then objConn.Close()
        End If
        objConn = Nothing
        objRS = Nothing
        ' Re-raising with MODULE_NAME as the source lets PrepareFolderPermissionsReport's ErrPart
        ' record the failure and abort preparing the search.
        If intErrNumber <> 0 Then Err.Raise(intErrNumber, MODULE_NAME, strErrDescription)
        Exit Sub
    End Sub

    ''' <summary>
    ''' Procedure to handle delete button
    ''' </summary>
    ''' <param name="sender">Object triggering the event</param>
    ''' <param name="e">EventArgs</param>
    ''' <remarks>Procedure to handle delete button</remarks>
    Private Sub CmdDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles DeleteButton.Click
        Dim strSearch As String = String.Empty
        Dim dlgResult As DialogResult = New DialogResult
        Try
            ' Nothing happens without a selected row. The prompt shows the name in quotes, and
            ' only Yes deletes.
            If lstSavedReports.SelectedItems.Count > 0 Then
                strSearch = lstSavedReports.SelectedItems(0).Text
                dlgResult = MessageBox.Show("Do you want to delete " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strSearch) & "?", mVariables.GStr_MsgCap, MessageBoxButtons.YesNo, MessageBoxIcon.Question)

                If dlgResult = DialogResult.Yes Then
                    RemoveSearch(strSearch)
                End If
            End If
        Catch ex As Exception
            'Write into log
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CmdDelete_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Procedure to remove the given search
    ''' </summary>
    ''' <param name="SearchName">String  of the search name(Input)</param>
    ''' <remarks>Procedure to remove the given search</remarks>
    Public Function RemoveSearch(ByVal SearchName As String, Optional ParentWindow As Windows.Forms.IWin32Window = Nothing) As Boolean

        ' Stays False unless every table has been processed and the list reloaded; an exception is
        ' logged rather than thrown.
        RemoveSearch = False

        Try
            Dim strTableName As String
            Dim strFullTableName As String
            ' Tables holding the search's rows, named without the back-end prefix; each one is
            ' cleared of rows whose TaskName matches the search.
            Dim strTablesList() As String = {"tblSharedFoldersList", _
                                              "tblAccountsList", _
                                              "tblFolderPermReportLevelOptions", _
                                              "tblReportHostInputSettings", _
                                              "tblHostsListForObjectEnum", _
                                              "tblStatus", _
                                              "tblError", _
                                              "tblSelectedAceTypes", _
                                              "tblSelectedBasicPermissions", _
                                              "tblSelectedAdvancedPermissions", _
                                              "tblSearchReports", _
                                              "tblFolders-PowerSearch-Property ", _
                                              "tblFolders-PowerSearch-Security"}

            ' An exception partway through stops the loop. Tables earlier in the list have then
            ' already lost the search's rows, while later ones keep theirs.
            For Each strTableName In strTablesList
                strFullTableName = String.Empty
                ' SQL Server table names carry the ManagerPowerSearch prefix in brackets. For
                ' example, "tblStatus" becomes "[ManagerPowerSearchtblStatus]", matching the
                ' naming read in GetSearchPermReportLevelOptions.
                strFullTableName = "[ManagerPowerSearch" & strTableName & "]"
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ' MS Access keeps the bare table name and deletes from the
                    ' ManagerPowerSearch.dat file found through CurrentPath. The SQL Server branch
                    ' targets the database named from NTFS_AUDITOR and this computer's name.
                    ReportHelpers.DeleteTableRows(strTableName, CurrentPath("ManagerPowerSearch.dat", True), "[TaskName]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(SearchName))
                Else
                    ReportHelpers.ZapSQLTable(strFullTableName, NTFS_AUDITOR & "-" & My.Computer.Name, "[TaskName]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(SearchName))
                End If
            Next
            ' Reloading removes the deleted entry from the list and re-evaluates the buttons,
            ' which are disabled if no searches remain.
            Call ReloadReports()
            IsSearchLoaded = False
            RemoveSearch = True
        Catch ex As Exception
            'Write into log
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "RemoveSearch")
        End Try

    End Function

    ''' <summary>
    ''' Opens the edit wizard for the selected search and optionally runs it afterwards. The wizard
    ''' gets a fresh BuiltinReportSelectionInfo, not MObjReportInfo. MObjReportInfo is written to
    ''' before the wizard opens, so it must already be assigned or the handler stops in its Catch.
    ''' </summary>
    Private Sub cmdEdit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles EditButton.Click
        Dim strReportName As String = String.Empty
        Dim IobjReportInfo As New BuiltinReportSelectionInfo
        Try
            Dim frmPowersearch As frmManagerPowerSearchWizard
            Dim result As DialogResult = New DialogResult

            If lstSavedReports.SelectedItems.Count > 0 Then

                ''Get the search name from listview
                strReportName = lstSavedReports.SelectedItems(0).Text
                'Show Permission Manager Search wizard
                frmPowersearch = New frmManagerPowerSearchWizard()

                'Set the report properties
                MObjReportInfo.IsSearchReport = True
                MObjReportInfo.ReportKey = ReportHelpers.REPORT_ID
                ' IobjReportInfo is the object checked for IsDialogCancelled after the wizard
                ' closes.
                frmPowersearch.BRSelectionInfoObject = IobjReportInfo
                ' Give a flag to show that we are modifying an existing Permission Manager PowerSeacrh
                frmPowersearch.IsSearchLoaded = True
                frmPowersearch.SearchReportName = strReportName

                ' Show the PM report wizard
                result = frmPowersearch.ShowDialog()
                frmPowersearch.Dispose()
                frmPowersearch = Nothing

                ' The run prompt appears only if the wizard's dialog result is not Cancel and
                ' IsDialogCancelled is not set on the object it was given.
                If result <> DialogResult.Cancel Then
                    If Not IobjReportInfo.IsDialogCancelled Then
                        Dim dlgResult As DialogResult = MessageBox.Show("Search '" & strReportName & "' updated successfully. Do you want to run this search now?", mVariables.GStr_MsgCap, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                        If dlgResult = DialogResult.Yes Then
                            strReportName = lstSavedReports.SelectedItems(0).Text
                            ' Same preparation as Run, except the category is "Permission Manager"
                            ' and the dialog result is Yes rather than OK. Exit Sub skips the
                            ' reload below because the form is closing.
                            Call Me.PrepareFolderPermissionsReport(strReportName, MObjReportInfo)
                            MObjReportInfo.ReportCategory = "Permission Manager"
                            MObjReportInfo.IspermissionReport = True
                            MObjReportInfo.IsSearchReport = True
                            MObjReportInfo.SearchReportName = strReportName
                            Me.DialogResult = DialogResult.Yes
                            Me.Close()
                            Exit Sub
                        End If

                    End If
                End If
            End If
            ' Reached when no row is selected, the wizard is cancelled, or the user declines to
            ' run; reloading picks up anything the wizard saved.
            Call ReloadReports()
        Catch ex As Exception
            'Write into log
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cmdEdit_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Procedure to handle click event of the Details button
    ''' </summary>
    ''' <param name="sender">Object triggering the event</param>
    ''' <param name="e">EventArgs</param>
    ''' <remarks>Procedure to handle click event of the Details button</remarks>
    Private Sub cmdShowSummary_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles DetailsButton.Click
        ' The summary form is created up front, but it is only loaded, shown modally and disposed
        ' when a row is selected.
        Dim frmSearchSummary As SearchSettingsForm = New SearchSettingsForm
        Dim strSelectedSavedReport As String = String.Empty

        Try
            If lstSavedReports.SelectedItems.Count > 0 Then
                strSelectedSavedReport = lstSavedReports.SelectedItems(0).Text
                frmSearchSummary.LoadManagerSearchSummary(strSelectedSavedReport)
                frmSearchSummary.ShowDialog()
                frmSearchSummary.Dispose()
                frmSearchSummary = Nothing
            End If
        Catch ex As Exception
            'Write into log
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cmdShowSummary_Click")
        End Try
    End Sub
#End Region

End Class
End Namespace
