' Stores and reads the per-report host-input setting in the tblReportHostInputSettings table, and
' keeps check marks and checkbox images consistent in the computer tree. Each database method
' first resolves a store and table name. On Access it uses _dataHandler.DbName; on a single SQL
' database it uses SingleSQLDbName plus a table prefix from GetTableResName. It then runs
' delete-then-insert or select steps through the matching Access or SQL helper set.
' SavePermissionReportHostInputOption clears stored rows and hands off to
' SetPermissionReportHostInputOption or SetReportHostInputOption, and GetReportHostInputOption
' reads a row back. The tree helpers walk the parent, child and sibling links of TreeNode objects
' and compare the ImageKey values checked1 and unchecked1.
Option Explicit On
Imports NTFSSecurityManagementSuiteCommon
Imports NTFSSecurityManagementSuiteCommon.mGlob
Imports NTFSSecurityManagementSuiteCommon.mVariables
Imports System.DirectoryServices
Imports System.Security.Principal
Imports Pelvera.Windows.Library.IO

Namespace ComputerBrowser
Partial Friend Class ComputerTreeForm
    Inherits System.Windows.Forms.Form

#Region " Declarations "

#End Region

#Region " Function/Subrroutine definitions "

    ''' <summary>
    ''' Replaces the stored host-input row for one report. It uses the Schedule store, or the
    ''' TempScheduleInfo store when blnFromSchedule is True. It deletes rows matching the report
    ''' name, and the task name when one is given, then adds one row with the option, profile name
    ''' and profile type. Errors jump to L1, are logged, and resume at L0, so the cleanup block runs
    ''' on the error path too.
    ''' </summary>
    Public Sub SetReportHostInputOption(ByVal strReportName As String, ByVal strTaskName As String, ByVal blnFromSchedule As Boolean, ByVal HostInputOption As ReportHostInputOptionEnum, ByVal strProfileName As String, ByVal ProfileType As ScanProfileTypeEnum)
        On Error GoTo L1
        Dim ConnObject As Object = Nothing
        Dim ReportHostInputRSTObject As Object = Nothing
        Dim blnFound As Boolean = False
        Dim blnRecOpen As Boolean = False
        Dim strSQLStatement As String
        Dim strDBName As String
        Dim strSingleSQLTableName As String = String.Empty
        Dim strReportHostInputTableName As String
        ' ** Get scheduled table for all database

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            ' On Access only the store name is needed, because the table name is not prefixed per
            ' store there.
            If blnFromSchedule = True Then
                strDBName = _dataHandler.DbName("TempScheduleInfo")
            Else
                strDBName = _dataHandler.DbName("Schedule")
            End If
        Else
            ' A single SQL back end also gives a per-store table prefix. It is joined between
            ' GetSQLTablesName and the fixed table name, while on Access the prefix stays empty.
            If blnFromSchedule = True Then
                strDBName = _dataHandler.SingleSQLDbName("TempScheduleInfo")
                strSingleSQLTableName = _dataHandler.GetTableResName("TempScheduleInfo")
            Else
                strDBName = _dataHandler.SingleSQLDbName("Schedule")
                strSingleSQLTableName = _dataHandler.GetTableResName("Schedule")
            End If
        End If
        ' The whole name is wrapped in one pair of brackets. With an empty prefix it reads as
        ' GetSQLTablesName followed directly by tblReportHostInputSettings.
        strReportHostInputTableName = "[" & ADConnectionManager.GetSQLTablesName & strSingleSQLTableName & "tblReportHostInputSettings]"

        ' ** Firstly, clear previous input (if any) for this report
        strSQLStatement = "Delete from " & strReportHostInputTableName & " WHERE [Report Name] = " & mGlob.Quotes(strReportName)
        ' An empty task name leaves the delete filtered by report name alone, so it removes that
        ' report's rows for every task name.
        If Not mGlob.ISEmpty(strTaskName) = True Then
            strSQLStatement = strSQLStatement & " And [TaskName] = " & mGlob.Quotes(strTaskName)
        End If

        ' ** Only for Access database
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            ConnObject = CreateObject("ADODB.Connection")
            ' ** Open up connection
            blnFound = OpenConnection(ConnObject, strDBName)
            If blnFound = True Then
                ReportHostInputRSTObject = CreateObject("ADODB.Recordset")
                ' WHERE 1=2 returns no rows but still exposes the table's columns, so this
                ' recordset serves only as the target for AddNew.
                blnRecOpen = OpenRecordSet(ReportHostInputRSTObject, "SELECT * FROM " & strReportHostInputTableName & " WHERE 1=2", ConnObject)
            End If
        Else
            ' ** Open up connection
            blnFound = OpenDBConnectionEx(ConnObject, strDBName)
            If blnFound = True Then
                ' ** Open Recordset
                blnRecOpen = OpenRecordsetEx(ConnObject, ReportHostInputRSTObject, "SELECT * FROM " & strReportHostInputTableName & " WHERE 1=2")
            End If
        End If
        ' When the connection does not open, nothing is deleted or written and only the cleanup at
        ' L0 runs. Otherwise the delete runs on the connection before AddNew, so the new row is
        ' not caught by it.
        If blnFound = True Then
            ' ** Execute SQL
            ConnObject.Execute(strSQLStatement, , adExecuteNoRecords)
            ' ** Add new report record
            If blnRecOpen = True Then
                ReportHostInputRSTObject.AddNew()
                ReportHostInputRSTObject("Report Name") = strReportName
                ReportHostInputRSTObject("Host Input Option") = HostInputOption
                ' TaskName is filled only when given, which mirrors the delete filter above, so
                ' the same key finds this row next time.
                If Not mGlob.ISEmpty(strTaskName) = True Then ReportHostInputRSTObject("TaskName") = strTaskName
                ReportHostInputRSTObject("Profile Name") = strProfileName
                ReportHostInputRSTObject("Profile Type") = ProfileType
                ReportHostInputRSTObject.Update()
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseRecordset(ReportHostInputRSTObject)
                Else
                    CloseRecordsetEx(ReportHostInputRSTObject)
                End If
            End If
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseConnection(ConnObject)
            Else
                CloseDBConnectionEx(ConnObject)
            End If
        End If
L0:
        ' L0 is also where the error handler resumes, so the recordset and connection are closed
        ' here as well as in the normal path above.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            CloseRecordset(ReportHostInputRSTObject)
        Else
            CloseRecordsetEx(ReportHostInputRSTObject)
        End If
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            CloseConnection(ConnObject)
        Else
            CloseDBConnectionEx(ConnObject)
        End If

        Exit Sub
L1:
        ' Resume L0 clears the error and continues at the cleanup block, so the sub returns
        ' normally to its caller instead of raising.
        WriteToLog(Err.Number, Err.Description, "mGlob", "SetReportHostInputOption")
        Resume L0

    End Sub
    ''' <summary>
    ''' Stored options are removed for every option value, but a new row is written only for
    ''' HostInputOptionFromScanProfile. Any other option leaves no stored row. For search reports the delete matches
    ''' TaskName in the TempScheduleInfo store instead of Report Name in Reports.
    ''' </summary>
    Public Sub SavePermissionReportHostInputOption(ByRef strReportName As String, ByRef ReportHostInputOption As ReportHostInputOptionEnum, ByRef strProfileName As String, ByRef ScanProfileType As ScanProfileTypeEnum, ByVal Stepno As Integer, Optional ByVal IsSearchReport As Boolean = False, Optional ByVal strSearchReportName As String = Nothing)

        Dim strDBName As String
        Dim strSQLStr As String
        Dim strSingleSQLTableName As String = String.Empty

        Dim strReportHostInputTable As String

        ' ** Find database and field name
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            ' Ordinary reports keep their setting in the Reports store, while search reports use
            ' the TempScheduleInfo store.
            If IsSearchReport = False Then
                strDBName = _dataHandler.DbName("Reports")
            Else
                strDBName = _dataHandler.DbName("TempScheduleInfo")
            End If
        Else ' ** Single SQL database
            If IsSearchReport = False Then
                strDBName = _dataHandler.SingleSQLDbName("Reports")
                strSingleSQLTableName = _dataHandler.GetTableResName("Reports")
            Else
                strDBName = _dataHandler.SingleSQLDbName("TempScheduleInfo")
                strSingleSQLTableName = _dataHandler.GetTableResName("TempScheduleInfo")
            End If
        End If
        strReportHostInputTable = "[" & ADConnectionManager.GetSQLTablesName & strSingleSQLTableName & "tblReportHostInputSettings]"

        ' ** Build input options SQL string
        If IsSearchReport = False Then
            ' The filter is a bare condition without WHERE. It is handed to Zap or ZapSQLTable as
            ' the criteria for the rows to clear.
            strSQLStr = "[Report Name] = " & mGlob.Quotes(strReportName)
        Else
            strSQLStr = "[TaskName] = " & mGlob.Quotes(strSearchReportName)
        End If
        strSQLStr = strSQLStr

        ' ** First, zap the input options already stored (if any)
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            ' Zap is used for the Access back end and ZapSQLTable for the single SQL back end,
            ' each given the same table, store and criteria.
            Zap(strReportHostInputTable, strDBName, strSQLStr)
        Else
            ZapSQLTable(strReportHostInputTable, strDBName, strSQLStr)
        End If

        ' BugID:688

        If ReportHostInputOption = ReportHostInputOptionEnum.HostInputOptionFromScanProfile Then

            ' ** Set the selected option for report
            ' BugId:688

            If IsSearchReport = False Then
                ' SetPermissionReportHostInputOption writes to the Reports store and deletes again
                ' by report name before adding the row.
                SetPermissionReportHostInputOption(strReportName, ReportHostInputOption, strProfileName, ScanProfileType, strSearchReportName)
            Else
                ' Passing True makes SetReportHostInputOption use the TempScheduleInfo store, and
                ' strSearchReportName becomes the TaskName. The written row is therefore keyed by
                ' both the report name and the search name.
                SetReportHostInputOption(strReportName, strSearchReportName, True, ReportHostInputOption, strProfileName, ScanProfileType)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Same delete-then-insert steps as SetReportHostInputOption, but fixed to the Reports store.
    ''' The delete filters by report name only, and the new row gets no TaskName value. Errors
    ''' follow the same L1 log and L0 cleanup pattern.
    ''' </summary>
    Public Sub SetPermissionReportHostInputOption(ByVal strReportName As String, ByVal HostInputOption As ReportHostInputOptionEnum, ByVal strProfileName As String, ByVal ProfileType As ScanProfileTypeEnum, ByVal strSearchReportName As String)

        On Error GoTo L1

        Dim ConnObject As Object = Nothing
        Dim ReportHostInputRSTObject As Object = Nothing
        Dim blnFound As Boolean = False
        Dim blnRecOpen As Boolean = False
        Dim strSQLStatement As String
        Dim strDBName As String
        Dim strSingleSQLTableName As String = String.Empty
        Dim strReportHostInputTableName As String

        ' ** Get scheduled table for all database

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            ' Only the Reports store is used here, whatever kind of caller this is.
            strDBName = _dataHandler.DbName("Reports")
        Else
            strDBName = _dataHandler.SingleSQLDbName("Reports")
            strSingleSQLTableName = _dataHandler.GetTableResName("Reports")
        End If

        strReportHostInputTableName = "[" & ADConnectionManager.GetSQLTablesName & strSingleSQLTableName & "tblReportHostInputSettings]"

        ' ** Firstly, clear previous input (if any) for this report
        strSQLStatement = "Delete from " & strReportHostInputTableName & " WHERE [Report Name] = " & mGlob.Quotes(strReportName)
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            ConnObject = CreateObject("ADODB.Connection")
            ' ** Open up connection
            blnFound = OpenConnection(ConnObject, strDBName)
        Else
            ' ** Open up connection
            blnFound = OpenDBConnectionEx(ConnObject, strDBName)
        End If


        ' Here the delete runs before the empty insert recordset is opened. In both orders the
        ' delete finishes before AddNew, so the added row survives.
        If blnFound = True Then
            ' ** Execute SQL
            ConnObject.Execute(strSQLStatement, , adExecuteNoRecords)

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ReportHostInputRSTObject = CreateObject("ADODB.Recordset")
                blnRecOpen = OpenRecordSet(ReportHostInputRSTObject, "SELECT * FROM " & strReportHostInputTableName & " WHERE 1=2", ConnObject)
            Else
                blnRecOpen = OpenRecordsetEx(ConnObject, ReportHostInputRSTObject, "SELECT * FROM " & strReportHostInputTableName & " WHERE 1=2")
            End If
            ' ** Add new report record
            If blnRecOpen = True Then
                ReportHostInputRSTObject.AddNew()
                ReportHostInputRSTObject("Report Name") = strReportName
                ReportHostInputRSTObject("Host Input Option") = HostInputOption
                ReportHostInputRSTObject("Profile Name") = strProfileName
                ReportHostInputRSTObject("Profile Type") = ProfileType
                ReportHostInputRSTObject.Update()
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseRecordset(ReportHostInputRSTObject)
                Else
                    CloseRecordsetEx(ReportHostInputRSTObject)
                End If
            End If
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseConnection(ConnObject)
            Else
                CloseDBConnectionEx(ConnObject)
            End If
        End If
L0:
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            CloseRecordset(ReportHostInputRSTObject)
        Else
            CloseRecordsetEx(ReportHostInputRSTObject)
        End If
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            CloseConnection(ConnObject)
        Else
            CloseDBConnectionEx(ConnObject)
        End If

        Exit Sub
L1:
        WriteToLog(Err.Number, Err.Description, "mGlob", "SetPermissionReportHostInputOption")
        Resume L0


    End Sub
    ''' <summary>
    ''' Walks from the node's parent up to the root. Each ancestor tagged server or scanserver gets
    ''' checked1 when all of its direct children show checked1, and unchecked1 otherwise. Example: a
    ''' server node with 3 children, 2 of them showing checked1, gets unchecked1; once the third
    ''' shows checked1 it gets checked1.
    ''' </summary>
    Public Sub SetParentNodeChkImage(ByRef ANode As System.Windows.Forms.TreeNode)
        Dim ChldNode As System.Windows.Forms.TreeNode

        ' A root node has no ancestors to update.
        If ANode.Parent Is Nothing Then Exit Sub

        If ANode.ImageKey = "checked1" And ANode.ImageKey = "checked1" = False Then Exit Sub

        ChldNode = ANode.Parent

        While ChldNode Is Nothing = False
            ' Only direct children are compared. GetChildchkImgCount does not look at
            ' grandchildren.
            If ChldNode.GetNodeCount(False) = GetChildchkImgCount(ChldNode) Then
                ' Ancestors with other tags keep their image, but the walk still continues above
                ' them to the root.
                If ChldNode.Tag = "server" Or ChldNode.Tag = "scanserver" Then
                    ChldNode.ImageKey = "checked1"
                End If
            Else
                If ChldNode.Tag = "server" Or ChldNode.Tag = "scanserver" Then
                    ChldNode.ImageKey = "unchecked1"
                End If
            End If
            ChldNode = ChldNode.Parent
        End While

    End Sub
    ''' <summary>
    ''' Counts the direct children of ANode whose ImageKey is checked1, following FirstNode and then
    ''' NextNode.
    ''' </summary>
    Public Function GetChildchkImgCount(ByRef ANode As System.Windows.Forms.TreeNode) As Short
        '------------------------------------------------------
        'returns number of child nodes that have image of chkbox checked1

        Dim ChldNode As System.Windows.Forms.TreeNode
        Dim cnt As Short

        ChldNode = ANode.FirstNode
        ' The loop body reads the first child before any test, so ANode must have at least one
        ' child. SetParentNodeChkImage meets this because it only passes nodes reached through
        ' Parent.
        Do
            If ChldNode.ImageKey = "checked1" Then
                cnt = cnt + 1
            End If
            ChldNode = ChldNode.NextNode
        Loop While Not ChldNode Is Nothing


        GetChildchkImgCount = cnt

    End Function

    ''' <summary>
    ''' Pushes blnCheck down as far as the great-grandchildren of ANode and returns how many nodes
    ''' changed state. A child with children of its own gets its ImageKey set; leaf children,
    ''' grandchildren and great-grandchildren get their Checked property set. Example: blnCheck True
    ''' over two leaf children, one already checked, checks both and returns 1.
    ''' </summary>
    Public Function SetChildNodeschkImage(ByRef ANode As System.Windows.Forms.TreeNode, ByRef blnCheck As Boolean) As Short

        'in this function checked property and image is set for all the chid nodes
        Dim cnt As Short
        Dim ChldNode As System.Windows.Forms.TreeNode
        Dim GrndChldNode As System.Windows.Forms.TreeNode
        Dim GrndGrndChldNode As System.Windows.Forms.TreeNode

        ChldNode = ANode.FirstNode
        While Not ChldNode Is Nothing

            If ChldNode.GetNodeCount(False) > 0 Then

                ' A child that has children changes image only when it now shows checked1 or its
                ' Checked is False. A checked child showing another image keeps that image.
                If ChldNode.ImageKey = "checked1" = True Or ChldNode.Checked = False Then
                    ' IIf returns Object, so this comparison and the assignment below are
                    ' late-bound. The count rises only when the key really changes.
                    If ChldNode.ImageKey <> IIf(blnCheck = True, "checked1", "unchecked1") Then
                        cnt = cnt + 1
                    End If
                    ChldNode.ImageKey = IIf(blnCheck = True, "checked1", "unchecked1")

                End If

                GrndChldNode = ChldNode.FirstNode
                While Not GrndChldNode Is Nothing

                    ' Each grandchild is set to blnCheck and counted only when its Checked value
                    ' differs. Setting Checked on a node in a TreeView goes through BeforeCheck
                    ' and AfterCheck, so any handlers on the tree run during this loop.
                    If GrndChldNode.Checked = True Or GrndChldNode.Checked = False Then
                        If GrndChldNode.Checked <> IIf(blnCheck = True, True, False) Then
                            cnt = cnt + 1
                        End If
                        GrndChldNode.Checked = IIf(blnCheck = True, True, False)
                    End If

                    ' When a grandchild has children, those great-grandchildren are set the same
                    ' way. Levels below them are not visited.
                    If GrndChldNode.GetNodeCount(False) > 0 Then

                        GrndGrndChldNode = GrndChldNode.FirstNode
                        While Not GrndGrndChldNode Is Nothing
                            If GrndGrndChldNode.Checked = True Or GrndGrndChldNode.Checked = False Then
                                If GrndGrndChldNode.Checked <> IIf(blnCheck = True, True, False) Then
                                    cnt = cnt + 1
                                End If
                                GrndGrndChldNode.Checked = IIf(blnCheck = True, True, False)
                            End If
                            GrndGrndChldNode = GrndGrndChldNode.NextNode
                        End While
                    Else
                        If GrndChldNode.Checked = True Or GrndChldNode.Checked = False Then
                            If GrndChldNode.Checked <> IIf(blnCheck = True, True, False) Then
                                cnt = cnt + 1
                            End If
                            GrndChldNode.Checked = IIf(blnCheck = True, True, False)
                        End If

                    End If
                    GrndChldNode = GrndChldNode.NextNode
                End While

            Else
                ' A leaf child is checked or unchecked directly. Only a real change adds to the
                ' count.
                If ChldNode.Checked = True Or ChldNode.Checked = False Then
                    If ChldNode.Checked <> IIf(blnCheck = True, True, False) Then
                        cnt = cnt + 1
                    End If
                    ChldNode.Checked = IIf(blnCheck = True, True, False)

                End If
            End If


            ChldNode = ChldNode.NextNode


        End While


        ' The count gives callers the number of nodes whose image or check state changed, not the
        ' number visited.
        SetChildNodeschkImage = cnt

    End Function
    ''' <summary>
    ''' Selects strProfileName in the combo box by setting its Text, after IsItemPresentInList
    ''' confirms the name is listed and returns its index. An unlisted name shows a warning box and
    ''' leaves the current selection in place. Errors are logged and end the sub.
    ''' </summary>
    Public Sub LoadSelectedScanProfile(ByVal strProfileName As String, ByRef ScanProfilesComboBox As Windows.Forms.ComboBox)
        Dim lngProfileIndex As Short
        On Error GoTo L1
        ' A blank or whitespace-only name leaves the combo box untouched without any message.
        If Not mGlob.ISEmpty(Trim(strProfileName)) Then
            If mGlob.IsItemPresentInList(ScanProfilesComboBox, strProfileName, lngProfileIndex) = True Then
                If lngProfileIndex >= 0 Then
                    ScanProfilesComboBox.Text = strProfileName
                End If
            Else
                MsgBox("The Profile " & mGlob.Quotes(strProfileName) & " was not found.", MsgBoxStyle.Exclamation Or vbOKOnly, GStr_MsgCap)
            End If
        End If
