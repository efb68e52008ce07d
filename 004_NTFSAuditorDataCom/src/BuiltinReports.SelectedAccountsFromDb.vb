Imports System.Text
Imports System.Data.OleDb
Imports Pelvera.NTFSSecurityManagementSuite.Common
Imports NTFSSecurityManagementSuiteCommon
Imports System.IO
Imports System.Data.SqlClient
Imports System.DirectoryServices
Imports Pelvera.NTFSAuditor.DynamicAccessControl

Partial Public Class BuiltinReports

    Public Sub GetSelectedAccountsFromDB(ByVal strReportId As String, ByVal strMainFolderPath As String, ByVal strBasicFolderTable As String, ByVal strFolderSecurityTable As String)
        Dim daOleDb As OleDbDataAdapter
        Dim oleDbConn As OleDbConnection
        Dim dsResult As DataSet
        Dim strSelectedAccounts As String = ""
        Dim daSql As SqlDataAdapter
        Dim sqlConn As SqlConnection
        Dim strDatabaseName As String

        oleDbConn = Nothing
        daOleDb = Nothing
        dsResult = Nothing
        sqlConn = Nothing
        daSql = Nothing
        strDatabaseName = DatabaseName
        Try
            If (strReportId = "Report222") Then
                If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                    strSelectedAccounts = "Select  [User Name] " & "From [tblUserGroups-Folders], [tblUserGroups-FolderSecurity] " &
                    "Where [tblUserGroups-Folders].[Host Name] = [tblUserGroups-FolderSecurity].[Host Name]  " &
                    "And [Sub-Folders]=SecFolderName And [Folder Path]=SecFolderPath And [Share Name]=SecShareName  And [User Name] in " &
                    "(Select [Account name] from tblAccountsList where [ReportID] = 'Report222' And [Account Name] <> 'Same as Parent') " &
                    "And ([Share Path] = " & Quotes(strMainFolderPath) & ")"
                Else
                    strSelectedAccounts = "Select  [User Name] " &
                        "From  [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & Me.BRTaskName & Me.TimeStampName & "tblUserGroups-Folders], [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & Me.BRTaskName & Me.TimeStampName & "tblUserGroups-FolderSecurity] " &
                        "Where [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & Me.BRTaskName & Me.TimeStampName & "tblUserGroups-Folders].[Host Name] = [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & Me.BRTaskName & Me.TimeStampName & "tblUserGroups-FolderSecurity].[Host Name]  " &
                        "And [Sub-Folders]=SecFolderName And [Folder Path]=SecFolderPath And [Share Name]=SecShareName  And [User Name] in " &
                        "(Select [Account name] from [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & Me.BRTaskName & Me.TimeStampName & "tblAccountsList] where [ReportID] = " & Quotes(strReportId) & " And [Account Name] <> 'Same as Parent') " & "And ([Share Path] = " & Quotes(strMainFolderPath) & ")"
                End If
            ElseIf (strReportId = "Report223") Then
                If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                    strSelectedAccounts = "Select  [User Name] " & "From [tblUserGroups-Files], [tblUserGroups-FileSecurity] " &
                    "Where [tblUserGroups-Files].[Host Name] = [tblUserGroups-FileSecurity].[Host Name]  " &
                    "And [Folder/File Name]=[SecFolder/FileName] And [Folder/File Path] = [SecFolder/FilePath] And [Share Name]=[SecShareName]  And [User Name] in " &
                    "(Select [Account name] from tblAccountsList where [ReportID] = 'Report223' And [Account Name] <> 'Same as Parent') " &
                    "And ([Share Path] = " & Quotes(strMainFolderPath) & ")"
                Else
                    strSelectedAccounts = "Select  [User Name] " &
                       "From [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & Me.BRTaskName & Me.TimeStampName & "tblUserGroups-Files], [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & Me.BRTaskName & Me.TimeStampName & "tblUserGroups-FileSecurity] " &
                       "Where [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & Me.BRTaskName & Me.TimeStampName & "tblUserGroups-Files].[Host Name] = [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & Me.BRTaskName & Me.TimeStampName & "tblUserGroups-FileSecurity].[Host Name]  " &
                       "And [Folder/File Name]=[SecFolder/FileName] And [Folder/File Path] = [SecFolder/FilePath] And [Share Name]=[SecShareName]  And [User Name] in " &
                       "(Select [Account name] from [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & Me.BRTaskName & Me.TimeStampName & "tblAccountsList] where [ReportID] = " & Quotes(strReportId) & " And [Account Name] <> 'Same as Parent') " & "And ([Share Path] = " & Quotes(strMainFolderPath) & ")"
                End If
            ElseIf (strReportId = "Report224") Then
                If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                    strSelectedAccounts = "Select   [User/Group Name] " & "From [tblFolders-Specific-EffectivePermissions], [tblFolders-Specific-EffectivePermissionsSecurity] " &
                    "Where [tblFolders-Specific-EffectivePermissions].[Host Name] = [tblFolders-Specific-EffectivePermissionsSecurity].[Host Name]  " &
                    "And [Sub-Folders]=SecFolderName And [Folder Path]=SecFolderPath And [Share Name]=SecShareName And ([Share Path] = " & Quotes(strMainFolderPath) & ")"
                Else
                    strSelectedAccounts = "Select   [User/Group Name] " &
                    "From [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & Me.BRTaskName & Me.TimeStampName & "tblFolders-Specific-EffectivePermissions],[" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & Me.BRTaskName & Me.TimeStampName & "tblFolders-Specific-EffectivePermissionsSecurity] " &
                    "Where [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & Me.BRTaskName & Me.TimeStampName & "tblFolders-Specific-EffectivePermissions].[Host Name] = [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & Me.BRTaskName & Me.TimeStampName & "tblFolders-Specific-EffectivePermissionsSecurity].[Host Name]  " &
                    "And [Sub-Folders]=SecFolderName And [Folder Path]=SecFolderPath And [Share Name]=SecShareName  And ([Share Path] = " & Quotes(strMainFolderPath) & ")"
                End If
            ElseIf (strReportId = "Report225") Then
                If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                    strSelectedAccounts = "Select   [User/Group Name] " & "From [tblFiles-Specific-EffectivePermissions], [tblFiles-Specific-EffectivePermissionsSecurity] " &
                    "Where [tblFiles-Specific-EffectivePermissions].[Host Name] = [tblFiles-Specific-EffectivePermissionsSecurity].[Host Name]  " &
                    "And [Folder/File Name]=[SecFolder/FileName] And [Folder/File Path]=[SecFolder/FilePath] And [Share Name]=[SecShareName] And ([Share Path] = " & Quotes(strMainFolderPath) & ")"
                Else
                    strSelectedAccounts = "Select   [User/Group Name] " &
                    "From [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & Me.BRTaskName & Me.TimeStampName & "tblFiles-Specific-EffectivePermissions], [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & Me.BRTaskName & Me.TimeStampName & "tblFiles-Specific-EffectivePermissionsSecurity] " &
                    "Where [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & Me.BRTaskName & Me.TimeStampName & "tblFiles-Specific-EffectivePermissions].[Host Name] = [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & Me.BRTaskName & Me.TimeStampName & "tblFiles-Specific-EffectivePermissionsSecurity].[Host Name]  " &
                    "And [Folder/File Name]=[SecFolder/FileName] And [Folder/File Path]=[SecFolder/FilePath] And [Share Name]=[SecShareName] And ([Share Path] = " & Quotes(strMainFolderPath) & ")"
                End If
            ElseIf (strReportId = "DACL") Then
                If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer) Then
                    strSelectedAccounts = "Select [User/Group Name] " & "From [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & Me.TimeStampName & "tblFolders-PowerSearch-Property],[" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & Me.TimeStampName & "tblFolders-PowerSearch-Security] " &
                        "Where [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & Me.TimeStampName & "tblFolders-PowerSearch-Security].[TaskName]=" & Quotes(ReportName) & " And [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & Me.TimeStampName & "tblFolders-PowerSearch-Property].[TaskName] = [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & Me.TimeStampName & "tblFolders-PowerSearch-Security].[TaskName]" &
                        " And [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & Me.TimeStampName & "tblFolders-PowerSearch-Property].[Host Name] = [" & ADConnectionManager.GetSQLDBName() & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & Me.TimeStampName & "tblFolders-PowerSearch-Security].[Host Name]  And [Folder/File Name]=[SecFolder/FileName] And [Folder/File Path]=[SecFolder/FilePath] And [Share Name]=SecShareName And ([Share Path] = " & Quotes(strMainFolderPath) & ")"
                Else
                    strDatabaseName = "PowerSearch.dat"
                    strSelectedAccounts = "Select [User/Group Name] " & "From [tblFolders-PowerSearch-Property],[tblFolders-PowerSearch-Security] " &
                        "Where [tblFolders-PowerSearch-Security].[TaskName]=" & Quotes(ReportName) & " And [tblFolders-PowerSearch-Property].[TaskName] = [tblFolders-PowerSearch-Security].[TaskName] " &
                        "And [tblFolders-PowerSearch-Property].[Host Name] = [tblFolders-PowerSearch-Security].[Host Name]  And [Folder/File Name]=[SecFolder/FileName] And [Folder/File Path]=[SecFolder/FilePath] And [Share Name]=SecShareName And ([Share Path] = " & Quotes(strMainFolderPath) & ")"
                End If
            End If

            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                If (mFunctions.OpenOLEDBConnection(oleDbConn, CurrentPath(strDatabaseName))) Then
                    daOleDb = New OleDbDataAdapter(strSelectedAccounts, oleDbConn)
                    dsResult = New DataSet()
                    daOleDb.Fill(dsResult, "ResultTable")
                    If (dsResult.Tables("ResultTable").Rows.Count > 0) Then
                        mblnSelectedAccountsFound = True
                    End If

                    NTFSSecurityManagementSuiteCommon.mGlob.CloseConnection(oleDbConn)
                End If
            Else
                If (OpenSQLConnection(sqlConn, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName()) = True) Then
                    daSql = New SqlDataAdapter(strSelectedAccounts, sqlConn)
                    dsResult = New DataSet()
                    daSql.Fill(dsResult, "ResultTable")
                    If (dsResult.Tables("ResultTable").Rows.Count > 0) Then
                        mblnSelectedAccountsFound = True
                    End If
                    CloseSQLConnection(sqlConn, False)
                End If

            End If

        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "GetSelectedAccountsFromDB")
        Finally
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                NTFSSecurityManagementSuiteCommon.mGlob.CloseConnection(oleDbConn)
            Else
                CloseSQLConnection(sqlConn, False)
            End If
        End Try
    End Sub

    Private Function TraverseFolderDetails(ByVal arg As FolderPipeline.FolderWorkItem) As Task
        Try
            If Not (IsNothing(arg)) Then
                GetFolderObjectPermissions(arg.ServerName, arg.FolderName, arg.blnHidePerm, arg.DomainName)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "TraverseFolderDetails")
        End Try
        Return Nothing
    End Function

End Class
