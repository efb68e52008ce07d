' Loads, saves and summarises the settings of a central access policy task, and fetches policies
' and rule details from a domain controller. A task's shared folders are read from the Access or
' SQL Server back end into the folder grid. A task's name, description, type and profile are
' written back as a single replacement row. Policy collection runs as the named process
' "CollectCAP", which the ProcessStart handler dispatches by name. Both
' CollectAvailableCentralPolicy and LoadCapDetails resolve a domain controller from the first grid
' row into AssignedDomainController before querying _dacClient.
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports System.DirectoryServices
Imports System.IO
Imports NTFSSecurityManagementSuiteCommon
Imports System.ServiceProcess
Imports NtfsSecurityReports
Imports System.Security.Principal
Imports System.Security.AccessControl
Imports Pelvera.Windows.Application.UI
Imports Pelvera.DirectoryServices
Imports Pelvera.Windows.Management

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmApplyCAP
    Inherits System.Windows.Forms.Form

#Region "Declaration"

    ''' <summary>
    ''' Domain controller host name filled in by GetDCName, with any backslash pairs stripped and
    ''' trimmed; later _dacClient calls are made against it.
    ''' </summary>
    Public Property AssignedDomainController As String

#End Region

#Region "Loading Profile Summary"

    ''' <summary>
    ''' Fills objgrid with the folders stored for taskName and sets both checkboxes from the stored
    ''' flags. Because every record overwrites the checkboxes, the last record read decides their
    ''' final state. Under On Error Resume Next a failing step is skipped and the loop moves on, so
    ''' a missing column or key does not stop the load.
    ''' </summary>
    Private Sub PopulateSharedFolders(ByRef objgrid As DataGridView, ByRef Loadstatuscheckbox As CheckBox, ByRef IncludeFilescheckbox As CheckBox, ByRef taskName As String, ByRef mCollection As Collection)
        On Error Resume Next
        Dim isEndOfFile As Boolean
        Dim includeSubFolders As Boolean
        Dim connection, recordset As Object
        Dim isRecordsetOpened As Boolean = False
        Dim isConnected As Boolean = False
        Dim sqlQuery, folderPath, domainName As String
        Dim includeFiles As Boolean
        Dim myParentFolder As String = String.Empty
        Dim det As SharedFolderInfo
        Dim rowindex As Integer
        Dim gridHandle As IntPtr
        Cursor.Current = Cursors.WaitCursor
        'Load Share details

        gridHandle = objgrid.Handle
        ' Suspends repainting of the grid while rows are added; the matching LockWindowUpdate(0)
        ' at the end releases it.
        ReportHelpers.LockWindowUpdate(gridHandle.ToInt32)
        ' Resets the once-per-load guard so the evaluation limit message can appear again on this
        ' call.
        Me._evalLimitShown = False
        ' _isApplyToSubfolders is used below only as the switch for the five-row evaluation cap.
        If gFennodexEvalType = FENNODEXEvalType.Evaluation Then
            Me._isApplyToSubfolders = True
        Else
            Me._isApplyToSubfolders = False
        End If

        ' The connection is opened only for the Access and SQL Server back ends. With any other
        ' back end, isConnected stays False and the grid is left unchanged.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            connection = CreateObject("ADODB.Connection")
            isConnected = mGlob.OpenConnection(connection, GObj_DataHandler.DbName("Permission Manager"))
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            isConnected = mGlob.OpenDBConnectionEx(connection, GObj_DataHandler.SingleSQLDbName("Permission Manager"))
            ' On SQL Server the tables carry a prefix taken from the resource name, and it is
            ' prepended to the table name in the query below.
            myParentFolder = GObj_DataHandler.GetTableResName("Permission Manager")
        End If


        If isConnected Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                recordset = CreateObject("ADODB.Recordset")
                sqlQuery = "Select * from [tblApplyCAPSharedFoldersList] where [TaskName] = " & mGlob.Quotes(taskName)
                isRecordsetOpened = mGlob.OpenRecordSet(recordset, sqlQuery, connection, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockReadOnly)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                sqlQuery = "Select * from [" & myParentFolder & "tblApplyCAPSharedFoldersList] where [TaskName] = " & mGlob.Quotes(taskName)
                isRecordsetOpened = OpenRecordsetEx(connection, recordset, sqlQuery)
            End If


            ' Rows are read forward-only and read-only, in the order the back end returns them.
            If isRecordsetOpened Then
                isEndOfFile = recordset.EOF
                Do While Not recordset.EOF
                    folderPath = CStr(recordset("Folder Path").Value)
                    domainName = CStr(recordset("DomainName").Value)
                    ' A flag counts as set only for the exact text "Y"; any other value, including
                    ' lower-case "y", reads as False.
                    includeSubFolders = CBool(IIf(recordset("Include subFolders").Value = "Y", True, False))
                    includeFiles = CBool(IIf(recordset("Include Files").Value = "Y", True, False))

                    If includeSubFolders Then
                        Loadstatuscheckbox.Checked = True
                    Else
                        Loadstatuscheckbox.Checked = False
                    End If
                    If includeFiles Then
                        IncludeFilescheckbox.Checked = True
                    Else
                        IncludeFilescheckbox.Checked = False
                    End If
                    ' Clears any earlier error so that a failure in the collection lookup can be
                    ' told apart from older errors.
                    Err.Clear()
                    ' Looks the folder up by its lower-cased path, so the keys in mCollection are
                    ' expected in lower case.
                    det = mCollection.Item(LCase(folderPath))
                    ' Paths are stored lower-cased in column 0. Column 2 is styled as a blue
                    ' underlined "Remove" link.
                    If Not Me._isApplyToSubfolders Then
                        rowindex = objgrid.Rows.Add()
                        objgrid.Rows(rowindex).Cells(0).Value = LCase(folderPath)
                        objgrid.Rows(rowindex).Cells(1).Value = domainName
                        objgrid.Rows(rowindex).Cells(2).Value = "Remove"
                        objgrid.Rows(rowindex).Cells(2).Style.ForeColor = Color.Blue
                        objgrid.Rows(rowindex).Cells(2).Style.Font = New Font("Arial", 8, FontStyle.Underline)
                    Else
                        ' The row count is checked before each add, so at most five rows are kept.
                        ' For example, with four rows already present, one more is added and every
                        ' later record is skipped.
                        If objgrid.Rows.Count < 5 Then
                            rowindex = objgrid.Rows.Add()
                            objgrid.Rows(rowindex).Cells(0).Value = LCase(folderPath)
                            objgrid.Rows(rowindex).Cells(1).Value = domainName
                            objgrid.Rows(rowindex).Cells(2).Value = "Remove"
                            objgrid.Rows(rowindex).Cells(2).Style.ForeColor = Color.Blue
                            objgrid.Rows(rowindex).Cells(2).Style.Font = New Font("Arial", 8, FontStyle.Underline)
                        Else
                            ' The limit message is shown once per load, however many records go
                            ' over the limit.
                            If Not Me._evalLimitShown Then
                                Me._evalLimitShown = True
                                MsgBox("The Evaluation version only allows to use 5 shared folders", MsgBoxStyle.OkOnly, GStr_MsgCap)
                            End If
                        End If

                    End If
                    recordset.MoveNext()
                Loop

                ' The recordset and connection are closed with the helper that matches the back
                ' end that opened them.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    mGlob.CloseRecordset(recordset)
                Else
                    Call ReportHelpers.CloseRecordsetEx(recordset)

                End If
            End If
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                mGlob.CloseConnection(connection)
            Else
                Call mGlob.CloseDBConnectionEx(connection)
            End If
        End If

        ' Passing 0 releases the repaint lock taken on the grid at the start.
        ReportHelpers.LockWindowUpdate(0)
        Cursor.Current = Cursors.Default
    End Sub
