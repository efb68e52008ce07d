Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.IO
Imports Microsoft.Win32
Imports System.DirectoryServices
Imports System.Runtime.InteropServices
Imports System.ServiceProcess
Imports System.Security.Principal
Imports System.Security.AccessControl
Imports NtfsSecurityReports
Imports NTFSSecurityManagementSuiteCommon


Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmReplacePermissionsWizard
    Inherits System.Windows.Forms.Form

    Public Sub LoadAllAccountsListToListView_Profile(ByRef objgrdview As System.Windows.Forms.DataGridView, ByRef Servernames As List(Of String), ByRef strFilter As String, ByRef strDBName As String)
        On Error Resume Next
        Dim oleAdapter As OleDbDataAdapter
        Dim oleConn As OleDbConnection
        Dim sqlConn As SqlConnection
        Dim resultSet As DataSet
        Dim sqlAdapter As SqlDataAdapter
        Dim dcQuery As String = String.Empty
        Dim strServername As String = String.Empty
        For Each Server In Servernames
            strServername = strServername & "'\\" & Replace(Server, "'", "''") & "',"
        Next
        If ISEmpty(strServername) = False Then
            strServername = Strings.Left(strServername, Len(strServername) - 1)
        End If

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

            If ISEmpty(strFilter) Then
                dcQuery = "Select distinct [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName] in ( " & strServername & ")"
            Else
                dcQuery = "Select distinct [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName] in (" & strServername & ")  And [Account Type] in (" & strFilter & ") order by [Account Name]"
            End If
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            If ISEmpty(strFilter) Then
                dcQuery = "Select distinct [Account Name],[Account Type],[ServerName] from [" & strDBName & "].dbo.[EnumerationtblAllAccounts] where [ServerName] in ( " & strServername & ")"
            Else
                dcQuery = "Select distinct [Account Name],[Account Type],[ServerName] from [" & strDBName & "].dbo.[EnumerationtblAllAccounts] where [ServerName] in (" & strServername & ")  And [Account Type] in (" & strFilter & ") order by [Account Name]"
            End If
        End If

        oleConn = Nothing
        oleAdapter = Nothing
        sqlConn = Nothing
        objgrdview.DataSource = Nothing
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            If OpenOLEDBConnection(oleConn, strDBName) Then
                oleAdapter = New OleDb.OleDbDataAdapter(dcQuery, oleConn)
                resultSet = New DataSet
                oleAdapter.Fill(resultSet, "ResultTable")
                objgrdview.DataSource = resultSet.Tables("ResultTable")
            End If
            CloseOLEDBConnection(oleConn)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            If ReportHelpers.OpenSQLConnection(sqlConn, "") Then
                sqlAdapter = New SqlDataAdapter(dcQuery, sqlConn)
                resultSet = New DataSet
                sqlAdapter.Fill(resultSet, "ResultTable")
                objgrdview.DataSource = resultSet.Tables("ResultTable")
                sqlAdapter = Nothing
            End If
            ReportHelpers.CloseSQLConnection(sqlConn, False)
        End If
    End Sub

    Public Sub LoadAllAccountsListToListView(ByVal dcQuery As String, ByRef objgrdview As System.Windows.Forms.DataGridView, ByRef ServerName As String, ByRef strFilter As String, ByRef strDBName As String)
        On Error Resume Next
        Dim accountsAdapter As OleDbDataAdapter
        Dim queryAdapter As OleDbDataAdapter
        Dim oleConn As OleDbConnection
        Dim sqlConn As SqlConnection
        Dim resultSet As DataSet
        Dim sqlAccountsAdapter, sqlQueryAdapter As SqlDataAdapter
        Dim strAlAct As String = String.Empty

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            If ISEmpty(strFilter) Then
                strAlAct = "Select [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName]  = " & Quotes("\\" & ServerName) & ""
            Else
                strAlAct = "Select [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName]  = " & Quotes("\\" & ServerName) & " And [Account Type] in (" & strFilter & ") order by [Account Name]"
            End If
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            If ISEmpty(strFilter) Then
                strAlAct = "Select [Account Name],[Account Type],[ServerName] from [" & strDBName & "].dbo.[EnumerationtblAllAccounts] where [ServerName] = " & Quotes("\\" & ServerName) & ""
            Else
                strAlAct = "Select [Account Name],[Account Type],[ServerName] from [" & strDBName & "].dbo.[EnumerationtblAllAccounts] where [ServerName] = " & Quotes("\\" & ServerName) & " And [Account Type] in (" & strFilter & ") order by [Account Name]"
            End If
        End If


        oleConn = Nothing
        accountsAdapter = Nothing
        queryAdapter = Nothing
        sqlConn = Nothing
        objgrdview.DataSource = Nothing
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            If OpenOLEDBConnection(oleConn, strDBName) Then

                accountsAdapter = New OleDb.OleDbDataAdapter(strAlAct, oleConn)
                queryAdapter = New OleDb.OleDbDataAdapter(dcQuery, oleConn)

                resultSet = New DataSet

                accountsAdapter.Fill(resultSet, "ResultTable")
                queryAdapter.Fill(resultSet, "ResultTable")

                objgrdview.DataSource = resultSet.Tables("ResultTable")
            End If
            CloseOLEDBConnection(oleConn)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            If ReportHelpers.OpenSQLConnection(sqlConn, "") Then

                sqlAccountsAdapter = New SqlDataAdapter(strAlAct, sqlConn)
                sqlQueryAdapter = New SqlDataAdapter(dcQuery, sqlConn)

                resultSet = New DataSet

                sqlAccountsAdapter.Fill(resultSet, "ResultTable")
                sqlQueryAdapter.Fill(resultSet, "ResultTable")

                objgrdview.DataSource = resultSet.Tables("ResultTable")
                sqlAccountsAdapter = Nothing
            End If
            ReportHelpers.CloseSQLConnection(sqlConn, False)
        End If
    End Sub
    Private Sub LoadSelectionSummary()
        Try
            Dim mycount As Integer = 0
            Dim strTarget As String
            Dim dRst As System.Windows.Forms.DataGridViewRow
            DescriptionTextBox.Clear()
            MakeBold(vbCrLf.ToString, DescriptionTextBox)
            MakeBold("Selected Shared Folder(s)/File(s):" & vbCrLf, DescriptionTextBox)
            If PermissionsGrid.Rows.Count > 1 Then
                For CurrentRowIndex = 0 To PermissionsGrid.Rows.Count - 1
                    If Not PermissionsGrid.Rows(CurrentRowIndex).Cells(0).Value = "Click here to add shared folder" Then
                        strTarget = PermissionsGrid.Rows(CurrentRowIndex).Cells(0).Value
                        ' Counted apart from the row index, since a new wizard's grid starts with the
                        ' add-folder row and a loaded search's grid does not.
                        mycount += 1
                        MakeNormal(mycount & "." & Space(1) & strTarget & vbCrLf, DescriptionTextBox)
                    End If
                Next
            Else
                If Not PermissionsGrid.Rows(0).Cells(0).Value = "Click here to add shared folder" Then
                    strTarget = PermissionsGrid.Rows(0).Cells(0).Value
                    MakeNormal(Space(1) & strTarget & vbCrLf, DescriptionTextBox)
                End If
            End If

            If ApplyToAllCheckBox.Checked Then
                MakeNormal("Apply to sub-folders." & vbCrLf, DescriptionTextBox)
            End If

            If SearchStartStringList.Count Then
                MakeNormal("Search sub-folders that start with: " & vbCrLf, DescriptionTextBox)
                mycount = 1
                For Each strTarget In SearchStartStringList
                    If String.IsNullOrWhiteSpace(strTarget.Trim()) = False Then
                        MakeNormal(mycount & "." & Space(1) & strTarget & vbCrLf, DescriptionTextBox)
                        mycount += 1
                    End If
                Next
            End If

            If SearchEndStringList.Count Then
                MakeNormal("Search sub-folders that end with: " & vbCrLf, DescriptionTextBox)
                mycount = 1
                For Each strTarget In SearchEndStringList
                    If String.IsNullOrWhiteSpace(strTarget.Trim()) = False Then
                        MakeNormal(mycount & "." & Space(1) & strTarget & vbCrLf, DescriptionTextBox)
                        mycount += 1
                    End If
                Next
            End If

            If ReplaceUptoNlevel Then
                MakeNormal("Include upto " & Subfolderlevel & ReplaceSuffix & " level of sub-folder(s) in the shared folder.  " & vbCrLf, DescriptionTextBox)
            End If

            If ReplaceonNlevel Then
                MakeNormal("Include only " & Subfolderlevel & ReplaceSuffix & " level of sub-folder(s) in the shared folder.  " & vbCrLf, DescriptionTextBox)
            End If

            If ReplaceafterNlevel Then
                MakeNormal("Include folders after " & Subfolderlevel & ReplaceSuffix & " level of sub-folder(s) in the shared folder.  " & vbCrLf, DescriptionTextBox)
            End If

            If ReplaceLeafNodes Then
                MakeNormal("Include only leaf nodes in the shared folder.  " & vbCrLf, DescriptionTextBox)
            End If

            If IncludeSubfoldersCheckBox.Checked Then
                MakeNormal("Include files present inside folders. " & vbCrLf, DescriptionTextBox)
            End If

            MakeBold(vbCrLf.ToString, DescriptionTextBox)
            mycount = 1
            MakeBold("Copy Permissions From:" & vbCrLf, DescriptionTextBox)
            SourceAccountName = SearchTextBox.Text.Trim()
            MakeNormal(mycount & "." & Space(1) & SourceAccountName & vbCrLf, DescriptionTextBox)
            If RecurseCheckBox.Checked Then
                MakeNormal("(Remove source account from the ACL after the copy operation.)" & vbCrLf, DescriptionTextBox)
            End If
            MakeBold(vbCrLf.ToString, DescriptionTextBox)
            MakeBold("Copy Permissions To:" & vbCrLf, DescriptionTextBox)
            mycount = 1
            For Each dRst In AccountsGrid.Rows
                If Not dRst.Cells(0).Value = "Click here to add user or group accounts" Then
                    SourceAccountName = dRst.Cells(0).Value.Trim
                    MakeNormal(mycount & "." & Space(1) & SourceAccountName & vbCrLf, DescriptionTextBox)
                    mycount += 1
                End If
            Next
        Catch objException As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmReplacePermissionWizard", "LoadSelectionSummary")
        End Try
    End Sub
    Public Sub SearchSubPermissionnodes(ByRef PresentNode As TreeNode)
        Dim accentry As TreeNode
        If PresentNode.Nodes.Count > 0 Then
            For Each accentry In PresentNode.Nodes
                If accentry.Checked Then
                    ApplySelectedPermisisonstoAccessList(accentry)
                End If
                SearchSubPermissionnodes(accentry)
            Next
        End If
    End Sub

    Private Function IsValidSearchReport(ByVal myTaskName As String) As Boolean
        Dim myConnection As Object = Nothing
        Dim myRst As Object = Nothing
        Dim retVal As Boolean = False
        Dim isopen As Boolean = False
        Dim IsValidReport As Boolean = False
        Dim strTabName As String = String.Empty
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                myConnection = CreateObject("ADODB.Connection")
                retVal = ReportHelpers.OpenConnection(myConnection, GObj_DataHandler.DbName("Permission Manager"))
                If retVal Then
                    myRst = CreateObject("ADODB.Recordset")
                    myRst = myConnection.Execute("Select count(*) as FldCount from [tblReplaceSearchReports] where [TaskName]=" & Quotes(myTaskName))
                    If myRst.state Then
                        If myRst("FldCount").Value = 0 Then
                            IsValidReport = True
                        ElseIf myRst("FldCount").Value > 0 Then
                            IsValidReport = False
                        End If
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseRecordset(myRst, True)
                Else
                    ReportHelpers.CloseRecordsetEx(myRst)
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseConnection(myConnection)
                Else
                    ReportHelpers.CloseDBConnectionEx(myConnection)
                End If
            Else
                retVal = ReportHelpers.OpenDBConnectionEx(myConnection, GObj_DataHandler.SingleSQLDbName("Permission Manager"))
                strTabName = GObj_DataHandler.GetTableResName("Permission Manager")
                If retVal Then
                    myRst = CreateObject("ADODB.Recordset")
                    myRst = myConnection.Execute("Select count(*) as FldCount from [" & strTabName & "tblReplaceSearchReports] where [TaskName]=" & Quotes(myTaskName))
                    If myRst.state Then
                        If myRst("FldCount").Value = 0 Then
                            IsValidReport = True
                        ElseIf myRst("FldCount").Value > 0 Then
                            IsValidReport = False
                        End If
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    ReportHelpers.CloseRecordset(myRst, True)
                Else
                    ReportHelpers.CloseRecordsetEx(myRst)
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    ReportHelpers.CloseConnection(myConnection)
                Else
                    ReportHelpers.CloseDBConnectionEx(myConnection)
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmReplacePermissionWizard", "IsValidSearchReport")
            Try
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Or ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    ReportHelpers.CloseConnection(myConnection)
                Else
                    ReportHelpers.CloseDBConnectionEx(myConnection)
                End If
            Catch
            End Try
        End Try
        Return IsValidReport
    End Function

    Public Sub ApplySelectedPermisisonstoAccessList(ByVal CurrentNode As TreeNode)
        Select Case (True)
            Case (CurrentNode.Text = "Full Control")
                ApplyPermissionList.Add("Full Control")
            Case (CurrentNode.Text = "Modify")
                If Not ApplyPermissionList.Contains("Full Control") Then
                    ApplyPermissionList.Add("Modify")
                End If
            Case (CurrentNode.Text = "Read and Execute (List folder contents)")
                If Not (ApplyPermissionList.Contains("Full Control") Or ApplyPermissionList.Contains("Modify")) Then
                    ApplyPermissionList.Add("Read and Execute (List folder contents)")
                End If
            Case (CurrentNode.Text = "Read")
                If Not (ApplyPermissionList.Contains("Full Control") Or ApplyPermissionList.Contains("Modify") Or ApplyPermissionList.Contains("Read and Execute (List folder contents)")) Then
                    ApplyPermissionList.Add("Read")
                End If
            Case (CurrentNode.Text = "Write")
                If Not (ApplyPermissionList.Contains("Full Control") Or ApplyPermissionList.Contains("Modify")) Then
                    ApplyPermissionList.Add("Write")
                End If
            Case (CurrentNode.Text = "Traverse Folder/Execute File")
                If Not (ApplyPermissionList.Contains("Full Control") Or ApplyPermissionList.Contains("Modify") Or ApplyPermissionList.Contains("Read and Execute (List folder contents)")) Then
                    ApplyPermissionList.Add("Traverse Folder/Execute File")
                End If
            Case (CurrentNode.Text = "List Folder/Read Data")
                If Not (ApplyPermissionList.Contains("Full Control") Or ApplyPermissionList.Contains("Modify") Or ApplyPermissionList.Contains("Read and Execute (List folder contents)") Or ApplyPermissionList.Contains("Read")) Then
                    ApplyPermissionList.Add("List Folder/Read Data")
                End If
            Case (CurrentNode.Text = "Read Attributes")
                If Not (ApplyPermissionList.Contains("Full Control") Or ApplyPermissionList.Contains("Modify") Or ApplyPermissionList.Contains("Read and Execute (List folder contents)") Or ApplyPermissionList.Contains("Read")) Then
                    ApplyPermissionList.Add("Read Attributes")
                End If
            Case (CurrentNode.Text = "Read Extended Attributes")
                If Not (ApplyPermissionList.Contains("Full Control") Or ApplyPermissionList.Contains("Modify") Or ApplyPermissionList.Contains("Read and Execute (List folder contents)") Or ApplyPermissionList.Contains("Read")) Then
                    ApplyPermissionList.Add("Read Extended Attributes")
                End If

            Case (CurrentNode.Text = "Create Files/Write Data")
                If Not (ApplyPermissionList.Contains("Full Control") Or ApplyPermissionList.Contains("Modify") Or ApplyPermissionList.Contains("Write")) Then
                    ApplyPermissionList.Add("Create Files/Write Data")
                End If
            Case (CurrentNode.Text = "Create Folders/Append Data")
                If Not (ApplyPermissionList.Contains("Full Control") Or ApplyPermissionList.Contains("Modify") Or ApplyPermissionList.Contains("Write")) Then
                    ApplyPermissionList.Add("Create Folders/Append Data")
                End If
            Case (CurrentNode.Text = "Write Attributes")
                If Not (ApplyPermissionList.Contains("Full Control") Or ApplyPermissionList.Contains("Modify") Or ApplyPermissionList.Contains("Write")) Then
                    ApplyPermissionList.Add("Write Attributes")
                End If
            Case (CurrentNode.Text = "Write Extended Attributes")
                If Not (ApplyPermissionList.Contains("Full Control") Or ApplyPermissionList.Contains("Modify") Or ApplyPermissionList.Contains("Write")) Then
                    ApplyPermissionList.Add("Write Extended Attributes")
                End If
            Case (CurrentNode.Text = "Delete Subfolders and Files")
                If Not ApplyPermissionList.Contains("Full Control") Then
                    ApplyPermissionList.Add("Delete Subfolders and Files")
                End If
            Case (CurrentNode.Text = "Delete")
                If Not (ApplyPermissionList.Contains("Full Control") Or ApplyPermissionList.Contains("Modify")) Then
                    ApplyPermissionList.Add("Delete")
                End If
            Case (CurrentNode.Text = "Read Permissions")
                If Not (ApplyPermissionList.Contains("Full Control") Or ApplyPermissionList.Contains("Modify") Or ApplyPermissionList.Contains("Read and Execute (List folder contents)") Or ApplyPermissionList.Contains("Read")) Then
                    ApplyPermissionList.Add("Read Permissions")
                End If
            Case (CurrentNode.Text = "Change Permissions")
                If Not ApplyPermissionList.Contains("Full Control") Then
                    ApplyPermissionList.Add("Change Permissions")
                End If
            Case (CurrentNode.Text = "Take Ownership")
                If Not ApplyPermissionList.Contains("Full Control") Then
                    ApplyPermissionList.Add("Take Ownership")
                End If
        End Select
    End Sub

End Class
End Namespace
