Namespace NTFSSECURITYMANAGEMENTSUITE
''' <summary>
''' The summary of a permission task or saved search: the task, its folders, accounts,
''' permissions and options, one line each, in a read-only text box. lus is the caption above the
''' text; the callers show it. The report helpers open it under the name AppliedPermissionsDialog.
''' </summary>
Public Class SearchSummaryForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents lus As New Label
    Private txtSummary As New TextBox
    Private WithEvents cmdOK As New Button

    Public Sub New()
        Text = "Summary"
        ClientSize = New Size(520, 380)
        StartPosition = FormStartPosition.CenterParent
        lus.Text = "The task was run with the following settings:"
        lus.Dock = DockStyle.Top
        lus.Visible = False
        txtSummary.Multiline = True
        txtSummary.ReadOnly = True
        txtSummary.ScrollBars = ScrollBars.Both
        txtSummary.Dock = DockStyle.Fill
        cmdOK.Text = "OK"
        cmdOK.Dock = DockStyle.Bottom
        cmdOK.DialogResult = DialogResult.OK
        Controls.Add(txtSummary)
        Controls.Add(lus)
        Controls.Add(cmdOK)
        AcceptButton = cmdOK
    End Sub

    Private Sub AddLine(ByVal strCaption As String, ByVal objValue As Object)
        Dim strValue As String
        If objValue Is Nothing Then
            strValue = String.Empty
        ElseIf TypeOf objValue Is String Then
            strValue = CStr(objValue)
        ElseIf TypeOf objValue Is ListView Then
            strValue = String.Join(", ", CType(objValue, ListView).Items.Cast(Of ListViewItem)().Select(Function(i) i.Text))
        ElseIf TypeOf objValue Is IEnumerable Then
            strValue = String.Join(", ", CType(objValue, IEnumerable).Cast(Of Object)().Select(Function(o) CStr(o)))
        Else
            strValue = CStr(objValue)
        End If
        txtSummary.AppendText(strCaption & ": " & strValue & vbCrLf)
    End Sub

    Public Sub LoadAppliedpermissionDetailsforGrant(ByVal Managertask As String, ByVal pathlst As List(Of String), ByVal selectedAccountlist As List(Of String), ByVal permissions As List(Of String), ByVal ACEtype As String, ByVal Applyontotype As String, ByVal Reportname As String)
        AddLine("Task", Managertask) : AddLine("Folders", pathlst) : AddLine("Accounts", selectedAccountlist)
        AddLine("Permissions", permissions) : AddLine("Access type", ACEtype) : AddLine("Apply onto", Applyontotype) : AddLine("Report", Reportname)
    End Sub

    Public Sub LoadAppliedpermissionDetailsforManageShare(ByVal Managertask As String, ByVal pathlst As List(Of String), ByVal selectedAccountlist As List(Of String), ByVal permissions As List(Of String), ByVal ACEtype As String, ByVal Applyontotype As String, ByVal Reportname As String)
        LoadAppliedpermissionDetailsforGrant(Managertask, pathlst, selectedAccountlist, permissions, ACEtype, Applyontotype, Reportname)
    End Sub

    Public Sub LoadAppliedpermissionDetailsforCopy(ByVal Managertask As String, ByVal sourcepathlst As List(Of String), ByVal targetpathlst As List(Of String), ByVal selectedAccountlist As ListView, ByVal Reportname As String)
        AddLine("Task", Managertask) : AddLine("Source folders", sourcepathlst) : AddLine("Target folders", targetpathlst)
        AddLine("Accounts", selectedAccountlist) : AddLine("Report", Reportname)
    End Sub

    Public Sub LoadAppliedpermissionDetailsforApplyCAP(ByVal Managertask As String, ByVal pathlst As List(Of String), ByVal policyname As String, ByVal SelectedOptions As List(Of String), ByVal Reportname As String)
        AddLine("Task", Managertask) : AddLine("Folders", pathlst) : AddLine("Central access policy", policyname)
        AddLine("Options", SelectedOptions) : AddLine("Report", Reportname)
    End Sub

    Public Sub LoadAppliedpermissionDetailsforRevokeCAP(ByVal Managertask As String, ByVal pathlst As List(Of String), ByVal policyname As String, ByVal RevokeCAP As Boolean, ByVal RevokeSpecifiedCAP As Boolean, ByVal Applymode As Boolean, ByVal IncludeFiles As Boolean, ByVal Reportname As String)
        AddLine("Task", Managertask) : AddLine("Folders", pathlst)
        AddLine("Central access policy", If(RevokeSpecifiedCAP, policyname, "Any applied policy"))
        AddLine("Include files", If(IncludeFiles, "Yes", "No")) : AddLine("Report", Reportname)
    End Sub

    Public Sub loadAppliedpermissionDetailforRevoke(ByVal Managertask As String, ByVal pathlst As List(Of String), ByVal selectedAccountlist As List(Of String), ByVal permissions As List(Of String), ByVal ACEtype As List(Of String), ByVal Applyontotype As String, ByVal Reportname As String, ByVal OrphanedSIDs As List(Of String), ByVal strAceOption As String, ByVal lstOfAccounts As Dictionary(Of List(Of String), List(Of String)))
        AddLine("Task", Managertask) : AddLine("Folders", pathlst) : AddLine("Accounts", selectedAccountlist)
        AddLine("Permissions", permissions) : AddLine("Access types", ACEtype) : AddLine("Apply onto", Applyontotype)
        AddLine("Orphaned SIDs", OrphanedSIDs) : AddLine("Entries", strAceOption) : AddLine("Report", Reportname)
    End Sub

    Public Sub LoadAppliedpermissionDetailforCopyAccount(ByVal Managertask As String, ByVal pathlst As List(Of String), ByVal selectedReplacelist As List(Of String), ByVal selectedAccountlist As List(Of String), ByVal permissions As List(Of String), ByVal ACEtype As String, ByVal Applyontotype As String, ByVal Reportname As String, ByVal Selectedoptions As List(Of String), ByVal blnStatus As Boolean, ByVal lstDetails As List(Of String))
        AddLine("Task", Managertask) : AddLine("Folders", pathlst) : AddLine("Copy permissions from", selectedReplacelist)
        AddLine("Copy permissions to", selectedAccountlist) : AddLine("Permissions", permissions) : AddLine("Access type", ACEtype)
        AddLine("Apply onto", Applyontotype) : AddLine("Options", Selectedoptions) : AddLine("Report", Reportname)
    End Sub

    Public Sub LoadNewSearchSummaryforManagerReport(ByVal objReportInfo As BuiltinReportSelectionInfo)
        AddLine("Report", objReportInfo.ReportName) : AddLine("Search", objReportInfo.SearchReportName)
        AddLine("Folders", objReportInfo.SharedFolderList) : AddLine("Accounts", objReportInfo.SelectedAccounts)
    End Sub

End Class
End Namespace
