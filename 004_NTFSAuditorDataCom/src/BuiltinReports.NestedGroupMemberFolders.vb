' Scans network folders for the nested-group permissions report and records each folder's owner,
' share names and access rules into report tables, logging failures to a text error log.
' LinkToNestedGroupsFolderDetails builds a bounded dataflow pipeline whose action block hands each
' queued folder work item to GetFolderObjectPermissionsForNestedGroupMembers. That method derives
' the share and target names from the path, reads the folder's security and stores folder rows. It
' then calls GetProcessUserAndGroupsFromAceListWithNestedGroupMembers, which passes each access
' rule on for per-member processing. Read failures become error rows that carry the message when
' error details are requested.
Imports System.IO
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports System.Threading.Tasks.Dataflow

Partial Public Class BuiltinReports
    ''' <summary>
    ''' Report table for nested group members; CheckNestedGroupMemberTablesContainsColumns gives it
    ''' its five string columns and StoreNestedGroupMembersToTable fills them by position.
    ''' </summary>
    Dim mdtNestedGroupMembers As DataTable

    ''' <summary>
    ''' Both pipeline blocks are created and linked in LinkToNestedGroupsFolderDetails; they are
    ''' Nothing until that runs.
    ''' </summary>
    Private mNestedGroupFolderBuffer As BufferBlock(Of FolderPipeline.FolderWorkItem)
    Private mNestedGroupFolderAction As ActionBlock(Of FolderPipeline.FolderWorkItem)

    Public Sub InitLog()
        ' Any failure here, such as an unwritable log folder, is skipped silently so logging never
        ' stops the caller; FileClose is still attempted.
        On Error Resume Next
        Dim FNum As Short
        Dim bExists As Boolean
        FNum = FreeFile()
        ' Dir returns an empty string when the log file is absent, so bExists is True only for a
        ' new file and the header block is written just once, at creation.
        bExists = Len(Dir(CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log"))) = 0
        FileOpen(FNum, CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log"), OpenMode.Append)
        If bExists = True Then
            PrintLine(FNum, Space(24) & "Pelvera NTFS Security Management Suite" & Space(1) & "v2.4") ' Header
            PrintLine(FNum, "-----------------------------------------------------------------------------------------------------------")
            PrintLine(FNum, "Copyright " & Chr(169) & " 2014-2019 Pelvera Software Systems Private Limited. All Rights Reserved.")
            PrintLine(FNum, "-----------------------------------------------------------------------------------------------------------")
            PrintLine(FNum, "Current Computer   : " & Environ("COMPUTERNAME"))
            PrintLine(FNum, "Operating System : " & My.Computer.Info.OSFullName)
            PrintLine(FNum, "-----------------------------------------------------------------------------------------------------------")
        End If
        FileClose(FNum)
    End Sub


    ''' <summary>
    ''' Fills the three ByRef outputs with share name, containing folder path and item name for an
    ''' error row; on failure they keep whatever was assigned before the exception, and a log entry
    ''' is written.
    ''' </summary>
    Public Sub GetErrorDetailsForSaving(ByVal IsFile As Boolean, ByVal RootFolderPath As String, ByVal strFolderPath As String, ByRef strShareName As String, ByRef strShareFolderPath As String, ByRef strShareFoldername As String)
        Try
            strShareName = GetShareFolderNameFromUNCPath(RootFolderPath)
            strShareName = Path.GetFileName(strShareName)
            If Not IsFile Then
                ' When the scanned item is the share root itself, its own path is the folder path;
                ' otherwise the parent directory is used.
                If String.Equals(RootFolderPath, strFolderPath) Then
                    strShareFolderPath = RootFolderPath
                    strShareFoldername = GetShareFolderNameFromUNCPath(strFolderPath)
                    strShareFoldername = Path.GetFileName(strShareFoldername)
                Else
                    strShareFolderPath = GetShareFolderNameFromUNCPath(strFolderPath)
                    strShareFoldername = GetShareFolderNameFromUNCPath(strFolderPath)
                    strShareFoldername = Path.GetFileName(strShareFoldername)
                    ' If GetDirectoryName throws, strShareFolderPath keeps the unprefixed value
                    ' from GetShareFolderNameFromUNCPath instead of aborting the outer method.
                    Try
                        strShareFolderPath = Path.GetDirectoryName(strShareFolderPath)
                        ' Puts the UNC prefix of two backslashes back in front of the parent
                        ' directory returned by GetDirectoryName.
                        strShareFolderPath = "\\" & strShareFolderPath
                    Catch ex As Exception
                    End Try

                End If
            Else
                ' For files, the helper fills strShareFolderPath through its second argument, and
                ' the file's own name is taken from that result.
                GetShareFolderNameFromUNCPathForFile(strFolderPath, strShareFolderPath)
                strShareFoldername = Path.GetFileName(strShareFolderPath)
            End If
        Catch ex As Exception
            ' Inside a Catch block Visual Basic fills Err from the exception, so Err.Number and
            ' Err.Description describe the caught failure.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetErrorDetailsForSaving")
        End Try
    End Sub

    ''' <summary>
    ''' Processes one folder for the report. It stores a full row and per-member rules when
    ''' IsFolderExists returns False, or a SAME_AS_PARENT row when it returns True and identical
    ''' permissions are not hidden. Any exception is turned into a log entry and, optionally, error
    ''' rows.
    ''' </summary>
    Private Sub GetFolderObjectPermissionsForNestedGroupMembers(ByVal StrServerName As String, ByVal strFolderPath As String, ByVal blnHideIdenticalPerm As Boolean, ByVal StrDomainName As String)
        Dim objdirsec As DirectorySecurity = Nothing
        Dim strFolderType, strTotalSubfolderCount, StrFolderOwner, strAccesssummary, StrTargeShareName As String
        Dim strShareFolderPath As String = String.Empty
        Dim StrShareName As String = String.Empty
        StrTargeShareName = String.Empty
        Dim strFilesCount As String
        Dim strSubpathStr As String = String.Empty
        strAccesssummary = String.Empty
        strTotalSubfolderCount = String.Empty
        strFolderType = String.Empty
        strFilesCount = String.Empty
        StrFolderOwner = String.Empty
        Try
            StrShareName = GetShareFolderNameFromUNCPath(strShareUNCPath)
            StrShareName = Path.GetFileName(StrShareName)
            ' The share root is compared with the folder by exact, case-sensitive string equality,
            ' so a root path differing only in case takes the subfolder branch.
            If String.Equals(strShareUNCPath, strFolderPath) Then
                strShareFolderPath = strShareUNCPath
                StrTargeShareName = GetShareFolderNameFromUNCPath(strFolderPath)
                StrTargeShareName = Path.GetFileName(StrTargeShareName)
            Else
                strShareFolderPath = GetShareFolderNameFromUNCPath(strFolderPath)
                strShareFolderPath = Path.GetDirectoryName(strShareFolderPath)
                strShareFolderPath = "\\" & strShareFolderPath
                StrTargeShareName = GetShareFolderNameFromUNCPath(strFolderPath)
                StrTargeShareName = Path.GetFileName(StrTargeShareName)
            End If
            If IncludeErrorDetails Then
                Dim DirectoriesCount() As String = Directory.GetDirectories(strFolderPath)
            End If
            ' Reading the access control list throws for denied or too-long paths, which sends the
            ' folder to the error branch with no rows stored.
            objdirsec = Directory.GetAccessControl(strFolderPath)
            GetFolderOwner(objdirsec, StrServerName, StrFolderOwner)
            If Not IsFolderExists(strFolderPath) Then
                ' Access rules are processed only if the folder row was stored successfully.
                If StoreFolderProperties(MainTable, StrServerName, StrShareName, StrTargeShareName, strFolderPath, StrFolderOwner, "", "", False) Then
                    GetProcessUserAndGroupsFromAceListWithNestedGroupMembers(StrShareName, StrTargeShareName, strFolderPath, StrServerName, StrFolderOwner, StrDomainName)
                End If
            ElseIf blnHideIdenticalPerm = False Then
                ' Folders with the same permissions as their parent get placeholder values instead
                ' of an access-rule breakdown.
                strFolderType = SAME_AS_PARENT
                strSubpathStr = SAME_AS_PARENT
                strAccesssummary = YES
                StoreFolderProperties(MainTable, StrServerName, StrShareName, StrTargeShareName, strFolderPath, StrFolderOwner, "", strSubpathStr, False)
                StoreFolderSecurity(mstrPermissionTable, StrServerName, StrShareName, StrTargeShareName, strFolderPath, strSubpathStr, strFolderType, strAccesssummary, strTotalSubfolderCount, strFilesCount, "", "", "", False)
            End If
        Catch ex As Exception
            Dim ErrorMessage As String = String.Empty
            ' Err.Description becomes the message appended to the error rows below; an empty
            ' description means no error rows are stored.
            If Err.Number <> 0 Then
                ErrorMessage = Err.Description
                WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetFolderObjectPermissionsForNestedGroupMembers")
            ElseIf Err.Number = 5 Then
                WriteToLog(Err.Number, "Access is denied", "Built-in Reports", "GetFolderObjectPermissionsForNestedGroupMembers")
            Else
                WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetFolderObjectPermissionsForNestedGroupMembers")
            End If
            If IncludeErrorDetails AndAlso Not String.IsNullOrEmpty(ErrorMessage) Then
                ' With an MS Access back end, values are shortened to fit column sizes. For
                ' example, a 300-character path keeps its first 170 characters before " <message>
                ' " is appended, and share names are cut to 200.
                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    If ErrorMessage = "The specified path, file name, or both are too long. The fully qualified file name must be less than 260 characters, and the directory name must be less than 248 characters." Then
                        ErrorMessage = "The specified path, file name, or both are too long."
                    End If
                    If StrShareName.Length >= 200 Then
                        StrShareName = StrShareName.Substring(0, 200)
                    End If
                    If StrTargeShareName.Length >= 200 Then
                        StrTargeShareName = StrTargeShareName.Substring(0, 200)
                    End If
                    If strFolderPath.Length >= 170 Then
                        strFolderPath = strFolderPath.Substring(0, 170)
                    End If
                End If
                ' Error rows embed the message in angle brackets after the share, target and path
                ' values and pass True as the last argument to mark them as error entries.
                StoreFolderProperties(MainTable, StrServerName, StrShareName & " <" & ErrorMessage & "> ", StrTargeShareName & " <" & ErrorMessage & "> ", strFolderPath & " <" & ErrorMessage & "> ", StrFolderOwner, "", strSubpathStr, True)
                StoreFolderSecurity(mstrPermissionTable, StrServerName, StrShareName & " <" & ErrorMessage & "> ", StrTargeShareName & " <" & ErrorMessage & "> ", strFolderPath & " <" & ErrorMessage & "> ", strSubpathStr, strFolderType, strAccesssummary, strTotalSubfolderCount, strFilesCount, "", "", "", True)
            End If
        Finally
            objdirsec = Nothing
            strShareFolderPath = Nothing
            StrTargeShareName = Nothing
            strFolderType = Nothing
            strTotalSubfolderCount = Nothing
            strAccesssummary = Nothing
            strSubpathStr = Nothing
        End Try
    End Sub

    Private Sub StoreNestedGroupMembersToTable(ByVal servername As String, ByVal folderpath As String, ByVal objectname As String, ByVal groupname As String, ByVal tablename As String)
        Try
            ' Values fill mdtNestedGroupMembers's columns by position, in the order the columns were added:
            ' ServerName, SidValue, UserName, AccountType, Type(Inherited & Explicit). If mdtNestedGroupMembers has
            ' fewer than five columns, the add throws and only a log entry is written.
            mdtNestedGroupMembers.Rows.Add(New Object(4) {servername, folderpath, objectname, groupname, tablename})
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "StoreNestedGroupMembersToTable")
        End Try
    End Sub

    ''' <summary>
    ''' Adds only the missing columns, so repeated calls are harmless. On an empty table the add
    ''' order matches the positions StoreNestedGroupMembersToTable uses. Returns False if any add
    ''' throws, for example when the table is Nothing.
    ''' </summary>
    Private Function CheckNestedGroupMemberTablesContainsColumns() As Boolean
        Dim blnColumnadded As Boolean = True
        Try
            If Not mdtNestedGroupMembers.Columns.Contains("ServerName") Then
                mobjNewColumn = New DataColumn()
                mobjNewColumn.ColumnName = "ServerName"
                mobjNewColumn.DataType = Type.GetType("System.String")
                mdtNestedGroupMembers.Columns.Add(mobjNewColumn)
            End If
            If Not mdtNestedGroupMembers.Columns.Contains("SidValue") Then
                mobjNewColumn = New DataColumn()
                mobjNewColumn.ColumnName = "SidValue"
                mobjNewColumn.DataType = Type.GetType("System.String")
                mdtNestedGroupMembers.Columns.Add(mobjNewColumn)
            End If
            If Not mdtNestedGroupMembers.Columns.Contains("UserName") Then
                mobjNewColumn = New DataColumn()
                mobjNewColumn.ColumnName = "UserName"
                mobjNewColumn.DataType = Type.GetType("System.String")
                mdtNestedGroupMembers.Columns.Add(mobjNewColumn)
            End If
            If Not mdtNestedGroupMembers.Columns.Contains("AccountType") Then
                mobjNewColumn = New DataColumn()
                mobjNewColumn.ColumnName = "AccountType"
                mobjNewColumn.DataType = Type.GetType("System.String")
                mdtNestedGroupMembers.Columns.Add(mobjNewColumn)
            End If
            If Not mdtNestedGroupMembers.Columns.Contains("Type(Inherited & Explicit)") Then
                mobjNewColumn = New DataColumn()
                mobjNewColumn.ColumnName = "Type(Inherited & Explicit)"
                mobjNewColumn.DataType = Type.GetType("System.String")
                mdtNestedGroupMembers.Columns.Add(mobjNewColumn)
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "CheckNestedGroupMemberTablesContainsColumns")
            blnColumnadded = False
        End Try
        Return blnColumnadded
    End Function

    ''' <summary>
    ''' Action-block delegate; null items are skipped.
    ''' </summary>
    Private Function ProcessNestedGroupFolderItem(ByVal item As FolderPipeline.FolderWorkItem) As Task
        Try
            If Not IsNothing(item) Then
                GetFolderObjectPermissionsForNestedGroupMembers(item.ServerName, item.FolderName,
                        item.blnHidePerm, item.DomainName)
            End If
        Catch ex As Exception
        End Try
    End Function

    Private Sub LinkToNestedGroupsFolderDetails()
        Try
            ' Both blocks are bounded to the processor count, so on an 8-core machine at most 8
            ' items wait in the buffer and 8 in the action block; a producer using SendAsync waits
            ' until room frees up, which keeps memory flat for large trees.
            mNestedGroupFolderBuffer = New BufferBlock(Of FolderPipeline.FolderWorkItem)(New DataflowBlockOptions() With {.BoundedCapacity = Environment.ProcessorCount})
            ' Up to ProcessorCount folders are processed concurrently, so everything reached from
            ' ProcessNestedGroupFolderItem runs on several threads at once.
            mNestedGroupFolderAction = New ActionBlock(Of FolderPipeline.FolderWorkItem)(New Func(Of FolderPipeline.FolderWorkItem, Task)(AddressOf ProcessNestedGroupFolderItem), New ExecutionDataflowBlockOptions() With {.BoundedCapacity = Environment.ProcessorCount, .MaxDegreeOfParallelism = Environment.ProcessorCount})

            ' Completing mNestedGroupFolderBuffer also completes mNestedGroupFolderAction once the buffered items have drained, so callers can
            ' wait on mNestedGroupFolderAction.Completion.
            mNestedGroupFolderBuffer.LinkTo(mNestedGroupFolderAction, New DataflowLinkOptions() With {.PropagateCompletion = True})
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "LinkToNestedGroupsFolderDetails")
        End Try
    End Sub

    ''' <summary>
    ''' Reads the folder's access rules and forwards each one, with the share, target, folder,
    ''' server, owner and domain values, to ProcessFileSecurityDetailsForNestedGroupMembers.
    ''' </summary>
    Private Sub GetProcessUserAndGroupsFromAceListWithNestedGroupMembers(ByVal strShareName As String, ByVal strTargetShareName As String, ByVal folderName As String, ByVal StrServerName As String, ByVal StrFolderOwner As String, ByVal StrDomainName As String)
        Dim acl As AuthorizationRuleCollection
        Dim dirsecurity As DirectorySecurity = Nothing
        acl = Nothing
        Dim strShareFolderName As String = String.Empty
        Dim StrServer As String
        Dim ace As FileSystemAccessRule
        Try
            ' AssignedServerName is an instance field set from the folder's own UNC path on each
            ' call.
            StrServer = GetServerNameFromUNCPath(folderName)
            AssignedServerName = StrServer
            dirsecurity = Directory.GetAccessControl(folderName)
            ' mstrCurrentFolder holds the folder currently being scanned in a field shared by the whole instance.
            mstrCurrentFolder = folderName
            If ExcludeInheritance Then
                ' GetAccessRules takes explicit-rules and inherited-rules flags. With
                ' ExcludeInheritance only explicit rules are returned, and identities stay as
                ' SecurityIdentifier values rather than account names.
                acl = dirsecurity.GetAccessRules(True, False, GetType(SecurityIdentifier))
            Else
                acl = dirsecurity.GetAccessRules(True, True, GetType(SecurityIdentifier))
            End If
            strShareFolderName = GetShareFolderNameFromUNCPath(strShareUNCPath)
            strShareFolderName = Path.GetFileName(strShareFolderName)
            ' Each rule in the collection is a FileSystemAccessRule because the rules come from a
            ' DirectorySecurity object.
            For Each ace In acl
                ProcessFileSecurityDetailsForNestedGroupMembers(ace, strShareName, strTargetShareName, folderName, StrServerName, StrFolderOwner, StrDomainName)
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "GetProcessUserAndGroupsFromAceListWithNestedGroupMembers")
        End Try
    End Sub
End Class
