' Drives a two-page wizard that collects what to compare for an ACL comparison: either two shared
' folders, or one shared folder against a previously exported permissions report file. The Next
' button (cmdCancel) validates the current page, advances mintWizardPage and calls ToogleFrames.
' ToogleFrames either swaps panels or, once the Next caption reads Finish, validates the export
' file, writes folder and level options to the Access or SQL Server backend, and hands the folder
' list to PrepareFolderPermissionsReport, which fills mobjRSInfo and closes the form. The Back
' button (cmdOk) steps the page down through the same ToogleFrames. CRSelectionInfo must be set
' before the option radios change, because their handlers write the report key into it.
Imports System.Text.RegularExpressions
Imports System.IO
Imports DocumentFormat.OpenXml.Spreadsheet
Imports DocumentFormat.OpenXml.Packaging
Imports NTFSSecurityManagementSuiteCommon
Imports NtfsSecurityReports

Namespace NTFSSECURITYMANAGEMENTSUITE
Public Class frmCompareWizard
    Const FILE_NAME = "NTFSSecurityManagementSuite-Main-frmCompareWizard"
    ''' <summary>
    ''' Page count of the wizard. It is set to 2 on load, caps the page number when advancing, and
    ''' marks the page on which Next becomes Finish.
    ''' </summary>
    Dim mintTotalPages As Short
    ''' <summary>
    ''' Current page, 1 or 2. cmdCancel_Click raises it, cmdOk_Click lowers it, and SetActionCaption
    ''' and ToogleFrames read it.
    ''' </summary>
    Dim mintWizardPage As Short
    ''' <summary>
    ''' Caller-supplied inputs object. It receives the report key, the base and compare names, the
    ''' inheritance and sub-folder choices, and the folder list.
    ''' </summary>
    Private mobjRSInfo As CompareReportInputs
    Private mStrCompareSuffix As String = String.Empty
    ''' <summary>
    ''' Sub-folder level mode flags (up to, on, after level N, leaf nodes). They are edited through
    ''' frmCompareFolderOptions and written as True/False strings by the save methods.
    ''' </summary>
    Private mBoolUptoN As Boolean = False
    Private mBoolonN As Boolean = False
    Private mBoolAfterN As Boolean = False
    Private mintSubfolderlevel As Integer = 0
    Private mBoolLeafNodes As Boolean = False
    ''' <summary>
    ''' Looked up by folder path text in both save methods, once for each folder being written.
    ''' </summary>
    Dim objExistingInfo As Collection
    ''' <summary>
    ''' Hidden list view used only as a list of folder paths. The finish path adds the chosen
    ''' folders to it and passes it to the save methods and to PrepareFolderPermissionsReport.
    ''' </summary>
    Dim objListView As New System.Windows.Forms.ListView
    ''' <summary>
    ''' Shared by the three folder browse handlers, which fill it before handing it to the shared
    ''' folder picker.
    ''' </summary>
    Dim objSearchInfo As New SearchInfo
    ''' <summary>
    ''' Cleared by ValidateSharePath when a path fails. cmdCancel_Click sets it to True before
    ''' validating, so a failure from an earlier click does not block a new attempt.
    ''' </summary>
    Private IsValidShare As Boolean
    ''' <summary>
    ''' Trimmed baseline and compare paths for the two-folder mode, with one trailing backslash
    ''' removed. The finish path reads them.
    ''' </summary>
    Private mstrUnc As String
    Private mstrCompareUnc As String
    ''' <summary>
    ''' Baseline folder path for the export-file mode, normalized the same way as the two-folder
    ''' paths.
    ''' </summary>
    Private mstrComparerUnc As String
    ''' <summary>
    ''' Export file path taken from the text box at Finish time and passed to the validator that
    ''' matches its extension.
    ''' </summary>
    Private mstrValidExcelFile As String
    ''' <summary>
    ''' Result of the last export file check. The CSV, HTML and XLSX validators set it, and
    ''' ToogleFrames reads it to decide whether to go on to saving.
    ''' </summary>
    Private IsFileOk As Boolean
    ''' <summary>
    ''' Write-only entry point through which the caller passes the inputs object that the wizard
    ''' fills.
    ''' </summary>
    Public WriteOnly Property CRSelectionInfo() As CompareReportInputs
        Set(ByVal Value As CompareReportInputs)
            mobjRSInfo = Value
        End Set
    End Property
    ''' <summary>
    ''' Level N used by the on, up to and after modes. The dialog preselection sets no level value
    ''' when the leaf-nodes mode is active.
    ''' </summary>
    Public Property Subfolderlevel() As Integer
        Get
            Return mintSubfolderlevel
        End Get
        Set(ByVal value As Integer)
            mintSubfolderlevel = value
        End Set
    End Property
    ''' <summary>
    ''' Suffix returned by the options dialog as ReplaceSuffix. It is stored in the Suffix Value
    ''' column for each folder.
    ''' </summary>
    Public Property CompareSuffix() As String
        Get
            Return mStrCompareSuffix
        End Get
        Set(ByVal value As String)
            mStrCompareSuffix = value
        End Set
    End Property
    Public Property CompareonNlevel() As Boolean
        Get
            Return mBoolonN
        End Get
        Set(ByVal Value As Boolean)
            mBoolonN = Value
        End Set
    End Property
    Public Property CompareUptoNlevel() As Boolean
        Get
            Return mBoolUptoN
        End Get
        Set(ByVal Value As Boolean)
            mBoolUptoN = Value
        End Set
    End Property
    Public Property CompareafterNlevel() As Boolean
        Get
            Return mBoolAfterN
        End Get
        Set(ByVal Value As Boolean)
            mBoolAfterN = Value
        End Set
    End Property
    Public Property CompareLeafNodes() As Boolean
        Get
            Return mBoolLeafNodes
        End Get
        Set(ByVal Value As Boolean)
            mBoolLeafNodes = Value
        End Set
    End Property
    ''' <summary>
    ''' Starts on page 1 of 2 and makes sure the comparison tables exist for the configured backend
    ''' before any save can run. cmdOk is relabelled as Back and disabled on page 1; cmdCancel is
    ''' relabelled as Next.
    ''' </summary>
    Private Sub frmCompareWizard_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Try
            mintWizardPage = 1
            mintTotalPages = 2
            ' Only the Access and SQL Server backends are handled here; any other value skips the
            ' table check.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                GObj_DataHandler.CheckDb("Comparison")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                GObj_DataHandler.CheckSQLDBTables("Comparison")
            End If

            'assign Command button properties
            cmdOk.Text = "&Back"
            cmdCancel.Text = "&Next"
            cmdOk.Enabled = False
            cmdCancel.Enabled = True
            Me.Text = "Compare ACLs Wizard"
            SetActionCaption()
            pnlCompareSelection.BringToFront()
            pnlCompareSelection.Visible = True
            ExportPanel.Visible = False
            pnlCompareShares.Visible = False
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, FILE_NAME, "frmCompareWizard_Load")
        End Try
    End Sub
    ''' <summary>
    ''' Sets the banner and description text from the current page and, on page 2, from whichever
    ''' compare option is checked. The description label is hidden on page 1.
    ''' </summary>
    Private Sub SetActionCaption()
        Try
            If mintWizardPage = 1 Then
                lblBanner.Text = "Step 1 of 2: Select an option to compare ACLs"
                DescriptionLabel.Visible = False
            ElseIf mintWizardPage = 2 Then

                DescriptionLabel.Visible = True
                If CompareSharesRadio.Checked = True Then
                    lblBanner.Text = "Step 2 of 2: Select shared folder(s)"
                    DescriptionLabel.Text = "Select a baseline reference folder and a folder to compare using browse button. Click Set sub-folder levels to set the levels of subfolder(s) to read ACLs from."
                ElseIf CompareExportRadio.Checked = True Then
                    lblBanner.Text = "Step 2 of 2: Select shared folder and exported file. The exported file must be from any one of the " & vbCrLf & " built-in permissions reports."
                    DescriptionLabel.Text = "Select the shared folder and exported file using browse button. Click Set sub-folder levels to set the levels of subfolder(s) to read ACLs from."
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, FILE_NAME, "SetActionCaption")
        End Try
    End Sub
    ''' <summary>
    ''' The two option radios only record which report key the later steps use: Report258 selects
    ''' the export-mode checkboxes when options are saved. CheckedChanged also fires when a radio is
    ''' cleared, and mobjRSInfo must already be set or these handlers throw.
    ''' </summary>
    Private Sub CompareExportRadio_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CompareExportRadio.CheckedChanged
        mobjRSInfo.ReportKey = "Report258"
    End Sub
    Private Sub CompareSharesRadio_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CompareSharesRadio.CheckedChanged
        mobjRSInfo.ReportKey = "Report257"
    End Sub
    ''' <summary>
    ''' Opens the shared folder picker to fill the export-mode baseline folder. The selection comes
    ''' from the picker's enterprise tree when SelectedButtonIndex is 0, otherwise from its report
    ''' tree. Setting the default form instance to Nothing makes the next browse create a fresh
    ''' picker. Under On Error Resume Next, a picker with no selected node leaves the text box
    ''' unchanged instead of raising.
    ''' </summary>
    Private Sub btnAdd2_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnAdd2.Click
        On Error Resume Next
        objSearchInfo.IsComparisonReport = True
        objSearchInfo.ReportID = mobjRSInfo.ReportKey
        objSearchInfo.EnableApplyToOption = False
        objSearchInfo.OperationMode = True
        objSearchInfo.ReportName = mobjRSInfo.ReportKey
        objSearchInfo.HostSelectionDescriptionType = SearchInfo.PowerExportActionEnum.PowerExoprtActionSharedFolderSelection
        frmCompareShares.gobjReportInfo = objSearchInfo
        Dim vDR As DialogResult = DialogResult.None
        vDR = frmCompareShares.ShowDialog
        If vDR = System.Windows.Forms.DialogResult.OK Then
            If frmCompareShares.SelectedButtonIndex = 0 Then
                txtFolderPath.Text = frmCompareShares.tvwEnterprise.SelectedNode.Text
            Else
                txtFolderPath.Text = frmCompareShares.ReportTree.SelectedNode.Text
            End If
        End If
        frmCompareShares = Nothing
        ' Runs even when the picker was cancelled, so the Next button reflects the current text.
        ValidateInputsPage2()
    End Sub
    ''' <summary>
    ''' Enables Next and the two option checkboxes only when both paths for the active mode are
    ''' non-blank. When either path goes blank, the level-edit button is disabled as well; the
    ''' sub-folder checkbox handlers enable it again.
    ''' </summary>
    Private Sub ValidateInputsPage2()
        If CompareSharesRadio.Checked = True Then
            If ISEmpty(txtBase.Text) = False And ISEmpty(CompareTextBox.Text) = False Then
                cmdCancel.Enabled = True
                chkSubFolders.Enabled = True
                chkExclude.Enabled = True
            Else
                cmdCancel.Enabled = False
                chkSubFolders.Enabled = False
                chkExclude.Enabled = False
                EditLevelsButton.Enabled = False
            End If
        ElseIf CompareExportRadio.Checked = True Then
            If ISEmpty(txtFolderPath.Text) = False And ISEmpty(ExportFileTextBox.Text) = False Then
                cmdCancel.Enabled = True
                ExcludeInheritanceExportCheck.Enabled = True
                IncludeSubExportCheck.Enabled = True
            Else
                cmdCancel.Enabled = False
                ExcludeInheritanceExportCheck.Enabled = False
                IncludeSubExportCheck.Enabled = False
                cmdEditFolder.Enabled = False
            End If
        End If
    End Sub
    ''' <summary>
    ''' Next/Finish handler. On page 1 it only requires that an option is chosen. On page 2 it
    ''' normalizes and validates the folder paths for the chosen mode; any failure shows a message
    ''' and returns without changing the page. When page 2 passes, the page is already at the total
    ''' and stays at 2, so ToogleFrames sees the Finish caption and runs the finish path.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        Dim strFQDNSID As Object = Nothing
        Dim strAccountOut As String = ""
        Dim strDomainOut As String = ""
        Dim strError As String = ""
        ' Clears any help tooltip left open by the info buttons.
        HintToolTip.RemoveAll()
        ' Reset before validation, because ValidateSharePath only ever sets it to False.
        IsValidShare = True
        If mintWizardPage = 1 Then
            If Not CompareExportRadio.Checked = True Then
                If Not CompareSharesRadio.Checked = True Then
                    System.Windows.Forms.MessageBox.Show("Select at least one compare ACLs option", mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
            End If
        ElseIf mintWizardPage = 2 Then
            If CompareSharesRadio.Checked = True Then
                mstrUnc = Trim(txtBase.Text)
                mstrCompareUnc = Trim(CompareTextBox.Text)

                ''//check if shared folder path is entered, for Baseline reference Folder
                If ISEmpty(mstrUnc) = True Then
                    MsgBox("Do not leave Baseline reference Folder as empty", MsgBoxStyle.Information, mVariables.GStr_MsgCap)
                    Exit Sub
                End If
                ''//check if shared folder path is entered, for Folder to compare
                If ISEmpty(mstrCompareUnc) = True Then
                    MsgBox("Do not leave Folder to compare as empty", MsgBoxStyle.Information, mVariables.GStr_MsgCap)
                    Exit Sub
                End If

                ''//remove trailing slash 
                If Strings.Right(mstrUnc, 1) = "\" Then
                    mstrUnc = Mid(mstrUnc, 1, Len(mstrUnc) - 1)
                End If
                ''//check if the folder path is in UNC format, for Baseline reference Folder
                If Not IsValidUNCPath(mstrUnc) Then
                    MsgBox("Specify Baseline Reference Folder path in UNC (\\servername\sharename) format", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, mVariables.GStr_MsgCap)
                    Exit Sub
                End If
                ''//remove trailing slash 
                If Strings.Right(mstrCompareUnc, 1) = "\" Then
                    mstrCompareUnc = Mid(mstrCompareUnc, 1, Len(mstrCompareUnc) - 1)
                End If
                ''//check if the share path is in UNC format, for Folder to compare
                If Not IsValidUNCPath(mstrCompareUnc) Then
                    MsgBox("Specify Folder to compare path in UNC (\\servername\sharename) format", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, mVariables.GStr_MsgCap)
                    Exit Sub
                End If
                ' The comparison ignores case, so \\SRV\Share and \\srv\share count as the same
                ' folder and are rejected.
                If String.Equals(mstrUnc, mstrCompareUnc, StringComparison.InvariantCultureIgnoreCase) Then
                    System.Windows.Forms.MessageBox.Show("Specify two different shared folders", mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
                ' Each path is checked for its domain and reachability; the first failure stops
                ' here.
                ValidateSharePath(mstrUnc)
                If IsValidShare = False Then
                    Exit Sub
                End If
                ValidateSharePath(mstrCompareUnc)
                If IsValidShare = False Then
                    Exit Sub
                End If
                ' A UNC path that names an existing file is rejected, since only folders are
                ' accepted.
                If System.IO.File.Exists(mstrUnc) Then
                    MsgBox("Baseline reference Folder must be a shared folder path in UNC (\\servername\sharename) format", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, mVariables.GStr_MsgCap)
                    Exit Sub
                End If
                If System.IO.File.Exists(mstrCompareUnc) Then
                    MsgBox("Folder to compare must be a shared folder path in UNC (\\servername\sharename) format", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, mVariables.GStr_MsgCap)
                    Exit Sub
                End If
            ElseIf CompareExportRadio.Checked = True Then
                ' In export-file mode only the baseline folder is validated here. The file's
                ' existence, type and content are checked on Finish in ToogleFrames.
                mstrComparerUnc = Trim(txtFolderPath.Text)
                If ISEmpty(ExportFileTextBox.Text) = True Then
                    MsgBox("Do not leave Exported File to compare as empty", MsgBoxStyle.Information, mVariables.GStr_MsgCap)
                    Exit Sub
                End If
                ''check if the baseline folder is entered
                If ISEmpty(mstrComparerUnc) = True Then
                    MsgBox("Do not leave Baseline reference Folder as empty", MsgBoxStyle.Information, mVariables.GStr_MsgCap)
                    Exit Sub
                End If
                ''//remove trailing slash 
                If Strings.Right(mstrComparerUnc, 1) = "\" Then
                    mstrComparerUnc = Mid(mstrComparerUnc, 1, Len(mstrComparerUnc) - 1)
                End If
                ''//check if the folder path is in UNC format
                If Not IsValidUNCPath(mstrComparerUnc) Then
                    MsgBox("Specify Baseline Reference Folder path in UNC (\\servername\sharename) format", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, mVariables.GStr_MsgCap)
                    Exit Sub
                End If
                ValidateSharePath(mstrComparerUnc)
                If IsValidShare = False Then
                    Exit Sub
                End If
                If System.IO.File.Exists(mstrComparerUnc) Then
                    MsgBox("Baseline reference Folder must be a shared folder path in UNC (\\servername\sharename) format", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, mVariables.GStr_MsgCap)
                    Exit Sub
                End If
            End If
        End If
        ' Capped at the total, so a passing click on page 2 leaves the page at 2.
        If mintWizardPage < mintTotalPages Then
            mintWizardPage = mintWizardPage + 1
        End If
        ' Back becomes available once the wizard moves past page 1.
        cmdOk.Enabled = True

        ToogleFrames()
    End Sub

    ''' <summary>
    ''' Checks one folder path and, when it fails, shows a message and clears IsValidShare. When
    ''' GB_FullVersion is off, the computer named in the UNC path must resolve to a domain; on
    ''' lookup failure, the second element of the returned object, if present, supplies the error
    ''' text. After that, the path must exist as a folder or a file.
    ''' </summary>
    Private Sub ValidateSharePath(ByVal strPath As String)
        Dim strDomainOut As String = ""
        Dim strAccountOut As String = ""
        Dim strFQDNSID As Object = Nothing
        Dim strError As String = ""
        Dim strActualPath As String
        Dim strFolderPath As String

        Try
            strActualPath = strPath
            ' Strips the trailing backslash again, so the computer-name parse and the existence
            ' check get the same form whichever caller passed the path.
            If Strings.Right(strActualPath, 1) = "\" Then
                strActualPath = Mid(strActualPath, 1, Len(strActualPath) - 1)
            End If

            ''validate machine properties
            Dim strComputerName As String = ""
            If Not GB_FullVersion Then
                ' If no computer name can be parsed from the path, the domain check is skipped and
                ' only the existence check below applies.
                If GetComputerNameFromUncPath(strActualPath, strComputerName) Then
                    If GetComputerDomainName(strComputerName, Nothing, Nothing, True, Me.Handle.ToInt32, strDomainOut, strAccountOut, strFQDNSID) Then
                        If ISEmpty(strDomainOut) Then
                            MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                            IsValidShare = False
                            Exit Sub
                        End If
                    Else
                        strError = "An unknown error occurred."
                        If Not IsNothing(strFQDNSID) Then
                            strError = strFQDNSID(1)
                            strFQDNSID = Nothing
                        End If
                        MsgBox("Unable to determine domain name to which the computer belongs." & vbNewLine & vbNewLine & _
                               "The following error occurred while connecting to " & Trim(strComputerName) & ":" & vbNewLine & _
                               strError, MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                        IsValidShare = False
                        Exit Sub
                    End If
                End If
            End If

            ' Both branches below apply the same existence check, so a reachable path passes
            ' whether or not the lookup returned a domain and an account.
            GetComputerNameFromUncPath(strActualPath, strComputerName)
            GetComputerDomainName(strComputerName, Nothing, Nothing, True, Me.Handle.ToInt32, strDomainOut, strAccountOut, strFQDNSID)

            If Not ISEmpty(strDomainOut) And Not ISEmpty(strAccountOut) Then
                strFolderPath = String.Empty
                strFolderPath = "D" & strDomainOut & "\" & strAccountOut

                If Not System.IO.Directory.Exists(strActualPath) And Not System.IO.File.Exists(strActualPath) Then
                    MsgBox("Unable to access """ & strActualPath & """", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                    IsValidShare = False
                End If
            Else
                If Not System.IO.Directory.Exists(strActualPath) And Not System.IO.File.Exists(strActualPath) Then
                    MsgBox("Unable to access """ & strActualPath & """", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                    IsValidShare = False
                End If
            End If
            If Not IsNothing(strFQDNSID) Then
                strFQDNSID = Nothing
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, FILE_NAME, "ValidateSharePath")
        End Try
    End Sub
    ''' <summary>
    ''' Either shows the panel for the current page or, when the Next caption already reads Finish,
    ''' completes the wizard. The report key is converted to a Short after the Report prefix is
    ''' removed, so Report257 becomes 257. A key that is not Report followed by digits throws, and
    ''' the exception is only logged.
    ''' </summary>
    Private Sub ToogleFrames()
        Try
            Dim strSelectedReportKey As Short
            SetActionCaption()
            strSelectedReportKey = Replace(mobjRSInfo.ReportKey, "Report", "")

            ' The caption serves as the state flag for the last step: it is set to Finish when
            ' page 2 is shown and reset to Next by Back.
            If cmdCancel.Text = "&Finish" Then
                mintWizardPage = mintTotalPages

                NtfsSecurityReports.ReportHelpers.LockWindowUpdate(Me.Handle.ToInt32)
                NtfsSecurityReports.ReportHelpers.LockWindowUpdate(False)

                strSelectedReportKey = Replace(mobjRSInfo.ReportKey, "Report", "")
                If CompareSharesRadio.Checked = True Then
                    ' Both paths were already validated in cmdCancel_Click. They become the base
                    ' and compare names and the two entries of the folder list.
                    If ISEmpty(mstrUnc) = False And ISEmpty(mstrCompareUnc) = False Then
                        mobjRSInfo.BaseShareName = mstrUnc
                        mobjRSInfo.CompareShareName = mstrCompareUnc
                        objListView.Items.Add(mobjRSInfo.BaseShareName)
                        objListView.Items.Add(mobjRSInfo.CompareShareName)
                    End If
                ElseIf CompareExportRadio.Checked = True Then
                    Dim strExtension As String = String.Empty
                    mstrValidExcelFile = ExportFileTextBox.Text
                    strExtension = System.IO.Path.GetExtension(mstrValidExcelFile)
                    'Check if file Exists
                    If String.Equals(".CSV", strExtension, StringComparison.InvariantCultureIgnoreCase) = True Or String.Equals(".XLSX", strExtension, StringComparison.InvariantCultureIgnoreCase) = True Or String.Equals(".HTML", strExtension, StringComparison.InvariantCultureIgnoreCase) = True Then
                        If Not File.Exists(mstrValidExcelFile) Then
                            MsgBox("Exported File does not exist", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, mVariables.GStr_MsgCap)
                            Exit Sub
                        End If
                    Else
                        MsgBox("Exported File must be in CSV, XLSX and HTML file formats only", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, mVariables.GStr_MsgCap)
                        Exit Sub
                    End If
                    ' Each validator reports its result by setting IsFileOk rather than by
                    ' returning a value.
                    If String.Equals(strExtension, ".CSV", StringComparison.InvariantCultureIgnoreCase) = True Then
                        ReadCSVFileandValidateReport(mstrValidExcelFile)
                    ElseIf String.Equals(strExtension, ".HTML", StringComparison.InvariantCultureIgnoreCase) = True Then
                        ConverHTMLToDatatable(mstrValidExcelFile)
                    ElseIf String.Equals(strExtension, ".XLSX", StringComparison.InvariantCultureIgnoreCase) = True Then
                        ConvertXLSXToDataTable(mstrValidExcelFile)
                    End If
                    If IsFileOk = False Then
                        Exit Sub
                    Else
                        ' In this mode the export file path is stored both as the compare file and
                        ' as the compare share name. Only the baseline folder goes into the folder
                        ' list.
                        mobjRSInfo.CompareExportFile = ExportFileTextBox.Text
                        mobjRSInfo.BaseShareName = mstrComparerUnc
                        mobjRSInfo.CompareShareName = ExportFileTextBox.Text
                        objListView.Items.Add(mobjRSInfo.BaseShareName)
                    End If
                End If
                ' Folder level options are written first, then the inheritance and sub-folder
                ' choice, taken from the checkbox pair that belongs to the active mode's report
                ' key.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    SaveFolderOptions(objListView, mobjRSInfo.ReportKey, objExistingInfo, CompareUptoNlevel, CompareonNlevel, CompareafterNlevel, CompareLeafNodes, Subfolderlevel, CompareSuffix, GObj_DataHandler.DbName("Comparison"))
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    Me.SaveFolderOptionsSQL(objListView, mobjRSInfo.ReportKey, objExistingInfo, CompareUptoNlevel, CompareonNlevel, CompareafterNlevel, CompareLeafNodes, Subfolderlevel, CompareSuffix, ADConnectionManager.GetSQLDBName())
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    If mobjRSInfo.ReportKey = "Report257" Then
                        SaveFolderPermLevelOption(GObj_DataHandler.DbName("Comparison"), mobjRSInfo.ReportKey, GObj_DataHandler.GetTableResName("Comparison"), chkExclude.CheckState = CheckState.Checked, chkSubFolders.CheckState = CheckState.Checked)
                    ElseIf mobjRSInfo.ReportKey = "Report258" Then
                        SaveFolderPermLevelOption(GObj_DataHandler.DbName("Comparison"), mobjRSInfo.ReportKey, GObj_DataHandler.GetTableResName("Comparison"), ExcludeInheritanceExportCheck.CheckState = CheckState.Checked, IncludeSubExportCheck.CheckState = CheckState.Checked)
                    End If
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    If mobjRSInfo.ReportKey = "Report257" Then
                        Me.SaveFolderPermLevelOptionSQL(ADConnectionManager.GetSQLDBName(), mobjRSInfo.ReportKey, GObj_DataHandler.GetTableResName("Comparison"), chkExclude.CheckState = CheckState.Checked, chkSubFolders.CheckState = CheckState.Checked)
                    Else
                        Me.SaveFolderPermLevelOptionSQL(ADConnectionManager.GetSQLDBName(), mobjRSInfo.ReportKey, GObj_DataHandler.GetTableResName("Comparison"), ExcludeInheritanceExportCheck.CheckState = CheckState.Checked, IncludeSubExportCheck.CheckState = CheckState.Checked)
                    End If
                End If

                ' Fills the remaining inputs and closes the form when the folder list is not
                ' empty. If the list is empty, it shows a message and the form stays open with the
                ' controls below enabled.
                PrepareFolderPermissionsReport(mobjRSInfo.ReportKey, objListView)
                cmdOk.Enabled = True
                cmdClose.Enabled = True
                cmdCancel.Enabled = True
                chkExclude.Enabled = True
                IncludeSubExportCheck.Enabled = True
                chkSubFolders.Enabled = True
                ExcludeInheritanceExportCheck.Enabled = True
                EditLevelsButton.Enabled = True
                cmdEditFolder.Enabled = True
            Else
                If mobjRSInfo.ReportKey <> "" Then
                    strSelectedReportKey = Replace(mobjRSInfo.ReportKey, "Report", "")
                End If

                ' Page 1 shows only the selection panel, with Back disabled.
                If mintWizardPage = 1 Then
                    pnlCompareSelection.BringToFront()
                    pnlCompareSelection.Visible = True
                    ExportPanel.Visible = False
                    pnlCompareShares.Visible = False
                    cmdOk.Enabled = False
                    Exit Sub
                ElseIf mintWizardPage = 2 Then
                    ' Page 2 shows the panel for the checked option and sets Next from that
                    ' panel's two text boxes. The Finish caption is set here, so the next Next
                    ' click completes the wizard.
                    If CompareSharesRadio.Checked = True Then
                        pnlCompareSelection.Visible = False
                        ExportPanel.Visible = False
                        pnlCompareShares.Visible = True
                        pnlCompareShares.BringToFront()
                        ' Next is set directly and then recomputed by ValidateInputsPage2, which
                        ' also sets the option checkboxes.
                        cmdCancel.Enabled = Not (ISEmpty(txtBase.Text) Or ISEmpty(CompareTextBox.Text))
                        ValidateInputsPage2()
                    ElseIf CompareExportRadio.Checked = True Then
                        pnlCompareSelection.Visible = False
                        ExportPanel.Visible = True
                        pnlCompareShares.Visible = False
                        ExportPanel.BringToFront()
                        cmdCancel.Enabled = Not (ISEmpty(txtFolderPath.Text) Or ISEmpty(ExportFileTextBox.Text))
                        ValidateInputsPage2()
                    End If

                    If mintWizardPage = mintTotalPages Then
                        cmdCancel.Text = "&Finish"
                    End If
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, FILE_NAME, "ToogleFrames")
        End Try

    End Sub
    ''' <summary>
    ''' Checks that an HTML export came from a supported permissions report. The first table in the
    ''' file is taken and its td cell contents are collected in document order. The first cell must
    ''' contain the expected product name, and the fifth cell (index 4) must contain one of the four
    ''' report titles. A file with no table, or with fewer than five cells, throws inside the Try
    ''' and gets the invalid-content message.
    ''' </summary>
    Private Sub ConverHTMLToDatatable(ByVal strFileName As String)
        Dim reportMark As String = "<table[^>]*>(.*?)</table>"
        Dim columnMark As String = "<th[^>]*>(.*?)</th>"
        Dim rowMark As String = "<tr[^>]*>(.*?)</tr>"
        Dim dataMark As String = "<td[^>]*>(.*?)</td>"
        Dim fontMark As String = "<Font[^>]*>(.*?)</Font>"
        Dim bResult As Boolean = False
        Dim iCount As Integer = 0
        Dim iCC As Integer = 0
        Dim objListview As New ListView
        Try
            Dim strReadHTML As String
            ' Opened with FileShare.ReadWrite, so a file still held open for writing elsewhere can
            ' be read.
            Using fsExported As New FileStream(strFileName, System.IO.FileMode.Open, System.IO.FileAccess.Read, FileShare.ReadWrite)
                Using strmExported As New StreamReader(fsExported)
                    strmExported.DiscardBufferedData()
                    strReadHTML = ""
                    strReadHTML = strmExported.ReadToEnd
                End Using
                fsExported.Dispose()
            End Using
            ' Singleline lets .*? span line breaks, and the lazy quantifier ends the first match
            ' at the first closing table tag.
            Dim results As MatchCollection = Regex.Matches(strReadHTML, reportMark, RegexOptions.IgnoreCase Or RegexOptions.Singleline Or RegexOptions.Multiline)
            Dim tables As Match = results.Item(0)
            ' Each lazy td match is one cell; group 1 is the cell's inner HTML, including any
            ' nested tags.
            Dim rows As MatchCollection = Regex.Matches(tables.Value, dataMark, RegexOptions.IgnoreCase Or RegexOptions.Singleline Or RegexOptions.Multiline)
            For Each Row As Match In rows
                objListview.Items.Add(Row.Groups(1).ToString)
            Next
            Dim strprod As String = objListview.Items(0).Text
            Dim strReport As String = objListview.Items(4).Text
            ' The check uses Contains, so extra text or markup around the product name in the cell
            ' is tolerated.
            If strprod.Contains("NTFS Security Auditor") Then
                IsFileOk = True
                If strReport.Contains("List of permissions for folders") Or strReport.Contains("List of permissions for files") Or strReport.Contains("List of permissions for specific users and groups on folders") Or strReport.Contains("List of permissions for specific users and groups on files") Then
                    IsFileOk = True
                Else
                    IsFileOk = False
                    MsgBox("Invalid Exported File." & vbNewLine & "The file must be generated from any one of the following built-in permission reports:" & vbNewLine & "1.List of permissions for folders." & vbNewLine & "2.List of permissions for specific users and groups on folders." & vbNewLine & "3.List of permissions for files." & vbNewLine & "4.List of permissions for specific users and groups on files.", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, mVariables.GStr_MsgCap)
                    Exit Sub
                End If

            Else
                IsFileOk = False
                MsgBox("Invalid Exported File." & vbNewLine & vbNewLine & "The report file generated using NTFS Security Auditor can only be selected for comparison.", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, mVariables.GStr_MsgCap)
                Exit Sub
            End If
        Catch ex As Exception
            MsgBox("Invalid file content." & vbNewLine & "The file must be generated from any one of the following built-in permission reports:" & vbNewLine & "1.List of permissions for folders." & vbNewLine & "2.List of permissions for specific users and groups on folders." & vbNewLine & "3.List of permissions for files." & vbNewLine & "4.List of permissions for specific users and groups on files.", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, mVariables.GStr_MsgCap)
            WriteToLog(Err.Number, ex.Message, FILE_NAME, "ConverHTMLToDataTable")
        End Try
    End Sub
    ''' <summary>
    ''' Checks that an XLSX export came from a supported permissions report. Every row of every
    ''' sheet is scanned; within a row, cells are collected while their text contains the product
    ''' name or Report Name:, and the first other cell ends that row. The first collected text, cut
    ''' at its first comma and trimmed, must contain the product name; the second, with Report Name:
    ''' removed, must name one of the four reports. Fewer than two collected texts makes the index
    ''' access throw, which lands in the catch.
    ''' </summary>
    Private Sub ConvertXLSXToDataTable(ByVal strFileName As String)
        ' Open the document for read-only access.
        Dim iCC As Integer = 0
        Dim iCount As Integer = 0
        Dim RowsValue As New List(Of Object)()
        Dim objTable As New DataTable
        Dim objListview As New ListView
        Try
            ' Opened read-only. The Using block closes the package before the collected texts are
            ' examined.
            Using objSpreadsheet As SpreadsheetDocument = SpreadsheetDocument.Open(strFileName, False)
                Dim objWorkbookPart As WorkbookPart
                objWorkbookPart = objSpreadsheet.WorkbookPart
                For Each objSheet As Sheet In objWorkbookPart.Workbook.Descendants(Of Sheet)()
                    ' Get the Worksheet instance.
                    Dim myWorksheet As WorksheetPart = DirectCast(objWorkbookPart.GetPartById(objSheet.Id), WorksheetPart)
                    ' Get the sheetData cell table.
                    Dim rows As Row() = myWorksheet.Worksheet.Descendants(Of Row)().ToArray()
                    For Each objRow As Row In myWorksheet.Worksheet.Descendants(Of Row)()

                        For Each c As Cell In objRow.Elements(Of Cell)()
                            Dim txt = GetTextFromCell(objSpreadsheet, c)
                            If txt.Contains("NTFS Security Auditor") Then
                                objListview.Items.Add(txt)
                            ElseIf txt.Contains("Report Name:") Then
                                objListview.Items.Add(txt)
                            Else
                                Exit For
                            End If
                        Next
                    Next
                Next

            End Using
            Dim strprod As String = objListview.Items(0).Text
            ' Only the part before the first comma is kept; for example, a cell reading X, Y
            ' leaves X as the product text.
            Dim strRep() As String = strprod.Split(",")
            Dim strpr As String = objListview.Items(1).Text

            Dim strProduct As String = strRep(0).ToString.Trim(" ")
            ' For example, Report Name: List of permissions for folders becomes List of
            ' permissions for folders.
            Dim strReport As String = strpr.Replace("Report Name: ", "")
            If strProduct.Contains("NTFS Security Auditor") Then
                IsFileOk = True
                If strReport.Contains("List of permissions for folders") Or strReport.Contains("List of permissions for specific users and groups on folders") Or strReport.Contains("List of permissions for files") Or strReport.Contains("List of permissions for specific users and groups on files") Then
                    IsFileOk = True
                Else
                    IsFileOk = False
                    MsgBox("Invalid Exported File." & vbNewLine & "The file must be generated from any one of the following built-in permission reports:" & vbNewLine & "1.List of permissions for folders." & vbNewLine & "2.List of permissions for specific users and groups on folders." & vbNewLine & "3.List of permissions for files." & vbNewLine & "4.List of permissions for specific users and groups on files.", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, mVariables.GStr_MsgCap)
                    Exit Sub
                End If
            Else
                IsFileOk = False
                MsgBox("Invalid Exported File." & vbNewLine & vbNewLine & "The report file generated using NTFS Security Auditor can only be selected for comparison.", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, mVariables.GStr_MsgCap)
                Exit Sub
            End If

        Catch ex As Exception
            MsgBox("Invalid file content." & vbNewLine & "The file must be generated from any one of the following built-in permission reports:" & vbNewLine & "1.List of permissions for folders." & vbNewLine & "2.List of permissions for specific users and groups on folders." & vbNewLine & "3.List of permissions for files." & vbNewLine & "4.List of permissions for specific users and groups on files.", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, mVariables.GStr_MsgCap)
            WriteToLog(Err.Number, ex.Message, FILE_NAME, "ConvertXLSXToDataTable")
        End Try
    End Sub
    ''' <summary>
    ''' Returns the text a cell shows. A cell with no value gives an empty string. A SharedString
    ''' cell stores a zero-based index into the shared string table, so a value of 3 returns the
    ''' fourth entry. Any other cell returns its raw value text as written in the XML.
    ''' </summary>
    Private Shared Function GetTextFromCell(ByVal doc As SpreadsheetDocument, ByVal objCell As Cell) As String
        ' Find the part that contains the shared strings.
        Dim sstpart As SharedStringTablePart = doc.WorkbookPart.SharedStringTablePart

        Dim value As String

        ' Get the value, depending on the data type of the cell.
        If objCell.CellValue Is Nothing Then
            Return String.Empty
        End If
        value = objCell.CellValue.InnerText
        If objCell.DataType IsNot Nothing AndAlso objCell.DataType.Value = CellValues.SharedString Then
            Return sstpart.SharedStringTable.ChildElements(Integer.Parse(value)).InnerText
        End If
        Return value
    End Function
    ''' <summary>
    ''' Checks that a CSV export came from a supported permissions report. A file that begins with a
    ''' double quote is first rewritten so that field separators stay commas and commas inside
    ''' quoted fields become ^^. The text is written to temp.csv under the application path and read
    ''' back line by line. The first field of the first line must contain the product name, and the
    ''' third line's second field, or its only field, must name one of the four reports.
    ''' </summary>
    Private Function ReadCSVFileandValidateReport(ByVal strFileName As String)
        Dim strGetHeader As String = String.Empty
        Try
            Dim strReadHtml As String
            Using fsExported As New FileStream(strFileName, System.IO.FileMode.Open, System.IO.FileAccess.Read, FileShare.ReadWrite)
                Using strmExported As New StreamReader(fsExported)
                    strmExported.DiscardBufferedData()
                    strReadHtml = ""
                    strReadHtml = strmExported.ReadToEnd
                    ' Trace for the line "A, B","C": quote-comma becomes quote-pipe, giving "A,
                    ' B"|"C"; the remaining commas become ^^, giving "A^^ B"|"C"; quote-pipe
                    ' becomes a comma, giving "A^^ B,"C"; comma-quote becomes a comma, giving "A^^
                    ' B,C"; finally all quotes are dropped, giving A^^ B,C.
                    If strReadHtml.StartsWith(Chr(34)) Then
                        strReadHtml = strReadHtml.Replace(Chr(34) & ",", Chr(34) & "|")
                        strReadHtml = strReadHtml.Replace(",", "^^")
                        strReadHtml = strReadHtml.Replace(Chr(34) & "|", ",")
                        strReadHtml = strReadHtml.Replace("," & Chr(34), ",")
                        strReadHtml = strReadHtml.Replace(Chr(34), "")
                        strmExported.DiscardBufferedData()
                        strmExported.Close()
                    End If
                End Using
                fsExported.Dispose()
            End Using
            ' The text goes through a file so that ReadAllLines can split it on any line ending. A
            ' file that does not start with a quote is written unchanged, and the same temp.csv
            ' path is reused on every call.
            Dim strTempPath As String = mGlob.CurrentPath("", True) & "\temp.csv"
            System.IO.File.WriteAllText(strTempPath, strReadHtml)
            Dim lines As String
            Dim readText() As String = File.ReadAllLines(strTempPath)
            lines = readText(0)
            Dim strsplits() As String = lines.Split(",")
            ' Index 2 is the third line; a file with fewer lines throws here and gets the
            ' invalid-content message.
            Dim strReportStr As String = readText(2)
            Dim strStr() As String = strReportStr.Split(",")
            Dim strReportName As String
            If strStr.Length > 1 Then
                strReportName = strStr(1).ToString
            Else
                strReportName = strStr(0).ToString
            End If
            strGetHeader = strsplits(0).ToString
            If strGetHeader.Contains("NTFS Security Auditor") Then
                IsFileOk = True
                If strReportName.Contains("List of permissions for folders") Or strReportName.Contains("List of permissions for files") Or strReportName.Contains("List of permissions for specific users and groups on folders") Or strReportName.Contains("List of permissions for specific users and groups on files") Then
                    IsFileOk = True
                Else
                    IsFileOk = False
                    MsgBox("Invalid Exported File." & vbNewLine & "The file must be generated from any one of the following built-in permission reports:" & vbNewLine & "1.List of permissions for folders." & vbNewLine & "2.List of permissions for specific users and groups on folders." & vbNewLine & "3.List of permissions for files." & vbNewLine & "4.List of permissions for specific users and groups on files.", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, mVariables.GStr_MsgCap)
                    Exit Function
                End If
            Else
                IsFileOk = False
                MsgBox("Invalid Exported File." & vbNewLine & vbNewLine & "The report file generated using NTFS Security Auditor can only be selected for comparison.", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, mVariables.GStr_MsgCap)
                Exit Function
            End If
        Catch ex As Exception
            MsgBox("Invalid file content." & vbNewLine & "The file must be generated from any one of the following built-in permission reports:" & vbNewLine & "1.List of permissions for folders." & vbNewLine & "2.List of permissions for specific users and groups on folders." & vbNewLine & "3.List of permissions for files." & vbNewLine & "4.List of permissions for specific users and groups on files.", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, mVariables.GStr_MsgCap)
            WriteToLog(Err.Number, ex.Message, FILE_NAME, "ConvertCSVToDataTable")
        End Try
    End Function
    ''' <summary>
    ''' Back handler. Both branches lower the page by one. The caption returns to Next, so
    ''' ToogleFrames shows a panel instead of finishing, and Next is enabled before ToogleFrames
    ''' recomputes it for page 2.
    ''' </summary>
    Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click
        If mintWizardPage = mintTotalPages Then
            mintWizardPage = mintWizardPage - 1
        Else
            mintWizardPage = mintWizardPage - 1
        End If

        cmdCancel.Text = "&Next"
        cmdCancel.Enabled = True
        ToogleFrames()
    End Sub

    Private Sub OnCloseClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Same picker flow as the export baseline browse, filling the baseline text box for the
    ''' two-folder mode.
    ''' </summary>
    Private Sub BrowseBaseButton_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BrowseBaseButton.Click
        On Error Resume Next
        objSearchInfo.IsComparisonReport = True
        objSearchInfo.ReportID = mobjRSInfo.ReportKey
        objSearchInfo.EnableApplyToOption = False
        objSearchInfo.OperationMode = True
        objSearchInfo.ReportName = mobjRSInfo.ReportKey
        objSearchInfo.HostSelectionDescriptionType = SearchInfo.PowerExportActionEnum.PowerExoprtActionSharedFolderSelection
        frmCompareShares.gobjReportInfo = objSearchInfo
        Dim vDR As DialogResult = DialogResult.None
        vDR = frmCompareShares.ShowDialog
        If vDR = System.Windows.Forms.DialogResult.OK Then
            If frmCompareShares.SelectedButtonIndex = 0 Then
                txtBase.Text = frmCompareShares.tvwEnterprise.SelectedNode.Text
            Else
                txtBase.Text = frmCompareShares.ReportTree.SelectedNode.Text
            End If
        End If
        frmCompareShares = Nothing
        ValidateInputsPage2()
    End Sub

    ''' <summary>
    ''' Same picker flow, filling the folder-to-compare text box for the two-folder mode.
    ''' </summary>
    Private Sub BrowseCompareButton_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BrowseCompareButton.Click
        On Error Resume Next
        objSearchInfo.IsComparisonReport = True
        objSearchInfo.ReportID = mobjRSInfo.ReportKey
        objSearchInfo.EnableApplyToOption = False
        objSearchInfo.OperationMode = True
        objSearchInfo.ReportName = mobjRSInfo.ReportKey
        objSearchInfo.HostSelectionDescriptionType = SearchInfo.PowerExportActionEnum.PowerExoprtActionSharedFolderSelection
        frmCompareShares.gobjReportInfo = objSearchInfo
        Dim vDR As DialogResult = DialogResult.None
        vDR = frmCompareShares.ShowDialog
        If vDR = System.Windows.Forms.DialogResult.OK Then
            If frmCompareShares.SelectedButtonIndex = 0 Then
                CompareTextBox.Text = frmCompareShares.tvwEnterprise.SelectedNode.Text
            Else
                CompareTextBox.Text = frmCompareShares.ReportTree.SelectedNode.Text
            End If
        End If
        frmCompareShares = Nothing
        ValidateInputsPage2()
    End Sub

    ''' <summary>
    ''' The two-folder level-edit button is enabled only while its sub-folder checkbox is checked.
    ''' </summary>
    Private Sub chkSubFolders_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkSubFolders.CheckedChanged
        If chkSubFolders.Checked = True Then
            EditLevelsButton.Enabled = True
        Else
            EditLevelsButton.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Preselects the options dialog from the current mode. The flags are tested in the order on,
    ''' up to, after, leaf, so the first one set wins. The values are copied back when the dialog
    ''' returns OK.
    ''' </summary>
    Private Sub EditLevelsButton_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles EditLevelsButton.Click
        Dim mobjcmpOptns As frmCompareFolderOptions = Nothing
        Try
            mobjcmpOptns = New frmCompareFolderOptions

            If CompareonNlevel = True Then
                mobjcmpOptns.CompareOnlyOnRadio.Checked = True
                mobjcmpOptns.UDOnlyOn.Value = Subfolderlevel
            ElseIf CompareUptoNlevel = True Then
                mobjcmpOptns.rdoCompareUpto.Checked = True
                mobjcmpOptns.UDApplyUpto.Value = Subfolderlevel
            ElseIf CompareafterNlevel = True Then
                mobjcmpOptns.CompareAfterRadio.Checked = True
                mobjcmpOptns.UDAfter.Value = Subfolderlevel

            ElseIf CompareLeafNodes = True Then
                mobjcmpOptns.CompareLeafNodesRadio.Checked = True
            End If

            If mobjcmpOptns.ShowDialog() = DialogResult.OK Then
                Subfolderlevel = mobjcmpOptns.Subfolderlevel
                mStrCompareSuffix = mobjcmpOptns.ReplaceSuffix
                CompareUptoNlevel = mobjcmpOptns.CompareUptoNlevel
                CompareafterNlevel = mobjcmpOptns.CompareafterNlevel
                CompareonNlevel = mobjcmpOptns.CompareonNlevel
                CompareLeafNodes = mobjcmpOptns.CompareLeafNodes
            End If
            mobjcmpOptns = Nothing

        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, FILE_NAME, "cmdEdit_Click")
        End Try

    End Sub

    ''' <summary>
    ''' Export-mode counterpart of EditLevelsButton_Click, with the same preselection order and
    ''' copy-back. Both handlers write the same form-level mode flags, so a choice made in one mode
    ''' carries over to the other.
    ''' </summary>
    Private Sub cmdEditFolder_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEditFolder.Click
        Dim mobjcmpOptns As frmCompareFolderOptions = Nothing
        Try
            mobjcmpOptns = New frmCompareFolderOptions

            If CompareonNlevel = True Then
                mobjcmpOptns.CompareOnlyOnRadio.Checked = True
                mobjcmpOptns.UDOnlyOn.Value = Subfolderlevel
            ElseIf CompareUptoNlevel = True Then
                mobjcmpOptns.rdoCompareUpto.Checked = True
                mobjcmpOptns.UDApplyUpto.Value = Subfolderlevel
            ElseIf CompareafterNlevel = True Then
                mobjcmpOptns.CompareAfterRadio.Checked = True
                mobjcmpOptns.UDAfter.Value = Subfolderlevel

            ElseIf CompareLeafNodes = True Then
                mobjcmpOptns.CompareLeafNodesRadio.Checked = True
            End If

            If mobjcmpOptns.ShowDialog() = DialogResult.OK Then
                Subfolderlevel = mobjcmpOptns.Subfolderlevel
                mStrCompareSuffix = mobjcmpOptns.ReplaceSuffix
                CompareUptoNlevel = mobjcmpOptns.CompareUptoNlevel
                CompareafterNlevel = mobjcmpOptns.CompareafterNlevel
                CompareonNlevel = mobjcmpOptns.CompareonNlevel
                CompareLeafNodes = mobjcmpOptns.CompareLeafNodes
            End If
            mobjcmpOptns = Nothing

        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, FILE_NAME, "cmdEdit_Click")
        End Try
    End Sub
    ''' <summary>
    ''' Rewrites the Access table of folder level options. All rows are deleted first, then one row
    ''' is added per folder path in objList; each row carries the same mode flags as True/False
    ''' strings, plus the level, the suffix, the server name and its domain. The empty recordset
    ''' from the 1=2 query supplies the table's columns for AddNew without reading existing rows.
    ''' Under On Error Resume Next, a failed step is skipped and the loop continues.
    ''' </summary>
    Private Sub SaveFolderOptions(ByRef objList As ListView, ByRef strReportKey As String, ByRef objFolderLevelsInfo As Collection, ByRef CompareUptoNlevel As Boolean, ByRef CompareonNlevel As Boolean, ByRef CompareafterNlevel As Boolean, ByRef CompareLeafNodes As Boolean, ByRef intSubfolderlevel As Integer, ByRef strCompareSuffix As String, ByRef strDB As String)
        On Error Resume Next

        Dim i As Short
        Dim con As Object = Nothing
        Dim rs As Object = Nothing
        Dim objShrInfo As SharedFolderInfo = Nothing
        Dim result As Boolean = False

        Dim strCompareUptoN As String = String.Empty
        Dim strCompareonN As String = String.Empty
        Dim strCompareAfter As String = String.Empty
        Dim strLeafNodes As String = String.Empty
        Dim strSuffix As String = String.Empty
        Dim strServerName As String = String.Empty
        Dim strDomainName As String = String.Empty

        strServerName = ""
        strDomainName = ""

        ''clear all values
        DeleteTableRows("tblCompareFolderLevels", strDB, "")

        con = CreateObject("ADODB.Connection")
        If NtfsSecurityReports.ReportHelpers.OpenConnection(con, strDB) Then
            rs = CreateObject("ADODB.Recordset")
            result = NtfsSecurityReports.ReportHelpers.OpenRecordSet(rs, "Select * from [tblCompareFolderLevels] where 1=2", con, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
            If result Then
                'Loop thru listview items and insert data
                For i = 0 To objList.Items.Count - 1
                    strCompareUptoN = IIf(CompareUptoNlevel = True, "True", "False")
                    strCompareonN = IIf(CompareonNlevel = True, "True", "False")
                    strCompareAfter = IIf(CompareafterNlevel = True, "True", "False")
                    strLeafNodes = IIf(CompareLeafNodes = True, "True", "False")
                    intSubfolderlevel = intSubfolderlevel
                    strSuffix = strCompareSuffix
                    objShrInfo = objExistingInfo.Item(objList.Items(i).Text)

                    Err.Clear()
                    If Err.Number = 0 Then
                        rs.AddNew()
                        ' The server name is the text between the leading \\ and the next
                        ' backslash. For \\srv01\share, InStr from position 3 finds the backslash
                        ' at 8, so Mid takes 5 characters starting at 3, giving srv01.
                        strServerName = Mid(objList.Items(i).Text, 3, InStr(3, objList.Items(i).Text, "\") - 3)
                        GetComputerDomainName(strServerName, Nothing, Nothing, True, Me.Handle.ToInt32, strDomainName, "", Nothing)
                        ' The literal marker sequence is removed from the returned domain text
                        ' before it is stored.
                        strDomainName = strDomainName.Replace("*$^&@", "")
                        rs("Task Name").Value = String.Empty
                        rs("ServerName").Value = strServerName
                        rs("Folder Path").Value = objList.Items(i).Text
                        rs("Compare Upto").Value = strCompareUptoN
                        rs("Compare OnlyOn").Value = strCompareonN
                        rs("Compare After").Value = strCompareAfter
                        rs("Compare LeafNodes").Value = strLeafNodes
                        rs("Sub-Folder Levels").Value = intSubfolderlevel
                        rs("Suffix Value").Value = strSuffix
                        rs("Domain Name").Value = strDomainName
                        rs.Update()
                    End If
                Next

                NtfsSecurityReports.ReportHelpers.CloseRecordset(rs, True)
            End If

            NtfsSecurityReports.ReportHelpers.CloseConnection(con)

        End If

    End Sub
    ''' <summary>
    ''' Replaces the SQL Server options row for one report. Rows with this ReportID are deleted from
    ''' the prefixed CRtblFolderPermReportLevelOptions table, then a single row is inserted with the
    ''' two flags as Y or N. Nothing is done when the database name or report ID is blank. Errors
    ''' are logged and not rethrown.
    ''' </summary>
    Private Sub SaveFolderPermLevelOptionSQL(ByVal strDb As String, ByVal strReportID As String, ByVal strTableName As String, ByVal IncludeInheritance As Boolean, ByVal bIncludeSubs As Boolean)
        On Error GoTo ErrorHandler_Err

        Dim conSQL As Object = Nothing
        Dim rsSQL As Object = Nothing
        Dim bResult As Boolean = False

        If Not ISEmpty(strDb) And Not ISEmpty(strReportID) Then
            NtfsSecurityReports.ReportHelpers.ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName() & "CRtblFolderPermReportLevelOptions]", strDb, "[ReportID] = " & Quotes(strReportID))

            If NtfsSecurityReports.ReportHelpers.OpenDBConnectionEx(conSQL, strDb) Then
                bResult = OpenRecordsetEx(conSQL, rsSQL, "SELECT * FROM [" & ADConnectionManager.GetSQLTablesName() & "CRtblFolderPermReportLevelOptions] WHERE 1=2")

                If bResult Then
                    ' ToogleFrames passes the exclude-inheritance checkbox state in this
                    ' parameter, and it is stored in the ExcludeInheritance column.
                    Dim iExculde As String = IIf(IncludeInheritance = True, "Y", "N")
                    Dim iIncludeSub As String = IIf(bIncludeSubs = True, "Y", "N")
                    rsSQL.AddNew()
                    rsSQL("ReportID").Value = strReportID
                    rsSQL("ExcludeInheritance") = iExculde
                    rsSQL("Include Sub-Folders") = iIncludeSub
                    rsSQL.Update()
                    NtfsSecurityReports.ReportHelpers.CloseRecordsetEx(rsSQL)
                End If
                NtfsSecurityReports.ReportHelpers.CloseDBConnectionEx(conSQL)
            End If
        End If
' Reached after normal completion as well as after an error; it closes whatever recordset and
' connection are still set.
ErrorHandler:
        If rsSQL IsNot Nothing Then
            NtfsSecurityReports.ReportHelpers.CloseRecordsetEx(rsSQL)
        End If
        If conSQL IsNot Nothing Then
            NtfsSecurityReports.ReportHelpers.CloseDBConnectionEx(conSQL)
        End If
        Exit Sub
ErrorHandler_Err:
        WriteToLog(Err.Number, Err.Description, FILE_NAME, "SaveFolderPermLevelOptionSQL")
        Resume ErrorHandler
    End Sub
    ''' <summary>
    ''' Same replace-one-row logic as the SQL variant, but able to use either backend. For Access it
    ''' deletes rows and opens an ADO connection created here; for SQL Server it works through the
    ''' prefixed table whose name also includes strTableName. ToogleFrames calls it only when the
    ''' backend is Access.
    ''' </summary>
    Private Sub SaveFolderPermLevelOption(ByVal strDb As String, ByVal strReportID As String, ByVal strTableName As String, ByVal bIncludeInheritance As Boolean, ByVal bIncludeSubs As Boolean)
        On Error GoTo ErrorHandler_Err

        Dim conAccess As Object = Nothing
        Dim rsAccess As Object = Nothing
        Dim bResult As Boolean = False
        Dim bITemp As Boolean = False

        If Not ISEmpty(strDb) And Not ISEmpty(strReportID) Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ''delete all records with report id = strReportID
                DeleteTableRows("[tblFolderPermReportLevelOptions]", strDb, "[ReportID] = " & Quotes(strReportID))

                'if It is an Access DB then Connect to Access Database using ADO and open recordset
                conAccess = CreateObject("ADODB.Connection")
                bResult = NtfsSecurityReports.ReportHelpers.OpenConnection(conAccess, strDb)
            Else
                NtfsSecurityReports.ReportHelpers.ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName() & strTableName & "tblFolderPermReportLevelOptions]", strDb, "[ReportID] = " & Quotes(strReportID))
                bResult = NtfsSecurityReports.ReportHelpers.OpenDBConnectionEx(conAccess, strDb)
            End If

            If bResult Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    rsAccess = CreateObject("ADODB.Recordset")
                    bITemp = NtfsSecurityReports.ReportHelpers.OpenRecordSet(rsAccess, "SELECT * FROM [tblFolderPermReportLevelOptions] WHERE 1=2", conAccess, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    bITemp = OpenRecordsetEx(conAccess, rsAccess, "SELECT * FROM [" & ADConnectionManager.GetSQLTablesName() & strTableName & "tblFolderPermReportLevelOptions] WHERE 1=2")
                End If

                If bITemp Then
                    Dim strExculde As String = IIf(bIncludeInheritance = True, "Y", "N")
                    Dim strIncludeSub As String = IIf(bIncludeSubs = True, "Y", "N")
                    rsAccess.AddNew()
                    rsAccess("ReportID").Value = strReportID

                    rsAccess("ExcludeInheritance") = strExculde
                    rsAccess("Include Sub-Folders") = strIncludeSub
                    rsAccess.Update()
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        NtfsSecurityReports.ReportHelpers.CloseRecordset(rsAccess, True)
                    Else
                        NtfsSecurityReports.ReportHelpers.CloseRecordsetEx(rsAccess)
                    End If
                End If

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    NtfsSecurityReports.ReportHelpers.CloseConnection(conAccess)
                Else
                    NtfsSecurityReports.ReportHelpers.CloseDBConnectionEx(conAccess)
                End If
            End If

        End If
' Reached on success as well as after an error; it closes with the helper that matches the
' backend.
ErrorHandler:
        If rsAccess IsNot Nothing Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                NtfsSecurityReports.ReportHelpers.CloseRecordset(rsAccess, True)
            Else
                NtfsSecurityReports.ReportHelpers.CloseRecordsetEx(rsAccess)
            End If
        End If
        If conAccess IsNot Nothing Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                NtfsSecurityReports.ReportHelpers.CloseConnection(conAccess)
            Else
                NtfsSecurityReports.ReportHelpers.CloseDBConnectionEx(conAccess)
            End If
        End If
        Exit Sub
ErrorHandler_Err:
        WriteToLog(Err.Number, Err.Description, FILE_NAME, "SaveFolderPermLevelOption")
        Resume ErrorHandler
    End Sub
    ''' <summary>
    ''' SQL Server counterpart of SaveFolderOptions. It empties the prefixed
    ''' CRtblCompareFolderLevels table and writes one row per folder path, with the same column
    ''' values and the same server-name parse. Errors are skipped under On Error Resume Next.
    ''' </summary>
    Private Sub SaveFolderOptionsSQL(ByRef objList As ListView, ByRef strReportKey As String, ByRef objFolderLevelsInfo As Collection, ByRef CompareUptoNlevel As Boolean, ByRef CompareonNlevel As Boolean, ByRef CompareafterNlevel As Boolean, ByRef CompareLeafNodes As Boolean, ByRef intSubfolderlevel As Integer, ByRef strCompareSuffix As String, ByRef strDB As String)
        On Error Resume Next
        Dim i As Short
        Dim conSQL As Object = Nothing
        Dim rsSQL As Object = Nothing
        Dim objShrInfo As SharedFolderInfo = Nothing
        Dim result As Boolean = False
        Dim strCompareUptoN As String = String.Empty
        Dim strCompareonN As String = String.Empty
        Dim strCompareAfter As String = String.Empty
        Dim strLeafNodes As String = String.Empty
        Dim strSuffix As String = String.Empty
        Dim strServerName As String = ""
        Dim strDomainName As String = ""
        strServerName = ""
        strDomainName = ""
        ''clear all values
        NtfsSecurityReports.ReportHelpers.ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName() & "CRtblCompareFolderLevels]", strDB, "")

        If NtfsSecurityReports.ReportHelpers.OpenDBConnectionEx(conSQL, strDB) Then
            result = OpenRecordsetEx(conSQL, rsSQL, "Select * from [" & ADConnectionManager.GetSQLTablesName() & "CRtblCompareFolderLevels] where 1=2")
            If result Then
                For i = 0 To objList.Items.Count - 1
                    strCompareUptoN = IIf(CompareUptoNlevel = True, "True", "False")
                    strCompareonN = IIf(CompareonNlevel = True, "True", "False")
                    strCompareAfter = IIf(CompareafterNlevel = True, "True", "False")
                    strLeafNodes = IIf(CompareLeafNodes = True, "True", "False")
                    intSubfolderlevel = intSubfolderlevel
                    strSuffix = strCompareSuffix
                    objShrInfo = objExistingInfo.Item(objList.Items(i).Text)

                    Err.Clear()
                    If Err.Number = 0 Then
                        rsSQL.AddNew()
                        strServerName = Mid(objList.Items(i).Text, 3, InStr(3, objList.Items(i).Text, "\") - 3)
                        GetComputerDomainName(strServerName, Nothing, Nothing, True, Me.Handle.ToInt32, strDomainName, "", Nothing)
                        strDomainName = strDomainName.Replace("*$^&@", "")
                        rsSQL("Task Name").Value = String.Empty
                        rsSQL("ServerName").Value = strServerName
                        rsSQL("Folder Path").Value = objList.Items(i).Text
                        rsSQL("Compare Upto").Value = strCompareUptoN
                        rsSQL("Compare OnlyOn").Value = strCompareonN
                        rsSQL("Compare After").Value = strCompareAfter
                        rsSQL("Compare LeafNodes").Value = strLeafNodes
                        rsSQL("Sub-Folder Levels").Value = intSubfolderlevel
                        rsSQL("Suffix Value").Value = strSuffix
                        rsSQL("Domain Name").Value = strDomainName
                        rsSQL.Update()
                    End If
                Next

                NtfsSecurityReports.ReportHelpers.CloseRecordsetEx(rsSQL)

            End If

            NtfsSecurityReports.ReportHelpers.CloseDBConnectionEx(conSQL)

        End If

    End Sub

    ''' <summary>
    ''' Lets the user pick the export file, starting in the Export folder under the application
    ''' path. Next is recomputed whether or not a file was chosen; the file itself is not checked
    ''' until Finish.
    ''' </summary>
    Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse.Click
        Dim fileOpen As OpenFileDialog = New OpenFileDialog()
        fileOpen.Title = "Select the Compare Report"
        fileOpen.InitialDirectory = mGlob.CurrentPath("", True) + "Export"
        If fileOpen.ShowDialog() = Windows.Forms.DialogResult.OK Then
            ExportFileTextBox.Text = fileOpen.FileName
        End If
        ValidateInputsPage2()
    End Sub

    ''' <summary>
    ''' The export-mode level-edit button is enabled only while its sub-folder checkbox is checked.
    ''' </summary>
    Private Sub IncludeSubExportCheck_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles IncludeSubExportCheck.CheckedChanged
        If IncludeSubExportCheck.Checked = True Then
            cmdEditFolder.Enabled = True
        Else
            cmdEditFolder.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' Copies the folder paths into an array for mobjRSInfo and records the inheritance and
    ''' sub-folder choices from the active mode's checkbox pair. On success it marks the dialog as
    ''' not cancelled and closes the form; with no folders it shows a message and leaves the form
    ''' open. The ErrorHandler block restores the cursor and unlocks window redraw on both paths.
    ''' </summary>
    Private Sub PrepareFolderPermissionsReport(ByRef strReportKey As String, ByRef lvShares As ListView)
        On Error GoTo ErrorHandler_Err

        Dim intTotalShares As Integer
        Dim i As Short
        Dim vShareName() As Object = Nothing
        Me.Refresh()
        Cursor.Current = Cursors.WaitCursor
        intTotalShares = 0
        For i = 0 To lvShares.Items.Count - 1
            intTotalShares = intTotalShares + 1
            ' ReDim Preserve with upper bound intTotalShares grows the array on each pass. With
            ' two folders it ends with indices 0 to 2: the folders are at 0 and 1, and index 2
            ' stays empty.
            ReDim Preserve vShareName(intTotalShares)
            vShareName(intTotalShares - 1) = lvShares.Items(i).Text
        Next i

        ' Report257 is the two-folder mode; any other key reads the export-mode checkboxes.
        If strReportKey = "Report257" Then
            mobjRSInfo.ExcludeInheritance = IIf(chkExclude.Checked = True, True, False)
            mobjRSInfo.ApplySubFolders = IIf(chkSubFolders.Checked = True, True, False)
        Else
            mobjRSInfo.ExcludeInheritance = IIf(ExcludeInheritanceExportCheck.Checked = True, True, False)
            mobjRSInfo.ApplySubFolders = IIf(IncludeSubExportCheck.Checked = True, True, False)
        End If

        If intTotalShares > 0 Then
            ' These are the last values written to mobjRSInfo before the form closes.
            mobjRSInfo.SharedFolderList = vShareName
            mobjRSInfo.IsDialogCancelled = False
            NtfsSecurityReports.ReportHelpers.LockWindowUpdate(False)
            Close()
        Else
            System.Windows.Forms.MessageBox.Show("Select atleast one shared Folder", mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

ErrorHandler:
        If Not IsNothing(vShareName) Then
            vShareName = Nothing
        End If
        Cursor.Current = Cursors.Default
        NtfsSecurityReports.ReportHelpers.LockWindowUpdate(False)
        Exit Sub

ErrorHandler_Err:
        WriteToLog(Err.Number, Err.Description, "frmComparisonWizard", "PrepareFolderPermissionsReport")
        Resume ErrorHandler

    End Sub
    ''' <summary>
    ''' Shows a non-balloon tooltip next to owner for 10000 ms (10 seconds), replacing the title and
    ''' icon each time. cmdCancel_Click clears it with RemoveAll.
    ''' </summary>
    Private Sub ShowInformation(ByVal msg As String, ByRef owner As System.Windows.Forms.IWin32Window, Optional ByVal title As String = "", Optional ByRef icon As System.Windows.Forms.ToolTipIcon = ToolTipIcon.None)
        With HintToolTip
            .ToolTipTitle = title
            .ToolTipIcon = icon
            .ShowAlways = False
            .IsBalloon = False
            .BackColor = System.Drawing.Color.AliceBlue
            .Show(msg, owner, 10000)
        End With
    End Sub

    ''' <summary>
    ''' The info buttons only show help text anchored to the related control.
    ''' </summary>
    Private Sub CompareSharesButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CompareSharesButton.Click
        ShowInformation("This option is useful if you want to compare all inherited and explicit permissions on two different shared folders." + Chr(13) + Chr(10) + "This option will map and compare only those named subfolders that are common to the specified shared folders.", CompareSharesRadio, "Compare ACLs of folders", ToolTipIcon.Info)
    End Sub

    Private Sub CompareExportButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CompareExportButton.Click
        ShowInformation("This option is useful to find differences between a past snapshot of ACLs and the current ACLs of a shared folder." + Chr(13) + Chr(10) + "This option will map and compare only those named subfolders that are common to the selected shared folder and the exported shared folder report.", CompareExportRadio, "Compare ACLs of a folder with exported ACL data of another folder", ToolTipIcon.Info)
    End Sub
    Private Sub exportButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles exportButton.Click
        ShowInformation("You may select an exported file of any one of the built-in permissions reports below:" + Chr(13) + Chr(10) + Chr(13) + Chr(10) + "1.List of permissions for folders." + Chr(13) + Chr(10) + "2.List of permissions for specific users and groups on folders." + Chr(13) + Chr(10) + "3.List of permissions for files." + Chr(13) + Chr(10) + "4.List of permissions for specific users and groups on files.", btnBrowse, "Select exported file.", ToolTipIcon.Info)
    End Sub

    ''' <summary>
    ''' Each path text box recomputes Next on every edit, so typing a path enables Next just as
    ''' browsing does.
    ''' </summary>
    Private Sub txtBase_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtBase.TextChanged
        ValidateInputsPage2()
    End Sub

    Private Sub CompareTextBox_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CompareTextBox.TextChanged
        ValidateInputsPage2()
    End Sub

    Private Sub txtFolderPath_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtFolderPath.TextChanged
        ValidateInputsPage2()
    End Sub

    ''' <summary>
    ''' The typed character is passed through as its Unicode value. A NUL key is swallowed.
    ''' </summary>
    Private Sub txtFolderPath_KeyPress(ByVal eventSender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtFolderPath.KeyPress
        Dim KeyAscii As Short = Asc(e.KeyChar)
        e.KeyChar = ChrW(AscW(e.KeyChar))
        If KeyAscii = 0 Then
            e.Handled = True
        End If
    End Sub


    ''' <summary>
    ''' Same pass-through and NUL filtering as the folder path box.
    ''' </summary>
    Private Sub txtBase_KeyPress(ByVal eventSender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtBase.KeyPress
        Dim KeyAscii As Short = Asc(e.KeyChar)
        e.KeyChar = ChrW(AscW(e.KeyChar))
        If KeyAscii = 0 Then
            e.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' Same pass-through and NUL filtering as the folder path box.
    ''' </summary>
    Private Sub CompareTextBox_KeyPress(ByVal eventSender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles CompareTextBox.KeyPress
        Dim KeyAscii As Short = Asc(e.KeyChar)
        e.KeyChar = ChrW(AscW(e.KeyChar))
        If KeyAscii = 0 Then
            e.Handled = True
        End If
    End Sub
End Class
End Namespace
