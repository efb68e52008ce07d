' Manages the wizard's list of folders: folders can be typed into a path box, imported from a text
' or CSV file of UNC paths, edited through a folder-options dialog, and shown in the tree beside
' the list. AddSharedFolderRow is the single path into ResultsGrid, and it also records a
' SharedFolderInfo in _sharedFolderCollection. The file import is split across calls.
' ImportFolderListFromFile stores the chosen path in _currentReportPath and shows a progress
' controller with this form as its data collector. Prepare reads that path and runs
' ImportUNCFolderPathListFromFile. The tree's key and click handlers share the _isInitialized
' flag, so a navigation key press makes the next node click be ignored.
Imports Pelvera.Windows.Management
Imports System.ComponentModel
Imports Pelvera.Windows.Application.Extensions
Imports System.Security.AccessControl
Imports Pelvera.Windows.Application
Imports NTFSSecurityManagementSuite
Imports NTFSSecurityManagementSuiteManager
Imports System.ServiceProcess
Imports System.IO
Imports Pelvera.NTFSSuite.DomainScanner
Imports System.DirectoryServices
Imports Pelvera.NTFSSecurityManagementSuite.Common
Imports NTFSSecurityManagementSuiteCommon
Imports NtfsSecurityReports
Imports System.Linq


Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmManagerPowerSearchWizard
    Inherits System.Windows.Forms.Form

    Private _searchInfo As New SearchInfo()
    Private _domainName As String = String.Empty
    Private _cancelRequested As Boolean = False
    Private _isFirstRun As Boolean = False
    Private _folderListLoaded As Boolean = False
    Private _pendingHosts As New List(Of String)()
    Private _processedHosts As New List(Of String)()
    Private _pathHistory As New List(Of String)()
    Private _levelsByFolder As New Dictionary(Of Integer, String)()
    Private _isBasicMode As Boolean = False
    Private _isExactMatch As Boolean = False
    Private _isHideIdentical As Boolean = False
    Private _lastFolderPath As String = String.Empty
    Private _selectedAccounts As New List(Of String)()
    Private _errorList As New List(Of String)()
    Private _domainByComputer As New Dictionary(Of String, String)()
    Private _accountDomains As New Dictionary(Of String, String)()
    Private _accountLevels As New Dictionary(Of Integer, String)()
    Private _lastRowIndex As Integer = 0

    ''' <summary>
    ''' _formReady is set only after InitializeComponent, so it is not true while the designer
    ''' controls are still being built.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        _formReady = True
    End Sub

#Region "Private Members"

    ''' <summary>
    ''' Each control here needs more than one grid row, so a grid that holds a single row leaves
    ''' them disabled. Cancel can also be enabled by a selected folder, and the non-short-circuit Or
    ''' evaluates both sides.
    ''' </summary>
    Private Sub UpdateControlStates()
        cmdEditFolderSettings.Enabled = Me.ResultsGrid.Rows.Count > 1
        chkSelectAllFolders.Enabled = Me.ResultsGrid.Rows.Count > 1
        chkHideIdenticalPermissions.Enabled = Me.ResultsGrid.Rows.Count > 1
        Me.ShowAdvancedCheckBox.Enabled = Me.ResultsGrid.Rows.Count > 1
        cmdCancel.Enabled = Me.ResultsGrid.Rows.Count > 1 Or ReportHelpers.IsAnySharedFolderSelectedInListviewBR(Me.ResultsGrid)
        Me.PreviousButton.Enabled = Me.ResultsGrid.Rows.Count > 1
        Me.ImportButton.Enabled = Me.ResultsGrid.Rows.Count > 1
    End Sub

    ''' <summary>
    ''' Adds one folder row to the grid unless ListItemPresentBR finds the name already there. It
    ''' also stores a default SharedFolderInfo in strItemTag, keyed by the lowercased name, so keys
    ''' that differ only in case collide. On Error Resume Next swallows the error from a duplicate
    ''' key.
    ''' </summary>
    Private Sub AddSharedFolderRow(ByRef lsvGen As System.Windows.Forms.DataGridView, ByRef strItemName As String, ByRef strItemTag As Collection, ByVal strItemDomain As String)
        Dim strTemArray() As String = Nothing
        Dim iR As Integer
        Dim bTraverseFolder As Boolean
        Dim iLevel As Short
        Dim gridTarget As System.Windows.Forms.DataGridView
        Dim strRowName As String
        On Error Resume Next
        If lsvGen Is Nothing = False Then
            Err.Clear()
            If ReportHelpers.ListItemPresentBR(lsvGen, strItemName) = False Then
                If strTemArray Is Nothing = True Then
                    Err.Clear()
                    Dim folderInfo As New SharedFolderInfo()
                    folderInfo.SharedFolderName = strItemName
                    bTraverseFolder = folderInfo.IncludeSubFolders
                    iLevel = folderInfo.SubFolderLevel
                    strItemTag.Add(folderInfo, LCase(strItemName), Nothing, Nothing)
                    folderInfo = Nothing
                    If lsvGen.InvokeRequired Then
                        gridTarget = lsvGen
                        strRowName = strItemName
                        ' This routine runs again on the thread that owns the grid, where it adds the row
                        ' (the folder is already in strItemTag: that second Add fails and is passed over).
                        lsvGen.Invoke(New SharedFolderRowAdder(AddressOf AddSharedFolderRow), gridTarget, strRowName, strItemTag, strItemDomain)
                    Else
                        ' Column layout that EditSelectedFolder relies on: 0 holds the path, 1 the
                        ' include-subfolders flag, and 2 the level, where "All" is stored as level
                        ' 0. Columns 3 and 4 are link-styled action text. The row Tag carries the
                        ' domain string built by the import.
                        iR = lsvGen.Rows.Add()
                        lsvGen.Rows(iR).Cells(0).Value = strItemName
                        lsvGen.Rows(iR).Cells(1).Value = bTraverseFolder
                        lsvGen.Rows(iR).Cells(2).Value = "All"
                        lsvGen.Rows(iR).Cells(3).Value = "Edit..."
                        lsvGen.Rows(iR).Cells(4).Value = "Remove"
                        ' Modify text style for "Edit..." and "Remove"

                        lsvGen.Rows(iR).Cells(3).Style.ForeColor = System.Drawing.Color.Blue
                        lsvGen.Rows(iR).Cells(3).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
                        lsvGen.Rows(iR).Cells(4).Style.ForeColor = System.Drawing.Color.Blue
                        lsvGen.Rows(iR).Cells(4).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
                        lsvGen.Rows(iR).Tag = strItemDomain
                    End If
                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Has the same signature as AddSharedFolderRow, so Invoke can call that routine back on the
    ''' grid's own thread.
    ''' </summary>
    Private Delegate Sub SharedFolderRowAdder(ByRef lsvGen As System.Windows.Forms.DataGridView, ByRef strItemName As String, ByRef strItemTag As Collection, ByVal strItemDomain As String)

    ''' <summary>
    ''' Can only turn Cancel on and never off, and it uses SummaryGrid rather than ResultsGrid.
    ''' </summary>
    Private Sub EnableCancelIfRows()
        If SummaryGrid.Rows.Count > 1 Then
            cmdCancel.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Acts only when the node's first child has the "torch" image key. DoEvents lets the main form
    ''' paint the message before it is cleared again straight away.
    ''' </summary>
    Private Sub ShowSearchingStatusOnSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs)
        Dim m_Node As TreeNode
        m_Node = e.Node
        If m_Node.FirstNode IsNot Nothing AndAlso m_Node.FirstNode.ImageKey = "torch" Then
            Global.My.Forms.MainForm.msg.Text = "Searching servers in '" & m_Node.Text & "' domain..."
            Application.DoEvents()
            Global.My.Forms.MainForm.msg.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Key codes 35 to 40 are End, Home, Left, Up, Right and Down. These set _isInitialized so that
    ''' the next node click is treated as a side effect of keyboard navigation and is skipped. Any
    ''' other key clears the flag.
    ''' </summary>
    Private Sub OnNavigationKeyDown(ByVal sender As Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs)
        Dim iKeyCode As Short = eventArgs.KeyCode
        Dim iShift As Short = CType(eventArgs.KeyData \ 65536, Short)
        Select Case iKeyCode
            Case 35 To 40 ' END, HOME, Arrows
                _isInitialized = True
            Case Else
                _isInitialized = False
        End Select
    End Sub

    Private Sub OnTreeKeyPressSpace(ByVal sender As Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs)
        Dim KeyAscii As Short = CType(Asc(eventArgs.KeyChar), Short)
        ' Enter or Space is swallowed: the character becomes Chr(0) and is marked handled, so the
        ' tree does not act on it.
        If KeyAscii = 13 Or KeyAscii = 32 Then
            ' ENTER or SPACE
            KeyAscii = 0
            _isInitialized = False
        End If
        eventArgs.KeyChar = CType(Chr(KeyAscii), Char)
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Switches a node between the "checked" and "unchecked" images. A pending navigation flag uses
    ''' up this one click instead, and nodes with any other image key are left unchanged.
    ''' </summary>
    Private Sub ToggleNodeCheckState(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs)
        Dim m_Node As TreeNode
        m_Node = e.Node
        On Error Resume Next
        If _isInitialized Then
            _isInitialized = False
            Exit Sub
        End If
        If Not m_Node.ImageKey = "unchecked" And Not m_Node.ImageKey = "checked" Then Exit Sub
        m_Node.ImageKey = CStr(IIf(m_Node.ImageKey = "unchecked", "checked", "unchecked"))
        ' The selected image mirrors the normal one, so the checkbox picture does not change when
        ' the node gets focus.
        m_Node.SelectedImageKey = m_Node.ImageKey
        If m_Node.ImageKey = "unchecked" Then Exit Sub
        If m_Node.ImageKey = "checked" Then
        End If
    End Sub

    ''' <summary>
    ''' Shows the same status flash as ShowSearchingStatusOnSelect, here when a domain node is
    ''' expanded.
    ''' </summary>
    Private Sub ShowSearchingStatusOnExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs)
        Dim m_Node As TreeNode
        m_Node = e.Node
        If m_Node.FirstNode.ImageKey = "torch" Then
            Global.My.Forms.MainForm.msg.Text = "Searching servers in '" & m_Node.Text & "' domain..."
            Application.DoEvents()
            Global.My.Forms.MainForm.msg.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Any key release clears the navigation flag, so only a click made while a navigation key is
    ''' held down is skipped.
    ''' </summary>
    Private Sub OnNavigationKeyUp(ByVal sender As Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs)
        Dim iKeyCode As Short = eventArgs.KeyCode
        Dim iShift As Short = CType(eventArgs.KeyData \ 65536, Short)
        _isInitialized = False
    End Sub

    Private Sub OnTreeKeyPressReset(ByVal sender As Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs)
        Dim KeyAscii As Short = CType(Asc(eventArgs.KeyChar), Short)
        If KeyAscii = 13 Or KeyAscii = 32 Then
            ' ENTER or SPACE
            KeyAscii = 0
            _isInitialized = False
        End If
        eventArgs.KeyChar = CType(Chr(KeyAscii), Char)
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Uses up a pending navigation flag in the same way as ToggleNodeCheckState.
    ''' </summary>
    Private Sub OnComputerNodeClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs)
        Dim m_Node As TreeNode
        m_Node = e.Node
        On Error Resume Next
        If _isInitialized Then
            _isInitialized = False
            Exit Sub
        End If
        Err.Clear()
        Err.Clear()
        If m_Node.ImageKey = "greencomputer" Then

        End If
    End Sub

    Private Sub OnPathBoxKeyDown(ByVal sender As Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtFolderPath.KeyDown
        ' SuppressKeyPress stops the KeyPress event for this Enter, so OnPathBoxKeyPress does not
        ' add the same folder a second time.
        If eventArgs.KeyValue = System.Windows.Forms.Keys.Enter Then
            AddFolderClick(cmdAddFolder, New System.EventArgs())
            eventArgs.SuppressKeyPress = True
        End If
    End Sub

    Private Sub UpdateAddButtonState(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFolderPath.TextChanged
        ' Whitespace-only text counts as empty, so typing "   " leaves Add disabled.
        cmdAddFolder.Enabled = Not (Len(Trim(txtFolderPath.Text)) = 0)
    End Sub

    Private Sub OnPathBoxKeyPress(ByVal sender As Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles txtFolderPath.KeyPress

        Dim KeyAscii As Short = CType(Asc(eventArgs.KeyChar), Short)
        ' A carriage return that reaches KeyPress also triggers the add. KeyAscii is never set to
        ' 0 here, so the character is passed back unchanged and the event is not marked handled.
        If KeyAscii = 13 Then
            AddFolderClick(cmdAddFolder, New System.EventArgs())
        End If
        eventArgs.KeyChar = CType(Chr(KeyAscii), Char)
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If
    End Sub

    Private Sub OnNoOp(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub

    ''' <summary>
    ''' Copies the first selected row into a SharedFolderInfo, shows the folder-options dialog
    ''' modally, and writes the edited values back into that row and into _sharedFolderCollection.
    ''' </summary>
    Private Sub EditSelectedFolder(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdEditFolderSettings.Click

        If ResultsGrid.SelectedRows.Count > 0 Then
            Dim folderInfo As New SharedFolderInfo()
            folderInfo.SharedFolderName = ResultsGrid.SelectedRows(0).Cells(0).Value
            folderInfo.IncludeSubFolders = ResultsGrid.SelectedRows(0).Cells(1).Value
            ' Both "All" and "Not Applicable" become level 0. Any other text in column 2 is
            ' converted to a number by late binding, for example "3" becomes 3.
            If ResultsGrid.SelectedRows(0).Cells(2).Value.ToString() = "All" Or ResultsGrid.SelectedRows(0).Cells(2).Value.ToString() = "Not Applicable" Then
                folderInfo.SubFolderLevel = 0
            Else
                folderInfo.SubFolderLevel = ResultsGrid.SelectedRows(0).Cells(2).Value
            End If
            folderInfo.SharedFoldersListCollection = _sharedFolderCollection
            folderInfo.SourceSharedFoldersDataGridView = ResultsGrid
            Global.My.Forms.frmFolderOptions.gSharedFolderInfo = folderInfo
            Global.My.Forms.frmFolderOptions.ShowDialog()
            ResultsGrid.SelectedRows(0).Cells(1).Value = folderInfo.IncludeSubFolders
            ' Column 2 shows "All" when traversal is off. Otherwise it shows the numeric level, so
            ' a level of 2 is written as 2.
            If folderInfo.TraverseFolders = False Then
                ResultsGrid.SelectedRows(0).Cells(2).Value = "All"
            Else
                ResultsGrid.SelectedRows(0).Cells(2).Value = folderInfo.SubFolderLevel
            End If

            _sharedFolderCollection = folderInfo.SharedFoldersListCollection
            ' Assigning Nothing to a My.Forms default instance disposes it, so the next edit gets
            ' a new dialog.
            Global.My.Forms.frmFolderOptions = Nothing


            folderInfo = Nothing

        Else

            System.Windows.Forms.MessageBox.Show("Select a folder in the list", "Pelvera NTFS Security Management Suite", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
        End If

    End Sub

    ''' <summary>
    ''' A ListViewItem that has just been added holds one subitem, its own text, so the Insert
    ''' branch adds the second column. SubItems(0) of the source is the source item's text, so both
    ''' columns show itemObject.Text.
    ''' </summary>
    Private Sub AddItemsToListViewContainer(ByRef lstD As System.Windows.Forms.ListView, ByRef itemObject As System.Windows.Forms.ListViewItem)
        Dim _item As System.Windows.Forms.ListViewItem

        _item = lstD.Items.Add(itemObject.Name, itemObject.Text, "")
        If _item.SubItems.Count > 1 Then
            _item.SubItems(0).Text = itemObject.SubItems(0).Text
        Else
            _item.SubItems.Insert(1, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, itemObject.SubItems(0).Text))
        End If
    End Sub

    ''' <summary>
    ''' Builds the item from a grid row: cell 0 supplies the key and text, and cell 1 supplies the
    ''' second column. Both cells must hold values, because ToString is called on them.
    ''' </summary>
    Private Sub AddGridRowToListView(ByRef lstD As System.Windows.Forms.ListView, ByRef dataGridView As System.Windows.Forms.DataGridViewRow)
        Dim _item As System.Windows.Forms.ListViewItem

        _item = lstD.Items.Add(dataGridView.Cells(0).Value.ToString(), dataGridView.Cells(0).Value.ToString(), "")
        If _item.SubItems.Count > 1 Then
            _item.SubItems(0).Text = dataGridView.Cells(1).Value.ToString()
        Else
            _item.SubItems.Insert(1, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, dataGridView.Cells(1).Value.ToString()))
        End If
    End Sub

    Private Sub RefreshCancelState(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim tick As Long = 0
        EnableCancelIfRows()
        ' This line overrides EnableCancelIfRows. A SummaryGrid with 1 row enables Cancel and one
        ' with 0 rows disables it.
        cmdCancel.Enabled = SummaryGrid.Rows.Count > 0
    End Sub

    ''' <summary>
    ''' Handles the OK button, which serves as "Back": both branches step back exactly one step. On
    ''' reaching step 1 the button is disabled, and Cancel is relabelled "&amp;Next" before
    ''' ToggleFrames shows the frame for the new step.
    ''' </summary>
    Private Sub GoToPreviousStep(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        If _currentStep = _initialStep Then
            _currentStep -= 1S
        Else
            _currentStep -= 1S
        End If
        If _currentStep = 1 Then
            cmdOK.Enabled = False
        End If
        cmdCancel.Text = "&Next"
        cmdCancel.Enabled = True
        ToggleFrames()
    End Sub

#End Region


#Region "Status Update"
    Private WithEvents objStatusUpdater As New Pelvera.Windows.Application.UI.ProcessStatusUpdater(True)


    ''' <summary>
    ''' Runs the import for the file path stored in _currentReportPath and then closes the progress
    ''' dialog. When no progress controller exists the import is skipped, and the result stays
    ''' False, which shows the failure message.
    ''' </summary>
    Public Sub Prepare()
        Dim blnFileImported As Boolean
        If Not (mobjProcessingDialog Is Nothing) Then
            mobjProcessingDialog.ShowCancelButton(False)
            mobjProcessingDialog.SetReportDescription("Processing """ & _currentReportPath & """. Please wait...")
            blnFileImported = ImportUNCFolderPathListFromFile(_currentReportPath)
        End If
        mobjProcessingDialog.CloseDialog()
        ' Refreshes the button states after the import, since rows may have been added.
        UpdateControlStates()
        If blnFileImported Then
            MsgBox("Imported successfully.", MsgBoxStyle.Information, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
        Else
            MsgBox("Unable to import list of UNC paths to folders. The file is either invalid or does not contain valid entries.", MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
        End If
    End Sub

#End Region

#Region "File Import"

    Private Sub ImportFolderListFromFile(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdImportFolderUNCPathFromFile.Click

        On Error GoTo ErrorHandler

        ' Clears the previous file name and limits the picker to .txt and .csv files. A cancelled
        ' dialog returns without any other change.
        Global.My.Forms.MainForm.dlgOpenFile.FileName = ""
        Global.My.Forms.MainForm.dlgOpenFile.Filter = "Text And CSV Documents (*.txt,*.csv)| *.txt;*.csv"
        If Global.My.Forms.MainForm.dlgOpenFile.ShowDialog = Windows.Forms.DialogResult.OK Then
            _currentReportPath = Global.My.Forms.MainForm.dlgOpenFile.FileName
            If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(_currentReportPath) = False Then
                ' The controller gets this form as its DataCollectorObject. Prepare reads
                ' _currentReportPath, which is set just above, so the path must be stored before
                ' ShowDialog.
                mobjProcessingDialog = New ProgressDialogController()
                mobjProcessingDialog.DialogCaption = "Importing..."
                mobjProcessingDialog.DataCollectorObject = Me
                mobjProcessingDialog.ProgressDialog = Global.My.Forms.ProgressDialog
                mobjProcessingDialog.ShowDialog()
            End If
        Else
            Exit Sub
        End If
        Exit Sub
ErrorHandler:
        mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "cmdImportFolderUNCPathFromFile_Click")
    End Sub

    Private Sub RemoveListViewItemAt(ByRef lv As ListView, ByRef at As Integer)
        lv.Items.RemoveAt(at)
    End Sub

    ''' <summary>
    ''' Returns True once at least one UNC path has passed the domain and access checks and been
    ''' handed to AddSharedFolderRow. It returns False for an empty path, for a file with no usable
    ''' entries, or when any runtime error occurs, even if rows were added first.
    ''' </summary>
    Public Function ImportUNCFolderPathListFromFile(ByVal strFilePathName As String) As Boolean
        Dim intFileHandle As Short
        On Error GoTo ErrorHandler
        Dim lstFailedComputers As List(Of String)
        Dim strFolderPath As String = ""
        Dim strLine As String = ""
        lstFailedComputers = New List(Of String)()
        If Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strFilePathName) Then
            Cursor.Current = Cursors.WaitCursor
            intFileHandle = CShort(FreeFile())
            FileOpen(intFileHandle, strFilePathName, OpenMode.Input)
            ' Input reads one comma- or line-delimited value at a time, and each value is then
            ' split on commas again.
            Do While Not EOF(intFileHandle)
                Input(intFileHandle, strLine)
                For Each strEntry As String In Split(strLine, ",")
                    strFolderPath = strEntry.Trim(" "c)
                    strFolderPath = Trim(strFolderPath)
                    ' One trailing backslash is dropped, so "\\srv\share\" becomes "\\srv\share"
                    ' before the UNC check.
                    If Strings.Right(strFolderPath, 1) = "\" Then
                        strFolderPath = Mid(strFolderPath, 1, Len(strFolderPath) - 1)
                    End If
                    If ReportHelpers.IsValidUNCPath(Trim(strFolderPath)) Then
                        If Not (mobjProcessingDialog Is Nothing) Then
                            mobjProcessingDialog.SetReportItemDescription(strFolderPath)
                        End If
                        Dim strComputerName As String = String.Empty
                        Dim strDomainName As String = String.Empty
                        Dim strDomainInfo As String = String.Empty
                        Dim objErrorInfo As Object = Nothing
                        Dim strErrorMessage As String = String.Empty
                        ' When mGlob.GB_FullVersion is false, the domain lookup runs here and
                        ' again just below. A failure in either lookup records the computer in
                        ' lstFailedComputers.
                        If Not mGlob.GB_FullVersion Then
                            If NTFSSecurityManagementSuiteCommon.mGlob.GetComputerNameFromUncPath(strFolderPath, strComputerName) Then
                                If Not lstFailedComputers.Contains(strComputerName) Then
                                    If NTFSSecurityManagementSuiteCommon.mGlob.GetComputerDomainName(strComputerName, Nothing, Nothing, True, Me.Handle.ToInt32(), strDomainName, strDomainInfo, objErrorInfo) Then
                                        If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strDomainName) Then
                                            MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
                                            Exit For
                                        End If
                                    Else
                                        strErrorMessage = "An unknown error occurred."
                                        If Not IsNothing(objErrorInfo) Then
                                            strErrorMessage = CStr(objErrorInfo(1))
                                            objErrorInfo = Nothing
                                        End If
                                        MsgBox("Unable to determine domain name to which the computer belongs." & vbCrLf & vbCrLf & "The following error occurred while connecting to " & Trim(strComputerName) & ":" & vbCrLf & strErrorMessage, MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
                                        lstFailedComputers.Add(strComputerName)
                                        ' Exit For abandons the remaining entries of the current
                                        ' value, and reading continues with the next value from
                                        ' the file.
                                        Exit For
                                    End If
                                End If
                            End If
                        End If
                        If NTFSSecurityManagementSuiteCommon.mGlob.GetComputerNameFromUncPath(strFolderPath, strComputerName) Then
                            If Not lstFailedComputers.Contains(strComputerName) Then
                                If NTFSSecurityManagementSuiteCommon.mGlob.GetComputerDomainName(strComputerName, Nothing, Nothing, True, Me.Handle.ToInt32(), strDomainName, strDomainInfo, objErrorInfo) Then
                                    If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strDomainName) Then
                                        MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
                                        Exit For
                                    End If
                                Else
                                    strErrorMessage = "An unknown error occurred."
                                    If Not IsNothing(objErrorInfo) Then
                                        strErrorMessage = CStr(objErrorInfo(1))
                                        objErrorInfo = Nothing
                                    End If
                                    MsgBox("Unable to determine domain name to which the computer belongs." & vbCrLf & vbCrLf & "The following error occurred while connecting to " & Trim(strComputerName) & ":" & vbCrLf & strErrorMessage, MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
                                    lstFailedComputers.Add(strComputerName)
                                    Exit For
                                End If
                            End If
                        End If
                        If Not lstFailedComputers.Contains(strComputerName) Then
                            If Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strDomainName) And Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strDomainInfo) Then
                                Dim strItemDomain As String = String.Empty
                                ' Builds the row tag only when both parts were found. For example,
                                ' domain "CORP" with info "x" gives "DCORP\x"; otherwise the tag
                                ' is "".
                                strItemDomain = "D" & strDomainName & "\" & strDomainInfo
                                ' The path must exist as a folder or as a file. Otherwise a
                                ' message is shown and the rest of this value's entries are
                                ' skipped.
                                If Not Directory.Exists(strFolderPath) And Not File.Exists(strFolderPath) Then
                                    MsgBox("Unable to access """ & strFolderPath & """", MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
                                    Exit For
                                End If
                                AddSharedFolderRow(ResultsGrid, strFolderPath, _sharedFolderCollection, strItemDomain)
                            Else
                                If Not Directory.Exists(strFolderPath) And Not File.Exists(strFolderPath) Then
                                    MsgBox("Unable to access """ & strFolderPath & """", MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
                                    Exit For
                                End If
                                AddSharedFolderRow(ResultsGrid, strFolderPath, _sharedFolderCollection, "")
                            End If
                            ImportUNCFolderPathListFromFile = True
                        End If
                    End If
                Next
            Loop
        End If
ExitHere:
        ' The file handle is closed on both the normal path and the error path, because the error
        ' handler resumes at ExitHere.
        If intFileHandle <> 0 Then
            FileClose(intFileHandle)
        End If
        Cursor.Current = Cursors.Default
        Exit Function
ErrorHandler:
        mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "ImportUNCFolderPathListFromFile")
        ImportUNCFolderPathListFromFile = False
        Resume ExitHere
    End Function

#End Region

#Region "Host Status"

    ''' <summary>
    ''' Appends to lstHostNames every distinct, non-empty "Host Name" stored for the given task in
    ''' tblHostsListForObjectEnum. Names already in the list are kept and not added twice.
    ''' </summary>
    Private Sub LoadHostNamesForTask(ByVal strTaskName As String, ByRef lstHostNames As List(Of String))
        Dim blnConnected As Boolean
        Dim objConnection As Object = Nothing
        Dim objRecordset As Object = Nothing
        blnConnected = False
        Dim blnRecordsetOpened As Boolean = False
        Dim strTablePrefix As String = String.Empty
        ' Access uses its own ADODB connection and no table prefix. SQL Server uses the shared
        ' database with a per-report table prefix. Every open and close call below follows the
        ' same backend branch.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            objConnection = CreateObject("ADODB.Connection")
            blnConnected = ReportHelpers.OpenConnection(objConnection, StartupModule.Gobj_Manager_DataHandler.DbName("Manager Power Search"))
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            blnConnected = ReportHelpers.OpenDBConnectionEx(objConnection, StartupModule.Gobj_Manager_DataHandler.SingleSQLDbName("Manager Power Search"))
            strTablePrefix = StartupModule.Gobj_Manager_DataHandler.GetTableResName("Manager Power Search")
        End If
        If blnConnected Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objRecordset = CreateObject("ADODB.Recordset")
                blnRecordsetOpened = ReportHelpers.OpenRecordSet(objRecordset, "Select * from tblHostsListForObjectEnum where [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName), objConnection, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockReadOnly)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                blnRecordsetOpened = mGlob.OpenRecordsetEx(objConnection, objRecordset, "Select * from [" & strTablePrefix & "tblHostsListForObjectEnum] where [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName))
            End If
            If blnRecordsetOpened Then
                Do While Not objRecordset.eof
                    Dim strHostName As String = String.Empty
                    strHostName = CStr(objRecordset("Host Name").value)
                    If Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strHostName) AndAlso Not lstHostNames.Contains(strHostName) Then
                        lstHostNames.Add(strHostName)
                    End If
                    objRecordset.MoveNext()
                Loop
                ' Each backend has its own close helpers, so the recordset and connection are
                ' released by the helpers that opened them.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseRecordset(objRecordset, True)
                Else
                    ReportHelpers.CloseRecordsetEx(objRecordset)
                End If
            End If
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ReportHelpers.CloseConnection(objConnection)
            Else
                ReportHelpers.CloseDBConnectionEx(objConnection)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The result is True as soon as one host has no tblStatus row for the report
    ''' title. It is False when every host has such a row, or when the list is empty.
    ''' </summary>
    Private Function AnyHostLacksStatus(ByRef lstHosts As List(Of String), ByRef strReportName As String, ByRef strDatabase As String, ByVal strTablePrefix As String) As Boolean
        Dim blnFound As Boolean
        Dim strHost As String
        Dim strSql As String = String.Empty
        blnFound = False
        ' The title is the text after the first "-", so "Manager-Power Search" gives "Power
        ' Search". Without a "-", InStr returns 0 and the whole name is kept.
        Dim strReportTitle As String = Mid(strReportName, InStr(strReportName, "-") + 1)
        If lstHosts.Count > 0 Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ' Access tables carry no prefix, so any prefix passed in is ignored there.
                strTablePrefix = String.Empty
            End If
            For Each strEntry As String In lstHosts
                ' The host is the part after the first backslash, so "CORP\SRV01" gives "SRV01".
                ' Without a backslash the first character is dropped, so "DSRV01" also gives
                ' "SRV01".
                If InStr(strEntry, "\") <> 0 Then
                    strHost = Mid(strEntry, InStr(strEntry, "\") + 1)
                Else
                    strHost = Mid(strEntry, 2)
                End If
                ' Status rows are matched on "\\" plus the host and on the report title. The loop
                ' stops at the first host that has no matching row.
                strSql = "Select * from [" & strTablePrefix & "tblStatus]where [Src] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\" & strHost) & "  And [ReportName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strReportTitle)
                If Not ReportHelpers.HasData(strSql, strDatabase) Then
                    blnFound = True
                    Exit For
                End If
            Next
        End If
        AnyHostLacksStatus = blnFound
    End Function

#End Region

    Private Sub ToggleSelectAllFolders(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSelectAllFolders.CheckStateChanged
        ' Checks or unchecks every folder row through ReportHelpers to match the checkbox. Cancel
        ' is then enabled when the grid has any row or any folder is selected.
        ReportHelpers.ModifyListItemCheckStateBR(Me.ResultsGrid, CType(If(chkSelectAllFolders.CheckState = CheckState.Checked, True, False), Boolean))
        cmdCancel.Enabled = Me.ResultsGrid.Rows.Count > 0 Or ReportHelpers.IsAnySharedFolderSelectedInListviewBR(Me.ResultsGrid)
    End Sub
End Class
End Namespace
