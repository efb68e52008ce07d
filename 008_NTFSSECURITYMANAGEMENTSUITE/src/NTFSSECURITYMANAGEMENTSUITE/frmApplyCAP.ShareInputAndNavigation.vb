' Collects the shared-folder UNC paths for the Apply CAP wizard in FolderGrid and handles Back,
' Next and Cancel across MainTabs' pages. Paths are either typed one at a time (AddShare) or
' loaded from a saved scan profile (LoadProfileShares, AddSharesFromProfile). Before AddShareRow
' records a path, it is checked for UNC form, for duplicates, for domain resolution and for
' existence. AddShareRow writes it to the grid and to the _pendingFolders collection, keyed by the
' lower-cased path. The grid keeps a "Click here to add shared folder" placeholder at row 0, and
' every row count below allows for it. Entering the details page checks that all rows name one
' domain. The evaluation edition stops at five folders.
Imports Pelvera.Windows.Application.UI
Imports System.IO
Imports NTFSSecurityManagementSuiteCommon
Imports NtfsSecurityReports
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmApplyCAP
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Step caption and instruction labels; each page's Enter handler rewrites both, so they always
    ''' describe the page being shown.
    ''' </summary>
    Private WithEvents lblDescrip As System.Windows.Forms.Label
    Private WithEvents lblStep As System.Windows.Forms.Label

#Region "Declarations"

#Region "wizard variables"

    ' path variables

#End Region