L0:
        Exit Sub
L1:
        WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-DomainScanner-frmEnterpriseWithShare", "LoadSelectedScanProfile")
        Resume L0

    End Sub
    ''' <summary>
    ''' Looks only at top-level nodes and returns True at the first checked one. An empty tree, or
    ''' one where only child nodes are checked, returns False.
    ''' </summary>
    Public Function IsAnySharedFolderSelectedInTreeview(ByVal objListView As Windows.Forms.TreeView) As Boolean

        Dim i As Short
        Dim FlagChkBoxCheck As Boolean

        For i = 0 To objListView.Nodes.Count - 1
            If objListView.Nodes(i).Checked = True Then
                FlagChkBoxCheck = True
                Exit For
            End If
        Next

        IsAnySharedFolderSelectedInTreeview = FlagChkBoxCheck

    End Function
    ''' <summary>
    ''' Returns the stored host-input option for a report, with task name and store chosen as in
    ''' SetReportHostInputOption. When nothing is found, the result is HostInputOptionFromNetwork with the
    ''' profile outputs left at their defaults.
    ''' </summary>
    Public Function GetReportHostInputOption(ByVal strReportName As String, ByVal strTaskName As String, ByVal blnFromSchedule As Boolean, ByRef strProfileName As String, ByRef ProfileType As ScanProfileTypeEnum) As Short

        On Error GoTo L1

        Dim ConnObject As Object = Nothing
        Dim ReportHostInputRSTObject As Object = Nothing
        Dim blnFound As Boolean = False
        Dim blnRecOpen As Boolean = False
        Dim strDBName As String
        Dim strSingleSQLTableName As String = String.Empty
        Dim strReportHostInputTableName As String
        Dim strCriteria As String
        Dim iReportHostInputOption As Short

        ' Outputs are reset first, so a missing row or a failed connection leaves them at Nothing
        ' and spTypeUnknown.
        strProfileName = Nothing
        ProfileType = ScanProfileTypeEnum.spTypeUnknown

        ' ** Get scheduled table for all database

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            If blnFromSchedule = True Then
                strDBName = _dataHandler.DbName("TempScheduleInfo")
            Else
                strDBName = _dataHandler.DbName("Schedule")
            End If
        Else
            If blnFromSchedule = True Then
                strDBName = _dataHandler.SingleSQLDbName("TempScheduleInfo")
                strSingleSQLTableName = _dataHandler.GetTableResName("TempScheduleInfo")
            Else
                strDBName = _dataHandler.SingleSQLDbName("Schedule")
                strSingleSQLTableName = _dataHandler.GetTableResName("Schedule")
            End If
        End If

        strReportHostInputTableName = "[" & ADConnectionManager.GetSQLTablesName & strSingleSQLTableName & "tblReportHostInputSettings]"

        ' ** Get desired option
        strCriteria = " WHERE [Report Name] = " & mGlob.Quotes(strReportName)
        ' Same key rule as the writer: an empty task name matches every task row of the report.
        If Not mGlob.ISEmpty(strTaskName) = True Then
            strCriteria = strCriteria & " And [TaskName] = " & mGlob.Quotes(strTaskName)
        End If

        ' ** Only for Access database
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            ConnObject = CreateObject("ADODB.Connection")
            ' ** Open up connection
            blnFound = OpenConnection(ConnObject, strDBName)
            If blnFound = True Then
                ReportHostInputRSTObject = CreateObject("ADODB.Recordset")
                ' A forward-only, read-only cursor is enough because only the first row is read,
                ' once.
                blnRecOpen = OpenRecordSet(ReportHostInputRSTObject, "SELECT [Host Input Option], [Profile Name], [Profile Type] FROM " & strReportHostInputTableName & strCriteria, ConnObject, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockReadOnly)
            End If
        Else
            ' ** Open up connection
            blnFound = OpenDBConnectionEx(ConnObject, strDBName)
            If blnFound = True Then
                ' ** Open Recordset
                blnRecOpen = OpenRecordsetEx(ConnObject, ReportHostInputRSTObject, "SELECT [Host Input Option], [Profile Name], [Profile Type] FROM " & strReportHostInputTableName & strCriteria)
            End If
        End If

        ' The default is in place before any read, so it is what the function returns when no row
        ' matches or the connection or recordset does not open.
        iReportHostInputOption = ReportHostInputOptionEnum.HostInputOptionFromNetwork
        If blnFound = True Then
            If blnRecOpen = True Then
                ' Only the first matching row is read. If several rows share the key, the rest are
                ' ignored.
                If Not ReportHostInputRSTObject.EOF Then
                    iReportHostInputOption = ReportHostInputRSTObject("Host Input Option").Value
                    strProfileName = ReportHostInputRSTObject("Profile Name").Value
                    ' CInt turns the stored field value into the integer behind
                    ' ScanProfileTypeEnum.
                    ProfileType = CInt(ReportHostInputRSTObject("Profile Type").Value)
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseRecordset(ReportHostInputRSTObject)
                Else
                    CloseRecordsetEx(ReportHostInputRSTObject)
                End If
            End If
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseConnection(ConnObject)
            Else
                CloseDBConnectionEx(ConnObject)
            End If
        End If
L0:
        ' The result is assigned at L0 rather than inside the read, so the error path, which
        ' resumes here, also returns whatever option value was set.
        GetReportHostInputOption = iReportHostInputOption

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            CloseRecordset(ReportHostInputRSTObject)
        Else
            CloseRecordsetEx(ReportHostInputRSTObject)
        End If
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            CloseConnection(ConnObject)
        Else
            CloseDBConnectionEx(ConnObject)
        End If

        Exit Function
L1:
        ' The error is logged under the mGlob label with this function's name, then cleanup and
        ' the return at L0 follow.
        WriteToLog(Err.Number, Err.Description, "mGlob", "GetReportHostInputOption")
        Resume L0


    End Function
#End Region

End Class
End Namespace
