Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Imports System.Data.OleDb
Imports NTFSSecurityManagementSuiteCommon
Imports System.Security.AccessControl
Imports System.DirectoryServices
Imports System.Security.Principal
Imports System.Threading
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Data.SqlClient
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet
Imports DocumentFormat.OpenXml
Imports System.Threading.Tasks
Imports System.Threading.Tasks.Dataflow

Partial Public Class BuiltinReports

    Private Function GetAccountsToSearch(ByVal strTaskName As String) As Dictionary(Of String, List(Of String))

        Dim cmdAccountsList As Object = Nothing
        Dim rstAccountsList As Object = Nothing

        Dim colAccountSearchs As New Dictionary(Of String, List(Of String))
        Dim strOldWhereCondition As String = String.Empty
        Dim strSQLText As String
        Dim strDomainList As List(Of String)
        Dim strDomainlist2 As List(Of String)
        Try

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                strOldWhereCondition = CurrentPath("PowerSearch.dat")


                If OpenConnection(cmdAccountsList, strOldWhereCondition) = True Then

                    strSQLText = "SELECT * FROM  [tblAccountsList] Where [TaskName]=" & Quotes(strTaskName)

                    If OpenRecordSet(rstAccountsList, strSQLText, cmdAccountsList, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockReadOnly, mGlob.CursorLocationEnum.adUseClient) = True Then

                        Do While Not rstAccountsList.Eof

                            'populate unique account with server(Domain) in collection
                            If colAccountSearchs.ContainsKey(rstAccountsList("Account Name").value) = False Then

                                strDomainList = New List(Of String)
                                strDomainList.Add(rstAccountsList("ServerName").value)
                                colAccountSearchs.Add(rstAccountsList("Account Name").value, strDomainList)
                                strDomainList = Nothing

                            Else
                                colAccountSearchs(rstAccountsList("Account Name").value).Add(rstAccountsList("ServerName").value)
                            End If

                            rstAccountsList.movenext()
                        Loop
                    End If

                End If

            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then

                strOldWhereCondition = ADConnectionManager.GetSQLDBName

                If OpenDBConnectionEx(cmdAccountsList, strOldWhereCondition) = True Then

                    strSQLText = "SELECT * FROM  [" & ADConnectionManager.GetSQLTablesName & TimeStampName & "tblAccountsList] Where [TaskName]=" & Quotes(strTaskName)
                    If OpenRecordsetEx(cmdAccountsList, rstAccountsList, strSQLText) = True Then

                        Do While Not rstAccountsList.Eof

                            'populate unique account with server(Domain) in collection
                            If colAccountSearchs.ContainsKey(rstAccountsList("Account Name").value) = False Then

                                strDomainlist2 = New List(Of String)
                                strDomainlist2.Add(rstAccountsList("ServerName").value)
                                colAccountSearchs.Add(rstAccountsList("Account Name").value, strDomainlist2)
                                strDomainlist2 = Nothing

                            Else
                                colAccountSearchs(rstAccountsList("Account Name").value).Add(rstAccountsList("ServerName").value)
                            End If

                            rstAccountsList.movenext()
                        Loop
                    End If

                End If

            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetAccountsToSearch")
        Finally
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseRecordset(rstAccountsList, True)
                CloseConnection(cmdAccountsList)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                CloseRecordsetEx(rstAccountsList)
                CloseDBConnectionEx(cmdAccountsList)
            End If
        End Try

        Return colAccountSearchs

    End Function

    Private Sub StoreSearchAdvancedPermissions(ByVal strAccountName As String, ByRef strShareName As String,
                                                ByRef strFolderName As String, ByRef strFolderPath As String, ByVal strServerName As String,
                                                ByVal strMultipleFilePermissions As List(Of String), ByVal strComputerPermissions As List(Of String), ByVal strSid As String,
                                                ByVal strAccessControlType As String, ByVal strInherited As String, ByVal strObjectType As String)

        Dim bIsSecurityFound As Boolean
        Dim cmdIdentifiedPermissions As Object
        Dim rstStoreSearchFolderPermissions As Object
        Dim bOpenRecordSet As Boolean
        Dim bStoreSearchFolderPermissionsValues As Boolean = False
        cmdIdentifiedPermissions = Nothing
        rstStoreSearchFolderPermissions = Nothing
        Dim TmpcolExtraHashTable As StringBuilder
        Dim TmpcolSpclHashTable As StringBuilder
        Dim strSelectStatement As String = String.Empty
        Dim strLocalPath As String = String.Empty
        bIsSecurityFound = False
        bOpenRecordSet = False
        TmpcolExtraHashTable = New StringBuilder
        TmpcolSpclHashTable = New StringBuilder

        Try
            If Not ExactPermissions Then
                For Each strKey As String In strComputerPermissions
                    If Not TmpcolExtraHashTable.ToString = "" Then
                        TmpcolExtraHashTable.Append(strKey).Append(" ").Append(vbCrLf)
                    Else
                        TmpcolExtraHashTable.Append(strKey).Append(" ").Append(vbCrLf)
                    End If
                Next
            End If

            For Each strvalue As String In strMultipleFilePermissions
                If Not TmpcolSpclHashTable.ToString = "" Then
                    TmpcolSpclHashTable.Append(strvalue).Append(" ").Append(vbCrLf)
                Else
                    TmpcolSpclHashTable.Append(strvalue).Append(" ").Append(vbCrLf)
                End If
            Next

            If strMultipleFilePermissions.Count > 0 Or strComputerPermissions.Count > 0 Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                    bIsSecurityFound = OpenConnection(cmdIdentifiedPermissions, CurrentPath("PowerSearch.dat"))

                    GetLocationPath(strFolderPath, strLocalPath, False)

                    If bIsSecurityFound Then
                        strSelectStatement = "SELECT * FROM  [tblFolders-PowerSearch-Security] Where 1=2"

                        bOpenRecordSet = OpenRecordSet(rstStoreSearchFolderPermissions, strSelectStatement, cmdIdentifiedPermissions, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockOptimistic, mGlob.CursorLocationEnum.adUseClient)
                        If bOpenRecordSet Then
                            rstStoreSearchFolderPermissions.AddNew()

                            rstStoreSearchFolderPermissions("TaskName") = ReportName
                            rstStoreSearchFolderPermissions("Host Name") = strServerName
                            rstStoreSearchFolderPermissions("SecShareName") = strShareName
                            rstStoreSearchFolderPermissions("SecFolder/FileName") = strFolderName
                            rstStoreSearchFolderPermissions("SecFolder/FilePath") = strLocalPath
                            rstStoreSearchFolderPermissions("User/Group Name") = strAccountName
                            rstStoreSearchFolderPermissions("Special Permissions") = TmpcolSpclHashTable.ToString()

                            rstStoreSearchFolderPermissions("Extra Permissions") = TmpcolExtraHashTable.ToString()

                            rstStoreSearchFolderPermissions("SID") = strSid

                            rstStoreSearchFolderPermissions("Access Control Type") = strAccessControlType
                            rstStoreSearchFolderPermissions("Inherited") = strInherited
                            rstStoreSearchFolderPermissions("Object Type") = strObjectType

                            If Not Err.Number = 0 Then
                                bStoreSearchFolderPermissionsValues = False
                                rstStoreSearchFolderPermissions.CancelUpdate()
                                WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreSearchAdvancedPermissions-Storedata")
                            End If

                            rstStoreSearchFolderPermissions.Update()

                            bStoreSearchFolderPermissionsValues = True
                        End If

                        CloseRecordset(rstStoreSearchFolderPermissions, True)

                    End If

                    CloseConnection(cmdIdentifiedPermissions)

                ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then

                    Dim tblBulkFolderDetailsQuery As New List(Of String)

                    Dim strBulkFolderDetailsQuery As String = String.Empty

                    If tblBulkFolderDetailsQuery.Count > 0 Then
                        strBulkFolderDetailsQuery = String.Join(";", tblBulkFolderDetailsQuery.ToArray())
                        InsertSearchBulkFolderSecuritySQL(mstrPermissionTable, strBulkFolderDetailsQuery)
                    End If
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreSearchAdvancedPermissions")
        End Try

    End Sub

    Private Function CreateFolderSearchBulkInsertQuery(ByVal strTableName As String, ByVal strServerName As String,
                                 ByVal ShareName As String, ByVal strFolderName As String, ByVal strFullFolderPath As String,
                                 ByVal strAccountName As String, ByVal strPermissions As String, ByVal strMultipleFilePermissions As String,
                                 ByVal strSid As String, ByVal strAccessControlType As String, ByVal strInherited As String, ByVal strObjectType As String,
                                 ByRef BulkQuery As List(Of String), ByVal strFolderPermissions As String, ByVal strTrimmedAccessControlType As String,
                                 ByVal strExtraPermissions As String, ByVal blnHideIdenticalPermissons As Boolean) As Boolean

        Dim bStoreBulkSearchFolderPermissions As Boolean = False
        Dim strBulkInsertQuery As String
        Dim strSELECTQuery As String = String.Empty
        Dim strFolderPath1 As String = String.Empty
        '
        strBulkInsertQuery = String.Empty

        Try

            GetLocationPath(strFullFolderPath, strFolderPath1, False)

            strSELECTQuery = "SELECT * FROM [" & ADConnectionManager.GetSQLDBName & "]." & "dbo." & strTableName & " Where 1=2"
            If blnHideIdenticalPermissons = False Then

                strBulkInsertQuery = "Insert into [" & ADConnectionManager.GetSQLDBName & "]." & "dbo." & strTableName & "([TaskName]," &
                                                     "[Host Name],[SecShareName],[SecFolder/FileName],[SecFolder/FilePath],[User/Group Name],[Permissions],[Extra Permissions]," &
                                                     "[Special Permissions],[Special Extra Permissions],[SID],[Access Control Type],[Inherited],[Object Type],[FullFolderPath])" &
                                                     " values (" & Quotes(ReportName) & "," & Quotes(strServerName) & "," & Quotes(ShareName) & "," & Quotes(strFolderName) & "," & Quotes(strFolderPath1) &
                                                     "," & Quotes(strAccountName) &
                                                     "," & Quotes(strFolderPermissions) & "," & Quotes(strExtraPermissions) & "," & Quotes(strPermissions) & "," & Quotes(strMultipleFilePermissions) & "," & Quotes(strSid) &
                                                     "," & Quotes(strAccessControlType) & "," & Quotes(strInherited) & "," & Quotes(strObjectType) &
                                                     "," & Quotes(strFullFolderPath) & ")"

            Else
                strBulkInsertQuery = "Insert into [" & ADConnectionManager.GetSQLDBName & "]." & "dbo." & strTableName & "([TaskName]," &
                                                     "[Host Name],[SecShareName],[SecFolder/FileName],[SecFolder/FilePath],[User/Group Name],[Permissions],[Additional Permissions]," &
                                                     "[SID],[Access Control Type],[Inherited],[Object Type],[FullFolderPath])" &
                                                     " values (" & Quotes(ReportName) & "," & Quotes(strServerName) & "," & Quotes(ShareName) & "," & Quotes(strFolderName) & "," & Quotes(strFolderPath1) &
                                                     "," & Quotes(strAccountName) &
                                                     "," & Quotes(strPermissions) & "," & Quotes(strMultipleFilePermissions) & "," & Quotes(strSid) & "," & Quotes(strAccessControlType) &
                                                     "," & Quotes(strInherited) & "," & Quotes(strObjectType) & "," & Quotes(strFullFolderPath) & ")"
            End If


            BulkQuery.Add(strBulkInsertQuery)
            bStoreBulkSearchFolderPermissions = True

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "CreateFolderSearchBulkInsertQuery")
        End Try


        Return bStoreBulkSearchFolderPermissions

    End Function

    Private Function InsertSearchBulkFolderSecuritySQL(ByVal strTableName As String, ByVal strBulkQuery As String) As Boolean

        Dim InsertQuery As SqlConnection
        Dim cmdInsertQuery As SqlCommand
        Dim bInsertBulkFolderSecurityMSSQL As Boolean = False
        InsertQuery = New SqlConnection
        Dim strColumnList As String
        Dim strSelectStatement As String = String.Empty
        Dim strColumnData As String = String.Empty
        strColumnList = String.Empty
        Try

            strSelectStatement = "SELECT * FROM [" & ADConnectionManager.GetSQLDBName & "]." & "dbo." & strTableName & " Where 1=2"
            If OpenSQLConnection(InsertQuery, ADConnectionManager.GetSQLDBName) = True Then
                cmdInsertQuery = New SqlCommand(strBulkQuery, InsertQuery)
                cmdInsertQuery.ExecuteNonQuery()

                If Not Err.Number = 0 Then


                    bInsertBulkFolderSecurityMSSQL = False

                    cmdInsertQuery.Cancel()

                    WriteToLog(Err.Number, Err.Description, "Built-in Reports", "InsertSearchBulkFolderSecuritySQL")
                End If
                bInsertBulkFolderSecurityMSSQL = True

            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "InsertSearchBulkFolderSecuritySQL")
        Finally
            CloseSQLConnection(InsertQuery, True)
            InsertQuery = Nothing
            cmdInsertQuery = Nothing
            strColumnData = Nothing
        End Try

        Return bInsertBulkFolderSecurityMSSQL

    End Function

    Private Function TraverseFileDetailsForPowerSearch(ByVal objEffectivePermission As FolderPipeline.FolderWorkItem) As System.Threading.Tasks.Task

        Try

            'Blank ID Row data
            If Not IsNothing(objEffectivePermission) Then
                GetFileListedAuditPermission(objEffectivePermission.ServerName, objEffectivePermission.FolderName, objEffectivePermission.blnHidePerm)

            End If

        Catch ex As Exception

            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "TraverseFileDetailsForPowerSearch")

        End Try

        Return Nothing

    End Function

End Class
