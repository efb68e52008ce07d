' Helpers for scheduled report setup and the selection controls around it. Two subs look up the
' scheduled reports stored for a task, using ADODB when the backend is Microsoft Access and the Ex
' helpers otherwise. Only the first returned row is used to fill the caller's optional ByRef
' outputs: the report category and whether a user list or share list must be chosen. The remaining
' members inspect WinForms controls: they empty a tree node, test whether a list, grid or tree
' holds a selection, and find a grid column by its bracketed header text. Each open and close step
' picks its branch by checking ADConnectionManager.BackEndDatabase again.
Imports Microsoft.VisualBasic.ErrObject
Imports System.IO
Imports Microsoft.Win32
Imports Pelvera.Win32
Imports System.Math
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports Pelvera.NTFSManager.ACL
Imports Pelvera.NTFSManager.Analyser
Imports NTFSAuditorManager
Imports NTFSSecurityManagementSuiteCommon
Imports DocumentFormat.OpenXml
Namespace NtfsSecurityReports
Partial Module ReportHelpers

    ''' <summary>
    ''' An output is written only when the caller passes a non-Nothing value, so omitted optional
    ''' arguments are skipped. Only the first row is read, and rows are ordered by report name, so
    ''' for a task holding reports "B" and "A" the results come from "A". If the task has no rows,
    ''' the outputs keep their incoming values.
    ''' </summary>
    Public Sub GetScheduledReportUserAndShareListSelectionProperties(ByRef strTaskName As String, ByRef strDBName As String, ByVal strResName As String, Optional ByRef vScheduledReportCategory As Object = Nothing, Optional ByRef vReportRequiresUsersListSelection As Object = Nothing, Optional ByRef vReportRequiresSharesListSelection As Object = Nothing)
        Dim bResult As Boolean
        Dim CN As Object = Nothing
        Dim objReports As Object
        Dim objRS As Object = Nothing
        Dim bOpenRS As Boolean
        Dim eReportCategory As ReportWizardForm.ReportCategories
        bResult = False
        bOpenRS = False
        ' On Access the ADODB connection object is created here before OpenConnection uses it. On
        ' the other backend, CN starts as Nothing and OpenDBConnectionEx receives it ByRef.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            CN = CreateObject("ADODB.Connection")
            bResult = OpenConnection(CN, strDBName)
        Else
            bResult = OpenDBConnectionEx(CN, strDBName)
        End If
        If bResult = True Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objRS = CreateObject("ADODB.Recordset")
                bOpenRS = OpenRecordSet(objRS, "Select [TaskName], [Report Name], [Export], [Export Path], [Export Format] from [tblScheduledReports] where taskname=" & Quotes(strTaskName) & " order by [Report Name]", CN, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly)
            Else
                ' On the non-Access backend the table name is built from GetSQLTablesName and then
                ' strResName, in that order, placed in front of tblScheduledReports.
                bOpenRS = NTFSSecurityManagementSuiteCommon.mGlob.OpenRecordsetEx(CN, objRS, "Select [TaskName], [Report Name], [Export], [Export Path], [Export Format] from [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strResName & "tblScheduledReports] where taskname=" & Quotes(strTaskName) & " order by [Report Name]")
            End If
            If bOpenRS = True Then
                If Not objRS.EOF = True Then
                    objReports = New Reports
                    ' Unknown is set as the default just before the lookup replaces it.
                    eReportCategory = ReportWizardForm.ReportCategories.BuiltinReportCategory_Unknown
                    eReportCategory = objReports.GetReportCategoryIDForReport(objRS("Report Name").Value)

                    If Not (IsNothing(vScheduledReportCategory)) Then vScheduledReportCategory = eReportCategory

                    ' For Unknown and domain user resource reports, both flags are forced to False
                    ' without asking Reports whether a selection is needed.
                    If eReportCategory = ReportWizardForm.ReportCategories.BuiltinReportCategory_Unknown Or eReportCategory = ReportWizardForm.ReportCategories.BuiltinReportCategory_DOMAIN_USER_RESOURCE_REPORTS Then
                        If Not (IsNothing(vReportRequiresUsersListSelection)) Then vReportRequiresUsersListSelection = False
                        If Not (IsNothing(vReportRequiresSharesListSelection)) Then vReportRequiresSharesListSelection = False
                    Else
                        If Not (IsNothing(vReportRequiresUsersListSelection)) Then
                            ' The flag is set to False first, so it holds a Boolean before the
                            ' Reports check replaces it with the real answer.
                            vReportRequiresUsersListSelection = False
                            vReportRequiresUsersListSelection = objReports.IsUsersListSelectionRequired(objRS("Report Name").Value)
                        End If
                        If Not (IsNothing(vReportRequiresSharesListSelection)) Then
                            vReportRequiresSharesListSelection = False
                            vReportRequiresSharesListSelection = objReports.IsSharesListSelectionRequired(objRS("Report Name").Value)
                        End If
                    End If
                    objReports = Nothing
                End If
                ' This closes the recordset with the helper that matches the backend that opened
                ' it.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseRecordset(objRS, True)
                Else
                    CloseRecordsetEx(objRS)
                End If
            End If
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseConnection(CN)
            Else

                CloseDBConnectionEx(CN)
            End If
        End If
        ' This cleanup runs even when the connection or recordset failed to open. After a
        ' successful open, the objects were already closed inside the block above, so each close
        ' helper is called a second time.
        objReports = Nothing
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            CloseRecordset(objRS, True)
        Else
            CloseRecordsetEx(objRS)
        End If
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            CloseConnection(CN)
        Else
            CloseDBConnectionEx(CN)
        End If
    End Sub

    ''' <summary>
    ''' This matches the sub above, with two differences. The category is always
    ''' SECURITY_VULNERABILITIES_PERMISSIONS_REPORTS and is not looked up, and there is no category
    ''' case that forces the flags to False. Both flags come from the security vulnerability checks,
    ''' using the alphabetically first report of the task.
    ''' </summary>
    Public Sub GetScheduledVulnerReportUserAndShareListSelectionProperties(ByRef strTaskName As String, ByRef strDBName As String, ByVal strResName As String, Optional ByRef vScheduledReportCategory As Object = Nothing, Optional ByRef vReportRequiresUsersListSelection As Object = Nothing, Optional ByRef vReportRequiresSharesListSelection As Object = Nothing)
        Dim bResult As Boolean
        Dim CN As Object = Nothing
        Dim objReports As Object
        Dim objRS As Object = Nothing
        Dim bOpenRS As Boolean
        Dim eReportCategory As ReportWizardForm.ReportCategories
        bResult = False
        bOpenRS = False
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            CN = CreateObject("ADODB.Connection")
            bResult = OpenConnection(CN, strDBName)
        Else
            bResult = OpenDBConnectionEx(CN, strDBName)
        End If
        If bResult = True Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objRS = CreateObject("ADODB.Recordset")
                bOpenRS = OpenRecordSet(objRS, "Select [TaskName], [Report Name], [Export], [Export Path], [Export Format] from [tblScheduledReports] where taskname=" & Quotes(strTaskName) & " order by [Report Name]", CN, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly)
            Else
                bOpenRS = NTFSSecurityManagementSuiteCommon.mGlob.OpenRecordsetEx(CN, objRS, "Select [TaskName], [Report Name], [Export], [Export Path], [Export Format] from [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strResName & "tblScheduledReports] where taskname=" & Quotes(strTaskName) & " order by [Report Name]")
            End If
            If bOpenRS = True Then
                If Not objRS.EOF = True Then

                    objReports = New Reports
                    ' The category is fixed here, whatever the stored report name is.
                    eReportCategory = ReportWizardForm.ReportCategories.SECURITY_VULNERABILITIES_PERMISSIONS_REPORTS

                    If Not (IsNothing(vScheduledReportCategory)) Then vScheduledReportCategory = eReportCategory

                    If Not (IsNothing(vReportRequiresUsersListSelection)) Then
                        vReportRequiresUsersListSelection = False
                        vReportRequiresUsersListSelection = objReports.IsUsersListSelectionRequiredForSecurityVulnerabilities(objRS("Report Name").Value)
                    End If

                    If Not (IsNothing(vReportRequiresSharesListSelection)) Then
                        vReportRequiresSharesListSelection = False
                        vReportRequiresSharesListSelection = objReports.IsSharesListSelectionRequiredForSecurityVulnerabilities(objRS("Report Name").Value)
                    End If

                    objReports = Nothing
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseRecordset(objRS, True)
                Else
                    CloseRecordsetEx(objRS)
                End If
            End If
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseConnection(CN)
            Else

                CloseDBConnectionEx(CN)
            End If
        End If
        ' As above, the recordset and connection are closed again whatever the outcome of the open
        ' calls.
        objReports = Nothing
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            CloseRecordset(objRS, True)
        Else
            CloseRecordsetEx(objRS)
        End If
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            CloseConnection(CN)
        Else
            CloseDBConnectionEx(CN)
        End If
    End Sub

    ''' <summary>
    ''' Nothing is done when RootNode is Nothing or has no direct children; GetNodeCount(False)
    ''' counts only direct children. Otherwise each pass removes RootNode's current first child,
    ''' which takes that child's descendants with it. The loop ends once FirstNode is Nothing.
    ''' </summary>
    Public Sub ClearChildNodes(ByRef objTreeview As System.Windows.Forms.TreeView, ByRef RootNode As TreeNode)
        If RootNode Is Nothing Then Exit Sub
        If RootNode.GetNodeCount(False) <= 0 Then Exit Sub
        Do
            objTreeview.Nodes.Remove(RootNode.Nodes(0))
        Loop Until RootNode.FirstNode Is Nothing
    End Sub

    ''' <summary>
    ''' Returns True as soon as a row's first cell holds anything other than one of the two "Click
    ''' here" prompt texts, since those rows are entry prompts and not selections. If the grid is
    ''' empty or holds only prompt rows, the function keeps its default value of False. For example,
    ''' with a prompt row followed by a folder row, the function returns True at the second row.
    ''' </summary>
    Public Function IsAnySharedFolderSelectedInListviewBR(ByVal objListView As DataGridView) As Boolean
        Dim nLoop As Short = 0
        For nLoop = 0 To objListView.Rows.Count - 1
            If Not (objListView.Rows(nLoop).Cells(0).Value = "Click here to add server or shared folder") And Not (objListView.Rows(nLoop).Cells(0).Value = "Click here to add shared folder") Then
                IsAnySharedFolderSelectedInListviewBR = True
                Exit Function
            End If
        Next
    End Function

    ''' <summary>
    ''' Any item at all counts as a selection, whatever its selected or checked state. Only an empty
    ''' list returns False.
    ''' </summary>
    Public Function IsAnySharedFolderSelectedInListview(ByVal objListView As ListView) As Boolean
        Dim nLoop As Short = 0
        For nLoop = 0 To objListView.Items.Count - 1
            IsAnySharedFolderSelectedInListview = True
            Exit Function
        Next
    End Function

    ''' <summary>
    ''' Only top-level nodes are examined. A checked child under an unchecked top-level node does
    ''' not count, and an empty tree returns False.
    ''' </summary>
    Public Function IsAnySharedFolderSelectedInTreeview(ByVal objListView As TreeView) As Boolean
        Dim nLoop As Short = 0
        For nLoop = 0 To objListView.Nodes.Count - 1
            If objListView.Nodes(nLoop).Checked = True Then
                IsAnySharedFolderSelectedInTreeview = True
                Exit Function
            End If
        Next
    End Function

    ''' <summary>
    ''' Returns the zero-based index of the first column whose header text, wrapped in brackets,
    ''' equals strFieldName, or -1 when no column matches. The caller must include the brackets:
    ''' "[Owner]" matches a column headed Owner, but "Owner" matches nothing.
    ''' </summary>
    Public Function IsFieldPresentInGrid(ByRef objGrid As Object, ByVal strFieldName As String) As Short
        Dim nLoop As Short
        IsFieldPresentInGrid = -1
        For nLoop = 0 To objGrid.ColumnCount - 1
            If "[" & objGrid.Columns(nLoop).HeaderText & "]" = strFieldName Then
                IsFieldPresentInGrid = nLoop
                Exit Function
            End If
        Next nLoop
    End Function

End Module
End Namespace
