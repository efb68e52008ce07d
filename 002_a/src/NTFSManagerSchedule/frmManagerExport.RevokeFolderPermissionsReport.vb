' Runs a scheduled revoke-permissions task and records what it did.
' PrepareRevokeFolderPermissionsReportEx loads the task's folders, accounts, permissions and Y/N
' options through the Prepare and zeSchedule loaders, copies them onto a PermissionAnalyser, and
' writes a readable summary of the options to ValidatorInfo.OpenStream. It then runs Collect, logs
' the task status and passes the same summary to AddRevokeScheduleReport. The shared objExport
' supplies the export format and tab name, and it is handed to the analyser as its data handler.
' Helper routines drop SQL Server tables named by a prefix and objExport's timestamp, delete .dat
' files in a folder, and walk a directory tree, counting sub-folders and checking each one's
' permissions into a StreamWriter.
Imports System.IO
Imports NTFSManagerAnalyser
Imports NTFSSecurityManagementSuiteCommon
Imports Pelvera.ReportServices

Namespace NTFSManagerSchedule
Partial Friend Class frmManagerExport
    Inherits System.Windows.Forms.Form

#Region " Variables Declaration "

    Private an As Boolean

#End Region ' Variables Declaration 

#Region " Functions "

    ''' <summary>
    ''' Runs one revoke task identified by category, report name, share name and tab. Any error
    ''' jumps to Label_Err, which logs it and resumes at Label_Exit, so a failure stops the task
    ''' part-way without reaching the caller. Summary lines already written to OpenStream stay
    ''' written, and AddRevokeScheduleReport is skipped in that case.
    ''' </summary>
    Private Sub PrepareRevokeFolderPermissionsReportEx(ByVal Str_Category As String, ByVal Str_ReportName As String, ByVal Str_Sharename As String, ByVal strTabName As String, ByVal strdomain As String)


        On Error GoTo Label_Err
        Dim blnIncludeSubFolders As Boolean
        Dim blnIncludeFiles As Boolean

        Dim ApplySubdirectories As Integer

        Dim dicSubFolders As Dictionary(Of String, String) = Nothing
        Dim exporter As ScheduleExporter = Nothing
        Dim objwriter As Object = Nothing
        Dim objvalue As Object() = Nothing

        Dim lstSharedFolders As New List(Of String)
        Dim AccountList As New List(Of String)
        Dim lstApplyRules As New List(Of String)
        Dim lstSelectedPermissions As New List(Of String)

        Dim strResolveSIDs As String = String.Empty
        Dim strresolveoption As String = String.Empty

        Dim ArrayAccountList As New List(Of String)
        Dim StartString As New List(Of String)
        Dim EndString As New List(Of String)
        Dim strApply_upto_n_level As String = String.Empty, strApplyafter_n_level As String = String.Empty
        Dim strApply_only_n_level As String = String.Empty
        Dim strApplyLeafNodes As String = String.Empty
        Dim strlevel As String = String.Empty

        Dim applyList As New List(Of String)

        Dim strremoveall As String = String.Empty
        Dim strRemovselectedAccount As String = String.Empty
        Dim strRemoveoptionAllAccount As String = String.Empty
        Dim strRemoveoptionselectedAccount As String = String.Empty
        Dim strRemoveallPermissionsEntry As String = String.Empty
        Dim strRemoveselectedPermissionsEntry As String = String.Empty
        Dim strExactMatch As String = String.Empty
        Dim strRemoverorphanedAccount As String = String.Empty

        Dim blncolumHeader As Boolean = False
        Dim objChildCategory As Object = Nothing
        Dim objStTemplate As Object = Nothing
        Dim objChildReport As Object = Nothing
        Dim blnIncludeFilesWithSubFolders As Boolean = False
        Dim isReportExport As Boolean = False
        Dim strReportFormat As String = String.Empty
        Dim strErrors As String = String.Empty
        Dim blnExactMatchPermissions As Boolean = False
        Dim strErrordescription As String = String.Empty
        Dim ApplyTo As String = String.Empty
        Dim strApplyonto As String = String.Empty
        Dim ACEtypes As String = String.Empty
        Dim ReplacePermissionLists As New Dictionary(Of List(Of String), List(Of String))
        Dim ReplacePermissions As String = String.Empty
        Dim strCollectArrayAccountlist As New List(Of String)

        Dim oPermissionAnalyser As PermissionAnalyser
        Dim n_Count As Integer

        Dim objLCFG As System.Collections.Generic.KeyValuePair(Of System.Collections.Generic.List(Of String), System.Collections.Generic.List(Of String))

        ' If the shared-folders list for this task cannot be prepared, nothing is loaded, run or
        ' logged, and control goes straight to the cleanup at Label_Exit.
        If Not PrepareRevokeSharedFoldersList(Str_Category, Str_ReportName, Str_Sharename, objvalue, strTabName) Then
            GoTo Label_Exit
        End If

        ' blnIncludeSubFolders ends up in ApplySubDirs and blnIncludeFiles in ApplySubFiles.
        ' The same two flags control the "Apply to sub-folders" and "Include files" log lines
        ' below.
        Call zeScheduleManageSharedFoldersList(Str_Category, Str_ReportName, Str_Sharename, lstSharedFolders, blnIncludeSubFolders, blnIncludeFiles, strTabName)
        ' Selected accounts and orphaned SIDs are kept in separate lists; both are given to the
        ' analyser and both are logged under one Accounts heading.
        Call zeScheduleManageRevokeAccounts(Str_Category, Str_ReportName, Str_Sharename, AccountList, strTabName)
        Call PrepareOrphanedSIDsforRevoke(Str_Category, Str_ReportName, Str_Sharename, ArrayAccountList, strTabName)
        ' The permissions to revoke go to ApplyPermissions and the entry types to SelectedAceTypelist,
        ' as the main program's revoke loaders read them.
        Call zeScheduleManagePermissionsList(Str_Category, Str_ReportName, Str_Sharename, lstApplyRules, strTabName)
        Call PrepareAceTypeforRevoke(Str_Category, Str_ReportName, Str_Sharename, lstSelectedPermissions, strTabName)
        Call PrepareFolderSearchforRevoke(Str_Category, Str_ReportName, Str_Sharename, StartString, EndString, strTabName)
        ' Loads the four level options as Y/N strings, plus the level number ApplySubdirectories
        ' and the text strlevel that follows it in the log lines.
        Call PrepareFolderLevelsforRevoke(Str_Category, Str_ReportName, Str_Sharename, strApply_upto_n_level, strApply_only_n_level, strApplyafter_n_level, strApplyLeafNodes, ApplySubdirectories, strlevel, strTabName)
        ' Returns the revoke choices as Y/N strings, including ReplacePermissions; they are turned
        ' into flags further down.
        Call zeScheduleManageRevokeOptions(Str_Category, Str_ReportName, Str_Sharename, strremoveall, strRemovselectedAccount, strRemoveoptionAllAccount, strRemoveoptionselectedAccount,
                strRemoveallPermissionsEntry, strRemoveselectedPermissionsEntry, strExactMatch, strRemoverorphanedAccount, strTabName, ReplacePermissions)
        Call PrepareAceTypeforReplace(Str_Category, Str_ReportName, Str_Sharename, ACEtypes, strTabName)
        Call PrepareApplyontoforReplace(Str_Category, Str_ReportName, Str_Sharename, ApplyTo, strApplyonto, strTabName)
        Call PrepareSelectedEntriesforReplace(Str_Category, Str_ReportName, Str_Sharename, ReplacePermissionLists, strTabName)

        ' A new analyser is built for each run, and it is given objExport as its data handler, the
        ' same object whose format and tab are read and set here.
        oPermissionAnalyser = New PermissionAnalyser

        oPermissionAnalyser.GObj_DataHandler = objExport

        ' The tab name is "Reports-" plus the category, so a category of Revoke gives
        ' Reports-Revoke.
        objExport.GStr_Tab = "Reports" & "-" & Str_Category


        ' Back-end and SQL connection settings are placed on ADConnectionManager here, ahead of
        ' Collect.
        ADConnectionManager.BackEndDatabase = i.BackEndDatabase
        ADConnectionManager.SQLServerName = i.SQLServerName
        ADConnectionManager.SQLServerUserName = i.SQLServerUserName
        ADConnectionManager.SQLServerUserPassword = i.SQLServerUserPassword
        ADConnectionManager.CurrentAuthMode = i.CurrentAuthMode


        ' XLS, in any letter case, is exported as XLSX; any other format is kept as given, so csv
        ' stays csv.
        If Not String.Equals(objExport.Gstr_ExportFormat, "XLS", StringComparison.InvariantCultureIgnoreCase) Then
            strReportFormat = objExport.Gstr_ExportFormat
        Else
            strReportFormat = "XLSX"
        End If

        ' This test is case sensitive, so only the exact text SQL marks a SQL export.
        If strReportFormat = "SQL" Then
            oPermissionAnalyser.IsSQLExport = True
        Else
            oPermissionAnalyser.IsSQLExport = False
        End If

        oPermissionAnalyser.SharedFolderList = lstSharedFolders
        oPermissionAnalyser.SelectedAccounts = AccountList
        oPermissionAnalyser.ApplyPermissions = lstApplyRules
        oPermissionAnalyser.SelectedAceTypelist = lstSelectedPermissions

        oPermissionAnalyser.SearchStartStringlist = StartString
        oPermissionAnalyser.SearchEndStringlist = EndString
        ' The sub-folder and file flags come straight from the shared-folders loader as Booleans,
        ' unlike the Y/N options below.
        oPermissionAnalyser.ApplySubDirs = blnIncludeSubFolders
        oPermissionAnalyser.ApplySubFiles = blnIncludeFiles
        oPermissionAnalyser.OrphanedSID = ArrayAccountList
        ' Subfolderlevel receives the single level number shared by whichever level option is set.
        oPermissionAnalyser.Subfolderlevel = ApplySubdirectories
        oPermissionAnalyser.SelectedAceTypes = ACEtypes
        oPermissionAnalyser.SelectedApplyonto = ApplyTo

        oPermissionAnalyser.ReplacePermissionsEntries = ReplacePermissionLists


        ' Each Y/N option is turned into a flag by reusing its string variable. Exactly Y stores
        ' the text True; anything else, including an empty string or a lowercase y, stores False.
        ' The analyser property receives that value, and the later If tests convert the text back
        ' to a Boolean.
        If strApplyLeafNodes = "Y" Then
            strApplyLeafNodes = True
        Else
            strApplyLeafNodes = False
        End If
        oPermissionAnalyser.ApplyLeafNodes = strApplyLeafNodes
        If strApply_upto_n_level = "Y" Then
            strApply_upto_n_level = True
        Else
            strApply_upto_n_level = False
        End If
        oPermissionAnalyser.ApplyUptoNlevel = strApply_upto_n_level

        If strApply_only_n_level = "Y" Then
            strApply_only_n_level = True
        Else
            strApply_only_n_level = False
        End If
        oPermissionAnalyser.ApplyonNlevel = strApply_only_n_level


        If strApplyafter_n_level = "Y" Then
            strApplyafter_n_level = True
        Else
            strApplyafter_n_level = False
        End If
        oPermissionAnalyser.ApplyafterNlevel = strApplyafter_n_level


        If strremoveall = "Y" Then
            strremoveall = True
        Else
            strremoveall = False
        End If
        oPermissionAnalyser.RemoveAllAccount = strremoveall

        If strRemovselectedAccount = "Y" Then
            strRemovselectedAccount = True
        Else
            strRemovselectedAccount = False
        End If

        oPermissionAnalyser.RemoveSelectedAccount = strRemovselectedAccount


        If strRemoveoptionAllAccount = "Y" Then
            strRemoveoptionAllAccount = True
        Else
            strRemoveoptionAllAccount = False
        End If
        oPermissionAnalyser.RemoveoptionAllAccount = strRemoveoptionAllAccount

        If strRemoveoptionselectedAccount = "Y" Then
            strRemoveoptionselectedAccount = True
        Else
            strRemoveoptionselectedAccount = False
        End If
        ' The selected-accounts option feeds two analyser properties with the same value.
        oPermissionAnalyser.RemoveoptionselectedAccount = strRemoveoptionselectedAccount
        oPermissionAnalyser.RemoveSelectedAccountoption = strRemoveoptionselectedAccount

        If strRemoveallPermissionsEntry = "Y" Then
            strRemoveallPermissionsEntry = True
        Else
            strRemoveallPermissionsEntry = False
        End If
        oPermissionAnalyser.RemoveallPermissionsEntry = strRemoveallPermissionsEntry

        If strRemoveselectedPermissionsEntry = "Y" Then
            strRemoveselectedPermissionsEntry = True
        Else
            strRemoveselectedPermissionsEntry = False
        End If
        oPermissionAnalyser.RemoveselectedPermissionsEntry = strRemoveselectedPermissionsEntry


        If strExactMatch = "Y" Then
            strExactMatch = True
        Else
            strExactMatch = False
        End If
        oPermissionAnalyser.ExactMatchPermissions = strExactMatch

        If strRemoverorphanedAccount = "Y" Then
            strRemoverorphanedAccount = True
        Else
            strRemoverorphanedAccount = False
        End If
        oPermissionAnalyser.RemoveOrphanedAccount = strRemoverorphanedAccount


        If ReplacePermissions = "Y" Then
            ReplacePermissions = True
        Else
            ReplacePermissions = False
        End If
        oPermissionAnalyser.ReplacePermissionsReport = ReplacePermissions

        ' From here each chosen option is written both to the log stream and to applyList.
        ' applyList is what AddRevokeScheduleReport receives, and its wording differs slightly
        ' from the log in places.
        ValidatorInfo.OpenStream.WriteLine("Selected Options:")

        ' Only one main mode is logged, in priority order: revoke all, then revoke selected, then
        ' replace. If several flags are True, the first one wins.
        If strremoveall Then

            ValidatorInfo.OpenStream.WriteLine(Space(3) & "Revoke all existing accounts and their permissions from the selected shared folder(s)/file(s).")
            applyList.Add("Revoke all existing accounts and their permissions from the selected shared folder(s)/file(s)")

        ElseIf strRemovselectedAccount Then

            ValidatorInfo.OpenStream.WriteLine(Space(3) & "Revoke a selected set of accounts and their permissions from the selected shared folder(s)/file(s).")
            applyList.Add("Revoke a selected set of accounts and their permissions from the selected shared folder(s)/file(s)")

        ElseIf ReplacePermissions Then

            ValidatorInfo.OpenStream.WriteLine(Space(3) & "Revoke all existing permissions for accounts and replace them with new permissions.")
            applyList.Add("Revoke all existing permissions for accounts and replace them with new permissions.")
        End If

        ' Account-scope and permission-scope lines are written only in the revoke-selected mode.
        ' Each group is again first-match, so all-accounts hides both selected-accounts and
        ' orphaned SIDs.
        If strRemovselectedAccount Then

            If strRemoveoptionAllAccount Then

                ValidatorInfo.OpenStream.WriteLine(Space(3) & "All existing accounts that have been assigned explicit permissions")
                applyList.Add("All existing accounts that have been assigned explicit permissions")

            ElseIf strRemoveoptionselectedAccount Then

                ValidatorInfo.OpenStream.WriteLine(Space(3) & "Selected accounts")
                applyList.Add("Selected accounts")


            ElseIf strRemoverorphanedAccount Then

                ValidatorInfo.OpenStream.WriteLine(Space(3) & "Orphaned SIDs")
                applyList.Add("Orphaned SIDs")
            End If
            If strRemoveallPermissionsEntry Then


                ValidatorInfo.OpenStream.WriteLine(Space(3) & "All existing permissions")
                applyList.Add("All existing permissions")


            ElseIf strRemoveselectedPermissionsEntry Then


                ValidatorInfo.OpenStream.WriteLine(Space(3) & "Selected permissions")
                applyList.Add("Selected Permissions")
            End If
        End If


        If strExactMatch Then

            ValidatorInfo.OpenStream.WriteLine(Space(3) & "Revoke only if there is an exact match (objects that have exactly these permissions).")
            applyList.Add("Revoke only if there is an exact match (objects that have exactly these permissions)")
        End If

        If blnIncludeSubFolders Then

            ValidatorInfo.OpenStream.WriteLine(Space(3) & "Apply to sub-folders")
            applyList.Add("Apply to sub-folders")
        End If


        ' A count used as a condition is True whenever it is non-zero. Blank entries are skipped
        ' without using up a number, so {Temp, blank, Old} logs "1. Temp" and "2. Old". The
        ' heading is still written if every entry is blank.
        If StartString.Count Then

            ValidatorInfo.OpenStream.WriteLine(Space(3) & "Revoke sub-folders that start with: ")
            applyList.Add("Revoke sub-folders that start with: ")
            n_Count = 1
            For Each child In StartString

                If Not String.IsNullOrWhiteSpace(child) Then
                    ValidatorInfo.OpenStream.WriteLine(Space(3) & n_Count & "." & Space(1) & child)
                    applyList.Add(n_Count & "." & Space(1) & child)
                    n_Count = n_Count + 1
                End If

            Next
        End If

        ' Uses the same numbering as the starts-with list, restarted at 1.
        If EndString.Count Then

            ValidatorInfo.OpenStream.WriteLine(Space(3) & "Revoke sub-folders that end with: ")
            applyList.Add("Revoke sub-folders that end with: ")
            n_Count = 1
            For Each child In EndString

                If Not String.IsNullOrWhiteSpace(child) Then
                    ValidatorInfo.OpenStream.WriteLine(Space(3) & n_Count & "." & Space(1) & child)
                    applyList.Add(n_Count & "." & Space(1) & child)
                    n_Count = n_Count + 1
                End If

            Next
        End If

        If strApplyLeafNodes Then

            ValidatorInfo.OpenStream.WriteLine(Space(3) & "Revoke accounts only from all leaf nodes in the shared folders")
            applyList.Add("Revoke accounts only from all leaf nodes in the shared folders")
        End If

        ' The three level lines share one number, ApplySubdirectories, followed directly by
        ' strlevel with no space between them.
        If strApply_upto_n_level Then

            ValidatorInfo.OpenStream.WriteLine(Space(3) & "Apply upto " & ApplySubdirectories.ToString() & strlevel & " level of sub-folder(s) in the shared folder")
            applyList.Add("Apply upto " & ApplySubdirectories.ToString() & strlevel & " level of sub-folder(s) in the shared folder")
        End If

        If strApply_only_n_level Then

            ValidatorInfo.OpenStream.WriteLine(Space(3) & "Apply only on " & ApplySubdirectories.ToString() & strlevel & " level of sub-folder(s) in the shared folder")
            applyList.Add("Apply only on " & ApplySubdirectories.ToString() & strlevel & " level of sub-folder(s) in the shared folder")
        End If

        If strApplyafter_n_level Then

            ValidatorInfo.OpenStream.WriteLine(Space(3) & "Apply after " & ApplySubdirectories.ToString() & strlevel & " level of sub-folder(s) in the shared folder")
            applyList.Add("Apply after " & ApplySubdirectories.ToString() & strlevel & " level of sub-folder(s) in the shared folder")
        End If

        If blnIncludeFiles Then

            ValidatorInfo.OpenStream.WriteLine(Space(3) & "Include files present inside folders")
            applyList.Add("Include files present inside folders")
        End If

        ValidatorInfo.OpenStream.WriteLine("Folder/File Path:")

        For Each [shared] In lstSharedFolders
            ValidatorInfo.OpenStream.WriteLine(Space(3) & [shared])
        Next

        ' One Accounts heading covers both the selected accounts and the orphaned SIDs, which are
        ' listed after them. When both lists are empty, no heading appears.
        If AccountList.Count <> 0 Or ArrayAccountList.Count <> 0 Then
            ValidatorInfo.OpenStream.WriteLine("Accounts:")
        End If
        For Each selectedAccount In AccountList
            ValidatorInfo.OpenStream.WriteLine(Space(3) & selectedAccount)

        Next

        If ArrayAccountList.Count <> 0 Then
            For Each orphanedSID In ArrayAccountList

                ValidatorInfo.OpenStream.WriteLine(Space(3) & orphanedSID)

            Next

        End If


        Dim ACEType As String = String.Empty

        ' The heading is chosen from the first entry of lstSelectedPermissions only. A value other
        ' than Allow, Deny or Both (in any case) writes no permissions here, and an empty
        ' permission list or type list skips the whole block.
        If lstApplyRules.Count <> 0 Then
            If lstSelectedPermissions.Count <> 0 Then
                ACEType = lstSelectedPermissions(0).ToString()
                If String.Equals(ACEType, "Allow", StringComparison.InvariantCultureIgnoreCase) Then

                    ValidatorInfo.OpenStream.WriteLine("Allow permission:")

                    For Each Aceapply In lstApplyRules
                        ValidatorInfo.OpenStream.WriteLine(Space(3) & Aceapply)
                    Next

                ElseIf String.Equals(ACEType, "Deny", StringComparison.InvariantCultureIgnoreCase) Then


                    ValidatorInfo.OpenStream.WriteLine("Deny permission:")

                    For Each Aceapply In lstApplyRules
                        ValidatorInfo.OpenStream.WriteLine(Space(3) & Aceapply)
                    Next

                ElseIf String.Equals(ACEType, "Both", StringComparison.InvariantCultureIgnoreCase) Then


                    ValidatorInfo.OpenStream.WriteLine("Both Allow and Deny permissions:")

                    For Each Aceapply In lstApplyRules

                        ValidatorInfo.OpenStream.WriteLine(Space(3) & Aceapply)
                    Next


                End If
            End If

        End If
        ' Each replace entry holds its account at index 0 of the value list. An account is logged
        ' once even when several entries share it, which strCollectArrayAccountlist tracks. An
        ' entry whose value list is empty raises an error and sends control to Label_Err.
        If ReplacePermissionLists.Count > 0 Then
            ValidatorInfo.OpenStream.WriteLine("Selected Account(s):")
            For Each objLCFG In ReplacePermissionLists

                If Not strCollectArrayAccountlist.Contains(objLCFG.Value(0).ToString()) Then
                    ValidatorInfo.OpenStream.WriteLine(Space(3) & objLCFG.Value(0).ToString())
                    strCollectArrayAccountlist.Add(objLCFG.Value(0).ToString())
                End If
            Next
        End If

        ' lstApplyRules is written again here under a heading chosen from ACEtypes. Allow in any
        ' case gives "Allow Permissions"; every other value, empty included, gives "Deny
        ' permission".
        If String.Equals(ACEtypes, "Allow", StringComparison.InvariantCultureIgnoreCase) Then
            ValidatorInfo.OpenStream.WriteLine("Allow Permissions:")
            For Each Accepadd In lstApplyRules
                ValidatorInfo.OpenStream.WriteLine(Space(3) & Accepadd)
            Next
        Else
            ValidatorInfo.OpenStream.WriteLine("Deny permission:")
            For Each Acepadd In lstApplyRules
                ValidatorInfo.OpenStream.WriteLine(Space(3) & Acepadd)
            Next
        End If
        ValidatorInfo.OpenStream.WriteLine("Applyonto type:" & Space(1) & ApplyTo)
        ' Collect runs the task itself; IsErrorFreeStatus and ErrorDescription are read only after
        ' it returns.
        oPermissionAnalyser.Collect("RevokeRulesTaskScheduler")

        ValidatorInfo.OpenStream.WriteLine("Task Status:")

        If oPermissionAnalyser.IsErrorFreeStatus Then
            ValidatorInfo.OpenStream.WriteLine(Space(3) & "Task completed successfully.")
        Else
            ValidatorInfo.OpenStream.WriteLine(Space(3) & "Task completed with the following errors.")
            ValidatorInfo.OpenStream.WriteLine("Errors:")
            For Each strerror In oPermissionAnalyser.ErrorDescription
                ValidatorInfo.OpenStream.WriteLine(Space(3) & strerror)
            Next
        End If

        ' A blank line separates this task's entry from the next one in the stream.
        ValidatorInfo.OpenStream.WriteLine()

        ' Passes the same lists, option text and status to the schedule report; this line is
        ' reached only when no error occurred above.
        AddRevokeScheduleReport("<Revoke permissions>", lstSharedFolders, AccountList, lstApplyRules, lstSelectedPermissions, ApplyTo,
                                applyList, oPermissionAnalyser.IsErrorFreeStatus, oPermissionAnalyser.ErrorDescription, ArrayAccountList,
                                ACEtypes, ReplacePermissionLists)

        oPermissionAnalyser = Nothing

