' Finds orphaned SIDs, meaning access-rule identities that TranslateAccountSid reports as "Unknown
' Account", in the ACLs of the folders and files listed in a share grid, and lets the user pick
' which ones to return. On load the form either shows the OrphanedSID list it was given, with
' SelectedOrphanedSID entries checked again, or passes the name GetOrphanedSIDs and this form to a
' StatusDialogManager to run a fresh scan. For each share, GetOrphanedSIDs picks one walk from the
' scope flags: leaf folders, exactly level N, up to level N, after level N, or all subfolders. The
' walks filter folders by name in CheckPatternAndCollectRevokeAccount and then read ACLs in
' CollectFoldersandFilesDacl, which adds each new orphaned SID to both OrphanedSID and the list
' view. SetStausTextnew writes progress into the dialog text boxes captured when a scan starts,
' and OK copies the checked items into SelectedOrphanedSID.
Imports System.Security
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports System.IO
Imports NTFSManagerDataCom
Imports NTFSSecurityManagementSuiteCommon.mGlob
Imports System.Threading

Namespace NTFSSECURITYMANAGEMENTSUITE
Public Class frmOrphanedSID
    ''' <summary>
    ''' Module name passed to WriteToLog with every logged error, so log entries can be traced to
    ''' this form.
    ''' </summary>
    Const strMdlName As String = "NTFSMANAGER-Main-frmOrphanedSID"
    ''' <summary>
    ''' Grid of share paths read by GetOrphanedSIDs, where column 0 of each row holds a folder or
    ''' file path. It has to be set through SharedFolders before the form loads with empty SID
    ''' lists, because the scan reads its Rows.
    ''' </summary>
    Dim m_objSharedFolders As DataGridView = Nothing
    ''' <summary>
    ''' Every orphaned SID string found so far, kept free of duplicates by
    ''' CollectFoldersandFilesDacl. When the caller supplies a non-empty list through OrphanedSID,
    ''' Load shows it instead of scanning.
    ''' </summary>
    Dim m_orphanedSIDList As New List(Of String)
    ''' <summary>
    ''' SIDs the user checked. Load uses it to check matching items again, and btnOk_Click refills
    ''' it from the list view.
    ''' </summary>
    Dim m_selectedorphanedSIDList As New List(Of String)
    ''' <summary>
    ''' Scope flags set by the caller. ApplySubDirs lets ProcessDirectory read subfolder ACLs, and
    ''' ApplySubFiles adds file ACLs to whichever walk runs.
    ''' </summary>
    Dim m_blnApplySubDirs As Boolean = False
    Dim m_blnApplySubFiles As Boolean = False
    Private WithEvents objStatusUpdater As New Pelvera.Windows.Application.UI.ProcessStatusUpdater(False)
    Private WithEvents objProcessingDlg As New StatusDialogManager()
    ''' <summary>
    ''' Status boxes taken from the progress dialog at the start of GetOrphanedSIDs. SetStausTextnew
    ''' does not write to these directly; it writes to the ORG fields below, which are pointed at
    ''' the same boxes.
    ''' </summary>
    Private m_AssignObjPermissionReportFolderTexbox As RichTextBox
    Private m_AssignObjPermissionReportFolderProcessingTexbox As RichTextBox
    Private m_AssignObjPermissionReportCurrentProcessingTaskTexbox As RichTextBox
    ''' <summary>
    ''' The ORG boxes start as detached RichTextBox instances. This lets SetStausTextnew's null
    ''' check pass, and any text written before GetOrphanedSIDs reassigns them lands in boxes that
    ''' are not on screen.
    ''' </summary>
    Private m_AssignObjPermissionReportFolderTexboxORG As RichTextBox = New RichTextBox
    Private m_AssignObjPermissionReportFolderProcessingTexboxORG As RichTextBox = New RichTextBox
    Private m_AssignObjPermissionReportProcessingTaskName As RichTextBox = New RichTextBox
    ''' <summary>
    ''' Path of the share currently being scanned, shown as the current folder in every status
    ''' update during the walks.
    ''' </summary>
    Dim orfolder As String
    Private m_AssignBlnIncludeSubfolders As Boolean = False
    ''' <summary>
    ''' Level-mode flags. GetOrphanedSIDs tests ApplyLeafNodes first, then on N, up to N and after
    ''' N, and uses only the first one that is True, so setting several does not combine them.
    ''' </summary>
    Private m_AssignBlnAppliedonNLevel As Boolean = False
    Private m_AssignBlnAppliedonUptoNLevel As Boolean = False
    Private m_AssignBlnAppliedonAfterNLevel As Boolean = False
    Private m_AssignBLNLeafNodes As Boolean = False
    ''''''Variable for Subfolderlevels 
    Private m_AssignintSubfolderlevel As Integer = 0

    ''' <summary>
    ''' Folder name filters used by CheckPatternAndCollectRevokeAccount. When both lists are empty,
    ''' every visited folder is read. Otherwise a folder is read only if its last path segment
    ''' starts with a start entry or ends with an end entry, ignoring case.
    ''' </summary>
    Private m_lstAssignObjSearchStartStringFolderList As New List(Of String)
    Private m_lstAssignObjSearchEndStringFolderList As New List(Of String)

    ''' <summary>
    ''' When either SID list already has entries, the cached OrphanedSID list is shown without
    ''' rescanning, and each entry that is also in SelectedOrphanedSID is checked again. Otherwise a
    ''' fresh scan runs.
    ''' </summary>
    Private Sub frmOrphanedSID_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        OrphanedSidListView.Items.Clear()
        OrphanedSidListView.CheckBoxes = True
        If ((OrphanedSID.Count <> 0) Or (SelectedOrphanedSID.Count <> 0)) Then
            For Each itemName As String In OrphanedSID
                OrphanedSidListView.Items.Add(itemName)
                If SelectedOrphanedSID.Contains(itemName) = True Then
                    ' The item just added is the last one in the view, so Count - 1 addresses it.
                    OrphanedSidListView.Items.Item(OrphanedSidListView.Items.Count - 1).Checked = True
                End If
            Next
        Else
            ' The scan is launched by giving StatusDialogManager the method name as a string and
            ' this form as the object that owns it, so renaming GetOrphanedSIDs or making it
            ' non-public would not be caught by the compiler. GetOrphanedSIDs ends by calling
            ' CloseDialog on this manager.
            Dim frmStatusDlg As Object = New frmStatusDialogManager()
            objProcessingDlg = New StatusDialogManager()
            objProcessingDlg.ProgressDialog = frmStatusDlg
            objProcessingDlg.CallBackProcedureName = "GetOrphanedSIDs"
            objProcessingDlg.DataCollectorObject = Me
            objProcessingDlg.ShowDialog()
            ' The field is cleared once ShowDialog returns, so GetOrphanedSIDs can use
            ' objProcessingDlg only while a scan launched this way is in progress.
            objProcessingDlg = Nothing
            frmStatusDlg = Nothing
            Me.Cursor = Cursors.Default
        End If
    End Sub

    ''' <summary>
    ''' Callback run through objProcessingDlg, which must already hold the current
    ''' StatusDialogManager. It rebuilds the list view from the share grid. For each real folder
    ''' path it reads the share's own ACL and walks below it in the single mode chosen by the scope
    ''' flags. A file path gets only its own ACL read, and a missing path is logged and skipped.
    ''' </summary>
    Public Sub GetOrphanedSIDs()

        ''''''''Initialize the SID List control
        OrphanedSidListView.Items.Clear()
        OrphanedSidListView.CheckBoxes = True
        ' The progress bar and Cancel button are hidden because the walks below report text only
        ' and never check for cancellation.
        objProcessingDlg.ShowProgressBar(False)
        objProcessingDlg.ShowCancelButton(False)
        objProcessingDlg.SetTitle("Collecting Orphaned SIDs...")
        objProcessingDlg.GetReportNameIndicatorTextControl().Refresh()
        objProcessingDlg.GetReportItemIndicatorTextControl().Refresh()
        objProcessingDlg.GetReportTasknameTextControl().Refresh()
        ' The dialog's three text boxes are stored and then copied into the ORG properties, which
        ' SetStausTextnew writes to, so status updates from here on appear in the dialog.
        PermissionReportFolderTexbox = objProcessingDlg.GetReportNameIndicatorTextControl()
        PermissionReportFolderProcessingTexbox = objProcessingDlg.GetReportItemIndicatorTextControl()
        PermissionReportCurrentProcessingTaskTexbox = objProcessingDlg.GetReportTasknameTextControl()
        PermissionReportFolderTexboxORG = PermissionReportFolderTexbox
        PermissionReportFolderProcessingTexboxORG = PermissionReportFolderProcessingTexbox
        PermissionReportProcessingTaskName = PermissionReportCurrentProcessingTaskTexbox
        ' ''''''Get the Orphan SIDs from the selected Shared folders
        Dim objRow As DataGridViewRow
        For Each objRow In m_objSharedFolders.Rows
            ' Skips the grid's placeholder row, whose first cell holds the add-folder prompt
            ' rather than a path.
            If Not (objRow.Cells(0).Value = "Click here to add shared folder") Then
                ''''''Collect the SIDs from Shared path
                orfolder = CStr(objRow.Cells(0).Value)
                SetStausTextnew(orfolder, "", "Collecting Orphaned SIDs...", "")
                If (Directory.Exists(objRow.Cells(0).Value)) Then
                    ' Mode precedence is leaf nodes, then exactly level N, then up to level N,
                    ' then after level N. With none of these set, the full recursive folder walk
                    ' runs only if ApplySubDirs is on.
                    If (m_AssignBLNLeafNodes) Then
                        TraverseDirstoCollectAccountfromLeafNodes(CStr(objRow.Cells(0).Value), m_blnApplySubFiles)
                    Else
                        If m_AssignBlnAppliedonNLevel Then
                            TraverseSharetoNthleveltoCollectRevokeAccounts(CStr(objRow.Cells(0).Value), m_blnApplySubFiles)
                        Else
                            If m_AssignBlnAppliedonUptoNLevel Then
                                TraverseShareforSpecificleveltoCollectRevokeAccount(CStr(objRow.Cells(0).Value), m_blnApplySubFiles)
                            Else
                                If m_AssignBlnAppliedonAfterNLevel Then
                                    TraverseSharesAfterNthleveltoCollectRevokeAccount(CStr(objRow.Cells(0).Value), m_blnApplySubFiles)
                                Else
                                    If m_blnApplySubDirs Then
                                        ProcessDirectory(CStr(objRow.Cells(0).Value))
                                    End If
                                End If
                            End If
                        End If
                    End If

                    ' The plain recursive file walk runs only when no level mode is active,
                    ' because each level mode already reads files itself when ApplySubFiles is
                    ' passed in.
                    If (m_blnApplySubFiles And Not m_AssignBlnAppliedonAfterNLevel And Not m_AssignBlnAppliedonUptoNLevel And Not m_AssignBlnAppliedonNLevel And Not m_AssignBLNLeafNodes) Then
                        TraverseFilestoCollectAccountWithoutRecursion(objRow.Cells(0).Value)
                    End If
                    ' The share root's own ACL is read in every mode. Where a walk has already
                    ' read the root, reading it again adds nothing, because
                    ' CollectFoldersandFilesDacl skips SIDs that are already listed.
                    CollectFoldersandFilesDacl(objRow.Cells(0).Value)
                    ' With files on and subfolders off, ProcessFile reads the files of the root
                    ' and, through ProcessDirectory, the files of every subfolder, without reading
                    ' any subfolder ACL.
                    If (m_blnApplySubDirs = False And m_blnApplySubFiles = True) Then
                        ProcessFile(CStr(objRow.Cells(0).Value))
                    End If
                ElseIf (File.Exists(objRow.Cells(0).Value)) Then
                    ''''''Collect the SIDs from the file path
                    CollectFoldersandFilesDacl(objRow.Cells(0).Value)
                Else
                    ' A path that is neither a folder nor a file is only logged, and the scan
                    ' continues with the next row.
                    WriteToLog(Err.Number, objRow.Cells(0).Value & " not found", strMdlName, "SearchOrphanedAccountpathPermissions")
                End If
            End If
        Next
        ' An empty result is shown as a red "No data found" entry. Turning CheckBoxes off keeps it
        ' out of CheckedItems, so OK cannot return it as a SID.
        If (OrphanedSidListView.Items.Count = 0) Then
            OrphanedSidListView.CheckBoxes = False
            OrphanedSidListView.Items.Add("No data found")
            OrphanedSidListView.Items.Item(OrphanedSidListView.Items.Count - 1).ForeColor = Color.Red
        End If
        objProcessingDlg.CloseDialog()
    End Sub
    ''' <summary>
    ''' Reads the explicit access rules of one folder or file, with identities as
    ''' SecurityIdentifier, and resolves each SID against the computer taken from the path. A SID
    ''' counts as orphaned when TranslateAccountSid returns "Unknown Account". It is added to
    ''' OrphanedSID and the list view only the first time it is seen, so repeated visits never
    ''' duplicate entries. Any exception, such as a denied read, is logged and ends work on this
    ''' path only.
    ''' </summary>
    Private Sub CollectFoldersandFilesDacl(ByVal sFolderPath As String)
        Dim strSID As String = String.Empty
        Dim sidrule As SecurityIdentifier
        Dim computerName As String = String.Empty
        Try
            SetStausTextnew(orfolder, sFolderPath, "Collecting Orphaned SIDs...", "")
            Dim objInfo As New DirectoryInfo(sFolderPath)
            Dim objDACL As DirectorySecurity = objInfo.GetAccessControl()
            Dim oRule As AuthorizationRuleCollection
            ' True, False means explicit rules only. Inherited entries are skipped, so a SID is
            ' reported where its rule is set rather than at every child that inherits it.
            oRule = objDACL.GetAccessRules(True, False, GetType(SecurityIdentifier))
            Dim permision As FileSystemAccessRule
            For Each permision In oRule
                ' Both outputs are reset for each rule, so a value left from the previous rule
                ' cannot affect this comparison.
                computerName = ""
                strSID = ""
                NTFSSecurityManagementSuiteCommon.mGlob.GetComputerNameFromUncPath(sFolderPath, computerName)
                ' The cast holds because GetAccessRules was asked for SecurityIdentifier
                ' references.
                sidrule = CType(permision.IdentityReference, SecurityIdentifier)
                TranslateAccountSid(sidrule, computerName, strSID, " ")
                If strSID = "Unknown Account" Then
                    ' The SID's string form is both the duplicate check key and the list text, so
                    ' OK returns SID strings.
                    If Not OrphanedSID.Contains(permision.IdentityReference.ToString) Then
                        OrphanedSID.Add(permision.IdentityReference.ToString)
                        OrphanedSidListView.Items.Add(permision.IdentityReference.ToString)
                    End If
                End If
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, strMdlName, "GetOrphanedSID")
        End Try
    End Sub
    ''' <summary>
    ''' Recursive walk used when no level mode is set. At each folder it reads file ACLs if
    ''' ApplySubFiles is on, and for each subfolder it applies the name filters and reads that
    ''' subfolder's ACL if ApplySubDirs is on. It always descends. The starting folder's own ACL is
    ''' not read here, since GetOrphanedSIDs does that. An exception at one folder is logged and
    ''' ends only that folder's loops, while the parent's loop continues with its next subfolder.
    ''' </summary>
    Public Sub ProcessDirectory(ByVal targetDirectory As String)
        Dim fileEntries() As String
        Dim subdirectoryEntries() As String
        Try
            If m_blnApplySubFiles Then
                fileEntries = Directory.GetFiles(targetDirectory)
                For Each strFileName As String In fileEntries
                    CollectFoldersandFilesDacl(strFileName)
                Next
            End If
            subdirectoryEntries = Directory.GetDirectories(targetDirectory)
            For Each strFolderName As String In subdirectoryEntries
                If m_blnApplySubDirs Then
                    CheckPatternAndCollectRevokeAccount(strFolderName)
                End If
                ProcessDirectory(strFolderName)
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, strMdlName, "ProcessDirectory")
        End Try
    End Sub
    ''' <summary>
    ''' Reads the ACL of every file directly in the folder, then hands each subfolder to
    ''' ProcessDirectory, which follows the ApplySubFiles and ApplySubDirs flags. GetOrphanedSIDs
    ''' calls it only with files on and subfolders off, so the result is the file ACLs of the whole
    ''' tree and no folder ACLs.
    ''' </summary>
    Public Sub ProcessFile(ByVal targetDirectory As String)
        Dim fileEntries() As String
        Dim subdirectoryEntries() As String
        Try
            fileEntries = Directory.GetFiles(targetDirectory)
            For Each strFileName As String In fileEntries
                CollectFoldersandFilesDacl(strFileName)
            Next
            subdirectoryEntries = Directory.GetDirectories(targetDirectory)
            For Each strFolderName As String In subdirectoryEntries
                ProcessDirectory(strFolderName)
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, strMdlName, "ProcessFile")
        End Try
    End Sub

    ''' <summary>
    ''' Requires at least one checked SID, then replaces SelectedOrphanedSID with the text of the
    ''' checked items and closes with OK so the caller can read the selection.
    ''' </summary>
    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkButton.Click
        If (OrphanedSidListView.CheckedItems.Count = 0) Then
            MessageBox.Show("Select at least one SID.", "Pelvera NTFS Security Management Suite", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        Dim itm As ListViewItem
        SelectedOrphanedSID.Clear()
        For Each itm In Me.OrphanedSidListView.CheckedItems
            ' SelectedOrphanedSID is cleared above, so it holds only the SIDs checked now.
            SelectedOrphanedSID.Add(itm.Text)
        Next
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' Closes with Cancel and leaves SelectedOrphanedSID unchanged.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Checks every item in the list view, so that OK then returns the whole list.
    ''' </summary>
    Private Sub btnSelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelectAllButton.Click
        If OrphanedSidListView.Items.Count = 0 Then Exit Sub
        Dim itm As ListViewItem
        For Each itm In OrphanedSidListView.Items
            itm.Checked = True
        Next
    End Sub

    ''''''This property is used to get or set the Shared Folders list
    Public Property SharedFolders() As DataGridView
        Get
            Return m_objSharedFolders
        End Get
        Set(ByVal value As DataGridView)
            m_objSharedFolders = value
        End Set
    End Property

    ''''''This property is used to get or set the Orphaned SID List which is collected
    Public Property OrphanedSID() As List(Of String)
        Get
            Return m_orphanedSIDList
        End Get
        Set(ByVal value As List(Of String))
            ' The list is stored by reference, so SIDs added during a scan, and the Clear done by
            ' Refresh, act on the caller's own list object.
            m_orphanedSIDList = value
        End Set
    End Property

    ''''''This property is used to get or set the Selected Orphaned SID List from control
    Public Property SelectedOrphanedSID() As List(Of String)
        Get
            Return m_selectedorphanedSIDList
        End Get
        Set(ByVal value As List(Of String))
            ' Stored by reference like OrphanedSID, so the Clear and Add calls in btnOk_Click and
            ' Refresh change the caller's list directly.
            m_selectedorphanedSIDList = value
        End Set
    End Property

    ''''''This property is used to get or set the status of IncludeSubDirs property
    Public Property ApplySubDirs() As Boolean
        Get
            Return m_blnApplySubDirs
        End Get
        Set(ByVal value As Boolean)
            m_blnApplySubDirs = value
        End Set
    End Property

    ''''''This property is used to get or set the status of IncludeSubFiles property
    Public Property ApplySubFiles() As Boolean
        Get
            Return m_blnApplySubFiles
        End Get
        Set(ByVal value As Boolean)
            m_blnApplySubFiles = value
        End Set
    End Property

    ''' <summary>
    ''' When True, GetOrphanedSIDs reads only folders that have no subfolders, and this flag takes
    ''' precedence over every other scope flag.
    ''' </summary>
    Public Property ApplyLeafNodes() As Boolean
        Get
            Return m_AssignBLNLeafNodes
        End Get
        Set(ByVal value As Boolean)
            m_AssignBLNLeafNodes = value
        End Set
    End Property

    ''''''Get set for Subfolderlevel 
    Public Property Subfolderlevel() As Integer
        Get
            Return m_AssignintSubfolderlevel
        End Get
        Set(ByVal value As Integer)
            ' N for the level modes, where the share's direct subfolders are level 1. For N = 0,
            ' the on-N mode reads nothing, the up-to-N mode reads only the share root, and the
            ' after-N mode starts reading at the direct subfolders.
            m_AssignintSubfolderlevel = value
        End Set
    End Property

    Public Property IncludeLevels() As Boolean
        Get
            Return m_AssignBlnIncludeSubfolders
        End Get
        Set(ByVal value As Boolean)
            m_AssignBlnIncludeSubfolders = value
        End Set
    End Property

    ''''''This property is used to get or set the status of radio button On Nth level control
    Public Property ApplyonNlevel() As Boolean
        Get
            Return m_AssignBlnAppliedonNLevel
        End Get
        Set(ByVal value As Boolean)
            m_AssignBlnAppliedonNLevel = value
        End Set
    End Property

    ''''''This property is used to get or set the status of radio button Upto Nth level control
    Public Property ApplyUptoNlevel() As Boolean
        Get
            Return m_AssignBlnAppliedonUptoNLevel
        End Get
        Set(ByVal value As Boolean)
            m_AssignBlnAppliedonUptoNLevel = value
        End Set
    End Property

    ''''''This property is used to get or set the status of radio button After Nth level control
    Public Property ApplyafterNlevel() As Boolean
        Get
            Return m_AssignBlnAppliedonAfterNLevel
        End Get
        Set(ByVal value As Boolean)
            m_AssignBlnAppliedonAfterNLevel = value
        End Set
    End Property

    ''' <summary>
    ''' Set by GetOrphanedSIDs from the progress dialog. The ORG counterparts are the ones
    ''' SetStausTextnew actually writes to.
    ''' </summary>
    Public Property PermissionReportFolderTexbox() As RichTextBox
        Get
            Return m_AssignObjPermissionReportFolderTexbox
        End Get
        Set(ByVal value As RichTextBox)
            m_AssignObjPermissionReportFolderTexbox = value
        End Set
    End Property
    Public Property PermissionReportFolderProcessingTexbox() As RichTextBox
        Get
            Return m_AssignObjPermissionReportFolderProcessingTexbox
        End Get
        Set(ByVal value As RichTextBox)
            m_AssignObjPermissionReportFolderProcessingTexbox = value
        End Set
    End Property
    Public Property PermissionReportCurrentProcessingTaskTexbox() As RichTextBox
        Get
            Return m_AssignObjPermissionReportCurrentProcessingTaskTexbox
        End Get
        Set(ByVal value As RichTextBox)
            m_AssignObjPermissionReportCurrentProcessingTaskTexbox = value
        End Set
    End Property

    ''' <summary>
    ''' Targets of SetStausTextnew. All three must be non-Nothing, or status updates are skipped
    ''' without error.
    ''' </summary>
    Public Property PermissionReportFolderTexboxORG() As RichTextBox
        Get
            Return m_AssignObjPermissionReportFolderTexboxORG
        End Get
        Set(ByVal value As RichTextBox)
            m_AssignObjPermissionReportFolderTexboxORG = value
        End Set
    End Property
    Public Property PermissionReportFolderProcessingTexboxORG() As RichTextBox
        Get
            Return m_AssignObjPermissionReportFolderProcessingTexboxORG
        End Get
        Set(ByVal value As RichTextBox)
            m_AssignObjPermissionReportFolderProcessingTexboxORG = value
        End Set
    End Property
    Public Property PermissionReportProcessingTaskName() As RichTextBox
        Get
            Return m_AssignObjPermissionReportProcessingTaskName
        End Get
        Set(ByVal value As RichTextBox)
            m_AssignObjPermissionReportProcessingTaskName = value
        End Set
    End Property

    'This List is used Collect the Search Start String List 

    Public Property SearchStartStringlist() As List(Of String)
        Get
            Return m_lstAssignObjSearchStartStringFolderList
        End Get
        Set(ByVal value As List(Of String))
            ' Assigning an empty list turns the start filter off, because
            ' CheckPatternAndCollectRevokeAccount filters only when a list has entries.
            m_lstAssignObjSearchStartStringFolderList = value
        End Set
    End Property

    'This List is used Collect the Search end Sring list

    Public Property SearchEndStringlist() As List(Of String)
        Get
            Return m_lstAssignObjSearchEndStringFolderList
        End Get
        Set(ByVal value As List(Of String))
            m_lstAssignObjSearchEndStringFolderList = value
        End Set
    End Property

    ''' <summary>
    ''' Writes progress into the three ORG boxes, but only when all three exist. A non-empty uitext
    ''' replaces just the task line. Otherwise the folder line becomes "Current folder: " plus
    ''' Foldertext, the processing line is overwritten only when Processingtext is non-empty, and
    ''' the task line gets ProcessingTaskname. For example, passing "" as Processingtext at the
    ''' start of a new share leaves the previous item on the processing line. Errors are logged, not
    ''' thrown.
    ''' </summary>
    Public Function SetStausTextnew(ByVal Foldertext As String, ByVal Processingtext As String, ByVal ProcessingTaskname As String, ByVal uitext As String) As Boolean
        Try
            If ((m_AssignObjPermissionReportFolderTexboxORG IsNot Nothing) AndAlso (m_AssignObjPermissionReportFolderProcessingTexboxORG IsNot Nothing) AndAlso (m_AssignObjPermissionReportProcessingTaskName IsNot Nothing)) Then
                If (uitext <> "") Then
                    m_AssignObjPermissionReportProcessingTaskName.Text = uitext
                Else
                    m_AssignObjPermissionReportFolderTexboxORG.Text = ""
                    m_AssignObjPermissionReportFolderTexboxORG.Text = "Current folder: " & Foldertext
                    If Not String.Equals(Processingtext, String.Empty, StringComparison.InvariantCultureIgnoreCase) Then
                        m_AssignObjPermissionReportFolderProcessingTexboxORG.Text = ""
                        m_AssignObjPermissionReportFolderProcessingTexboxORG.Text = "Currently processing: " & Processingtext
                    End If
                    m_AssignObjPermissionReportProcessingTaskName.Text = ""
                    m_AssignObjPermissionReportProcessingTaskName.Text = ProcessingTaskname
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, strMdlName, "SetStausTextnew")
        End Try
    End Function

    Private Sub btnRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim frmStatusDlg As Object = New frmStatusDialogManager()
        objProcessingDlg = New StatusDialogManager()
        objProcessingDlg.ProgressDialog = frmStatusDlg
        objProcessingDlg.CallBackProcedureName = "GetOrphanedSIDs"
        objProcessingDlg.DataCollectorObject = Me
        objProcessingDlg.ShowDialog()
        objProcessingDlg = Nothing
        frmStatusDlg = Nothing
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Returns the last segment of a UNC path. For example, "\\srv\share\Data" loses its leading
    ''' "\\" to become "srv\share\Data", splits into srv, share and Data, and yields "Data". A path
    ''' not starting with "\\" returns String.Empty, and so does a UNC path ending in "\", whose
    ''' last split element is empty. A Nothing argument throws inside the Try, so it is logged and
    ''' also returns String.Empty.
    ''' </summary>
    Public Function GetPathNameFromUNCPath(ByVal ShareFolderUNCPath As String) As String
        Dim strServerPath As String = String.Empty
        Try
            If ShareFolderUNCPath.StartsWith("\\") Then
                strServerPath = ShareFolderUNCPath.Remove(0, 2)
                Dim arrShareFolderPath() As String = Split(strServerPath, "\")
                strServerPath = arrShareFolderPath(arrShareFolderPath.Count - 1)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, strMdlName, "GetServerNameFromUNCPath")
        End Try
        Return strServerPath
    End Function
    ''' <summary>
    ''' Filter applied before CollectFoldersandFilesDacl for folders visited by the walks. With no
    ''' patterns, the folder is always read. Otherwise the last path segment is tested ignoring
    ''' case. For example, "\\srv\share\ProjOld" with start entry "proj" and end entry "old" matches
    ''' both lists and is read twice, but the second read adds nothing because listed SIDs are
    ''' skipped. A folder that matches no entry is not read, yet the walks still descend into it.
    ''' </summary>
    Private Sub CheckPatternAndCollectRevokeAccount(ByVal folderPath As String)
        Try
            If (m_lstAssignObjSearchStartStringFolderList.Count = 0) And (m_lstAssignObjSearchEndStringFolderList.Count = 0) Then
                CollectFoldersandFilesDacl(folderPath)
            Else
                If m_lstAssignObjSearchStartStringFolderList.Count <> 0 Then
                    Dim strSearchStartString As String
                    Dim strcurrentfoldername As String
                    For Each strSearchStartString In m_lstAssignObjSearchStartStringFolderList
                        strcurrentfoldername = GetPathNameFromUNCPath(folderPath)
                        If strcurrentfoldername.StartsWith(strSearchStartString, StringComparison.InvariantCultureIgnoreCase) Then
                            CollectFoldersandFilesDacl(folderPath)
                        End If
                    Next
                End If
                If m_lstAssignObjSearchEndStringFolderList.Count <> 0 Then
                    Dim strcurrentfoldername As String
                    Dim strSearchEndString As String
                    strcurrentfoldername = GetPathNameFromUNCPath(folderPath)
                    For Each strSearchEndString In m_lstAssignObjSearchEndStringFolderList
                        If strcurrentfoldername.EndsWith(strSearchEndString, StringComparison.InvariantCultureIgnoreCase) Then
                            CollectFoldersandFilesDacl(folderPath)
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, strMdlName, "CheckPatternAndCollectRevokeAccount")
        End Try
    End Sub
    ''' <summary>
    ''' Reads the ACL of every file in the folder and, because it calls itself for each subfolder,
    ''' of every file in the tree below it. Folder ACLs are not read here, and the name filters do
    ''' not apply to files.
    ''' </summary>
    Private Sub TraverseFilestoCollectAccountWithoutRecursion(ByVal szFolderPath As String)
        Dim strSubFolderList() As String
        Dim strFileList() As String
        Try
            strFileList = Directory.GetFiles(szFolderPath)
            For Each strFile As String In strFileList
                SetStausTextnew(orfolder, GetPathNameFromUNCPath(strFile), "Collecting Orphaned SIDs...", "")
                CollectFoldersandFilesDacl(strFile)
            Next
            strSubFolderList = Directory.GetDirectories(szFolderPath)
            For Each strSubFolderName As String In strSubFolderList
                SetStausTextnew(orfolder, GetPathNameFromUNCPath(strSubFolderName), "Collecting Orphaned SIDs...", "")
                TraverseFilestoCollectAccountWithoutRecursion(strSubFolderName)
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, strMdlName, "TraverseFilestoRevokeAccount")
        End Try
    End Sub
    ''' <summary>
    ''' Descends until it reaches folders with no subfolders and reads only those, through the name
    ''' filters. When blnSubfolder (ApplySubFiles) is set it also reads their files, and because a
    ''' leaf has no subfolders, that file walk stays in the one folder. For example, in a share
    ''' holding A\B and C, only B and C are read. A share with no subfolders is itself the only
    ''' leaf.
    ''' </summary>
    Private Sub TraverseDirstoCollectAccountfromLeafNodes(ByVal szSharepath As String, ByVal blnSubfolder As Boolean)
        Dim strSublist() As String
        Try
            strSublist = Directory.GetDirectories(szSharepath)
            If strSublist.Count = 0 Then
                SetStausTextnew(orfolder, GetPathNameFromUNCPath(szSharepath), "Collecting Orphaned SIDs...", "")
                CheckPatternAndCollectRevokeAccount(szSharepath)
                ''''''Subfolder
                If blnSubfolder = True Then
                    Call TraverseFilestoCollectAccountWithoutRecursion(szSharepath)
                End If
            End If
            For Each strSubfolder As String In strSublist
                TraverseDirstoCollectAccountfromLeafNodes(strSubfolder, blnSubfolder)
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, strMdlName, "TraverseDirstoCollectAccountfromLeafNodes")
        End Try
    End Sub
    ''' <summary>
    ''' Starts the exactly-level-N walk at each direct subfolder of the share, passing the full
    ''' Subfolderlevel count. Nothing is read at the share itself here.
    ''' </summary>
    Private Sub TraverseSharetoNthleveltoCollectRevokeAccounts(ByVal szSharepath As String, ByVal blnSubfolder As Boolean)
        Dim objDirinfo As DirectoryInfo = Nothing
        Dim strSubfolderPath As String = String.Empty

        Try
            objDirinfo = New DirectoryInfo(szSharepath)
            If (objDirinfo.GetDirectories().Count <> 0) Then
                For Each subdirinfo As DirectoryInfo In objDirinfo.GetDirectories
                    strSubfolderPath = subdirinfo.FullName
                    SetStausTextnew(orfolder, GetPathNameFromUNCPath(strSubfolderPath), "Collecting Orphaned SIDs...", "")
                    ProcessFoldersOnNthleveltoCollectRevokePermissions(strSubfolderPath, Subfolderlevel, blnSubfolder)
                Next
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, strMdlName, "TraverseSharetoNthleveltoCollectRevokeAccounts")
        End Try
    End Sub
    ''' <summary>
    ''' Counts down by one per level and reads a folder, through the name filters, and with blnApply
    ''' its files, only when the count is exactly 1. For example, with N = 2, share\A arrives with 2
    ''' and is only descended into. share\A\B arrives with 1 and is read. B's children arrive with
    ''' 0, where neither branch runs, so the walk stops. A count of 0 or less reads nothing.
    ''' </summary>
    Private Sub ProcessFoldersOnNthleveltoCollectRevokePermissions(ByVal strSubfoldersharepath As String, ByVal intSubfolderNthlevelCount As Integer, ByVal blnApply As Boolean)
        Dim objDirinfo As DirectoryInfo = Nothing
        Try
            If (intSubfolderNthlevelCount = 1) Then
                objDirinfo = New DirectoryInfo(strSubfoldersharepath)
                SetStausTextnew(orfolder, GetPathNameFromUNCPath(strSubfoldersharepath), "Collecting Orphaned SIDs...", "")
                CheckPatternAndCollectRevokeAccount(strSubfoldersharepath)
                If (blnApply = True) Then
                    For Each objfile As FileInfo In objDirinfo.GetFiles
                        SetStausTextnew(orfolder, GetPathNameFromUNCPath(objfile.FullName), "Collecting Orphaned SIDs...", "")
                        CollectFoldersandFilesDacl(objfile.FullName)
                    Next
                End If
            End If
            If (intSubfolderNthlevelCount > 0) Then
                objDirinfo = New DirectoryInfo(strSubfoldersharepath)
                If objDirinfo.GetDirectories().Count <> 0 Then
                    For Each subdirinfo As DirectoryInfo In objDirinfo.GetDirectories
                        SetStausTextnew(orfolder, GetPathNameFromUNCPath(subdirinfo.FullName), "Collecting Orphaned SIDs...", "")
                        ProcessFoldersOnNthleveltoCollectRevokePermissions(subdirinfo.FullName, intSubfolderNthlevelCount - 1, blnApply)
                    Next
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, strMdlName, "ProcessFoldersOnNthleveltoCollectRevokePermissions")
        End Try
    End Sub
    ''' <summary>
    ''' Up-to-N walk for one share. Each direct subfolder is handed to
    ''' ProcessFoldersUptoNlevelstoCollectRevokePermissions with the full count, and then the share
    ''' itself is read through the name filters, plus its files when blnSubfolder is set. Both
    ''' branches read the share; only the first also runs the subfolder walk.
    ''' </summary>
    Private Sub TraverseShareforSpecificleveltoCollectRevokeAccount(ByVal szSharepath As String, ByVal blnSubfolder As Boolean)
        Dim objDirinfo As DirectoryInfo = Nothing
        Dim strSubfolderPath As String = String.Empty
        Try
            objDirinfo = New DirectoryInfo(szSharepath)
            If (objDirinfo.GetDirectories().Count <> 0) Then
                For Each subdirinfo As DirectoryInfo In objDirinfo.GetDirectories
                    strSubfolderPath = subdirinfo.FullName
                    SetStausTextnew(orfolder, GetPathNameFromUNCPath(strSubfolderPath), "Collecting Orphaned SIDs...", "")
                    ProcessFoldersUptoNlevelstoCollectRevokePermissions(strSubfolderPath, Subfolderlevel, blnSubfolder)
                Next
                SetStausTextnew(orfolder, GetPathNameFromUNCPath(szSharepath), "Collecting Orphaned SIDs...", "")
                CheckPatternAndCollectRevokeAccount(szSharepath)
                If (blnSubfolder = True) Then
                    For Each objfile As FileInfo In objDirinfo.GetFiles
                        SetStausTextnew(orfolder, GetPathNameFromUNCPath(objfile.FullName), "Collecting Orphaned SIDs...", "")
                        CollectFoldersandFilesDacl(objfile.FullName)
                    Next
                End If
            Else
                SetStausTextnew(orfolder, GetPathNameFromUNCPath(szSharepath), "Collecting Orphaned SIDs...", "")
                CheckPatternAndCollectRevokeAccount(szSharepath)
                If (blnSubfolder = True) Then
                    For Each objfile As FileInfo In objDirinfo.GetFiles
                        SetStausTextnew(orfolder, GetPathNameFromUNCPath(objfile.FullName), "Collecting Orphaned SIDs...", "")
                        CollectFoldersandFilesDacl(objfile.FullName)
                    Next
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, strMdlName, "TraverseShareforSpecificleveltoCollectRevokeAccount")
        End Try
    End Sub
    ''' <summary>
    ''' Post-order walk that reads every folder whose remaining count is above 0, which covers
    ''' levels 1 to N below the share. Children are visited first with count - 1, and then the
    ''' folder itself and, with blnApply, its files are read. For example, with N = 2, share\A (2)
    ''' visits A\B (1), whose children get 0 and read nothing; then B is read, then A. A count of 0
    ''' returns without reading.
    ''' </summary>
    Private Sub ProcessFoldersUptoNlevelstoCollectRevokePermissions(ByVal strSubfoldersharepath As String, ByVal intSubfolderNthlevelCount As Integer, ByVal blnApply As Boolean)
        Dim objDirinfo As DirectoryInfo = Nothing
        Dim objsubDirinfo As DirectoryInfo
        Try
            If (intSubfolderNthlevelCount > 0) Then
                objDirinfo = New DirectoryInfo(strSubfoldersharepath)
                If objDirinfo.GetDirectories().Count <> 0 Then
                    For Each objsubDirinfo In objDirinfo.GetDirectories
                        SetStausTextnew(orfolder, GetPathNameFromUNCPath(objsubDirinfo.FullName), "Collecting Orphaned SIDs...", "")
                        ProcessFoldersUptoNlevelstoCollectRevokePermissions(objsubDirinfo.FullName, intSubfolderNthlevelCount - 1, blnApply)
                    Next
                    SetStausTextnew(orfolder, GetPathNameFromUNCPath(strSubfoldersharepath), "Collecting Orphaned SIDs...", "")
                    CheckPatternAndCollectRevokeAccount(strSubfoldersharepath)
                    If (blnApply = True) Then
                        For Each objfile As FileInfo In objDirinfo.GetFiles
                            SetStausTextnew(orfolder, GetPathNameFromUNCPath(objfile.FullName), "Collecting Orphaned SIDs...", "")
                            CollectFoldersandFilesDacl(objfile.FullName)
                        Next
                    End If
                Else
                    SetStausTextnew(orfolder, GetPathNameFromUNCPath(strSubfoldersharepath), "Collecting Orphaned SIDs...", "")
                    CheckPatternAndCollectRevokeAccount(strSubfoldersharepath)
                    If (blnApply = True) Then
                        For Each objfile As FileInfo In objDirinfo.GetFiles
                            SetStausTextnew(orfolder, GetPathNameFromUNCPath(objfile.FullName), "Collecting Orphaned SIDs...", "")
                            CollectFoldersandFilesDacl(objfile.FullName)
                        Next
                    End If
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, strMdlName, "ProcessFoldersUptoNlevelstoCollectRevokePermissions")
        End Try
    End Sub
    ''' <summary>
    ''' After-N walk. Each direct subfolder gets the full Subfolderlevel count, and
    ''' ProcessFoldersOnAfterNthleveltoCollectRevokePermissions starts reading only once that count
    ''' reaches 0.
    ''' </summary>
    Private Sub TraverseSharesAfterNthleveltoCollectRevokeAccount(ByVal szSharepath As String, ByVal blnSubfolder As Boolean)
        Dim objDirinfo As DirectoryInfo = Nothing
        Dim strSubfolderPath As String = String.Empty
        Try
            objDirinfo = New DirectoryInfo(szSharepath)
            If (objDirinfo.GetDirectories().Count <> 0) Then
                For Each subdirinfo As DirectoryInfo In objDirinfo.GetDirectories
                    strSubfolderPath = subdirinfo.FullName
                    SetStausTextnew(orfolder, GetPathNameFromUNCPath(strSubfolderPath), "Collecting Orphaned SIDs...", "")
                    ProcessFoldersOnAfterNthleveltoCollectRevokePermissions(strSubfolderPath, Subfolderlevel, blnSubfolder)
                Next
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, strMdlName, "TraverseSharesAfterNthleveltoCollectRevokeAccount")
        End Try
    End Sub
    ''' <summary>
    ''' While the count is above 0 it only descends, subtracting 1 per level. At 0 or below it reads
    ''' the folder and its whole subtree through CollectSelectedAccountDirPermissionswithSubdir, and
    ''' with blnApply every file in that subtree as well. For example, with N = 2, share\A (2) and
    ''' A\B (1) are skipped, while A\B\C arrives with 0, so C and everything under it are read. With
    ''' N = 0, every direct subfolder and its subtree is read.
    ''' </summary>
    Private Sub ProcessFoldersOnAfterNthleveltoCollectRevokePermissions(ByVal strSubfoldersharepath As String, ByVal intSubfolderNthlevelCount As Integer, ByVal blnApply As Boolean)
        Dim objDirinfo As DirectoryInfo = Nothing
        Dim objsubDirinfo As DirectoryInfo
        Try
            If intSubfolderNthlevelCount > 0 Then
                objDirinfo = New DirectoryInfo(strSubfoldersharepath)
                If objDirinfo.GetDirectories().Count <> 0 Then
                    For Each objsubDirinfo In objDirinfo.GetDirectories
                        SetStausTextnew(orfolder, GetPathNameFromUNCPath(objsubDirinfo.FullName), "Collecting Orphaned SIDs...", "")
                        ProcessFoldersOnAfterNthleveltoCollectRevokePermissions(objsubDirinfo.FullName, intSubfolderNthlevelCount - 1, blnApply)
                    Next
                End If
            Else
                SetStausTextnew(orfolder, GetPathNameFromUNCPath(strSubfoldersharepath), "Collecting Orphaned SIDs...", "")
                CollectSelectedAccountDirPermissionswithSubdir(strSubfoldersharepath)
            End If
            If (blnApply = True) AndAlso (intSubfolderNthlevelCount <= 0) Then
                SetStausTextnew(orfolder, GetPathNameFromUNCPath(strSubfoldersharepath), "Collecting Orphaned SIDs...", "")
                TraverseFilestoCollectAccountWithoutRecursion(strSubfoldersharepath)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, strMdlName, "ProcessFoldersOnAfterNthleveltoCollectRevokePermissions")
        End Try
    End Sub
    ''' <summary>
    ''' Reads the folder through the name filters, then reads each subfolder's whole tree by way of
    ''' TraversetoCollectSelectedAccountDir. Both branches read the folder itself; only a folder
    ''' that has subfolders goes on to descend.
    ''' </summary>
    Private Sub CollectSelectedAccountDirPermissionswithSubdir(ByVal szFolderpath As String)
        Dim objDirinfo As DirectoryInfo = Nothing
        Dim strSubfolderPath As String = String.Empty
        Try
            objDirinfo = New DirectoryInfo(szFolderpath)
            SetStausTextnew(orfolder, szFolderpath, "Collecting Orphaned SIDs...", "")
            If (objDirinfo.GetDirectories().Count <> 0) Then
                CheckPatternAndCollectRevokeAccount(szFolderpath)
                For Each subdirinfo As DirectoryInfo In objDirinfo.GetDirectories
                    strSubfolderPath = subdirinfo.FullName
                    SetStausTextnew(orfolder, strSubfolderPath, "Collecting Orphaned SIDs...", "")
                    TraversetoCollectSelectedAccountDir(strSubfolderPath)
                Next
            Else
                CheckPatternAndCollectRevokeAccount(szFolderpath)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, strMdlName, "CollectSelectedAccountDirPermissionswithSubdir")
        End Try
    End Sub
    ''' <summary>
    ''' Pre-order recursive read of a folder and every folder beneath it, each through the name
    ''' filters; files are not read here. An exception in one subtree is logged inside that call, so
    ''' its sibling folders are still visited.
    ''' </summary>
    Private Sub TraversetoCollectSelectedAccountDir(ByVal strSubfolderPath As String)
        Dim objDirinfo As DirectoryInfo = Nothing
        Dim subfolder As String = String.Empty
        Try
            objDirinfo = New DirectoryInfo(strSubfolderPath)
            SetStausTextnew(orfolder, strSubfolderPath, "Collecting Orphaned SIDs...", "")
            If (objDirinfo.GetDirectories().Count <> 0) Then
                CheckPatternAndCollectRevokeAccount(strSubfolderPath)
                For Each subdirinfo As DirectoryInfo In objDirinfo.GetDirectories
                    subfolder = subdirinfo.FullName
                    SetStausTextnew(orfolder, subfolder, "Collecting Orphaned SIDs...", "")
                    TraversetoCollectSelectedAccountDir(subfolder)
                Next
            Else
                CheckPatternAndCollectRevokeAccount(strSubfolderPath)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, strMdlName, "TraversetoCollectSelectedAccountDir")
        End Try
    End Sub

    ''' <summary>
    ''' Refresh clears both lists before rescanning, so earlier selections are dropped. OrphanedSID
    ''' has to be emptied too: otherwise CollectFoldersandFilesDacl would skip SIDs still held in it
    ''' and never add them back to the cleared view. Because the lists are held by reference, this
    ''' also empties the caller's lists.
    ''' </summary>
    Private Sub btnRefresh_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RefreshButton.Click
        Me.OrphanedSID.Clear()
        Me.SelectedOrphanedSID.Clear()
        OrphanedSidListView.Items.Clear()
        ''''''''Initialize the SID List control
        Dim frmStatusDlg As Object = New frmStatusDialogManager()
        ' Same launch as in Load: GetOrphanedSIDs runs through this manager and closes it when the
        ' scan ends.
        objProcessingDlg = New StatusDialogManager()
        objProcessingDlg.ProgressDialog = frmStatusDlg
        objProcessingDlg.CallBackProcedureName = "GetOrphanedSIDs"
        objProcessingDlg.DataCollectorObject = Me
        objProcessingDlg.ShowDialog()
        objProcessingDlg = Nothing
        frmStatusDlg = Nothing
        Me.Cursor = Cursors.Default
    End Sub
End Class
End Namespace
