Imports System.Data.OleDb
Imports System.Data.SqlClient

Partial Public Class BuiltinReports

#Region "Member declarations"

    Private connectionManager As NTFSSecurityManagementSuiteCommon.ConnectionManager
    Private domainResult As Boolean

#End Region

    Private Function GetDCForDomain(ByVal domainName As String, ByVal connectionObject As Object, ByRef strDCIPAddress As String, ByRef strLoginName As String, ByRef strLoginPassword As String, ByRef blnHasRights As Boolean) As String
        Dim returnValue As String = ""

        Dim blnIsLocalBind As Boolean = False
        Dim connectAsContext As Object = Nothing
        Dim credsInDLL As Object = Nothing
        Dim connectAsInfo As Object = Nothing
        Dim domainCredsFailed As Boolean = False
        Dim isLocalDomain As Boolean = False
        Dim strDomainDC As String
        Try

            AssignedDomainName = domainName
            strLoginName = String.Empty
            strLoginPassword = String.Empty
            Dim connectionStatus As mVariables.ConMGRConnectionStatusEnum = mVariables.ConMGRConnectionStatusEnum.ConMGRConnectionStatusNotConnected
            If (IsInteractive = "Y") Then
                If (Not String.IsNullOrEmpty(domainName)) Then
                    Call NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetUserNamePasswordForDomain(domainName, strLoginName, strLoginPassword)
                    blnIsLocalBind = NTFSSecurityManagementSuiteCommon.ADConnectionManager.IsLocalBinding
                End If

                credsInDLL = connectionManager.GetConnectionStatus(domainName)

                Dim cAODObject As Object = Nothing
                If connectionManager.GetConnectionObject(domainName, cAODObject) Then
                    strDCIPAddress = cAODObject.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyHostName)
                    strLoginName = cAODObject.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyUserName)
                    strLoginPassword = cAODObject.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyPassword)
                    cAODObject = Nothing
                End If

                If Not (credsInDLL = mVariables.ConMGRPropertyEnum.ConMGRPropertyLoginCanceled) Then

                    If Not (credsInDLL = mVariables.ConMGRConnectionStatusEnum.ConMGRConnectionStatusConnected) Then
                        domainResult = mFunctions.ConnectToComputer(connectionManager, domainName, strDCIPAddress, "root\cimv2", strLoginName, strLoginPassword, connectAsContext, isLocalDomain, MainWindowHandle, connectionStatus, domainCredsFailed, connectionObject, blnIsLocalBind)
                    End If

                    If domainCredsFailed Then

                        If connectionManager.GetConnectionObject(domainName, connectAsInfo) Then
                            strDCIPAddress = connectAsInfo.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyHostName)
                            strLoginName = connectAsInfo.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyUserName)
                            strLoginPassword = connectAsInfo.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyPassword)
                            connectAsInfo = Nothing
                        End If

                    Else

                        If connectionManager.GetConnectionObject(AssignedDomainName, connectAsInfo) Then
                            strDCIPAddress = connectAsInfo.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyHostName)
                            strLoginName = connectAsInfo.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyUserName)
                            strLoginPassword = connectAsInfo.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyPassword)
                            connectAsInfo = Nothing
                        End If

                    End If

                Else

                    connectAsInfo = New NTFSSecurityManagementSuiteCommon.ConnectAsInfo
                    If connectionManager.GetConnectionObject(AssignedDomainName, connectAsInfo) Then
                        strDCIPAddress = connectAsInfo.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyHostName)
                        strLoginName = connectAsInfo.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyUserName)
                        strLoginPassword = connectAsInfo.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyPassword)
                    End If

                End If

                blnHasRights = HasRights(strDCIPAddress)

            Else

                Dim newDomName As Object = Nothing
                Dim domControllersList As New List(Of String)
                domControllersList = mFunctions.EnumerateDCsFromDomain(domainName, strLoginName, strLoginPassword, newDomName)
                If Not (IsNothing(newDomName)) Then WriteToLog(newDomName(0), newDomName(1), "Built-in Reports", "GetDCForDomain")

                If (domControllersList.Count = 0) Then
                    WriteToLog(0, "DC count is zero for domain = " + domainName, "Built-in Reports", "GetDCForDomain")
                Else
                    For Each strDomainDC In domControllersList
                        If mFunctions.OpenLDAPConnectionEx(strDomainDC, strLoginName, strLoginPassword, blnIsLocalBind) Then
                            strDCIPAddress = strDomainDC
                            AssignedDomainController = strDomainDC
                            Exit For
                        End If
                    Next
                End If
                blnHasRights = HasRights(strDCIPAddress)
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "GetDCForDomain")
        End Try

        Return returnValue
    End Function

