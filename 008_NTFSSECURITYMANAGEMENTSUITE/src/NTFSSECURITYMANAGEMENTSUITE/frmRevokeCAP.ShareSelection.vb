' Lets the user build the list of shares and folders for the revoke wizard in PermissionGrid from
' three sources: typed UNC paths, a saved scan profile, or a modal enterprise picker. Typed paths
' and profile entries both go through AddSharedFolderRow. That method records a SharedFolderInfo
' in the SelectedShares collection under the lowercased path, appends a row of path, domain and a
' "Remove" link, and caps evaluation builds at five shares. Row 0 of the grid is a placeholder
' link that ConfigureShareGrid creates during load, so row counts include it. IsInputAlreadyGiven
' is shared with NtfsSecurityReports.ReportHelpers; it is set on activation or when the picker is
' used, and cleared when the form closes. _evaluationWarningShown is reset at the start of each
' add, so the limit message can appear again for that operation.
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports NTFSSecurityManagementSuiteCommon

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmRevokeCAP
    Inherits System.Windows.Forms.Form

    'Collection is efficient while manipulation and deletion

    Private Sub ApplyInputPromptState(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Activated

        ' Runs only for report key "Report255" when no saved search is being reopened.
        ' IsInputAlreadyGiven stops the inner block from running again after its first pass, until
        ' ResetInputPrompt clears it on close.
        If PermissionInfo.ReportKey = "Report255" And Not IsSearchLoaded Then
            If Not NtfsSecurityReports.ReportHelpers.IsInputAlreadyGiven Then
                If Me.Visible Then
                    ' Errors in the tab and grid checks below are ignored rather than raised from
                    ' the Activated event.
                    On Error Resume Next
                    If WizardTabs.SelectedTab.Text = "1" Then
                        Dim count As New Object
                        ' A count of 1 or less means the grid holds only the placeholder row from
                        ' ConfigureShareGrid, or nothing. The flag is then set so this block does
                        ' not run on later activations.
                        If PermissionGrid.Rows.Count <= 1 Then

                            NtfsSecurityReports.ReportHelpers.IsInputAlreadyGiven = True

                        End If
                    End If

                End If
            End If
        End If

    End Sub

    Private Sub ResetInputPrompt(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' The flag lives outside this form, so clearing it here lets the next opening of the
        ' wizard run the Activated check again.
        NtfsSecurityReports.ReportHelpers.IsInputAlreadyGiven = False
    End Sub

    Private Sub ConfirmClose(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' The prompt appears only when IsDialogCancelled is already True before closing; otherwise
        ' the form closes without asking.
        If PermissionInfo.IsDialogCancelled Then
            Dim result As DialogResult = MessageBox.Show("Are you sure you want to close the Revoke CAP wizard?", GStr_MsgCap, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            If result = System.Windows.Forms.DialogResult.No Then
                ' Answering No cancels the close, keeps the cancelled flag set and leaves
                ' DialogResult at Cancel. Yes lets the close go ahead unchanged.
                e.Cancel = True
                PermissionInfo.IsDialogCancelled = True
                DialogResult = DialogResult.Cancel
            End If
        End If
    End Sub

    Private Sub AddShareClick(ByVal Sender As System.Object, ByVal E As System.EventArgs) Handles RefreshButton.Click
        Dim blnLimitReached As Boolean
        On Error GoTo ErrHand
        Dim strError As String = String.Empty
        Dim strComputerName As String = String.Empty
        Dim strDomainName As String = String.Empty
        Dim strDomainNETBIOSName As String = String.Empty
        Dim strCurUserIdentityName As String
        Dim objCurUserNTAccount As Object = Nothing
        Dim strSharedFolder As String = Trim(SearchTextBox.Text)
        ' Reset so that a limit warning from an earlier add can be shown again for this add.
        _evaluationWarningShown = False

        ' Only one trailing backslash is removed, so "\\srv\share\" becomes "\\srv\share". The
        ' duplicate check and the collection key then match entries stored without it.
        If Microsoft.VisualBasic.Right(strSharedFolder, 1) = "\" Then
            strSharedFolder = Microsoft.VisualBasic.Mid(strSharedFolder, 1, Len(strSharedFolder) - 1)
        End If

        If Not NtfsSecurityReports.ReportHelpers.IsValidUNCPath(strSharedFolder) Then
            MsgBox("The share/folder UNC path is incorrect.", MsgBoxStyle.Exclamation, GStr_MsgCap)
            Exit Sub
        End If

        ' ListItemPresentBR compares against paths already in the grid, so a repeat stops here
        ' before any network lookup.
        If NtfsSecurityReports.ReportHelpers.ListItemPresentBR(PermissionGrid, strSharedFolder) = True Then
            MsgBox("The specified share/folder UNC path already exists in the list.", MsgBoxStyle.Exclamation, GStr_MsgCap)
            Exit Sub
        End If

        ' Builds other than the full version run the domain lookup here first. A failure shows a
        ' message and leaves the handler before the lookup below.
        If Not GB_FullVersion Then
            If mGlob.GetComputerNameFromUncPath(strSharedFolder, strComputerName) Then
                If mGlob.GetComputerDomainName(strComputerName, , , True, Me.Handle.ToInt32, strDomainNETBIOSName, strDomainName, objCurUserNTAccount) = True Then
                    If mGlob.ISEmpty(strDomainNETBIOSName) Then
                        MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, GStr_MsgCap)
                        Exit Sub
                    End If
                Else
                    strError = "An unknown error occurred."
                    If Not IsNothing(objCurUserNTAccount) Then
                        ' When the lookup fails and fills objCurUserNTAccount, its element at
                        ' index 1 supplies the error text shown. Otherwise the generic message
                        ' stays.
                        strError = objCurUserNTAccount(1)
                        objCurUserNTAccount = Nothing
                    End If

                    MsgBox("Unable to determine domain name to which the computer belongs." & vbNewLine & vbNewLine & _
                        "The following error occurred while connecting to " & Trim(strComputerName) & ":" & vbNewLine & strError, MsgBoxStyle.Exclamation, GStr_MsgCap)
                    Exit Sub
                End If
            End If
        End If

        ' This lookup runs for every build. GetComputerDomainName fills strDomainNETBIOSName and
        ' strDomainName through its output arguments, and those values decide which branch below
        ' adds the row.
        If mGlob.GetComputerNameFromUncPath(strSharedFolder, strComputerName) Then
            If mGlob.GetComputerDomainName(strComputerName, , , True, Me.Handle.ToInt32, strDomainNETBIOSName, strDomainName, objCurUserNTAccount) = True Then
                If mGlob.ISEmpty(strDomainNETBIOSName) Then
                    MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, GStr_MsgCap)
                    Exit Sub
                End If
            Else
                strError = "An unknown error occurred."
                If Not IsNothing(objCurUserNTAccount) Then
                    strError = objCurUserNTAccount(1)
                    objCurUserNTAccount = Nothing
                End If

                MsgBox("Unable to determine domain name to which the computer belongs." & vbNewLine & vbNewLine & _
                    "The following error occurred while connecting to " & Trim(strComputerName) & ":" & vbNewLine & strError, MsgBoxStyle.Exclamation, GStr_MsgCap)
                Exit Sub
            End If
        End If

        ' With both names known, the row's Domain Name cell gets the NetBIOS name. If either name
        ' is empty, the row is added with a blank domain.
        If Not mGlob.ISEmpty(strDomainNETBIOSName) And Not mGlob.ISEmpty(strDomainName) Then
            strCurUserIdentityName = String.Empty
            strCurUserIdentityName = "D" & strDomainNETBIOSName & "\" & strDomainName
            ' The path must exist as a folder or a file. On failure, the jump to ExitHand skips
            ' clearing the text box, so the typed path stays for editing.
            If Not System.IO.Directory.Exists(strSharedFolder) And Not System.IO.File.Exists(strSharedFolder) Then
                MsgBox("Unable to access """ & strSharedFolder & """", MsgBoxStyle.Exclamation, GStr_MsgCap)
                GoTo ExitHand
            End If

            Call AddSharedFolderRow(PermissionGrid, strSharedFolder, SelectedShares, strDomainNETBIOSName, blnLimitReached)
        Else
            If Not System.IO.Directory.Exists(strSharedFolder) And Not System.IO.File.Exists(strSharedFolder) Then
                MsgBox("Unable to access """ & strSharedFolder & """", MsgBoxStyle.Exclamation, GStr_MsgCap)
                GoTo ExitHand
            End If

            Call AddSharedFolderRow(PermissionGrid, strSharedFolder, SelectedShares, "", blnLimitReached)
        End If
        ' Rows.Count includes the placeholder row added by ConfigureShareGrid.
        AddButton.Enabled = (PermissionGrid.Rows.Count > 0)

        ' The box is cleared only after a row has been attempted, ready for the next path.
        SearchTextBox.Text = vbNullString

ExitHand:
        If Not IsNothing(objCurUserNTAccount) Then
            objCurUserNTAccount = Nothing
        End If

        Exit Sub

ErrHand:
        ' Any runtime error in the handler lands here and is only logged; the user sees no
        ' message.
        WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokeCAPWizard", "btnAdd_Click")
    End Sub

    Private Sub ProfileSelectionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DomainComboBox.SelectedIndexChanged
        Dim dctUserDetails As List(Of ShareDomainWrapper) = New List(Of ShareDomainWrapper)
        Try
            ' Nothing is loaded for an empty list, for the placeholder text "--Select a Profile--"
            ' or for blank text.
            If Not DomainComboBox.Items.Count = 0 Then
                If (DomainComboBox.Text.ToString() <> "--Select a Profile--") And (DomainComboBox.Text.ToString <> "") Then
                    ' GetSavedShareFolders fills dctUserDetails with the profile's
                    ' ShareDomainWrapper entries. The list is stored in ProfileShares, and the
                    ' adding is started through objStatusUpdater under the name
                    ' "AddProfileShares".
                    NtfsSecurityReports.ReportHelpers.GetSavedShareFolders(DomainComboBox.Text, dctUserDetails)
                    ProfileShares = dctUserDetails
                    objStatusUpdater.StartProcess(Nothing, "AddProfileShares", Nothing)
                End If
            End If
            AddButton.Enabled = (PermissionGrid.Rows.Count > 0)
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokeCAPWizard", "cmbScanProfile")
        End Try

    End Sub

    ''' <summary>
    ''' Adds each profile entry to objListView. aryComputerList holds computers whose domain lookup
    ''' failed, so further shares on the same computer are skipped without another lookup or
    ''' message. An invalid UNC path or reaching the evaluation limit stops the whole load; other
    ''' failures skip only that entry.
    ''' </summary>
    Public Sub AddSharesFromProfile(ByRef objListView As DataGridView, ByVal dctUserAccounts As List(Of ShareDomainWrapper))
        Dim blnLimitReached As Boolean
        Try
            Dim strError As String = String.Empty
            Dim objCurUserNTAccount As Object = Nothing
            Dim strSharedFolder As String
            Dim strComputerName As String = String.Empty
            Dim aryComputerList As List(Of String) = New List(Of String)()
            If dctUserAccounts.Count > 0 Then
                _evaluationWarningShown = False
                For Each item As ShareDomainWrapper In dctUserAccounts
                    ' The same status text is sent once per entry.
                    objStatusUpdater.OnProcessStatusUpdate("Loading shares from the Scan profile")
                    strSharedFolder = item.SharePath
                    ' Reset for each entry. The loop stops at the first entry that hits the
                    ' evaluation limit, so the limit message appears at most once per load.
                    _evaluationWarningShown = False
                    If Microsoft.VisualBasic.Right(strSharedFolder, 1) = "\" Then
                        strSharedFolder = Microsoft.VisualBasic.Mid(strSharedFolder, 1, Len(strSharedFolder) - 1)
                    End If
                    If Not NtfsSecurityReports.ReportHelpers.IsValidUNCPath(strSharedFolder) Then
                        MsgBox("The share/folder UNC path is incorrect.", MsgBoxStyle.Exclamation, GStr_MsgCap)
                        ' The combo box text goes back to the placeholder, and the remaining
                        ' entries are not processed.
                        DomainComboBox.Text = "--Select a Profile--"
                        Exit Sub
                    End If

                    ' Entries already in the grid are skipped silently, unlike the typed-path
                    ' handler, which warns.
                    If NtfsSecurityReports.ReportHelpers.ListItemPresentBR(objListView, strSharedFolder) = True Then
                        Continue For
                    End If

                    ' Declared with an initializer inside the loop, so both names start empty for
                    ' each entry.
                    Dim strDomainNETBIOSName As String = String.Empty
                    Dim strDomainName As String = String.Empty

                    If Not GB_FullVersion Then
                        ' The Contains test skips the lookup for computers that already failed.
                        ' Such entries are then dropped by the check before the row is added.
                        If mGlob.GetComputerNameFromUncPath(strSharedFolder, strComputerName) AndAlso Not aryComputerList.Contains(strComputerName) Then
                            If mGlob.GetComputerDomainName(strComputerName, , , True, Me.Handle.ToInt32, strDomainNETBIOSName, strDomainName, objCurUserNTAccount) = True Then
                                ' An empty NetBIOS name is not recorded in aryComputerList, so
                                ' later shares on that computer are looked up again and may warn
                                ' again.
                                If mGlob.ISEmpty(strDomainNETBIOSName) Then
                                    MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, GStr_MsgCap)
                                    DomainComboBox.Text = "--Select a Profile--"
                                    Continue For
                                End If
                            Else
                                strError = "An unknown error occurred."
                                If Not IsNothing(objCurUserNTAccount) Then
                                    strError = objCurUserNTAccount(1)
                                    objCurUserNTAccount = Nothing
                                End If

                                MsgBox("Unable to determine domain name to which the computer belongs." & vbNewLine & vbNewLine & _
                                    "The following error occurred while connecting to " & Trim(strComputerName) & ":" & vbNewLine & strError, MsgBoxStyle.Exclamation, GStr_MsgCap)
                                DomainComboBox.Text = "--Select a Profile--"
                                ' Recording the computer stops repeated lookups and messages for
                                ' its remaining shares.
                                aryComputerList.Add(strComputerName)
                                Continue For
                            End If
                        End If
                    End If

                    If mGlob.GetComputerNameFromUncPath(strSharedFolder, strComputerName) AndAlso Not aryComputerList.Contains(strComputerName) Then
                        If mGlob.GetComputerDomainName(strComputerName, , , True, Me.Handle.ToInt32, strDomainNETBIOSName, strDomainName, objCurUserNTAccount) = True Then
                            If mGlob.ISEmpty(strDomainNETBIOSName) Then
                                MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, GStr_MsgCap)
                                DomainComboBox.Text = "--Select a Profile--"
                                Continue For
                            End If
                        Else
                            strError = "An unknown error occurred."
                            If Not IsNothing(objCurUserNTAccount) Then
                                strError = objCurUserNTAccount(1)
                                objCurUserNTAccount = Nothing
                            End If

                            MsgBox("Unable to determine domain name to which the computer belongs." & vbNewLine & vbNewLine & _
                                "The following error occurred while connecting to " & Trim(strComputerName) & ":" & vbNewLine & strError, MsgBoxStyle.Exclamation, GStr_MsgCap)
                            DomainComboBox.Text = "--Select a Profile--"

                            aryComputerList.Add(strComputerName)

                            Continue For
                        End If

                    End If


                    ' Entries on a computer listed in aryComputerList reach this point without a
                    ' lookup and are not added.
                    If Not aryComputerList.Contains(strComputerName) Then
                        ' The collection is created on first use because AddSharedFolderRow adds
                        ' to it.
                        If SelectedShares Is Nothing Then
                            SelectedShares = New Collection
                        End If

                        If Not System.IO.Directory.Exists(strSharedFolder) And Not System.IO.File.Exists(strSharedFolder) Then
                            MsgBox("Unable to access """ & strSharedFolder & """", MsgBoxStyle.Exclamation, GStr_MsgCap)
                            Continue For
                        Else
                            ' The row uses the trimmed path and the domain name stored in the
                            ' profile, not the NetBIOS name looked up above.
                            AddSharedFolderRow(objListView, strSharedFolder, SelectedShares, item.DomainName, blnLimitReached)
                            ' The flag is set only when AddSharedFolderRow shows the evaluation
                            ' limit message; the remaining entries are then dropped.
                            If blnLimitReached Then
                                Exit Sub
                            End If

                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            ' AddSharedFolderRow ignores its own errors, so only errors raised in this loop are
            ' logged here.
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokeCAPWizard", "AddSharesFromProfile")
        End Try
    End Sub

    ''' <summary>
    ''' Adds one path to collNTFSPaths and to the grid. bIsAccessPath is the output flag, set to
    ''' True when the evaluation limit message is shown. Errors anywhere in the body are ignored, so
    ''' a failed step continues with the next statement.
    ''' </summary>
    Private Sub AddSharedFolderRow(ByRef lstListView As DataGridView, ByRef strPathName As String, ByRef collNTFSPaths As Microsoft.VisualBasic.Collection, ByVal TrusteeName As String, ByRef bIsAccessPath As Boolean)
        Dim intCount As Integer
        Dim objCustItem As SharedFolderInfo
        Dim RowIndex As Integer
        Dim Grid As DataGridView
        Dim ObjectName As String
        'While adding item to the collection, the shared item should hold an object for IncludeSubFolder and subFolderSelectionLevel
        Dim bInclude As Boolean
        Dim iLevel As Int16
        Dim str As String()

        On Error Resume Next
        ' The evaluation flag is recomputed on every call from the global evaluation type.
        If gFennodexEvalType = FENNODEXEvalType.Evaluation Then
            _isEvaluationVersion = True
        Else
            _isEvaluationVersion = False
        End If

        ' A missing grid adds nothing and leaves the collection unchanged.
        If lstListView Is Nothing Then
            Exit Sub
        Else
            Err.Clear()
            If str Is Nothing Then
                If _isEvaluationVersion = False Then
                    Err.Clear()
                    objCustItem = New SharedFolderInfo
                    objCustItem.SharedFolderName = strPathName
                    bInclude = objCustItem.IncludeSubFolders
                    iLevel = objCustItem.SubFolderLevel
                    ' The collection key is the lowercased path, so two paths that differ only in
                    ' case get the same key. A duplicate key raises an error, and then no grid
                    ' row is added while the grid already lists the path. A removed row leaves
                    ' its key behind, so adding that path again still adds the row.
                    collNTFSPaths.Add(objCustItem, LCase(strPathName), Nothing, Nothing)
                    If Err.Number <> 0 AndAlso NtfsSecurityReports.ReportHelpers.ListItemPresentBR(lstListView, strPathName) Then Exit Sub
                    objCustItem = Nothing
                    ' From a worker thread, AddRemovableRow builds the row on the grid's UI thread
                    ' through Invoke, which waits for it to finish. On the UI thread, the same
                    ' three cells are filled directly.
                    If lstListView.InvokeRequired Then
                        Grid = lstListView
                        ObjectName = strPathName
                        lstListView.Invoke(New Action(Of DataGridView, String, String)(AddressOf AddRemovableRow), Grid, ObjectName, TrusteeName)
                    Else
                        RowIndex = lstListView.Rows.Add()
                        lstListView.Rows(RowIndex).Cells(0).Value = strPathName
                        lstListView.Rows(RowIndex).Cells(1).Value = TrusteeName
                        lstListView.Rows(RowIndex).Cells(2).Value = "Remove"
                        lstListView.Rows(RowIndex).Cells(2).Style.ForeColor = Color.Blue
                        ' Blue underlined Tahoma marks the cell as a clickable link.
                        lstListView.Rows(RowIndex).Cells(2).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)

                    End If

                Else
                    ' The count leaves out the placeholder row at index 0, so rows are added while
                    ' fewer than five shares are listed. With the placeholder and five shares,
                    ' Rows.Count is 6, intCount is 5 and the path is refused.
                    intCount = lstListView.Rows.Count - 1
                    If intCount < 5 Then
                        Err.Clear()
                        objCustItem = New SharedFolderInfo
                        objCustItem.SharedFolderName = strPathName
                        bInclude = objCustItem.IncludeSubFolders
                        iLevel = objCustItem.SubFolderLevel
                        collNTFSPaths.Add(objCustItem, LCase(strPathName), Nothing, Nothing)
                        ' Same duplicate-key handling as in the full-version branch above.
                        If Err.Number <> 0 AndAlso NtfsSecurityReports.ReportHelpers.ListItemPresentBR(lstListView, strPathName) Then Exit Sub
                        objCustItem = Nothing
                        If lstListView.InvokeRequired Then
                            Grid = lstListView
                            ObjectName = strPathName
                            lstListView.Invoke(New Action(Of DataGridView, String, String)(AddressOf AddRemovableRow), Grid, ObjectName, TrusteeName)
                        Else
                            RowIndex = lstListView.Rows.Add()
                            lstListView.Rows(RowIndex).Cells(0).Value = strPathName
                            lstListView.Rows(RowIndex).Cells(1).Value = TrusteeName
                            lstListView.Rows(RowIndex).Cells(2).Value = "Remove"
                            lstListView.Rows(RowIndex).Cells(2).Style.ForeColor = Color.Blue
                            lstListView.Rows(RowIndex).Cells(2).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)

                        End If

                    Else
                        ' The message and the limit flag are raised only once until a caller
                        ' resets _evaluationWarningShown; later refusals exit quietly.
                        If Not _evaluationWarningShown Then
                            _evaluationWarningShown = True
                            MsgBox("The Evaluation version only allows to use 5 shared folders", MsgBoxStyle.Information, GStr_MsgCap)
                            bIsAccessPath = True
                        End If
                        Exit Sub
                    End If
                End If

            End If
        End If
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        ' Profiles are loaded into DomainComboBox before MyBase.OnLoad raises the Load event, so
        ' OnWizardLoad runs with the combo box already filled.
        NtfsSecurityReports.ReportHelpers.LoadSavedShareProfiles(DomainComboBox)
        MyBase.OnLoad(e)
    End Sub

    Private Sub OnWizardLoad(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim strMsgBoxText As String = String.Empty
        Try

            ' The table checks go to whichever back end ADConnectionManager reports; any other
            ' value skips them.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                NtfsSecurityReports.StartupModule.GObj_DataHandler.CheckDb("Enumerator")
                NtfsSecurityReports.StartupModule.GObj_DataHandler.CheckDb("ViewReport")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                NtfsSecurityReports.StartupModule.GObj_DataHandler.CheckSQLDBTables("Enumerator")
                NtfsSecurityReports.StartupModule.GObj_DataHandler.CheckSQLDBTables("ViewReport")
            End If

            ' ReportKey is taken from REPORT_ID here; the Activated handler and the picker
            ' settings read it later.
            PermissionInfo.ReportKey = NtfsSecurityReports.ReportHelpers.REPORT_ID
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                NtfsSecurityReports.StartupModule.GObj_DataHandler.CheckDb("Permission Manager")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                NtfsSecurityReports.StartupModule.GObj_DataHandler.CheckSQLDBTables("Permission Manager")
            End If

            ' The grid is rebuilt from scratch, leaving only the placeholder row.
            ConfigureShareGrid(PermissionGrid)

            ' The name joins the date in year-month-day form with the time of day, its colons
            ' replaced by dots, so the name contains no colons.
            TempReportName = (Support.Format(Today, "yyyy-mm-dd") & " " & Replace(TimeOfDay, ":", "."))
            If IsSearchLoaded = True Then
                LoadExistingSearch(SearchReportName)
            Else
                ' Without a saved search, the first report entry is selected. An empty combo box
                ' throws here, and the error is only logged.
                ReportComboBox.SelectedItem = ReportComboBox.Items(0)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokeCAPWizard", "Load RevokeCAPWizard")
        End Try
    End Sub

    Private Sub ConfigureShareGrid(ByRef lvRevokePermissions As DataGridView)
        Dim iL1 As DataGridViewImageColumn = New DataGridViewImageColumn()
        Dim iL2 As DataGridViewButtonColumn = New DataGridViewButtonColumn()

        lvRevokePermissions.Refresh()
        ' Rows can be added only in code; users cannot type them in, resize them or edit them.
        lvRevokePermissions.AllowUserToAddRows = False
        lvRevokePermissions.AllowUserToResizeRows = False
        lvRevokePermissions.ReadOnly = True
        lvRevokePermissions.RowHeadersVisible = False

        ' Rows and columns are cleared so that calling this again leaves a single placeholder row
        ' instead of stacking rows.
        lvRevokePermissions.Rows.Clear()

        lvRevokePermissions.Columns.Clear()

        lvRevokePermissions.Columns.Add("Folder Path", "Folder Path")
        lvRevokePermissions.Columns.Add("Domain Name", "Domain Name")
        lvRevokePermissions.Columns.Add("Remove", "Remove")

        ' Sorting is off so the placeholder stays at row 0, which the row counts elsewhere rely
        ' on.
        lvRevokePermissions.Columns(0).SortMode = DataGridViewColumnSortMode.NotSortable
        lvRevokePermissions.Columns(1).SortMode = DataGridViewColumnSortMode.NotSortable
        lvRevokePermissions.Columns(2).SortMode = DataGridViewColumnSortMode.NotSortable

        ' Widths are 45.7%, 45.7% and 8% of the grid width, and the twips conversions cancel apart
        ' from rounding. A 500-pixel grid gives 228.5, 228.5 and 40, and CInt rounds 228.5 to the
        ' even 228.
        lvRevokePermissions.Columns(0).Width = CInt(Support.TwipsToPixelsX(Support.PixelsToTwipsX(lvRevokePermissions.Width) * 0.457))
        lvRevokePermissions.Columns(1).Width = CInt(Support.TwipsToPixelsX(Support.PixelsToTwipsX(lvRevokePermissions.Width) * 0.457))
        lvRevokePermissions.Columns(2).Width = CInt(Support.TwipsToPixelsX(Support.PixelsToTwipsX(lvRevokePermissions.Width) * 0.08))

        ' Placeholder row 0 holds only the link text in the Folder Path cell, and the handlers
        ' count it in Rows.Count.
        lvRevokePermissions.Rows.Add("Click here to add shared folder")

        lvRevokePermissions.Rows(0).Cells(0).Style.ForeColor = Color.Blue
        lvRevokePermissions.Rows(0).Cells(0).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)

        ' Clearing the selection keeps the placeholder from appearing selected when the form
        ' opens.
        lvRevokePermissions.ClearSelection()
    End Sub

    Private Sub SelectSharesFromEnterprise(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ViewButton.Click
        ' Errors in this handler are ignored, and execution continues with the next statement.
        On Error Resume Next

        Dim blnAccessPath As Boolean
        Dim objResult As DialogResult = Nothing
        ' Setting the shared flag keeps the Activated handler from acting once the picker has been
        ' used.
        NtfsSecurityReports.ReportHelpers.IsInputAlreadyGiven = True
        _evaluationWarningShown = False

        _searchInfo.IsPermissionsReport = True
        _searchInfo.ReportID = PermissionInfo.ReportKey
        _searchInfo.EnableApplyToOption = False
        _searchInfo.OperationMode = True

        _searchInfo.ReportName = PermissionInfo.ReportKey
        _searchInfo.HostSelectionDescriptionType = SearchInfo.PowerExportActionEnum.PowerExoprtActionSharedFolderSelection

        'Setting the enum object Type for searching for based on User's AD account or Host Based
        If PermissionInfo.ReportKey = "Report213" Or PermissionInfo.ReportKey = "Report222" Or PermissionInfo.ReportKey = "Report211" Or PermissionInfo.ReportKey = "Report213" Or PermissionInfo.ReportKey = "Report214" Then
            _searchInfo.EnumObjectType = 1
        Else
            _searchInfo.EnumObjectType = 2
        End If

        My.Forms.frmEnterpriseWithShares.gobjReportInfo = _searchInfo
        ' The picker runs modally with _searchInfo as its settings.
        objResult = My.Forms.frmEnterpriseWithShares.ShowDialog

        If objResult = Windows.Forms.DialogResult.Cancel Then
            ' Setting the default instance to Nothing disposes it, so the next use of the picker
            ' starts with a fresh form.
            My.Forms.frmEnterpriseWithShares = Nothing
            Exit Sub
        End If
        blnAccessPath = False
        ' blnAccessPath is True when no shares were selected before the picker's results are
        ' collected, and it is passed to CollectSelectedShares.
        If SelectedShares.Count = 0 Then
            blnAccessPath = True
        Else
            blnAccessPath = False
        End If

        ' The enterprise tree is read when the picker's first tab is selected, otherwise the
        ' report tree. The form is disposed only after this read.
        Call CollectSelectedShares(IIf(My.Forms.frmEnterpriseWithShares.MainTabs.SelectedIndex = 0, My.Forms.frmEnterpriseWithShares.tvwEnterprise, My.Forms.frmEnterpriseWithShares.ReportTreeView), False, blnAccessPath)
        My.Forms.frmEnterpriseWithShares = Nothing


        ' The follow-up runs only for user-driven input. Keys Report222 to Report225 take the
        ' per-user path; all other keys take the server path.
        If Not IsInputFromProgram Then
            If PermissionInfo.ReportKey = "Report222" Or PermissionInfo.ReportKey = "Report223" Or PermissionInfo.ReportKey = "Report224" Or PermissionInfo.ReportKey = "Report225" Then
                ProcessSpecicUserShareInput()
            Else
                ProcessServerShareInput()
            End If

        End If
        AddButton.Enabled = (PermissionGrid.Rows.Count > 0)

    End Sub

    Public Sub ProcessSpecicUserShareInput()
        If SelectedShares Is Nothing Then
            SelectedShares = New Collection
        End If

        Dim strFolderPermissionFilterId As Short

        ' The numeric part of REPORT_ID is converted to Short. "Report222" gives 222 and carries
        ' on, while "Report220" returns; a non-numeric remainder throws, with no handler here.
        strFolderPermissionFilterId = Replace(NtfsSecurityReports.ReportHelpers.REPORT_ID, "Report", "")

        If strFolderPermissionFilterId <= 220 Then
            Exit Sub
        End If

        Dim str_ID As List(Of String) = New List(Of String)()

        ' Host names come from the temporary report name for a new run, or from SearchReportName
        ' when a saved search is open.
        If Not IsSearchLoaded Then
            LoadHostNames(TempReportName, str_ID)

        Else
            LoadHostNames(SearchReportName, str_ID)
        End If

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        ' AnyReportMissing checks the Reports-Enumeration-Shares data for these hosts in the
        ' Enumerator database, named according to the back end. IIf evaluates both database-name
        ' calls whichever back end is in use. Domain credentials are collected only when it
        ' returns True.
        If AnyReportMissing(str_ID, "Reports-Enumeration-Shares", IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, NtfsSecurityReports.StartupModule.GObj_DataHandler.DbName("Enumerator"), NtfsSecurityReports.StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator")), NtfsSecurityReports.StartupModule.GObj_DataHandler.GetTableResName("Enumerator")) Then
            CollectDomainCredentials(str_ID)
        End If

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub
    ''' <summary>Adds a row (value, second column, blue "Remove" link) to the grid; run through Invoke from other threads.</summary>
    Private Sub AddRemovableRow(ByVal objGrid As DataGridView, ByVal strValue As String, ByVal strSecond As String)
        ' The cells match the inline branch of AddSharedFolderRow, so rows look the same whichever
        ' thread added them.
        Dim intRow As Integer = objGrid.Rows.Add()
        objGrid.Rows(intRow).Cells(0).Value = strValue
        objGrid.Rows(intRow).Cells(1).Value = strSecond
        objGrid.Rows(intRow).Cells(2).Value = "Remove"
        objGrid.Rows(intRow).Cells(2).Style.ForeColor = Color.Blue
        objGrid.Rows(intRow).Cells(2).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
    End Sub

End Class
End Namespace
