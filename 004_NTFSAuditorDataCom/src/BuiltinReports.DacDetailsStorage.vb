' Writes one row per call into report tables for central access rules, central access policies,
' applied folder policies and effective DAC security, choosing the storage path from
' ADConnectionManager.BackEndDatabase. Each Access-side routine handles the MS Access back end
' itself through mGlob's late-bound connection and recordset helpers, and otherwise hands its
' arguments to a matching ...SQL routine that runs a parameterised INSERT over SqlClient. The
' folder-based routines first turn the incoming folder path into NewSibFolderPath with
' GetLocationPath, and only the Access path may shorten it with CreateTrimmedPath. All four SQL
' inserts pass their values through AddTextParameter, and each store routine logs caught
' exceptions via WriteToLog under "Built-in Reports" with a routine name.
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Security.Principal
Imports System.Runtime
Imports System.DirectoryServices
Imports NTFSSecurityManagementSuiteCommon

Partial Public Class BuiltinReports

#Region "Centeral Access Rule"

    ''' <summary>
    ''' Adds one central access rule row and returns success as a boxed Boolean. With the Access
    ''' back end it opens the database file at CurrentPath(DatabaseName), adds a row through an
    ''' empty recordset and sets the five named columns. With any other back end the result comes
    ''' from StoreCentralAccessRulesDetailsSQL. It returns False when the connection or recordset
    ''' does not open, or when an exception is caught before Update completes.
    ''' </summary>
    Private Function StoreCentralAccesRulesDetails(ByVal SQLTable As String, ByVal RuleName As String, ByVal RuleCondition As String,
                                                   ByVal UserName As String, ByVal AccessType As String, ByVal Security As String) As Object
        Dim blnSuccess As Boolean = False
        Dim objConn As Object = Nothing
        Dim objRS As Object = Nothing
        Dim Query As String = String.Empty
        Dim FSO As String = String.Empty

        Try
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                If mGlob.OpenConnection(objConn, CurrentPath(DatabaseName)) Then
                    ' 1=2 is never true, so the recordset opens with no rows: it supplies the
                    ' table's columns and an updatable client cursor for AddNew without reading
                    ' existing data.
                    Query = "SELECT * FROM " + SQLTable + " Where 1=2"
                    If mGlob.OpenRecordSet(objRS, Query, objConn, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockOptimistic, mGlob.CursorLocationEnum.adUseClient) Then
                        ' objRS is late-bound, so each column name below is resolved only at run
                        ' time and must match the Access table exactly, spaces included.
                        objRS.AddNew()
                        objRS("Rule Name") = RuleName
                        objRS("Rule Condition") = RuleCondition
                        objRS("User Name") = UserName
                        objRS("Access Type") = AccessType
                        objRS("Security") = Security
                        If Err.Number <> 0 Then
                            blnSuccess = False
                            objRS.CancelUpdate()
                            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreCentralAccesRulesDetails")
                        End If
                        ' Update writes the new row to the table; blnSuccess becomes True only
                        ' after it returns without throwing.
                        objRS.Update()
                        blnSuccess = True
                    End If
                    mGlob.CloseRecordset(objRS, True)
                End If
                mGlob.CloseConnection(objConn)
            Else
                ' Any back end other than MSAccess goes through SqlClient, and the SQL routine's
                ' result becomes this function's return value.
                blnSuccess = StoreCentralAccessRulesDetailsSQL(SQLTable, RuleName, RuleCondition, UserName,
                                                       AccessType, Security)
            End If
        Catch ex As Exception
            ' Inside a VB catch block Err is filled from the caught exception, so the logged
            ' number and description describe this failure. blnSuccess keeps its value, which is
            ' False unless Update had already finished.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreCentralAccesRulesDetails")
            If objRS IsNot Nothing Then mGlob.CloseRecordset(objRS, True)
            If objConn IsNot Nothing Then mGlob.CloseConnection(objConn)
        Finally
            objConn = Nothing
            objRS = Nothing
            FSO = Nothing
        End Try
        Return blnSuccess
    End Function
    ''' <summary>
    ''' Inserts the same central access rule row into the SQL Server database named by
    ''' ADConnectionManager.GetSQLDBName. The INSERT lists no columns, so the five values must
    ''' follow the table's column order: rule name, rule condition, user name, access type,
    ''' security. It returns False if the connection does not open or an exception is caught,
    ''' otherwise True.
    ''' </summary>
    Private Function StoreCentralAccessRulesDetailsSQL(ByVal SQLTable As String, ByVal RuleName As String, ByVal RuleCondition As String,
                                                       ByVal UserName As String, ByVal AccessType As String, ByVal Security As String) As Object
        Dim blnSuccess As Boolean
        Dim objConn As New SqlConnection
        Dim objComm As SqlCommand
        Dim Query As String = String.Empty
        Dim FSO As String = String.Empty
        Try
            ' Clearing Err first keeps an error number left from earlier work from being read as a
            ' failure of this insert.
            Err.Number = 0
            Query = "SELECT * FROM [" + ADConnectionManager.GetSQLDBName + "].dbo." + SQLTable + " Where 1=2"
            If OpenSQLConnection(objConn, ADConnectionManager.GetSQLDBName) Then
                ' Only the values are parameters. The database and table names are concatenated
                ' into the text, so SQLTable must already be a usable table name in that
                ' database's dbo schema.
                Dim sqlQuery As String = "Insert into [" + ADConnectionManager.GetSQLDBName + "].dbo." + SQLTable + " values (@RuleName,@RuleCondition,@UserName,@AccessType,@Security)"
                objComm = New SqlCommand(sqlQuery, objConn)
                AddTextParameter(objComm, "@RuleName", RuleName)
                AddTextParameter(objComm, "@RuleCondition", RuleCondition)
                AddTextParameter(objComm, "@UserName", UserName)
                AddTextParameter(objComm, "@AccessType", AccessType)
                AddTextParameter(objComm, "@Security", Security)

                objComm.ExecuteNonQuery()

                If Err.Number <> 0 Then

                    objComm.Cancel()
                    blnSuccess = False
                    WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreCentralAccessRulesDetailsSQL")

                End If

                blnSuccess = True
            End If
            ' The connection is closed here on the normal path, including when OpenSQLConnection
            ' returned False. The catch closes it directly with Close instead.
            CloseSQLConnection(objConn, True)
        Catch ex As Exception
            blnSuccess = False
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreCentralAccessRuleDetailsSQL")
            If objConn IsNot Nothing Then objConn.Close()
        Finally
            objConn = Nothing
            objComm = Nothing
            FSO = Nothing
        End Try
        Return blnSuccess
    End Function

    ''' <summary>
    ''' Adds a parameter whose type AddWithValue infers from the string. A Nothing value becomes an
    ''' empty string because SqlClient treats a parameter whose Value is Nothing as not supplied,
    ''' and the command would fail. Missing fields are therefore stored as empty text, never as
    ''' NULL, through this helper.
    ''' </summary>
    Private Shared Sub AddTextParameter(ByVal objComm As SqlCommand, ByVal Name As String, ByVal Value As String)
        objComm.Parameters.AddWithValue(Name, If(Value, String.Empty))
    End Sub