#End Region
#Region "Common Methods"


    ''' <summary>
    ''' Check that all the shares in the list belong to the same domain
    ''' </summary>
    ''' <param name="sender">Any Sender Action</param>
    ''' <param name="e">Any Event exposed by sender</param>
    Private Sub ValidateShareList(ByVal sender As Object, ByVal e As System.EventArgs) Handles PageDetails.Enter


        ' strPath and blnSameDomain are only reset in Finally; the outcome rests on objPathList
        ' and the early Returns.
        Dim strPath As String = String.Empty
        Dim objPathList As New List(Of String)
        Dim rowcount As Integer
        Dim X As Integer
        Dim blnSameDomain As Boolean
        ' Row count includes the placeholder row, so a grid with n real shares reports n + 1 here.
        rowcount = FolderGrid.Rows.Count
        X = 0
        Try
            objPathList.Clear()
            ' Collects the domain column (cell 1) of every real row, skipping the placeholder,
            ' which is recognised by its link text in cell 0.
            For X = 0 To rowcount - 1 Step 1
                If FolderGrid.Rows.Item(X).Cells(0).Value = "Click here to add shared folder" Then
                Else
                    objPathList.Add(FolderGrid.Rows.Item(X).Cells(1).Value)
                End If

            Next

            ' Compares each domain with the next one, case-insensitively, so one mismatch anywhere
            ' means the list spans domains. The guard keeps X + 1 inside objPathList, which holds
            ' rowcount - 1 entries. Example: placeholder + "CORP" + "corp" gives rowcount 3; X = 0
            ' compares the two (equal), and X = 1 fails 1 >= 2, so the check passes.
            For X = 0 To rowcount - 1 Step 1
                If rowcount - 2 >= X + 1 Then
                    If Not String.Equals(objPathList.Item(X).ToString, objPathList.Item(X + 1).ToString, StringComparison.InvariantCultureIgnoreCase) Then
                        blnSameDomain = False
                        MsgBox("For the Apply CAP feature, you must enter shares from the same domain.", MsgBoxStyle.Information, GStr_MsgCap)
                        ' Sends the user back to step 1; entering that page runs
                        ' ShowStepOneInstructions, and Back stays disabled there.
                        MainTabs.SelectTab(0)
                        BackButton.Enabled = False
                        Return
                    End If
                End If

            Next

            ' Only the placeholder is left, so the list is empty. The domain loop above has
            ' already done nothing in this case (rowcount - 2 = -1).
            If rowcount = 1 Then
                MsgBox("Add at least one share/folder to the list.", MsgBoxStyle.Information, GStr_MsgCap)
                MainTabs.SelectTab(0)
                BackButton.Enabled = False
                Return
            End If
            ' Only reached when the list is non-empty and single-domain; the labels move on to the
            ' CAP step and Back is re-enabled.
            lblStep.Text = "Step 2 of 4: Select Central Access Policy"
            lblDescrip.Text = "Select a Central Access Policy to apply to the share(s)/folder(s). Click Change to view the available Central Access Policies that can be applied to the selected objects."
            BackButton.Enabled = True
        Catch ex As Exception
            ' Any failure while reading the grid is only logged, and the page stays entered with
            ' its labels unchanged.
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmApplyCAPWizard", "CheckDomainName")
        Finally
            strPath = Nothing
            objPathList = Nothing
            blnSameDomain = Nothing
            rowcount = Nothing
            X = Nothing
        End Try


    End Sub

    ''' <summary>
    ''' Update the step label on the form
    ''' </summary>
    ''' <param name="sender">Any Sender Action</param>
    ''' <param name="e">Any Event exposed by sender</param>
    Private Sub ShowStepOneInstructions(ByVal sender As Object, ByVal e As System.EventArgs) Handles PageFolders.Enter
        ' Resets the caption in case it was changed on a later step, then disables Back because
        ' this is the first step.
        Me.NextButton.Text = "&Next"

        BackButton.Enabled = False
        lblStep.Text = "Step 1 of 4: Configure shared folder-list"

        lblDescrip.Text = "Use the link 'Click here to add shared folder' to add the name of the specific share folders. This will bring up a dialog to input shares in several different ways. After selection, your list of shared folders will be displayed here."
    End Sub

    ''' <summary>
    ''' Runs on every activation but only acts when the report key is "Report255", no saved search
    ''' is loaded and the flag is still unset. It sets ReportHelpers.IsInputAlreadyGiven once the
    ''' first tab is shown with nothing but the placeholder row in the grid.
    ''' </summary>
    Private Sub RefreshInputState(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        If _permissionManagerInfo.ReportKey = "Report255" And Me.IsSearchLoaded = False Then
            'When the scope is globally set we need to load the data in the datagridview first time
            If ReportHelpers.IsInputAlreadyGiven = False Then
                If Me.Visible = True Then
                    ' From here any error inside this handler is ignored, for example a missing
                    ' SelectedTab while the form is still being built.
                    On Error Resume Next

                    If MainTabs.SelectedTab.Text = "1" Then

                        If FolderGrid.Rows.Count <= 1 Then
                            ReportHelpers.IsInputAlreadyGiven = True
                        End If

                    End If
                End If

            End If

        End If
    End Sub

    ''' <summary>
    ''' IsInputAlreadyGiven lives in ReportHelpers rather than on the form, so it must be cleared
    ''' here or the next wizard instance would start with it set.
    ''' </summary>
    Private Sub OnFormClosedResetInput(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        'Release the global if they press close button or ESC key
        ReportHelpers.IsInputAlreadyGiven = False
    End Sub

#End Region


#Region "wizard functions"
    ''' <summary>
    ''' Asks for confirmation only when Cancel set IsDialogCancelled. Answering No cancels the close
    ''' and keeps the cancelled state and DialogResult; Yes lets the close go ahead.
    ''' </summary>
    Private Sub ConfirmCloseWizard(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        If _permissionManagerInfo.IsDialogCancelled Then
            Dim result As DialogResult = MessageBox.Show("Are you sure you want to close the Apply CAP wizard?", GStr_MsgCap, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            If result = Windows.Forms.DialogResult.No Then
                e.Cancel = True
                _permissionManagerInfo.IsDialogCancelled = True
                Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            End If
        End If
    End Sub


    ''' <summary>
    ''' Validates the typed path and appends it as one row. It stops at the first failed check, and
    ''' each failure has its own message.
    ''' </summary>
    Private Sub AddShare(ByVal sender As Object, ByVal e As System.EventArgs) Handles AddButton.Click

        Dim blnIsMaxLimitReached As Boolean

        On Error GoTo err_handler

        Dim strScanDomainName As String
        Dim strComputerName As String = String.Empty

        Dim strDomainControllerName As String
        Dim dctADsPath As String
        Dim strErrDescription As String

        strScanDomainName = String.Empty
        strDomainControllerName = String.Empty
        strErrDescription = String.Empty

        ' Path
        Dim strPath As String
        ' _evalLimitShown is reset so that AddShareRow may show the evaluation-limit message again
        ' for this attempt.
        strPath = Trim(FolderPathTextBox.Text)
        _evalLimitShown = False

        ' Drops a single trailing backslash, so "\\srv\share\" becomes "\\srv\share". That is the
        ' form used for the duplicate check and as the collection key.
        If Strings.Right(strPath, 1) = "\" Then
            strPath = Mid(strPath, 1, Len(strPath) - 1)
        End If
        'check whether the path is proper
        If ReportHelpers.IsValidUNCPath(strPath) = False Then
            MsgBox("The share/folder UNC path is incorrect.", MsgBoxStyle.Exclamation, GStr_MsgCap)
            Exit Sub
        End If

        If ReportHelpers.ListItemPresentBR(FolderGrid, strPath) = True Then
            MsgBox("The specified share/folder UNC path already exists in the list.", MsgBoxStyle.Exclamation, GStr_MsgCap)
            Exit Sub
        End If

        Dim Args4 As Object
        ' Outside the full version the domain is resolved once here, without AD path or DC
        ' outputs. Failure stops the add, with the error text taken from Args4(1) when the call
        ' supplies it.
        If GB_FullVersion = False Then

            If NTFSSecurityManagementSuiteCommon.mGlob.GetComputerNameFromUncPath(strPath, strComputerName) = True Then

                If NTFSSecurityManagementSuiteCommon.mGlob.GetComputerDomainName(strComputerName, Nothing, Nothing, True, Me.Handle.ToInt32, strScanDomainName, strDomainControllerName, Args4) = True Then

                    If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strScanDomainName) Then
                        MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, GStr_MsgCap)
                        Exit Sub
                    End If

                Else
                    strErrDescription = "An unknown error occurred."
                    If Not IsNothing(Args4) Then
                        strErrDescription = Args4(1)
                        Args4 = Nothing
                    End If
                    MsgBox("Unable to determine domain name to which the computer belongs." & vbCrLf & vbCrLf & "The following error occurred while connecting to " & Trim(strComputerName) & ":" & vbCrLf & strErrDescription, MsgBoxStyle.Exclamation, GStr_MsgCap)
                    Exit Sub
                End If

            End If
        End If
        ' Resolves the computer's domain and domain controller for every edition. If the computer
        ' name can't be taken from the path, both names stay empty and the row gets a blank domain
        ' below.
        If NTFSSecurityManagementSuiteCommon.mGlob.GetComputerNameFromUncPath(strPath, strComputerName) = True Then
            Dim strDc, strAdsPath As String
            strAdsPath = Nothing
            strDc = Nothing
            If NTFSSecurityManagementSuiteCommon.mGlob.GetComputerDomainName(strComputerName, strAdsPath, strDc, True, Me.Handle.ToInt32, strScanDomainName, strDomainControllerName, Args4) = True Then

                If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strScanDomainName) Then
                    MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, GStr_MsgCap)
                    Exit Sub
                End If
            Else
                strErrDescription = "An unknown error occurred."
                If Not IsNothing(Args4) Then
                    strErrDescription = Args4(1)
                    Args4 = Nothing
                End If
                MsgBox("Unable to determine domain name to which the computer belongs." & vbCrLf & vbCrLf & "The following error occurred while connecting to " & Trim(strComputerName) & ":" & vbCrLf & strErrDescription, MsgBoxStyle.Exclamation, GStr_MsgCap)
                Exit Sub
            End If

        End If


        'Calculate Domain and Domain Controller Names
        If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strScanDomainName) = False And NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strDomainControllerName) = False Then
            dctADsPath = String.Empty
            dctADsPath = "D" + strScanDomainName + "\" + strDomainControllerName
            If Directory.Exists(strPath) = False And File.Exists(strPath) = False Then
                MsgBox("Unable to access """ + strPath + """", MsgBoxStyle.Exclamation, GStr_MsgCap)
                ' On an unreachable path the text box is left as typed so the user can correct it.
                GoTo exit_handler
            Else
                AddShareRow(FolderGrid, strPath, _pendingFolders, strScanDomainName, blnIsMaxLimitReached)
            End If
        Else
            'Check for the presence of the file
            If Directory.Exists(strPath) = False And File.Exists(strPath) = False Then
                MsgBox("Unable to access """ + strPath + """", MsgBoxStyle.Exclamation, GStr_MsgCap)
                GoTo exit_handler
            Else
                AddShareRow(FolderGrid, strPath, _pendingFolders, "", blnIsMaxLimitReached)
            End If
        End If
        ' Remove is only useful when at least one real row exists beside the placeholder.
        RemoveButton.Enabled = FolderGrid.Rows.Count > 1
        FolderPathTextBox.Text = Nothing

exit_handler:
        If Not IsNothing(Args4) Then
            Args4 = Nothing
        End If
        Exit Sub
' Any runtime error raised after On Error GoTo lands here and is only logged; the grid keeps
' whatever was added before the error.
err_handler:
        WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmApplyCAPWizard", "btnAdd_Click")
    End Sub

    ''' <summary>
    ''' Ignores the placeholder item and an empty selection. Otherwise it loads that profile's saved
    ''' shares into _shareDomains and starts the status updater's "AddProfileShares" process.
    ''' </summary>
    Private Sub LoadProfileShares(ByVal sender As Object, ByVal e As System.EventArgs) Handles ScanProfileCombo.SelectedIndexChanged


        Dim lstProfileListWrapper As New List(Of ShareDomainWrapper)
        Try

            If ScanProfileCombo.Items.Count > 0 Then
                If ScanProfileCombo.Text.ToString <> "--Select a Profile--" Then
                    If ScanProfileCombo.Text.ToString <> "" Then
                        ReportHelpers.GetSavedShareFolders(ScanProfileCombo.Text, lstProfileListWrapper)
                        'Add the shares returned from the statement above into the share list
                        _shareDomains = lstProfileListWrapper
                        objStatusUpdater.StartProcess(Nothing, "AddProfileShares", Nothing)

                    End If
                End If
            End If


            RemoveButton.Enabled = FolderGrid.Rows.Count > 1

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmApplyCAPWizard", "cmbScanProfile")
        End Try
    End Sub

    ''' <summary>
    ''' Adds each share of a profile list to the given grid, using the same checks as AddShare. An
    ''' invalid UNC path ends the whole load, while a share that fails a per-share check is skipped
    ''' and the loop goes on.
    ''' </summary>
    Public Sub AddSharesFromProfile(ByRef objListView As DataGridView, ByVal dctUserAccounts As List(Of ShareDomainWrapper))

        Dim blnIsMaxLimitReached As Boolean
        Dim strComputerName As String

        Dim Args4 As Object
        Dim strErrDescription As String
        ' Holds computer names whose domain lookup failed to connect. Later shares on those
        ' computers skip the lookup and are then not added, so each failing computer produces one
        ' error message rather than one per share.
        Dim objDupshareList As List(Of String)

        Try

            strComputerName = String.Empty
            Args4 = Nothing
            strErrDescription = String.Empty
            objDupshareList = New List(Of String)

            If dctUserAccounts.Count > 0 Then
                Dim objShare As ShareDomainWrapper
                Dim strSharePath As String
                Dim strDomainName As String
                Dim strDcName As String

                _evalLimitShown = False

                For Each objShare In dctUserAccounts

                    objStatusUpdater.OnProcessStatusUpdate("Loading shares from the Scan profile")
                    strSharePath = objShare.SharePath
                    ' Reset for every share, so when the evaluation limit is hit the message shows
                    ' and the loop ends on that share.
                    _evalLimitShown = False
                    If Strings.Right(strSharePath, 1) = "\" Then
                        strSharePath = Mid(strSharePath, 1, Len(strSharePath) - 1)
                    End If
                    'check whether the path is proper
                    If ReportHelpers.IsValidUNCPath(strSharePath) = False Then
                        MsgBox("The share/folder UNC path is incorrect.", MsgBoxStyle.Exclamation, GStr_MsgCap)
                        ' Resetting the combo text to the placeholder marks the profile as not
                        ' loaded.
                        ScanProfileCombo.Text = "--Select a Profile--"
                        Exit Sub
                    Else

                        'Check whether the file is present in the list
                        If ReportHelpers.ListItemPresentBR(objListView, strSharePath) = True Then
                        Else
                            strDomainName = String.Empty
                            strDcName = String.Empty

                            ' Outside the full version a successful lookup jumps to L_Validation,
                            ' which looks the domain up again. An empty domain result is not
                            ' recorded in objDupshareList, so the same computer is queried and
                            ' reported again for its next share.
                            If GB_FullVersion = False Then
                                If NTFSSecurityManagementSuiteCommon.mGlob.GetComputerNameFromUncPath(strSharePath, strComputerName) = True Then
                                    If objDupshareList.Contains(strComputerName) = False Then
                                        If NTFSSecurityManagementSuiteCommon.mGlob.GetComputerDomainName(strComputerName, Nothing, Nothing, True, Me.Handle.ToInt32, strDomainName, strDcName, Args4) = True Then
                                            If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strDomainName) = False Then
                                                GoTo L_Validation
                                            Else
                                                MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, GStr_MsgCap)
                                                ScanProfileCombo.Text = "--Select a Profile--"
                                                Continue For

                                            End If
                                        Else
                                            strErrDescription = "An unknown error occurred."
                                            If Not IsNothing(Args4) Then
                                                strErrDescription = Args4(1)
                                                Args4 = Nothing
                                            End If
                                            MsgBox("Unable to determine domain name to which the computer belongs." & vbCrLf & vbCrLf & "The following error occurred while connecting to " & Trim(strComputerName) & ":" & vbCrLf & strErrDescription, MsgBoxStyle.Exclamation, GStr_MsgCap)
                                            ScanProfileCombo.Text = "--Select a Profile--"
                                            objDupshareList.Add(strComputerName)
                                            Continue For
                                        End If
                                    End If
                                End If
                            End If
