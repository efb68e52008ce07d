' Part of the enterprise selection form. It handles scan-profile choice, layout of the enterprise
' tree, and saving selected reports and domain hosts to the temporary schedule database. The click
' handlers and UpdateButtonStates keep the profile combo and the OK and Edit buttons in step.
' CopySelectedNodes walks the enterprise tree into tvwSelected, and CollectCheckedNodes goes into
' each domain's children. For domain reports with a profile, these two write per-domain host rows
' through ReplaceDomainHosts and set each report's scan option through SetDomainScanOptions. Along
' the way they raise the form-level flags _applyToPending and _hasCheckedNodes.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility.VB6
Imports NTFSSecurityManagementSuiteCommon

Namespace NtfsSecurityReports
    Partial Friend Class EnterpriseSelectionForm
        Inherits System.Windows.Forms.Form


        ''' <summary>
        ''' Despite its name, computerList carries a ScanProfileTypeEnum value and is passed
        ''' straight on to SetReportHostInputOption. Each node in reportsTree gets its tblSchedules
        ''' row replaced: the old rows for that STab are deleted, then a fresh row holding the
        ''' profile name, level and host input option is added.
        ''' </summary>
        Private Sub ApplyScanProfileToSelectedReports(ByRef reportsTree As Object, ByRef hostInput As NTFSSecurityManagementSuiteCommon.mVariables.ReportHostInputOptionEnum, ByRef profileName As String, ByRef computerList As NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileTypeEnum)
            ' Any runtime error is logged and control resumes at the cleanup label, so both ADO
            ' objects are still closed after a failure.
            On Error GoTo L1

            Dim i As Short
            Dim bCn3 As Object 'ADODB.Connection
            Dim bRs3 As Object 'ADODB.Recordset

            Dim mSTab As String
            Dim mSTab1 As String

            bCn3 = CreateObject("ADODB.Connection")
            bRs3 = CreateObject("ADODB.Recordset")

            ' If the TempScheduleInfo database cannot be opened, nothing is deleted or written.
            If OpenConnection(bCn3, GObj_DataHandler.DbName("TempScheduleInfo")) = True Then
                For i = 0 To reportsTree.Nodes.Count - 1
                    mSTab = reportsTree.Nodes(i).Name
                    ' RLevel is the node name up to its first hyphen, so "Report5-2" gives
                    ' "Report5", and a name without a hyphen is stored whole.
                    If mSTab.Contains("-") Then
                        mSTab1 = Mid(mSTab, 1, InStr(mSTab, "-") - 1)
                    Else
                        mSTab1 = mSTab
                    End If

                    ' The delete runs before the recordset is opened, so if the open below fails
                    ' the report is left with no schedule row at all.
                    bCn3.Execute("Delete from tblSchedules where [STab] = " & Quotes(mSTab), , adExecuteNoRecords)

                    SetReportHostInputOption(mSTab, Nothing, True, hostInput, profileName, computerList)
                    ' The WHERE 1=2 filter opens an empty recordset that only supplies the table's
                    ' columns for AddNew. It is opened and closed again on every pass through the
                    ' loop.
                    If OpenRecordSet(bRs3, "SELECT * FROM tblSchedules WHERE 1=2", bCn3, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic) = True Then
                        Call bRs3.AddNew()
                        bRs3("Src Name") = profileName
                        bRs3("RLevel") = mSTab1
                        bRs3("STab") = mSTab
                        bRs3("Host Input Option") = hostInput
                        Call bRs3.Update()
                        Call bRs3.Close()
                    End If
                Next i
            End If

L0:
            CloseConnection(bRs3)
            CloseConnection(bCn3)
            Exit Sub