#End Region

#Region "Central Access Policy"

    ''' <summary>
    ''' Adds one central access policy row, with the same back-end split, empty-recordset insert and
    ''' boxed Boolean result as StoreCentralAccesRulesDetails. In Access the UserName argument is
    ''' stored in the Domain Name column. IsReconfigure defaults to True, and only the SQL branch
    ''' receives it.
    ''' </summary>
    Private Function StoreCentralaccesspolicyDetails(ByVal SQLTable As String, ByVal PolicyName As String, ByVal RuleValue As String,
                                                     ByVal UserName As String, Optional ByVal IsReconfigure As Boolean = True) As Object

        Dim blnSuccess As Boolean = False
        Dim objConn As Object = Nothing
        Dim objRS As Object = Nothing
        Dim Query As String = String.Empty
        Dim FSO As String = String.Empty
        Try
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                If mGlob.OpenConnection(objConn, CurrentPath(DatabaseName)) Then
                    Query = "SELECT * FROM " + SQLTable + " Where 1=2"
                    If mGlob.OpenRecordSet(objRS, Query, objConn, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockOptimistic, mGlob.CursorLocationEnum.adUseClient) Then
                        objRS.AddNew()
                        objRS("Domain Name") = UserName
                        objRS("Policy Name") = PolicyName
                        objRS("Rule Value") = RuleValue
                        If Err.Number <> 0 Then
                            blnSuccess = False
                            objRS.CancelUpdate()
                            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreCentralaccesspolicyDetails")
                        End If
                        objRS.Update()
                        blnSuccess = True
                    End If
                    mGlob.CloseRecordset(objRS, True)
                End If
                mGlob.CloseConnection(objConn)
            Else
                ' The optional IsReconfigure value reaches the SQL routine unchanged; the Access
                ' branch above never reads it.
                blnSuccess = StoreCentralaccesspolicyDetailsSQL(SQLTable, PolicyName, RuleValue, UserName, IsReconfigure)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreCentralaccesspolicyDetails")
            If objRS IsNot Nothing Then mGlob.CloseRecordset(objRS, True)
            If objConn IsNot Nothing Then mGlob.CloseConnection(objConn)
        Finally
            objConn = Nothing
            objRS = Nothing
            FSO = Nothing
        End Try
        Return blnSuccess
    End Function
    ''' <summary>
    ''' SQL Server counterpart of the policy insert. The INSERT has no column list, so values go in
    ''' table order: user name first, then policy name, then rule value. It returns False if the
    ''' connection does not open or an exception is caught, otherwise True.
    ''' </summary>
    Private Function StoreCentralaccesspolicyDetailsSQL(ByVal SQLTable As String, ByVal PolicyName As String, ByVal RuleValue As String,
                                                        ByVal UserName As String, ByVal IsReconfigure As Boolean) As Object

        Dim blnSuccess As Boolean
        Dim objConn As New SqlConnection
        Dim objComm As SqlCommand
        Dim Query As String = String.Empty
        Dim FSO As String = String.Empty
        Try
            Err.Number = 0
            Query = "SELECT * FROM [" + ADConnectionManager.GetSQLDBName + "].dbo." + SQLTable + " Where 1=2"

            If OpenSQLConnection(objConn, ADConnectionManager.GetSQLDBName) Then

                Dim sqlQuery As String = "Insert into [" + ADConnectionManager.GetSQLDBName + "].dbo." + SQLTable + " values (@UserName,@PolicyName,@RuleValue)"
                objComm = New SqlCommand(sqlQuery, objConn)
                AddTextParameter(objComm, "@UserName", UserName)
                AddTextParameter(objComm, "@PolicyName", PolicyName)
                AddTextParameter(objComm, "@RuleValue", RuleValue)

                objComm.ExecuteNonQuery()

                If Err.Number <> 0 Then
                    objComm.Cancel()
                    blnSuccess = False
                    WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreCentralaccesspolicyDetailsSQL")

                End If

                blnSuccess = True
            End If
            CloseSQLConnection(objConn, True)
        Catch ex As Exception
            blnSuccess = False
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreCentralaccesspolicyDetailsSQL")
            If objConn IsNot Nothing Then objConn.Close()
        Finally
            objConn = Nothing
            objComm = Nothing
            FSO = Nothing
        End Try
        Return blnSuccess
    End Function
#End Region

#Region "Applied Folder Policy - Server Reports"

    ''' <summary>
    ''' Stores one applied folder policy row and returns nothing. On the Access back end the folder
    ''' path is first rewritten by GetLocationPath and, for extended paths, may be shortened. The
    ''' SQL branch is given the original FolderPath and repeats GetLocationPath itself. DFSPath is
    ''' only passed on to StoreAppliedFolderPolicySQL.
    ''' </summary>
    Private Sub StoreAppliedFolderPolicy(ByVal SQLTable As String, ByVal HostName As String, ByVal SecShareName As String, ByVal SubFolders As String,
                                         ByVal FolderPath As String, ByVal AppliedPolicy As String, ByVal Owner As String, ByVal IsExtendedPath As Boolean, Optional ByVal DFSPath As String = "")
        Dim blnSuccess As Boolean = False
        Dim objConn As Object = Nothing
        Dim objRS As Object = Nothing
        Dim Query As String = String.Empty
        Dim NewSibFolderPath As String = String.Empty

        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ' NewSibFolderPath starts empty and is the value stored as Folder Path, so this
                ' call is what must put the path into it.
                GetLocationPath(FolderPath, NewSibFolderPath, IsExtendedPath)

                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ' Only extended paths longer than 240 characters are shortened. A
                    ' 300-character extended path is replaced by CreateTrimmedPath's result, while
                    ' a 240-character one, or any path with IsExtendedPath False, is stored
                    ' unchanged.
                    If IsExtendedPath Then
                        If NewSibFolderPath.Length > 240 AndAlso NewSibFolderPath.Length > 240 Then
                            NewSibFolderPath = CreateTrimmedPath(NewSibFolderPath)
                        End If
                    End If
                End If

                If mGlob.OpenConnection(objConn, CurrentPath(DatabaseName)) Then
                    Query = "SELECT * FROM " + SQLTable + " Where 1=2"
                    If mGlob.OpenRecordSet(objRS, Query, objConn, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockOptimistic, mGlob.CursorLocationEnum.adUseClient) Then
                        objRS.AddNew()
                        ' The Access table uses a ShareName column while the SQL table uses [Share
                        ' Name], so each branch keeps its own spelling.
                        objRS("Host Name") = HostName
                        objRS("ShareName") = SecShareName
                        objRS("Sub-Folders") = SubFolders
                        objRS("Folder Path") = NewSibFolderPath
                        objRS("Applied Policy") = AppliedPolicy
                        objRS("Owner") = Owner
                        If Err.Number <> 0 Then
                            blnSuccess = False
                            objRS.CancelUpdate()
                            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreAppliedFolderPolicy")
                        End If
                        objRS.Update()
                        blnSuccess = True
                    End If
                    mGlob.CloseRecordset(objRS, True)
                End If
                mGlob.CloseConnection(objConn)
            Else
                blnSuccess = StoreAppliedFolderPolicySQL(SQLTable, HostName, SecShareName, SubFolders, FolderPath,
                                                    AppliedPolicy, Owner, IsExtendedPath, DFSPath)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreAppliedFolderPolicy")
            If objRS IsNot Nothing Then mGlob.CloseRecordset(objRS, True)
            If objConn IsNot Nothing Then mGlob.CloseConnection(objConn)
        Finally
            objConn = Nothing
            objRS = Nothing
            NewSibFolderPath = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' SQL Server version of the applied folder policy insert. It runs GetLocationPath on
    ''' FolderPath itself and stores the result without the 240-character trimming of the Access
    ''' branch. The INSERT names its six columns, so the values do not depend on the table's column
    ''' order. It returns False if the connection does not open or an exception is caught before the
    ''' insert finishes.
    ''' </summary>
    Private Function StoreAppliedFolderPolicySQL(ByVal SQLTable As String, ByVal HostName As String, ByVal SecShareName As String,
                                                 ByVal SubFolders As String, ByVal FolderPath As String, ByVal AppliedPolicy As String,
                                                 ByVal Owner As String, ByVal IsExtendedPath As Boolean, Optional ByVal DFSPath As String = "") As Object

        Dim blnSuccess As Boolean = False
        Dim objConn As New SqlConnection
        Dim objComm As SqlCommand
        Dim Query As String = String.Empty
        Dim NewSibFolderPath As String = String.Empty
        Dim sSQL As String = String.Empty
        Try

            GetLocationPath(FolderPath, NewSibFolderPath, IsExtendedPath)

            Query = "SELECT * FROM [" + ADConnectionManager.GetSQLDBName + "].dbo." + SQLTable + " Where 1=2"


            If OpenSQLConnection(objConn, ADConnectionManager.GetSQLDBName) Then

                sSQL = "Insert into [" + ADConnectionManager.GetSQLDBName() + "].dbo." + SQLTable + "([Host Name],[Share Name],[Sub-Folders],[Folder Path],[Applied Policy], [Owner]) values (" +
                    "@HostName,@SecShareName,@SubFolders,@FolderPath,@AppliedPolicy,@Owner)"

                objComm = New SqlCommand(sSQL, objConn)
                AddTextParameter(objComm, "@HostName", HostName)
                AddTextParameter(objComm, "@SecShareName", SecShareName)
                AddTextParameter(objComm, "@SubFolders", SubFolders)
                ' The rewritten NewSibFolderPath, not the FolderPath argument, is bound to
                ' @FolderPath.
                AddTextParameter(objComm, "@FolderPath", NewSibFolderPath)
                AddTextParameter(objComm, "@AppliedPolicy", AppliedPolicy)
                AddTextParameter(objComm, "@Owner", Owner)

                objComm.ExecuteNonQuery()

                If Err.Number <> 0 Then
                    blnSuccess = False
                    objComm.Cancel()
                    WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreAppliedFolderPolicySQL")
                End If

                blnSuccess = True
            End If
            CloseSQLConnection(objConn, True)
        Catch ex As Exception
            ' blnSuccess is not reset here. It stays False unless the insert had already completed
            ' before the exception.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreAppliedFolderPolicySQL")
            If objConn IsNot Nothing Then objConn.Close()
        Finally
            objConn = Nothing
            objComm = Nothing
            NewSibFolderPath = Nothing
        End Try
        Return blnSuccess
    End Function