' Reached after success, after the early exit at the gate, and after any error; it only drops
' references.
Label_Exit:
        If Not IsNothing(objvalue) Then
            objvalue = Nothing


        End If

        oPermissionAnalyser = Nothing
        objwriter = Nothing
        Exit Sub
Label_Err:
        ' Logs the error number and text, then resumes at Label_Exit so the sub returns normally.
        Call WriteToLog(Err.Number, Err.Description, "Schedule", "PrepareRevokeFolderPermissionsReportEx")
        Resume Label_Exit

    End Sub

    ''' <summary>
    ''' Drops each SQL Server table whose name starts with the table prefix from ADConnectionManager
    ''' followed by objExport's timestamp. It returns True once the back end is SQL Server, the
    ''' connection opens and the name query runs, even when no table matches. If any of these steps
    ''' does not happen, the default False is returned.
    ''' </summary>
    Public Function DropTaskSQLTables_test(ByVal strDatabase As String) As Boolean
        Dim ObjSession As Object = Nothing
        Dim objRS As Object = Nothing
        Dim strSiteCodesQuery As String = String.Empty

        Try
            If i.BackEndDatabase = mGlob.backendDatabase.SQLServer Then

                If mGlob.OpenDBConnectionEx(ObjSession, strDatabase) Then

                    ' The trailing % makes this a prefix match, so timestamp 123 after the prefix
                    ' matches both prefix123 and prefix123A.
                    strSiteCodesQuery = "Select name from sys.objects where name like " & mGlob.Quotes(ADConnectionManager.GetSQLTablesName() & objExport.Gstr_TableTimeStamp & "%")
                    If mGlob.OpenRecordsetEx(ObjSession, objRS, strSiteCodesQuery) Then

                        While Not objRS.Eof
                            ' Any ] in a table name is doubled so the bracketed name stays a
                            ' single identifier.
                            ObjSession.Execute("Drop table [dbo]. [" & Replace(CStr(objRS("name").Value), "]", "]]") & "]")
                            objRS.MoveNext()

                        End While
                        DropTaskSQLTables_test = True


                    End If
                    Call mGlob.CloseRecordsetEx(objRS)
                End If
                Call mGlob.CloseDBConnectionEx(ObjSession)
            End If
        Catch ex As Exception
            ' The normal close calls are skipped on failure, so the recordset and connection are
            ' closed here after logging.
            i.WriteToLogFile(mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True), Err.Number, Err.Description, "Schedule", "DropSQLTables", "")
            Call mGlob.CloseRecordsetEx(objRS)
            Call mGlob.CloseDBConnectionEx(ObjSession)
        End Try
    End Function


    ''' <summary>
    ''' Deletes the .dat files directly inside Path, not those in its sub-folders. Because of On
    ''' Error Resume Next, a missing folder or a file that cannot be deleted is skipped silently.
    ''' </summary>
    Private Sub DeleteDatFiles(ByRef Path As String)

        On Error Resume Next
        Dim FileName As String
        Dim files As String() = System.IO.Directory.GetFiles(Path, "*.dat")

        For n As Integer = 0 To files.Length - 1
            FileName = files(n)

            System.IO.File.Delete(FileName)

            ' A file still present after File.Delete gets a second attempt through Kill.
            If (System.IO.File.Exists(FileName)) Then
                Kill(FileName)

            End If
        Next

    End Sub

