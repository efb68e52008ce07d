' Lets the user choose the criteria for one report and stores the choices in the shared
' gReportSettings object. On load, LoadCriteria builds the checkbox trees and LoadSelectedCriteria
' then ticks the saved values by node key, so the trees must exist before the ticks are applied.
' The numeric part of the report id decides which tree holds the second criteria: the criteria-2
' tree, or an accounts tree that also gets custom rows from the database. OK runs IsCriteriaValid
' and then SaveCriteria, which writes pipe-separated strings back and sets IsDirty. Cancel only
' clears IsDirty.
Imports System.Windows.Forms
Imports NTFSSecurityManagementSuiteCommon
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Namespace NtfsSecurityReports
Friend Class CriteriaSettingsForm
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Must be assigned before the form is shown, because Load reads ReportName from it. The caller
    ''' reads IsDirty afterwards to learn whether OK (True) or Cancel (False) closed the form.
    ''' </summary>
    Public gReportSettings As ExportSettings

    ''' <summary>
    ''' Rebuilds the criteria-1 tree and the second tree from the Reports object, sets which panels
    ''' are visible, and for account-type reports adds the custom nodes stored in tbltCustomList.
    ''' </summary>
    Private Sub LoadCriteria(ByRef pReportID As String)
        ' To load default criteria values
        Dim vCount As Short
        Dim vCriteria1() As String
        Dim vCriteria2() As String
        Dim vAcctName As String
        Dim vReportID As Short
        Dim vRst As Object
        Dim vCriteria2Required As Boolean
        Dim vIsAccount As Boolean
        Dim vTreeView As System.Windows.Forms.TreeView
        Dim vNode As System.Windows.Forms.TreeNode
        Dim vCriteria2Name As String
        Dim vSQL As String
        Dim vIsRemote As Boolean
        Dim vCon As Object
        Dim vRs As Object
        Dim vResName As String
        Dim vResult As Boolean

        vCon = Nothing
        vRs = Nothing
        vRst = Nothing
        vResult = False

        Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor

        ' Reset criterias

        tvwCriteria1.Nodes.Clear()

        ' It is used to check whether this report requires criteria2 or not.

        vRst = New NTFSAuditorManager.Reports

        vRst.GObj_DataHandler = StartupModule.GObj_DataHandler
        ' Sets the shared data handler's tab to e.g. "Reports-Report150" before the Reports object
        ' is queried.
        StartupModule.GObj_DataHandler.GStr_Tab = "Reports" & "-" & pReportID

        txtReportName.Text = vRst.GetReportName(gReportSettings.ReportName)

        ' Add Criteria 1 values
        vCriteria1 = VB6.CopyArray(vRst.GetCriteria1())

        For vCount = 0 To UBound(vCriteria1)
            ' Nodes are keyed by lowercase text so LoadSelectedCriteria can find them later with
            ' LCase lookups.
            tvwCriteria1.Nodes.Add(LCase(vCriteria1(vCount)), vCriteria1(vCount))
        Next

        vCriteria1 = Nothing

        lblCriteria1.Text = vRst.GetCriteria1Caption()

        vCriteria2Required = vRst.IsCriteria2Required(pReportID)
        ' The "Report" prefix is removed and the rest is converted to Short, e.g. "Report150"
        ' gives 150. A non-numeric remainder would fail the conversion.
        vReportID = Replace(pReportID, "Report", "")

        ' Ids below 100 use the criteria-2 tree, ids from 101 to 299 use the accounts tree, and
        ' 100 or 300 and above fall to Else. The calls are ordered because both helpers set
        ' lblCriteria2.Visible, so the last call decides the label's visibility.
        If vReportID < 100 Then
            Call ShowGroupsList(False)

            ' To set the values for criteria related controls

            Call ShowCriteria2(vCriteria2Required)
        ElseIf vReportID > 100 And vReportID < 300 Then
            Call ShowCriteria2(False)

            ' To set the values for criteria related controls

            Call ShowGroupsList(True)
        Else
            Call ShowCriteria2(False)

            ' To set the values for criteria related controls

            Call ShowGroupsList(False)
        End If
        vIsAccount = False

        ' The same id ranges are repeated in SaveCriteria and IsCriteriaValid. All three must stay
        ' in step or saved values land in the wrong tree.
        If vReportID < 100 Then
            vTreeView = tvwCriteria2
        ElseIf vReportID > 100 And vReportID < 300 Then
            vTreeView = tvwAccounts
            vIsAccount = True
        Else
            vTreeView = tvwCriteria2
        End If

        vTreeView.Nodes.Clear()

        ' If the selected report uses the criteria 2 then display the criteria 2 nodes in the treeview
        ' - To be loaded only if vCriteria2Required = True

        If vCriteria2Required Then
            ' Runs only when the report needs a second criterion. For account-range ids these
            ' fixed values go into tvwAccounts, ahead of any custom rows.
            vCriteria2 = VB6.CopyArray(vRst.GetCriteria2())

            For vCount = 0 To UBound(vCriteria2)
                vCriteria2Name = LCase(vCriteria2(vCount))
                vTreeView.Nodes.Add(vCriteria2Name, vCriteria2(vCount))
            Next

            fraCriteria2.Text = vRst.GetCriteria2Caption()
            lblCriteria2.Text = vRst.GetCriteria2Caption()
        End If

        If vIsAccount Then

            ' The custom rows are loaded for account-range ids whether or not criteria 2 is
            ' required.
            vSQL = "Select * from tbltCustomList where ReportID = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(pReportID)

            ' The Access backend uses late-bound ADO objects against the TempScheduleInfo
            ' database. The SQL Server backend builds a bracketed table name from the global
            ' prefix, the resource name and tbltCustomList.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                vCon = CreateObject("ADODB.Connection")
                vRs = CreateObject("ADODB.Recordset")
                vResult = ReportHelpers.OpenConnection(vCon, StartupModule.GObj_DataHandler.DbName("TempScheduleInfo"))

                If vResult Then
                    vIsRemote = ReportHelpers.OpenRecordSet(vRs, vSQL, vCon, ReportHelpers.CursorTypes.adOpenDynamic, ReportHelpers.LockTypes.adLockPessimistic)
                End If
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                vResult = ReportHelpers.OpenDBConnectionEx(vCon, StartupModule.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
                vResName = StartupModule.GObj_DataHandler.GetTableResName("TempScheduleInfo")
                If vResult Then
                    vIsRemote = mGlob.OpenRecordsetEx(vCon, vRs, "Select * from [" & ADConnectionManager.GetSQLTablesName() & vResName & "tbltCustomList] where ReportID = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(pReportID))
                End If
            End If

            If vResult Then
                ' vIsRemote holds whether the recordset opened. Rows with empty NodeText are
                ' skipped. NodeTag is copied into the node's Tag, and a non-empty Tag is what
                ' marks a node as removable and as saved into CustomGroupsList.
                If vIsRemote Then
                    Do While Not vRs.EOF
                        vAcctName = LCase(vRs("NodeText").value)
                        If Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(vRs("NodeText").value) Then
                            vNode = vTreeView.Nodes.Add(vAcctName, vRs("NodeText").value)
                            vNode.Tag = vRs("NodeTag").value
                        End If
                        vRs.MoveNext()
                    Loop

                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        Call ReportHelpers.CloseRecordset(vRs)
                    ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                        Call ReportHelpers.CloseRecordsetEx(vRs)
                    End If
                End If

                ' The connection is closed only when it opened, using the close routine that
                ' matches the backend.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    Call ReportHelpers.CloseConnection(vCon)
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    Call ReportHelpers.CloseDBConnectionEx(vCon)
                End If

            End If
        End If

        Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
    End Sub
    ''' <summary>
    ''' Shares lblCriteria2 with ShowCriteria2, which is why LoadCriteria orders the two calls.
    ''' </summary>
    Private Sub ShowGroupsList(ByVal pFlag As Boolean)

        ' To show and hide the group box and treeview for criteria 2

        fraGroupsList.Visible = pFlag
        tvwAccounts.Visible = pFlag
        lblCriteria2.Visible = pFlag

    End Sub
    Private Sub ShowCriteria2(ByVal pFlag As Boolean)

        ' To show and hide the group box and treeview for criteria 2

        fraCriteria2.Visible = pFlag
        tvwCriteria2.Visible = pFlag
        lblCriteria2.Visible = pFlag

    End Sub
    Private Sub cmdAdd_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAdd.Click

        ' The accounts tree is handed to the default frmGroupInfo instance before it is shown
        ' modally. Setting the instance to Nothing afterwards makes the next click create a new
        ' one.
        Global.My.Forms.frmGroupInfo.gAcctNamesTree = tvwAccounts
        Global.My.Forms.frmGroupInfo.ShowDialog()
        Global.My.Forms.frmGroupInfo = Nothing

    End Sub
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click

        gReportSettings.IsDirty = False
        Me.Close()

    End Sub
    ''' <summary>
    ''' Writes the checked criteria-1 texts and the checked second-tree entries into gReportSettings
    ''' as pipe-joined strings. For accounts, it also writes every tagged node into
    ''' CustomGroupsList.
    ''' </summary>
    Private Sub SaveCriteria(ByRef pReportID As String)

        Dim vTreeView As System.Windows.Forms.TreeView
        Dim vString1 As String = ""
        Dim vString2 As String = ""
        Dim vString2Name As String
        Dim vString As String = ""
        Dim vCount As Short
        Dim vReportID As Short
        Dim vIsAccount As Boolean

        ' Get the report id

        vReportID = Replace(pReportID, "Report", "")

        vIsAccount = False

        If vReportID < 100 Then
            vTreeView = tvwCriteria2
        ElseIf vReportID > 100 And vReportID < 300 Then
            vTreeView = tvwAccounts
            vIsAccount = True
        Else
            vTreeView = tvwCriteria2
        End If

        For vCount = 0 To tvwCriteria1.Nodes.Count - 1
            If tvwCriteria1.Nodes.Item(vCount).Checked Then
                vString1 = vString1 & tvwCriteria1.Nodes.Item(vCount).Text & "|"
            End If
        Next

        ' Drops the trailing pipe, so "Read|Write|" becomes "Read|Write". This relies on
        ' IsCriteriaValid having ensured at least one node is checked; an empty string here would
        ' make Left fail with length -1.
        vString1 = Strings.Left(vString1, Len(vString1) - 1)

        gReportSettings.Criteria1 = vString1

        ' Get criteria2

        For vCount = 0 To vTreeView.Nodes.Count - 1

            ' Criteria-2 nodes have no Tag, and a Nothing Tag compares equal to "" in Visual
            ' Basic, so those nodes count as untagged.
            vString2Name = vTreeView.Nodes.Item(vCount).Tag

            If vIsAccount And vString2Name <> "" Then
                ' Every tagged account node is recorded as "Text|Tag," whether checked or not. For
                ' example, node Admins with tag G: gives "Admins|G:,".
                vString = vString & vTreeView.Nodes.Item(vCount).Text & "|" & vString2Name & ","
            End If

            If vTreeView.Nodes.Item(vCount).Checked Then
                If vIsAccount Then
                    ' A checked untagged node is saved as ".." plus its text, e.g. "..Everyone". A
                    ' tagged node is saved as its tag followed by its text. LoadSelectedCriteria
                    ' strips the first two characters when restoring.
                    vString2 = vString2 & IIf(vString2Name = "", ".." & vTreeView.Nodes.Item(vCount).Text, vString2Name & vTreeView.Nodes.Item(vCount).Text) & "|"
                Else
                    vString2 = vString2 & vTreeView.Nodes.Item(vCount).Text & "|"
                End If
            End If
        Next

        ' When no tagged nodes exist, the existing CustomGroupsList is left unchanged rather than
        ' cleared.
        If Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(vString) Then
            vString = Strings.Left(vString, Len(vString) - 1)
            gReportSettings.CustomGroupsList = vString
        End If

        ' In case of removing the last values this value will be empty.
        ' So assign the value only if the string does not empty.

        If Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(vString2) Then
            vString2 = Strings.Left(vString2, Len(vString2) - 1)
            gReportSettings.Criteria2 = vString2
        End If

    End Sub
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click

        ' Extract the values from the treeview and add to the string

        If Not IsCriteriaValid(gReportSettings.ReportName) Then Exit Sub

        SaveCriteria(gReportSettings.ReportName)
        gReportSettings.IsDirty = True
        Me.Close()

    End Sub
    ''' <summary>
    ''' Criteria 1 always needs at least one checked node. The second tree needs one only if
    ''' LoadCriteria left it visible. The counters stop at 1 because of Exit For, so they act as
    ''' flags.
    ''' </summary>
    Private Function IsCriteriaValid(ByRef pReportID As String) As Boolean
        ' To validate whether criteria values were selected for both or all

        Dim vCount As Short
        Dim vReportID As Short
        Dim vCriteria1Checked As Short
        Dim vCriteria2Checked As Short
        Dim vRetVal As Boolean
        Dim vTreeView As System.Windows.Forms.TreeView

        vTreeView = Nothing

        vCriteria1Checked = 0

        For vCount = 0 To tvwCriteria1.Nodes.Count - 1
            If tvwCriteria1.Nodes.Item(vCount).Checked Then
                vCriteria1Checked = vCriteria1Checked + 1
                Exit For
            End If
        Next vCount

        ' Get the report id

        vReportID = Replace(pReportID, "Report", "")

        If vReportID < 100 Then
            vTreeView = tvwCriteria2
        ElseIf vReportID > 100 And vReportID < 300 Then
            vTreeView = tvwAccounts
        Else
            vTreeView = tvwCriteria2
        End If

        vCriteria2Checked = 0

        For vCount = 0 To vTreeView.Nodes.Count - 1
            If vTreeView.Nodes.Item(vCount).Checked Then
                vCriteria2Checked = vCriteria2Checked + 1
                Exit For
            End If
        Next vCount

        ' Validate whether atleast 1 values was selected for both criteria1 and criteria 2 or 
        ' Atleast 1 values was selected for criteria1 or criteria 2 or 

        vRetVal = vCriteria1Checked > 0

        If Not vRetVal Then
            ' The message drops the label's last character, so a label such as "Rights:" reads as
            ' "Rights".
            MsgBox("The selected criteria is invalid for " & Strings.Left(lblCriteria1.Text, Len(lblCriteria1.Text) - 1), MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
            Exit Function
        End If

        If vRetVal Then

            If Not vTreeView Is Nothing Then
                If vTreeView.Visible Then
                    vRetVal = (vCriteria1Checked > 0) And (vCriteria2Checked > 0)
                    If Not vRetVal Then
                        MsgBox("The selected criteria is invalid for " & Strings.Left(lblCriteria2.Text, Len(lblCriteria2.Text) - 1), MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                    End If
                End If
            End If

        End If

        IsCriteriaValid = vRetVal

    End Function

    ''' <summary>
    ''' Only nodes with a non-empty Tag (custom account rows) can be removed. Fixed criteria nodes
    ''' are ignored.
    ''' </summary>
    Private Sub cmdRemove_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdRemove.Click

        ' To remove selected datas from treeview

        Dim vNodeName As String
        Dim vRepID As String
        Dim vPrevNodeName As String

        If tvwAccounts.SelectedNode Is Nothing Then
            Exit Sub
        End If

        If tvwAccounts.SelectedNode.Tag = "" Then
            Exit Sub
        End If
        vNodeName = tvwAccounts.SelectedNode.Name

        ' The neighbour is captured before removal so selection can move to it afterwards. The
        ' next node is preferred, then the previous one.
        If tvwAccounts.Nodes.Item(vNodeName).NextNode Is Nothing Then
            vPrevNodeName = tvwAccounts.Nodes.Item(vNodeName).PrevNode.Name
        Else
            vPrevNodeName = tvwAccounts.Nodes.Item(vNodeName).NextNode.Name
        End If

        tvwAccounts.Nodes.RemoveByKey(vNodeName)

        vRepID = gReportSettings.ReportName
        ' The node key is the lowercased NodeText from LoadCriteria, so the filter compares
        ' against lcase(NodeText). The matching tblCriteria2 rows for this report are deleted too,
        ' always through the TempScheduleInfo DbName path.
        ReportHelpers.DeleteTableRows("tbltCustomList", StartupModule.GObj_DataHandler.DbName("TempScheduleInfo"), "ReportID = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(vRepID) & " and lcase(NodeText) = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(vNodeName))

        ReportHelpers.DeleteTableRows("tblCriteria2", StartupModule.GObj_DataHandler.DbName("TempScheduleInfo"), "ReportID = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(vRepID) & " and lcase(Criteria2) = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(vNodeName))

        tvwAccounts.SelectedNode = tvwAccounts.Nodes.Item(vPrevNodeName)

    End Sub

    ''' <summary>
    ''' Builds the nodes first, then ticks the saved selections, which needs the nodes to already
    ''' exist.
    ''' </summary>
    Private Sub frmCriteria_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        LoadCriteria(gReportSettings.ReportName)
        LoadSelectedCriteria(gReportSettings.ReportName)

    End Sub

    ''' <summary>
    ''' On Error Resume Next makes a saved value with no matching node a silent skip. In that case
    ''' Nodes.Item returns Nothing and setting Checked raises an error that is passed over.
    ''' </summary>
    Private Sub LoadSelectedCriteria(ByRef pReportID As String)
        On Error Resume Next

        ' Enlist all values of selected criteria

        Dim vRst As Object
        Dim vCriteria1 As Object
        Dim vCriteria2 As Object
        Dim i As Short
        Dim vReportID As Short
        Dim vCriteria2Required As Boolean
        Dim vCriteria2Name As String
        Dim vIsAccount As Boolean
        Dim vTreeView As System.Windows.Forms.TreeView

        vTreeView = Nothing
        vRst = Nothing

        Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor

        vRst = New NTFSAuditorManager.Reports

        vRst.GObj_DataHandler = StartupModule.GObj_DataHandler
        StartupModule.GObj_DataHandler.GStr_Tab = "Reports" & "-" & pReportID

        vCriteria2Required = vRst.IsCriteria2Required(pReportID)

        If vCriteria2Required Then
            ' Fills vCriteria1 and, when criteria 2 is required, vCriteria2 with the saved values
            ' for this report.
            Call ReportHelpers.GetCriteriaSettings(pReportID, vCriteria1, vCriteria2, "")
        Else
            Call ReportHelpers.GetCriteriaSettings(pReportID, vCriteria1, Nothing, "2")
        End If


        vRst = Nothing

        For i = 0 To UBound(vCriteria1)
            ' Values are trimmed and lowercased to match the keys given to the nodes in
            ' LoadCriteria.
            tvwCriteria1.Nodes.Item(LCase(Trim(vCriteria1(i)))).Checked = True
        Next i

        ' To get the report id for checking the tree view

        If vCriteria2Required Then
            vIsAccount = False
            vReportID = Replace(pReportID, "Report", "")

            ' There is no Else here, so for ids of 100 or from 300 upward vTreeView stays Nothing.
            ' The errors from the loop below are then swallowed.
            If vReportID < 100 Then
                vTreeView = tvwCriteria2
            ElseIf vReportID > 100 And vReportID < 300 Then
                vTreeView = tvwAccounts
                vIsAccount = True
            End If

            For i = 0 To UBound(vCriteria2)

                If Not vIsAccount Then
                    vCriteria2Name = LCase(vCriteria2(i))
                Else
                    ' Account entries carry a two-character prefix, so "..everyone" becomes the
                    ' key "everyone".
                    vCriteria2Name = LCase(Mid(vCriteria2(i), 3))
                End If

                vTreeView.Nodes.Item(vCriteria2Name).Checked = True
            Next i

        End If

        Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default

    End Sub

End Class
End Namespace
