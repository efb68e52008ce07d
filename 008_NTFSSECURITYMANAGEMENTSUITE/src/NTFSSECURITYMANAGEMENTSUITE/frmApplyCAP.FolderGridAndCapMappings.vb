' Manages the wizard's folder grid. A placeholder row in column 0 opens a share-selection dialog
' whose picks are added as rows, column 2 removes rows, and the cursor changes over those cells.
' After grid changes the Next and Remove buttons are re-enabled or disabled. The file also checks
' through ADODB whether a task name is already stored, shows help tooltips, and builds a CAP
' report from the grid rows, the selected policy and two checkboxes. The nested CapMappings class
' keeps shared lookup tables from short access-control codes to display names, filled once on
' first construction. It also decides whether a right is already covered by broader rights in a
' list.
Imports System.ServiceProcess
Imports System.ServiceModel
Imports System.IO
Imports System.Configuration
Imports Pelvera.Common.Utility
Imports ZalvaVik
Imports Pelvera.Windows.Application.UI
Imports NTFSSecurityManagementSuiteCommon
Imports ADODB
Imports System.Collections.ObjectModel
Imports System.Runtime.InteropServices


Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmApplyCAP
    Inherits System.Windows.Forms.Form

#Region "Variables"
#End Region

    ''' <summary>
    ''' Column 2 removes the clicked row and column 0 on the placeholder text opens the share
    ''' dialog. Every click on a non-header row ends by recomputing NextButton through
    ''' UpdateRemoveButtonState.
    ''' </summary>
    Private Sub HandleCellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles FolderGrid.CellContentClick

        Try
            Dim blnFolderAlreadyExists As Boolean
            Dim strComputerName As String
            ' RowIndex -1 is the column header row, so header clicks do nothing and skip the
            ' button update.
            If Not e.RowIndex = -1 Then
                If e.ColumnIndex = 2 Then
                    ' Row 0 is never removed, and the count check below also keeps at least one
                    ' row in the grid.
                    If Not e.RowIndex = 0 Then
                        If FolderGrid.Rows.Count > 1 Then
                            FolderGrid.Rows.RemoveAt(e.RowIndex)
                        End If
                        If FolderGrid.Rows.Count = 0 Then
                            NextButton.Enabled = False
                        End If
                    End If
                ElseIf e.ColumnIndex = 0 And FolderGrid.Rows(e.RowIndex).Cells(0).Value = "Click here to add shared folder" Then
                    ' The shared IsInputAlreadyGiven flag and the dialog options below are set
                    ' before ShowDialog, so the dialog sees them when it opens.
                    NtfsSecurityReports.ReportHelpers.IsInputAlreadyGiven = True
                    Dim frmShareSelection1 As New frmShareSelection
                    Dim objResult As New System.Windows.Forms.DialogResult
                    ' This option is set through frmShareSelection itself, not through the
                    ' frmShareSelection1 instance that is shown.
                    frmShareSelection.blnNotEnumerateShare = False
                    frmShareSelection1.FileServerNotRequire = True
                    ' ClearSelection raises SelectionChanged, which runs both EnableNextStep and
                    ' ClearAddPlaceholderSelection.
                    FolderGrid.ClearSelection()
                    objResult = frmShareSelection1.ShowDialog()
                    If objResult = System.Windows.Forms.DialogResult.OK Then
                        ' _pendingFolders is created lazily on the first OK, so AddShareRow always
                        ' receives an existing collection.
                        If IsNothing(_pendingFolders) = True Then
                            _pendingFolders = New Collection
                        End If
                        ' Index 0 copies rows straight from the dialog's ShareGrid. Indexes 2 and
                        ' 1 store the favorites or permission tree in _collectedTreeView before
                        ' the status updater starts CollectSelectedShares, so the field is set
                        ' before that process begins.
                        If frmShareSelection1.SelectedButtonIndex = 0 Then
                            For Each row As DataGridViewRow In frmShareSelection1.ShareGrid.Rows
                                ' strComputerName is filled by reference from the row's UNC path
                                ' before the row is added with its Tag.
                                mGlob.GetComputerNameFromUncPath(row.Cells(0).Value, strComputerName)
                                AddShareRow(FolderGrid, row.Cells(0).Value, _pendingFolders, row.Tag, blnFolderAlreadyExists)
                            Next
                        ElseIf frmShareSelection1.SelectedButtonIndex = 2 Then
                            _collectedTreeView = frmShareSelection1.FavoritesTree
                            objStatusUpdater.StartProcess(Nothing, "CollectSelectedShares", Nothing)
                        ElseIf frmShareSelection1.SelectedButtonIndex = 1 Then
                            _collectedTreeView = frmShareSelection1.PermissionTree
                            objStatusUpdater.StartProcess(Nothing, "CollectSelectedShares", Nothing)
                        End If
                    End If

                    frmShareSelection = Nothing

                End If
                UpdateRemoveButtonState()
            End If
        Catch ex As Exception
            ' Failures are logged under the module name and grdFolderPath_CellContentClick, not
            ' under this handler's name.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmApplyCAPWizard", "grdFolderPath_CellContentClick")
        End Try
    End Sub

    ''' <summary>
    ''' The cursor goes back to default whenever the mouse leaves any cell, which undoes the Hand
    ''' cursor set on mouse move.
    ''' </summary>
    Private Sub ResetGridCursor(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles FolderGrid.CellMouseLeave
        FolderGrid.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' The Hand cursor appears only over the placeholder cell in column 0 or a cell reading
    ''' "Remove" in column 2. Over the header row (index -1) the cursor is left as it is.
    ''' </summary>
    Private Sub UpdateGridCursor(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles FolderGrid.CellMouseMove
        Try
            If Not e.RowIndex = -1 Then
                If e.ColumnIndex = 0 Then
                    If FolderGrid.Rows(e.RowIndex).Cells(0).Value = "Click here to add shared folder" Then
                        FolderGrid.Cursor = Cursors.Hand
                    Else
                        FolderGrid.Cursor = Cursors.Default
                    End If

                ElseIf e.ColumnIndex = 2 Then
                    If FolderGrid.Rows(e.RowIndex).Cells(2).Value = "Remove" Then
                        FolderGrid.Cursor = Cursors.Hand
                    Else
                        FolderGrid.Cursor = Cursors.Default
                    End If
                Else
                    FolderGrid.Cursor = Cursors.Default
                End If

            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmApplyCAPWizard", "grdFolderPath_CellMouseMove")
        End Try
    End Sub

    ''' <summary>
    ''' Any selection change, even one that clears the selection, enables RemoveButton; it is not
    ''' tied to NextButton.
    ''' </summary>
    Private Sub EnableNextStep(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FolderGrid.SelectionChanged
        RemoveButton.Enabled = True
    End Sub

    ''' <summary>
    ''' Returns True only when the connection opens and no row in tblApplyCAPSearchReports has this
    ''' TaskName. For example, a name stored once gives FldCount 1 and returns False. A failed open,
    ''' a closed recordset or an exception before the count also leaves the result False.
    ''' </summary>
    Private Function IsValidSearchReport(ByVal TaskName As String) As Boolean
        Dim cn As Object = Nothing
        Dim rs As Object = Nothing
        ' The function name first holds the OpenConnection result that gates the query, and is
        ' overwritten from blnIsValid at the end.
        IsValidSearchReport = False
        Dim statusFetch As Boolean = False
        Dim blnIsValid As Boolean = False
        Dim strQuery As String = String.Empty
        Try
            cn = CreateObject("ADODB.Connection")
            IsValidSearchReport = NtfsSecurityReports.ReportHelpers.OpenConnection(cn, NtfsSecurityReports.StartupModule.GObj_DataHandler.DbName("Permission Manager"))
            If IsValidSearchReport = True Then
                rs = CreateObject("ADODB.Recordset")
                Dim cmd As Object = CreateObject("ADODB.Command")
                cmd.ActiveConnection = cn
                cmd.CommandText = "Select count(*) as FldCount from [tblApplyCAPSearchReports] where [TaskName]=?"
                ' The parameter size is at least 1, so an empty name still gives a valid
                ' parameter: Len("") is 0, and Math.Max(1, 0) is 1. A Nothing name is sent as an
                ' empty string.
                cmd.Parameters.Append(cmd.CreateParameter("TaskName", 202, 1, Math.Max(1, Len(TaskName)), If(TaskName, "")))
                rs = cmd.Execute()
                ' A non-zero state means the command returned an open recordset; otherwise
                ' blnIsValid stays False.
                If rs.state Then
                    If rs("FldCount").Value = 0 Then
                        blnIsValid = True
                    ElseIf rs("FldCount").Value > 0 Then
                        blnIsValid = False
                    End If

                End If
            End If
            ' The close helpers depend on the back end. MS Access uses CloseRecordset with True
            ' and then CloseConnection, and other back ends use the Ex variants. The recordset is
            ' always closed before the connection.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                NtfsSecurityReports.ReportHelpers.CloseRecordset(rs, True)
            Else
                NtfsSecurityReports.ReportHelpers.CloseRecordsetEx(rs)
            End If
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                NtfsSecurityReports.ReportHelpers.CloseConnection(cn)
            Else
                NtfsSecurityReports.ReportHelpers.CloseDBConnectionEx(cn)
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmApplyCAPWizard", "IsValidSearchReport")
        End Try
        ' The result comes only from blnIsValid. If the count was zero and closing then throws,
        ' the function still returns True.
        IsValidSearchReport = blnIsValid
    End Function

    ''' <summary>
    ''' Every call rewrites title, icon and style on the shared ToolTipOne, so settings from an
    ''' earlier tip never carry over. The tip stays for 10000 ms next to targetControl.
    ''' </summary>
    Private Sub ShowTip(ByVal tipText As String, ByRef targetControl As IWin32Window, Optional ByVal title As String = "", Optional ByRef icon As ToolTipIcon = ToolTipIcon.None)
        With ToolTipOne
            .ToolTipTitle = title
            .ToolTipIcon = icon
            .ShowAlways = False
            .IsBalloon = False
            .BackColor = System.Drawing.Color.AliceBlue
            .Show(tipText, targetControl, 10000)
        End With
    End Sub

    ''' <summary>
    ''' This help is anchored to FolderPathTextBox, the control where a UNC path is typed.
    ''' </summary>
    Private Sub ShowAddPathTip(ByVal sender As Object, ByVal e As System.EventArgs) Handles AddSourceFolderInfoButton.Click
        ShowTip("Add source shared folder/file UNC path to the list" & vbCrLf & _
                "The share UNC path " & vbCrLf & _
                " should be in the format '\\ComputerName\SharedFolder'" & vbCrLf & vbCrLf & "Example. " & vbCrLf & _
                "\\Rd01\sample folder" & vbCrLf & "\\fennodex1\test folder" & vbCrLf, FolderPathTextBox, "Add UNC share path", ToolTipIcon.Info)
    End Sub

    Private Sub ShowProfileTip(ByVal sender As Object, ByVal e As System.EventArgs) Handles ShareProfileInfoButton.Click
        ' This tip is built by a shared helper using ToolTipTwo and anchored to ScanProfileCombo,
        ' so it does not disturb the ToolTipOne state.
        NtfsSecurityReports.ReportHelpers.ShowTipForUserProfile(ToolTipTwo, ScanProfileCombo, ScanProfileCombo)
    End Sub

    ''' <summary>
    ''' This tip is anchored to FolderGrid because the imported paths end up there as rows.
    ''' </summary>
    Private Sub ShowImportTip(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ImportInfoButton.Click
        ShowTip("The file should contain the UNC sharepath" & vbCrLf & _
                "in the format '\\ComputerName\SharedFolder' with each entry in a separate line." & vbCrLf & vbCrLf & "Example. " & vbCrLf & _
                "\\fennodex1\sample folder" & vbCrLf & "\\Rd01\test folder" & vbCrLf, FolderGrid, "Import UNC sharepaths list", ToolTipIcon.Info)
    End Sub

    ''' <summary>
    ''' Sends column 0 of every grid row, in grid order, to the analyser together with the selected
    ''' policy and the two checkbox states. It then runs Collect("CAPReport") before it creates the
    ''' report form, fills it and shows it without a dialog. CapCombo must have a selection, or
    ''' SelectedItem.ToString throws; this handler has no Try block.
    ''' </summary>
    Private Sub ShowCapReport(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExportCurrentCapButton.Click
        Dim objPermManagerReport As frmManagerReport = Nothing
        Dim objwinPermissionAnalyser As NTFSManagerAnalyser.PermissionAnalyser = Nothing
        Dim objwinPermManagerinfo As PermissionManagerinfo = Nothing
        Dim listSharedFolders As New List(Of String)
        objwinPermissionAnalyser = New NTFSManagerAnalyser.PermissionAnalyser
        objwinPermManagerinfo = New PermissionManagerinfo
        Dim i As Integer = 0
        For i = 0 To FolderGrid.Rows.Count - 1
            listSharedFolders.Add(FolderGrid.Rows(i).Cells(0).Value)
        Next
        objwinPermManagerinfo.SharedFolderList = listSharedFolders
        objwinPermManagerinfo.PolicyName = CapCombo.SelectedItem.ToString()
        ' Only Checked maps to True; Indeterminate and Unchecked both give False.
        objwinPermManagerinfo.ApplySubDirs = IIf(ApplyToSubFoldersCheck.CheckState = CheckState.Checked, True, False)
        objwinPermManagerinfo.ApplySubFiles = IIf(IncludeFilesCheck.CheckState = CheckState.Checked, True, False)
        objwinPermissionAnalyser.BRSelectionInfoObject = objwinPermManagerinfo
        objwinPermissionAnalyser.Collect("CAPReport")
        objwinPermissionAnalyser = Nothing
        objPermManagerReport = New frmManagerReport
        objPermManagerReport.FillCAPDataReportonGrid()
        objPermManagerReport.Text = "Central Access Policies Manager Report"
        objPermManagerReport.Show()
        objPermManagerReport.BringToFront()
    End Sub

    Private Sub ShowExportTip(ByVal sender As Object, ByVal e As System.EventArgs) Handles ExportInfoButton.Click
        ' Each info button anchors its own tip to itself, so the balloon appears next to the
        ' button that was clicked.
        ShowTip("This command will show and export the central access policies applied on the selected share(s)/folder(s).", ExportInfoButton, "Export Current Central Access Policies", ToolTipIcon.Info)
    End Sub

    Private Sub ShowChangeTip(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChangeInfoButton.Click
        ShowTip("This option allows the user with appropriate permissions to view and select available central access policies that can be applied to the selected share(s)/folder(s)." & vbCrLf & "Note: You must be a member of the selected shares' domain and connected to the shares from a domain-authenticated session to view Central Access Policy information.", ChangeInfoButton, "Change", ToolTipIcon.Info)
    End Sub

    ''' <summary>
    ''' Despite its name, this sets NextButton. Next needs more than one row and a selected shared
    ''' folder as reported by the helper. With a single row, Next stays disabled whatever the
    ''' selection. The And operator evaluates both sides, so the helper runs every time.
    ''' </summary>
    Private Sub UpdateRemoveButtonState()

        NextButton.Enabled = (FolderGrid.Rows.Count > 1 And NtfsSecurityReports.ReportHelpers.IsAnySharedFolderSelectedInListviewBR(FolderGrid))

    End Sub

    ''' <summary>
    ''' If the placeholder row is among the selected rows, the whole selection is cleared, including
    ''' any real share rows selected with it. Exceptions are ignored here.
    ''' </summary>
    Private Sub ClearAddPlaceholderSelection(ByVal sender As Object, ByVal e As System.EventArgs) Handles FolderGrid.SelectionChanged
        Try
            Dim blnHasClickHereToAddShareFolderRow As Boolean
            For Each row As DataGridViewRow In FolderGrid.SelectedRows
                If row.Cells(0).Value = "Click here to add shared folder" Then
                    blnHasClickHereToAddShareFolderRow = True
                End If
            Next
            If blnHasClickHereToAddShareFolderRow = True Then
                FolderGrid.ClearSelection()
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Shows the exclamation message with the application caption and returns the button the user
    ''' pressed.
    ''' </summary>
    Private Shared Function ShowCollectError() As MsgBoxResult
        Return MsgBox("Unable to collect available central access policies.", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
    End Function

    Partial Friend Class CapMappings

#Region "Public Variables"

        ''' <summary>
        ''' These shared tables belong to the class, not to an instance, so every CapMappings object
        ''' reads the same data. AceTypeNames maps entry-type codes to display names.
        ''' </summary>
        Shared AceTypeNames As New Dictionary(Of String, String)
        ''' <summary>
        ''' AceFlagNames maps inheritance and audit flag codes. Its count is also the guard that
        ''' decides whether the tables still need filling.
        ''' </summary>
        Shared AceFlagNames As New Dictionary(Of String, String)
        ''' <summary>
        ''' AccessMaskNames maps uppercase hex mask strings without a prefix to rights names.
        ''' Lookups are case-sensitive, so "1F01FF" matches and "1f01ff" does not.
        ''' </summary>
        Shared AccessMaskNames As New Dictionary(Of String, String)
        Shared GenericRightNames As New Dictionary(Of String, String)
        ''' <summary>
        ''' AccessMaskCodes holds the same hex keys as AccessMaskNames, in the same order, so the
        ''' codes can be walked from the combined masks down to the single rights.
        ''' </summary>
        Shared AccessMaskCodes As New List(Of String)
        Shared SidNames As New Dictionary(Of String, String)
        Shared _unusedRightCodes As New List(Of String)
        ''' <summary>
        ''' _selectedItems is the only list created per instance; it starts empty in each new
        ''' object.
        ''' </summary>
        Dim _selectedItems As List(Of String)
        Dim _pendingRight As String

#End Region

#Region "Constructor"
        ''' <summary>
        ''' The tables are filled only when AceFlagNames is empty, that is on first construction.
        ''' Dictionary.Add throws on a duplicate key, so a second fill would fail without this
        ''' guard.
        ''' </summary>
        Public Sub New()
            Me._selectedItems = New List(Of String)
            If AceFlagNames.Count = 0 Then
                InitializeTables()
            End If
        End Sub
#End Region

#Region "Load the Dictionary with the permission details..."
        ''' <summary>
        ''' Each table is its own namespace, so the same code can mean different things. "AU" is
        ''' System Audit in AceTypeNames but Authenticated Users in SidNames, and "WD" is Modify
        ''' Permissions in GenericRightNames but Everyone in SidNames.
        ''' </summary>
        Private Shared Sub InitializeTables()
            'Permission Types
            AceTypeNames.Add("A", "Access Allowed")
            AceTypeNames.Add("D", "Access Denied")
            AceTypeNames.Add("OA", "Object Access Allowed")
            AceTypeNames.Add("OD", "Object Access Denied")
            AceTypeNames.Add("AU", "System Audit")
            AceTypeNames.Add("AL", "System Alarm")
            AceTypeNames.Add("OU", "Object System Audit")
            AceTypeNames.Add("OL", "Object System Alarm")
            AceTypeNames.Add("SP", "Central Policy ID")
            AceTypeNames.Add("XA", "Access Allowed Callback")
            AceTypeNames.Add("XD", "Access Denied Callback")
            AceTypeNames.Add("XU", "Audit Callback")
            AceTypeNames.Add("ZA", "Access Allowed Object Callback")

            'Inheritance Segment
            AceFlagNames.Add("CI", "Container Inherit")
            AceFlagNames.Add("OI", "Object Inherit")
            AceFlagNames.Add("NP", "No Propogate")
            AceFlagNames.Add("IO", "Inheritance Only")
            AceFlagNames.Add("ID", "Inherited")
            AceFlagNames.Add("SA", "Successful Access Audit")
            AceFlagNames.Add("FA", "Failed Access Audit")

            'Access Mask
            AccessMaskCodes.Add("1F01FF")
            AccessMaskCodes.Add("301BF")
            AccessMaskCodes.Add("200A9")
            AccessMaskCodes.Add("20089")
            AccessMaskCodes.Add("116")
            AccessMaskCodes.Add("1")
            AccessMaskCodes.Add("80")
            AccessMaskCodes.Add("8")
            AccessMaskCodes.Add("20")
            AccessMaskCodes.Add("2")
            AccessMaskCodes.Add("4")
            AccessMaskCodes.Add("100")
            AccessMaskCodes.Add("10")
            AccessMaskCodes.Add("40")
            AccessMaskCodes.Add("10000")
            AccessMaskCodes.Add("20000")
            AccessMaskCodes.Add("40000")
            AccessMaskCodes.Add("80000")

            ''Mapping Simple Access Mask with the user understandable descriptive names
            AccessMaskNames.Add("1F01FF", "Full Control")
            AccessMaskNames.Add("301BF", "Modify")
            AccessMaskNames.Add("200A9", "ReadAndExecute")
            AccessMaskNames.Add("20089", "Read")
            AccessMaskNames.Add("116", "Write")
            AccessMaskNames.Add("1", "List Folder / Read Data")
            AccessMaskNames.Add("80", "Read Attributes")
            AccessMaskNames.Add("8", "Read Extended Attributes")
            AccessMaskNames.Add("20", "Traverse Folder / Execute File")
            AccessMaskNames.Add("2", "Create Files / Write Data")
            AccessMaskNames.Add("4", "Create Folders / Append Data")
            AccessMaskNames.Add("100", "Write Attributes")
            AccessMaskNames.Add("10", "Write Extended Attributes")
            AccessMaskNames.Add("40", "Delete Subfolders and Files")
            AccessMaskNames.Add("10000", "Delete")
            AccessMaskNames.Add("20000", "Read Permissions")
            AccessMaskNames.Add("40000", "Change Permissions")
            AccessMaskNames.Add("80000", "Take Ownership")

            ''Mapping advanced access mask with the user understandable descriptive
            GenericRightNames.Add("GA", "Generic All (Full Control)")
            GenericRightNames.Add("GR", "Generic Read (Read)")
            GenericRightNames.Add("GW", "Generic Write (Write)")
            GenericRightNames.Add("GX", "Generic Execute (Read and Execute)")
            GenericRightNames.Add("RC", "Read Permissions")
            GenericRightNames.Add("SD", "Delete")
            GenericRightNames.Add("WD", "Modify Permissions")
            GenericRightNames.Add("WO", "Modify Owner")

            ''Active Directory ACL access

            GenericRightNames.Add("RP", "Read All Properties")
            GenericRightNames.Add("WP", "Write All Properties")
            GenericRightNames.Add("CC", "Create All Child Objects")
            GenericRightNames.Add("DC", "Delete All Child Objects")
            GenericRightNames.Add("LC", "List Contents")
            GenericRightNames.Add("SW", "All Validated Writes")
            GenericRightNames.Add("LO", "List Object")
            GenericRightNames.Add("DT", "Delete Subtree")
            GenericRightNames.Add("CR", "All Extended Rights")

            ''Filesystem common access

            GenericRightNames.Add("FA", "File All Access (Full Control)")
            GenericRightNames.Add("FR", "File Generic Read (Read)")
            GenericRightNames.Add("FW", "File Generic Write (Write)")
            GenericRightNames.Add("FX", "File Generic Execute (Read and Execute)")
            ''Registry Settings
            GenericRightNames.Add("KA", "Key All Access")
            GenericRightNames.Add("KR", "Key Read")
            GenericRightNames.Add("KW", "Key Write")
            GenericRightNames.Add("KX", "Key Execute")
            'Dictionary to convert simple mode trustees to UIname
            SidNames.Add("AO", "Account Operators")
            SidNames.Add("RU", "Alias to allow previous Windows 2000")
            SidNames.Add("AN", "Anonymous Logon")
            SidNames.Add("AU", "Authenticated Users")
            SidNames.Add("BA", "Built-in Administrators")
            SidNames.Add("BG", "Built in Guests")
            SidNames.Add("BO", "Backup Operators")
            SidNames.Add("BU", "Built-in Users")
            SidNames.Add("CA", "Certificate Server Administrators")
            SidNames.Add("CG", "Creator Group")
            SidNames.Add("CO", "Creator Owner")
            SidNames.Add("DA", "Domain Administrators")
            SidNames.Add("DC", "Domain Computers")
            SidNames.Add("DD", "Domain Controllers")
            SidNames.Add("DG", "Domain Guests")
            SidNames.Add("DU", "Domain Users")
            SidNames.Add("EA", "Enterprise Administrators")
            SidNames.Add("ED", "Enterprise Domain Controllers")
            SidNames.Add("WD", "Everyone")
            SidNames.Add("PA", "Group Policy Administrators")
            SidNames.Add("IU", "Interactively logged-on user")
            SidNames.Add("LA", "Local Administrator")
            SidNames.Add("LG", "Local Guest")
            SidNames.Add("LS", "Local Service Account")
            SidNames.Add("SY", "Local System")
            SidNames.Add("NU", "Network Logon User")
            SidNames.Add("NO", "Network Configuration Operators")
            SidNames.Add("NS", "Network Service Account")
            SidNames.Add("PO", "Printer Operators")
            SidNames.Add("PS", "Self")
            SidNames.Add("PU", "Power Users")
            SidNames.Add("RS", "RAS Servers group")
            SidNames.Add("RD", "Terminal Server Users")
            SidNames.Add("RE", "Replicator")
            SidNames.Add("RC", "Restricted Code")
            SidNames.Add("SA", "Schema Administrators")
            SidNames.Add("SO", "Server Operators")
            SidNames.Add("SU", "Service Logon User")
        End Sub
#End Region

#Region "check selected Rights exists inside ACL list"
        ''' <summary>
        ''' Returns True when temprightslist is not already covered by a broader right in lstRights,
        ''' and False when it is covered or is a name that no case matches. For example, "Read" with
        ''' lstRights {"Modify"} gives False, and "Read" with {"Write"} gives True. Matching is
        ''' exact and case-sensitive.
        ''' </summary>
        Public Function checkselectedRightsexist(temprightslist As String, lstRights As List(Of String)) As Boolean
            Dim ActionText As String = String.Empty
            Select Case temprightslist
                ' Full Control, Delete Subfolders and Files, Change Permissions and Take Ownership
                ' are covered only by Full Control itself.
                Case "Full Control"
                    If lstRights.Contains("Full Control") = False Then
                        Return True
                    End If
                Case "Modify"
                    If lstRights.Contains("Full Control") = False Then
                        Return True
                    End If
                ' The coverage chain is Full Control, then Modify, then ReadAndExecute, then Read.
                ' Write sits under Modify.
                Case "ReadAndExecute"
                    If lstRights.Contains("Full Control") = False And lstRights.Contains("Modify") = False Then
                        Return True
                    End If
                Case "Read"
                    If lstRights.Contains("Full Control") = False And lstRights.Contains("Modify") = False And lstRights.Contains("ReadAndExecute") = False Then
                        Return True
                    End If
                Case "Write"
                    If lstRights.Contains("Full Control") = False And lstRights.Contains("Modify") = False Then
                        Return True
                    End If
                ' Traverse is covered from ReadAndExecute upward, but not by Read alone.
                Case "Traverse Folder / Execute File"
                    If lstRights.Contains("Full Control") = False And lstRights.Contains("Modify") = False And lstRights.Contains("ReadAndExecute") = False Then
                        Return True
                    End If
                ' The read-data rights and Read Permissions are covered from Read upward, so
                ' {"Read"} makes each of them return False.
                Case "List Folder / Read Data"
                    If lstRights.Contains("Full Control") = False And lstRights.Contains("Modify") = False And lstRights.Contains("ReadAndExecute") = False And lstRights.Contains("Read") = False Then
                        Return True
                    End If
                Case "Read Attributes"
                    If lstRights.Contains("Full Control") = False And lstRights.Contains("Modify") = False And lstRights.Contains("ReadAndExecute") = False And lstRights.Contains("Read") = False Then
                        Return True
                    End If
                Case "Read Extended Attributes"
                    If lstRights.Contains("Full Control") = False And lstRights.Contains("Modify") = False And lstRights.Contains("ReadAndExecute") = False And lstRights.Contains("Read") = False Then
                        Return True
                    End If
                ' The write-data rights are covered by Write, Modify or Full Control, but not by
                ' any read right.
                Case "Create Files / Write Data"
                    If lstRights.Contains("Full Control") = False And lstRights.Contains("Modify") = False And lstRights.Contains("Write") = False Then
                        Return True
                    End If
                Case "Create Folders / Append Data"
                    If lstRights.Contains("Full Control") = False And lstRights.Contains("Modify") = False And lstRights.Contains("Write") = False Then
                        Return True
                    End If
                Case "Write Attributes"
                    If lstRights.Contains("Full Control") = False And lstRights.Contains("Modify") = False And lstRights.Contains("Write") = False Then
                        Return True
                    End If
                Case "Write Extended Attributes"
                    If lstRights.Contains("Full Control") = False And lstRights.Contains("Modify") = False And lstRights.Contains("Write") = False Then
                        Return True
                    End If
                Case "Delete Subfolders and Files"
                    If lstRights.Contains("Full Control") = False Then
                        Return True
                    End If
                ' Delete is covered by Modify or Full Control, unlike Delete Subfolders and Files,
                ' which needs Full Control.
                Case "Delete"
                    If lstRights.Contains("Full Control") = False And lstRights.Contains("Modify") = False Then
                        Return True
                    End If
                Case "Read Permissions"
                    If lstRights.Contains("Full Control") = False And lstRights.Contains("Modify") = False And lstRights.Contains("ReadAndExecute") = False And lstRights.Contains("Read") = False Then
                        Return True
                    End If
                Case "Change Permissions"
                    If lstRights.Contains("Full Control") = False Then
                        Return True
                    End If
                Case "Take Ownership"
                    If lstRights.Contains("Full Control") = False Then
                        Return True
                    End If

            End Select
            ' This is reached when a known right is already covered or when the name matches no
            ' case.
            Return False
        End Function
#End Region

    End Class

End Class

End Namespace
