' Writes one report row at a time, either for an account's access to a folder or for a folder's
' own properties. It writes to a Microsoft Access file through OLE DB with positional "?"
' parameters, or to SQL Server through SqlClient with named "@pN" parameters, depending on
' ADConnectionManager.BackEndDatabase. Before an Access insert, the folder path goes through
' GetLocationPath, and a full path longer than 240 characters is shortened with CreateTrimmedPath.
' The helpers split UNC paths, word an ACE's inheritance scope, turn an access mask into letter
' codes and resolve a SID to "DOMAIN\name". Failures are written to the log through WriteToLog and
' come back to the caller as a False result, not an exception.
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Collections.Generic
Imports System.IO
Imports System.Windows.Forms
Imports System.Runtime.InteropServices.Marshal
Imports System.Security.AccessControl
Imports System.DirectoryServices
Imports System.Runtime.InteropServices
Imports Pelvera.NTFSAuditor.DynamicAccessControl
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet
Imports System.Windows
Imports System.Threading.Tasks.Dataflow
Imports System.Security.Principal
Imports NTFSSecurityManagementSuiteCommon

Partial Public Class BuiltinReports

    ''' <summary>
    ''' Creates the ARKInfo COM object by ProgID with late binding, points its error log at the
    ''' suite's log file under CurrentPath, and hands strConnection by reference to its Conn method.
    ''' The function never assigns its own return value.
    ''' </summary>
    Private Function GetArkInfoConnection(ByRef strConnection As String) As Boolean
        Dim objArkInfo As Object
        Dim objConnection As Object = Nothing
        Dim objRecordset As Object = Nothing
        objArkInfo = CreateObject("NTFSSecSuiteSupport.ARKInfo")

        objArkInfo.ErrorLogFileName = CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log")
        objArkInfo.Conn(strConnection)
        objArkInfo = Nothing
        objRecordset = Nothing
        objConnection = Nothing
    End Function

    ''' <summary>
    ''' Looks up the domain recorded for a host in the tblservers1 table of the NTFSSABR.ark store.
    ''' strDomainName is written only when a matching row exists, so on no match or on an error the
    ''' caller's value stays unchanged.
    ''' </summary>
    Private Sub GetDomainNameFromServerName(ByVal strServerName As String, ByRef strDomainName As String)
        Dim objConnection As Object = Nothing
        Dim objRecordset As Object = Nothing
        Try
            If mGlob.OpenConnection(objConnection, CurrentPath("NTFSSABR.ark")) Then
                ' The host name is upper-cased before Quotes wraps it, so the match works only if
                ' tblservers1 keeps host names in upper case. The forward-only, read-only client
                ' cursor is enough because at most the first row is read, and the Eof test keeps
                ' an empty result from being read.
                If mGlob.OpenRecordSet(objRecordset, "Select [Domain Name] from [tblservers1] where [Host Name]=" & Quotes(strServerName.ToUpper), objConnection, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockReadOnly, mGlob.CursorLocationEnum.adUseClient) AndAlso Not objRecordset.Eof Then
                    strDomainName = objRecordset("Domain Name").Value
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetDomainNameFromServerName")
        Finally
            ' Cleanup runs on success, on no match and after a logged error alike, so neither the
            ' recordset nor the connection to the .ark file is left open.
            mGlob.CloseRecordset(objRecordset, True)
            mGlob.CloseConnection(objConnection)
            objConnection = Nothing
            objRecordset = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Inserts one folder-security row and opens and closes its own connection for it, which costs
    ''' one open per row. The overload below takes an already open connection. It returns True only
    ''' after ExecuteNonQuery completes. A failed open, a failed insert or any exception leaves it
    ''' False.
    ''' </summary>
    Private Function StoreFolderSecurity(ByVal strTableName As String, ByVal strHostName As String, ByVal ShareFolderName As String, ByVal strSubFolderName As String, ByVal strSubFolderPath As String, ByVal UserGroupName As String, ByVal strEffectivePermissions As String, ByVal strAccountType As String, ByVal strTypeAssignedFrom As String, ByVal strMembers As String, ByVal strMemberType As String, ByVal strNoOfSubGroupMembers As String, ByVal NoOfDirectMembers As String, ByVal bFullPath As Boolean, Optional FilteredUsers As String = "", Optional FilteredGroups As String = "") As Boolean
        Dim Conn As OleDbConnection
        Dim vRst As Object
        Dim bRetValue As Boolean = False

        Conn = Nothing
        vRst = Nothing
        Dim strTrimmedPath As String = String.Empty
        Dim strSharePath As String = String.Empty
        Try
            ' The Access branch builds the insert itself. Every other backend is passed on to
            ' ServerBasedCircumstances with the same values and no connection.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                Dim Query As String
                ' strSharePath starts empty and is passed to GetLocationPath together with the
                ' folder path and bFullPath. Whatever it holds afterwards is what goes into the
                ' [SecFolderPath] column.
                GetLocationPath(strSubFolderPath, strSharePath, bFullPath)
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ' Only full paths are shortened. For example, a 300-character full path is
                    ' replaced by CreateTrimmedPath's result, while a 240-character one, or any
                    ' path when bFullPath is False, is stored unchanged.
                    If bFullPath = True Then
                        If strSharePath.Length > 240 Then
                            If strSharePath.Length > 240 Then
                                strSharePath = CreateTrimmedPath(strSharePath)
                            End If
                        End If
                    End If
                End If
                ' OLE DB ignores parameter names and binds "?" placeholders by position. The
                ' twelve values added below must therefore stay in the same order as this
                ' twelve-column list.
                Query = "INSERT INTO " & strTableName & "([Host Name],[SecShareName],[SecFolderName],[SecFolderPath],[User/Group Name],[Effective Permissions],[Account Type],[Type (Inherited & Explicit)],[Members],[Member Type],[Sub-Group Members],[FullFolderPath]) VALUES (?,?,?,?,?,?,?,?,?,?,?,?)"
                ' When the database cannot be opened, no insert runs and the result stays False,
                ' with nothing logged here.
                If mFunctions.OpenOLEDBConnection(Conn, CurrentPath(DatabaseName)) Then
                    Try
                        Using MDBcmd As New OleDbCommand()
                            MDBcmd.CommandText = Query
                            MDBcmd.Connection = Conn
                            MDBcmd.CommandTimeout = 0
                            ' The fourth value is the possibly trimmed strSharePath, and the last
                            ' is the untouched strSubFolderPath, which fills [FullFolderPath].
                            ' strAccountType, strTypeAssignedFrom and FilteredUsers are not passed
                            ' in this branch.
                            AddTextParameters(MDBcmd, strHostName, ShareFolderName, strSubFolderName, strSharePath, UserGroupName, strEffectivePermissions, FilteredGroups, strMembers, strMemberType, strNoOfSubGroupMembers, NoOfDirectMembers, strSubFolderPath)
                            MDBcmd.ExecuteNonQuery()
                            MDBcmd.Dispose()
                            bRetValue = True
                        End Using
                    Catch Excep As Exception
                        ' The "-ExecQuery" suffix in the log separates insert failures from errors
                        ' in the surrounding setup, which the outer handler logs as
                        ' "StoreFolderSecuirty".
                        WriteToLog(Err.Number, Excep.Message, "Built-in Reports", "StoreFolderSecurity-ExecQuery")
                        bRetValue = False
                    End Try
                End If
                mFunctions.CloseOLEDBConnection(Conn)
            Else
                bRetValue = ServerBasedCircumstances(strTableName, strHostName, ShareFolderName, strSubFolderName, strSubFolderPath, _
                UserGroupName, strEffectivePermissions, strAccountType, strTypeAssignedFrom, FilteredGroups, strMembers, strMemberType, strNoOfSubGroupMembers, NoOfDirectMembers, bFullPath)
            End If
            ' Exit Try still runs the Finally block, so the connection is released on every path
            ' before the result is returned.
            Exit Try
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreFolderSecuirty")
        Finally
            mFunctions.CloseOLEDBConnection(Conn)
            Conn = Nothing
            vRst = Nothing
            strSharePath = Nothing
        End Try
        Return bRetValue
    End Function

    ''' <summary>
    ''' Does the same insert as the overload above, but on connections the caller owns, so one open
    ''' connection can serve many rows. It neither opens nor closes DBConn or Sqlconn. On the Access
    ''' path, a DBConn that is not Open skips the insert and returns False. A DBConn that is Nothing
    ''' throws on the State check, and that exception is logged and also gives False.
    ''' </summary>
    Private Function StoreFolderSecurity(ByVal DBConn As OleDbConnection, ByVal Sqlconn As SqlClient.SqlConnection, ByVal strTableName As String, ByVal strHostName As String, ByVal ShareFolderName As String, ByVal strSubFolderName As String, ByVal strSubFolderPath As String, ByVal UserGroupName As String, ByVal strEffectivePermissions As String, ByVal strAccountType As String, ByVal strTypeAssignedFrom As String, ByVal strMembers As String, ByVal strMemberType As String, ByVal strNoOfSubGroupMembers As String, ByVal strNoOfDirectMembers As String, ByVal bFullPath As Boolean, Optional ByVal FilteredUsers As String = "", Optional ByVal FilteredGroups As String = "") As Boolean
        Dim clsADODB As Object = Nothing
        Dim bRetValue As Boolean = False

        clsADODB = Nothing
        Dim strTrimmedPath As String = String.Empty
        Dim strSharePath As String = String.Empty
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                Dim Query As String
                GetLocationPath(strSubFolderPath, strSharePath, bFullPath)
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    If bFullPath = True Then
                        If strSharePath.Length > 240 Then
                            If strSharePath.Length > 240 Then
                                strSharePath = CreateTrimmedPath(strSharePath)
                            End If
                        End If
                    End If
                End If
                Query = "INSERT INTO " & strTableName & "([Host Name],[SecShareName],[SecFolderName],[SecFolderPath],[User/Group Name],[Effective Permissions],[Account Type],[Type (Inherited & Explicit)],[Members],[Member Type],[Sub-Group Members],[FullFolderPath]) VALUES (?,?,?,?,?,?,?,?,?,?,?,?)"
                If DBConn.State = ConnectionState.Open Then
                    Try
                        Using MDBcmd As New OleDbCommand()
                            MDBcmd.CommandText = Query
                            MDBcmd.Connection = DBConn
                            MDBcmd.CommandTimeout = 0
                            ' The values are the same twelve, in the same order, as in the
                            ' self-connecting overload, so both write identical rows for identical
                            ' input.
                            AddTextParameters(MDBcmd, strHostName, ShareFolderName, strSubFolderName, strSharePath, UserGroupName, strEffectivePermissions, FilteredGroups, strMembers, strMemberType, strNoOfSubGroupMembers, strNoOfDirectMembers, strSubFolderPath)
                            MDBcmd.ExecuteNonQuery()
                            MDBcmd.Dispose()
                            bRetValue = True
                        End Using
                    Catch Excep As Exception
                        WriteToLog(Err.Number, Excep.Message, "Built-in Reports", "StoreFolderSecurity-ExecQuery")
                        bRetValue = False
                    End Try
                End If
            Else
                ' Sqlconn is passed through untouched. Only this branch uses it, and it must
                ' already be open for the insert to run.
                bRetValue = ServerBasedCircumstances(Sqlconn, strTableName, strHostName, ShareFolderName, strSubFolderName, strSubFolderPath, UserGroupName, strEffectivePermissions, strAccountType, _
                strTypeAssignedFrom, FilteredGroups, strMembers, strMemberType, strNoOfSubGroupMembers, strNoOfDirectMembers, bFullPath)
            End If
            Exit Try
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreFolderSecuirty")
        Finally
            clsADODB = Nothing
            strSharePath = Nothing
        End Try
        Return bRetValue
    End Function

    ''' <summary>
    ''' Does the SQL Server insert of a folder-security row on the caller's open connection. The
    ''' table is qualified with the database name from ADConnectionManager.GetSQLDBName and the dbo
    ''' schema. No 240-character trimming is applied on this path. When the connection is not Open,
    ''' nothing is inserted and False is returned.
    ''' </summary>
    Private Function ServerBasedCircumstances(ByVal ConnSql As SqlClient.SqlConnection, ByVal tableName As String, ByVal HostName As String, ByVal shareFoldername As String, ByVal Foldername As String, ByVal FolderPath As String, ByVal UserGroupName As String, ByVal strEffectivepermissions As String, ByVal AccountType As String, _
    ByVal strTypeAssignedFrom As String, ByVal FilteredUsers As String, ByVal Members As String, ByVal MemberType As String, ByVal NoOfSubGroupMembers As String, ByVal strNoOfdirectMembers As String, ByVal bFullPath As Boolean) As Boolean

        Dim blnExecute As Boolean = False
        Dim SQLCmd As String
        Dim strSharePath As String = String.Empty
        SQLCmd = String.Empty
        Try
            ' strSharePath is derived here the same way as on the Access path, so both backends
            ' fill [SecFolderPath] from GetLocationPath.
            GetLocationPath(FolderPath, strSharePath, bFullPath)
            If ConnSql.State = ConnectionState.Open Then
                ' SqlClient binds by name, so @p0 to @p11 must match the "@p" & index names that
                ' AddTextParameters gives the twelve values, in this order.
                SQLCmd = "Insert into [" + ADConnectionManager.GetSQLDBName() + "].dbo." + tableName + "([Host Name],[SecShareName],[SecFolderName],[SecFolderPath],[User/Group Name],[Effective Permissions] ,[Account Type],[Type (Inherited & Explicit)],[Members],[Member Type],[Sub-Group Members],[FullFolderPath]) values (@p0,@p1,@p2,@p3,@p4,@p5,@p6,@p7,@p8,@p9,@p10,@p11)"
                Using objCmd As New SqlClient.SqlCommand(SQLCmd, ConnSql)
                    AddTextParameters(objCmd, HostName, shareFoldername, Foldername, strSharePath, UserGroupName, strEffectivepermissions, FilteredUsers, Members, MemberType, NoOfSubGroupMembers, strNoOfdirectMembers, FolderPath)
                    ' If ExecuteNonQuery throws, control jumps to the Catch below before
                    ' blnExecute is set. The error is logged as "StoreFolderSecuritySQL" and the
                    ' function returns False.
                    objCmd.ExecuteNonQuery()
                    blnExecute = True
                    If Err.Number <> 0 Then
                        blnExecute = False
                        objCmd.Cancel()
                        WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreFolderSecuritySQL-ExecQuery")
                    End If
                End Using
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreFolderSecuritySQL")
        Finally
            strSharePath = Nothing
        End Try
        ServerBasedCircumstances = blnExecute
    End Function

    ''' <summary>
    ''' Inserts one folder-properties row into the seven-column table. On Access it first switches
    ''' to another database file when the current one fails IsValidFileSize. It returns True only
    ''' after the insert completes.
    ''' </summary>
    Private Function StoreFolderProperties(ByVal tableName As String, ByVal HostName As String, ByVal shareFoldername As String, ByVal Foldername As String, ByVal FolderPath As String, ByVal strTypeAssignedFrom As String, ByVal strExtraInfo1 As String, ByVal strExtraInfo2 As String, ByVal bFullPath As Boolean) As Boolean
        Dim objCmd As Object = Nothing
        Dim objDbcommand As Object = Nothing
        Dim Blnstatus As Boolean
        Dim strSharePath As String = String.Empty
        Dim strTrimmedPath As String = String.Empty
        ' strShareUNCPath is read once, at entry, so the row records the share root that is
        ' current when the call starts.
        Dim strShareFolderPath As String = strShareUNCPath
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                Dim strSqlName As String
                GetLocationPath(FolderPath, strSharePath, bFullPath)
                ' The size check and the swap come before the connection is opened. This makes the
                ' insert land in the database that SwapDatabase returns, because DatabaseName is
                ' reassigned for this call and for every later one that reads it.
                If Not IsValidFileSize(CurrentPath(DatabaseName)) Then
                    DatabaseName = SwapDatabase(DatabaseName)
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    If bFullPath Then
                        If strSharePath.Length > 240 Then
                            If strSharePath.Length > 240 Then
                                strSharePath = CreateTrimmedPath(strSharePath)
                            End If
                        End If
                    End If
                End If
                ' The seven "?" placeholders bind by position to [Host Name], [Share Name],
                ' [Sub-Folders], [Folder Path], [Owner], [Share Path] and [Full Path].
                strSqlName = "INSERT INTO " & tableName & "([Host Name],[Share Name],[Sub-Folders],[Folder Path],[Owner],[Share Path],[Full Path]) VALUES (?,?,?,?,?,?,?)"
                Dim Conn As OleDbConnection = Nothing
                Try
                    ' The inner Finally closes the connection even when the insert throws. The
                    ' outer Catch then logs the error and sets the result to False.
                    If mFunctions.OpenOLEDBConnection(Conn, CurrentPath(DatabaseName)) Then
                        Using MDBcmd As New OleDbCommand(strSqlName, Conn)
                            MDBcmd.CommandTimeout = 0
                            ' Seven values fill the seven columns in order. [Share Path] receives
                            ' strShareFolderPath, the share root being walked (strShareUNCPath), as
                            ' StoreFileProperties writes it: the report queries select a folder's rows by it.
                            AddTextParameters(MDBcmd, HostName, shareFoldername, Foldername, strSharePath, strTypeAssignedFrom, strShareFolderPath, FolderPath)
                            MDBcmd.ExecuteNonQuery()
                            Blnstatus = True
                        End Using
                    End If
                Finally
                    mFunctions.CloseOLEDBConnection(Conn)
                End Try
            Else
                ' strExtraInfo1 and strExtraInfo2 are used only on this non-Access path, where
                ' they go to ServerBasedCircums along with the other values.
                Blnstatus = ServerBasedCircums(tableName, HostName, shareFoldername, Foldername, FolderPath, strTypeAssignedFrom, strExtraInfo1, strExtraInfo2, bFullPath)
            End If
        Catch ex As Exception
            Blnstatus = False
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreFolderProperties")
        Finally
            objCmd = Nothing
            objDbcommand = Nothing
            strSharePath = Nothing
        End Try
        Return Blnstatus
    End Function
#Region "Utilities"
    'Content:Get the server name from the Sharefolder UNC path
    'Returns:Host Name
    'Params:ShareFolderUNCPath
    Public Function GetServerNameFromUNCPath(ByVal ShareFolderUNCPath As String) As String
        Dim temp As String = String.Empty
        Dim strTrim As String = String.Empty
        Try
            ' For example, "\\srv01\share\docs" becomes "srv01\share\docs" and splits to "srv01".
            ' A path without the leading "\\" returns an empty string.
            If ShareFolderUNCPath.StartsWith("\\") Then
                strTrim = ShareFolderUNCPath.Remove(0, 2)
                Dim SplitArr() As String
                SplitArr = Split(strTrim, "\")
                temp = SplitArr(0)
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetServerNameFromUNCPath")
        End Try
        Return temp
    End Function
    'Content:Get the ShareFolderName from the Sharefolder UNC path
    'Returns:Share Folder Name
    'Params:ShareFolderUNCPath
    Public Function GetShareFolderNameFromUNCPath(ByVal ShareFolderUNCPath As String) As String
        Dim temp As String = String.Empty
        Dim strShareFolderName As String = String.Empty
        Try
            ' Only the two leading backslashes are removed, so "\\srv01\share\docs" returns
            ' "srv01\share\docs" with the host still included. A non-UNC path returns an empty
            ' string.
            If ShareFolderUNCPath.StartsWith("\\") Then
                temp = ShareFolderUNCPath.Remove(0, 2)
            End If
            strShareFolderName = temp
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetShareFolderNameFromUNCPath")
        Finally
            temp = Nothing
        End Try
        Return strShareFolderName
    End Function
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ''Content:Get Permission ApplyTo
    ''Returns:This folder,subfolder and files, this folder only and so on.nothing is returned.
    ''Params:objAce as object
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Sub GetObjectNameToWhichACLApplies(ByVal objAce As FileSystemAccessRule, ByRef strAppliesTo As String)
        ' InheritanceFlags and the InheritOnly propagation flag are read. With no flags the result is "This folder only", and with
        ' ContainerInherit and ObjectInherit it is "This folder, subfolders and files".
        Dim blnThisObjectOnly As Boolean = False
        Dim blnSubObjectOnly As Boolean = False
        Dim blnChildObjectOnly As Boolean = False

        Try
            strAppliesTo = String.Empty
            ' blnThisObjectOnly is True for an inherit-only rule, which means the rule does not
            ' apply to the folder itself. Only then is the leading "This folder" part left out.
            If (objAce.PropagationFlags And PropagationFlags.InheritOnly) = PropagationFlags.InheritOnly Then
                blnThisObjectOnly = True
            End If
            If objAce.InheritanceFlags And InheritanceFlags.ContainerInherit Then
                blnSubObjectOnly = True
            End If
            If objAce.InheritanceFlags And InheritanceFlags.ObjectInherit Then
                blnChildObjectOnly = True
            End If
            ' A rule that applies to the folder gets "This folder," when it also propagates, so
            ' ContainerInherit alone gives "This folder, subfolders" and ObjectInherit alone gives
            ' "This folder, and files".
            If Not blnThisObjectOnly Then
                If blnSubObjectOnly Or blnChildObjectOnly Then
                    strAppliesTo = "This folder,"
                Else
                    strAppliesTo = "This folder only"
                End If
            End If
            If blnSubObjectOnly Then
                If Not blnThisObjectOnly Then
                    If blnSubObjectOnly Then
                        strAppliesTo = strAppliesTo + Space(1) + "subfolders"
                    Else
                        strAppliesTo = strAppliesTo + Space(1) + "and subfolder"
                    End If
                Else
                    ' With InheritOnly set, ContainerInherit alone gives "subfolders only".
                    ' Together with ObjectInherit it gives "subfolders", which the file branch
                    ' below completes to "subfolders and files only".
                    If Not blnChildObjectOnly Then
                        strAppliesTo = strAppliesTo + Space(1) + "subfolders only"
                    Else
                        strAppliesTo = strAppliesTo + Space(1) + "subfolders"
                    End If
                End If
            End If
            If blnChildObjectOnly Then
                If Not blnThisObjectOnly Then
                    If blnSubObjectOnly Then
                        strAppliesTo = strAppliesTo + Space(1) + "and files"
                    Else
                        strAppliesTo = strAppliesTo + Space(1) + "and files"
                    End If
                Else
                    ' For an inherit-only rule, ObjectInherit alone gives "files only". An
                    ' inherit-only rule with neither inheritance flag ends up as an empty string.
                    If blnSubObjectOnly Then
                        strAppliesTo = strAppliesTo + Space(1) + "and files only"
                    Else
                        strAppliesTo = strAppliesTo + Space(1) + "files only"
                    End If
                End If
            End If
            ' An inherit-only rule starts with no "This folder" part, so its leading space is cut.
            strAppliesTo = strAppliesTo.Trim()
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetObjectNameToWhichACLApplies")
        End Try
    End Sub

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ''Content:Interpret the access mask
    ''Returns:Effective permission as string
    ''Params:access mask
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Function InterpretAccessMask(ByVal AccessMask As System.Security.AccessControl.FileSystemRights) As String
        Dim strEffectivePermission As String = String.Empty
        Dim strTemp As String = String.Empty
        Dim MyPos As Integer = 0
        Try
            ' The whole FullControl bit set must be present. Any mask missing one of its bits
            ' falls through to the letter codes.
            If (AccessMask And FileSystemRights.FullControl) = FileSystemRights.FullControl Then
                strEffectivePermission = strEffectivePermission + "Full Control"
            Else

                ' "R" needs all four read bits: ReadAttributes, ReadData, ReadExtendedAttributes
                ' and ReadPermissions. "W" below needs all four write bits plus ReadPermissions.
                If (AccessMask And FileSystemRights.ReadAttributes) = FileSystemRights.ReadAttributes And (AccessMask And FileSystemRights.ReadData) = FileSystemRights.ReadData And (AccessMask And FileSystemRights.ReadExtendedAttributes) = FileSystemRights.ReadExtendedAttributes And (AccessMask And FileSystemRights.ReadPermissions) = FileSystemRights.ReadPermissions Then
                    strTemp += "R-"
                End If
                If (AccessMask And FileSystemRights.AppendData) = FileSystemRights.AppendData And (AccessMask And FileSystemRights.WriteAttributes) = FileSystemRights.WriteAttributes And (AccessMask And FileSystemRights.WriteData) = FileSystemRights.WriteData And (AccessMask And FileSystemRights.WriteExtendedAttributes) = FileSystemRights.WriteExtendedAttributes And (AccessMask And FileSystemRights.ReadPermissions) = FileSystemRights.ReadPermissions Then
                    strTemp += "W-"
                End If
                ' "X" and "L" test nearly the same bits, so a plain ReadAndExecute mask gets R, X
                ' and L and becomes "Special Access(R-X-L)". A Modify mask gets R, W, X, D, L and
                ' M.
                If (AccessMask And FileSystemRights.ReadAndExecute) = FileSystemRights.ReadAndExecute And (AccessMask And FileSystemRights.ExecuteFile) = FileSystemRights.ExecuteFile Then
                    strTemp += "X-"
                End If
                If (AccessMask And FileSystemRights.Delete) = FileSystemRights.Delete Then
                    strTemp += "D-"
                End If
                If (AccessMask And FileSystemRights.ChangePermissions) = FileSystemRights.ChangePermissions Then
                    strTemp += "P-"
                End If
                If (AccessMask And FileSystemRights.TakeOwnership) = FileSystemRights.TakeOwnership Then
                    strTemp += "O-"
                End If
                ' "L" requires ReadData, ExecuteFile, ReadAttributes, ReadExtendedAttributes and
                ' ReadPermissions. Those bits are all part of ReadAndExecute, so "L" appears
                ' together with "X".
                If (AccessMask And FileSystemRights.ReadData) = FileSystemRights.ReadData And ((AccessMask And FileSystemRights.ReadData) = FileSystemRights.ReadData And (AccessMask And FileSystemRights.ExecuteFile) = FileSystemRights.ExecuteFile And (AccessMask And FileSystemRights.ExecuteFile) = FileSystemRights.ExecuteFile And (AccessMask And FileSystemRights.ReadAttributes) = FileSystemRights.ReadAttributes And (AccessMask And FileSystemRights.ReadExtendedAttributes) = FileSystemRights.ReadExtendedAttributes And (AccessMask And FileSystemRights.ReadPermissions) = FileSystemRights.ReadPermissions) Then
                    strTemp += "L-"
                End If
                If (AccessMask And FileSystemRights.Modify) = FileSystemRights.Modify Then
                    strTemp += "M-"
                End If

                ' Each letter is added with a trailing dash, and the last dash is cut here. A mask
                ' that matches no letter leaves an empty string and is reported as "Special
                ' Access()".
                If strTemp.EndsWith("-") Then
                    MyPos = strTemp.LastIndexOf("-")
                    strTemp = strTemp.Remove(MyPos)
                End If
                ' The letters are always added in the same order, so one exact string comparison
                ' is enough. A mask that earns every letter is reported as "Full Control" even
                ' when it lacks some FullControl bit.
                If String.Equals(strTemp, "R-W-X-D-P-O-L-M") Then
                    strEffectivePermission += "Full Control"
                Else
                    strEffectivePermission = strEffectivePermission + "Special Access" + "(" + strTemp + ")"
                End If

            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "InterpretAccessMask")
        End Try
        InterpretAccessMask = strEffectivePermission
    End Function

    Private Shared Sub AddTextParameters(ByVal Command As System.Data.Common.DbCommand, ByVal ParamArray Values() As String)
        For i As Integer = 0 To Values.Length - 1
            Dim Parameter As System.Data.Common.DbParameter = Command.CreateParameter()
            Parameter.ParameterName = "@p" & i
            ' A Nothing value is stored as an empty string, so no column gets a null parameter.
            Parameter.Value = If(Values(i), String.Empty)
            Command.Parameters.Add(Parameter)
        Next
    End Sub

#End Region
#Region "ConvertSid To Name"
    ''' <summary>
    ''' Resolves a SID to "DOMAIN\name" through the Win32 LookupAccountSid call, asking sServerName,
    ''' and reports the SID's use through GetSidUsage. The function never assigns its return value,
    ''' so callers get the name and type through the ByRef arguments.
    ''' </summary>
    Private Function TranslateAccountSid(ByVal fsidin As SecurityIdentifier, ByVal sServerName As String, ByRef strgroupname As String, ByRef strTypeAssignedFrom As String, Optional ByRef strDomainName As String = "") As Boolean
        Dim eUse As Long
        Dim BSID(100) As Byte
        Dim domainLen As Integer
        Dim pSid As Long
        Dim retval As String = ""
        pSid = 0
        Dim cchdomainname As String
        Dim cchName As String = String.Empty
        cchdomainname = String.Empty
        Dim AccountLen As Integer = 0
        domainLen = 0
        Try
            strgroupname = ""
            ' GetBinaryForm copies the SID into BSID starting at offset 0. The 101-byte buffer is
            ' larger than any binary SID.
            fsidin.GetBinaryForm(BSID, 0)
            ' The first call passes zero lengths, so LookupAccountSid only reports in AccountLen
            ' and domainLen the buffer sizes it needs, including the terminating null.
            pSid = LookupAccountSid(sServerName, BSID, cchName, AccountLen, cchdomainname, domainLen, eUse)
            ' The buffers are sized from those lengths, plus one, before the second call.
            cchName = StrDup(AccountLen + 1, " ")
            cchdomainname = StrDup(domainLen + 1, " ")
            ' After the second call, AccountLen and domainLen hold the number of characters
            ' written without the null, so the Substring calls below cut off the padding.
            pSid = LookupAccountSid(sServerName, BSID, cchName, AccountLen, cchdomainname, domainLen, eUse)
            retval = cchdomainname.Substring(0, domainLen) & "\" & cchName.Substring(0, AccountLen)
            ' An account with no domain gives "\name". Removing every backslash and trimming
            ' leaves just "name".
            If retval.StartsWith("\") Then
                retval = Trim(retval.Replace("\", ""))
            End If
            ' An empty result is stored as UNKNOWN_ACCOUNT and logged with the SID string.
            ' strDomainName is set only when a name was found.
            If String.IsNullOrEmpty(retval) Then
                strgroupname = UNKNOWN_ACCOUNT
                WriteToLog(10, "Unknown Account-" & fsidin.ToString, "Built-in Reports", "TranslateAccountSid")
            Else
                strgroupname = retval
                strDomainName = cchdomainname.Substring(0, domainLen)
            End If
            ' eUse is the SID-use value filled by the lookup. GetSidUsage turns it into the text
            ' returned in strTypeAssignedFrom, even when the name could not be resolved.
            GetSidUsage(eUse, strTypeAssignedFrom)
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "TranslateAccountSid")
            retval = ""
        Finally
            cchName = Nothing
            cchdomainname = Nothing
        End Try
    End Function

#End Region

End Class
