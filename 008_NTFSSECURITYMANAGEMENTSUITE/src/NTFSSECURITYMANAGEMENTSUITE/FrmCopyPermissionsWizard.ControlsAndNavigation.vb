' Implements the copy-permissions wizard's page navigation, adding source and target folder paths,
' and the final save. SaveAndFinish decides by its button caption whether to advance a page or
' save. ResetAndGoBack steps back and restores the "&Next" caption. The two Add handlers trim and
' check a typed UNC path, resolve its computer's domain and OU, then add a row to SourceGrid or
' TargetGrid through AddFolderRow. Most properties only read and write backing fields that the
' rest of the form shares. Navigation relies on each wizard tab's Text being its one-based page
' number.
Imports System.IO
Imports NTFSSecurityManagementSuiteCommon.mVariables
Imports NTFSSecurityManagementSuiteCommon.mGlob
Imports NtfsSecurityReports

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class FrmCopyPermissionsWizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' WithEvents lets Handles clauses bind to these controls. SourceGrid and TargetGrid hold one
    ''' row per added path: column 1 holds the UNC path, and column 0 holds the check value that
    ''' GetCheckedItem reads.
    ''' </summary>
    Friend WithEvents ModeRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents BrowseButton2 As System.Windows.Forms.Button
    Friend WithEvents ClearButton2 As System.Windows.Forms.Button
    Friend WithEvents InheritCheckBox2 As System.Windows.Forms.CheckBox
    Friend WithEvents ReplaceCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents AddButton2 As System.Windows.Forms.Button
    Friend WithEvents AddTargetButton As System.Windows.Forms.Button
    Friend WithEvents TargetRadioButton As System.Windows.Forms.CheckBox
    Friend WithEvents RemoveTargetButton As System.Windows.Forms.Button
    Friend WithEvents StatusLabel2 As System.Windows.Forms.Label
    Friend WithEvents TargetGrid As System.Windows.Forms.DataGridView
    Friend WithEvents TargetCountLabel As System.Windows.Forms.Label
    Friend WithEvents SourceGrid As System.Windows.Forms.DataGridView

#Region "Variable declaration/Property"

#Region "variables"

    ''' <summary>
    ''' Gets and sets _domainCount with no range check.
    ''' </summary>
    Public Property DCOption() As Integer
        Get
            Return _domainCount
        End Get
        Set(ByVal Value As Integer)
            _domainCount = Value
        End Set
    End Property

    Public Property SearchReportName() As String
        Get
            Return _targetFolderPath
        End Get
        Set(ByVal Value As String)
            _targetFolderPath = Value
        End Set
    End Property

    ''' <summary>
    ''' Has no As clause, so the property and its setter parameter are Object. The assigned value
    ''' goes into _isProcessing and is converted there if that field is typed.
    ''' </summary>
    Public Property IsInputFromProgram
        Get
            Return _isProcessing
        End Get
        Set(ByVal value)
            _isProcessing = value
        End Set
    End Property
    ''' <summary>
    ''' This and the following ListView properties store and return the given control reference.
    ''' They do not build or fill any list.
    ''' </summary>
    Public Property CopyPermission As ListView
        Get
            Return _accountDetailsView
        End Get
        Set(ByVal value As ListView)
            _accountDetailsView = value
        End Set
    End Property
    Public Property Flagslist As ListView
        Get
            Return _flagsListView
        End Get
        Set(ByVal value As ListView)
            _flagsListView = value
        End Set
    End Property
    Public Property SID As ListView
        Get
            Return _accountListView2
        End Get
        Set(ByVal value As ListView)
            _accountListView2 = value
        End Set
    End Property
    ''' <summary>
    ''' Backed by _isCancelled. SaveAndFinish reads it to choose the saved-search path when Finish
    ''' is clicked.
    ''' </summary>
    Public Property IsSearchLoaded As Boolean
        Get
            Return _isCancelled
        End Get
        Set(ByVal value As Boolean)
            _isCancelled = value
        End Set
    End Property
    Public Property TempReportName As String
        Get
            Return _originalTaskName
        End Get
        Set(ByVal value As String)
            _originalTaskName = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Must be set before Finish is clicked, because SaveAndFinish reads this object's ReportKey
    ''' after saving.
    ''' </summary>
    Public WriteOnly Property ManagerSelectionInfoObject() As NTFSSecurityManagementSuiteCommon.PermissionManagerinfo
        Set(ByVal value As NTFSSecurityManagementSuiteCommon.PermissionManagerinfo)
            _permissionManagerInfo = value
        End Set
    End Property