#End Region

#Region "Effective DAC Security - Server Reports"

    ''' <summary>
    ''' Stores one effective DAC security row for a user on a folder. It follows the same Access/SQL
    ''' split and path handling as StoreAppliedFolderPolicy, with IsExtended in place of
    ''' IsExtendedPath. AccountType defaults to an empty string, which is stored as is when callers
    ''' omit it.
    ''' </summary>
    Private Sub StoreEffectiveDACSecurity(ByVal SQLTable As String, ByVal HostName As String, ByVal SecShareName As String, ByVal SecFolderName As String, ByVal SecFolderPath As String,
                                          ByVal AppliedPolicy As String, ByVal UserName As String, ByVal Security As String, ByVal AccessLimitedby As String,
                                          ByVal IsExtended As Boolean, Optional ByVal AccountType As String = "")

        Dim blnSuccess As Boolean = False
        Dim objConn As Object = Nothing
        Dim objRS As Object = Nothing
        Dim Query As String = String.Empty
        Dim NewSibFolderPath As String = String.Empty
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                ' As in StoreAppliedFolderPolicy, the stored path is the GetLocationPath result.
                ' CreateTrimmedPath shortens it only when IsExtended is set and the result exceeds
                ' 240 characters.
                GetLocationPath(SecFolderPath, NewSibFolderPath, IsExtended)
                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    If IsExtended Then
                        If NewSibFolderPath.Length > 240 AndAlso NewSibFolderPath.Length > 240 Then
                            NewSibFolderPath = CreateTrimmedPath(NewSibFolderPath)
                        End If
                    End If
                End If

                If mGlob.OpenConnection(objConn, CurrentPath(DatabaseName)) Then
                    Query = "SELECT * FROM " + SQLTable + " Where 1=2"
                    If mGlob.OpenRecordSet(objRS, Query, objConn, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockOptimistic, mGlob.CursorLocationEnum.adUseClient) Then
                        objRS.AddNew()
                        ' Column names differ from the argument names. The SecFolderPath column
                        ' receives the rewritten NewSibFolderPath, not the SecFolderPath argument.
                        objRS("Host Name") = HostName
                        objRS("SecShareName") = SecShareName
                        objRS("SecFolderName") = SecFolderName
                        objRS("SecFolderPath") = NewSibFolderPath
                        objRS("User Name") = UserName
                        objRS("Access Limited by") = AccessLimitedby
                        objRS("Security") = Security
                        objRS("Account Type") = AccountType
                        objRS("Applied Policy") = AppliedPolicy
                        If Err.Number <> 0 Then
                            blnSuccess = False
                            objRS.CancelUpdate()
                            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreEffectiveDACSecurity")
                        End If
                        objRS.Update()
                        blnSuccess = True
                    End If
                    mGlob.CloseRecordset(objRS, True)
                End If
                mGlob.CloseConnection(objConn)
            Else
                ' The SQL routine receives the original SecFolderPath and derives its own path, so
                ' no trimming happens on that branch.
                blnSuccess = StoreEffectiveDACSecuritySQL(SQLTable, HostName, SecShareName, SecFolderName, SecFolderPath,
                                                    AppliedPolicy, UserName, Security, AccessLimitedby, IsExtended, AccountType)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreEffectiveDACSecurity")
            If objRS IsNot Nothing Then mGlob.CloseRecordset(objRS, True)
            If objConn IsNot Nothing Then mGlob.CloseConnection(objConn)
        Finally
            objConn = Nothing
            objRS = Nothing
            NewSibFolderPath = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Inserts the effective DAC security row into SQL Server with an explicit nine-column list, so
    ''' the values do not depend on table column order. The folder path comes from GetLocationPath
    ''' applied to SecFolderPath and is not trimmed. It returns False if the connection does not
    ''' open or an exception is caught before the insert completes.
    ''' </summary>
    Private Function StoreEffectiveDACSecuritySQL(ByVal SQLTable As String, ByVal HostName As String, ByVal SecShareName As String, ByVal SecFolderName As String,
                                                  ByVal SecFolderPath As String, ByVal AppliedPolicy As String, ByVal UserName As String,
                                                  ByVal Security As String, ByVal AccessLimitedby As String,
                                                  ByVal IsExtended As Boolean, Optional ByVal AccountType As String = "") As Object

        Dim blnSuccess As Boolean = False
        Dim objConn As New SqlConnection
        Dim objComm As SqlCommand
        Dim Query As String = String.Empty
        Dim NewSibFolderPath As String = String.Empty
        Dim sSQL As String = String.Empty
        Try
            GetLocationPath(SecFolderPath, NewSibFolderPath, IsExtended)
            Query = "SELECT * FROM [" + ADConnectionManager.GetSQLDBName + "].dbo." + SQLTable + " Where 1=2"

            If OpenSQLConnection(objConn, ADConnectionManager.GetSQLDBName) Then

                sSQL = "Insert into [" + ADConnectionManager.GetSQLDBName + "].dbo." + SQLTable + "([Host Name],[SecShareName],[SecFolderName],[SecFolderPath],[Applied Policy],[User Name],[Security] ,[Access Limited by],[Account Type]) values (" +
                    "@HostName,@SecShareName,@SecFolderName,@SecFolderPath,@AppliedPolicy,@UserName,@Security,@AccessLimitedby,@AccountType )"

                objComm = New SqlCommand(sSQL, objConn)
                AddTextParameter(objComm, "@HostName", HostName)
                AddTextParameter(objComm, "@SecShareName", SecShareName)
                AddTextParameter(objComm, "@SecFolderName", SecFolderName)
                ' The rewritten path, not the SecFolderPath argument, is bound to @SecFolderPath.
                AddTextParameter(objComm, "@SecFolderPath", NewSibFolderPath)
                AddTextParameter(objComm, "@AppliedPolicy", AppliedPolicy)
                AddTextParameter(objComm, "@UserName", UserName)
                AddTextParameter(objComm, "@Security", Security)
                AddTextParameter(objComm, "@AccessLimitedby", AccessLimitedby)
                AddTextParameter(objComm, "@AccountType", AccountType)

                ' A failing insert throws here and moves to the catch, so the True assignment
                ' below is skipped and blnSuccess stays False.
                objComm.ExecuteNonQuery()

                If Err.Number <> 0 Then
                    blnSuccess = False
                    objComm.Cancel()
                    WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreEffectiveDACSecuritySQL")
                End If

                blnSuccess = True
            End If
            CloseSQLConnection(objConn, True)
        Catch ex As Exception
            ' Err carries the caught exception's details inside a VB catch block. The connection
            ' is closed directly here rather than through CloseSQLConnection.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreEffectiveDACSecuritySQL")
            If objConn IsNot Nothing Then objConn.Close()
        Finally
            objConn = Nothing
            objComm = Nothing
            NewSibFolderPath = Nothing
        End Try
        Return blnSuccess
    End Function

#End Region

End Class
