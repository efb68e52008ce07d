' Lists saved permission, auditing and exception searches and lets the user run, edit, inspect or
' delete one. Loading fills the ListView from ReportHelpers.LoadSavedSearchReports, then enables
' the action buttons only when a real search row is present. Running a search reads its saved
' options from the Power Search database into the MObjReportInfo and MobjAuditInfo objects the
' caller supplies, then closes the form with a DialogResult for the caller to act on.
' BackEndDatabase picks the database: Access through ADODB, or SQL Server. The third column's
' display text is written when listing and mapped back to DACL, SACL or ACL when running or
' editing, so the mappings must change together. Deleting clears the search from every related
' table and reloads the list.
Imports NTFSSecurityManagementSuiteCommon
Imports NTFSSecurityManagementSuiteCommon.ADConnectionManager
Imports NTFSSecurityManagementSuiteCommon.mVariables
Imports NtfsSecurityReports

Namespace NTFSSECURITYMANAGEMENTSUITE
Public Class frmSearchMain

#Region "Private/public member declarations/Enumeration/objects"

    ''' <summary>
    ''' Identifies this form in every WriteToLog entry and serves as the source when
    ''' GetSearchPermReportLevelOptions re-raises an error.
    ''' </summary>
    Public Const MODULE_NAME As String = "NTFSSecurityManagementSuite-Main-frmSearchMain"

    ''' <summary>
    ''' Within this form only RemoveSearch writes this flag, setting it False once a search has been
    ''' deleted.
    ''' </summary>
    Dim _IsSearchLoaded As Boolean = False
    ''' <summary>
    ''' Shared report settings object that PrepareFolderPermissionsReport fills and the Generate and
    ''' Edit handlers add to. The form never creates one, so a caller must assign MObjReportInfo
    ''' before a search is run from here.
    ''' </summary>
    Dim _ObjReportinfo As BuiltinReportSelectionInfo
    ''' <summary>
    ''' Audit settings handed to ReportHelpers.GetSavedShareFolderList and filled for SACL searches.
    ''' Like the report object, it comes from the caller.
    ''' </summary>
    Dim _MobjAuditInfo As NTFSSecurityManagementSuiteCommon.AuditInfoSelection

#End Region


#Region "Private Event"

    Private Sub frmSearchMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Fills the list and sets the button states in one step. A failure is logged and the
            ' form still opens with whatever the list held.
            ReloadReports()
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "frmSearchMain_Load")
        End Try
    End Sub

#End Region


#Region "Public Property"

    Public Property MobjAuditInfo() As NTFSSecurityManagementSuiteCommon.AuditInfoSelection
        Get
            Return _MobjAuditInfo
        End Get
        Set(ByVal value As NTFSSecurityManagementSuiteCommon.AuditInfoSelection)
            _MobjAuditInfo = value
        End Set
    End Property

    Public Property IsSearchLoaded() As Boolean
        Get
            Return _IsSearchLoaded
        End Get
        Set(ByVal value As Boolean)
            _IsSearchLoaded = value
        End Set
    End Property

    Public Property MObjReportInfo() As BuiltinReportSelectionInfo
        Get
            Return _ObjReportinfo
        End Get
        Set(ByVal value As BuiltinReportSelectionInfo)
            _ObjReportinfo = value
        End Set
    End Property

#End Region

#Region "Public/Private functions"

    ''' <summary>
    ''' Placeholder row text shown when the loader returns Nothing. AddReportsToListView and
    ''' EnableManipulationItems both compare the first row with it, ignoring case, to tell the
    ''' placeholder from a real search, so the trailing space is part of the match.
    ''' </summary>
    Public Const NO_REPORT As String = "No saved search(s) found. "

    ''' -----------------------------------------------------------------------------
    ''' Project			:	NTFSSecurityManagementSuite
    ''' Class			:	frmSearchMain
    ''' Procedure		:	AddReportsToListView()
    ''' 
    ''' Description		: Adding the Report names into the ListView with its description
    ''' 
    ''' Parameters		:   ByVal DctItems As List(Of PowerSearchInfo)
    ''' Returns		 	:   None
    ''' Category		:   Sub
    ''' Visibility		: Public
    ''' Datetime 		: 11 March 2014
    ''' Revision		: 1
    ''' -----------------------------------------------------------------------------

    Public Sub AddReportsToListView(ByVal DctItems As List(Of PowerSearchInfo))
        Try
            Dim objListViewItem As ListViewItem
            Dim objDescription, objSearchType As ListViewItem.ListViewSubItem
            ' Clearing first makes each call a full rebuild, so ReloadReports can run after any
            ' change without duplicating rows.
            lstSavedReports.Items.Clear()
            ' Only Nothing produces the placeholder. An empty, non-null list leaves the view with
            ' no rows, which EnableManipulationItems also treats as nothing to act on.
            If (DctItems IsNot Nothing) Then

                For Each ObjSearchInfo As PowerSearchInfo In DctItems

                    ' Rows named "<New search(unsaved)>" (in any case) or with an empty name are
                    ' skipped, so only saved searches can be run, edited or deleted from here.
                    If Not (String.Equals(ObjSearchInfo.SearchName, "<New search(unsaved)>", StringComparison.InvariantCultureIgnoreCase) OrElse String.IsNullOrEmpty(ObjSearchInfo.SearchName)) Then

                        ' The search name is both the item key and its text, and the handlers
                        ' below read Text back as the name to look up in the database. "report"
                        ' picks the row's image from the view's image list.
                        objListViewItem = lstSavedReports.Items.Add(ObjSearchInfo.SearchName, ObjSearchInfo.SearchName, "report")

                        objDescription = New ListViewItem.ListViewSubItem
                        objDescription.Text = ObjSearchInfo.SearchDescription

                        objSearchType = New ListViewItem.ListViewSubItem

                        ' Maps the stored type to display text. For example, SearchType "ACL"
                        ' shows "Exceptions (DACL)" and "SACL" shows "Auditing (SACL)". Any other
                        ' type leaves the column blank, and the Generate and Edit handlers then
                        ' pass that blank text through as ACEType.
                        If ObjSearchInfo.SearchType = "DACL" Then
                            objSearchType.Text = "Permissions" & " " & "(" & ObjSearchInfo.SearchType & ")"
                        ElseIf ObjSearchInfo.SearchType = "SACL" Then
                            objSearchType.Text = "Auditing" & " " & "(" & ObjSearchInfo.SearchType & ")"
                        ElseIf ObjSearchInfo.SearchType = "ACL" Then
                            objSearchType.Text = "Exceptions" & " " & "(" & "DACL" & ")"
                        End If

                        ' SubItems(0) is the item's own text, so inserting at 1 and 2 puts the
                        ' description and type in the second and third columns. The click handlers
                        ' read SubItems(2) to get the type.
                        objListViewItem.SubItems.Insert(1, objDescription)
                        objListViewItem.SubItems.Insert(2, objSearchType)

                    End If
                Next
            Else
                Dim objItem As ListViewItem = New ListViewItem
                objItem.Text = NO_REPORT
                lstSavedReports.Items.Add(objItem)
            End If

            ' Selecting the first real row lets Generate, Edit, Details and Delete work right
            ' after loading without a click. The placeholder row is never selected.
            If lstSavedReports.Items.Count > 0 AndAlso Not String.Equals(lstSavedReports.Items.Item(0).Text, NO_REPORT, StringComparison.InvariantCultureIgnoreCase) Then
                lstSavedReports.Items.Item(0).Selected = True
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AddReportsToListView")
        End Try
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' Project			:	NTFSSecurityManagementSuite
    ''' Class			:	frmSearchMain
    ''' Procedure		:	ReloadReports()
    ''' 
    ''' Description		: Extracting the Report name from the database and pass it to Listview method
    ''' 
    ''' Parameters		:   None
    ''' Returns		 	:   None
    ''' Category		:   Sub
    ''' Visibility		: Public
    ''' Datetime 		: 11 March 2014
    ''' Revision		: 1
    ''' -----------------------------------------------------------------------------
    Public Sub ReloadReports()
        ' The empty list is replaced by the loader's result. If loading throws, neither the view
        ' nor the buttons change on this call.
        Dim ListOfItems As List(Of PowerSearchInfo) = New List(Of PowerSearchInfo)

        Try
            ' A Nothing result is passed on as it is and becomes the placeholder row.
            ListOfItems = ReportHelpers.LoadSavedSearchReports()
            AddReportsToListView(ListOfItems)
            ' This must run after the view is filled, since it decides the button state from the
            ' rows just added.
            EnableManipulationItems()
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ReloadReports")
        End Try
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' Project			:	NTFSSecurityManagementSuite
    ''' Class			:	frmSearchMain
    ''' Procedure		:	EnableManipulationItems()
    ''' 
    ''' Description		: Enable or disable the commanderbuttons based on the data in ListView
    ''' 
    ''' Parameters		:   None
    ''' Returns		 	:   None
    ''' Category		:   Sub
    ''' Visibility		: Public
    ''' Datetime 		: 11 March 2014
    ''' Revision		: 1
    ''' -----------------------------------------------------------------------------
    Public Sub EnableManipulationItems()
        Try
            ' Example: the placeholder row alone gives Count 1 but matches NO_REPORT, so all four
            ' buttons are disabled, while one real search enables them. Inside this branch Count
            ' is already above 0, so each IIf yields True.
            If lstSavedReports.Items.Count > 0 AndAlso Not String.Equals(lstSavedReports.Items.Item(0).Text, NO_REPORT, StringComparison.InvariantCultureIgnoreCase) Then
                EditButton.Enabled = CBool(IIf((lstSavedReports.Items.Count > 0), True, False))
                DeleteButton.Enabled = CBool(IIf((lstSavedReports.Items.Count > 0), True, False))
                DetailsButton.Enabled = CBool(IIf((lstSavedReports.Items.Count > 0), True, False))
                GenerateButton.Enabled = CBool(IIf((lstSavedReports.Items.Count > 0), True, False))
            Else
                EditButton.Enabled = False
                DeleteButton.Enabled = False
                DetailsButton.Enabled = False
                GenerateButton.Enabled = False
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "EnableManipulationItems")
        End Try
    End Sub

    ''' <summary>
    ''' Reads one saved search by name from the Power Search tables and copies its options into the
    ''' given report and audit objects, then closes this form on success. Callers set
    ''' ReportCategory, ACEType and DialogResult afterwards. An error is re-thrown to them, so they
    ''' skip those steps.
    ''' </summary>
    Private Sub PrepareFolderPermissionsReport(ByRef strLoadReportName As String,
     ByRef objReportinfo As BuiltinReportSelectionInfo,
     ByRef ObjAuditInfo As NTFSSecurityManagementSuiteCommon.AuditInfoSelection)

        ' Any error is logged and control jumps to Exit_Handler, which then passes the error on
        ' to the caller. The remaining fields of
        ' objReportinfo and ObjAuditInfo stay as they were.
        On Error GoTo Err_Handler

        Dim objSavedListFolderPermission As List(Of String) = New List(Of String)
        Dim objSavedListFolderSharing As Object()
        Dim objSavedListuserBasicPerm As List(Of String) = New List(Of String)
        Dim objSavedListuserAdvancedPerm As List(Of String) = New List(Of String)
        Dim objSavedListCommonPerm As List(Of String) = New List(Of String)
        Dim blnHideIdenticalPermissions As Boolean = False
        Dim blnIncludeFiles As Boolean = False
        Dim blnexactpermissions As Boolean = False
        Dim blnHideDefaultFiles As Boolean = False
        Dim intInheritanceMode As Integer = 0
        Dim blnIsBasic As String = String.Empty
        Dim ReportType As String = String.Empty
        Dim strOnlyObjectType As String = String.Empty
        Dim strUseFiles As String = String.Empty
        Dim objSavedStartObjType As List(Of String) = New List(Of String)
        Dim objSavedEndObjType As List(Of String) = New List(Of String)
        Dim strTask As String = String.Empty
        Dim Exact As Boolean = False
        Dim NotExact As Boolean = False
        Dim strShowExactAccount As String = String.Empty
        Dim strExactUserAccount As String = String.Empty
        Dim strNotExactUserAccount As String = String.Empty
        Dim strAllAccount As String = String.Empty
        Dim strSelectAccount As String = String.Empty
        Dim strOnlyUser As String = String.Empty
        Dim strOnlyGroup As String = String.Empty
        Dim strShowExactUserAccount As String = String.Empty
        Dim strCustomField As String = String.Empty
        Dim objLoadError As Exception = Nothing

        ' Repaints the form and shows the wait cursor before the database reads. Exit_Handler
        ' restores the default cursor on both paths.
        Me.Refresh()
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

        Dim strRptname As String = strLoadReportName
        ' Fills the inheritance mode, the object type and the file flag from the saved record. The
        ' object type ("DACL", "SACL" or "ACL") drives every branch below.
        ReportHelpers.GetReportDetails(strRptname, blnHideDefaultFiles, intInheritanceMode, blnIsBasic, Nothing, True, True, True, strOnlyObjectType, strUseFiles, strTask)
        ' DACL and ACL searches read their ACE list from tblSelectedAceTypes under Report255, and
        ' SACL reads tblSelectedAuditTypes under Report256. For any other type ReportType stays
        ' empty and REPORT_ID keeps its previous value.
        If strOnlyObjectType = "DACL" Then
            ReportType = "tblSelectedAceTypes"
            ReportHelpers.REPORT_ID = "Report255"
        ElseIf strOnlyObjectType = "SACL" Then
            ReportType = "tblSelectedAuditTypes"
            ReportHelpers.REPORT_ID = "Report256"
        ElseIf strOnlyObjectType = "ACL" Then
            ReportType = "tblSelectedAceTypes"
            ReportHelpers.REPORT_ID = "Report255"
        End If
        ' Only the exact text "Y" counts as set, and any other value, including empty, gives
        ' IsBasic False. Every saved flag read in this form follows the same rule.
        If strUseFiles = "Y" Then
            objReportinfo.IsBasic = True
        Else
            objReportinfo.IsBasic = False
        End If


        ' IIf evaluates both arguments, so DbName and SingleSQLDbName are both called before the
        ' name for the current back end is chosen. Exact and NotExact are filled here but used
        ' only for ACL searches.
        GetSearchPermReportLevelOptions(IIf(BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Power Search"), StartupModule.GObj_DataHandler.SingleSQLDbName("Power Search")),
                                        strLoadReportName, blnHideIdenticalPermissions, blnIncludeFiles, blnexactpermissions, strCustomField, Exact, NotExact)

        ' The shared folder list comes back as an array. ObjAuditInfo is passed along with the
        ' object type.
        ReportHelpers.GetSavedShareFolderList(strOnlyObjectType, strLoadReportName, objSavedListFolderSharing, ObjAuditInfo)
        ReportHelpers.GetSelectedAceList(ReportType, strLoadReportName, objSavedListFolderPermission)
        ReportHelpers.GetSelectedBasicPermissions(strLoadReportName, objSavedListuserBasicPerm)
        ReportHelpers.GetSelectedAdvancedPermissions(strLoadReportName, objSavedListuserAdvancedPerm)
        ReportHelpers.GetSelectedCommonPermissions(strLoadReportName, objSavedListCommonPerm)
        ReportHelpers.GetSelectedFolderSearchOptions(strLoadReportName, objSavedStartObjType, objSavedEndObjType)

        ' The counter holds the last index, not the count: three saved folders give 2, and an
        ' empty array gives -1.
        objReportinfo.SharedFolderCounter = objSavedListFolderSharing.Length - 1
        objReportinfo.GroupsRequired = False
        objReportinfo.SharedFolderList = objSavedListFolderSharing
        objReportinfo.IsDialogCancelled = False
        objReportinfo.SelectedAceTypes = objSavedListFolderPermission
        objReportinfo.BasicPermissions = objSavedListuserBasicPerm
        objReportinfo.ReportKey = ReportHelpers.REPORT_ID
        objReportinfo.AdvancedPermissions = objSavedListuserAdvancedPerm
        objReportinfo.CommonPermissions = objSavedListCommonPerm
        objReportinfo.SearchReportName = strLoadReportName
        objReportinfo.IncludeFiles = blnIncludeFiles
        objReportinfo.ExactPermissions = blnexactpermissions
        objReportinfo.InheritanceMode = intInheritanceMode
        objReportinfo.CustomFields = strCustomField
        objReportinfo.IsSearchReport = True
        ' IsAuditReport starts False and is turned on only in the SACL branch below, so a reused
        ' object does not keep the flag from an earlier audit run.
        objReportinfo.IsAuditReport = False
        If strOnlyObjectType = "DACL" Then
            ' Because ReportHelpers.REPORT_ID is passed by reference, a found row writes its saved
            ' ReportID back into it; ReportKey above keeps the value chosen earlier. Each account
            ' flag here is only ever set to True, so a saved value other than "Y" leaves the
            ' object's current value in place.
            GetSelectedExactAccountlist(strLoadReportName, strAllAccount, strShowExactUserAccount, strSelectAccount, strOnlyUser, strOnlyGroup, strExactUserAccount, strNotExactUserAccount, strShowExactAccount, ReportHelpers.REPORT_ID)
            If strShowExactUserAccount = "Y" Then objReportinfo.AccountType = True
            If strSelectAccount = "Y" Then objReportinfo.ACLSelectAccount = True
            If strOnlyUser = "Y" Then objReportinfo.OnlyUsers = True
            If strOnlyGroup = "Y" Then objReportinfo.OnlyGroup = True
        End If

        If strOnlyObjectType = "SACL" Then
            objReportinfo.IsAuditReport = True
            ' For audit searches the advanced permission list is used as the list of audited
            ' permissions.
            ObjAuditInfo.Permissions = objSavedListuserAdvancedPerm
            ObjAuditInfo.IncludeFiles = blnIncludeFiles
            ObjAuditInfo.IsExactPermissions = blnexactpermissions
            ObjAuditInfo.InheritanceMode = intInheritanceMode
            ObjAuditInfo.ReportName = strLoadReportName
            ObjAuditInfo.ReportID = ReportHelpers.REPORT_ID

            ' For SACL searches the saved ACE-type list holds audit outcome names. For example,
            ' entries "Success" and "Failure" set IsSuccess and IsFailure, while "Both Success and
            ' Failure" sets IsAll instead. Nothing here turns a flag off.
            For Each Auditexceptiontype As String In objSavedListFolderPermission
                If Auditexceptiontype = "Success" Then
                    ObjAuditInfo.IsSuccess = True
                ElseIf Auditexceptiontype = "Failure" Then
                    ObjAuditInfo.IsFailure = True
                ElseIf Auditexceptiontype = "Both Success and Failure" Then
                    ObjAuditInfo.IsAll = True
                End If
            Next
        End If

        ' Exception searches use the full set of account filters, including the three exact-match
        ' flags that DACL searches do not read.
        If strOnlyObjectType = "ACL" Then
            objReportinfo.Exact = Exact
            objReportinfo.NotExact = NotExact
            GetSelectedExactAccountlist(strLoadReportName, strAllAccount, strShowExactUserAccount, strSelectAccount, strOnlyUser, strOnlyGroup, strExactUserAccount, strNotExactUserAccount, strShowExactAccount, ReportHelpers.REPORT_ID)
            If strAllAccount = "Y" Then objReportinfo.ACLAllAccount = True
            If strShowExactUserAccount = "Y" Then objReportinfo.AccountType = True
            If strSelectAccount = "Y" Then objReportinfo.ACLSelectAccount = True
            If strOnlyUser = "Y" Then objReportinfo.OnlyUsers = True
            If strOnlyGroup = "Y" Then objReportinfo.OnlyGroup = True
            If strShowExactAccount = "Y" Then objReportinfo.ShowExactAccount = True
            If strExactUserAccount = "Y" Then objReportinfo.ExactAccount = True
            If strNotExactUserAccount = "Y" Then objReportinfo.NotExactAccount = True
        End If

        ' The start and end object-type filters apply to every search type.
        objReportinfo.SearchStartStringlist = objSavedStartObjType
        objReportinfo.SearchEndStringlist = objSavedEndObjType

        ReportHelpers.LockWindowUpdate(0)
        ' Close is reached only when every step above succeeded. An error resumes at Exit_Handler
        ' and skips it.
        Me.Close()
Exit_Handler:
        ' Exit_Handler is the single exit for both paths: it drops the folder array, restores the
        ' cursor and calls LockWindowUpdate(0) before any rethrow.
        If Not IsNothing(objSavedListFolderSharing) Then
            objSavedListFolderSharing = Nothing
        End If
        System.Windows.Forms.Cursor.Current = Cursors.Default
        ReportHelpers.LockWindowUpdate(0)
        If objLoadError IsNot Nothing Then
            ' Err_Handler would trap this Throw again, so it is switched off first.
            On Error GoTo 0
            Throw objLoadError
        End If
        Exit Sub
Err_Handler:
        ' The exception is captured before WriteToLog so it can be rethrown intact from
        ' Exit_Handler after cleanup.
        objLoadError = Err.GetException()
        WriteToLog(Err.Number, Err.Description, MODULE_NAME, "PrepareFolderPermissionsReport")
        Resume Exit_Handler
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' Project			:	NTFSSecurityManagementSuite
    ''' Class			:	frmSearchMain
    ''' Procedure		:	cmdGenerate_Click()
    ''' 
    ''' Description		: Running the Saved search report in new window
    ''' 
    ''' Parameters		:   ByVal sender As Object, ByVal e As System.EventArgs
    ''' Returns		 	:   None
    ''' Category		:   Sub
    ''' Visibility		: Private
    ''' Datetime 		: 11 March 2014
    ''' Revision		: 1
    ''' -----------------------------------------------------------------------------
    Private Sub cmdGenerate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GenerateButton.Click
        Dim strReportName As String = String.Empty
        Dim strAuditExceptionType As String = ""
        Try

            ' With no selection the user is prompted, and the form stays open with its
            ' DialogResult unchanged.
            If lstSavedReports.SelectedItems.Count > 0 Then

                strReportName = lstSavedReports.SelectedItems(0).Text
                ' Turns the third column's display text back into the stored type, mirroring the
                ' mapping in AddReportsToListView. For example, "Exceptions (DACL)" becomes "ACL",
                ' not "DACL".
                strAuditExceptionType = lstSavedReports.SelectedItems(0).SubItems(2).Text
                If strAuditExceptionType = "Permissions (DACL)" Then
                    strAuditExceptionType = "DACL"
                ElseIf strAuditExceptionType = "Exceptions (DACL)" Then
                    strAuditExceptionType = "ACL"
                ElseIf strAuditExceptionType = "Auditing (SACL)" Then
                    strAuditExceptionType = "SACL"
                End If

                ' If this throws, the Catch below logs it and DialogResult is never set to OK. The
                ' settings that follow go into the same object PrepareFolderPermissionsReport just
                ' filled.
                PrepareFolderPermissionsReport(strReportName, MObjReportInfo, MobjAuditInfo)
                MObjReportInfo.ReportCategory = "Power Search"
                MObjReportInfo.IspermissionReport = True
                MObjReportInfo.IsSearchReport = True
                MObjReportInfo.SearchReportName = strReportName
                MObjReportInfo.ACEType = strAuditExceptionType
                ' OK reports to the caller that MObjReportInfo and MobjAuditInfo now hold the
                ' selected search ready to run.
                Me.DialogResult = Windows.Forms.DialogResult.OK
                Me.Close()
            Else
                MessageBox.Show("Select a search to run.", "Pelvera NTFS Security Management Suite", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cmdGenerate_Click")
        End Try
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' Project			:	NTFSSecurityManagementSuite
    ''' Class			:	frmSearchMain
    ''' Procedure		:	GetSearchPermReportLevelOptions()
    ''' 
    ''' Description		: Getting the report level options saved in database tables
    ''' 
    ''' Parameters		:   ByVal strDBFullPath As String, ByVal strReportID As String, ByRef blnHideIdenticalPermissions As Boolean, ByRef blnIncludeFiles As Boolean, ByRef blnExactpermissions As Boolean, ByRef CustomFields As String, Optional ByRef Exact As Boolean = False, Optional ByRef NotExact As Boolean = False
    ''' Returns		 	:   None
    ''' Category		:   Sub
    ''' Visibility		: Public
    ''' Datetime 		: 11 March 2014
    ''' Revision		: 1
    ''' -----------------------------------------------------------------------------
    Public Sub GetSearchPermReportLevelOptions(ByVal strDBFullPath As String, ByVal strReportID As String, ByRef blnHideIdenticalPermissions As Boolean, ByRef blnIncludeFiles As Boolean, ByRef blnExactpermissions As Boolean, ByRef CustomFields As String, Optional ByRef Exact As Boolean = False, Optional ByRef NotExact As Boolean = False)
        ' Errors jump to Err_Handler, and the normal path also falls through to it. Cleanup runs
        ' either way; an error is logged and then passed on to the caller.
        On Error GoTo Err_Handler

        ' Late-bound variables hold either the ADODB COM objects created below or whatever the SQL
        ' helpers put in them.
        Dim objConnection = Nothing
        Dim objRecordset = Nothing
        ' Only this flag is reset up front. The other ByRef outputs keep the caller's values when
        ' no row matches or the database cannot be opened.
        blnHideIdenticalPermissions = False

        ' Access opens the file named by strDBFullPath through ADODB. A back end other than the
        ' two named here reads nothing and leaves the outputs unchanged.
        If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            objConnection = CreateObject("ADODB.Connection")
            objRecordset = CreateObject("ADODB.Recordset")
            If ReportHelpers.OpenConnection(objConnection, strDBFullPath) = True Then
                ' The report name is wrapped by Quotes before it goes into the SQL. A
                ' forward-only, read-only cursor fits the single pass that reads at most the first
                ' matching row.
                If ReportHelpers.OpenRecordSet(objRecordset, "SELECT * FROM [tblFolderPermReportLevelOptions] WHERE [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strReportID), objConnection, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockReadOnly) = True Then
                    If Not objRecordset.EOF Then
                        ' Each column counts as set only when it equals "Y". For example, "Y" in
                        ' Include Files and any other text in Show Exact Permissions give
                        ' blnIncludeFiles True and blnExactpermissions False.
                        blnHideIdenticalPermissions = IIf(objRecordset("Hide Identical Permissions").Value = "Y", True, False)
                        blnIncludeFiles = IIf(objRecordset("Include Files").Value = "Y", True, False)
                        blnExactpermissions = IIf(objRecordset("Show Exact Permissions").Value = "Y", True, False)
                        Exact = IIf(objRecordset("Exact").Value = "Y", True, False)
                        NotExact = IIf(objRecordset("Not Exact").Value = "Y", True, False)
                        CustomFields = objRecordset("CustomFields").Value.ToString
                    End If
                    ReportHelpers.CloseRecordset(objRecordset, True)
                End If
                ReportHelpers.CloseConnection(objConnection)
            End If
        ElseIf BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            If ReportHelpers.OpenDBConnectionEx(objConnection, strDBFullPath) = True Then

                ' The SQL Server table name puts the GetSQLTablesName prefix and "PowerSearch" in
                ' front of the base name used in Access.
                If mGlob.OpenRecordsetEx(objConnection, objRecordset, "SELECT * FROM [" & GetSQLTablesName() & "PowerSearchtblFolderPermReportLevelOptions] WHERE [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strReportID)) = True Then
                    If Not objRecordset.EOF Then
                        blnHideIdenticalPermissions = IIf(objRecordset("Hide Identical Permissions").Value = "Y", True, False)
                        blnIncludeFiles = IIf(objRecordset("Include Files").Value = "Y", True, False)
                        blnExactpermissions = IIf(objRecordset("Show Exact Permissions").Value = "Y", True, False)
                        Exact = IIf(objRecordset("Exact").Value = "Y", True, False)
                        NotExact = IIf(objRecordset("Not Exact").Value = "Y", True, False)
                        CustomFields = objRecordset("CustomFields").Value.ToString
                    End If
                    ReportHelpers.CloseRecordsetEx(objRecordset)
                End If

                ReportHelpers.CloseDBConnectionEx(objConnection)
            End If
        End If

Err_Handler:
        ' Err is copied first, so the values logged and raised are the ones from the failing step.
        ' On the normal path the number is 0 and nothing is logged or raised.
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If intErrNumber <> 0 Then WriteToLog(intErrNumber, strErrDescription, MODULE_NAME, "GetSearchPermReportLevelOptions")
        If Not objRecordset Is Nothing Then
            ' A nonzero ADO State is treated as open, so objects already closed by the helpers
            ' report 0 and are skipped.
            If objRecordset.State Then
                objRecordset.Close()
            End If
        End If
        If Not objConnection Is Nothing Then
            If objConnection.State Then
                objConnection.Close()
            End If
        End If
        objConnection = Nothing
        objRecordset = Nothing
        ' Re-raising passes the original error number and text to the caller with this module as
        ' source, where PrepareFolderPermissionsReport traps it.
        If intErrNumber <> 0 Then Err.Raise(intErrNumber, MODULE_NAME, strErrDescription)
        Exit Sub

    End Sub

    ''' -----------------------------------------------------------------------------
    ''' Project			:	NTFSSecurityManagementSuite
    ''' Class			:	frmSearchMain
    ''' Procedure		:	CmdDelete_Click()
    ''' 
    ''' Description		: Delete the saved search from the View, Function and Database
    ''' 
    ''' Parameters		:   ByVal sender As Object, ByVal e As System.EventArgs
    ''' Returns		 	:   None
    ''' Category		:   Sub
    ''' Visibility		: Private
    ''' Datetime 		: 11 March 2014
    ''' Revision		: 1
    ''' -----------------------------------------------------------------------------
    Private Sub CmdDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteButton.Click

        Dim strReportName As String = String.Empty
        Dim ResultForDelete As System.Windows.Forms.DialogResult = New System.Windows.Forms.DialogResult()

        Try
            If lstSavedReports.SelectedItems.Count > 0 Then

                strReportName = lstSavedReports.SelectedItems(0).Text

                ' The name appears quoted in the prompt. Only Yes deletes; No leaves the database
                ' and the list untouched.
                ResultForDelete = MessageBox.Show("Do you want to delete " & (NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strReportName)) & "?", GStr_MsgCap, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                If ResultForDelete = Windows.Forms.DialogResult.Yes Then
                    RemoveSearch(strReportName)
                End If
            End If

        Catch ex As Exception

            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CmdDelete_Click")

        End Try


    End Sub

    ''' -----------------------------------------------------------------------------
    ''' Project			:	NTFSSecurityManagementSuite
    ''' Class			:	frmSearchMain
    ''' Procedure		:	RemoveSearch()
    ''' 
    ''' Description		: Removing the particular saved search from the database
    ''' 
    ''' Parameters		:   ByVal SearchName As String, Optional ByVal ParentWindow As Windows.Forms.IWin32Window = Nothing
    ''' Returns		 	:   Boolean
    ''' Category		:   Function
    ''' Visibility		: Public
    ''' Datetime 		: 11 March 2014
    ''' Revision		: 1
    ''' -----------------------------------------------------------------------------
    Public Function RemoveSearch(ByVal SearchName As String,
                Optional ByVal ParentWindow As Windows.Forms.IWin32Window = Nothing) As Boolean

        ' The same base table names serve both back ends. Rows whose TaskName matches the search
        ' are removed from each table in this order.
        Dim strTables As String() =
           New String() {"tblSharedFoldersList",
           "tblAccountsList",
           "tblExactAccountsList",
           "tblFolderPermReportLevelOptions",
           "tblReportHostInputSettings",
           "tblHostsListForObjectEnum",
           "tblStatus",
           "tblError",
           "tblSelectedAceTypes",
           "tblSelectedBasicPermissions",
           "tblSelectedAdvancedPermissions",
           "tblSearchReports",
           "tblFolders-PowerSearch-Property ",
           "tblFolders-PowerSearch-Security"}
        Dim strTableName As String
        Dim strTable As String

        Try
            ' Tables are processed one at a time with no shared transaction. An error partway
            ' stops the loop with the earlier tables already cleared, and the function returns
            ' False.
            For Each strTable In strTables

            strTableName = String.Empty

            ' With one database per computer (MultipleDB) the table name has no prefix. Otherwise it is prefixed with
            ' GetSQLTablesName(). Either way "PowerSearch" goes before the base name. The space at
            ' the end of one table entry goes into the built name as written.
            If (SQLDatabaseCreation = mGlob.SQLDatabaseCreation.MultipleDB) Then
                strTableName = "[PowerSearch" & strTable & "]"
            Else
                strTableName = "[" & GetSQLTablesName() & "PowerSearch" & strTable & "]"
            End If

            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                ' Access deletes from PowerSearch.dat by the bare base name. strTableName is built
                ' on every pass but used only on the SQL Server path.
                ReportHelpers.DeleteTableRows(strTable, CurrentPath("PowerSearch.dat", True), "[TaskName]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(SearchName))

            Else

                ReportHelpers.ZapSQLTable(strTableName, GetSQLDBName(), "[TaskName]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(SearchName))

            End If

            Next

            ' Reloading refreshes the list and the button states, so the deleted search disappears
            ' at once.
            ReloadReports()

            IsSearchLoaded = False
            ' True is returned only after every table was processed and the list reloaded. On any
            ' logged error the function returns its default False.
            RemoveSearch = True

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "RemoveSearch")
        End Try

    End Function

    ''' -----------------------------------------------------------------------------
    ''' Project			:	NTFSSecurityManagementSuite
    ''' Class			:	frmSearchMain
    ''' Procedure		:	cmdEdit_Click()
    ''' 
    ''' Description		: Opening the selected search in wizard to edit/update the saved search.
    ''' 
    ''' Parameters		:   ByVal sender As Object, ByVal e As System.EventArgs
    ''' Returns		 	:   None
    ''' Category		:   Sub
    ''' Visibility		: Private
    ''' Datetime 		: 11 March 2014
    ''' Revision		: 1
    ''' -----------------------------------------------------------------------------
    Private Sub cmdEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EditButton.Click

        Dim strSavedSearchName As String = String.Empty
        ' A fresh settings object is handed to the wizard, apart from MObjReportInfo. Afterwards
        ' it is checked only for IsDialogCancelled.
        Dim objReportinfo As New BuiltinReportSelectionInfo
        Dim pwsWizard As frmPowerSearchWizard
        Dim dlgWizard As System.Windows.Forms.DialogResult = New System.Windows.Forms.DialogResult()
        Dim strAuditExceptionType As String = ""

        Try
            If lstSavedReports.SelectedItems.Count > 0 Then

                strSavedSearchName = lstSavedReports.SelectedItems(0).Text

                ' Uses the same display-text-to-type mapping as cmdGenerate_Click, and both must
                ' stay in step with AddReportsToListView.
                strAuditExceptionType = lstSavedReports.SelectedItems(0).SubItems(2).Text
                If strAuditExceptionType = "Permissions (DACL)" Then
                    strAuditExceptionType = "DACL"
                ElseIf strAuditExceptionType = "Exceptions (DACL)" Then
                    strAuditExceptionType = "ACL"
                ElseIf strAuditExceptionType = "Auditing (SACL)" Then
                    strAuditExceptionType = "SACL"
                End If


                'Show Wizard form and wait for user choice
                pwsWizard = New frmPowerSearchWizard
                ' These two settings go into the caller's shared object before the wizard opens,
                ' using REPORT_ID as it stands after the last load.
                MObjReportInfo.IsSearchReport = True
                MObjReportInfo.ReportKey = ReportHelpers.REPORT_ID
                pwsWizard.BRSelectionInfoObject = objReportinfo
                pwsWizard.IsSearchLoaded = True
                pwsWizard.SearchReportName = strSavedSearchName
                ' Blocks until the wizard closes.
                dlgWizard = pwsWizard.ShowDialog()

                pwsWizard = Nothing
                'If successful run report else prompt for running loaded search.  
                If dlgWizard <> Windows.Forms.DialogResult.Cancel AndAlso Not objReportinfo.IsDialogCancelled Then
                    Dim ResultForDelete As System.Windows.Forms.DialogResult = New System.Windows.Forms.DialogResult()
                    ResultForDelete = MessageBox.Show("Search '" & strSavedSearchName & "' updated successfully. Do you want to run this search now?", GStr_MsgCap, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                    If ResultForDelete = Windows.Forms.DialogResult.Yes Then
                        ' The name is read again from the selected row, and
                        ' PrepareFolderPermissionsReport then loads the options as the wizard
                        ' saved them.
                        strSavedSearchName = lstSavedReports.SelectedItems(0).Text

                        PrepareFolderPermissionsReport(strSavedSearchName, MObjReportInfo, MobjAuditInfo)
                        MObjReportInfo.ReportCategory = "Power Search"
                        MObjReportInfo.IspermissionReport = True
                        MObjReportInfo.IsSearchReport = True
                        MObjReportInfo.SearchReportName = strSavedSearchName
                        MObjReportInfo.ACEType = strAuditExceptionType
                        ' Yes, rather than the OK that Generate sets, marks a run that follows an
                        ' edit. Exit Sub skips the reload because the form is closing.
                        Me.DialogResult = Windows.Forms.DialogResult.Yes
                        Me.Close()
                        Exit Sub
                    End If
                End If

            End If

            ' Reached when nothing was selected, the wizard was cancelled or the user declined to
            ' run, so the list reflects what the wizard saved.
            ReloadReports()

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cmdEdit_Click")
        End Try

    End Sub

    ''' -----------------------------------------------------------------------------
    ''' Project			:	NTFSSecurityManagementSuite
    ''' Class			:	frmSearchMain
    ''' Procedure		:	CmdDetails_Click()
    ''' 
    ''' Description		: Showing the selected search options in new form
    ''' 
    ''' Parameters		:   ByVal sender As Object, ByVal e As System.EventArgs
    ''' Returns		 	:   None
    ''' Category		:   Sub
    ''' Visibility		: Private
    ''' Datetime 		: 11 March 2014
    ''' Revision		: 1
    ''' -----------------------------------------------------------------------------
    Private Sub CmdDetails_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DetailsButton.Click

        ' The summary form is created before the selection check, so one is built even when
        ' nothing is selected.
        Dim ObjfrmPowerSearchSummary As New SearchSettingsForm
        Dim strSelectedSearchReport As String = String.Empty

        Try
            If lstSavedReports.SelectedItems.Count > 0 Then
                strSelectedSearchReport = lstSavedReports.SelectedItems(0).Text

                ' The summary is loaded by search name before the modal dialog opens.
                ObjfrmPowerSearchSummary.LoadSearchSummary(strSelectedSearchReport)
                ObjfrmPowerSearchSummary.ShowDialog()

                ObjfrmPowerSearchSummary = Nothing

            End If

        Catch ex As Exception

            ' Errors from this handler are logged under the name cmdShowSummary_Click.
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cmdShowSummary_Click")

        End Try

    End Sub
    

#End Region

#Region "Public/private functions(NTFS Permission Power Search)"

    ''' <summary>
    ''' Reads the first tblExactAccountsList row for a search into the ByRef strings, which callers
    ''' in this form compare with "Y". Unlike the other readers here, errors are logged and not
    ''' rethrown, so callers continue with whatever values were already filled.
    ''' </summary>
    Public Sub GetSelectedExactAccountlist(ByVal ReportName As String,
                ByRef AllAccount As String, ByRef AccountType As String,
                ByRef SelectAccount As String,
                ByRef onlyUsers As String,
                ByRef onlyGroup As String,
                ByRef ExactAccount As String,
                ByRef NotExactAccount As String,
                ByRef ShowExactAccount As String,
                ByRef ReportID As String)

        Dim blnSuccess As Boolean
        Dim objConnection As Object = Nothing
        Dim objRecordset As Object = Nothing
        blnSuccess = False
        Dim blnDirectoryExists As Boolean = False
        Dim DBPath As String = String.Empty
        Dim TaskName As String
        Dim Task As String
        TaskName = String.Empty
        Task = String.Empty

        Try
            ' Access opens the Power Search file named by DbName, and every other back end goes
            ' through the SQL helpers with SingleSQLDbName.
            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objConnection = CreateObject("ADODB.Connection")
                blnSuccess = ReportHelpers.OpenConnection(objConnection, StartupModule.GObj_DataHandler.DbName("Power Search"))
            Else
                blnSuccess = ReportHelpers.OpenDBConnectionEx(objConnection, StartupModule.GObj_DataHandler.SingleSQLDbName("Power Search"))
            End If

            If blnSuccess = True Then

                If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    objRecordset = CreateObject("ADODB.Recordset")
                    blnDirectoryExists = ReportHelpers.OpenRecordSet(objRecordset, "Select * from [tblExactAccountsList] where [TaskName]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(ReportName), objConnection, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic)
                Else
                    ' The SQL table name puts both the GetSQLTablesName prefix and
                    ' GetTableResName("Power Search") in front of the base name.
                    blnDirectoryExists = mGlob.OpenRecordsetEx(objConnection, objRecordset, "Select * from [" & GetSQLTablesName() & StartupModule.GObj_DataHandler.GetTableResName("Power Search") & "tblExactAccountsList] where [TaskName]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(ReportName))
                End If

                ' Here this flag only means that the recordset opened.
                If blnDirectoryExists = True Then
                    ' Err.Number is 0 right after Err.Clear, so the fields are read whenever a
                    ' row was found.
                    Err.Clear()
                    If Err.Number = 0 AndAlso Not objRecordset.EOF Then
                        ' With no matching row, the ByRef values keep what the caller passed in.
                        ' In PrepareFolderPermissionsReport those are empty, so no account flag
                        ' gets set.
                        AllAccount = objRecordset("All Account").value.ToString
                        AccountType = objRecordset("Account Type").value.ToString
                        SelectAccount = objRecordset("Select Account").value.ToString
                        onlyUsers = objRecordset("User Account").value.ToString
                        onlyGroup = objRecordset("Group Account").value.ToString
                        ExactAccount = objRecordset("ExactAccount").value.ToString
                        NotExactAccount = objRecordset("NotExactAccount").value.ToString
                        ShowExactAccount = objRecordset("ShowExactAccount").value.ToString
                        ' ReportID is written back too, which replaces whatever value the caller
                        ' passed by reference.
                        ReportID = objRecordset("ReportID").value.ToString
                    End If

                    ' Records and connections are closed with the helper that matches the back end
                    ' that opened them.
                    If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        ReportHelpers.CloseRecordset(objRecordset, True)
                    Else
                        ReportHelpers.CloseRecordsetEx(objRecordset)
                    End If

                End If

                If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseConnection(objConnection)
                Else
                    ReportHelpers.CloseDBConnectionEx(objConnection)
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetSelectedExactAccountlist")
        End Try
    End Sub
#End Region
End Class
End Namespace