#Region "Store Properties in DB"

    Private Function StoreBasicFolderProperties(ByVal conn As OleDbConnection, ByVal conn1 As SqlConnection, ByVal tblname As String, ByVal hostname As String, ByVal Domain As String, _
                                           ByVal Owner As String, ByVal SharedResourcePath As String, ByVal Size As String, _
                                           ByVal LastModifiedDate As String, ByVal LastAccessedDate As String, ByVal IsCreateTrimmedPath As Boolean) As Boolean
        Dim returnValue As Boolean
        Dim creation As Object = Nothing
        Dim LastAccess As Object = Nothing
        Dim query As String
        Dim FolderPathLength As String = String.Empty
        Dim FullFolderPath As String = String.Empty
        query = ""
        Try
            Call GetLocationPath(SharedResourcePath, FullFolderPath, IsCreateTrimmedPath)

            If (NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                If (NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                    If (IsCreateTrimmedPath) Then
                        If (FullFolderPath.Length > 240) Then
                            If (FullFolderPath.Length > 240) Then FullFolderPath = CreateTrimmedPath(FullFolderPath)
                        End If
                    End If
                End If
                If conn.State = ConnectionState.Open Then
                    query = "INSERT INTO " & tblname & " VALUES('" & Replace(hostname, "'", "''") & "','" & Replace(Domain, "'", "''") & "','" & Replace(Owner, "'", "''") & "','" & Replace(FullFolderPath, "'", "''") & "','" & Replace(Size, "'", "''") & "','" & Replace(DBQueryCreateTime, "'", "''") & "','" & Replace(SharedResourcePath, "'", "''") & "')"
                    Try
                        Using cmd As New OleDbCommand
                            With cmd
                                .CommandText = query
                                .Connection = conn
                                .CommandTimeout = 0
                                .ExecuteNonQuery()
                                .Dispose()
                            End With
                            returnValue = True
                        End Using
                    Catch ex As Exception
                        returnValue = False
                        WriteToLog(Err.Number, ex.Message, "Built-in Reports", "StoreBasicFolderProperties -ExecuteQuery")
                    End Try
                End If
            Else
                If conn1.State = ConnectionState.Open Then
                    query = "Insert into [" + NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName() & "].dbo." + tblname + " values (" + mFunctions.Quotes(hostname) + "," + mFunctions.Quotes(Domain) + "," + mFunctions.Quotes(Owner) + "," & _
                             mFunctions.Quotes(FullFolderPath) + "," + mFunctions.Quotes(Size) + "," + mFunctions.Quotes(DBQueryCreateTime) + "," + mFunctions.Quotes(SharedResourcePath) + ")"

                    Try
                        Using cmd1 As New SqlCommand
                            With cmd1
                                .CommandText = query
                                .Connection = conn1
                                .CommandTimeout = 0
                                .ExecuteNonQuery()
                                .Dispose()
                            End With
                        End Using
                        returnValue = True
                    Catch ex As Exception
                        WriteToLog(Err.Number, ex.Message, "Built-in Reports", "StoreBasicFolderProperties-ExecQuery")
                        returnValue = False
                    End Try
                End If
            End If
        Catch ex As Exception
            returnValue = False
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreBasicFolderProperties")
        Finally
            creation = Nothing
            LastAccess = Nothing
            FullFolderPath = Nothing
        End Try
        Return returnValue
    End Function

    Private Function StoreBasicFolderSecurity(ByVal conn As System.Data.OleDb.OleDbConnection, ByVal conn1 As System.Data.SqlClient.SqlConnection, ByVal table As String, ByVal HostName As String, ByVal SharePath As String,
                                          ByVal FolderPath As String, ByVal FullFolderPath As String, ByVal StrUserName As String, ByVal Security As String, ByVal Inherited As String,
                                          ByVal AppliesTo As String, ByVal AccountType As String, ByVal AccessType As String, ByVal strsid As String,
                                          ByVal MemberOf As String, ByVal Members As String, ByVal MemberType As String, ByVal SubGroupMembers As String,
                                          ByVal IsCreateTrimmedPath As Boolean, Optional ByVal AccountName As String = "") As Boolean
        Dim returnFlg As Boolean = False
        Dim strQuery As String
        Dim strFullFolderPath As String = String.Empty
        strQuery = ""
        Try
            Call GetLocationPath(FullFolderPath, strFullFolderPath, IsCreateTrimmedPath)

            If (NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                If (NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                    If (IsCreateTrimmedPath) Then
                        If (strFullFolderPath.Length > 240) Then strFullFolderPath = CreateTrimmedPath(strFullFolderPath)
                    End If
                End If
                If conn.State = ConnectionState.Open Then
                    strQuery = "INSERT INTO " & table & " VALUES('" & Replace(HostName, "'", "''") & "','" & Replace(SharePath, "'", "''") & "','" & Replace(FolderPath, "'", "''") & "','" & Replace(strFullFolderPath, "'", "''") & "','" & Replace(StrUserName, "'", "''") & "','" & Replace(Security, "'", "''") & "','" & Replace(Inherited, "'", "''") & "','" & Replace(AppliesTo, "'", "''") & "','" & Replace(AccessType, "'", "''") & "','" & Replace(strsid, "'", "''") & "','" & Replace(AccountType, "'", "''") & "','" & Replace(MemberOf, "'", "''") & "','" & Replace(Members, "'", "''") & "','" & Replace(MemberType, "'", "''") & "','" & Replace(SubGroupMembers, "'", "''") & "','" & Replace(FullFolderPath, "'", "''") & "')"
                    Try
                        Using cmd As New OleDbCommand
                            With cmd
                                .CommandText = strQuery
                                .Connection = conn
                                .CommandTimeout = 0
                                .ExecuteNonQuery()
                                .Dispose()
                            End With
                        End Using
                        returnFlg = True
                    Catch ex As Exception
                        WriteToLog(Err.Number, ex.Message, "Built-in Reports", "StoreBasicFolderSercurity-ExecuteQuery")
                    End Try
                End If
            Else
                If conn1.State = ConnectionState.Open Then
                    strQuery = "Insert into [" + NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName() + "].dbo." + table + "([Host Name],[SecShareName],[SecFolderName],[SecFolderPath],[User Name],[Security] ,[Inherited],[Apply To],[Access Type],[SID],[Account Type],[Member of],[Members],[Member Type],[Sub-Group Members],[FullFolderPath]) values (" + mFunctions.Quotes(HostName) + "," + mFunctions.Quotes(SharePath) + "," + mFunctions.Quotes(FolderPath) + "," + mFunctions.Quotes(strFullFolderPath) + "," + mFunctions.Quotes(StrUserName) + "," + mFunctions.Quotes(Security) + "," + mFunctions.Quotes(Inherited) + "," + mFunctions.Quotes(AppliesTo) + "," + mFunctions.Quotes(AccessType) + "," + mFunctions.Quotes(strsid) + "," + mFunctions.Quotes(AccountType) + "," + mFunctions.Quotes(MemberOf) + "," + mFunctions.Quotes(Members) + "," + mFunctions.Quotes(MemberType) + "," + mFunctions.Quotes(SubGroupMembers) + "," + mFunctions.Quotes(FullFolderPath) + ")"

                    Try
                        Using cmd1 As New SqlCommand
                            With cmd1
                                .CommandText = strQuery
                                .Connection = conn1
                                .CommandTimeout = 0
                                .ExecuteNonQuery()
                            End With
                        End Using
                        returnFlg = True
                    Catch ex As Exception
                        WriteToLog(Err.Number, ex.Message, "Built-in Reports", "StoreBasicFolderSecurity-Execute")
                        returnFlg = False
                    End Try
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreBasicFolderSecurity")
        Finally
            strFullFolderPath = Nothing
        End Try
        Return returnFlg
    End Function

    Private Function StoreBasicFileSecurity(ByVal conn As System.Data.OleDb.OleDbConnection, ByVal conn1 As System.Data.SqlClient.SqlConnection, ByVal table As String, ByVal HostName As String, ByVal SharePath As String,
                                     ByVal StrFileName As String, ByVal FullFolderPath As String, ByVal StrUserName As String, ByVal Security As String, ByVal Inherited As String,
                                     ByVal AppliesTo As String, ByVal AccountType As String, ByVal AccessType As String, ByVal strsid As String,
                                     ByVal MemberOf As String, ByVal Members As String, ByVal MemberType As String, ByVal SubGroupMembers As String,
                                     ByVal IsCreateTrimmedPath As Boolean, Optional ByVal AccountName As String = "") As Boolean
        Dim returnFlg As Boolean = False
        Dim strQuery As String
        Dim strAcntDoyType As String = String.Empty
        Dim strFullFolderPath As String = String.Empty
        strQuery = String.Empty
        Try
            Call GetLocationPath(FullFolderPath, strFullFolderPath, IsCreateTrimmedPath)

            If (NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                If (IsCreateTrimmedPath) Then
                    If (strFullFolderPath.Length > 240) Then
                        If (strFullFolderPath.Length > 240) Then strFullFolderPath = CreateTrimmedPath(strFullFolderPath)
                    End If
                End If
                If conn.State = ConnectionState.Open Then
                    strQuery = "INSERT INTO " & table & "([Host Name],[SecShareName],[SecFolder/FileName],[SecFolder/FilePath],[User Name],[Security],[Inherited],[Apply To],[Access Type],[SID],[Account Type],[Member of],[Members],[Member Type],[Sub-Group Members],[FullFolderPath]) VALUES (" & mFunctions.Quotes(HostName) & "," & mFunctions.Quotes(SharePath) & "," & mFunctions.Quotes(StrFileName) & "," & mFunctions.Quotes(strFullFolderPath) & "," & mFunctions.Quotes(StrUserName) & "," & mFunctions.Quotes(Security) & "," & mFunctions.Quotes(Inherited) & "," & mFunctions.Quotes(AppliesTo) & "," & mFunctions.Quotes(AccessType) & "," & mFunctions.Quotes(strsid) & "," & mFunctions.Quotes(AccountType) & "," & mFunctions.Quotes(MemberOf) & "," & mFunctions.Quotes(Members) & "," & mFunctions.Quotes(MemberType) & "," & mFunctions.Quotes(SubGroupMembers) & "," & mFunctions.Quotes(FullFolderPath) & ")"
                    Try
                        Using cmd As New OleDbCommand
                            With cmd
                                .CommandText = strQuery
                                .Connection = conn
                                .CommandTimeout = 0
                                .ExecuteNonQuery()
                                .Dispose()
                            End With
                            returnFlg = True
                        End Using
                    Catch ex As Exception
                        WriteToLog(Err.Number, ex.Message, "Built-in Reports", "StoreBasicFileSercurity-ExecuteQuery")
                        returnFlg = False
                    End Try
                End If
            Else
                If conn1.State = ConnectionState.Open Then
                    strQuery = "Insert into [" + NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName() + "].dbo." + table + "([Host Name],[SecShareName],[SecFolder/FileName],[SecFolder/FilePath],[User Name],[Security] ,[Inherited],[Apply To],[Access Type],[SID],[Account Type],[Member of],[Members],[Member Type],[Sub-Group Members],[FullFolderPath]) values (" + mFunctions.Quotes(HostName) + "," + mFunctions.Quotes(SharePath) + "," + mFunctions.Quotes(StrFileName) + "," + mFunctions.Quotes(strFullFolderPath) + "," + mFunctions.Quotes(StrUserName) + "," + mFunctions.Quotes(Security) + "," + mFunctions.Quotes(Inherited) + "," + mFunctions.Quotes(AppliesTo) + "," + mFunctions.Quotes(AccessType) + "," + mFunctions.Quotes(strsid) + "," + mFunctions.Quotes(AccountType) + "," + mFunctions.Quotes(MemberOf) + "," + mFunctions.Quotes(Members) + "," + mFunctions.Quotes(MemberType) + "," + mFunctions.Quotes(SubGroupMembers) + "," + mFunctions.Quotes(FullFolderPath) + ")"
                    Try
                        Using cmd1 As New SqlCommand
                            With cmd1
                                .CommandText = strQuery
                                .Connection = conn1
                                .CommandTimeout = 0
                                .ExecuteNonQuery()
                            End With
                        End Using
                        returnFlg = True
                    Catch ex As Exception
                        WriteToLog(Err.Number, ex.Message, "Built-in Reports", "StoreBasicFolderSecurity-Execute")
                        returnFlg = False
                    End Try
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreBasicFileSecuirty")
        Finally
            strAcntDoyType = Nothing
            strFullFolderPath = Nothing
        End Try
        Return returnFlg
    End Function

#End Region

End Class
