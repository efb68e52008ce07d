' Rebuilds the tblSchedules rows in the TempScheduleInfo store. For each report node it deletes
' the tab's existing rows, saves the host input option, and appends one row per usable server
' node. It works against either an Access database through a late-bound ADODB connection or SQL
' Server through the helper "Ex" routines. Rows are appended through a recordset opened with a
' "where 1=2" query, so it returns no rows and serves only for AddNew. The two save routines
' differ in how they derive the source name and in whether trust-report rows are gated. The last
' two routines search a TreeView recursively for a checked node with a target tag, or fall back to
' a checked count.
Imports System.Runtime.InteropServices

Imports System.Resources
Imports System.IO.StringWriter
Imports System.Text.Encoding
Imports System.ServiceModel

Imports NTFSSecurityManagementSuiteCommon.GlobalVariableDeclarationCommon
Imports NTFSSecurityManagementSuiteCommon.FileDirReports
Imports NTFSSecurityManagementSuiteCommon.Auditequest
Imports NTFSSecurityManagementSuiteCommon.FileDir
Imports NTFSSecurityManagementSuiteCommon.NTFSAuditor
Imports NTFSSecurityManagementSuiteCommon.NTFSChangeAuditor
Imports NTFSSecurityManagementSuiteCommon.CustomizedReports


Namespace NtfsSecurityReports
Partial Friend Class frmEnterpriseWithShares
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

