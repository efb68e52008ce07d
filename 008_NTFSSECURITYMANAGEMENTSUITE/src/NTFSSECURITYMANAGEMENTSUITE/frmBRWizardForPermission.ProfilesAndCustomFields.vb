' Handles the profile and column side of the permission wizard. Choosing a saved account profile
' fills grdSelectedAccounts. Choosing a saved share profile stores its shares and starts
' objStatusUpdater's "AddProfileShares" process, and AddSharesFromProfile checks each share and
' adds it to a grid. Removing rows keeps FinishButton enabled only while grdFolders has rows. The
' filter and customize buttons open modal dialogs whose results are copied back into
' FilterConditions, the account flags and CustomFields, and GetFields maps a report key to its
' default columns and rebuilds Fields from them. Handlers with a Try block write errors to
' mGlob.WriteToLog rather than showing them.
Imports Microsoft.VisualBasic.Compatibility
Imports Pelvera.Windows.Application.UI
Imports NTFSSecurityManagementSuiteCommon
Imports NtfsSecurityReports

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmBRWizardForPermission
    Inherits Form

    'Execute Form remove item
    Public Sub RemoveListItem(ByRef lvFolder As ListView)
        ' Holds the index that the last selected item removed had at its removal, and stays 0 when
        ' nothing was selected; it decides which neighbour is selected afterwards.
        Dim intListIndex As Integer = 0
        Try
            If lvFolder.SelectedItems.Count > 0 Then
                Dim iLVItem As ListViewItem
                For Each iLVItem In lvFolder.SelectedItems
                    intListIndex = iLVItem.Index
                    lvFolder.Items.Remove(iLVItem)
                Next
            End If

            ' A remaining item is selected after removal so that the list keeps a current row.
            If lvFolder.Items.Count > 0 Then
                If intListIndex <> -1 Then
                    If intListIndex > lvFolder.Items.Count Then
                        lvFolder.Items(intListIndex).Selected = True
                    Else
                        ' This normally selects the row just above the removed position. For
                        ' example, removing index 3 from five items selects the item now at index
                        ' 2, and removing index 0 selects the new first item.
                        If intListIndex > 0 Then
                            lvFolder.Items(intListIndex - 1).Selected = True
                        Else
                            If intListIndex = 0 Then
                                lvFolder.Items(0).Selected = True
                            Else
                                lvFolder.Items(lvFolder.Items.Count - 1).Selected = True
                            End If
                        End If
                    End If
                Else
                    lvFolder.Items(lvFolder.Items.Count - 1).Selected = True
                End If
            End If
            ' FinishButton follows grdFolders, not the list passed in, so it stays enabled while
            ' any folder row remains.
            If grdFolders.Rows.Count > 0 Then
                FinishButton.Enabled = True
            Else
                FinishButton.Enabled = False
            End If
        Catch objExcep As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "RemoveListItem")
            ' On a failure the last item is selected as a fallback so the list still has a
            ' selection.
            If lvFolder.Items.Count > 0 Then lvFolder.Items(lvFolder.Items.Count - 1).Selected = True
        End Try
    End Sub

    ''' <summary>
    ''' Removes the selected items like RemoveListItem but selects no neighbour afterwards; it still
    ''' refreshes FinishButton from grdFolders.
    ''' </summary>
    Public Sub RemoveListItem_rt(ByRef lvFolder As ListView)
        Try
            If lvFolder.SelectedItems.Count > 0 Then
                Dim iLVItem As ListViewItem
                For Each iLVItem In lvFolder.SelectedItems
                    lvFolder.Items.Remove(iLVItem)
                Next
            End If
            If grdFolders.Rows.Count > 0 Then
                FinishButton.Enabled = True
            Else
                FinishButton.Enabled = False
            End If
        Catch objExcep As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "RemoveListItem")
        End Try
    End Sub

    Private Sub LoadSelectedProfileAccounts(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TargetComboBox.SelectedIndexChanged
        Dim dctUserAccounts As Dictionary(Of String, List(Of String)) = New Dictionary(Of String, List(Of String))()
        Try
            ' The placeholder text or an empty text means no profile is chosen, so nothing is
            ' loaded; the remove button state is refreshed in either case.
            If TargetComboBox.Items.Count > 0 AndAlso TargetComboBox.Text.ToString() <> "--Select a Profile--" And TargetComboBox.Text.ToString() <> "" Then
                ' The dictionary goes to GetSavedUserAccounts with the profile name from the combo
                ' and is then handed to AddAccountsFromProfile for grdSelectedAccounts.
                ReportHelpers.GetSavedUserAccounts(TargetComboBox.Text, dctUserAccounts)
                Call AddAccountsFromProfile(grdSelectedAccounts, dctUserAccounts)
            End If
            Call UpdateRemoveButtonState()
        Catch ex As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "cboSavedUserProfiiles")
        End Try
    End Sub

    Private Sub CreateProfileClicked(eventSender As Object, eventArgs As EventArgs)
        'Creates a new account profile.
        ReportHelpers.CreateAccountProfile(TargetComboBox)
    End Sub

    Private Sub EditProfileClicked(eventSender As Object, eventArgs As EventArgs)
        Dim strProfileName As String = String.Empty
        Dim strFileUpload As String = String.Empty
        Try
            If TargetComboBox.Items.Count > 0 Then
                If TargetComboBox.SelectedIndex >= 0 Then
                    ' Entries whose item data is -1 are skipped, so only entries with other item
                    ' data can be edited; the name passed on is the entry's display string.
                    If Not CType(Compatibility.VB6.GetItemData(TargetComboBox, TargetComboBox.SelectedIndex), Integer) = -1 Then
                        'Edits the selected User Profile
                        strProfileName = CStr(Compatibility.VB6.GetItemString(TargetComboBox, TargetComboBox.SelectedIndex))
                        ReportHelpers.EditAccountProfile(strProfileName)

                    End If
                End If
            End If
        Catch expError As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "cmdEditUserProf_Click")
        End Try
    End Sub

    Private Sub ResetClicked(eventSender As Object, eventArgs As EventArgs) Handles SearchButton.Click
        Try
            'Clears the grid containing the list of user/group accounts added
            If grdSelectedAccounts.Rows.Count > 0 Then grdSelectedAccounts.Rows.Clear()
            ' Restoring the placeholder text returns the combo to its unselected state, a text
            ' that LoadSelectedProfileAccounts ignores.
            TargetComboBox.Text = "--Select a Profile--"
        Catch expError As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "cmdReset_Click")
        End Try

    End Sub

    Private Sub ShowUserProfileTip(ByVal sender As Object, ByVal e As System.EventArgs) Handles ClearButton.Click
        ' The same combo is passed as both control arguments of ShowTipForUserProfile.
        ReportHelpers.ShowTipForUserProfile(HintToolTip, TargetComboBox, TargetComboBox)
    End Sub

    Private Sub ShowShareProfileTip(ByVal sender As Object, ByVal e As System.EventArgs) Handles ValidateButton.Click
        ReportHelpers.ShowTipForUserProfile(HintToolTip, ScopeComboBox, ScopeComboBox)
    End Sub

    Private Sub LoadSharesFromProfile(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ScopeComboBox.SelectedIndexChanged
        Dim dctShares As List(Of ShareDomainWrapper) = New List(Of ShareDomainWrapper)
        Try
            If ScopeComboBox.Items.Count > 0 Then
                ' The placeholder and empty text are skipped as meaning no share profile is
                ' chosen.
                If ScopeComboBox.Text.ToString <> "--Select a Profile--" Then
                    If ScopeComboBox.Text.ToString <> "" Then
                        'Gets the stored shares in the selected share profile
                        ReportHelpers.GetSavedShareFolders(ScopeComboBox.Text, dctShares)
                        ' _shareDomains is assigned before StartProcess, so the loaded list is in
                        ' place when the "AddProfileShares" process starts.
                        _shareDomains = dctShares
                        objStatusUpdater.StartProcess(Nothing, "AddProfileShares", Nothing)
                    End If
                End If
            End If
            Call UpdateControlStates()
        Catch expError As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "cboSavedUserProfiiles")
        End Try
    End Sub

    ''' <summary>
    ''' Adds each share from a profile to the grid in this order: trim a trailing backslash, check
    ''' the UNC form, skip paths already in grdFolders, resolve the server's domain, check the
    ''' path exists, add the row. A failure on one share skips only that share.
    ''' </summary>
    Public Sub AddSharesFromProfile(ByRef objListView As DataGridView, ByVal dctUserAccounts As List(Of ShareDomainWrapper))
        Try
            Dim strSvrName As String = String.Empty
            Dim objInterface As Object = Nothing
            Dim strFinalErrStr As String = String.Empty
            Dim lstScanned As New List(Of String)
            ' An empty list adds nothing; inside the loop the status text is posted once for each
            ' share.
            If dctUserAccounts.Count > 0 Then
                For Each shareInfo As ShareDomainWrapper In dctUserAccounts
                    objStatusUpdater.OnProcessStatusUpdate("Loading shares from the Scan profile")
                    Dim strShare As String = shareInfo.SharePath
                    ' A single trailing backslash is dropped, so "\\srv\data\" becomes
                    ' "\\srv\data" before validation and the duplicate check.
                    If Microsoft.VisualBasic.Right(strShare, 1) = "\" Then
                        strShare = Microsoft.VisualBasic.Mid(strShare, 1, Len(strShare) - 1)
                    End If
                    If (Not ReportHelpers.IsValidUNCPath(strShare)) Then
                        MsgBox("The share/folder UNC path """ & strShare & """ is incorrect.", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                        Continue For
                    End If
                    ' Shares already listed in grdFolders are skipped without a message.
                    If (ReportHelpers.ListItemPresentBR(grdFolders, strShare)) Then
                        Continue For
                    End If

                    Dim strDomain As String = String.Empty
                    Dim strTarget As String = String.Empty

                    ' When GB_FullVersion is False, the server name and domain are resolved here
                    ' first; the general lookup below then runs again for the same share.
                    If mGlob.GB_FullVersion = False Then
                        If NTFSSecurityManagementSuiteCommon.mGlob.GetComputerNameFromUncPath(strShare, strSvrName) Then
                            ' lstScanned only receives servers whose domain lookup failed, so
                            ' later shares on such a server are skipped without repeating the
                            ' error message.
                            If lstScanned.Contains(strSvrName) Then
                                Continue For
                            End If
                            If NTFSSecurityManagementSuiteCommon.mGlob.GetComputerDomainName(strSvrName, Nothing, Nothing, True, Me.Handle.ToInt32(), strDomain, strTarget, objInterface) Then
                                ' A lookup that succeeds but yields an empty domain skips the
                                ' share and resets the combo, but the server is not added to
                                ' lstScanned, so its next share is tried again.
                                If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strDomain) Then
                                    MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                                    ScopeComboBox.Text = "--Select a Profile--"
                                    Continue For
                                End If
                            Else
                                strFinalErrStr = "An unknown error occurred."
                                ' When the lookup returns objInterface, its element at index 1
                                ' supplies the error text, and it is cleared before the next
                                ' share's lookup.
                                If Not IsNothing(objInterface) Then
                                    strFinalErrStr = objInterface(1)
                                    objInterface = Nothing
                                End If
                                MsgBox("Unable to determine domain name to which the computer belongs." & vbNewLine & vbNewLine & "The following error occurred while connecting to " & Trim(strSvrName) & ":" & vbNewLine & strFinalErrStr, MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                                ScopeComboBox.Text = "--Select a Profile--"

                                lstScanned.Add(strSvrName)
                                Continue For
                            End If
                        End If
                    End If

                    If NTFSSecurityManagementSuiteCommon.mGlob.GetComputerNameFromUncPath(strShare, strSvrName) Then
                        If lstScanned.Contains(strSvrName) Then
                            Continue For
                        End If
                        If NTFSSecurityManagementSuiteCommon.mGlob.GetComputerDomainName(strSvrName, Nothing, Nothing, True, Me.Handle.ToInt32(), strDomain, strTarget, objInterface) Then
                            If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strDomain) Then
                                MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                                ScopeComboBox.Text = "--Select a Profile--"
                                Continue For
                            End If
                        Else
                            strFinalErrStr = "An unknown error occurred."
                            If Not IsNothing(objInterface) Then
                                strFinalErrStr = objInterface(1)
                                objInterface = Nothing
                            End If
                            MsgBox("Unable to determine domain name to which the computer belongs." & vbNewLine & vbNewLine & "The following error occurred while connecting to " & Trim(strSvrName) & ":" & vbNewLine & strFinalErrStr, MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                            ScopeComboBox.Text = "--Select a Profile--"

                            lstScanned.Add(strSvrName)
                            Continue For
                        End If
                    End If

                    If Not lstScanned.Contains(strSvrName) Then
                        ' _selectedShares is created on first use; AddShareRow receives the domain
                        ' stored in the profile, not the strDomain resolved above.
                        If _selectedShares Is Nothing Then _selectedShares = New Collection()

                        ' A path that is neither an existing directory nor an existing file is
                        ' reported and skipped.
                        If Not IO.Directory.Exists(strShare) And Not IO.File.Exists(strShare) Then
                            MsgBox("Unable to access """ & strShare & """", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                            Continue For
                        End If
                        ' The trimmed strShare is stored, the same form the duplicate check used.
                        Call AddShareRow(objListView, strShare, _selectedShares, shareInfo.DomainName)
                    End If
                Next
            End If
        Catch objExcep As Exception
            ' An exception from any step ends the whole loop, and shares added before it remain in
            ' the grid.
            Call mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "AddSharesFromProfile")
        End Try
    End Sub

    Protected Overrides Sub OnLoad(e As EventArgs)

        'Loads the saved shared folder profiles
        ReportHelpers.LoadSavedShareProfiles(ScopeComboBox)

        ' Share profiles are loaded before MyBase.OnLoad raises the Load event, so Load handlers
        ' already see a filled ScopeComboBox.
        MyBase.OnLoad(e)
    End Sub

    Private Sub ShowFilterDialog(eventSender As Object, eventArgs As EventArgs) Handles btnFilter.Click
        Dim frmFilterWindow As New frmFilterUsers
        Dim intReturn As DialogResult

        ' The dialog shown is the default instance from My.Forms, and the current FilterConditions
        ' are loaded into it before it opens.
        frmFilterWindow = My.Forms.frmFilterUsers
        frmFilterWindow.FilterString = FilterConditions
        ' Report211 to Report213 filter on "User Name", and Report214 and Report215 filter on
        ' "User/Group Name"; other keys leave Field as the dialog already holds it.
        If (_reportSelection.ReportKey = "Report211" Or _reportSelection.ReportKey = "Report212" Or _reportSelection.ReportKey = "Report213") Then
            frmFilterWindow.Field = "User Name"
        ElseIf (_reportSelection.ReportKey = "Report214" Or _reportSelection.ReportKey = "Report215") Then
            frmFilterWindow.Field = "User/Group Name"
        End If
        intReturn = frmFilterWindow.ShowDialog()
        ' On Cancel the previous FilterConditions are kept. Otherwise the text is wrapped so it
        ' can be appended to an existing condition. For example, "x = 1" becomes "AND (x = 1)".
        ' The dialog's OK refuses an empty selection, so the text is never empty here.
        If intReturn <> DialogResult.Cancel Then
            FilterConditions = "AND (" & frmFilterWindow.FilterString.Trim + ")"
        End If
        ' Unlike FilterConditions, the three account flags are copied back whichever button closed
        ' the dialog.
        UnknownAccounts = frmFilterWindow.UnknownAccounts
        DisabledAccounts = frmFilterWindow.DisabledAccounts
        ExpiredAccounts = frmFilterWindow.ExpiredAccounts
        frmFilterWindow = Nothing
    End Sub

    Private Sub ToggleCustomFieldsEnabled(sender As Object, e As EventArgs) Handles chkCustomFields.CheckedChanged
        ' btnCustomize is usable only while chkCustomFields is checked.
        If chkCustomFields.Checked = True Then
            btnCustomize.Enabled = True
        Else
            btnCustomize.Enabled = False
        End If
    End Sub

    Private Sub ShowCustomFieldsDialog(sender As Object, e As EventArgs) Handles btnCustomize.Click
        Dim frmfields As New FieldSelectionForm
        If blnIsEditTask Then
            ' In edit mode the report's columns are rebuilt from its key before the dialog opens;
            ' a blank CustomFields takes all of them.
            CustomFields = SetCustomFields(_reportSelection.ReportKey)
        End If
        ' The dialog receives the full Fields list and the current CustomFields, and its
        ' CustomFields is read back however it was closed.
        frmfields.Field = Fields
        frmfields.CustomFields = CustomFields

        frmfields.ShowDialog()
        CustomFields = frmfields.CustomFields

        ' Dispose is called explicitly because a form shown with ShowDialog is not disposed when
        ' it closes.
        frmfields.Dispose()
        frmfields = Nothing
    End Sub

#Region "Set Fields"
    Public Function GetFields(strReportID As String) As String
        ' CustomFields is cleared first, so an unknown report key returns an empty string and
        ' leaves Fields unchanged.
        CustomFields = ""
        ' Each key maps to a comma-separated list of bracketed column names; the uneven spacing
        ' between entries is removed when Fields is rebuilt below.
        Select Case (strReportID)
            Case "Report222"
                CustomFields = "[User Name],[Full Path], [Folder Path], [Sub-Folders], [Owner], [Account Type], [Access Type], [Inherited], [Security], [Apply To]"
            Case "Report211"
                CustomFields = "[Full Path],[Folder Path], [Sub-Folders], [Owner], [User Name],[Account Type],[Access Type],[Inherited], [Security], [Apply To]"
            Case "Report223"
                CustomFields = "[User Name],[Full Path], [Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner],[Account Type],[Access Type], [Inherited],[Security], [Apply To]"
            Case "Report212"
                CustomFields = "[Full Path],[Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner],[User Name],[Account Type] ,[Access Type],[Inherited], [Security], [Apply To]"
            Case "Report213"
                CustomFields = "[Full Path],[Folder Path], [Sub-Folders], [Owner], [User Name], [Account Type], [Access Type], [Security], [Inherited], [Apply To],[Type(Inherited & Explicit)]"
            Case "Report214"
                CustomFields = "[Full Path],[Folder Path], [Sub-Folders], [Owner], [User/Group Name], [Account Type], [Type (Inherited & Explicit)],[Effective Permissions]"
            Case "Report224"
                CustomFields = "[User/Group Name],[Full Path], [Folder Path], [Sub-Folders], [Owner], [Account Type], [Type (Inherited & Explicit)],[Effective Permissions]"
            Case "Report215"
                CustomFields = "[Full Path],[Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner], [User/Group Name], [Account Type], [Type (Inherited & Explicit)],[Effective Permissions]"
            Case "Report225"
                CustomFields = "[User/Group Name],[Full Path], [Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner], [Account Type], [Type (Inherited & Explicit)],[Effective Permissions]"
            Case "Report226"
                CustomFields = "[Folder Path], [Sub-Folders], [Owner], [Applied Policy], [User Name], [Account Type], [Access Limited by], [Security]"
            Case "Report216"
                CustomFields = "[Folder Path], [Sub-Folders], [Owner], [Applied Policy], [User Name], [Account Type], [Access Limited by], [Security]"
            Case "Report217"
                CustomFields = "[Domain Name], [Policy Name],[Rule Name] ,[Rule Condition],[User Name] , [Access Type], [Security]"
            Case "Report218"
                CustomFields = "[Folder Path], [Sub-Folders], [Owner], [Applied Policy]"
            Case "Report210"
                CustomFields = "[Full Path],[Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner]"
        End Select

        ' Fields is cleared and refilled in the same order with the bare names. For example, "
        ' [Sub-Folders]" becomes "Sub-Folders" and "[Account Type] " becomes "Account Type".
        If Not String.IsNullOrWhiteSpace(CustomFields) Then
            Fields.Clear()
            Dim strFields As String() = CustomFields.Split(","c)
            For Each col As String In strFields
                col = col.Trim()
                col = col.TrimStart("["c)
                col = col.TrimEnd("]"c)
                Fields.Add(col.Trim())
            Next
        End If
        ' The same string is both kept in CustomFields and returned to the caller.
        Return CustomFields
    End Function
#End Region

End Class
End Namespace
