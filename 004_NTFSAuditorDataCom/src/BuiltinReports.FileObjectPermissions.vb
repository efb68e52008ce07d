' Gathers NTFS permission data for files and folders and writes it into report tables in SQL
' Server or an Access database. A folder work item posted to mShareFolderBuffer flows to
' mShareFolderAction, which LinkToShareFolderFileDetails must set up first, and then to
' LinkToShareFolderDetailsAsync, which calls GetFileObjectPermission. TraverseFileOnly calls
' GetFileObjectPermission directly for each file in one directory. GetFileObjectPermission reads
' the object's access control and stores either its ACE rows or a single "same as parent" row,
' while StoreBasicFolderSecuritySQL inserts folder security rows and
' GetListedMemberShipInformation fills [Member of] for the accounts gathered in
' mdictMembershipAccounts.
#Region " Imports "
Imports System
Imports System.Data
Imports System.Collections.Generic
Imports System.Text
Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports System.IO
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Security.AccessControl
Imports System.Security
Imports System.Security.Principal
Imports System.Threading
Imports System.Runtime.InteropServices
Imports NTFSSecurityManagementSuiteCommon.mGlob
Imports NTFSSecurityManagementSuiteCommon.ADQueryObjects
Imports System.Collections.Concurrent
Imports NTFSSecurityManagementSuiteCommon
Imports System.DirectoryServices
Imports System.Threading.Tasks.Dataflow
Imports System.Threading.Tasks
Imports NTFSAuditorDataComFunctions
#End Region

