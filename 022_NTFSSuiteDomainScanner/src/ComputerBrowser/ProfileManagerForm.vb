' Lists, creates, edits, deletes, previews and applies saved computer scan profiles, all through
' one ScanProfile object that the caller supplies and that is passed on to the editor and viewer
' dialogs. On first activation the list box is filled from that object. Each entry's item data
' marks it dirty (1) or unchanged (0), and Apply passes that flag on to ApplyProfile. When no
' profiles exist, a placeholder line fills the list, the selection-dependent buttons are disabled,
' and a flag records this so the next added profile removes the line. A timer animates an
' expandable description panel, and a separate group of routines bulk copies the saved-profile
' tables from an ADODB source into prefixed SQL Server tables.
Imports System.Data.SqlClient
Imports NTFSSecurityManagementSuiteCommon
Imports NTFSSuiteDomainScanner
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Namespace ComputerBrowser

''' <summary>
''' Callers must set ProfileObject before showing the form, because the list load and every button
''' handler except Preview and About dereference it; DialogStyle must also be set before Load runs.
''' </summary>
Friend Class ProfileManagerForm
#Region "Declarations"
    Private Const ApplyCaption As String = "&Apply"
    Private Const CancelCaption As String = "&Cancel"
    Private Const OKCaption As String = "&OK"
    Private Const CloseCaption As String = "&Close"
    ''' <summary>
    ''' Holds the profile last opened by Preview; Apply, Edit and New do not update it, so
    ''' ProfileName returns either the caller's value or the last previewed name.
    ''' </summary>
    Private mProfileName As String
    Private Const FormModuleName As String = "frmScanProfileMgr"
    Private Const BannerText As String = "You can setup Scan Profiles to scan a subset of computers in the network and save these profiles for repeated use." & vbCrLf & vbCrLf & "This window lists available profiles. Click New to create a new profile. Click Edit to modify selected profile. Click Delete to delete a profile. Click Preview to view the contents of a profile."
    Private Const ApplyBannerText As String = "This window lists available profiles. Select a Scan Profile, and then click Apply button to apply the selected profile. "
    Private Const DescriptionText As String = "You can setup Scan Profiles to scan a subset of computers in the network and save these profiles for repeated use while generating reports (useful for repeatedly scanning and reporting on different subsets of computers)." & vbCrLf & vbCrLf & "You can create Scan Profiles in one of the following ways:" & vbCrLf & "* Selecting specific computers in the network" & vbCrLf & "* Selecting specific Windows versions" & vbCrLf & "* Importing list of computers from a text file" & vbCrLf & "* Importing list of IP addresses from a text file" & vbCrLf & vbCrLf
    ''' <summary>
    ''' One shared instance: the editor and viewer dialogs receive this same reference, so IsDirty
    ''' and DialogResult are read back from it after they close.
    ''' </summary>
    Private mProfileObject As NTFSSuiteDomainScanner.ScanProfile
    Private mErrorLogFileName, mAppPath As String
    ''' <summary>
    ''' Ensures the list is loaded only on the first Activated event; Load resets it, so refocusing
    ''' the form does not reload and wipe the dirty flags.
    ''' </summary>
    Private mActivated As Boolean
    ''' <summary>
    ''' Read only in Load, where it chooses the button captions and whether Apply is visible.
    ''' </summary>
    Private mDialogStyle As NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileDialogStyleEnum
    ''' <summary>
    ''' Not interpreted here; it is forwarded unchanged to each ProfileEditorDialog.
    ''' </summary>
    Private mFlags As Int32
    ''' <summary>
    ''' mShowingPlaceholder is True while index 0 holds the "No Profiles available" text rather than
    ''' a profile; mExpand gives the direction the timer resizes the form.
    ''' </summary>
    Private mShowingPlaceholder, mExpand As Boolean