#End Region

#Region "Properties"

#Region "Common"

    ''' <summary>
    ''' The getter assigns to the property name instead of using Return. The result is the same: the
    ''' value of _isReplaceMode.
    ''' </summary>
    Public Property IsInputFromActionPane() As Boolean
        Get
            IsInputFromActionPane = _isReplaceMode
        End Get
        Set(ByVal value As Boolean)
            _isReplaceMode = value
        End Set
    End Property
    ''' <summary>
    ''' holds the selected users enum mode
    ''' </summary>
    Public Property SelectedUserEnumMode() As Generic.Dictionary(Of Int32, String)
        Get
            Return _errorMessages
        End Get
        Set(ByVal value As Generic.Dictionary(Of Int32, String))
            _errorMessages = value
        End Set
    End Property

    Public Property SelectedDC() As Generic.Dictionary(Of String, String)
        Get
            Return _sourceFolderMap
        End Get
        Set(ByVal value As Generic.Dictionary(Of String, String))
            _sourceFolderMap = value
        End Set
    End Property
    Public Property SelectedWk() As Generic.Dictionary(Of String, String)
        Get
            Return _targetFolderMap
        End Get
        Set(ByVal value As Generic.Dictionary(Of String, String))
            _targetFolderMap = value
        End Set
    End Property

    Public Property IsUser() As Boolean
        Get
            Return _isExplicitOnly
        End Get
        Set(ByVal value As Boolean)
            _isExplicitOnly = value
        End Set
    End Property

    Public Property IsLocalGroup() As Boolean
        Get
            Return _isInheritOnly
        End Get
        Set(ByVal value As Boolean)
            _isInheritOnly = value
        End Set
    End Property

    Public Property IsGlobalGroup() As Boolean
        Get
            Return _isDescendantsIncluded
        End Get
        Set(ByVal value As Boolean)
            _isDescendantsIncluded = value
        End Set
    End Property

    ''' <summary>
    ''' Holds the list reference as given; the setter does not check it.
    ''' </summary>
    Public Property ApplyPermissionList() As List(Of String)
        Get
            Return _accountNames
        End Get
        Set(ByVal value As List(Of String))
            _accountNames = value
        End Set
    End Property

    Public Property ApplyOnTo() As ListView
        Get
            Return _summaryView
        End Get
        Set(ByVal value As ListView)
            _summaryView = value
        End Set
    End Property

    Public Property Rights() As ListView

        Get
            Return _sourceInfoView
        End Get
        Set(ByVal value As ListView)
            _sourceInfoView = value
        End Set
    End Property

    Public Property SelectedACE() As ListView

        Get
            Return _aceTypesList
        End Get
        Set(ByVal value As ListView)
            _aceTypesList = value
        End Set
    End Property
#End Region

