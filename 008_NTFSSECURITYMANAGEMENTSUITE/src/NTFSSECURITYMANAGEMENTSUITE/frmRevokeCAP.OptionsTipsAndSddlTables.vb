' Loads saved Revoke CAP options and shared-folder lists for a named task into this form's
' controls, from either an Access or a SQL Server back end. It also shows help tooltips when
' buttons are clicked, builds a central access policy report from the grid and option controls,
' and holds SDDL code-to-name lookup tables. Both loaders follow the same steps: open a connection
' for the configured back end, query a table filtered by task name, read every row, then close the
' recordset and the connection with the helpers that match that back end. SQL Server table names
' get a prefix from GetTableResName; Access table names do not. The SddlLookup tables are shared
' by all instances and are filled once, by the first constructor.
Imports NTFSSecurityManagementSuiteCommon.mVariables
Imports NTFSSecurityManagementSuiteCommon.mGlob
Imports NTFSSecurityManagementSuiteCommon
Imports NtfsSecurityReports

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmRevokeCAP
    Inherits System.Windows.Forms.Form

#Region " Variable Declaration "

#End Region

#Region " Data Loading "

    ''' <summary>
    ''' Restores the two revoke-mode radio buttons from the saved options of the task named
    ''' ReportName. If neither saved flag is "Y", both buttons are left as they were.
    ''' </summary>
    Public Sub LoadSelectedOptions(ByVal ReportName As String)

        ' Any runtime error, such as a failed connection or a missing column, is skipped and
        ' execution continues at the next line, so the method never throws to its caller.
        On Error Resume Next
        Dim Rs As Object = Nothing
        Dim oConnection As Object = Nothing
        Dim SQL As String

        Dim mBlnOK As Boolean = False
        Dim mBlnOk1 As Boolean = False

        Dim mstrTableResName As String = String.Empty

        Dim bRevokeCAP As Boolean = False
        Dim bRevokeSpecifiedCAP As Boolean = False

        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

        ' Access goes through a late-bound ADODB connection opened on the Access database file
        ' name. SQL Server uses the Ex helpers and also fetches the table-name prefix used in the
        ' query below.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

            oConnection = CreateObject("ADODB.Connection")
            mBlnOK = ReportHelpers.OpenConnection(oConnection, StartupModule.GObj_DataHandler.DbName("Permission Manager"))

        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then

            mBlnOK = ReportHelpers.OpenDBConnectionEx(oConnection, StartupModule.GObj_DataHandler.SingleSQLDbName("Permission Manager"))
            mstrTableResName = StartupModule.GObj_DataHandler.GetTableResName("Permission Manager")
        End If

        ' If the connection fails to open, nothing is read or closed, and the method only resets
        ' the cursor.
        If mBlnOK Then

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                Rs = CreateObject("ADODB.Recordset")
                SQL = "Select * from [tblRevokeCAPOptions] where [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(ReportName)
                mBlnOk1 = ReportHelpers.OpenRecordSet(Rs, SQL, oConnection, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockReadOnly)

            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                ' The prefix from GetTableResName is put inside the brackets in front of the table
                ' name. For example, a prefix "abc_" gives [abc_tblRevokeCAPOptions].
                SQL = "Select * from [" & mstrTableResName & "tblRevokeCAPOptions] where [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(ReportName)
                mBlnOk1 = OpenRecordsetEx(oConnection, Rs, SQL)
            End If


            If mBlnOk1 Then

                ' Each row overwrites both flags, so when several rows match the task, the last
                ' row read decides the mode.
                Do While Not Rs.EOF

                    bRevokeCAP = IIf(Rs("RevokeCAP").Value = "Y", True, False)
                    bRevokeSpecifiedCAP = IIf(Rs("RevokeSpecifiedCAP").Value = "Y", True, False)

                    ' Clears any error left by reading the row fields, so Err does not carry a
                    ' stale error into later lines.
                    Err.Clear()
                    Rs.MoveNext()
                Loop

                ' RevokeCAP takes priority. If both flags are "Y", only ManualRadioButton is
                ' checked.
                If bRevokeCAP = True Then
                    ManualRadioButton.Checked = True
                ElseIf bRevokeSpecifiedCAP = True Then
                    ModeRadioButton.Checked = True
                End If

                ' The recordset and the connection must be closed with the helper that matches the
                ' back end that opened them.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseRecordset(Rs, True)
                Else
                    ReportHelpers.CloseRecordsetEx(Rs)
                End If

            End If

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ReportHelpers.CloseConnection(oConnection)
            Else
                ReportHelpers.CloseDBConnectionEx(oConnection)
            End If

        End If

        ' Unlocks window painting; passing 0 removes any LockWindowUpdate lock left by an earlier
        ' call.
        ReportHelpers.LockWindowUpdate(0)
        System.Windows.Forms.Cursor.Current = Cursors.Default

    End Sub

    ''' <summary>
    ''' Fills grdDataGridView with the saved shared-folder paths of strTaskName and sets the two
    ''' checkboxes from the saved rows. Each path is looked up in CPNameOptCln under its lowercase
    ''' form.
    ''' </summary>
    Private Sub LoadSharedFolders(ByRef grdDataGridView As DataGridView, ByRef chkSubFolders As CheckBox, ByRef chkIncludeFiles As CheckBox, ByRef strTaskName As String, ByRef CPNameOptCln As Collection)

        On Error Resume Next

        Dim Rs As Object = Nothing
        Dim oConnection As Object = Nothing
        Dim lCount As Integer
        Dim SQL As String

        Dim mBlnOk As Boolean = False
        Dim mBlnOk1 As Boolean = False
        Dim bSubFolder As Boolean
        Dim bIncludeFiles As Boolean
        Dim strPath As String
        Dim strDomain As String
        Dim bIsApplicablePathExists As Boolean = False
        Dim mstrTableResName As String = String.Empty

        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

        Dim ObjSharedFolderInfo As SharedFolderInfo
        Dim sgrdID As IntPtr = grdDataGridView.Handle()
        ' Stops the grid from repainting while rows are added in bulk. The lock is released at the
        ' end, and On Error Resume Next makes sure that line is still reached.
        ReportHelpers.LockWindowUpdate(sgrdID.ToInt32)

        ' Resetting this flag lets the evaluation-limit warning appear at most once for each load.
        _evaluationWarningShown = False

        ' The evaluation limit applies only when gFennodexEvalType is Evaluation. Every other type
        ' loads all rows.
        If gFennodexEvalType = FENNODEXEvalType.Evaluation Then
            _isEvaluationVersion = True
        Else
            _isEvaluationVersion = False
        End If

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            oConnection = CreateObject("ADODB.Connection")
            mBlnOk = ReportHelpers.OpenConnection(oConnection, StartupModule.GObj_DataHandler.DbName("Permission Manager"))

        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            mBlnOk = ReportHelpers.OpenDBConnectionEx(oConnection, StartupModule.GObj_DataHandler.SingleSQLDbName("Permission Manager"))
            mstrTableResName = StartupModule.GObj_DataHandler.GetTableResName("Permission Manager")
        End If

        If mBlnOk Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                Rs = CreateObject("ADODB.Recordset")
                SQL = "Select * from [tblRevokeCAPSharedFoldersList] where [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName)
                mBlnOk1 = ReportHelpers.OpenRecordSet(Rs, SQL, oConnection, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockReadOnly)

            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                SQL = "Select * from [" & mstrTableResName & "tblRevokeCAPSharedFoldersList] where [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName)
                mBlnOk1 = OpenRecordsetEx(oConnection, Rs, SQL)
            End If

            If mBlnOk1 Then

                ' True when the query returned no rows for the task.
                bIsApplicablePathExists = Rs.EOF

                Do While Not Rs.EOF


                    ' The column names contain spaces, so they must match the table schema
                    ' exactly, as in "Folder Path" and "Include subFolders".
                    strPath = Rs("Folder Path").Value
                    strDomain = Rs("DomainName").Value
                    bSubFolder = IIf(Rs("Include subFolders").Value = "Y", True, False)
                    bIncludeFiles = IIf(Rs("Include Files").Value = "Y", True, False)

                    ' Both checkboxes are set again for every row, so after the loop they show the
                    ' flags of the last row read.
                    If bSubFolder = True Then
                        chkSubFolders.Checked = True
                    Else
                        chkSubFolders.Checked = False
                    End If

                    If bIncludeFiles = True Then
                        chkIncludeFiles.Checked = True
                    Else
                        chkIncludeFiles.Checked = False
                    End If

                    ' Clears earlier errors so that a failed collection lookup on the next line
                    ' shows up as a fresh error, which On Error Resume Next then skips.
                    Err.Clear()

                    ObjSharedFolderInfo = CPNameOptCln(Microsoft.VisualBasic.LCase(strPath))

                    ' Outside evaluation mode, every row is added: lowercased path in column 0,
                    ' domain in column 1, and a blue underlined "Remove" link in column 2.
                    If _isEvaluationVersion = False Then
                        lCount = grdDataGridView.Rows.Add()
                        grdDataGridView.Rows(lCount).Cells(0).Value = LCase(strPath)     '0
                        grdDataGridView.Rows(lCount).Cells(1).Value = strDomain          '1
                        grdDataGridView.Rows(lCount).Cells(2).Value = "Remove"
                        grdDataGridView.Rows(lCount).Cells(2).Style.ForeColor = Color.Blue
                        grdDataGridView.Rows(lCount).Cells(2).Style.Font = New Font("Arial", 8.0, FontStyle.Underline)
                    Else
                        ' The limit counts all grid rows, including rows that were already there
                        ' before this load. For example, with 3 existing rows and 4 saved paths,
                        ' paths one and two are added (at counts 3 and 4), and path three finds 5
                        ' rows and triggers the warning.
                        If grdDataGridView.Rows.Count < 5 Then

                            If Not (grdDataGridView.SelectedRows(0).Cells(0).Value.ContainsKey(LCase(strPath))) Then
                                lCount = grdDataGridView.Rows.Add()
                                grdDataGridView.Rows(lCount).Cells(0).Value = LCase(strPath)  '0
                                grdDataGridView.Rows(lCount).Cells(1).Value = strDomain       '1
                                grdDataGridView.Rows(lCount).Cells(2).Value = "Remove"
                                grdDataGridView.Rows(lCount).Cells(2).Style.ForeColor = Color.Blue
                                grdDataGridView.Rows(lCount).Cells(2).Style.Font = New Font("Arial", 8.0, FontStyle.Underline)
                            End If

                        Else
                            ' Only the first blocked row shows the message box; later blocked rows
                            ' are dropped without a message.
                            If _evaluationWarningShown = False Then
                                _evaluationWarningShown = True
                                MsgBox("The Evaluation version only allows to use 5 shared folders", MsgBoxStyle.OkOnly, GStr_MsgCap)
                            End If
                        End If

                    End If

                    Rs.MoveNext()
                Loop

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseRecordset(Rs, True)
                Else
                    ReportHelpers.CloseRecordsetEx(Rs)
                End If

            End If

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ReportHelpers.CloseConnection(oConnection)
            Else
                ReportHelpers.CloseDBConnectionEx(oConnection)
            End If

        End If

        ReportHelpers.LockWindowUpdate(0)

        System.Windows.Forms.Cursor.Current = Cursors.Default

    End Sub
#End Region

    ''' <summary>
    ''' Shows a 10-second non-balloon tooltip under ctlTarget. Because ShowAlways is False, the
    ''' ToolTip component does not show it while the form is inactive.
    ''' </summary>
    Private Sub ShowTooltip(ByVal strMessage As String, ByRef ctlTarget As IWin32Window, Optional ByVal strTitle As String = "", Optional ByRef tipIcon As ToolTipIcon = ToolTipIcon.None)
        With BackToolTip
            .ToolTipTitle = strTitle
            .ToolTipIcon = tipIcon
            .ShowAlways = False
            .IsBalloon = False
            .BackColor = Color.AliceBlue
            .Show(strMessage, ctlTarget, 10000)
        End With
    End Sub

    ''' <summary>
    ''' Runs on PrintButton clicks and anchors the UNC-format help to SearchTextBox.
    ''' </summary>
    Private Sub ShowSharedFolderTip(sender As System.Object, e As System.EventArgs) Handles PrintButton.Click
        ShowTooltip("Add target shared folder/file UNC path to the list" & vbCrLf &
                                                                "The share UNC path " & vbCrLf &
                                                                " should be in the format '\\ComputerName\SharedFolder'" & vbCrLf & vbCrLf &
                                                                "Example. " & vbCrLf &
                                                                "\\Server01\sample folder" & vbCrLf &
                                                                "\\FileSrv1\test folder" & vbCrLf, SearchTextBox, "Add UNC share path", ToolTipIcon.Info)

    End Sub

    ''' <summary>
    ''' Runs on BrowseButton clicks and passes NextToolTip and DomainComboBox to the shared
    ''' ReportHelpers tip routine.
    ''' </summary>
    Private Sub ShowProfileTip(sender As System.Object, e As System.EventArgs) Handles BrowseButton.Click

        ReportHelpers.ShowTipForUserProfile(NextToolTip, DomainComboBox, DomainComboBox)

    End Sub

    ''' <summary>
    ''' Runs on RemoveButton clicks and anchors the import-file format help to PermissionGrid.
    ''' </summary>
    Private Sub ShowImportListTip(sender As System.Object, e As System.EventArgs) Handles RemoveButton.Click
        ShowTooltip("The file should contain the UNC sharepath" & vbCrLf &
                                                              "in the format '\\ComputerName\SharedFolder' with each entry in a separate line." & vbCrLf & vbCrLf &
                                                              "Example. " & vbCrLf &
                                                              "\\FileSrv1\sample folder" & vbCrLf &
                                                              "\\Server01\test folder" & vbCrLf, PermissionGrid, "Import UNC sharepaths list", ToolTipIcon.Info)
    End Sub


    ''' <summary>
    ''' Runs on SelectAllButton clicks and describes the mode chosen by ManualRadioButton.
    ''' </summary>
    Private Sub ShowRevokeCapTip(sender As System.Object, e As System.EventArgs) Handles SelectAllButton.Click
        ShowTooltip("This option is useful to remove a central access policy from the selected share(s)/folder(s).", ManualRadioButton, "Revoke CAP", ToolTipIcon.Info)
    End Sub

    ''' <summary>
    ''' Runs on EditButton clicks and describes the mode chosen by ModeRadioButton.
    ''' </summary>
    Private Sub ShowRevokeSpecificTip(sender As System.Object, e As System.EventArgs) Handles EditButton.Click
        ShowTooltip("In this option, you can remove a specific central access policy from the selected share(s)/folder(s).", ModeRadioButton, "Revoke CAP", ToolTipIcon.Info)
    End Sub

    ''' <summary>
    ''' Runs on CopyButton clicks. It copies the grid paths and the option controls into a
    ''' PermissionManagerinfo, has the analyser collect a "CAPReport", and then opens a new report
    ''' window.
    ''' </summary>
    Private Sub GenerateCapReport(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CopyButton.Click

        Dim frmResult As frmManagerReport = Nothing
        Dim objPermissionAnalyser As NTFSManagerAnalyser.PermissionAnalyser = Nothing
        Dim objFolderInfo As PermissionManagerinfo = Nothing
        Dim lstSharedFolders As New List(Of String)
        Dim lCount As Integer

        objPermissionAnalyser = New NTFSManagerAnalyser.PermissionAnalyser
        objFolderInfo = New PermissionManagerinfo

        ' Column 0 of every grid row is copied, whatever text that row holds.
        For lCount = 0 To PermissionGrid.Rows.Count - 1
            lstSharedFolders.Add(PermissionGrid.Rows(lCount).Cells(0).Value)
        Next

        objFolderInfo.SharedFolderList = lstSharedFolders
        ' The two flags come straight from the radio buttons, so at most one of them is True.
        objFolderInfo.RevokeCAP = IIf(ManualRadioButton.Checked, True, False)
        objFolderInfo.RevokeSpecifiedCAP = IIf(ModeRadioButton.Checked, True, False)

        ' A policy name is sent only in specific-policy mode. In that mode an item must be
        ' selected in ReportComboBox, because SelectedItem is Nothing otherwise and ToString
        ' throws.
        If ModeRadioButton.Checked Then
            objFolderInfo.PolicyName = ReportComboBox.SelectedItem.ToString()
        End If

        ' Subfolder coverage comes from ConfirmCheckBox and file coverage from IncludeCheckBox;
        ' the CheckState Indeterminate counts as False.
        objFolderInfo.ApplySubDirs = IIf(ConfirmCheckBox.CheckState = CheckState.Checked, True, False)
        objFolderInfo.ApplySubFiles = IIf(IncludeCheckBox.CheckState = CheckState.Checked, True, False)

        objPermissionAnalyser.BRSelectionInfoObject = objFolderInfo
        ' The selection object must be assigned before Collect runs, and the report form is only
        ' created and filled after Collect returns.
        objPermissionAnalyser.Collect("CAPReport")
        objPermissionAnalyser = Nothing

        frmResult = New frmManagerReport
        frmResult.FillCAPDataReportonGrid()
        frmResult.Text = "Central Access Policies Manager Report"
        frmResult.Show()
        frmResult.BringToFront()

    End Sub

    Private Sub ShowExportTip(sender As System.Object, e As System.EventArgs) Handles ApplyButton.Click
        ShowTooltip("This command will show and export the central access policies applied on the selected share(s)/folder(s).", ApplyButton, "Export Current Central Access Policies", ToolTipIcon.Info)
    End Sub
    Private Sub ShowChangePolicyTip(sender As System.Object, e As System.EventArgs) Handles ResetButton.Click
        ShowTooltip("This option allows the user with appropriate permissions to view and select available central access policies that can be applied to the selected share(s)/folder(s)." & vbCrLf & "Note: You must be a member of the selected shares' domain and connected to the shares from a domain-authenticated session to view Central Access Policy information.", ResetButton, "Change", ToolTipIcon.Info)
    End Sub

    ''' <summary>
    ''' Clears the whole selection whenever the placeholder row is among the selected rows, so the
    ''' placeholder can never stay selected, either alone or with real rows.
    ''' </summary>
    Private Sub ClearPlaceholderSelection(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PermissionGrid.SelectionChanged
        Dim bSelectedFirstRow As Boolean
        Dim row As DataGridViewRow
        Try
            For Each row In PermissionGrid.SelectedRows
                ' The match is exact, including case, against the placeholder text in column 0.
                If row.Cells(0).Value = "Click here to add shared folder" Then
                    bSelectedFirstRow = True
                End If
            Next

            If bSelectedFirstRow = True Then
                PermissionGrid.ClearSelection()
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Shows an OK-only warning box, so the returned result is always the OK result.
    ''' </summary>
    Private Shared Function ShowCollectionError() As MsgBoxResult
        Return MsgBox("Unable to collect available central access policies.", MsgBoxStyle.Exclamation, GStr_MsgCap)
    End Function


#Region " SDDL Lookup Tables "

    Partial Friend Class SddlLookup

#Region "Variable declaration"
        ''' <summary>
        ''' Holds per-instance entries. It is created fresh in each constructor, unlike the Shared
        ''' tables below.
        ''' </summary>
        Private _entries As List(Of String)
        Private _basePath As String

        ''' <summary>
        ''' These tables are Shared, so all SddlLookup instances read one copy. Keys are SDDL codes
        ''' compared case-sensitively, and the same code can mean different things in different
        ''' tables, such as "AU" as an ACE type and as a SID alias.
        ''' </summary>
        Private Shared AceTypeNames As New Dictionary(Of String, String)
        Private Shared AceFlagNames As New Dictionary(Of String, String)
        Private Shared AccessRightNames As New Dictionary(Of String, String)
        Private Shared GenericRightNames As New Dictionary(Of String, String)

        Private Shared AccessMasks As New List(Of String)

        Private Shared SidAliasNames As New Dictionary(Of String, String)

        Private Shared PlaceholderCodes As New List(Of String)

#End Region

#Region " Constructors "

        ''' <summary>
        ''' Only the first instance fills the shared tables. AceFlagNames being empty is the sign
        ''' that they have not been filled yet.
        ''' </summary>
        Public Sub New()

            _entries = New List(Of String)

            If AceFlagNames.Count = 0 Then
                Call InitializeTables()
            End If

        End Sub

#End Region


#Region "Functions"


        ''' <summary>
        ''' Dictionary.Add throws on a duplicate key, so this routine must run only once while the
        ''' tables are empty. The Count check in the constructor enforces that.
        ''' </summary>
        Private Shared Sub InitializeTables()

            'Access Control Type
            AceTypeNames.Add("A", "Access Allowed")
            AceTypeNames.Add("D", "Access Denied")
            AceTypeNames.Add("OA", "Object Access Allowed")
            AceTypeNames.Add("OD", "Object Access Denied")
            AceTypeNames.Add("AU", "System Audit")
            AceTypeNames.Add("AL", "System Alarm")
            AceTypeNames.Add("OU", "Object System Audit")
            AceTypeNames.Add("OL", "Object System Alarm")
            ' "SP" is the ACE type code that marks a central access policy entry, the kind of
            ' entry this form works with.
            AceTypeNames.Add("SP", "Central Policy ID")
            AceTypeNames.Add("XA", "Access Allowed Callback")
            AceTypeNames.Add("XD", "Access Denied Callback")
            AceTypeNames.Add("XU", "Audit Callback")
            AceTypeNames.Add("ZA", "Access Allowed Object Callback")


            'Access Inheritance Permission
            AceFlagNames.Add("CI", "Container Inherit")
            ' "FA" and "SA" also appear as keys in the rights and SID tables with different
            ' meanings, so a caller must pick the table that fits the field being decoded.
            AceFlagNames.Add("OI", "Object Inherit")
            AceFlagNames.Add("NP", "No Propogate")
            AceFlagNames.Add("IO", "Inheritance Only")
            AceFlagNames.Add("ID", "Inherited")
            AceFlagNames.Add("SA", "Successful Access Audit")
            AceFlagNames.Add("FA", "Failed Access Audit")


            'Access Mask Hex Values
            AccessMasks.Add("1F01FF")
            AccessMasks.Add("301BF")
            AccessMasks.Add("200A9")
            AccessMasks.Add("20089")
            AccessMasks.Add("116")
            AccessMasks.Add("1")
            AccessMasks.Add("80")
            AccessMasks.Add("8")
            AccessMasks.Add("20")
            AccessMasks.Add("2")
            AccessMasks.Add("4")
            AccessMasks.Add("100")
            AccessMasks.Add("10")
            AccessMasks.Add("40")
            AccessMasks.Add("10000")
            AccessMasks.Add("20000")
            AccessMasks.Add("40000")
            AccessMasks.Add("80000")

            'Access Mask Advanced Permission
            AccessRightNames.Add("1F01FF", "Full Control")
            AccessRightNames.Add("301BF", "Modify")
            AccessRightNames.Add("200A9", "ReadAndExecute")
            AccessRightNames.Add("20089", "Read")
            AccessRightNames.Add("116", "Write")
            AccessRightNames.Add("1", "List Folder / Read Data")
            AccessRightNames.Add("80", "Read Attributes")
            AccessRightNames.Add("8", "Read Extended Attributes")
            AccessRightNames.Add("20", "Traverse Folder / Execute File")
            AccessRightNames.Add("2", "Create Files / Write Data")
            AccessRightNames.Add("4", "Create Folders / Append Data")
            AccessRightNames.Add("100", "Write Attributes")
            AccessRightNames.Add("10", "Write Extended Attributes")
            AccessRightNames.Add("40", "Delete Subfolders and Files")
            AccessRightNames.Add("10000", "Delete")
            AccessRightNames.Add("20000", "Read Permissions")
            AccessRightNames.Add("40000", "Change Permissions")
            AccessRightNames.Add("80000", "Take Ownership")


            'Rights
            GenericRightNames.Add("GA", "Generic All (Full Control)")
            GenericRightNames.Add("GR", "Generic Read (Read)")
            GenericRightNames.Add("GW", "Generic Write (Write)")
            GenericRightNames.Add("GX", "Generic Execute (Read and Execute)")
            GenericRightNames.Add("RC", "Read Permissions")
            GenericRightNames.Add("SD", "Delete")
            GenericRightNames.Add("WD", "Modify Permissions")
            GenericRightNames.Add("WO", "Modify Owner")
            GenericRightNames.Add("RP", "Read All Properties")
            GenericRightNames.Add("WP", "Write All Properties")
            GenericRightNames.Add("CC", "Create All Child Objects")
            GenericRightNames.Add("DC", "Delete All Child Objects")
            GenericRightNames.Add("LC", "List Contents")
            GenericRightNames.Add("SW", "All Validated Writes")
            GenericRightNames.Add("LO", "List Object")
            GenericRightNames.Add("DT", "Delete Subtree")
            GenericRightNames.Add("CR", "All Extended Rights")
            GenericRightNames.Add("FA", "File All Access (Full Control)")
            GenericRightNames.Add("FR", "File Generic Read (Read)")
            GenericRightNames.Add("FW", "File Generic Write (Write)")
            GenericRightNames.Add("FX", "File Generic Execute (Read and Execute)")
            GenericRightNames.Add("KA", "Key All Access")
            GenericRightNames.Add("KR", "Key Read")
            GenericRightNames.Add("KW", "Key Write")
            GenericRightNames.Add("KX", "Key Execute")

            'Common SID
            SidAliasNames.Add("AO", "Account Operators")
            SidAliasNames.Add("RU", "Alias to allow previous Windows 2000")
            SidAliasNames.Add("AN", "Anonymous Logon")
            SidAliasNames.Add("AU", "Authenticated Users")
            SidAliasNames.Add("BA", "Built-in Administrators")
            SidAliasNames.Add("BG", "Built in Guests")
            SidAliasNames.Add("BO", "Backup Operators")
            SidAliasNames.Add("BU", "Built-in Users")
            SidAliasNames.Add("CA", "Certificate Server Administrators")
            SidAliasNames.Add("CG", "Creator Group")
            SidAliasNames.Add("CO", "Creator Owner")
            SidAliasNames.Add("DA", "Domain Administrators")
            SidAliasNames.Add("DC", "Domain Computers")
            SidAliasNames.Add("DD", "Domain Controllers")
            SidAliasNames.Add("DG", "Domain Guests")
            SidAliasNames.Add("DU", "Domain Users")
            SidAliasNames.Add("EA", "Enterprise Administrators")
            SidAliasNames.Add("ED", "Enterprise Domain Controllers")
            SidAliasNames.Add("WD", "Everyone")
            SidAliasNames.Add("PA", "Group Policy Administrators")
            SidAliasNames.Add("IU", "Interactively logged-on user")
            SidAliasNames.Add("LA", "Local Administrator")
            SidAliasNames.Add("LG", "Local Guest")
            SidAliasNames.Add("LS", "Local Service Account")
            SidAliasNames.Add("SY", "Local System")
            SidAliasNames.Add("NU", "Network Logon User")
            SidAliasNames.Add("NO", "Network Configuration Operators")
            SidAliasNames.Add("NS", "Network Service Account")
            SidAliasNames.Add("PO", "Printer Operators")
            SidAliasNames.Add("PS", "Self")
            SidAliasNames.Add("PU", "Power Users")
            SidAliasNames.Add("RS", "RAS Servers group")
            SidAliasNames.Add("RD", "Terminal Server Users")
            SidAliasNames.Add("RE", "Replicator")
            SidAliasNames.Add("RC", "Restricted Code")
            SidAliasNames.Add("SA", "Schema Administrators")
            SidAliasNames.Add("SO", "Server Operators")
            SidAliasNames.Add("SU", "Service Logon User")

        End Sub

#End Region

    End Class

#End Region

End Class

End Namespace