#End Region

#Region "Save Summary details"
    ''' <summary>
    ''' Replaces the stored report row for capName: existing rows with that TaskName are deleted
    ''' first, then exactly one new row is added. Errors are caught and logged, so a failed save
    ''' does not reach the caller.
    ''' </summary>
    Private Sub SaveReportDetails(ByVal capName As String, ByVal description As String, ByVal reportType As String, ByVal ShareProfile As String)

        Dim connection As Object = Nothing
        Dim recordset As Object = Nothing
        Dim isConnected As Boolean
        Dim isRecordsetOpened As Boolean = False
        Try

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                ' The delete runs before the connection below is opened. If the insert then fails,
                ' the task has no stored row at all.
                Call ReportHelpers.DeleteTableRows("tblApplyCAPSearchReports", GObj_DataHandler.DbName("Permission Manager"), "[TaskName] = " & mGlob.Quotes(capName))


                connection = CreateObject("ADODB.Connection")
                isConnected = mGlob.OpenConnection(connection, GObj_DataHandler.DbName("Permission Manager"))
            Else
                ' The SQL Server branch uses a fixed "PermissionManager" table prefix and does not
                ' look it up the way PopulateSharedFolders does.
                Call ReportHelpers.ZapSQLTable("[PermissionManagertblApplyCAPSearchReports]", GObj_DataHandler.SingleSQLDbName("Permission Manager"), "[TaskName] = " & mGlob.Quotes(capName))
                isConnected = mGlob.OpenDBConnectionEx(connection, GObj_DataHandler.SingleSQLDbName("Permission Manager"))
            End If

            If isConnected Then

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                    recordset = CreateObject("ADODB.Recordset")
                    ' The condition "where 1=2" matches no rows, so the recordset opens empty with
                    ' only the table's columns, ready for AddNew.
                    isRecordsetOpened = mGlob.OpenRecordSet(recordset, "Select * from [tblApplyCAPSearchReports] where 1=2", connection, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic)
                Else
                    isRecordsetOpened = OpenRecordsetEx(connection, recordset, "Select * from [PermissionManagertblApplyCAPSearchReports] where 1=2")
                End If

                If isRecordsetOpened Then
                    Err.Clear()


                    If Err.Number = 0 Then

                        ' Adds one row with the four values below, and Update commits it.
                        recordset.AddNew()

                        recordset("TaskName") = capName
                        recordset("Description") = description
                        recordset("TYPE") = reportType
                        recordset("ShareProfile") = ShareProfile

                        recordset.Update()
                    End If

                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                        mGlob.CloseRecordset(recordset)
                    Else
                        Call ReportHelpers.CloseRecordsetEx(recordset)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                    mGlob.CloseConnection(connection)
                Else
                    Call mGlob.CloseDBConnectionEx(connection)
                End If

            End If
        Catch ex As Exception
            ' Inside the Catch, the Err object carries the number and description of the caught
            ' exception.
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmApplyCAPWizard", "SaveReportDetails")
        End Try
    End Sub
#End Region

#Region "Summary"


    ''' <summary>
    ''' Rebuilds SummaryTextBox from the current grid, policy combo and option checkboxes: bold
    ''' headings, each followed by plain-text values.
    ''' </summary>
    Private Sub LoadSelectionSummary()
        Try
            Dim filepath As String
            Dim row, column As Integer
            Dim mysubfolder, myfile As String
            Dim folder As String
            Dim file As String
            row = 0
            column = 0
            mysubfolder = Nothing
            myfile = Nothing
            file = Nothing
            folder = Nothing
            Me.SummaryTextBox.Clear()
            MakeBold(vbCrLf, Me.SummaryTextBox)
            MakeBold("Shared folder(s)/file(s):" & vbCrLf, Me.SummaryTextBox)
            ' With more than one row, every row except the placeholder is listed, numbered by its
            ' zero-based grid index. For example, rows [path A, placeholder] give "0. path A".
            ' With a single row, the path is written without a number.
            If Me.FolderGrid.Rows.Count > 1 Then
                For row = 0 To Me.FolderGrid.Rows.Count - 1
                    If Not Me.FolderGrid.Rows(row).Cells(0).Value = "Click here to add shared folder" Then
                        filepath = Me.FolderGrid.Rows(row).Cells(0).Value
                        MakeNormal(row & "." & Space(1) & filepath & vbCrLf, Me.SummaryTextBox)
                    End If
                Next
            ElseIf Not Me.FolderGrid.Rows(row).Cells(0).Value = "Click here to add shared folder" Then

                filepath = Me.FolderGrid.Rows(0).Cells(0).Value
                MakeNormal(Space(1) & filepath & vbCrLf, Me.SummaryTextBox)
            End If


            MakeBold(vbCrLf, Me.SummaryTextBox)
            MakeBold("Central Access Policy Name:" & vbCrLf, Me.SummaryTextBox)
            MakeNormal(Space(1) & Me.CapCombo.Text & vbCrLf, Me.SummaryTextBox)
            ' The options heading is written only when at least one of the two checkboxes is
            ' ticked.
            If Me.ApplyToSubFoldersCheck.Checked Or Me.IncludeFilesCheck.Checked Then
                MakeBold(vbCrLf, Me.SummaryTextBox)
                MakeBold("Selected Options:" & vbCrLf, Me.SummaryTextBox)
                If Me.ApplyToSubFoldersCheck.Checked Then
                    MakeNormal(Space(1) & Me.ApplyToSubFoldersCheck.Text & vbCrLf, Me.SummaryTextBox)
                End If

                If Me.IncludeFilesCheck.Checked Then
                    MakeNormal(Space(1) & Me.IncludeFilesCheck.Text & vbCrLf, Me.SummaryTextBox)
                End If
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmApplyCAPWizard", "LoadSelectionSummary")
        End Try
    End Sub
#End Region

#Region "Collect Available Central policy"
    ''' <summary>
    ''' Fills CapCombo with the applicable central access policies from the domain controller
    ''' resolved for the first grid row. It also refreshes _availableCaps and _applicableCaps, which
    ''' it clears first.
    ''' </summary>
    Private Sub CollectAvailableCentralPolicy()
        Dim Xlapp As Object
        Dim policies As List(Of String)
        Dim strcaps As String
        Dim caparry() As String
        Try

            policies = New List(Of String)
            _availableCaps.Clear()
            _applicableCaps.Clear()
            Me.CapCombo.Items.Clear()
            objStatusUpdater.OnProcessStatusUpdate("Collecting Available Central Access Policies...")
            ' Only the first grid row is used: column 0 holds the UNC path and column 1 the
            ' domain.
            Call GetComputerNameFromUncPath(Me.FolderGrid.Rows(0).Cells(0).Value, _computerName)
            ' Late-bound COM object, created by ProgID, that resolves the domain controller into
            ' AssignedDomainController.
            Xlapp = CreateObject("NTFSSecAuditorRPT.ARKStandardReports")
            Xlapp.WndHandle = 0
            Xlapp.GetDCName(FolderGrid.Rows(0).Cells(1).Value, FolderGrid.Rows(0).Cells(0).Value, AssignedDomainController)

            Xlapp = Nothing


            ' Removes every "\\" pair and trims the result; for example, "\\DC01 " becomes "DC01".
            AssignedDomainController = AssignedDomainController.Replace("\\", "").Trim
            _availableCaps = _dacClient.GetallavailableCAP(AssignedDomainController)
            _applicableCaps = _dacClient.GetallapplicableCAP(AssignedDomainController)
            For Each strcaps In _applicableCaps
                ' Each applicable entry is a "#"-separated string. Only the text before the first
                ' "#" is shown; for example, "Finance#x" adds "Finance".
                caparry = Split(strcaps, "#")
                Me.CapCombo.Items.Add(caparry(0))
            Next
            ' After a successful collection the link is disabled and the combo enabled. On failure
            ' both keep their previous state.
            Me.ChangeLink.Enabled = False
            Me.CapCombo.Enabled = True
        Catch ex As Exception
            Dim errorInfo As New ErrorDialog
            errorInfo.Error = ex

            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmApplyCAPWizard", "CollectAvailableCentralPolicy")
            ' The error is matched on its whole message, ignoring case. Only "Access is denied"
            ' gets the detailed error dialog; every other error shows ShowCollectError. Both are
            ' shown on the form's thread through Invoke.
            If String.Equals(errorInfo.Error.Message.ToString(), "Access is denied", StringComparison.InvariantCultureIgnoreCase) Then
                Me.Invoke(New ResultDelegate(Of MsgBoxResult)(AddressOf errorInfo.ShowError))
            Else
                Me.Invoke(New ResultDelegate(Of MsgBoxResult)(AddressOf ShowCollectError))
            End If
        End Try

    End Sub