L_Validation:

                            ' Lookup done for every edition. Success jumps straight to L_All_Set,
                            ' and a connection failure records the computer so it is skipped from
                            ' then on.
                            If NTFSSecurityManagementSuiteCommon.mGlob.GetComputerNameFromUncPath(strSharePath, strComputerName) = True Then
                                If objDupshareList.Contains(strComputerName) = False Then
                                    If NTFSSecurityManagementSuiteCommon.mGlob.GetComputerDomainName(strComputerName, Nothing, Nothing, True, Me.Handle.ToInt32, strDomainName, strDcName, Args4) = True Then
                                        If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strDomainName) = False Then
                                            GoTo L_All_Set
                                        Else
                                            MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, GStr_MsgCap)
                                            ScanProfileCombo.Text = "--Select a Profile--"
                                            Continue For

                                        End If
                                    Else
                                        strErrDescription = "An unknown error occurred."
                                        If Not IsNothing(Args4) Then
                                            strErrDescription = Args4(1)
                                            Args4 = Nothing
                                        End If
                                        MsgBox("Unable to determine domain name to which the computer belongs." & vbCrLf & vbCrLf & "The following error occurred while connecting to " & Trim(strComputerName) & ":" & vbCrLf & strErrDescription, MsgBoxStyle.Exclamation, GStr_MsgCap)
                                        ScanProfileCombo.Text = "--Select a Profile--"
                                        objDupshareList.Add(strComputerName)
                                        Continue For
                                    End If
                                End If
                            End If
