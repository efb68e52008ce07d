' Collects the shared folders, host names and status records a permissions wizard form works on,
' and handles its close prompt. Folder paths go into a DataGridView, optionally also into a
' Collection of SharedFolderInfo keyed by lower-cased path, or into a ListView. Duplicates are
' skipped, and in evaluation mode rows stop being added once Rows.Count - 1 reaches 5, with a
' one-time message tracked by the shared _evaluationLimitShown field. The database methods open a
' late-bound ADODB connection to the "Power Search" store on either an Access or a SQL Server
' backend, then query tblHostsListForObjectEnum for a task's hosts and tblStatus for each host's
' report status. Grid writes from other threads are marshalled to the form's thread through
' Invoke, and closing is confirmed only when _permissionManagerInfo.IsDialogCancelled has been set
' first, as the button handler does.
Imports NTFSSecurityManagementSuiteCommon
Imports NtfsSecurityReports

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmReplacePermissionsWizard
    Inherits System.Windows.Forms.Form

#Region " Collect Shared Folder Information "
    ''' <summary>
    ''' Adds one path as a grid row with a blue underlined "Remove" cell and the path type in the
    ''' row's Tag, unless ListItemPresentBR reports it is already there. In evaluation mode a row is
    ''' added only while Rows.Count - 1 is below 5: with Rows.Count 5 it is added (4 &lt; 5), with 6
    ''' it is refused. The first refusal shows a message; later refusals return silently.
    ''' </summary>
    Private Sub AddSharedFolderToGrid(ByRef mDgv As System.Windows.Forms.DataGridView, ByRef SharedFolderList As String, ByVal PathType As String)
        Dim mPathType As String = PathType
        Dim SharedFolders As SharedFolderInfo
        Dim IncludeSubFolders As Boolean
        Dim SubFolderLevel As Short
        Dim SelectedFolders() As String

        Try
            Dim TargetGrid As System.Windows.Forms.DataGridView
            Dim TargetFolder As String
            Dim i As Integer

            ' Evaluation mode is read again on every call, so a change in mGlob.gFennodexEvalType
            ' applies to the next folder added.
            If mGlob.gFennodexEvalType = mGlob.FENNODEXEvalType.Evaluation Then
                _isEvaluationMode = True
            Else
                _isEvaluationMode = False
            End If

            ' A missing grid ends the call with nothing added and nothing logged.
            If mDgv Is Nothing Then Exit Sub
            Call Err.Clear()
            ' Duplicates are rejected before the evaluation check, so re-adding a listed folder
            ' never counts toward the limit or triggers the message.
            If ListItemPresentBR(mDgv, SharedFolderList) = True Then
                Exit Sub
            End If

            If SelectedFolders Is Nothing Then
                'If item is not present add it.
                If _isEvaluationMode = False Then
                    Call Err.Clear()
                    SharedFolders = New SharedFolderInfo
                    SharedFolders.SharedFolderName = SharedFolderList
                    IncludeSubFolders = SharedFolders.IncludeSubFolders
                    SubFolderLevel = SharedFolders.SubFolderLevel
                    SharedFolders = Nothing
                    ' Off the UI thread, the row is built inside Control.Invoke, which runs the
                    ' lambda on the grid's thread and waits for it to finish. The ByRef parameters
                    ' are copied into TargetGrid and TargetFolder first because VB does not allow
                    ' a ByRef parameter inside a lambda.
                    If mDgv.InvokeRequired Then
                        TargetGrid = mDgv
                        TargetFolder = SharedFolderList
                        mDgv.Invoke(New System.Windows.Forms.MethodInvoker(
                            Sub()
                                i = TargetGrid.Rows.Add()
                                TargetGrid.Rows(i).Cells(0).Value() = TargetFolder
                                TargetGrid.Rows(i).Cells(1).Value = "Remove"
                                TargetGrid.Rows(i).Cells(1).Style.ForeColor = System.Drawing.Color.Blue
                                TargetGrid.Rows(i).Cells(1).Style.Font = New System.Drawing.Font("Tahoma", 9, FontStyle.Underline)
                                TargetGrid.Rows(i).Tag = mPathType
                            End Sub))
                    Else
                        ' Rows.Add returns the new row's index, which the next lines use to fill
                        ' column 0 with the path and column 1 with the link text, so the grid
                        ' needs at least two columns.
                        i = mDgv.Rows.Add()
                        mDgv.Rows(i).Cells(0).Value() = SharedFolderList
                        mDgv.Rows(i).Cells(1).Value = "Remove"
                        mDgv.Rows(i).Cells(1).Style.ForeColor = System.Drawing.Color.Blue
                        mDgv.Rows(i).Cells(1).Style.Font = New System.Drawing.Font("Tahoma", 9, FontStyle.Underline)
                        mDgv.Rows(i).Tag = mPathType

                    End If
                Else
                    Dim RowCount As Integer
                    RowCount = mDgv.Rows.Count - 1
                    If RowCount < 5 Then
                        Call Err.Clear()
                        SharedFolders = New SharedFolderInfo
                        SharedFolders.SharedFolderName = SharedFolderList
                        IncludeSubFolders = SharedFolders.IncludeSubFolders
                        SubFolderLevel = SharedFolders.SubFolderLevel
                        SharedFolders = Nothing
                        If mDgv.InvokeRequired Then
                            TargetGrid = mDgv
                            TargetFolder = SharedFolderList
                            mDgv.Invoke(New System.Windows.Forms.MethodInvoker(
                                Sub()
                                    i = TargetGrid.Rows.Add()
                                    TargetGrid.Rows(i).Cells(0).Value() = TargetFolder
                                    TargetGrid.Rows(i).Cells(1).Value = "Remove"
                                    TargetGrid.Rows(i).Cells(1).Style.ForeColor = System.Drawing.Color.Blue
                                    TargetGrid.Rows(i).Cells(1).Style.Font = New System.Drawing.Font("Tahoma", 9, FontStyle.Underline)
                                    TargetGrid.Rows(i).Tag = mPathType
                                End Sub))
                        Else
                            i = mDgv.Rows.Add()
                            mDgv.Rows(i).Cells(0).Value() = SharedFolderList
                            mDgv.Rows(i).Cells(1).Value = "Remove"
                            mDgv.Rows(i).Cells(1).Style.ForeColor = System.Drawing.Color.Blue
                            mDgv.Rows(i).Cells(1).Style.Font = New System.Drawing.Font("Tahoma", 9, FontStyle.Underline)
                            mDgv.Rows(i).Tag = mPathType


                        End If
                    Else
                        ' _evaluationLimitShown is also used by
                        ' AddSharedFolderToGridAndCollection, so the message appears once for
                        ' whichever of the two reaches the limit first.
                        If _evaluationLimitShown = False Then
                            _evaluationLimitShown = True
                            MsgBox("The Evaluation version only allows to use 5 shared folders", MsgBoxStyle.Information, mVariables.GStr_MsgCap)
                            Exit Sub
                        Else
                            'do nothing exit the procedure
                            Exit Sub
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            ' VB fills the Err object when a Catch block runs, so Err.Number and Err.Description
            ' here describe the caught exception.
            Call mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmReplacePermissionWizard", "AddCollectedSharedFolderToListview")
        End Try

    End Sub
    ''' <summary>
    ''' Adds a path to a ListView as a checked item keyed by its lower-cased text, showing the
    ''' original text, the given image key and two extra columns: the IncludeSubFolders flag and the
    ''' SubFolderLevel.
    ''' </summary>
    Private Sub AddSharedFolderToListView(ByRef mLisview As System.Windows.Forms.ListView, ByRef SharedFolderList As String, ByVal imgKey As String)
        Dim objListItem As System.Windows.Forms.ListViewItem
        Dim IncludeSubFolders As Boolean
        Dim SubFolderLevel As Short

        Try
            If mLisview Is Nothing Then Exit Sub

            Call Err.Clear()
            ' The ListView key indexer returns Nothing for an unknown key, so an item that already
            ' exists is left untouched, including its check state.
            objListItem = mLisview.Items(LCase(SharedFolderList))

            'If item is not present add it.
            If objListItem Is Nothing Then
                objListItem = mLisview.Items.Add(LCase(SharedFolderList), SharedFolderList, imgKey)
                Call Err.Clear()
                Dim mShareinfo As New SharedFolderInfo
                mShareinfo.SharedFolderName = SharedFolderList
                IncludeSubFolders = mShareinfo.IncludeSubFolders
                SubFolderLevel = mShareinfo.SubFolderLevel
                mShareinfo = Nothing
                ' A freshly added item has one sub-item, its own text, so both Insert branches run
                ' and the item becomes [path, "True" or "False", level]. The Boolean and the Short
                ' become text through VB's implicit conversion.
                If objListItem.SubItems.Count > 1 Then
                    objListItem.SubItems(0).Text = IncludeSubFolders
                Else
                    objListItem.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, IncludeSubFolders))
                End If

                ' A SubFolderLevel of 0 is shown as "All", and any other level as its number; for
                ' example, 2 is shown as "2".
                If SubFolderLevel = 0 Then
                    If objListItem.SubItems.Count > 2 Then
                        objListItem.SubItems(1).Text = "All"
                    Else
                        objListItem.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, "All"))
                    End If
                Else
                    If objListItem.SubItems.Count > 2 Then
                        objListItem.SubItems(1).Text = SubFolderLevel
                    Else
                        objListItem.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, SubFolderLevel))
                    End If
                End If

                objListItem.Checked = True
            End If

        Catch ex As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmReplacePermissionWizard", "AddCollectedSharedFolderToListview")
        End Try
    End Sub
    ''' <summary>
    ''' Appends to ComputerList each non-empty "Host Name" stored for the task in
    ''' tblHostsListForObjectEnum, skipping names already in the list (exact, case-sensitive match)
    ''' and keeping its existing entries. Nothing is added when the backend is neither Access nor
    ''' SQL Server or the connection fails. There is no error handler, so database exceptions reach
    ''' the caller.
    ''' </summary>
    Private Sub LoadHostNamesFromDatabase(ByVal ProfileName As String, ByRef ComputerList As List(Of String))
        Dim mConnection As Object = Nothing
        Dim mRecordset As Object = Nothing
        Dim bOpenSuccess As Boolean = False
        Dim bCheckEmpty As Boolean = False
        Dim sColumnDBName As String = String.Empty

        ' Access opens a late-bound ADODB connection to the database named for "Power Search". SQL
        ' Server opens through OpenDBConnectionEx and also fetches a prefix that goes before each
        ' table name inside the brackets.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            mConnection = CreateObject("ADODB.Connection")
            bOpenSuccess = ReportHelpers.OpenConnection(mConnection, GObj_DataHandler.DbName("Power Search"))

        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            bOpenSuccess = ReportHelpers.OpenDBConnectionEx(mConnection, GObj_DataHandler.SingleSQLDbName("Power Search"))
            sColumnDBName = GObj_DataHandler.GetTableResName("Power Search")
        End If

        If bOpenSuccess = True Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                mRecordset = CreateObject("ADODB.Recordset")
                bCheckEmpty = ReportHelpers.OpenRecordSet(mRecordset, "Select * from tblHostsListForObjectEnum where [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(ProfileName), mConnection, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockReadOnly)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                bCheckEmpty = mGlob.OpenRecordsetEx(mConnection, mRecordset, "Select * from [" & sColumnDBName & "tblHostsListForObjectEnum] where [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(ProfileName))
            End If
            ' Rows are read only when the open call returns True, and only on that path is the
            ' recordset closed, with the close routine matching the backend.
            If bCheckEmpty = True Then
                Dim ComputerName As String = String.Empty
                ' eof, value and MoveNext are resolved late-bound on the Object variable at run
                ' time.
                Do While Not mRecordset.eof
                    ComputerName = mRecordset("Host Name").value
                    If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(ComputerName) = False Then
                        If Not ComputerList.Contains(ComputerName) Then
                            ComputerList.Add(ComputerName)
                        End If
                    End If
                    mRecordset.MoveNext()
                Loop
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseRecordset(mRecordset, True)
                Else
                    ReportHelpers.CloseRecordsetEx(mRecordset)
                End If
            End If
            ' The connection is closed whenever it was opened, whether or not any rows were read.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ReportHelpers.CloseConnection(mConnection)
            Else
                ReportHelpers.CloseDBConnectionEx(mConnection)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns True as soon as any destination has no tblStatus row for its host and report, and
    ''' False when all have one or Destlist is empty. The report name is the text after the first
    ''' "-" in HostName, or all of it when there is no "-"; for example, "A-B" gives "B".
    ''' </summary>
    Private Function HasMissingShareReports(ByRef Destlist As List(Of String), ByRef HostName As String, ByRef Reportname As String, ByVal sColumnDBName As String) As Boolean
        Dim sSQL As String = String.Empty
        Dim bCheckEmpty As Boolean = False
        Dim sHostName As String = String.Empty
        Dim nReportName As String = Mid(HostName, InStr(HostName, "-") + 1)

        If Destlist.Count > 0 Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ' Access tables take no prefix, so any prefix passed in is dropped; the change
                ' stays local because the parameter is ByVal.
                sColumnDBName = String.Empty
            End If
            For Each destComputer As String In Destlist
                ' "DOMAIN\PC1" yields "PC1", while an entry without a backslash loses only its
                ' first character, so "XPC1" gives "PC1".
                If InStr(destComputer, "\") <> 0 Then
                    sHostName = Mid(destComputer, InStr(destComputer, "\") + 1)
                Else
                    sHostName = Mid(destComputer, 2)
                End If
                ' Src is matched against the host in UNC form, "\\" plus the name, such as
                ' "\\PC1".
                sSQL = "Select * from [" & sColumnDBName & "tblStatus]where [Src] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\" & sHostName) & "  And [ReportName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(nReportName)
                bCheckEmpty = ReportHelpers.HasData(sSQL, Reportname)
                If bCheckEmpty = False Then
                    'Status Is invalid
                    Return True
                End If
            Next
        End If
        Return False
    End Function
    ''' <summary>
    ''' Looks up credentials for each listed computer and passes them to an Enumerator through
    ''' CollectFolderWithDictionary, with the shares enumeration tab set on the data handler. An
    ''' entry such as "DOM\PC1" gives host "PC1" and domain "DOM"; a plain name gives an empty
    ''' domain. Credentials are added in the same order as ComputerList.
    ''' </summary>
    Private Sub CollectShareEnumerationReports(ByVal ComputerList As List(Of String))
        Dim arr() As String = Nothing
        Dim m_CredList As List(Of DomainUserNameandPasswordInfo) = New List(Of DomainUserNameandPasswordInfo)
        ' GStr_Resource and GStr_Tab are set on the shared data handler before the Enumerator is
        ' given that handler.
        GObj_DataHandler.GStr_Resource = "Reports"
        GObj_DataHandler.GStr_Tab = "Reports-Enumeration-Shares"
        Dim obj As NTFSChangeAuditorAnalyser.Enumerator = New NTFSChangeAuditorAnalyser.Enumerator()
        obj.GObj_DataHandler = GObj_DataHandler
        ' A Nothing list skips both the table check and the collection, while an empty list still
        ' runs them with no credentials.
        If ComputerList IsNot Nothing Then
            If ComputerList.Count > 0 Then
                ReDim arr(ComputerList.Count - 1)
            End If
            For i As Integer = 0 To ComputerList.Count - 1
                Dim DestinationName As String = String.Empty
                DestinationName = ComputerList(i).ToString
                Dim NameOnly As String = String.Empty
                NameOnly = DestinationName
                If InStr(DestinationName, "\") <> 0 Then
                    DestinationName = Mid(DestinationName, InStr(DestinationName, "\") + 1)
                End If
                arr(i) = DestinationName
                Dim DomainName As String = String.Empty
                If InStr(NameOnly, "\") <> 0 Then
                    DomainName = Mid(NameOnly, 1, InStr(NameOnly, "\") - 1)
                End If
                Dim m_Credential As DomainUserNameandPasswordInfo = New DomainUserNameandPasswordInfo()
                m_Credential = ReportHelpers.GetComputerDomainNameUserNamePasswordList(DestinationName, Me.Handle.ToInt32(), DomainName)
                m_CredList.Add(m_Credential)
            Next
            ' The Enumerator tables are checked for the active backend before
            ' CollectFolderWithDictionary is called.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                GObj_DataHandler.CheckDb("Enumerator")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                GObj_DataHandler.CheckSQLDBTables("Enumerator")
            End If
            obj.CollectFolderWithDictionary(m_CredList, False)
        End If
        obj = Nothing
        arr = Nothing
    End Sub
    ''' <summary>
    ''' Follows the same flow as AddSharedFolderToGrid, but each accepted path is also added to
    ''' ArraySharedFolders as a SharedFolderInfo before its grid row is made, and the link font is
    ''' Arial 8. bValidEvalItems is set True only on the call that first shows the evaluation
    ''' message and is never reset to False here, so the caller must set its starting value.
    ''' </summary>
    Private Sub AddSharedFolderToGridAndCollection(ByRef sDataGridView As DataGridView, ByRef SharedFolderList As String, ByRef ArraySharedFolders As Collection, ByVal PathType As String, ByRef bValidEvalItems As Boolean)
        Dim TargetGrid As DataGridView
        Dim TargetFolder As String
        Dim i As Integer
        ' Every error in this method is passed over, not logged. As in AddSharedFolderToGrid, a
        ' path already in the grid is not added again.
        On Error Resume Next

        If mGlob.gFennodexEvalType = mGlob.FENNODEXEvalType.Evaluation Then
            _isEvaluationMode = True
        Else
            _isEvaluationMode = False
        End If

        Dim SelectedFolders() As String

        If sDataGridView Is Nothing Then Exit Sub
        If ListItemPresentBR(sDataGridView, SharedFolderList) = True Then Exit Sub

        Call Err.Clear()
        If SelectedFolders Is Nothing Then
            Dim objSharedFolder As SharedFolderInfo
            Dim bIncludeSubFolders As Boolean
            Dim nSubFolderLevel As Short

            'Add share into shared folder object
            If _isEvaluationMode = False Then
                Call Err.Clear()
                objSharedFolder = New SharedFolderInfo

                objSharedFolder.SharedFolderName = SharedFolderList
                bIncludeSubFolders = objSharedFolder.IncludeSubFolders
                nSubFolderLevel = objSharedFolder.SubFolderLevel

                ' The collection key is the lower-cased path. A path whose grid row was removed
                ' is still in the collection; On Error Resume Next passes over that duplicate key.
                ArraySharedFolders.Add(objSharedFolder, LCase(SharedFolderList))
                ' Clearing the local reference does not affect the collection, which keeps its own
                ' reference to the object.
                objSharedFolder = Nothing

                If sDataGridView.InvokeRequired Then
                    TargetGrid = sDataGridView
                    TargetFolder = SharedFolderList
                    ' Me.Invoke runs the row setup on the form's thread and blocks until it
                    ' finishes, so the caller sees the row in place on return (VB forbids a lambda
                    ' in a method with On Error Resume Next).
                    Me.Invoke(New Action(Of DataGridView, String, String)(AddressOf AddFolderRowWithTag), TargetGrid, TargetFolder, PathType)
                Else
                    i = sDataGridView.Rows.Add()
                    sDataGridView.Rows(i).Cells(0).Value() = SharedFolderList
                    sDataGridView.Rows(i).Cells(1).Value = "Remove"
                    sDataGridView.Rows(i).Cells(1).Style.ForeColor = System.Drawing.Color.Blue
                    sDataGridView.Rows(i).Cells(1).Style.Font = New System.Drawing.Font("Arial", 8, FontStyle.Underline)
                    sDataGridView.Rows(i).Tag = PathType
                End If
            Else
                Dim RowCount As Integer
                ' With Rows.Count 5 the row is added (4 < 5); with 6 it is refused and nothing
                ' enters the collection.
                RowCount = sDataGridView.Rows.Count - 1
                If RowCount < 5 Then
                    Call Err.Clear()
                    objSharedFolder = New SharedFolderInfo

                    objSharedFolder.SharedFolderName = SharedFolderList
                    bIncludeSubFolders = objSharedFolder.IncludeSubFolders
                    nSubFolderLevel = objSharedFolder.SubFolderLevel

                    ArraySharedFolders.Add(objSharedFolder, LCase(SharedFolderList))
                    objSharedFolder = Nothing

                    If sDataGridView.InvokeRequired Then
                        TargetGrid = sDataGridView
                        TargetFolder = SharedFolderList
                        Me.Invoke(New Action(Of DataGridView, String, String)(AddressOf AddFolderRowWithTag), TargetGrid, TargetFolder, PathType)
                    Else
                        i = sDataGridView.Rows.Add()
                        sDataGridView.Rows(i).Cells(0).Value() = SharedFolderList
                        sDataGridView.Rows(i).Cells(1).Value = "Remove"
                        sDataGridView.Rows(i).Cells(1).Style.ForeColor = System.Drawing.Color.Blue
                        sDataGridView.Rows(i).Cells(1).Style.Font = New System.Drawing.Font("Arial", 8, FontStyle.Underline)
                        sDataGridView.Rows(i).Tag = PathType
                    End If
                Else
                    ' Once the message has been shown, by this method or by AddSharedFolderToGrid,
                    ' later refusals change nothing, not even bValidEvalItems.
                    If _evaluationLimitShown = False Then
                        _evaluationLimitShown = True
                        bValidEvalItems = True
                        MsgBox("The Evaluation version only allows to use 5 shared folders", MsgBoxStyle.Information, mVariables.GStr_MsgCap)
                    End If
                End If
            End If
        End If
    End Sub

#End Region
#Region " Form Level Events"
    ''' <summary>
    ''' Asks for confirmation only when IsDialogCancelled is True; any other close goes ahead
    ''' without a prompt. On No, the close is cancelled, the flag stays True so the next close asks
    ''' again, and DialogResult is set to Cancel.
    ''' </summary>
    Private Sub ConfirmCloseWizard(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If _permissionManagerInfo.IsDialogCancelled = True Then
            Dim result As DialogResult = MessageBox.Show("Are you sure you want to close the Copy Account Permissions wizard?", mVariables.GStr_MsgCap, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            If result = System.Windows.Forms.DialogResult.No Then
                e.Cancel = True
                _permissionManagerInfo.IsDialogCancelled = True
                Me.DialogResult = Windows.Forms.DialogResult.Cancel
                Exit Sub
            End If
        End If
    End Sub
    Private Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NextButton.Click
        ' The flag must be set before Close, because the FormClosing handler reads it to decide
        ' whether to ask.
        _permissionManagerInfo.IsDialogCancelled = True
        Me.Close()
    End Sub
#End Region
#Region "Application Permissions"
    ''' <summary>
    ''' Rebuilds ApplyPermissionList from the permission tree. The list is cleared first, so
    ''' repeated calls do not pile up entries. Each checked root node is passed to
    ''' ApplySelectedPermisisonstoAccessList, and SearchSubPermissionnodes is called for every root
    ''' node, checked or not. An error is logged and leaves the list as filled so far.
    ''' </summary>
    Public Sub CollectSelectedPermissions()
        Try

            ApplyPermissionList.Clear()
            For Each node As TreeNode In PermissionTree.Nodes
                If node.Checked Then
                    ApplySelectedPermisisonstoAccessList(node)
                End If
                SearchSubPermissionnodes(node)
            Next
        Catch ex As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmReplacePermissionWizard", "CollectSelectedPermissions")
        End Try
    End Sub
#End Region

#Region "Object Enumeration Tasks"
    ''' <summary>
    ''' Returns True when at least one host listed for the task and object type has no tblStatus row
    ''' for the report, stopping at the first such host. Returns False when the connection fails, no
    ''' hosts are listed, or every host has a status row. The report name is the text after the
    ''' first "-" in EnumerationType.
    ''' </summary>
    Private Function HasPendingHostStatus(ByRef ProfileName As String, ByRef EnumerationType As String, ByRef Reportname As String) As Boolean
        Dim Connection As Object = Nothing
        Dim RecordSet1 As Object = Nothing
        Dim bOpenSuccess As Boolean = False
        Dim bCheckEmpty As Boolean = False
        Dim bValidEnumerationProfile As Boolean = False
        Dim nReportName As String = Mid(EnumerationType, InStr(EnumerationType, "-") + 1)

        Dim sColumnDBName As String = String.Empty

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            Connection = CreateObject("ADODB.Connection")
            bOpenSuccess = ReportHelpers.OpenConnection(Connection, GObj_DataHandler.DbName("Power Search"))

        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            bOpenSuccess = ReportHelpers.OpenDBConnectionEx(Connection, GObj_DataHandler.SingleSQLDbName("Power Search"))
            sColumnDBName = GObj_DataHandler.GetTableResName("Power Search")
        End If


        If bOpenSuccess = True Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                RecordSet1 = CreateObject("ADODB.Recordset")
                bCheckEmpty = ReportHelpers.OpenRecordSet(RecordSet1, "Select * from [tblHostsListForObjectEnum] where [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(ProfileName) & " And [Enum Object Type] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(EnumerationType), Connection, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockReadOnly)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                bCheckEmpty = mGlob.OpenRecordsetEx(Connection, RecordSet1, "Select * from [" & sColumnDBName & "tblHostsListForObjectEnum] where [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(ProfileName) & " And [Enum Object Type] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(EnumerationType))
            End If


            If bCheckEmpty = True Then
                Dim strhostname As String
                Do While Not RecordSet1.EOF
                    strhostname = RecordSet1("Host Name").Value
                    ' "DOMAIN\PC1" becomes "PC1", and a name without a backslash is used as it is.
                    If InStr(strhostname, "\") <> 0 Then
                        strhostname = Mid(strhostname, InStr(strhostname, "\") + 1)
                    End If
                    Dim sSQL As String = "Select * from [" & sColumnDBName & "tblStatus] where [Src] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\" & strhostname) & "  And [ReportName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(nReportName)
                    ' bCheckEmpty is reused for each status query, and the loop advances only
                    ' while status rows are found.
                    bCheckEmpty = ReportHelpers.HasData(sSQL, Reportname)
                    If bCheckEmpty = False Then
                        bValidEnumerationProfile = True
                        Exit Do
                    Else
                        RecordSet1.MoveNext()
                    End If
                Loop
                ' The recordset is closed whether the loop ended at EOF or through Exit Do.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseRecordset(RecordSet1, True)
                Else
                    ReportHelpers.CloseRecordsetEx(RecordSet1)
                End If
            End If
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ReportHelpers.CloseConnection(Connection)
            Else
                ReportHelpers.CloseDBConnectionEx(Connection)
            End If
        End If

        Return bValidEnumerationProfile
    End Function
    ''' <summary>
    ''' Unlike HasMissingShareReports, checks every destination instead of stopping at the first
    ''' gap. Each host without a status row is added once to FailedHosts, keeping entries already
    ''' there, and the result is True if any host was missing. Names are used as given, so "PC1" is
    ''' matched as "\\PC1"; null or empty names are skipped.
    ''' </summary>
    Private Function CollectHostsWithoutStatus(ByVal Destlist As List(Of String), ByRef ReportTitle As String, ByRef Reportname As String, ByRef FailedHosts As List(Of String), ByVal sColumnDBName As String) As Boolean
        Dim bResult As Boolean
        Dim bCheckEmpty As Boolean = False
        Try
            bResult = False
            'changes done at 05 May 2010
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                sColumnDBName = String.Empty
            End If

            ' The text after the first "-" is used, so "A-B" gives "B", and a title without "-" is
            ' used whole.
            Dim nReportName As String = Mid(ReportTitle, InStr(ReportTitle, "-") + 1)

            If Destlist.Count > 0 Then
                For Each destcomputer As String In Destlist
                    If Not String.IsNullOrEmpty(destcomputer) Then
                        Dim sSQL As String = "Select * from [" & sColumnDBName & "tblStatus] where [Src] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\" & destcomputer) & "  And [ReportName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(nReportName)
                        If ReportHelpers.HasData(sSQL, Reportname) = False Then
                            'Status Is invalid
                            bResult = True
                            If Not String.IsNullOrEmpty(destcomputer) AndAlso Not FailedHosts.Contains(destcomputer) Then
                                FailedHosts.Add(destcomputer)
                            End If
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            ' Any exception is logged and the result reached so far is returned; for example, a
            ' Nothing Destlist gives False.
            Call mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmReplacePermissionWizard", "HostSelChangedForObjectEnumeration_Profile")
        End Try
        Return bResult
    End Function
    ''' <summary>
    ''' Sets the data handler's resource and tab for user and group enumeration, strips any
    ''' "DOMAIN\" prefix from each computer name into arr, and checks the Enumerator tables for the
    ''' active backend. With an empty list, no table check runs. ComputerList must not be Nothing,
    ''' since its Count is read with no guard or handler.
    ''' </summary>
    Private Sub CollectUserGroupReports(ByVal ComputerList As List(Of String))
        Dim arr() As String = Nothing
        Dim KeyPos As Short = 0
        Dim DestinationName As String = String.Empty

        GObj_DataHandler.GStr_Resource = "Reports"
        GObj_DataHandler.GStr_Tab = "Reports-Enumeration-UserGroups"
        Dim obj As NTFSChangeAuditorAnalyser.Enumerator = New NTFSChangeAuditorAnalyser.Enumerator()
        obj.GObj_DataHandler = GObj_DataHandler

        If ComputerList.Count > 0 Then
            ReDim arr(ComputerList.Count - 1)
        End If
        If ComputerList.Count > 0 Then
            For Each Destination As String In ComputerList
                Dim NameOnly As String = String.Empty
                DestinationName = Destination
                NameOnly = DestinationName
                If InStr(NameOnly, "\") <> 0 Then
                    NameOnly = Mid(NameOnly, InStr(NameOnly, "\") + 1)
                End If
                arr(KeyPos) = NameOnly
                ' KeyPos is a Short, so a list of more than 32,767 names raises an
                ' OverflowException here.
                KeyPos = KeyPos + 1
            Next
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                GObj_DataHandler.CheckDb("Enumerator")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                GObj_DataHandler.CheckSQLDBTables("Enumerator")
            End If

        End If
        obj = Nothing
        arr = Nothing
    End Sub
    ''' <summary>
    ''' Builds a SQL-style list of quoted account types from the three flags. For example, users
    ''' plus global groups give "'User','Global Group',", which is then trimmed to "'User','Global
    ''' Group'".
    ''' </summary>
    Private Sub BuildObjectTypeFilter(ByRef mLisview As System.Windows.Forms.ListView, ByRef SharedFolderList As List(Of String), ByRef sShareName As String, ByVal bUserAccounts As Boolean, ByVal bLocalGroup As Boolean, ByVal bGlobal As Boolean)
        On Error Resume Next
        Dim sAccountType As String = ""

        If bUserAccounts = True Then
            sAccountType = sAccountType & "'User',"
        End If
        If bLocalGroup = True Then
            ' This literal keeps a space before its closing quote, so anything matched against it
            ' must include that space.
            sAccountType = sAccountType & "'Local Group ',"
        End If
        If bGlobal = True Then
            sAccountType = sAccountType & "'Global Group',"
        End If

        ' The trim runs only when some flag was set, so Strings.Left is never asked for a negative
        ' length on an empty string.
        If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(sAccountType) = False Then
            sAccountType = Strings.Left(sAccountType, Len(sAccountType) - 1)
        End If
        PlaceholderStep()
    End Sub

#End Region
    ''' <summary>Adds a folder row (path, blue "Remove" link, path type as tag); run through Invoke from other threads.</summary>
    Private Sub AddFolderRowWithTag(ByVal objGrid As DataGridView, ByVal strFolder As String, ByVal strPathType As String)
        ' Rows.Add returns the index of the new row, which the lines below use, so the grid must
        ' have at least two columns.
        Dim intRow As Integer = objGrid.Rows.Add()
        objGrid.Rows(intRow).Cells(0).Value() = strFolder
        objGrid.Rows(intRow).Cells(1).Value = "Remove"
        objGrid.Rows(intRow).Cells(1).Style.ForeColor = System.Drawing.Color.Blue
        objGrid.Rows(intRow).Cells(1).Style.Font = New System.Drawing.Font("Arial", 8, FontStyle.Underline)
        objGrid.Rows(intRow).Tag = strPathType
    End Sub
End Class
End Namespace