Partial Public Class BuiltinReports

    ''' <summary>
    ''' Items posted here flow on to mShareFolderAction once LinkToShareFolderFileDetails has linked the two
    ''' blocks.
    ''' </summary>
    Private mShareFolderBuffer As BufferBlock(Of FolderPipeline.FolderWorkItem)
    ''' <summary>
    ''' Runs LinkToShareFolderDetailsAsync for each work item taken from mShareFolderBuffer. It
    ''' stays Nothing until LinkToShareFolderFileDetails runs.
    ''' </summary>
    Private mShareFolderAction As ActionBlock(Of FolderPipeline.FolderWorkItem)

    ''' <summary>
    ''' Inserts one row into StoreTable in the SQL Server database named by
    ''' ADConnectionManager.GetSQLDBName. The result is False when OpenSQLConnection fails, in which
    ''' case nothing is inserted. It is also False when an exception is caught, and then the error
    ''' is logged. [SecFolderPath] gets FullPath as it stands after GetLocationPath, while
    ''' [FullFolderPath] gets ShareFolderPath unchanged.
    ''' </summary>
    Private Function StoreBasicFolderSecuritySQL(ByVal StoreTable As String, ByVal ServerName As String, ByVal ShareFolderName As String, ByVal FolderName As String, ByVal ShareFolderPath As String, ByVal UserName As String, ByVal Security As String, ByVal Inherited As String, ByVal ApplyTo As String, ByVal AccountType As String, ByVal AccessType As String, ByVal ObjectSIDValue As String, ByVal MemberOf As String, ByVal Members As String, ByVal MemberType As String, ByVal SubGroupMembers As String, ByVal IncludeOwner As Boolean) As Boolean

        Dim connection As New SqlConnection
        Dim myCmd As SqlCommand
        Dim BlnStoreBasicFolderSecuritySQL As Boolean = False
        Dim FullPath As String = String.Empty
        Dim strInsertQuery As String = String.Empty
        Try
            GetLocationPath(ShareFolderPath, FullPath, IncludeOwner)
            If OpenSQLConnection(connection, ADConnectionManager.GetSQLDBName()) = True Then
                ' Only the database and table names are concatenated into the SQL text, so
                ' StoreTable must be a valid table name. Every value goes in as a parameter. The
                ' sixteen columns pair with the sixteen placeholders by position, so both lists
                ' must change together.
                strInsertQuery = "Insert into [" & ADConnectionManager.GetSQLDBName() & "].dbo." & StoreTable & _
                "([Host Name],[SecShareName],[SecFolderName],[SecFolderPath],[User Name],[Security] ,[Inherited],[Apply To],[Access Type],[SID],[Account Type],[Member of],[Members],[Member Type],[Sub-Group Members],[FullFolderPath]) " & _
          "values (@HostName,@SecShareName,@SecFolderName,@SecFolderPath,@UserName,@Security,@Inherited,@ApplyTo,@AccessType,@SID,@AccountType,@MemberOf,@Members,@MemberType,@SubGroupMembers,@FullFolderPath)"

                myCmd = New SqlCommand(strInsertQuery, connection)
                AddTextParameter(myCmd, "@HostName", ServerName)
                AddTextParameter(myCmd, "@SecShareName", ShareFolderName)
                AddTextParameter(myCmd, "@SecFolderName", FolderName)
                AddTextParameter(myCmd, "@SecFolderPath", FullPath)
                AddTextParameter(myCmd, "@UserName", UserName)
                AddTextParameter(myCmd, "@Security", Security)
                AddTextParameter(myCmd, "@Inherited", Inherited)
                AddTextParameter(myCmd, "@ApplyTo", ApplyTo)
                AddTextParameter(myCmd, "@AccessType", AccessType)
                AddTextParameter(myCmd, "@SID", ObjectSIDValue)
                AddTextParameter(myCmd, "@AccountType", AccountType)
                AddTextParameter(myCmd, "@MemberOf", MemberOf)
                AddTextParameter(myCmd, "@Members", Members)
                AddTextParameter(myCmd, "@MemberType", MemberType)
                AddTextParameter(myCmd, "@SubGroupMembers", SubGroupMembers)
                AddTextParameter(myCmd, "@FullFolderPath", ShareFolderPath)
                myCmd.ExecuteNonQuery()
                If Err.Number Then
                    BlnStoreBasicFolderSecuritySQL = False
                    myCmd.Cancel()
                    WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreBasicFolderSecuritySQL")
                End If
                BlnStoreBasicFolderSecuritySQL = True
            End If
            ' This close runs only when no exception was thrown. On an exception, the Catch closes
            ' the connection directly instead.
            CloseSQLConnection(connection, True)
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreBasicFolderSecuritySQL")
            If connection IsNot Nothing Then connection.Close()
        Finally
            connection = Nothing
            myCmd = Nothing
            FullPath = Nothing
        End Try
        Return BlnStoreBasicFolderSecuritySQL
    End Function

    ''' <summary>
    ''' Takes IDbCommand, so the SqlCommand and OleDbCommand code paths share it. Every value is
    ''' typed DbType.String, and a Nothing value is stored as an empty string, never as NULL.
    ''' Parameters are appended in call order, which matters for OleDb's positional ? placeholders.
    ''' </summary>
    Private Shared Sub AddTextParameter(cmd As IDbCommand, name As String, value As String)
        Dim param As IDbDataParameter = cmd.CreateParameter()
        param.ParameterName = name
        param.DbType = DbType.String
        param.Value = If(value, String.Empty)
        cmd.Parameters.Add(param)
    End Sub

    ''' <summary>
    ''' For each mdictMembershipAccounts entry, writes the accounts returned by GetMemberShipInformation into [Member
    ''' of]. The update hits every row of strTableName with the same SecShareName and a [User
    ''' Name] equal to strSidValue.
    ''' </summary>
    Private Sub GetListedMemberShipInformation(strTableName As String)
        Dim bln As Boolean
        Dim myConnection As OleDbConnection = Nothing
        Dim conn As SqlConnection = Nothing
        bln = False
        Dim myDataRow1 As DataRow() = Nothing
        Dim MembersList As List(Of String)
        Dim MemberOftext As StringBuilder
        Dim MemberOfQueryStr As String
        Dim DictEnumerator As Dictionary(Of String, MemberShipInformation).Enumerator
        Dim MemberOfEnumerator As List(Of String).Enumerator
        Try
            ' With an empty mdictMembershipAccounts, no connection is opened and nothing is updated.
            If mdictMembershipAccounts.Count > 0 Then
                MembersList = New List(Of String)()
                MemberOftext = New StringBuilder()
                MemberOfQueryStr = ""
                ' ADConnectionManager.BackEndDatabase chooses the backend. Access uses OleDb
                ' against the file at CurrentPath(DatabaseName), and anything else uses SQL
                ' Server. The same test picks the command type inside the loop and the close call
                ' further down, so all three stay consistent.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    bln = OpenOLEDBConnection(myConnection, CurrentPath(DatabaseName))
                Else
                    bln = OpenSQLConnection(conn, ADConnectionManager.GetSQLDBName()) '\\AD048
                End If

                ' If the connection could not be opened, the loop is skipped, but the matching
                ' close call below still runs.
                If bln Then
                    Try
                        DictEnumerator = mdictMembershipAccounts.GetEnumerator()
                        Dim Currentrow As MemberShipInformation

                        While DictEnumerator.MoveNext()
                            Currentrow = DictEnumerator.Current.Value
                            MembersList.Clear()
                            ' Clearing the builder keeps each entry's [Member of] text limited to
                            ' that entry's own accounts.
                            MemberOftext.Length = 0
                            ' MembersList is replaced by the list that GetMemberShipInformation
                            ' returns, so the Clear call above only empties the list from the
                            ' previous entry.
                            MembersList = GetMemberShipInformation(Currentrow.objType, Currentrow.strSidValue, Currentrow.ServerName)
                            Try
                                MemberOfEnumerator = MembersList.GetEnumerator()
                                While MemberOfEnumerator.MoveNext()
                                    ' Both branches append the same text. Each account therefore
                                    ' becomes the name, a space and a CR LF. For example, accounts
                                    ' A and B give "A \r\nB \r\n", and an empty list gives an
                                    ' empty string.
                                    If Not String.IsNullOrEmpty(MemberOftext.ToString()) Then
                                        MemberOftext.Append(MemberOfEnumerator.Current).Append(" ").Append(vbNewLine)
                                    Else
                                        MemberOftext.Append(MemberOfEnumerator.Current).Append(" ").Append(vbNewLine)
                                    End If
                                End While
                            Finally
                                MemberOfEnumerator.Dispose()
                            End Try

                            Try
                                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                                    ' OleDb binds ? placeholders by position, not by name. The
                                    ' three AddTextParameter calls must stay in the order
                                    ' MemberOf, SecShareName, UserName.
                                    MemberOfQueryStr = "UPDATE" & strTableName & "SET [Member of] = ? WHERE" & " [SecShareName] = ? AND [User Name] = ?"
                                    Using ClsCmd As New OleDbCommand
                                        ClsCmd.CommandText = MemberOfQueryStr
                                        AddTextParameter(ClsCmd, "@MemberOf", MemberOftext.ToString())
                                        AddTextParameter(ClsCmd, "@SecShareName", Currentrow.strShareName)
                                        AddTextParameter(ClsCmd, "@UserName", Currentrow.strSidValue)
                                        ClsCmd.Connection = myConnection
                                        ' A CommandTimeout of 0 means no time limit, so a slow
                                        ' update on a large table is never cut off.
                                        ClsCmd.CommandTimeout = 0
                                        ClsCmd.ExecuteNonQuery()
                                        ClsCmd.Dispose()
                                    End Using
                                Else
                                    ' Each entry gets its own UPDATE. If two entries share
                                    ' strShareName and strSidValue, the later one's text
                                    ' overwrites the earlier one's.
                                    MemberOfQueryStr = "UPDATE[" & ADConnectionManager.GetSQLDBName() & "].dbo." & strTableName & "SET [Member of] = @MemberOf WHERE" & " [SecShareName] = @SecShareName AND [User Name] = @UserName"
                                    Using ClsSqlCmd As New SqlCommand
                                        ClsSqlCmd.CommandText = MemberOfQueryStr
                                        AddTextParameter(ClsSqlCmd, "@MemberOf", MemberOftext.ToString())
                                        AddTextParameter(ClsSqlCmd, "@SecShareName", Currentrow.strShareName)
                                        AddTextParameter(ClsSqlCmd, "@UserName", Currentrow.strSidValue)
                                        ClsSqlCmd.Connection = conn
                                        ClsSqlCmd.CommandTimeout = 0
                                        ClsSqlCmd.ExecuteNonQuery()
                                        ClsSqlCmd.Dispose()
                                    End Using
                                End If
                            Catch ex As Exception
                                ' A failed update is logged and the loop goes on with the next
                                ' mdictMembershipAccounts entry.
                                WriteToLog(Err.Number, ex.Message, "Built-in Reports", "GetListedMemberShipInformation-UpdateQuery")
                            End Try
                        End While
                    Finally
                        DictEnumerator.Dispose()
                    End Try
                End If

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseOLEDBConnection(myConnection)
                Else
                    CloseSQLConnection(conn, False)
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "GetListedMemberShipInformation")
        End Try
    End Sub

    '\\AD050 Code Changes: QueryManagerToStoreAsync
    '\\Purpose : LinkTo Action block For Folder Details
    '**************************************************************************************************
    ' Procedure:    LinkToShareFolderDetailsAsync
    ' Description:  LinkTo Share Folder Details
    '**************************************************************************************************
    Private Function LinkToShareFolderDetailsAsync(oFolderDetails As FolderPipeline.FolderWorkItem) As Task
        ' This is the delegate that mShareFolderAction runs for each item, so up to
        ' Environment.ProcessorCount calls can be in progress at once. Any fields that
        ' GetFileObjectPermission uses, such as mblnSelectedAccountsFound, are then used from
        ' several threads. A Nothing item is skipped. The work runs synchronously inside this
        ' call.
        Try
            'File is not nothing
            If Not IsNothing(oFolderDetails) Then
                GetFileObjectPermission(oFolderDetails.ServerName,
                                   oFolderDetails.FolderName,
                                   oFolderDetails.blnHidePerm,
                                   oFolderDetails.DomainName)
            End If
        Catch ex As Exception
        End Try
    End Function

    '\\AD050 Code Changes: LinkToShareFolderFileDetails
    '\\Purpose : Initialize Bufferblock, Actionblocks
    '**************************************************************************************************
    ' Procedure:    LinkToShareFolderFileDetails
    ' Description:  StoreBasicFolderSecurity Bufferblock, ActionBlocks Intialization
    '**************************************************************************************************
    Private Sub LinkToShareFolderFileDetails()
        Dim e As Exception
        ' This must run before anything is posted to mShareFolderBuffer, because both fields are
        ' Nothing until then. Calling it again replaces both fields with new blocks.
        Try
            ' Both blocks are bounded to Environment.ProcessorCount. On 8 cores, for example,
            ' up to 8 items wait in mShareFolderBuffer, 8 wait in mShareFolderAction and 8 run at once. When the buffer is
            ' full, SendAsync waits and Post returns False.
            mShareFolderBuffer = New BufferBlock(Of FolderPipeline.FolderWorkItem)(New DataflowBlockOptions() With {.BoundedCapacity = Environment.ProcessorCount})
            mShareFolderAction = New ActionBlock(Of FolderPipeline.FolderWorkItem)(New Func(Of FolderPipeline.FolderWorkItem, Task)(AddressOf LinkToShareFolderDetailsAsync), New ExecutionDataflowBlockOptions() With {.BoundedCapacity = Environment.ProcessorCount, .MaxDegreeOfParallelism = Environment.ProcessorCount})
            ' PropagateCompletion lets Complete on mShareFolderBuffer complete mShareFolderAction after mShareFolderAction has drained,
            ' and passes a fault on as well. mShareFolderAction.Completion therefore marks the end of all
            ' queued work.
            mShareFolderBuffer.LinkTo(mShareFolderAction, New DataflowLinkOptions() With {.PropagateCompletion = True})
        Catch ex As Exception
            e = ex
            WriteToLog(Err.Number, e.Message, "Built-in Reports", "LinkToShareFolderFileDetails")
        End Try
    End Sub

    ''' <summary>
    ''' Walks the tree under SubFolder depth first and appends to FolderList. Each folder is added,
    ''' then its direct files, and then its subfolders are visited. level is the depth of SubFolder,
    ''' and entries are added only while level is at most Subfolderlevel, but recursion continues
    ''' into every subdirectory regardless. For example, with Subfolderlevel 1 and a start at level
    ''' 0, the root, its children and their files are listed, while grandchildren are enumerated but
    ''' not added.
    ''' </summary>
    Private Sub GetSubFolders(SubFolder As String, level As Integer, ByRef FolderList As List(Of String))
        Try
            If Subfolderlevel >= level Then
                FolderList.Add(SubFolder)
                For Each file As String In Directory.GetFiles(SubFolder)
                    If Subfolderlevel >= level Then
                        FolderList.Add(file)
                    End If
                Next
            End If
            For Each subDirectory As String In Directory.GetDirectories(SubFolder)
                GetSubFolders(subDirectory, level + 1, FolderList)
            Next
        Catch ex As Exception
            ' An exception, such as access denied, ends only this call. The caller's loop then
            ' goes on with the next sibling directory.
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "ProcessSVFoldersUptoNLevels")
        End Try
    End Sub

    ''' <summary>
    ''' Handles one file or folder path. It derives the share name and the display name, reads the
    ''' path's FileSecurity and owner text, and then stores rows. If AllowOnlyNonsecurityAudit
    ''' returns False, StoreFileProperties writes the object, and ProcessFileAceList adds ACE rows
    ''' only when that store returns True. Otherwise, one row with SAME_AS_PARENT is written unless
    ''' blnHideIdenticalPerms is True, in which case nothing is stored.
    ''' </summary>
    Private Sub GetFileObjectPermission(ServerName As String, ObjectPath As String, blnHideIdenticalPerms As Boolean, StrDomainName As String)
        Dim objSecurity As FileSecurity
        objSecurity = Nothing
        Dim objAcl As Object
        objAcl = Nothing
        Dim objAce As Object = Nothing
        Dim ObjShare As String
        Dim strFileName As String
        '\\AD056 File column in NTFS audit report missing
        Dim SharedrootPath As String = String.Empty

        Dim ObjName As String
        Dim strOwner As String
        Dim ObjNameWithErr As String
        Dim strOwnerWithErr As String
        Dim strFullObjectName As String = String.Empty
        Dim StrObject As String = String.Empty
        Dim ParentFolderPath As String = String.Empty
        Dim blnObjectIsAFolder As Boolean = False

        Try
            strOwner = String.Empty
            ObjName = String.Empty
            ObjNameWithErr = String.Empty
            strOwnerWithErr = String.Empty
            strFileName = String.Empty
            'File Name

            ObjShare = String.Empty

            ' GetInitialPath sets StrObject, which is compared with TYPE_FILE and TYPE_FOLDER
            ' below. Any other value leaves strFileName empty and blnObjectIsAFolder False.
            GetInitialPath(ObjectPath, StrObject)
            ' The share name comes from the field strShareUNCPath, not from ObjectPath. Every
            ' object handled while that field is unchanged therefore gets the same ObjShare, which
            ' is the last path segment of the helper's result.
            ObjShare = GetShareFolderNameFromUNCPath(strShareUNCPath)
            ObjShare = Path.GetFileName(ObjShare)
            If StrObject = TYPE_FILE Then
                blnObjectIsAFolder = False
                GetShareFolderNameFromUNCPathForFile(ObjectPath, ParentFolderPath)
                strFileName = Path.GetFileName(ParentFolderPath)
            ElseIf StrObject = TYPE_FOLDER Then
                blnObjectIsAFolder = True
                ' This is the share root itself, so the parent path is the share UNC path. The
                ' comparison is ordinal and case-sensitive, so the same path in different case
                ' goes to the Else branch.
                If String.Equals(strShareUNCPath, ObjectPath) Then
                    ParentFolderPath = strShareUNCPath
                    strFileName = GetShareFolderNameFromUNCPath(ObjectPath)
                    strFileName = Path.GetFileName(strFileName)
                Else
                    ' The directory part of the helper's result gets a leading "\\" put back on.
                    ' For example, if the helper yields "srv\share\a\b", ParentFolderPath becomes
                    ' "\\srv\share\a" and strFileName becomes "b".
                    ParentFolderPath = GetShareFolderNameFromUNCPath(ObjectPath)
                    ParentFolderPath = Path.GetDirectoryName(ParentFolderPath)
                    ParentFolderPath = "\\" + ParentFolderPath
                    strFileName = GetShareFolderNameFromUNCPath(ObjectPath)
                    strFileName = Path.GetFileName(strFileName)
                End If

            End If

            '\\AD056 File column in NTFS audit report is missing
            objSecurity = System.IO.File.GetAccessControl(ObjectPath)
            '* Build object's name
            GetFolderOwner(objSecurity, ServerName, strFullObjectName)
            ' In non-interactive runs, the path goes to ValidatorInfo's stream and the status file
            ' before anything is stored. A path therefore appears there even if storing it fails
            ' later.
            If IsInteractive = "N" Then
                ValidatorInfo.OpenStream.WriteLine(ObjectPath)
                WriteToStatusFile(ValidatorInfo, ObjectPath)

            End If

            ' An ACL that cannot be read makes GetAccessControl above throw, so control reaches
            ' the Catch before any row is stored.
            If Not AllowOnlyNonsecurityAudit(ObjectPath) Then
                '\\AD056 File column in NTFS audit report is missing
                If StoreFileProperties(MainTable,
                                  ServerName,
                                  ObjShare,
                                  strFileName,
                                  StrObject,
                                  ObjectPath,
                                  strFullObjectName,
                                  False) Then
                    ProcessFileAceList(blnObjectIsAFolder,
                                       ObjShare,
                                       strFileName,
                                       ObjectPath,
                                       ServerName,
                                       StrDomainName)
                End If
            ElseIf Not blnHideIdenticalPerms Then
                ' In the placeholder row, both name fields are SAME_AS_PARENT, the owner is YES
                ' and all seven ACE columns are empty strings.
                ObjName = SAME_AS_PARENT
                ObjNameWithErr = SAME_AS_PARENT
                strOwner = YES
                '\\AD023
                If Not String.IsNullOrEmpty(ReportId) Then
                    ' The match is case-insensitive, so "report223" also takes this branch. An
                    ' empty ReportId, or any other report, uses the plain store-and-write path
                    ' below.
                    If String.Equals(ReportId, "Report223", StringComparison.InvariantCultureIgnoreCase) Then
                        ' For Report223, rows are stored only while mblnSelectedAccountsFound is True. If mblnSelectedAccountsFound is
                        ' False here, GetSelectedAccountsFromDB runs and mblnSelectedAccountsFound is tested again.
                        If mblnSelectedAccountsFound Then
                            StoreFileProperties(MainTable,
                      ServerName,
                      ObjShare,
                      strFileName,
                      StrObject,
                      ObjectPath,
                      strFullObjectName,
                      False)
                            ' WriteReportData takes its arguments by position: seven empty ACE
                            ' fields, then False as the error flag and an empty final value.
                            WriteReportData(mstrPermissionTable,
                                                     ServerName,
                                                     ObjShare,
                                                     strFileName,
                      ObjectPath,
                      ObjNameWithErr,
                      ObjName,
                      strOwner,
                      strOwnerWithErr,
                      "", "", "", "", "", "", "",
                      False, "")
                        Else
                            'this call is for assigning values from Db into variables
                            GetSelectedAccountsFromDB(ReportId,
                              strShareUNCPath,
                              MainTable,
                              mstrPermissionTable)
                            If mblnSelectedAccountsFound Then
                                StoreFileProperties(MainTable,
                           ServerName,
                           ObjShare,
                           strFileName,
                           StrObject,
                           ObjectPath,
                           strFullObjectName,
                           False)
                                WriteReportData(mstrPermissionTable,
                                                          ServerName,
                                                          ObjShare,
                                                          strFileName,
                           ObjectPath,
                           ObjNameWithErr,
                           ObjName,
                           strOwner,
                           strOwnerWithErr,
                           "", "", "", "", "", "", "",
                           False, "")
                            End If
                        End If
                    Else
                        ' This is the same store-and-write pair as in the Report223 branch, but
                        ' with no selected-accounts check.
                        StoreFileProperties(MainTable,
                          ServerName,
                          ObjShare,
                          strFileName,
                          StrObject,
                          ObjectPath,
                          strFullObjectName,
                          False)
                        WriteReportData(mstrPermissionTable,
                                                ServerName,
                                                ObjShare,
                                                strFileName,
                          ObjectPath,
                          ObjNameWithErr,
                          ObjName,
                          strOwner,
                          strOwnerWithErr,
                          "", "", "", "", "", "", "",
                          False, "")
                    End If
                Else
                    ' This is the path for an empty ReportId, identical to the branch for reports
                    ' other than Report223.
                    StoreFileProperties(MainTable,
                         ServerName,
                         ObjShare,
                         strFileName,
                         StrObject,
                         ObjectPath,
                         strFullObjectName,
                         False)
                    WriteReportData(mstrPermissionTable,
                                             ServerName,
                                             ObjShare,
                                             strFileName,
                         ObjectPath,
                         ObjNameWithErr,
                         ObjName,
                         strOwner,
                         strOwnerWithErr,
                         "", "", "", "", "", "", "",
                         False, "")
                End If

            End If

        Catch ex As Exception
            Dim StrError As String = String.Empty
            ' Err reflects the caught exception, so StrError gets its description and the error is
            ' logged.
            If Err.Number Then
                StrError = Err.Description
                WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetFileObjectPermission")
            End If
            ' The error text is appended as " <message> " to the share, file and path values. For
            ' example, "\\s\x\f.txt" with "Access denied" becomes "\\s\x\f.txt <Access denied> ".
            ' Without IncludeErrorDetails, the failed object leaves no row at all.
            If IncludeErrorDetails AndAlso Not String.IsNullOrEmpty(StrError) Then
                StoreFileProperties(MainTable,
                         ServerName,
                         ObjShare + " <" + StrError + "> ",
                         strFileName + " <" + StrError + "> ",
                         StrObject,
                         ObjectPath + " <" + StrError + "> ",
                         strFullObjectName,
                         True)
                ' In this error call, StrObject fills the first of the seven ACE positions, and
                ' True marks the row as an error.
                WriteReportData(mstrPermissionTable,
                                       ServerName,
                                       ObjShare + " <" + StrError + "> ",
                                       strFileName + " <" + StrError + "> ",
                                       ObjectPath + " <" + StrError + "> ",
                                       ObjNameWithErr,
                                       ObjName,
                                       strOwner,
                                       strOwnerWithErr,
                                       StrObject,
                                       "", "", "", "", "", "",
                                       True, "")
            End If

        Finally
            objSecurity = Nothing
            ParentFolderPath = Nothing
            strFileName = Nothing
            ObjName = Nothing
            strOwnerWithErr = Nothing
            strOwner = Nothing
            ObjNameWithErr = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Visits only the files directly inside targetDirectory. Each file gets a basic row in
    ''' mstrRootFolder and then its permission rows through GetFileObjectPermission. This happens
    ''' only for "Report210" with mblnIncludeFiles set, and only while no stop has been requested.
    ''' </summary>
    Public Sub TraverseFileOnly(ByVal targetDirectory As String, ByVal StrServerName As String, ByVal lbhidesamperm As Boolean, ByVal strDomainname As String)
        ' A runtime error resumes at the next statement. If Directory.GetFiles fails, fileEntries
        ' stays Nothing, so the Is Nothing check below skips the loop.
        On Error Resume Next

        ' Non-empty text in CancelTextBox is the stop signal. mblnStopRequested is set and nothing is processed.
        If Not String.IsNullOrEmpty(CancelTextBox.Text.Trim()) Then
            mblnStopRequested = True
            Return
        End If

        ' Runs only when mblnIncludeFiles is True and mstrCurrentReport equals "Report210". Only files directly in
        ' targetDirectory are visited, never its subfolders.
        If mblnIncludeFiles And mstrCurrentReport = "Report210" Then


            ' This returns file paths only, so subfolders are never visited from here.
            Dim fileEntries As String() = Directory.GetFiles(targetDirectory)
            ' Process the list of files found in the directory. 
            Dim fileName As String = String.Empty
            If Not fileEntries Is Nothing Then

                For Each fileName In fileEntries

                    ' The stop signal is rechecked for every file. Once mblnStopRequested is True the loop
                    ' keeps iterating but skips all remaining files, and nothing here resets
                    ' it.
                    If Not String.IsNullOrEmpty(CancelTextBox.Text.Trim()) Then
                        mblnStopRequested = True
                    End If

                    If Not String.IsNullOrEmpty(fileName) Then

                        If mblnStopRequested = False Then
                            ' The file's basic row goes into table mstrRootFolder before its permission
                            ' rows are stored.
                            StoreBasicFileSecurity(mstrRootFolder, fileName, String.Empty, False, False)
                            ' blnHide and the domain pass through unchanged, so a file whose
                            ' permissions match its parent's follows the same hide rule as a
                            ' folder.
                            GetFileObjectPermission(StrServerName, fileName, lbhidesamperm, strDomainname)
                        End If
                    End If

                Next fileName
            End If
        End If

    End Sub

End Class