L_All_Set:


                            ' Only computers that never failed a lookup get their shares added; a
                            ' name found in objDupshareList reaches here and is dropped without a
                            ' message.
                            If objDupshareList.Contains(strComputerName) = False Then

                                ' The collection is created on first use here, so the profile load
                                ' works even when no share has been typed before.
                                If _pendingFolders Is Nothing Then
                                    _pendingFolders = New Collection
                                End If

                                ' Existence is tested on the trimmed path. The row then stores the
                                ' trimmed path and the profile's saved DomainName rather
                                ' than the domain just looked up.
                                If Directory.Exists(strSharePath) = False And File.Exists(strSharePath) = False Then
                                    MsgBox("Unable to access """ + strSharePath + """", MsgBoxStyle.Exclamation, GStr_MsgCap)
                                    Continue For
                                Else
                                    'Shared path with domain name
                                    AddShareRow(objListView, strSharePath, _pendingFolders, objShare.DomainName, blnIsMaxLimitReached)
                                    ' AddShareRow sets this flag only when it refuses a row at the
                                    ' evaluation limit, so the remaining profile shares are not
                                    ' tried.
                                    If blnIsMaxLimitReached = True Then
                                        Exit For
                                    End If
                                End If

                            End If
                        End If
                    End If

                Next
            End If
        Catch ex As Exception
            ' Errors end the loop and are only logged; rows already added stay in the grid and in
            ' the collection.
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmApplyCAPWizard", "AddSharesFromProfile")
        End Try
    End Sub


    ''' <summary>
    ''' Add items to list with basic validations
    ''' </summary>
    ''' <param name="lvwList">Grid to which the row is added</param>
    ''' <param name="strValue">string value</param>
    ''' <param name="dctValue">Collection value</param>
    ''' <remarks></remarks>
    Private Sub AddShareRow(ByRef lvwList As DataGridView, ByRef strValue As String, ByRef dctValue As Collection, ByVal strDomainName As String, ByRef IsOverflow As Boolean)

        ' Records one share: a SharedFolderInfo goes into dctValue under the lower-cased path, and
        ' a row with path, domain and a "Remove" link goes into the grid. Runtime errors are
        ' passed over because of On Error Resume Next.
        Dim objFolderInfo As SharedFolderInfo
        Dim blnIncludeSub As Boolean
        Dim intLevel As Int16
        Dim myRowIndex As Integer
        Dim objGrid As DataGridView
        Dim strRowValue As String

        On Error Resume Next

        ' _isApplyToSubfolders chooses the branch below. The evaluation edition takes the capped
        ' branch; every other edition adds rows without a limit.
        If gFennodexEvalType = FENNODEXEvalType.Evaluation Then
            _isApplyToSubfolders = True

        Else
            _isApplyToSubfolders = False

        End If
        Dim LB_ColumnData() As String
        If Not lvwList Is Nothing Then

            'Check for the presence of the file
            Err.Clear()
            If LB_ColumnData Is Nothing Then
                If _isApplyToSubfolders = False Then
                    Err.Clear()
                    objFolderInfo = New SharedFolderInfo
                    objFolderInfo.SharedFolderName = strValue
                    blnIncludeSub = objFolderInfo.IncludeSubFolders
                    intLevel = objFolderInfo.SubFolderLevel
                    ' Keying by LCase makes "\\SRV\Share" and "\\srv\share" the same key.
                    ' Collection.Add raises on a duplicate key, and On Error Resume Next carries
                    ' on to add the grid row anyway.
                    dctValue.Add(objFolderInfo, LCase(strValue))

                    objFolderInfo = Nothing
                    ' Profile loading may call this from a thread that doesn't own the grid, so
                    ' the row is then added on the grid's own thread through AddRemovableRow.
                    If lvwList.InvokeRequired Then

                        objGrid = lvwList
                        strRowValue = strValue
                        lvwList.Invoke(New Action(Of DataGridView, String, String)(AddressOf AddRemovableRow), objGrid, strRowValue, strDomainName)

                    Else
                        ' Same cell layout as AddRemovableRow: cell 0 path, cell 1 domain, cell 2
                        ' a blue underlined "Remove" link.
                        myRowIndex = lvwList.Rows.Add()
                        lvwList.Rows(myRowIndex).Cells(0).Value = strValue
                        lvwList.Rows(myRowIndex).Cells(1).Value = strDomainName
                        lvwList.Rows(myRowIndex).Cells(2).Value = "Remove"
                        lvwList.Rows(myRowIndex).Cells(2).Style.ForeColor = Color.Blue
                        lvwList.Rows(myRowIndex).Cells(2).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
                    End If


                Else
                    ' Row count minus the placeholder gives the number of real shares. Five real
                    ' rows give 6 - 1 = 5, which fails the check, so at most five shares are
                    ' accepted.
                    Dim iIndex As Integer = lvwList.Rows.Count - 1
                    If iIndex < 5 Then
                        Err.Clear()
                        objFolderInfo = New SharedFolderInfo
                        objFolderInfo.SharedFolderName = strValue
                        blnIncludeSub = objFolderInfo.IncludeSubFolders
                        intLevel = objFolderInfo.SubFolderLevel
                        dctValue.Add(objFolderInfo, LCase(strValue))

                        objFolderInfo = Nothing
                        If lvwList.InvokeRequired Then

                            objGrid = lvwList
                            strRowValue = strValue
                            lvwList.Invoke(New Action(Of DataGridView, String, String)(AddressOf AddRemovableRow), objGrid, strRowValue, strDomainName)

                        Else
                            myRowIndex = lvwList.Rows.Add()
                            lvwList.Rows(myRowIndex).Cells(0).Value = strValue
                            lvwList.Rows(myRowIndex).Cells(1).Value = strDomainName
                            lvwList.Rows(myRowIndex).Cells(2).Value = "Remove"
                            lvwList.Rows(myRowIndex).Cells(2).Style.ForeColor = Color.Blue
                            lvwList.Rows(myRowIndex).Cells(2).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
                        End If

                    Else
                        ' The limit message and the overflow flag are raised only once until the
                        ' caller resets _evalLimitShown. Later refusals stay silent and leave
                        ' IsOverflow as it was.
                        If _evalLimitShown = False Then
                            _evalLimitShown = True
                            MsgBox("The Evaluation version only allows to use 5 shared folders", MsgBoxStyle.Information, GStr_MsgCap)
                            IsOverflow = True
                        End If
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Loads the saved share profiles before the form is shown
    ''' </summary>
    ''' <param name="e">Event Args</param>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        ' Fills the profile combo before MyBase.OnLoad raises Load, so LoadWizardPage and any
        ' profile selection see the saved profiles.
        ReportHelpers.LoadSavedShareProfiles(ScanProfileCombo)

        MyBase.OnLoad(e)
    End Sub

    Private Sub LoadWizardPage(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim debug_str As String = String.Empty
        Try

            ' Makes sure the Enumerator, ViewReport and Permission Manager stores exist for the
            ' configured back end, Access or SQL Server. Any other back-end value skips these
            ' checks.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                StartupModule.GObj_DataHandler.CheckDb("Enumerator")
                StartupModule.GObj_DataHandler.CheckDb("ViewReport")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                StartupModule.GObj_DataHandler.CheckSQLDBTables("Enumerator")
                StartupModule.GObj_DataHandler.CheckSQLDBTables("ViewReport")
            End If

            _permissionManagerInfo.ReportKey = ReportHelpers.REPORT_ID

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                StartupModule.GObj_DataHandler.CheckDb("Permission Manager")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                StartupModule.GObj_DataHandler.CheckSQLDBTables("Permission Manager")
            End If

            ' The grid has to be rebuilt with its placeholder row before an existing search is
            ' loaded into it.
            ConfigureShareGrid(FolderGrid)
            ' A default report name from today's date and the current time, with colons turned
            ' into dots.
            TempReportName = VB6.Format(Today, "yyyy-mm-dd") & " " & Replace(TimeOfDay, ":", ".")
            If IsSearchLoaded Then
                LoadExistingSearch(SearchReportName)
            Else
                ' A new search starts with the first Central Access Policy selected; an empty list
                ' raises here and is only logged.
                CapCombo.SelectedItem = CapCombo.Items(0)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmApplyCAPWizard", "Load ApplyCAPWizard")
        End Try
    End Sub

    ''' <summary>
    ''' Initialise columns of the share grid
    ''' </summary>
    ''' <param name="lvwInLVW">Grid to be initialised</param>
    Private Sub ConfigureShareGrid(ByRef lvwInLVW As DataGridView)

        ' Shows the shares as a read-only three-column grid whose first row is the clickable
        ' placeholder.
        lvwInLVW.Refresh()

        lvwInLVW.AllowUserToAddRows = False
        lvwInLVW.AllowUserToResizeRows = False
        lvwInLVW.ReadOnly = True
        lvwInLVW.RowHeadersVisible = False

        lvwInLVW.Rows.Clear()
        lvwInLVW.Columns.Clear()
        lvwInLVW.Columns.Add("Folder Path", "Folder Path")
        lvwInLVW.Columns.Add("Domain Name", "Domain Name")
        lvwInLVW.Columns.Add("Remove", "Remove")
        ' Sorting is turned off so the placeholder stays at row 0, which the counts in
        ' ValidateShareList and AddShareRow rely on.
        lvwInLVW.Columns(0).SortMode = DataGridViewColumnSortMode.NotSortable
        lvwInLVW.Columns(1).SortMode = DataGridViewColumnSortMode.NotSortable
        lvwInLVW.Columns(2).SortMode = DataGridViewColumnSortMode.NotSortable
        ' Column widths are 45.7 %, 45.7 % and 8 % of the grid width, passed through a twips round
        ' trip. At 96 DPI a 500-pixel grid gives 7500 twips × 0.457 = 3427.5 twips = 228.5 px,
        ' which CInt rounds to 228.
        lvwInLVW.Columns(0).Width = CInt(VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(lvwInLVW.Width) * 0.457))
        lvwInLVW.Columns(1).Width = CInt(VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(lvwInLVW.Width) * 0.457))
        lvwInLVW.Columns(2).Width = CInt(VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(lvwInLVW.Width) * 0.08))
        ' The placeholder's text in cell 0 is how ValidateShareList tells it apart from real
        ' shares.
        lvwInLVW.Rows.Add("Click here to add shared folder")
        lvwInLVW.Rows(0).Cells(0).Style.ForeColor = Color.Blue
        lvwInLVW.Rows(0).Cells(0).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)

        lvwInLVW.ClearSelection()
    End Sub

#End Region

    ''' <summary>Adds a row (value, second column, blue "Remove" link) to the grid; run through Invoke from other threads.</summary>
    Private Sub AddRemovableRow(ByVal objGrid As DataGridView, ByVal strValue As String, ByVal strSecond As String)
        ' Builds the same row layout as AddShareRow's direct branch.
        Dim intRow As Integer = objGrid.Rows.Add()
        objGrid.Rows(intRow).Cells(0).Value = strValue
        objGrid.Rows(intRow).Cells(1).Value = strSecond
        objGrid.Rows(intRow).Cells(2).Value = "Remove"
        objGrid.Rows(intRow).Cells(2).Style.ForeColor = Color.Blue
        objGrid.Rows(intRow).Cells(2).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
    End Sub

    ''' <summary>Back: the previous step (the wizard's steps are MainTabs' pages in order).</summary>
    Private Sub OnBackClicked(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BackButton.Click
        ' The guard keeps Back on the first page from doing anything. Changing the page runs that
        ' page's Enter handler.
        If MainTabs.SelectedIndex > 0 Then MainTabs.SelectTab(MainTabs.SelectedIndex - 1)
        ' Restores the caption so that, after leaving the summary step, the button moves forward
        ' again instead of finishing.
        NextButton.Text = "&Next"
    End Sub

    ''' <summary>Cancel: the selection is marked cancelled, so closing asks for confirmation (ConfirmCloseWizard).</summary>
    Private Sub OnCancelClicked(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        _permissionManagerInfo.IsDialogCancelled = True
        Me.Close()
    End Sub

    ''' <summary>
    ''' Next moves one step on (each page's Enter handler checks its step). On the summary step the
    ''' caption is "&amp;Finish": a named template is saved (SaveSearch), an unnamed run only collects
    ''' the selection (CollectWizardResults); both hand it back and close the wizard.
    ''' </summary>
    Private Sub OnNextClicked(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NextButton.Click
        ' Read before the Try so both Finish paths use the same trimmed name.
        Dim strSearchName As String = ReportNameTextBox.Text.Trim()
        Try
            If NextButton.Text = "&Finish" Then
                Cursor.Current = Cursors.WaitCursor
                ' Disabled so a second click can't submit again while the results are being saved
                ' or collected.
                NextButton.Enabled = False
                ' Only a new, unnamed search skips saving. A loaded search goes to SaveSearch even
                ' when the name box is empty.
                If String.IsNullOrEmpty(strSearchName) And Not IsSearchLoaded Then
                    CollectWizardResults(ReportHelpers.REPORT_ID, FolderGrid, CapCombo, "<New search(unsaved)>")
                Else
                    SaveSearch(False, strSearchName)
                End If
            ElseIf MainTabs.SelectedIndex < MainTabs.TabCount - 1 Then
                ' Moves forward one page unless this is already the last one. The new page's Enter
                ' handler may send the user back, as ValidateShareList does.
                MainTabs.SelectTab(MainTabs.SelectedIndex + 1)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmApplyCAPWizard", "save search")
            ' Restores the cursor and the button so the user can try Finish again after reading
            ' the error.
            Cursor.Current = Cursors.Default
            NextButton.Enabled = True
            MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

End Class
End Namespace
