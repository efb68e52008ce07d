Imports System.IO
Imports System.Security.AccessControl
Imports System.Threading.Tasks
Imports System.Net.WebRequestMethods
Imports System.DirectoryServices
Imports System.Data.SqlClient
Imports DocumentFormat.OpenXml
Imports System.Security.Principal
Imports System.ComponentModel
Imports System.Runtime.Serialization.Formatters.Soap
Imports System.Text.RegularExpressions
Imports System.Threading.Tasks.Dataflow
Imports Pelvera.NTFSAuditor.DynamicAccessControl
Imports NTFSSecurityManagementSuiteCommon
Partial Public Class BuiltinReports

    Private mPowerSearchBuffer As BufferBlock(Of PowerSearchFolderItem)
    Private mPowerSearchAction As ActionBlock(Of PowerSearchFolderItem)

    Private Function StoreFilePropertiesSQL(StrTableName As String, strhostname As String, strsharename As String, strfilefoldername As String, strFileFolderType As String, strfullpath As String, strowner As String, blnEnumSubfolder As Boolean) As Boolean
        StoreFilePropertiesSQL = False
        Dim objConnection As New SqlConnection
        Dim command As SqlCommand
        Dim strSelectQuery As String = String.Empty
        Dim strinsQuery As String = String.Empty
        Dim strGetFolderDeatils As String = String.Empty
        Try
            Call GetLocationPath(strfullpath, strGetFolderDeatils, blnEnumSubfolder)
            strSelectQuery = "SELECT * FROM [" & ADConnectionManager.GetSQLDBName() & "].dbo." & StrTableName & " Where 1=2"
            If OpenSQLConnection(objConnection, ADConnectionManager.GetSQLDBName()) = True Then
                strinsQuery = "Insert into [" & ADConnectionManager.GetSQLDBName() & "].dbo." & StrTableName & "([Host Name],[Share Name],[Folder/File Name],[Folder/File Type],[Folder/File Path],[Owner],[Share Path],[Full Path]) values (@p0,@p1,@p2,@p3,@p4,@p5,@p6,@p7)"
                command = New SqlCommand(strinsQuery, objConnection)
                AddReportParameter(command, "@p0", strhostname)
                AddReportParameter(command, "@p1", strsharename)
                AddReportParameter(command, "@p2", strfilefoldername)
                AddReportParameter(command, "@p3", strFileFolderType)
                AddReportParameter(command, "@p4", strGetFolderDeatils)
                AddReportParameter(command, "@p5", strowner)
                AddReportParameter(command, "@p6", strShareUNCPath)
                AddReportParameter(command, "@p7", strfullpath)
                command.ExecuteNonQuery()
                If Err.Number <> 0 Then
                    command.Cancel()
                    StoreFilePropertiesSQL = False
                    Call WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreFilePropertiesSQL-recorsetstore")
                End If
                StoreFilePropertiesSQL = True
            End If
            Call CloseSQLConnection(objConnection, True)
        Catch ex As Exception
            StoreFilePropertiesSQL = False
            Call WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreFilePropertiesSQL")
            Call CloseSQLConnection(objConnection, True)
        Finally
            objConnection = Nothing
            command = Nothing
            strGetFolderDeatils = Nothing
        End Try
    End Function

    Private Function StoreFileSecuirtySQl(ByVal StrTableName As String, strHostName As String, strsharename As String, strFileFolderName As String, strFileFolderPath As String, strusername As String, strAccesstype As String, strAccounttype As String, strinheritance As String, strMembers As String, strMemberType As String, strSubGroupMembers As String, strAffectedFolderPath As String, strfullpath As String, ByVal blnMemberOfAudited As Boolean) As Boolean
        Dim command As SqlCommand
        Dim SQLCon As SqlConnection
        Dim strinsquery As String
        Dim strselectquery As String
        Dim strGetFolderDeatils As String
        Dim blnReturnValue As Boolean = False
        SQLCon = New SqlConnection
        strGetFolderDeatils = String.Empty
        strinsquery = String.Empty
        strselectquery = String.Empty
        Try
            Call GetLocationPath(strFileFolderPath, strGetFolderDeatils, blnMemberOfAudited)
            strselectquery = "SELECT * FROM [" & ADConnectionManager.GetSQLDBName() & "].dbo." & StrTableName & " Where 1=2"
            If OpenSQLConnection(SQLCon, ADConnectionManager.GetSQLDBName()) = True Then
                strinsquery = "Insert into [" & ADConnectionManager.GetSQLDBName() & "].dbo." & StrTableName & "([Host Name],[SecShareName],[SecFolder/FileName],[SecFolder/FilePath],[User/Group Name],[Effective Permissions] ,[Account Type],[Type (Inherited & Explicit)],[Members],[Member Type],[Sub-Group Members],[FullFolderPath]) values (@p0,@p1,@p2,@p3,@p4,@p5,@p6,@p7,@p8,@p9,@p10,@p11)"
                command = New SqlCommand(strinsquery, SQLCon)
                AddReportParameter(command, "@p0", strHostName)
                AddReportParameter(command, "@p1", strsharename)
                AddReportParameter(command, "@p2", strFileFolderName)
                AddReportParameter(command, "@p3", strGetFolderDeatils)
                AddReportParameter(command, "@p4", strusername)
                AddReportParameter(command, "@p5", strAccesstype)
                AddReportParameter(command, "@p6", strAccounttype)
                AddReportParameter(command, "@p7", strinheritance)
                AddReportParameter(command, "@p8", strMembers)
                AddReportParameter(command, "@p9", strMemberType)
                AddReportParameter(command, "@p10", strSubGroupMembers)
                AddReportParameter(command, "@p11", strFileFolderPath)
                command.ExecuteNonQuery()
                If Err.Number <> 0 Then
                    blnReturnValue = False
                    command.Cancel()
                    Call WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreFileSecuirtySQl(Storedata)")
                End If
                blnReturnValue = True
            End If
            Call CloseSQLConnection(SQLCon, True)
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreFileSecuirtySQl")
            Call CloseSQLConnection(SQLCon, True)
        Finally
            SQLCon = Nothing
            command = Nothing
            strselectquery = Nothing
            strGetFolderDeatils = Nothing
        End Try
        Return blnReturnValue
    End Function

    Private Shared Sub AddReportParameter(command As SqlCommand, name As String, value As String)
        command.Parameters.AddWithValue(name, If(value, String.Empty))
    End Sub

    Private Function CreateFolderBulkInsertQuery(ByVal strTableName As String, strServerName As String, strShareName As String, strFolderName As String, strfullfolderpath As String, strUserName As String, strAccessType As String, strAccountType As String, strInheritance As String, strMembers As String, strMemberType As String, strSubGroupMembers As String, strAffectedFolderPath As String, strfullpath As String, ByRef bulkins As List(Of String)) As Boolean
        CreateFolderBulkInsertQuery = False
        Dim strGetFolderDeatils As String = String.Empty
        Dim strinsquery As String = String.Empty
        Dim strselectquery As String = String.Empty
        Try
            Call GetLocationPath(strfullfolderpath, strGetFolderDeatils, False)
            strselectquery = "SELECT * FROM [" & ADConnectionManager.GetSQLDBName() & "].dbo." & strTableName & " Where 1=2"
            strinsquery = "Insert into [" & ADConnectionManager.GetSQLDBName() & "].dbo." & strTableName & "([Host Name],[SecShareName],[SecFolderName],[SecFolderPath],[User/Group Name],[Effective Permissions],[Account Type],[Type (Inherited & Explicit)],[Members],[Member Type],[Sub-Group Members],[FullFolderPath]) values (" & Quotes(strServerName) & "," & Quotes(strShareName) & "," & Quotes(strFolderName) & "," & Quotes(strGetFolderDeatils) & "," & Quotes(strUserName) & "," & Quotes(strAccessType) & "," & Quotes(strAccountType) & "," & Quotes(strInheritance) & "," & Quotes(strMembers) & "," & Quotes(strMemberType) & "," & Quotes(strSubGroupMembers) & "," & Quotes(strfullfolderpath) & ")"
            bulkins.Add(strinsquery)
            CreateFolderBulkInsertQuery = True
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "Built-in Reports", "CreateFolderBulkInsertQuery")
        End Try
    End Function

    Private Function InsertBulkFolderSecuritySQL(ByVal strTableName As String, InsertQry As String) As Boolean
        InsertBulkFolderSecuritySQL = False
        Dim SQLBulCon As New SqlConnection
        Dim strinsquery As String
        Dim strselectquery As String = String.Empty
        Dim BulkSqlCommand As SqlCommand
        Dim strSuccess As String = String.Empty
        strinsquery = String.Empty
        Try
            strselectquery = "SELECT * FROM [" & ADConnectionManager.GetSQLDBName() & "].dbo." & strTableName & " Where 1=2"
            If OpenSQLConnection(SQLBulCon, ADConnectionManager.GetSQLDBName()) = True Then
                BulkSqlCommand = New SqlCommand(InsertQry, SQLBulCon)
                BulkSqlCommand.ExecuteNonQuery()
                If Err.Number <> 0 Then
                    InsertBulkFolderSecuritySQL = False
                    BulkSqlCommand.Cancel()
                    Call WriteToLog(Err.Number, Err.Description, "Built-in Reports", "InsertBulkFolderSecuritySQL")
                End If
                InsertBulkFolderSecuritySQL = True
            End If
            Call CloseSQLConnection(SQLBulCon, True)
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "Built-in Reports", "InsertBulkFolderSecuritySQL")
            Call CloseSQLConnection(SQLBulCon, True)
        Finally
            SQLBulCon = Nothing
            BulkSqlCommand = Nothing
            strSuccess = Nothing
        End Try
    End Function

    Private Function CreateFileSecBulkInsertQuery(ByVal strTableName As String, strServerName As String, strShareName As String, strFolderName As String, strfullfolderpath As String, strUserName As String, strAccessType As String, strAccountType As String, strInheritance As String, strMembers As String, strMemberType As String, strSubGroupMembers As String, strAffectedFolderPath As String, strfullpath As String, ByRef bulkins As List(Of String)) As Boolean
        CreateFileSecBulkInsertQuery = False
        Dim strinsquery As String
        Dim strselectquery As String = String.Empty
        Dim strGetFolderDeatils As String = String.Empty
        strinsquery = String.Empty
        Try
            Call GetLocationPath(strfullfolderpath, strGetFolderDeatils, False)
            strselectquery = "SELECT * FROM [" & ADConnectionManager.GetSQLDBName() & "].dbo." & strTableName & " Where 1=2"
            strinsquery = "Insert into [" & ADConnectionManager.GetSQLDBName() & "].dbo." & strTableName & "([Host Name],[SecShareName],[SecFolder/FileName],[SecFolder/FilePath],[User/Group Name],[Effective Permissions] ,[Account Type],[Type (Inherited & Explicit)],[Members],[Member Type],[Sub-Group Members],[FullFolderPath]) values (" & Quotes(strServerName) & "," & Quotes(strShareName) & "," & Quotes(strFolderName) & "," & Quotes(strGetFolderDeatils) & "," & Quotes(strUserName) & "," & Quotes(strAccessType) & "," & Quotes(strAccountType) & "," & Quotes(strInheritance) & "," & Quotes(strMembers) & "," & Quotes(strMemberType) & "," & Quotes(strSubGroupMembers) & "," & Quotes(strfullfolderpath) & ")"
            bulkins.Add(strinsquery)
            CreateFileSecBulkInsertQuery = True
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "Built-in Reports", "CreateFileSecBulkInsertQuery")
        Finally
            strselectquery = Nothing
            strGetFolderDeatils = Nothing
        End Try
    End Function

    Private Function InsertBulkFileSecurity(StrTableName As String, strinsqry As String) As Boolean
        InsertBulkFileSecurity = False
        Dim SQLCon As New SqlConnection
        Dim strselectquery As String = String.Empty
        Dim BulkSqlCommand As SqlCommand
        Dim strSuccess As String = String.Empty
        Try
            strselectquery = "SELECT * FROM [" & ADConnectionManager.GetSQLDBName() & "].dbo." & StrTableName & " Where 1=2"
            If OpenSQLConnection(SQLCon, ADConnectionManager.GetSQLDBName()) = True Then
                BulkSqlCommand = New SqlCommand(strinsqry, SQLCon)
                BulkSqlCommand.ExecuteNonQuery()
                If Err.Number <> 0 Then
                    InsertBulkFileSecurity = False
                    BulkSqlCommand.Cancel()
                    Call WriteToLog(Err.Number, Err.Description, "Built-in Reports", "InsertBulkFileSecurity(Storedata)")
                End If
                InsertBulkFileSecurity = True
            End If
            Call CloseSQLConnection(SQLCon, True)
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "Built-in Reports", "InsertBulkFileSecurity")
            Call CloseSQLConnection(SQLCon, True)
        Finally
            SQLCon = Nothing
            BulkSqlCommand = Nothing
            strselectquery = Nothing
            strSuccess = Nothing
        End Try
    End Function

    Private Sub LinkToPowerSearchDetails()
        Try
            Me.mPowerSearchBuffer = New BufferBlock(Of PowerSearchFolderItem)(New DataflowBlockOptions With {.BoundedCapacity = Environment.ProcessorCount})
            Me.mPowerSearchAction = New ActionBlock(Of PowerSearchFolderItem)(New Func(Of PowerSearchFolderItem, Task)(AddressOf TraverseFolderDetailsForPowerSearch), New ExecutionDataflowBlockOptions With {.BoundedCapacity = Environment.ProcessorCount, .MaxDegreeOfParallelism = Environment.ProcessorCount})
            mPowerSearchBuffer.LinkTo(mPowerSearchAction, New DataflowLinkOptions With {.PropagateCompletion = True})
        Catch ex As Exception
            Call WriteToLog(Err.Number, ex.Message, "Built-in Reports", "LinkToPowerSearchDetails")
        End Try
    End Sub

    Private Function TraverseFolderDetailsForPowerSearch(ByVal objFolderItem As PowerSearchFolderItem) As Task
        Try
            If Not IsNothing(objFolderItem) Then
                Call GetFileListedAuditPermission(objFolderItem.ServerName, objFolderItem.FolderName, objFolderItem.blnHidePerm)
            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, ex.Message, "Built-in Reports", "TraverseFolderDetailsForPowerSearch")
        End Try
    End Function

End Class