#End Region
#Region "Properties"
    Public Property Flags() As Integer
        Get
            Return mFlags
        End Get
        Set(ByVal Value As Integer)
            mFlags = Value
        End Set
    End Property
    ''' <summary>
    ''' Takes effect only if assigned before the form loads, since Load reads it once.
    ''' </summary>
    Public Property [DialogStyle]() As NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileDialogStyleEnum
        Get
            Return mDialogStyle
        End Get
        Set(ByVal value As NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileDialogStyleEnum)

            mDialogStyle = value
        End Set
    End Property
    Public Property ProfileObject() As NTFSSuiteDomainScanner.ScanProfile
        Get
            Return mProfileObject
        End Get
        Set(ByVal Value As NTFSSuiteDomainScanner.ScanProfile)
            mProfileObject = Value
        End Set
    End Property
    Public Property ProfileName() As String
        Get
            Return mProfileName
        End Get
        Set(ByVal Value As String)
            mProfileName = Value
        End Set
    End Property
    Public Property AppPath() As String
        Get
            Return mAppPath
        End Get
        Set(ByVal Value As String)
            mAppPath = Value
        End Set
    End Property
    Public Property ErrorLogFileName() As String
        Get
            Return mErrorLogFileName
        End Get
        Set(ByVal Value As String)
            mErrorLogFileName = Value
        End Set
    End Property
#End Region
#Region "Event Handlers"
    Private Sub cmdApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdApply.Click
        ' Stays 0 unless the selected profile is one of the two OS-filter types, so other types
        ' are applied with a zero mask.
        Dim osTypeMask As Integer
        On Error GoTo ErrorHandler
        Dim isDirty As Boolean
        Dim closeForm As Boolean
        closeForm = False
        If lstProfiles.SelectedIndex >= 0 Then
            Dim selectedProfile As String
            Dim profileType As NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileTypeEnum
            selectedProfile = VB6.GetItemString(lstProfiles, lstProfiles.SelectedIndex)
            ' Only an item data of 0 is passed to ApplyProfile as not dirty. LoadProfiles stores
            ' 0, New stores 1 and Edit stores 1 or 0, so only entries marked 1 are applied
            ' as dirty.
            If VB6.GetItemData(lstProfiles, lstProfiles.SelectedIndex) <> 0 Then
                isDirty = True
            Else
                isDirty = False

            End If
            ' Reset before the lookup so that a failed GetProfileType cannot leave a stale type
            ' behind.
            profileType = NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileTypeEnum.spTypeUnknown
            If Not mGlob.ISEmpty(selectedProfile) Then
                ' Set before the type lookup, so the caller sees an Apply result and the form
                ' closes even when GetProfileType returns False and ApplyProfile is skipped.
                mProfileObject.DialogResult = NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileDialogResultEnum.spDialogResultApply
                If mProfileObject.GetProfileType(selectedProfile, profileType) Then
                    ' Only OS-filter profiles, with or without domains, need their stored OS type
                    ' mask fetched before applying.
                    If profileType = NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileTypeEnum.spTypeGenericOSFilterWithDomains Or profileType = NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileTypeEnum.spTypeGenericOSFilterWithoutDomains Then
                        mProfileObject.GetProfileOSTypes(selectedProfile, osTypeMask)
                    End If
                    mProfileObject.ApplyProfile(selectedProfile, profileType, isDirty, osTypeMask)
                End If
                closeForm = True
            End If
        End If
ExitHandler:
        ' The form closes only when a non-empty item was selected; with no selection, or after an
        ' error, it stays open.
        If closeForm Then
            Me.Close()
        End If
        Exit Sub
ErrorHandler:
        ' Errors are logged only when a log file name was supplied; otherwise they are silently
        ' swallowed and the handler exits.
        If Not mGlob.ISEmpty(mErrorLogFileName) Then
            AppHelpers.WriteToLogFile(mErrorLogFileName, Err.Number, Err.Description, "frmScanProfileMgr", "cmdApply_Click", Nothing)
        End If
        Resume ExitHandler
    End Sub
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' Lets the caller distinguish a cancel from an apply through the shared profile object's
        ' DialogResult.
        mProfileObject.DialogResult = NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileDialogResultEnum.spDialogResultCancel
        Me.Close()
    End Sub
    Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDelete.Click
        On Error GoTo ErrorHandler
        Dim selIndex As Short
        ' Requires a selection; with the placeholder showing, Delete is disabled, so the
        ' placeholder text never reaches DeleteProfile.
        If lstProfiles.Items.Count > 0 AndAlso lstProfiles.SelectedIndex <> -1 Then
            Dim selectedProfile As String
            selectedProfile = VB6.GetItemString(lstProfiles, lstProfiles.SelectedIndex)
            ' DefaultButton2 makes No the default, so pressing Enter does not delete.
            If MsgBox("Do you want to delete profile " & mGlob.Quotes(selectedProfile) & "?", MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "Scan Profile (Computers)") = MsgBoxResult.Yes Then
                ' The list entry is removed only when DeleteProfile reports success, keeping the
                ' list in step with what is stored.
                If mProfileObject.DeleteProfile(selectedProfile) Then
                    selIndex = CShort(lstProfiles.SelectedIndex)
                    lstProfiles.Items.RemoveAt(selIndex)
                End If
                If lstProfiles.Items.Count = 0 Then
                    EnableButtons(False)
                Else
                    EnableButtons(True)
                    ' Keeps the selection on a valid row: with three items and index 2 deleted,
                    ' the count becomes 2, which equals selIndex, so index 1 is selected; deleting
                    ' index 0 keeps selIndex 0, which is the next profile.
                    If selIndex = lstProfiles.Items.Count Then
                        selIndex = selIndex - 1S
                    End If
                    lstProfiles.SelectedIndex = selIndex
                End If
            End If
        End If
        ' Runs after every click, so an emptied list always ends with the placeholder selected and
        ' the flag set for New or LoadProfiles to clear.
        If lstProfiles.Items.Count = 0 Then
            lstProfiles.Items.Add("No Profiles available. Please Click New to create a profile...")
            lstProfiles.SelectedIndex = 0
            mShowingPlaceholder = True
        End If
ExitHandler:
        Exit Sub
ErrorHandler:
        If Not mGlob.ISEmpty(mErrorLogFileName) Then
            AppHelpers.WriteToLogFile(mErrorLogFileName, Err.Number, Err.Description, "frmScanProfileMgr", "cmdDelete_Click", Nothing)
        End If
        Resume ExitHandler
    End Sub
    Private Sub cmdEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEdit.Click
        On Error GoTo ErrorHandler
        If lstProfiles.Items.Count > 0 AndAlso lstProfiles.SelectedIndex <> -1 Then
            ' Declared as Object, so the property assignments below are late bound and resolved at
            ' run time.
            Dim frmDetails As Object
            Dim selectedProfile As String
            selectedProfile = VB6.GetItemString(lstProfiles, lstProfiles.SelectedIndex)
            frmDetails = New ProfileEditorDialog
            With frmDetails
                .creationDisposition = NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileCreationDispositionEnum.spDispositionEditExisting
                .AppPath = AppPath
                .ProfileName = selectedProfile
                .ErrorLogFileName = ErrorLogFileName
                .Flags = Flags
                ' Passes the shared profile object, so the edits and the IsDirty flag checked
                ' below come back through it.
                .ProfileObject = ProfileObject
                .ShowDialog()
            End With
            frmDetails = Nothing
            ' cmdApply_Click treats 1 as dirty and 0 as not dirty.
            If mProfileObject.IsDirty Then
                VB6.SetItemData(lstProfiles, lstProfiles.SelectedIndex, 1)
            Else
                VB6.SetItemData(lstProfiles, lstProfiles.SelectedIndex, 0)
            End If
        End If
ExitHandler:
        Exit Sub
ErrorHandler:
        If Not mGlob.ISEmpty(mErrorLogFileName) Then
            AppHelpers.WriteToLogFile(mErrorLogFileName, Err.Number, Err.Description, "frmScanProfileMgr", "cmdEdit_Click", Nothing)
        End If
        Resume ExitHandler
    End Sub
    Private Sub cmdNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNew.Click
        ' selIndex stays 0 if GetProfileName fails, so the first row is then selected.
        Dim newIndex, selIndex As Integer
        Dim frmDetails As ProfileEditorDialog
        Dim newProfileName As String
        newProfileName = ""
        frmDetails = New ProfileEditorDialog
        With frmDetails
            .AppPath = AppPath
            .creationDisposition = NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileCreationDispositionEnum.spDispositionCreateNew
            .ErrorLogFileName = mErrorLogFileName
            .ProfileObject = ProfileObject
            .Flags = Flags
            .ShowDialog()
        End With
        frmDetails = Nothing
        ' Repaints the form after the modal editor closes, before the list is changed.
        Me.Refresh()
        ' Only an Apply result from the editor, read from the shared profile object, adds an
        ' entry; any other result leaves the list unchanged.
        If mProfileObject.DialogResult = NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileDialogResultEnum.spDialogResultApply Then
            If mProfileObject.GetProfileName(newProfileName) Then
                ' The placeholder must go before the real name is added, or it would remain as a
                ' selectable non-profile row.
                If mShowingPlaceholder Then
                    lstProfiles.Items.RemoveAt(0)
                    mShowingPlaceholder = False
                End If
                newIndex = lstProfiles.Items.Add(newProfileName)
                selIndex = newIndex
                ' Newly created profiles are marked dirty (1), which cmdApply_Click passes to
                ' ApplyProfile.
                VB6.SetItemData(lstProfiles, selIndex, 1)
            End If
            If lstProfiles.Items.Count > 0 Then
                EnableButtons(True)
                lstProfiles.SelectedIndex = selIndex
            Else
                EnableButtons(False)
                lstProfiles.Items.Add("No Profiles available. Please Click New to create a profile...")
                lstProfiles.SelectedIndex = 0
                mShowingPlaceholder = True
            End If
        End If
    End Sub
    Private Sub cmdPreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPreview.Click
        ' Reads the selected row's text into mProfileName, which then also becomes the value of
        ' the public ProfileName property.
        mProfileName = VB6.GetItemString(lstProfiles, lstProfiles.SelectedIndex)
        Dim frmPreview As New ProfileViewerDialog
        frmPreview.ProfileObject = ProfileObject
        frmPreview.ProfileName = mProfileName
        frmPreview.AppPath = AppPath
        frmPreview.ErrorLogFileName = ErrorLogFileName
        frmPreview.ShowDialog()
        frmPreview = Nothing
    End Sub
    Private Sub ProfileManagerForm_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        ' Load runs before the first Activated event, so the flag is False here exactly once per
        ' loaded instance.
        If Not mActivated Then
            mActivated = True
            LoadProfiles()
            ' Selects the first profile so Edit, Delete, Preview and Apply act on a valid row as
            ' soon as they are enabled.
            If lstProfiles.Items.Count > 0 Then
                lstProfiles.SelectedIndex = 0
                EnableButtons(True)
            Else
                ' Buttons are disabled before the placeholder is selected, so none of them can act
                ' on its text.
                EnableButtons(False)
                lstProfiles.Items.Add("No Profiles available. Please Click New to create a profile...")
                lstProfiles.SelectedIndex = 0
                mShowingPlaceholder = True
            End If
        End If
    End Sub
    Private Sub ProfileManagerForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = "Scan Profiles Manager (Computers)"

        cmdApply.Visible = True
        cmdCancel.Visible = True
        ' 370 is the collapsed height; tmrExpand_Tick grows it to 530 and shrinks it back.
        Me.Height = 370

        ' The down-arrow image marks the panel as collapsed; cmdAbout_Click compares image
        ' references to decide which way to animate.
        cmdAbout.Image = pbDown.Image

        ' Any style other than the three listed falls back to Apply/Cancel captions; Close style
        ' hides Apply, so only the Cancel button, labelled Close, can dismiss the form.
        Select Case mDialogStyle
            Case NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileDialogStyleEnum.spDialogStyleApplyCancel
                cmdApply.Text = ApplyCaption
                cmdCancel.Text = "&Cancel"
            Case NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileDialogStyleEnum.spDialogStyleOKCancel
                cmdApply.Text = "&OK"
                cmdCancel.Text = "&Cancel"
            Case NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileDialogStyleEnum.spDialogStyleClose
                cmdCancel.Text = "&Close"
                cmdApply.Visible = False
            Case Else
                cmdApply.Text = ApplyCaption
                cmdCancel.Text = "&Cancel"
        End Select
        ' Reset so that the first Activated event after this Load fills the list.
        mActivated = False
        lblBanner.Text = BannerText
    End Sub
    Private Sub lblOPenHelpFile_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblOPenHelpFile.LinkClicked
        ' hh.exe opens a compiled help file, and the "file::/topic" form selects one page inside
        ' it; the file is expected next to the executable.
        Process.Start("hh.exe", Application.StartupPath & "\Pelvera NTFS Security Management Suite.chm" & "::/how-do-i-use-ntfs-security-auditor/scan-profiles/about-scan-profiles.htm")

    End Sub
    Private Sub cmdAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAbout.Click
        ' Compares image object references, not pixels, so the pbDown and pbUP images must stay
        ' the same instances that Load and this handler assign.
        If cmdAbout.Image Is pbDown.Image Then
            mExpand = True
            ' The timer keeps ticking until tmrExpand_Tick reaches the target height; starting it
            ' again while it is running only changes mExpand's direction.
            tmrExpand.Start()
            cmdAbout.Image = pbUP.Image
        Else
            mExpand = False
            tmrExpand.Start()
            cmdAbout.Image = pbDown.Image
        End If
    End Sub
    ''' <summary>
    ''' Expanding from 370 runs 410, 450, 490, 530, and the next tick stops at 530; collapsing from
    ''' 530 runs 490, 450, 410, 370, then stops and sets 372 because 370 is not above 375.
    ''' </summary>
    Private Sub tmrExpand_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrExpand.Tick
        If mExpand Then
            If Me.Height < 530 Then
                Me.Height = Me.Height + 40
            Else
                tmrExpand.Stop()
                Me.Height = 530
            End If
        Else
            If Me.Height > 375 Then
                Me.Height = Me.Height - 40
            Else
                tmrExpand.Stop()
                Me.Height = 372
            End If

        End If
    End Sub
#End Region
#Region "Methods"
    ''' <summary>
    ''' Returns True only when GetSavedProfiles succeeds and yields a non-Nothing array; an error is
    ''' logged and returns False, leaving whatever was added so far.
    ''' </summary>
    Private Function LoadProfiles() As Boolean
        On Error GoTo ErrorHandler
        Dim loaded As Boolean
        Dim profileIndex As Integer
        Dim savedProfiles As Object = Nothing
        loaded = False
        ' Clears every item, including any placeholder, before reloading.
        lstProfiles.Items.Clear()

        ' GetSavedProfiles fills savedProfiles by reference; a False result or Nothing leaves the
        ' list empty, and the caller then shows the placeholder.
        If mProfileObject.GetSavedProfiles(savedProfiles) Then
            If Not IsNothing(savedProfiles) Then
                If mShowingPlaceholder Then
                    lstProfiles.Items.RemoveAt(0)
                    mShowingPlaceholder = False
                End If
                ' Walks the array from 0 to UBound, adding each name with item data 0, so loaded
                ' profiles start as not dirty.
                For profileIndex = 0 To UBound(savedProfiles)
                    lstProfiles.Items.Add(New VB6.ListBoxItem(CStr(savedProfiles(profileIndex)), 0))
                Next
                loaded = True
            End If
        End If
ExitHandler:
        LoadProfiles = loaded
        If Not IsNothing(savedProfiles) Then
            savedProfiles = Nothing
        End If
        Exit Function
ErrorHandler:
        If Not mGlob.ISEmpty(mErrorLogFileName) Then
            AppHelpers.WriteToLogFile(mErrorLogFileName, Err.Number, Err.Description, "frmScanProfileMgr", "LoadProfiles", Nothing)
        End If
        loaded = False
        Resume ExitHandler
    End Function
    ''' <summary>
    ''' Toggles the four buttons that need a real selected profile; New and Cancel always stay
    ''' enabled. The return value is always Nothing.
    ''' </summary>
    Private Function EnableButtons(ByVal enable As Boolean) As Object
        cmdEdit.Enabled = enable
        cmdDelete.Enabled = enable
        cmdPreview.Enabled = enable
        cmdApply.Enabled = enable
        Return Nothing
    End Function
#End Region
#Region "Visual B 2008 Methods"
    ''' <summary>
    ''' Replaces the contents of the prefixed SQL Server profile-details table with every row of
    ''' tblSavedProfileDetails read through ADODB, and does nothing unless the back end is SQL
    ''' Server.
    ''' </summary>
    Private Sub CopyComputerSavedProfileDetails()
        Dim colProfileName, colProfileType, colOSTypeMask, colDomainName, colHostName, colIPAddress, colDataSource As DataColumn
        Dim connectionOpened As Boolean
        Dim row As DataRow
        Dim connection As Object = Nothing
        Dim recordset As Object = Nothing
        connectionOpened = False
        Dim recordsetOpened As Boolean = False
        Dim strCredentialFile As String
        Dim strDBName As String = String.Empty
        strCredentialFile = String.Empty
        Dim tblProfileData As DataTable = New DataTable
        row = Nothing

        ' Column names must equal the source field names, because each field is copied into the
        ' row by name; an unmatched name throws and lands in the Catch block.
        colProfileName = New DataColumn("Profile Name", System.Type.GetType("System.String"))
        colProfileType = New DataColumn("Profile Type", System.Type.GetType("System.Int32"))
        colOSTypeMask = New DataColumn("OS Type Mask", System.Type.GetType("System.Int32"))
        colDomainName = New DataColumn("Domain Name", System.Type.GetType("System.String"))
        colHostName = New DataColumn("Host Name", System.Type.GetType("System.String"))
        colIPAddress = New DataColumn("IP Address", System.Type.GetType("System.String"))
        colDataSource = New DataColumn("Data Source", System.Type.GetType("System.String"))
        Try
            With tblProfileData
                .Columns.Add(colProfileName)
                .Columns.Add(colProfileType)
                .Columns.Add(colOSTypeMask)
                .Columns.Add(colDomainName)
                .Columns.Add(colHostName)
                .Columns.Add(colIPAddress)
                .Columns.Add(colDataSource)

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    strDBName = ADConnectionManager.GetSQLDBName()
                    ' The connection for the ADODB source is opened from SavedProfiles.dat under
                    ' the current path.
                    strCredentialFile = mGlob.CurrentPath("SavedProfiles.dat", True)
                    ' The destination table is emptied first, so the bulk copy below replaces its
                    ' rows instead of appending duplicates; if reading then fails, the table is
                    ' left empty.
                    mGlob.ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName() & "SCPRCOMPtblSavedProfileDetails]", strDBName, "")

                    Dim strSQL As String
                    strSQL = "SELECT * FROM [tblSavedProfileDetails]"

                    ' Created late bound through COM, so the ADODB members used below are resolved
                    ' at run time.
                    connection = CreateObject("ADODB.Connection")
                    connectionOpened = mGlob.OpenConnection(connection, strCredentialFile)
                    If connectionOpened Then
                        recordset = CreateObject("ADODB.Recordset")
                        ' A forward-only, read-only recordset is enough because rows are read once
                        ' from first to last.
                        recordsetOpened = mGlob.OpenRecordSet(recordset, strSQL, connection, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockReadOnly, mGlob.CursorLocationEnum.adUseClient)
                        If recordsetOpened Then
                            Do While Not recordset.EOF
                                row = .NewRow()
                                Dim fieldIndex As Integer
                                For fieldIndex = 0 To (recordset.Fields.Count - 1)
                                    ' Copies each field by name, so the order of columns in the
                                    ' source does not matter here.
                                    row.Item(recordset.Fields.Item(fieldIndex).Name) = recordset.Fields(fieldIndex).Value
                                Next
                                .Rows.Add(row)
                                recordset.MoveNext()
                            Loop
                            ' Runs only after every source row has been read; an empty source
                            ' still reaches here and is skipped in the bulk copy.
                            CopyToComputerSavedProfileDetails(tblProfileData)
                            mGlob.CloseRecordset(recordset, True)
                            recordsetOpened = False
                        End If

                        mGlob.CloseConnection(connection)
                    End If

                End If
            End With
        Catch ex As Exception
            AppHelpers.WriteToLogFile(ErrorLogFileName, Err.Number, Err.Description, "frmScanProfileMgr", "CopyComputerSavedProfileDetails", Nothing)
            ' Closes only what the flags say was opened, so a failure before either open does not
            ' try to close it.
            If recordsetOpened Then
                mGlob.CloseRecordset(recordset, True)
            End If
            If connectionOpened Then
                mGlob.CloseConnection(connection)
            End If
        Finally
            connection = Nothing
            recordset = Nothing
            connectionOpened = False
            recordsetOpened = False
            tblProfileData = Nothing
            strDBName = Nothing
            strCredentialFile = Nothing
            row = Nothing
            colProfileName = Nothing
            colProfileType = Nothing
            colOSTypeMask = Nothing
            colDomainName = Nothing
            colHostName = Nothing
            colIPAddress = Nothing
            colDataSource = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Bulk inserts the given table into the prefixed profile-details table on the database named
    ''' by ADConnectionManager, and closes the connection on both success and error.
    ''' </summary>
    Private Sub CopyToComputerSavedProfileDetails(ByVal dtComputerSavedProfileDetail As DataTable)
        Dim blnIsConnectioncmConnectDialogSQL As Boolean
        Dim objConnectionComputerSavedProfileDetail As SqlConnection = Nothing
        blnIsConnectioncmConnectDialogSQL = False
        Try
            ' OpenSQLConnection sets the connection by reference; its return flag is not checked,
            ' so a failed open surfaces as an exception in SqlBulkCopy.
            blnIsConnectioncmConnectDialogSQL = mGlob.OpenSQLConnection(objConnectionComputerSavedProfileDetail, ADConnectionManager.GetSQLDBName())
            ' A Nothing or empty table skips the copy, but the connection is still closed below.
            If IsNothing(dtComputerSavedProfileDetail) = False AndAlso dtComputerSavedProfileDetail.Rows.Count > 0 Then
                ' With no column mappings, SqlBulkCopy matches columns by position, so the
                ' DataTable column order must match the destination table's.
                Using bulkCopy As SqlBulkCopy = New SqlBulkCopy(objConnectionComputerSavedProfileDetail)
                    bulkCopy.DestinationTableName = "[dbo].[" & ADConnectionManager.GetSQLTablesName() & "SCPRCOMPtblSavedProfileDetails]"
                    ' Rows are sent in batches of 50, so 120 rows go in three batches of 50, 50
                    ' and 20.
                    bulkCopy.BatchSize = 50
                    bulkCopy.WriteToServer(dtComputerSavedProfileDetail)
                End Using
            End If
            mGlob.CloseSQLConnection(objConnectionComputerSavedProfileDetail, False)
        Catch ex As Exception
            AppHelpers.WriteToLogFile(ErrorLogFileName, Err.Number, Err.Description, "frmScanProfileMgr", "CopyToComputerSavedProfileDetails", Nothing)
            mGlob.CloseSQLConnection(objConnectionComputerSavedProfileDetail, False)
        Finally
            objConnectionComputerSavedProfileDetail = Nothing
            blnIsConnectioncmConnectDialogSQL = False
        End Try
    End Sub
    ''' <summary>
    ''' Follows the same steps as CopyComputerSavedProfileDetails for the four-column
    ''' tblSavedProfiles table: it empties the prefixed destination table, reads all source rows and
    ''' bulk copies them.
    ''' </summary>
    Private Sub CopyComputerSavedProfiles()
        Dim colProfileName, colProfileType, colVersion, colObsolete As DataColumn
        Dim connectionOpened As Boolean
        Dim row As DataRow
        Dim connection As Object = Nothing
        Dim recordset As Object = Nothing
        connectionOpened = False
        Dim recordsetOpened As Boolean = False
        Dim strCredentialFile As String
        Dim strDBName As String = String.Empty
        strCredentialFile = String.Empty
        Dim tblProfileData As DataTable = New DataTable
        row = Nothing

        ' As in the details copy, these names must match the tblSavedProfiles field names, since
        ' values are assigned by field name.
        colProfileName = New DataColumn("Profile Name", System.Type.GetType("System.String"))
        colProfileType = New DataColumn("Profile Type", System.Type.GetType("System.Int32"))
        colVersion = New DataColumn("Version", System.Type.GetType("System.String"))
        colObsolete = New DataColumn("Obsolete", System.Type.GetType("System.Boolean"))
        Try
            With tblProfileData
                .Columns.Add(colProfileName)
                .Columns.Add(colProfileType)
                .Columns.Add(colVersion)
                .Columns.Add(colObsolete)

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    strDBName = ADConnectionManager.GetSQLDBName()
                    strCredentialFile = mGlob.CurrentPath("SavedProfiles.dat", True)
                    ' Emptying happens before the source is opened, so a failed read leaves the
                    ' destination table empty.
                    mGlob.ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName() & "SCPRCOMPtblSavedProfiles]", strDBName, "")
                    Dim strSQL As String
                    strSQL = "SELECT * FROM [tblSavedProfiles]"

                    connection = CreateObject("ADODB.Connection")
                    connectionOpened = mGlob.OpenConnection(connection, strCredentialFile)
                    If connectionOpened Then
                        recordset = CreateObject("ADODB.Recordset")
                        recordsetOpened = mGlob.OpenRecordSet(recordset, strSQL, connection, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockReadOnly, mGlob.CursorLocationEnum.adUseClient)
                        If recordsetOpened Then
                            Do While Not recordset.EOF
                                row = .NewRow()
                                Dim fieldIndex As Integer
                                For fieldIndex = 0 To (recordset.Fields.Count - 1)
                                    row.Item(recordset.Fields.Item(fieldIndex).Name) = recordset.Fields(fieldIndex).Value
                                Next
                                .Rows.Add(row)
                                recordset.MoveNext()
                            Loop
                            CopyToComputerSavedProfiles(tblProfileData)
                            mGlob.CloseRecordset(recordset, True)
                            recordsetOpened = False
                        End If
                        mGlob.CloseConnection(connection)
                    End If
                End If
            End With
        Catch ex As Exception
            AppHelpers.WriteToLogFile(ErrorLogFileName, Err.Number, Err.Description, "frmScanProfileMgr", "CopyComputerSavedProfiles", Nothing)
            If recordsetOpened Then
                mGlob.CloseRecordset(recordset, True)
            End If
            If connectionOpened Then
                mGlob.CloseConnection(connection)
            End If
        Finally
            connection = Nothing
            recordset = Nothing
            connectionOpened = False
            recordsetOpened = False
            tblProfileData = Nothing
            strDBName = Nothing
            strCredentialFile = Nothing
            row = Nothing
            colProfileName = Nothing
            colProfileType = Nothing
            colVersion = Nothing
            colObsolete = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Same as CopyToComputerSavedProfileDetails, but the destination is the prefixed
    ''' SCPRCOMPtblSavedProfiles table and column order must match its four columns.
    ''' </summary>
    Private Sub CopyToComputerSavedProfiles(ByVal dtComputerSavedProfile As DataTable)
        Dim blnIsConnectioncmConnectDialogSQL As Boolean
        Dim objConnectionComputerSavedProfile As SqlConnection = Nothing
        blnIsConnectioncmConnectDialogSQL = False
        Try
            blnIsConnectioncmConnectDialogSQL = mGlob.OpenSQLConnection(objConnectionComputerSavedProfile, ADConnectionManager.GetSQLDBName())
            If IsNothing(dtComputerSavedProfile) = False AndAlso dtComputerSavedProfile.Rows.Count > 0 Then
                Using bulkCopy As SqlBulkCopy = New SqlBulkCopy(objConnectionComputerSavedProfile)
                    bulkCopy.DestinationTableName = "[dbo].[" & ADConnectionManager.GetSQLTablesName() & "SCPRCOMPtblSavedProfiles]"
                    bulkCopy.BatchSize = 50
                    bulkCopy.WriteToServer(dtComputerSavedProfile)
                End Using
            End If
            mGlob.CloseSQLConnection(objConnectionComputerSavedProfile, False)
        Catch ex As Exception
            AppHelpers.WriteToLogFile(ErrorLogFileName, Err.Number, Err.Description, "frmScanProfileMgr", "CopyToComputerSavedProfiles", Nothing)
            mGlob.CloseSQLConnection(objConnectionComputerSavedProfile, False)
        Finally
            objConnectionComputerSavedProfile = Nothing
            blnIsConnectioncmConnectDialogSQL = False
        End Try
    End Sub
#End Region
End Class
End Namespace
