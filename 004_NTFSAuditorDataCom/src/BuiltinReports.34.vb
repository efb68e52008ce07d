Imports System.Text
Imports System.Data.OleDb
Imports Pelvera.NTFSSecurityManagementSuite.Common
Imports NTFSSecurityManagementSuiteCommon
Imports System.IO
Imports System.Data.SqlClient
Imports System.DirectoryServices
Imports Pelvera.NTFSAuditor.DynamicAccessControl

Partial Public Class BuiltinReports

    Private Sub GetListedMemberInformation(ByVal strTableName As String)
        Dim blnConnected As Boolean
        Dim oleDbConn As OleDbConnection = Nothing
        Dim sqlConn As SqlConnection = Nothing
        blnConnected = False
        Dim drMatches() As DataRow = Nothing
        Dim blnFound As Boolean
        blnFound = False
        Dim strMembers As String = ""
        Dim strType As String = ""
        Dim strSubGroup As String = ""
        Try
            If gg.Count > 0 Then
                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = 0 Then
                    blnConnected = NTFSSecurityManagementSuiteCommon.mGlob.OpenOLEDBConnection(oleDbConn, CurrentPath(DatabaseName))
                Else
                    blnConnected = OpenSQLConnection(sqlConn, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName())
                End If
                If blnConnected Then
                    For Each objGroupMember As GroupMemeberInfo In gg
                        If lv3iA() Then
                            If eg.Rows.Count > 0 Then
                                Dim strQuery As String = "ServerName ='" & objGroupMember.ServerName & "' And  UserName = '" & objGroupMember.strSidValue & "'"
                                drMatches = eg.Select(strQuery)
                                If drMatches.Length > 0 Then
                                    blnFound = True
                                Else
                                    blnFound = False
                                End If
                            End If
                            If blnFound Then
                                norUMZ = objGroupMember.strSidValue
                                ef.Clear()
                                For intIndex As Integer = 0 To drMatches.Length - 1
                                    CRpFLZ(CStr(drMatches(intIndex)(2)), CStr(drMatches(intIndex)(3)), CStr(drMatches(intIndex)(4)))
                                Next
                            Else
                                norUMZ = objGroupMember.strSidValue
                                ef.Clear()
                                GetMemberInformation(NTFSSecurityManagementSuiteCommon.mGlob.ObjectType.GROUP, objGroupMember.strSidValue, objGroupMember.ServerName)
                            End If
                            If ef.Count > 0 Then
                                For Each objAttribute As Object In ef
                                    strMembers = CStr(objAttribute.Members)
                                    strType = CStr(objAttribute.Type)
                                    strSubGroup = CStr(objAttribute.SubGroup)
                                    rjCYM(oleDbConn, sqlConn, strTableName, objGroupMember.ServerName, objGroupMember.strShareName, objGroupMember.strFolderName, objGroupMember.strFolderPath, objGroupMember.strSidValue, objGroupMember.strPermission.ToString(), objGroupMember.strIsInherited, objGroupMember.strApplyTo, objGroupMember.strAccountType, objGroupMember.strAccessType, objGroupMember.strObjectSIDValue, "", strMembers.ToString(), strType.ToString(), strSubGroup.ToString(), False, "")
                                Next
                            Else
                                rjCYM(oleDbConn, sqlConn, strTableName, objGroupMember.ServerName, objGroupMember.strShareName, objGroupMember.strFolderName, objGroupMember.strFolderPath, objGroupMember.strSidValue, objGroupMember.strPermission.ToString(), objGroupMember.strIsInherited, objGroupMember.strApplyTo, objGroupMember.strAccountType, objGroupMember.strAccessType, objGroupMember.strObjectSIDValue, "", strMembers.ToString(), strType.ToString(), strSubGroup.ToString(), False, "")
                            End If
                        End If
                    Next
                End If
                If blnConnected Then
                    If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = 0 Then
                        NTFSSecurityManagementSuiteCommon.mGlob.CloseOLEDBConnection(oleDbConn)
                    Else
                        CloseSQLConnection(sqlConn, False)
                    End If
                End If
            End If
        Catch objException As Exception
            WriteToLog(Err.Number, objException.Message, "Built-in Reports", "GetListedMemberInformation")
        End Try
    End Sub

    Private Sub GetListedMemberShipInformation(ByVal strTableName As String)
        Dim blnConnected As Boolean
        Dim oleDbConn As OleDbConnection = Nothing
        Dim sqlConn As SqlConnection = Nothing
        blnConnected = False
        Dim drMatches() As DataRow = Nothing
        Try
            If gh.Count > 0 Then
                Dim lstMemberOf As New List(Of String)()
                Dim sbMemberOf As New System.Text.StringBuilder()
                Dim strQuery As String = ""
                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = 0 Then
                    blnConnected = NTFSSecurityManagementSuiteCommon.mGlob.OpenOLEDBConnection(oleDbConn, CurrentPath(DatabaseName))
                Else
                    blnConnected = OpenSQLConnection(sqlConn, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName())
                End If
                If blnConnected Then
                    For Each kvp As KeyValuePair(Of String, MemberShipInformation) In gh
                        Dim objMember As MemberShipInformation = kvp.Value
                        lstMemberOf.Clear()
                        sbMemberOf.Length = 0
                        lstMemberOf = GetMemberShipInformation(objMember.objType, objMember.strSidValue, objMember.ServerName)
                        For Each strEle As String In lstMemberOf
                            If Not String.IsNullOrEmpty(sbMemberOf.ToString()) Then
                                sbMemberOf.Append(strEle).Append(" ").Append(vbCrLf)
                            Else
                                sbMemberOf.Append(strEle).Append(" ").Append(vbCrLf)
                            End If
                        Next
                        Try
                            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = 0 Then
                                strQuery = "UPDATE" & strTableName & "SET [Member of] = " & Quotes(sbMemberOf.ToString()) & "WHERE [SecShareName] =" & Quotes(objMember.strShareName) & " AND [User Name] =" & Quotes(objMember.strSidValue)
                                Using oleDbCmd As New OleDbCommand()
                                    oleDbCmd.CommandText = strQuery
                                    oleDbCmd.Connection = oleDbConn
                                    oleDbCmd.CommandTimeout = 0
                                    oleDbCmd.ExecuteNonQuery()
                                    oleDbCmd.Dispose()
                                End Using
                            Else
                                strQuery = "UPDATE[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName() & "].dbo." & strTableName & "SET [Member of] = " & Quotes(sbMemberOf.ToString()) & "WHERE [SecShareName] =" & Quotes(objMember.strShareName) & " AND [User Name] =" & Quotes(objMember.strSidValue)
                                Using SqlCmd As New SqlClient.SqlCommand()
                                    SqlCmd.CommandText = strQuery
                                    SqlCmd.Connection = sqlConn
                                    SqlCmd.CommandTimeout = 0
                                    SqlCmd.ExecuteNonQuery()
                                    SqlCmd.Dispose()
                                End Using
                            End If
                        Catch objException As Exception
                            WriteToLog(Err.Number, objException.Message, "Built-in Reports", "GetListedMemberShipInformation-UpdateQuery")
                        End Try
                    Next
                End If
                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = 0 Then
                    NTFSSecurityManagementSuiteCommon.mGlob.CloseOLEDBConnection(oleDbConn)
                Else
                    CloseSQLConnection(sqlConn, False)
                End If
            End If
        Catch objException As Exception
            WriteToLog(Err.Number, objException.Message, "Built-in Reports", "GetListedMemberShipInformation")
        End Try
    End Sub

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
                If (ADConnectionManager.BackEndDatabase = 0) Then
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
                If (ADConnectionManager.BackEndDatabase = 0) Then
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
                If (ADConnectionManager.BackEndDatabase = 0) Then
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
                If (ADConnectionManager.BackEndDatabase = 0) Then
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
                If (ADConnectionManager.BackEndDatabase = 1) Then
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

            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = 0 Then
                If (NTFSSecurityManagementSuiteCommon.mGlob.OpenOLEDBConnection(oleDbConn, CurrentPath(strDatabaseName))) Then
                    daOleDb = New OleDbDataAdapter(strSelectedAccounts, oleDbConn)
                    dsResult = New DataSet()
                    daOleDb.Fill(dsResult, "ResultTable")
                    If (dsResult.Tables("ResultTable").Rows.Count > 0) Then
                        iMWy = True
                    End If

                    NTFSSecurityManagementSuiteCommon.mGlob.CloseConnection(oleDbConn)
                End If
            Else
                If (OpenSQLConnection(sqlConn, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName()) = True) Then
                    daSql = New SqlDataAdapter(strSelectedAccounts, sqlConn)
                    dsResult = New DataSet()
                    daSql.Fill(dsResult, "ResultTable")
                    If (dsResult.Tables("ResultTable").Rows.Count > 0) Then
                        iMWy = True
                    End If
                    CloseSQLConnection(sqlConn, False)
                End If

            End If

        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "GetSelectedAccountsFromDB")
        Finally
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = 0 Then
                NTFSSecurityManagementSuiteCommon.mGlob.CloseConnection(oleDbConn)
            Else
                CloseSQLConnection(sqlConn, False)
            End If
        End Try
    End Sub

    Private Function TraverseFolderDetails(ByVal arg As FolderPipeline.FolderWorkItem) As Task
        Try
            If Not (IsNothing(arg)) Then
                kx(arg.ServerName, arg.FolderName, arg.blnHidePerm, arg.DomainName)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "TraverseFolderDetails")
        End Try
        Return Nothing
    End Function

End Class