#Region "Cangoback"


    ''' <summary>
    ''' Page "1" is treated as the first page, so stepping back is refused there. The check compares
    ''' the tab's Text, not its index, so reordering or renaming tabs changes the result.
    ''' </summary>
    Public Function cangoback() As Boolean
        If Me.WizardTabs.SelectedTab.Text = "1" Then cangoback = False Else cangoback = True
    End Function
    ''' <summary>
    ''' Page "6" is treated as the last page, so it blocks moving forward.
    ''' </summary>
    Public Function cangofront() As Boolean
        If Me.WizardTabs.SelectedTab.Text = "6" Then cangofront = False Else cangofront = True
    End Function
    Public Function gofront() As Boolean
        If cangofront() Then
            ' Converts the tab Text to an integer, which throws if the Text is not numeric. On
            ' page "3" (index 2), SelectTab(3 + 1 - 1) selects index 3, which is page "4" if the
            ' tabs are in order.
            Dim vctlvpage As Int32 = Me.WizardTabs.SelectedTab.Text
            Me.WizardTabs.SelectTab(vctlvpage + 1 - 1)
        End If
    End Function
    Public Function goback() As Boolean
        If cangoback() Then
            ' Same conversion as gofront. On page "3", SelectTab(3 - 1 - 1) selects index 1, which
            ' is page "2".
            Dim vctlvpage As Int32 = Me.WizardTabs.SelectedTab.Text
            Me.WizardTabs.SelectTab(vctlvpage - 1 - 1)
        End If
    End Function
    ''' <summary>
    ''' Clears every tooltip first so that warnings from the current page do not stay on screen
    ''' after moving.
    ''' </summary>
    Private Sub ResetAndGoBack(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles RemoveButton.Click
        Me.MainToolTip.RemoveAll()

        Me.BrowseToolTip.RemoveAll()

        Me.HelpToolTip.RemoveAll()
        Me.SecondaryToolTip.RemoveAll()
        Me.goback()
        ' Restores the "&Next" caption because SaveAndFinish only saves when the caption reads
        ' "&Finish". Without this reset, clicking after going back could save instead of
        ' advancing.
        Me.DeselectAllButton.Text = "&Next"
    End Sub
    ''' <summary>
    ''' objTrackerControl is the tooltip text and objControl is its title. intTopValue is passed to
    ''' ToolTip.Show as the x offset and intLeftValue as the y offset, relative to
    ''' objRegionDetector. The tip disappears after 1000 ms.
    ''' </summary>
    Private Sub ShowBalloonTip(ByVal objTrackerControl As String, ByVal objControl As String, ByRef objRegionDetector As IWin32Window, ByVal intTopValue As Integer, ByVal intLeftValue As Integer, Optional ByRef objToolTipIcon As ToolTipIcon = ToolTipIcon.None)
        With Me.MainToolTip
            .ToolTipTitle = objControl
            .ToolTipIcon = objToolTipIcon
            .ShowAlways = False
            .IsBalloon = False
            .BackColor = Color.AliceBlue
            .Show(objTrackerControl, objRegionDetector, intTopValue, intLeftValue, 1000)
        End With

    End Sub

#End Region