#Region "ValidatePath"
    ''' <summary>
    ''' Writes the start time, walks every sub-folder of SharePath through TraverseDirectory, then
    ''' writes the end time and the folder total. FolderCount is added to rather than reset, so the
    ''' caller's starting value is part of the total, and the share root itself is not counted.
    ''' </summary>
    Public Sub ValidatePath(ByVal SharePath As String, ByRef FolderCount As UInt64, ByRef Stt As StreamWriter)

        Try

            Stt.WriteLine("Started at: " & DateTime.Now)
            TraverseDirectory(True, SharePath, Stt, FolderCount)
            Stt.WriteLine("Ended at: " & DateTime.Now)
            Stt.WriteLine("Total Folders: " & FolderCount)

        Catch ex As Exception
            ' Exceptions that reach here are shown in a message box rather than written to Stt.
            MessageBox.Show(ex.Message)
        Finally
        End Try

    End Sub
#End Region

#Region "GetFolders"
    ''' <summary>
    ''' Walks the tree under targetDirectory depth-first. Each sub-folder is counted first, then
    ''' ValidateFolderPathPermissions writes its check to Sr, and then its own sub-folders are
    ''' walked when blnEnumSubFolder is True. For a root holding A, where A holds B, FolderCount
    ''' rises by 2 and A is checked before B.
    ''' </summary>
    Public Sub TraverseDirectory(ByVal blnEnumSubFolder As Boolean, ByVal targetDirectory As String, ByRef Sr As StreamWriter, ByRef FolderCount As UInt64)
        On Error Resume Next
        Dim FileInfo As String
        ' If GetDirectories fails, for example on access denied, the error is skipped and
        ' subdirectoryEntries stays Nothing. The Nothing test below then leaves that folder with
        ' no children.
        Dim subdirectoryEntries As String() = Directory.GetDirectories(targetDirectory)
        If Not subdirectoryEntries Is Nothing Then
            For Each subdirectory As String In subdirectoryEntries
                ' An empty entry ends the loop for this folder, so later siblings are not visited.
                If Not String.IsNullOrEmpty(subdirectory) Then
                    FolderCount = Convert.ToUInt64(FolderCount + 1)
                    ValidateFolderPathPermissions(subdirectory, Sr)
                    If blnEnumSubFolder = True Then
                        TraverseDirectory(blnEnumSubFolder, subdirectory, Sr, FolderCount)
                    End If
                Else
                    Exit For
                End If
                ' Any error still pending after a sub-folder is written next to its path and then
                ' cleared, so one failing folder is not reported again against the folders after
                ' it.
                If Not Err.Number = 0 Then
                    Sr.WriteLine("Folder Path " & subdirectory & " resulted in error :" & Err.Description)
                    Err.Clear()
                End If
            Next

        End If

    End Sub
#End Region

#End Region ' Functions 

End Class
End Namespace