#End Region

#Region "Statusbar"

    ''' <summary>
    ''' Starts the "CollectCAP" process, whose ProcessStart handler calls
    ''' CollectAvailableCentralPolicy.
    ''' </summary>
    Private Sub OnCollectPoliciesLinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles ChangeLink.LinkClicked
        Try
            'Starts collecting available central Policies
            objStatusUpdater.StartProcess(Nothing, "CollectCAP", Nothing)
            ' The first policy is selected only when the combo holds more than one item. With
            ' exactly one item, nothing is selected here.
            If Me.CapCombo.Items.Count > 1 Then
                Me.CapCombo.SelectedItem = Me.CapCombo.Items(0)
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmApplyCAPWizard", "StartProcess")
        End Try
    End Sub

    ''' <summary>
    ''' Runs the work for a named process started through objStatusUpdater. Names that match no case
    ''' are ignored, apart from switching the progress bar to marquee style.
    ''' </summary>
    Private Sub OnProcessStarted(ByVal sender As Object, ByVal e As Pelvera.Windows.Application.UI.ProcessStartEventArgs) Handles objStatusUpdater.ProcessStart

        Me.objStatusUpdater.MarqueeStyle = True
        Select Case e.ProcessName
            Case "CollectCAP"
                Call CollectAvailableCentralPolicy()
            Case "AddProfileShares"
                AddSharesFromProfile(FolderGrid, _shareDomains)
            Case "CollectSelectedShares"
                ' Creates _pendingFolders on first use, so the Count check below never runs on
                ' Nothing.
                If IsNothing(_pendingFolders) Then
                    _pendingFolders = New Collection
                End If
                objStatusUpdater.OnProcessStatusUpdate("Loading shares....")
                ' The last argument is True only when no folders are pending.
                CollectSelectedShares(_collectedTreeView, False, IIf(_pendingFolders.Count = 0, True, False))

        End Select
    End Sub