#Region "controlevents"


    ''' <summary>
    ''' Serves as both the Next and Finish button; its caption selects the behaviour. With
    ''' "&amp;Finish" it saves, either as a saved search or as an unsaved folder-permissions report,
    ''' and returns. With any other caption it moves forward one page.
    ''' </summary>
    Private Sub SaveAndFinish(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles DeselectAllButton.Click
        Try
            ' Read before the tooltips are cleared. The trimmed value decides below whether a
            ' placeholder description is needed.
            Dim stringText As String = CommentTextBox.Text.Trim()

            'clear all tooltip before save
            MainToolTip.RemoveAll()
            BrowseToolTip.RemoveAll()
            HelpToolTip.RemoveAll()
            SecondaryToolTip.RemoveAll()

            ' Uses the saved-search branch when the search was loaded through IsSearchLoaded. That
            ' save is then marked as a search report in _searchInfo.
            If DeselectAllButton.Text = "&Finish" And IsSearchLoaded Then
                Cursor.Current = Cursors.WaitCursor
                ' The button is disabled and the form repainted before the save call. This shows
                ' the wait state and blocks a second click while the save runs.
                DeselectAllButton.Enabled = False
                Me.Refresh()
                'Add to db with saved report name
                SaveSearch(False, stringText)
                _searchInfo.IsSearchReport = True

                Return
            ElseIf DeselectAllButton.Text = "&Finish" Then
                ' With no description, the report goes through PrepareFolderPermissionsReport
                ' under a fixed placeholder name. It uses both grids and the checked folders. With
                ' a description, the report is stored through SaveSearch instead.
                If String.IsNullOrEmpty(stringText) Then
                    Cursor.Current = Cursors.WaitCursor
                    'provides general description when user choose not give a Description
                    stringText = "<New search(unsaved)>"
                    Me.Refresh()
                    'Disable Save button
                    DeselectAllButton.Enabled = False
                    ' Add to db without saved report name
                    PrepareFolderPermissionsReport(REPORT_ID, Me.SourceGrid, Me.TargetGrid, Me.FoldersListView.CheckedItems, stringText)
                Else
                    Cursor.Current = Cursors.WaitCursor
                    Me.Refresh()
                    'Disable Save button
                    DeselectAllButton.Enabled = False
                    'Call the save search method to save the search report to db
                    SaveSearch(False, stringText)
                End If

                ' Strips the word "Report" from the key to get a page index. For example, a key of
                ' "Report12" gives "12". An empty key leaves _pageIndex unchanged.
                If Not _permissionManagerInfo.ReportKey = String.Empty Then
                    _pageIndex = Replace(_permissionManagerInfo.ReportKey, "Report", "")
                End If

                Cursor.Current = Cursors.WaitCursor


                Return
            End If
            ' Reached only when the caption is not "&Finish", meaning the click is a plain Next.
            gofront()
        Catch excp As Exception
            ' On failure the error is logged, and the cursor and button are restored so the user
            ' can retry. The exception text is shown in the message box.
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "save search")
            Cursor.Current = Cursors.Default
            DeselectAllButton.Enabled = True
            MsgBox("Unable to save the search." & vbCrLf & vbCrLf & excp.Message, MsgBoxStyle.Exclamation, gStr_MsgCap)
        End Try
    End Sub


    ''' <summary>
    ''' Handles adding a source path. Each check that fails shows a message and exits before
    ''' anything is added. Errors that are not expected jump to FuncError, which only logs them.
    ''' </summary>
    Private Sub AddSourcePath(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BrowseButton.Click
        On Error GoTo FuncError
        Dim ComputerName As String = String.Empty, Mydomain As String = String.Empty, myOU As String = String.Empty, strMyDC As String, strERRMsg As String, objAttributes As Object = Nothing
        strERRMsg = ""
        Dim McomputeSource As String

        McomputeSource = Trim(SourcePathTextBox.Text)

        EvaluationLimitWarned = False

        ' Drops one trailing backslash so duplicate checks compare a consistent form. For example,
        ' "\\srv\share\" becomes "\\srv\share". Only one backslash is removed.
        If Strings.Right(McomputeSource, 1) = "\" Then
            McomputeSource = Mid(McomputeSource, 1, Len(McomputeSource) - 1)
        End If

        If ReportHelpers.IsValidUNCPath(McomputeSource) = False Then
            MsgBox("The share/folder UNC path is incorrect.", MsgBoxStyle.Exclamation, gStr_MsgCap)
            Exit Sub
        End If

        'Warning message in which the location path already exists
        If ReportHelpers.ListItemPresentBR(Me.SourceGrid, McomputeSource) Then
            MsgBox("The specified share/folder UNC path already exists in the list.", MsgBoxStyle.Exclamation, gStr_MsgCap)
            Exit Sub
        End If

        ' In editions that are not the full version, the domain must resolve before going further.
        ' The unconditional lookup that follows performs the same resolution for every edition.
        If Not GB_FullVersion Then
            If NTFSSecurityManagementSuiteCommon.mGlob.GetComputerNameFromUncPath(McomputeSource, ComputerName) Then
                If NTFSSecurityManagementSuiteCommon.mGlob.GetComputerDomainName(ComputerName, Nothing, Nothing, True, Me.Handle.ToInt32, Mydomain, myOU, objAttributes) Then
                    If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(Mydomain) Then
                        MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, gStr_MsgCap)
                        Exit Sub
                    End If
                Else
                    strERRMsg = "An unknown error occurred."
                    If Not IsNothing(objAttributes) Then
                        ' When the lookup fails, element 1 of objAttributes holds the error
                        ' detail. If nothing is returned, the generic message stays.
                        strERRMsg = objAttributes(1)
                        objAttributes = Nothing
                    End If
                    MsgBox("Unable to determine domain name to which the computer belongs." & vbCrLf & vbCrLf & "The following error occurred while connecting to " & Trim(ComputerName) & ":" & vbCrLf & strERRMsg, MsgBoxStyle.Exclamation, gStr_MsgCap)
                    Exit Sub
                End If
            End If
        End If

        'to resolve the computer name also
        If NTFSSecurityManagementSuiteCommon.mGlob.GetComputerNameFromUncPath(McomputeSource, ComputerName) Then
            If NTFSSecurityManagementSuiteCommon.mGlob.GetComputerDomainName(ComputerName, Nothing, Nothing, True, Me.Handle.ToInt32, Mydomain, myOU, objAttributes) Then
                If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(Mydomain) Then
                    MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, gStr_MsgCap)
                    Exit Sub
                End If
            Else
                strERRMsg = "An unknown error occurred."
                If Not IsNothing(objAttributes) Then
                    strERRMsg = objAttributes(1)
                    objAttributes = Nothing
                End If
                MsgBox("Unable to determine domain name to which the computer belongs." & vbCrLf & vbCrLf & "The following error occurred while connecting to " & Trim(ComputerName) & ":" & vbCrLf & strERRMsg, MsgBoxStyle.Exclamation, gStr_MsgCap)
                Exit Sub
            End If
        End If

        ' Both domain and OU must be non-empty for the row to be tagged. For example, a domain
        ' "dom" and an OU "ou" give the tag "Ddom\ou".
        If Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(Mydomain) And Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(myOU) Then
            strMyDC = ""
            strMyDC = "D" & Mydomain & "\" & myOU
            ' Either an existing directory or an existing file is accepted. The path must be
            ' reachable from this machine at the time of adding.
            If Not (Directory.Exists(McomputeSource)) And Not (File.Exists(McomputeSource)) Then
                MsgBox("Unable to access """ & McomputeSource & """", MsgBoxStyle.Exclamation, gStr_MsgCap)
                Exit Sub

            End If
            Call AddFolderRow(Me.SourceGrid, McomputeSource, CollectedShares, strMyDC, False)
        Else
            If Not (Directory.Exists(McomputeSource)) And Not (File.Exists(McomputeSource)) Then
                MsgBox("Unable to access """ & McomputeSource & """", MsgBoxStyle.Exclamation, gStr_MsgCap)
                Exit Sub
            End If
            Call AddFolderRow(Me.SourceGrid, McomputeSource, CollectedShares, "", False)
        End If

        ' Refreshes the wizard buttons now that the source list has changed. The text box is then
        ' cleared so the next path can be typed.
        UpdateWizardButtons()
        'clear the text box for adding items
        SourcePathTextBox.Text = Nothing
        If Not IsNothing(objAttributes) Then
            objAttributes = Nothing
        End If
        Exit Sub
FuncError:
        WriteToLog(Err.Number, Err.Description(), "NTFSMANAGER-Main-frmCopyPermissionWizard", "btnAdd_Click")
    End Sub
    ''' <summary>
    ''' Works like AddSourcePath for the target list. It adds a check that rejects the source path,
    ''' and after a successful add it updates different buttons.
    ''' </summary>
    Private Sub AddTargetPath(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles AddButton.Click
        'Button to add the object to Target list
        On Error GoTo FuncError
        Dim ComputerName As String = String.Empty, Mydomain As String = String.Empty, myOU As String = String.Empty, strMyDC As String, strERRMsg As String, objAttributes As Object = Nothing
        strERRMsg = ""

        Dim McomputeTarget As String

        McomputeTarget = Trim(TargetPathTextBox.Text)
        EvaluationLimitWarned = False

        If Strings.Right(McomputeTarget, 1) = "\" Then
            McomputeTarget = Mid(McomputeTarget, 1, Len(McomputeTarget) - 1)
        End If

        'matching both path object.
        If Me.SourceGrid.SelectedRows.Count > 0 AndAlso String.Equals(McomputeTarget, Me.SourceGrid.SelectedRows(0).Cells(1).Value, StringComparison.InvariantCultureIgnoreCase) Then
            MsgBox("The specified share/folder UNC path is same as the source share/folder UNC path.", MsgBoxStyle.Exclamation, gStr_MsgCap)
            Exit Sub
        End If


        If ReportHelpers.IsValidUNCPath(McomputeTarget) = False Then
            MsgBox("The share/folder UNC path is incorrect.", MsgBoxStyle.Exclamation, gStr_MsgCap)
            Exit Sub
        End If

        'Warning message in which the location path already exists
        If ReportHelpers.ListItemPresentBR(Me.TargetGrid, McomputeTarget) Then
            MsgBox("The specified share/folder UNC path already exists in the list.", MsgBoxStyle.Exclamation, gStr_MsgCap)
            Exit Sub
        End If

        ' Same domain resolution as for source paths: a blocking check for editions that are not
        ' the full version, then a lookup for every edition.
        If Not GB_FullVersion Then
            If NTFSSecurityManagementSuiteCommon.mGlob.GetComputerNameFromUncPath(McomputeTarget, ComputerName) Then
                If NTFSSecurityManagementSuiteCommon.mGlob.GetComputerDomainName(ComputerName, Nothing, Nothing, True, Me.Handle.ToInt32, Mydomain, myOU, objAttributes) Then
                    If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(Mydomain) Then
                        MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, gStr_MsgCap)
                        Exit Sub
                    End If
                Else
                    strERRMsg = "An unknown error occurred."
                    If Not IsNothing(objAttributes) Then
                        strERRMsg = objAttributes(1)
                        objAttributes = Nothing
                    End If
                    MsgBox("Unable to determine domain name to which the computer belongs." & vbCrLf & vbCrLf & "The following error occurred while connecting to " & Trim(ComputerName) & ":" & vbCrLf & strERRMsg, MsgBoxStyle.Exclamation, gStr_MsgCap)
                    Exit Sub
                End If
            End If
        End If

        'to resolve the computer name also
        If NTFSSecurityManagementSuiteCommon.mGlob.GetComputerNameFromUncPath(McomputeTarget, ComputerName) Then
            If NTFSSecurityManagementSuiteCommon.mGlob.GetComputerDomainName(ComputerName, Nothing, Nothing, True, Me.Handle.ToInt32, Mydomain, myOU, objAttributes) Then
                If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(Mydomain) Then
                    MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, gStr_MsgCap)
                    Exit Sub
                End If
            Else
                strERRMsg = "An unknown error occurred."
                If Not IsNothing(objAttributes) Then
                    strERRMsg = objAttributes(1)
                    objAttributes = Nothing
                End If
                MsgBox("Unable to determine domain name to which the computer belongs." & vbCrLf & vbCrLf & "The following error occurred while connecting to " & Trim(ComputerName) & ":" & vbCrLf & strERRMsg, MsgBoxStyle.Exclamation, gStr_MsgCap)
                Exit Sub
            End If
        End If

        ' Builds the same "D" + domain + "\" + OU tag as AddSourcePath. An unreachable target
        ' produces the "incorrect path" message, not the "unable to access" message used for
        ' sources.
        If Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(Mydomain) And Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(myOU) Then
            strMyDC = ""
            strMyDC = "D" & Mydomain & "\" & myOU
            If Not (Directory.Exists(McomputeTarget)) And Not (File.Exists(McomputeTarget)) Then
                MsgBox("The share/folder UNC path is incorrect.", MsgBoxStyle.Exclamation, gStr_MsgCap)
                Exit Sub

            End If
            Call AddFolderRow(Me.TargetGrid, McomputeTarget, CollectedShares, strMyDC, False)
        Else
            If Not (Directory.Exists(McomputeTarget)) And Not (File.Exists(McomputeTarget)) Then
                MsgBox("The share/folder UNC path is incorrect.", MsgBoxStyle.Exclamation, gStr_MsgCap)
                Exit Sub
            End If
            Call AddFolderRow(Me.TargetGrid, McomputeTarget, CollectedShares, "", False)
        End If

        'clear the text box for adding items
        TargetPathTextBox.Text = Nothing
        ' Enables the Next/Finish button once a target exists, then updates the remove button for
        ' the new row count.
        DeselectAllButton.Enabled = True
        UpdateRemoveButtonState()
        If Not IsNothing(objAttributes) Then
            objAttributes = Nothing
        End If
        Exit Sub
' Logs the error only; the user gets no message for errors that reach this label.
FuncError:
        WriteToLog(Err.Number, Err.Description(), "NTFSMANAGER-Main-frmCopyPermissionWizard", "btnAddTarget_Click")
    End Sub


    ''' <summary>
    ''' Scans every SourceGrid row and returns column 1 of each row whose column 0 is True. If
    ''' several rows are checked, the last one wins. If none is checked, the property returns
    ''' Nothing.
    ''' </summary>
    Public ReadOnly Property GetCheckedItem As String
        Get
            For Each row As DataGridViewRow In Me.SourceGrid.Rows
                If row.Cells(0).Value = True Then
                    GetCheckedItem = row.Cells(1).Value
                End If
            Next
        End Get
    End Property


#End Region

#End Region
End Class
End Namespace