#End Region
    ''' <summary>
    ''' reportNodes and serverNodes are late-bound and must expose a Nodes collection whose items
    ''' have Name and Text. If the backend is neither Access nor SQL Server, no connection is opened
    ''' and the routine does nothing.
    ''' </summary>
    Private Sub SaveScheduleRecords(ByRef reportNodes As Object, ByRef serverNodes As Object, ByRef useHostInput As Boolean, ByRef hostSource As NTFSSecurityManagementSuiteCommon.mVariables.ReportHostInputOptionEnum, Optional ByVal hostInputValue As String = "", Optional ByVal listType As NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileTypeEnum = NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileTypeEnum.spTypeUnknown)
        Dim bProcess As Boolean
        Dim bConnOpen As Boolean = False
        Dim i As Short, j As Short
        Dim retRS As Object = Nothing
        Dim objSrcRs As Object = Nothing
        Dim bRsOpen As Boolean = False
        Dim sTab As String, sSrcName As String
        Dim sCurTName As String = String.Empty
        Dim bTrustOk As Boolean
        ' Computed once before the loop and applied only to the "Domains-Trust" tab; every other
        ' tab is always processed.
        bTrustOk = CheckTrustWarning(tvwApplyToReports, gobjReportInfo.IsDomainReport)

        ' The Access branch creates the ADODB connection itself, while OpenDBConnectionEx fills
        ' retRS for SQL Server. Only SQL Server sets the table-name prefix sCurTName, which stays
        ' empty for Access.
        If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            retRS = CreateObject("ADODB.Connection")
            bConnOpen = ReportHelpers.OpenConnection(retRS, GObj_DataHandler.DbName("TempScheduleInfo"))
        ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            bConnOpen = ReportHelpers.OpenDBConnectionEx(retRS, GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
            sCurTName = GObj_DataHandler.GetTableResName("TempScheduleInfo")
        End If
        ' If the connection fails, nothing is deleted or written for any tab.
        If bConnOpen Then
            For i = 0 To reportNodes.Nodes.Count - 1
                sTab = CStr(reportNodes.Nodes(i).Name)
                bProcess = True
                If (sTab = "Domains-Trust") Then
                    bProcess = bTrustOk
                End If
                If (bProcess) Then
                    ' Deleting before appending makes the save a replacement of that tab's rows.
                    ' When the trust check fails, the old trust rows are kept untouched.
                    retRS.Execute("Delete from [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & sCurTName & "tblSchedules] where [STab] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(sTab), , adExecuteNoRecords)
                End If
                ' The host input option is saved for every tab, including a trust tab whose rows
                ' were not replaced.
                Call ReportHelpers.SaveReportHostInputOption(sTab, Nothing, True, hostSource, hostInputValue, listType)

                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    objSrcRs = CreateObject("ADODB.Recordset")
                    ' The Access query names tblSchedules without the SQL Server prefix parts.
                    bRsOpen = ReportHelpers.OpenRecordSet(objSrcRs, "Select * from tblSchedules where 1=2", retRS, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic)
                ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    bRsOpen = NTFSSecurityManagementSuiteCommon.mGlob.OpenRecordsetEx(retRS, objSrcRs, "Select * from [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & sCurTName & "tblSchedules] where 1=2")
                End If
                ' If the recordset fails to open, this tab's old rows are already gone and none
                ' are added.
                If bRsOpen Then
                    For j = 0 To serverNodes.Nodes.Count - 1
                        ' With no backslash in Name, the node's Text is used. Otherwise the name
                        ' runs from the second character up to the first backslash. For example,
                        ' Name "xSRV01\C$" gives InStr 7 and Mid(Name, 2, 5) = "SRV01".
                        If InStr(CStr(serverNodes.Nodes(j).Name), "\") = 0 Then
                            sSrcName = CStr(serverNodes.Nodes(j).Text)
                        Else
                            sSrcName = Mid(CStr(serverNodes.Nodes(j).Name), 2, InStr(CStr(serverNodes.Nodes(j).Name), "\") - 2)
                        End If
                        ' When bProcess is False, the server loop still runs but adds no rows.
                        If (bProcess = True) Then
                            ' Empty names and the placeholder entry are skipped; the placeholder
                            ' comparison ignores case on both sides.
                            If (Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(sSrcName)) And (sSrcName.ToLower <> "No Servers/Workstations found".ToLower) Then
                                objSrcRs.AddNew()
                                If (useHostInput = True) Then
                                    objSrcRs("Src Name") = sSrcName
                                    ' RLevel is the tab name up to its first hyphen. For example,
                                    ' "Domains-Trust" gives InStr 8 and Mid(sTab, 1, 7) =
                                    ' "Domains". Tab names used with host input are therefore
                                    ' expected to contain a hyphen.
                                    objSrcRs("RLevel") = Mid$(sTab, 1, InStr(sTab, "-") - 1)
                                    objSrcRs("STab") = sTab
                                    objSrcRs("Host Input Option") = hostSource
                                Else
                                    objSrcRs("Src Name") = sSrcName
                                    ' Without host input, the row is marked as a plain selection:
                                    ' RLevel "Reports" and Option "Selected", with no Host Input
                                    ' Option value.
                                    objSrcRs("RLevel") = "Reports"
                                    objSrcRs("STab") = sTab
                                    objSrcRs("Option") = "Selected"
                                End If
                                objSrcRs.Update()
                            End If
                        End If
                    Next
                    ' Each recordset is closed with the helper matching the backend that opened
                    ' it, once per tab, before the next tab opens a new one.
                    If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        ReportHelpers.CloseRecordset(objSrcRs, True)
                    Else
                        ReportHelpers.CloseRecordsetEx(objSrcRs)
                    End If
                End If
            Next
            ' The connection is closed only on the path where it was opened.
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ReportHelpers.CloseConnection(retRS)
            Else
                ReportHelpers.CloseDBConnectionEx(retRS)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same delete-then-append cycle as SaveScheduleRecords, but with no trust check, so every
    ''' tab's rows are replaced. The server node's Name is also stored verbatim instead of being
    ''' parsed.
    ''' </summary>
    Private Sub SaveScheduleRecordsFromNodes(ByRef reportNodes As Object, ByRef serverNodes As Object, ByRef useHostInput As Boolean, ByRef hostSource As NTFSSecurityManagementSuiteCommon.mVariables.ReportHostInputOptionEnum, Optional ByVal hostInputValue As String = "", Optional ByVal listType As NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileTypeEnum = NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileTypeEnum.spTypeUnknown)
        Dim bConnOpen As Boolean = False
        Dim i As Short, j As Short
        Dim retRS As Object = Nothing
        Dim objSrcRs As Object = Nothing
        Dim bRsOpen As Boolean = False
        Dim sTab As String, sNodeName As String
        Dim sCurTName As String = String.Empty
        If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            retRS = CreateObject("ADODB.Connection")
            bConnOpen = ReportHelpers.OpenConnection(retRS, GObj_DataHandler.DbName("TempScheduleInfo"))
        ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            bConnOpen = ReportHelpers.OpenDBConnectionEx(retRS, GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
            sCurTName = GObj_DataHandler.GetTableResName("TempScheduleInfo")
        End If
        If bConnOpen Then
            ' Loop counters are Short, which limits both node collections to 32767 entries.
            For i = 0 To CShort(reportNodes.Nodes.Count - 1)
                sTab = CStr(reportNodes.Nodes(i).Name)
                retRS.Execute("Delete from [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & sCurTName & "tblSchedules] where [STab] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(sTab), , adExecuteNoRecords)
                Call ReportHelpers.SaveReportHostInputOption(sTab, Nothing, True, hostSource, hostInputValue, listType)

                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    objSrcRs = CreateObject("ADODB.Recordset")
                    bRsOpen = ReportHelpers.OpenRecordSet(objSrcRs, "Select * from tblSchedules where 1=2", retRS, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic)
                ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    bRsOpen = NTFSSecurityManagementSuiteCommon.mGlob.OpenRecordsetEx(retRS, objSrcRs, "Select * from [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & sCurTName & "tblSchedules] where 1=2")
                End If
                If bRsOpen Then
                    For j = 0 To serverNodes.Nodes.Count - 1
                        ' Unlike SaveScheduleRecords, neither the node Text nor a backslash prefix
                        ' is used here; the full Name becomes Src Name.
                        sNodeName = serverNodes.Nodes(j).Name
                        If (Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(sNodeName)) And (sNodeName.ToLower <> "No Servers/Workstations found".ToLower) Then
                            objSrcRs.AddNew()
                            If (useHostInput = True) Then
                                objSrcRs("Src Name") = sNodeName
                                objSrcRs("RLevel") = Mid$(sTab, 1, InStr(sTab, "-") - 1)
                                objSrcRs("STab") = sTab
                                objSrcRs("Host Input Option") = hostSource
                            Else
                                objSrcRs("Src Name") = sNodeName
                                objSrcRs("RLevel") = "Reports"
                                objSrcRs("STab") = sTab
                                objSrcRs("Option") = "Selected"
                            End If
                            objSrcRs.Update()
                        End If
                    Next
                    If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        ReportHelpers.CloseRecordset(objSrcRs, True)
                    Else
                        ReportHelpers.CloseRecordsetEx(objSrcRs)
                    End If
                End If
            Next
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ReportHelpers.CloseConnection(retRS)
            Else
                ReportHelpers.CloseDBConnectionEx(retRS)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns True as soon as any node, at any depth, shows the "checked1" image and carries one
    ''' of the target tags; otherwise it returns the default False. When _enumerateNodes is off, the
    ''' tree is not walked, and the result is True only when _checkedCount is exactly 1.
    ''' </summary>
    Private Function HasCheckedNodeWithTag(ByVal tree As TreeView) As Boolean
        Dim node As TreeNode
        Dim bFound As Boolean
        If _enumerateNodes Then
            For Each node In tree.Nodes
                ' Appending "" turns a Nothing tag into an empty string so StartsWith can run. The
                ' equality tests below compare the raw Tag object instead.
                Dim sTag As String = CStr(node.Tag & "")
                If node.ImageKey = "checked1" Then
                    ' A tag matches when it equals one of the fixed names or begins with the fixed
                    ' marker prefix.
                    If (node.Tag = "server" Or node.Tag = "scanserver" Or node.Tag = "domainname" Or node.Tag = "profilename" Or node.Tag = "ShareList" Or node.Tag = "rootscan" Or sTag.StartsWith("*$^&@")) Then
                        HasCheckedNodeWithTag = True
                        Exit Function
                    End If
                End If
                ' FindCheckedTarget tests this top-level node again and then its descendants.
                ' bFound is never reset, but it only becomes True right before the function exits.
                FindCheckedTarget(node, bFound)
                If bFound Then
                    HasCheckedNodeWithTag = True
                    Exit Function
                End If
            Next
        Else
            If _checkedCount = 1 Then
                HasCheckedNodeWithTag = True
            End If
        End If
    End Function
    ''' <summary>
    ''' Depth-first, pre-order search that uses the same image and tag rules as
    ''' HasCheckedNodeWithTag. found is only ever set to True, never cleared, so callers must pass
    ''' it in as False.
    ''' </summary>
    Private Sub FindCheckedTarget(ByVal node As TreeNode, ByRef found As Boolean)
        Dim child As TreeNode
        Dim sTag As String = CStr(node.Tag & "")
        If node.ImageKey = "checked1" Then
            If (node.Tag = "server" Or node.Tag = "scanserver" Or node.Tag = "domainname" Or node.Tag = "profilename" Or node.Tag = "ShareList" Or node.Tag = "rootscan" Or sTag.StartsWith("*$^&@")) Then
                found = True
                Exit Sub
            End If
        End If

        ' Stops at the first match, so remaining siblings and subtrees are not visited once found
        ' is True.
        For Each child In node.Nodes
            FindCheckedTarget(child, found)
            If found Then Exit Sub
        Next
    End Sub
End Class
End Namespace