#End Region

#Region "Central Policy Rules"
    ''' <summary>
    ''' Empties the rule details panes when a node of the rules tree is collapsed.
    ''' </summary>
    Private Sub ClearCapDetails(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles RulesTree.AfterCollapse
        Me.CapList.Items.Clear()
        Me.AppliesToTextBox.Clear()
        Me.DescriptionTextBox.Clear()

    End Sub

    ''' <summary>
    ''' Shows the conditions and descriptions of the selected rule when the chosen node's ImageKey
    ''' is "Rule". Any other node clears the panes. Errors are logged under the name
    ''' "GetCARDetails".
    ''' </summary>
    Private Sub LoadCapDetails(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles RulesTree.AfterSelect
        Dim Xlapp As Object
        Dim condition As String
        Dim description As String
        Try
            Cursor.Current = Cursors.WaitCursor
            ' The joined texts and lists are reset first, so nothing from the previous rule
            ' remains if a later call fails.
            _conditionsText = String.Empty
            _descriptionsText = String.Empty
            Me.CapList.Items.Clear()
            Me._capConditions.Clear()
            Me._capDescriptions.Clear()
            If Me.RulesTree.SelectedNode.ImageKey = "Rule" Then
                ' The domain controller is resolved again from the first grid row, in the same way
                ' as in CollectAvailableCentralPolicy, before the rule is queried.
                Call GetComputerNameFromUncPath(Me.FolderGrid.Rows(0).Cells(0).Value, _computerName)
                Xlapp = CreateObject("NTFSSecAuditorRPT.ARKStandardReports")
                Xlapp.WndHandle = 0
                Xlapp.GetDCName(FolderGrid.Rows(0).Cells(1).Value, FolderGrid.Rows(0).Cells(0).Value, AssignedDomainController)
                Xlapp = Nothing
                AssignedDomainController = AssignedDomainController.Replace("\\", "").Trim
                ' The rule is queried by the node text together with the policy selected in
                ' CapCombo. If nothing is selected, ToString throws and the error goes to the log.
                Me._capConditions = _dacClient.GetAvailableCARcondition(AssignedDomainController, RulesTree.SelectedNode.Text, CapCombo.SelectedItem.ToString())
                Me._capDescriptions = _dacClient.GetAvailableCARdescription(AssignedDomainController, RulesTree.SelectedNode.Text, CapCombo.SelectedItem.ToString())

                ' Joins the conditions with CRLF and no leading break; for example, ["a", "b"]
                ' becomes "a" & vbCrLf & "b". An empty list leaves the box empty.
                For Each condition In Me._capConditions
                    If Me._conditionsText <> String.Empty Then
                        Me._conditionsText = Me._conditionsText & vbCrLf & condition.ToString
                    Else
                        Me._conditionsText = condition.ToString
                    End If
                Next
                Me.AppliesToTextBox.Clear()
                Me.AppliesToTextBox.Text = Me._conditionsText

                ' The descriptions are joined the same way as the conditions.
                For Each description In Me._capDescriptions
                    If Me._descriptionsText <> String.Empty Then
                        Me._descriptionsText = Me._descriptionsText & vbCrLf & description.ToString
                    Else
                        Me._descriptionsText = description.ToString
                    End If
                Next
                Me.DescriptionTextBox.Clear()
                Me.DescriptionTextBox.Text = Me._descriptionsText

                ' Fetches every rule that has permissions, then FindPolicyEntry looks up the
                ' selected rule's name among them.
                Me._capsWithPermissions = _dacClient.GetallAvailableCARwithpermissions(AssignedDomainController)


                Call FindPolicyEntry(Me._capsWithPermissions, RulesTree.SelectedNode.Text)


            Else
                Me.CapList.Items.Clear()
                Me.AppliesToTextBox.Clear()
                Me.DescriptionTextBox.Clear()
            End If
            Cursor.Current = Cursors.Default
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmApplyCAPWizard", "GetCARDetails")
        End Try


    End Sub
#End Region

End Class
End Namespace