L1:
            WriteToLog(Err.Number(), Err.Description(), "NTFSSecurityManagementSuite-Main-frmEnterprise", "ApplyScanProfileToSelectedReports")
            Resume L0
        End Sub

        ''' <summary>
        ''' Returns False when any report node's text is exactly "Domains-Trust" and shows one
        ''' message per such node. When applyProfile is False it exits at once and returns the
        ''' default False, so callers get False in that case too.
        ''' </summary>
        Private Function CanApplyProfileToNodes(ByRef reportsTree As Object, ByRef applyProfile As Boolean) As Boolean
            Dim i As Short
            Dim bFlg As Boolean = True

            If applyProfile = False Then Exit Function

            For i = 0 To reportsTree.Nodes.Count - 1
                If reportsTree.Nodes(i).text = "Domains-Trust" Then
                    Call MsgBox("A Scan Profile cannot be applied to " & Quotes(reportsTree.Nodes(i).Text) & " report.", MsgBoxStyle.Information, GStr_MsgCap)
                    bFlg = False
                End If
            Next i
            CanApplyProfileToNodes = bFlg
        End Function

        ''' <summary>
        ''' Option 0 always enables OK. Option 1 enables OK and Edit only when the selected combo
        ''' entry's item data is not -1, which is the marker for a non-profile entry. With an empty
        ''' combo the buttons keep their current state.
        ''' </summary>
        Private Sub UpdateButtonStates()
            If optScanOption0.Checked = True Then
                cmdOK.Enabled = True
            ElseIf optScanOption1.Checked = True Then
                If cboScanProfiles.Items.Count > 0 Then
                    If Support.GetItemData(cboScanProfiles, cboScanProfiles.SelectedIndex) = -1 Then
                        cmdOK.Enabled = False
                        cmdEditProfile.Enabled = False
                    Else
                        cmdOK.Enabled = True
                        cmdEditProfile.Enabled = True
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' The profile dialog opens only for a real selected profile, meaning item data other than
        ''' -1, and in edit-existing mode. Focus returns to the Edit button only when it is both
        ''' enabled and visible.
        ''' </summary>
        Private Sub EditProfileClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEditProfile.Click
            Dim mSelectedProfile As String = ""
            Dim mNewScanProfileName As String

            mNewScanProfileName = ""

            If cboScanProfiles.Items.Count > 0 Then
                If cboScanProfiles.SelectedIndex >= 0 Then
                    If Support.GetItemData(cboScanProfiles, cboScanProfiles.SelectedIndex) <> -1 Then
                        mSelectedProfile = Support.GetItemString(cboScanProfiles, cboScanProfiles.SelectedIndex)
                        InvokeScanProfileDialog(cboScanProfiles, mSelectedProfile, NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileCreationDispositionEnum.spDispositionEditExisting, mNewScanProfileName, 1)
                    End If
                End If
            End If
            If cmdEditProfile.Enabled = True And cmdEditProfile.Visible = True Then cmdEditProfile.Focus()
        End Sub

        ''' <summary>
        ''' Unlike editing, the dialog always opens here in create-new mode. The current real
        ''' profile, or an empty string if there is none, is passed as the starting selection.
        ''' </summary>
        Private Sub NewProfileClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNewProfile.Click
            Dim mSelectedProfile As String
            Dim mNewScanProfileName As String

            mSelectedProfile = ""
            mNewScanProfileName = ""
            If cboScanProfiles.Items.Count > 0 Then
                If cboScanProfiles.SelectedIndex >= 0 Then
                    If Support.GetItemData(cboScanProfiles, cboScanProfiles.SelectedIndex) <> -1 Then
                        mSelectedProfile = Support.GetItemString(cboScanProfiles, cboScanProfiles.SelectedIndex)
                    End If
                End If
            End If
            Call InvokeScanProfileDialog(cboScanProfiles, mSelectedProfile, NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileCreationDispositionEnum.spDispositionCreateNew, mNewScanProfileName, 1)
        End Sub

        ''' <summary>
        ''' resetLayout is not read. When scan options are hidden, the tree moves up to where the
        ''' option buttons sit. It is then sized to leave a 100-twip gap above FraSeparator and a
        ''' right margin equal to its 100-twip left offset, with each pixel value converted to twips
        ''' and back.
        ''' </summary>
        Private Sub LayoutEnterpriseTree(ByVal resetLayout As Boolean, ByVal showScanOptions As Boolean)
            If showScanOptions = False Then
                cmdEditProfile.Visible = False
                cboScanProfiles.Visible = False
                cmdNewProfile.Visible = False
                optScanOption1.Visible = False
                optScanOption0.Visible = False
                tvwEnterprise.Left = Support.TwipsToPixelsX(100)
                tvwEnterprise.Top = optScanOption0.Top
                tvwEnterprise.Height = Support.TwipsToPixelsY(Support.PixelsToTwipsY(FraSeparator.Top) - (Support.PixelsToTwipsY(tvwEnterprise.Top) + 100))
                tvwEnterprise.Width = Support.TwipsToPixelsX(Support.PixelsToTwipsX(Me.ClientRectangle.Width) - (Support.PixelsToTwipsX(tvwEnterprise.Left) + 100))
            End If
        End Sub

        ''' <summary>
        ''' The special layout applies only outside operation mode, for the four listed report IDs
        ''' at step 2. It hides the scan controls, moves addstrip to the options' top edge and
        ''' places the tree directly under addstrip. The Apply To button is hidden for search
        ''' reports whether or not applyReportMode is set.
        ''' </summary>
        Private Sub ApplyReportModeLayout(ByVal resetLayout As Boolean, ByVal showScanOptions As Boolean, ByVal applyReportMode As Boolean)
            If applyReportMode = True Then
                If gobjReportInfo.OperationMode = False Then
                    If (gobjReportInfo.ReportID = "Report222" Or gobjReportInfo.ReportID = "Report223" Or gobjReportInfo.ReportID = "Report224" Or gobjReportInfo.ReportID = "Report225") And gobjReportInfo.Currentstep = 2 Then
                        optScanOption0.Visible = False
                        optScanOption1.Visible = False
                        cboScanProfiles.Visible = False
                        cmdNewProfile.Visible = False
                        cmdEditProfile.Visible = False
                        tvwEnterprise.Left = Support.TwipsToPixelsX(100)
                        addstrip.Top = optScanOption0.Top
                        tvwEnterprise.Top = addstrip.Bottom
                        tvwEnterprise.Height = Support.TwipsToPixelsY(Support.PixelsToTwipsY(FraSeparator.Top) - (Support.PixelsToTwipsY(tvwEnterprise.Top) + 100))
                        tvwEnterprise.Width = Support.TwipsToPixelsX(Support.PixelsToTwipsX(Me.ClientRectangle.Width) - (Support.PixelsToTwipsX(tvwEnterprise.Left) + 100))
                    End If
                End If
            End If
            If gobjReportInfo.IsSearchReport = True Then
                cmdApplyTo.Visible = False
            End If
        End Sub

        Private Sub OnScanOptionChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboScanProfiles.SelectedIndexChanged
            UpdateButtonStates()
        End Sub

        ''' <summary>
        ''' The form's apply-to tree and the report's source tree are handed to frmApplyTo before it
        ''' is shown modally, so the dialog works on these same TreeView objects.
        ''' </summary>
        Private Sub ApplyToClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdApplyTo.Click
            My.Forms.frmApplyTo.gApplyToReportsTree = tvwApplyToReports
            My.Forms.frmApplyTo.gSourceTree = gobjReportInfo.ReportsTreeview
            My.Forms.frmApplyTo.ShowDialog()
        End Sub

        Private Sub CancelClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
            Me.Close()
        End Sub

        ''' <summary>
        ''' tvwSelected is rebuilt from scratch by walking the top-level nodes of sourceTree from
        ''' its first node, which must exist. The branch taken depends on the report kind: domain
        ''' reports, multi-server selection (-1), or a single selected node.
        ''' </summary>
        Private Sub CopySelectedNodes(ByRef sourceTree As Object, ByRef applyProfile As Boolean)
            Dim bNode As System.Windows.Forms.TreeNode

            tvwSelected.Nodes.Clear()
            bNode = sourceTree.Nodes(0)

            If gobjReportInfo.IsDomainReport Then
                While Not (bNode Is Nothing)
                    ' A checked domain is added whole and gets scan option 0 on every report. An
                    ' unchecked domain is searched for checked hosts, which leads to scan option 1
                    ' and an explicit host list.
                    If applyProfile = True Then
                        If bNode.Checked = True Then
                            _applyToPending = True
                            tvwSelected.Nodes.Add(bNode.Name, bNode.Text)
                            Call SetDomainScanOptions(tvwApplyToReports, (bNode.Text), 0)
                        Else
                            Call CollectCheckedNodes(bNode, applyProfile)
                        End If
                    Else
                        If bNode.Checked = True Then
                            tvwSelected.Nodes.Add(bNode.Name, bNode.Text)
                        End If
                    End If
                    bNode = bNode.NextNode
                End While
            ElseIf gobjReportInfo.MaximumServerSelection = -1 Then
                While Not (bNode Is Nothing)
                    If bNode.Checked = True Then
                        ' A checked node whose first child carries the "torch" image key is filled
                        ' with computers and its children are checked to match before they are
                        ' collected. Unchecked nodes are searched only when they already hold real
                        ' children.
                        If bNode.GetNodeCount(False) > 0 Then
                            If (bNode.FirstNode.ImageKey = "torch") Then
                                FillTreeWithComputersForEnterPrise(tvwEnterprise, bNode, False, "unchecked", "", True)
                                SetChildNodes(bNode, bNode.Checked)
                            End If
                        End If
                        Call CollectCheckedNodes(bNode, applyProfile)
                    Else
                        If ((bNode.GetNodeCount(False) > 0)) Then
                            If (bNode.FirstNode.ImageKey <> "torch") Then
                                Call CollectCheckedNodes(bNode, applyProfile)
                            End If
                        End If
                    End If
                    bNode = bNode.NextNode
                End While
            Else
                ' The single-selection path assumes the enterprise tree has a selected node.
                tvwSelected.Nodes.Add(tvwEnterprise.SelectedNode.Name, tvwEnterprise.SelectedNode.Text)
            End If
        End Sub

        ''' <summary>
        ''' scanOption is applied for the domain on every report node except "Domains-Trust", which
        ''' CanApplyProfileToNodes also refuses.
        ''' </summary>
        Private Sub SetDomainScanOptions(ByRef reportsTree As Object, ByRef domainName As String, ByRef scanOption As Short)
            Dim i As Short
            Dim bTmp As String

            For i = 0 To reportsTree.Nodes.Count - 1
                bTmp = reportsTree.Nodes(i).Name
                If bTmp <> "Domains-Trust" Then
                    SetDomainScanOption(domainName, scanOption, bTmp, "", True)
                End If
            Next i
        End Sub

        ''' <summary>
        ''' A child counts as selected if it is checked or shows the "checked1" image. Every
        ''' selected child's name goes into xColl, but for domain reports with a profile only the
        ''' first selected child is added to tvwSelected.
        ''' </summary>
        Private Sub CollectCheckedNodes(ByRef parentNode As System.Windows.Forms.TreeNode, ByRef applyProfile As Boolean)
            Dim xNode As System.Windows.Forms.TreeNode
            Dim xColl As New Collection
            Dim mAdded As Boolean

            xNode = parentNode.FirstNode
            mAdded = False
            While Not (xNode Is Nothing)
                If xNode.Checked = True Or xNode.ImageKey = "checked1" Then
                    _hasCheckedNodes = True
                    If gobjReportInfo.IsDomainReport And applyProfile = True Then
                        If mAdded = False Then
                            tvwSelected.Nodes.Add(xNode.Name, xNode.Text)
                            mAdded = True
                        End If
                    Else
                        tvwSelected.Nodes.Add(xNode.Name, xNode.Text)
                    End If
                    ' Everything up to and including the first backslash is stripped, so
                    ' "DOM\HOST1" gives "HOST1". A name without a backslash makes InStr return 0
                    ' and is kept whole.
                    xColl.Add(Mid(xNode.Name, InStr(xNode.Name, "\") + 1))
                End If
                xNode = xNode.NextNode()
            End While

            ' The host list is written only when at least one child was selected. Otherwise the
            ' domain's stored hosts and scan options stay as they were.
            If applyProfile = True And gobjReportInfo.IsDomainReport = True And xColl.Count > 0 Then
                Call ReplaceDomainHosts((parentNode.Text), xColl)
                Call SetDomainScanOptions(tvwApplyToReports, (parentNode.Text), 1)
            End If
        End Sub

        ''' <summary>
        ''' The backend setting picks how the connection and recordset are opened: ADO objects made
        ''' here for Access, or the Ex helpers for SQL Server. Any other backend value leaves the
        ''' connection unopened, so the method does nothing.
        ''' </summary>
        Private Sub ReplaceDomainHosts(ByRef domainName As String, ByRef hostNames As Collection)
            Dim bConnection As Object = Nothing
            Dim bRecordset As Object = Nothing
            Dim mConnectionOpen As Boolean
            Dim bRs3 As Boolean = False
            Dim resName As String = String.Empty

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                bConnection = CreateObject("ADODB.Connection")
                mConnectionOpen = OpenConnection(bConnection, GObj_DataHandler.DbName("TempScheduleInfo"))
                If mConnectionOpen Then
                    bRecordset = CreateObject("ADODB.Recordset")
                    bRs3 = OpenRecordSet(bRecordset, "Select * from tblDomainSummaryHostsList where 1=2", bConnection, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic)
                End If
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                mConnectionOpen = OpenDBConnectionEx(bConnection, GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
                ' resName stays empty on the Access path, and the table name in the delete below
                ' is built from GetSQLTablesName plus resName for both backends.
                resName = GObj_DataHandler.GetTableResName("TempScheduleInfo")
                If mConnectionOpen Then
                    bRs3 = OpenRecordsetEx(bConnection, bRecordset, "Select * from [" & ADConnectionManager.GetSQLTablesName() & resName & "tblDomainSummaryHostsList] where 1=2")
                End If
            End If

            If mConnectionOpen = True Then
                ' Existing rows for the domain are deleted even if the insert recordset failed to
                ' open, which leaves the domain with no host rows.
                bConnection.Execute("Delete from [" & ADConnectionManager.GetSQLTablesName() & resName & "tblDomainSummaryHostsList] where [Domain Name] = " & Quotes(domainName), , adExecuteNoRecords)
                If bRs3 = True Then
                    ' Each host name is taken from item 1, since Collection is 1-based, and then
                    ' removed. The caller's collection is therefore empty when this returns.
                    While hostNames.Count <> 0
                        bRecordset.AddNew()
                        bRecordset("Domain Name") = domainName
                        bRecordset("Host Name") = hostNames.Item(1)
                        bRecordset.Update()
                        hostNames.Remove(1)
                    End While

                    ' The recordset and the connection are each closed with the helper that
                    ' matches the backend used to open them.
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(bRecordset, True)
                    Else
                        CloseRecordsetEx(bRecordset)
                    End If

                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(bConnection)
                Else
                    CloseDBConnectionEx(bConnection)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Follows the same open, delete and close sequence as ReplaceDomainHosts. It writes one
        ''' row with an empty Host Name for each entry in hostNames, so the entries' values are
        ''' never used, only their count. The list is emptied from index 0 as rows are added, so the
        ''' caller's list is cleared.
        ''' </summary>
        Private Sub ReplaceDomainWithEmptyHost(ByRef domainName As String, ByRef hostNames As List(Of String))
            Dim bConnection As Object = Nothing
            Dim bRecordset As Object = Nothing
            Dim mConnectionOpen As Boolean
            Dim bRs3 As Boolean = False
            Dim resName As String = String.Empty

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                bConnection = CreateObject("ADODB.Connection")
                mConnectionOpen = OpenConnection(bConnection, GObj_DataHandler.DbName("TempScheduleInfo"))
                If mConnectionOpen Then
                    bRecordset = CreateObject("ADODB.Recordset")
                    bRs3 = OpenRecordSet(bRecordset, "Select * from tblDomainSummaryHostsList where 1=2", bConnection, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic)
                End If
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                mConnectionOpen = OpenDBConnectionEx(bConnection, GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
                resName = GObj_DataHandler.GetTableResName("TempScheduleInfo")
                If mConnectionOpen Then
                    bRs3 = OpenRecordsetEx(bConnection, bRecordset, "Select * from [" & ADConnectionManager.GetSQLTablesName() & resName & "tblDomainSummaryHostsList] where 1=2")
                End If
            End If

            If mConnectionOpen = True Then
                bConnection.Execute("Delete from [" & ADConnectionManager.GetSQLTablesName() & resName & "tblDomainSummaryHostsList] where [Domain Name] = " & Quotes(domainName), , adExecuteNoRecords)
                If bRs3 = True Then
                    While hostNames.Count <> 0
                        bRecordset.AddNew()
                        bRecordset("Domain Name") = domainName
                        bRecordset("Host Name") = ""
                        bRecordset.Update()
                        hostNames.RemoveAt(0)
                    End While

                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(bRecordset, True)
                    Else
                        CloseRecordsetEx(bRecordset)
                    End If

                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(bConnection)
                Else
                    CloseDBConnectionEx(bConnection)
                End If
            End If
        End Sub

    End Class
End Namespace
