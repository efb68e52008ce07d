' Appends human-readable entries to Activitylog.log that record copy-account, revoke and
' copy-permission operations. Each routine first calls InitModifierLog and takes a free file
' number. It then opens the log under CurrentPath in append mode and writes a blank separator
' line, the task title and a timestamp. Paths, options, accounts and permissions follow, each
' indented by three spaces, and finally the file is closed. The first two routines report errors
' through WriteToLog, while the third jumps to a label that closes the file.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices
Imports System.Management

Imports System.IO
Imports System.Security.Cryptography
Imports Pelvera.Common.NTFSLibraryWrapper
Imports Pelvera.Common.Win32
Imports Pelvera.Common.AccountSelector
Imports System.Security.AccessControl
Imports NTFSSecurityManagementSuiteCommon.ApllicationLicense
Imports System.Collections.Generic
Imports Pelvera.Common.NetworkCredentials
Imports Pelvera.Common.NtfsLoggingAndReporting
Imports Microsoft.VisualBasic.ApplicationServices
Imports Pelvera.Common.Utils
Imports System.Linq
Imports System.Security.Permissions
Imports System.Security
Imports System.Runtime
Imports System.Runtime.Serialization.Formatters.Soap
Imports Pelvera.Common.NtfsLogging
Imports NTFSSecurityManagementSuiteCommon.clsNTFSServerValidations
Imports Pelvera.Common.Ntfs
Imports Pelvera.Common.WinInternalAPI


Partial Public Module mGlob
    ''' <summary>
    ''' Writes one log entry for a copy-account-permissions task: target paths and options, then
    ''' source and target accounts, then the permission set when existing permissions are not
    ''' replaced.
    ''' </summary>
    Public Sub CopyAccountpermissionlognew(ByVal Managertask As String, ByVal pathlst As List(Of String), ByVal selectedReplacelist As List(Of String), ByVal selectedAccountlist As List(Of String), ByVal permissions As List(Of String), ByVal ACEtype As String, ByVal Applyontotype As String, ByVal Reportname As String, ByVal selectedoption As List(Of String), ByVal ReplaceExistPermissions As Boolean)
        Try

            InitModifierLog()

            Dim logfilenumnew As Short

            ' The legacy file functions address files by number, so FreeFile supplies one that is
            ' not already open elsewhere in the process.
            logfilenumnew = FreeFile()
            FileOpen(logfilenumnew, CurrentPath("Activitylog.log"), OpenMode.Append)

            PrintLine(logfilenumnew, "")
            PrintLine(logfilenumnew, Managertask)

            ' Print leaves the line open, so the date and the time end up on one line. Each "0#"
            ' pads single digits, so a minute of 7 is written as 07.
            Print(logfilenumnew, "Date Time:")
            Print(logfilenumnew, Format(Month(Now), "0#") & "-" & Format(DateAndTime.Day(Now), "0#") & "-" & Format(Year(Now), "####"))

            PrintLine(logfilenumnew, " " & Format(Hour(Now), "0#") & ":" & Format(Minute(Now), "0#") & ":" & Format(Second(Now), "0#"))

            PrintLine(logfilenumnew, "Folder\File path:")

            For Each path As String In pathlst
                PrintLine(logfilenumnew, Space(3) & path)
            Next

            ' The selected options follow directly under the path heading and get no heading of
            ' their own.
            For Each treenode As String In selectedoption
                PrintLine(logfilenumnew, Space(3) & treenode)
            Next

            ' Each heading is written only when its list has entries, so an empty list leaves no
            ' trace in the entry.
            If selectedReplacelist.Count <> 0 Then
                PrintLine(logfilenumnew, "Copy Permissions From:")
            End If

            For Each treenode As String In selectedReplacelist
                PrintLine(logfilenumnew, Space(3) & treenode)
            Next

            If selectedAccountlist.Count <> 0 Then
                PrintLine(logfilenumnew, "Copy Permissions To:")
            End If

            For Each treenode As String In selectedAccountlist
                PrintLine(logfilenumnew, Space(3) & treenode)
            Next

            ' The permission block is skipped whenever existing permissions are replaced or no
            ' permissions were chosen. ACE types are matched without regard to case, so "allow"
            ' and "ALLOW" both count as Allow.
            If ReplaceExistPermissions = False Then
                If permissions.Count <> 0 Then

                    If String.Equals(ACEtype, "Allow", StringComparison.InvariantCultureIgnoreCase) Then

                        PrintLine(logfilenumnew, "Allow permission:")

                        For Each per As String In permissions
                            PrintLine(logfilenumnew, Space(3) & per)
                        Next

                    ElseIf String.Equals(ACEtype, "Deny", StringComparison.InvariantCultureIgnoreCase) Then

                        PrintLine(logfilenumnew, "Deny permission:")

                        For Each per As String In permissions
                            PrintLine(logfilenumnew, Space(3) & per)
                        Next

                    ElseIf String.Equals(ACEtype, "Both", StringComparison.InvariantCultureIgnoreCase) Then

                        PrintLine(logfilenumnew, "Both Allow and Deny permissions:")

                        For Each per As String In permissions
                            PrintLine(logfilenumnew, Space(3) & per)
                        Next
                    End If

                    ' These two lines are written for any ACEtype, even a value other than Allow,
                    ' Deny or Both that produced no permission list above.
                    PrintLine(logfilenumnew, "ACE Type:" & Space(1) & ACEtype)
                    PrintLine(logfilenumnew, "Apply to:" & Space(1) & Applyontotype)
                End If
            End If
            ' The close is guarded so that a zero file number is never passed to FileClose.
            If logfilenumnew <> 0 Then
                FileClose(logfilenumnew)
            End If

        Catch ex As Exception
            ' Inside the Catch the Err object carries the caught exception's number and
            ' description, which go to the general log instead of the activity log.
            WriteToLog(Err.Number, Err.Description(), "NTFSSecurityManagementSuite-Common-mGlob", "CopyAccountpermissionlognew")
        End Try
    End Sub

    ''' <summary>
    ''' Writes one log entry for a revoke task. The entry holds the template name, options, paths,
    ''' accounts and orphaned SIDs, the deduplicated selected accounts, the permissions under their
    ''' ACE type, and the apply-onto type.
    ''' </summary>
    Public Sub Revokepermissionlognew(ByVal Managertask As String, ByVal pathlst As List(Of String), ByVal selectedAccountlist As List(Of String), ByVal permissions As List(Of String), _
                                      ByVal ACEtypelst As List(Of String), ByVal Applyontotype As String, ByVal Reportname As String, _
                                      ByVal selectedoption As List(Of String), ByVal OrphanedSIDs As List(Of String), ByVal strACEOption As String, ByVal listOfAccounts As Dictionary(Of List(Of String), List(Of String)))
        Try

            InitModifierLog()

            Dim strACEtype As String = String.Empty

            Dim logfilenumnew As Short
            ' Tracks names already written under "Selected Accounts:" so that each name appears
            ' once.
            Dim uniqueAccounts As List(Of String) = New List(Of String)
            logfilenumnew = FreeFile()
            FileOpen(logfilenumnew, CurrentPath("Activitylog.log"), OpenMode.Append)

            PrintLine(logfilenumnew, "")
            PrintLine(logfilenumnew, Managertask)

            ' The template name line appears only when Reportname is non-empty.
            If Not String.Equals(Reportname, String.Empty) Then
                PrintLine(logfilenumnew, "Template Name:" & Space(1) & Reportname)
            End If

            Print(logfilenumnew, "Date Time:")
            Print(logfilenumnew, Format(Month(Now), "0#") & "-" & Format(DateAndTime.Day(Now), "0#") & "-" & Format(Year(Now), "####"))

            PrintLine(logfilenumnew, " " & Format(Hour(Now), "0#") & ":" & Format(Minute(Now), "0#") & ":" & Format(Second(Now), "0#"))

            PrintLine(logfilenumnew, "Selected options:")

            For Each treeNode As String In selectedoption
                PrintLine(logfilenumnew, Space(3) & treeNode)
            Next

            PrintLine(logfilenumnew, "Folder\File path:")

            For Each path As String In pathlst
                PrintLine(logfilenumnew, Space(3) & path)
            Next

            ' One "Accounts:" heading covers both selected accounts and orphaned SIDs. It is
            ' written if either list has entries.
            If selectedAccountlist.Count <> 0 Or OrphanedSIDs.Count <> 0 Then
                PrintLine(logfilenumnew, "Accounts:")
            End If

            For Each treeNode As String In selectedAccountlist
                PrintLine(logfilenumnew, Space(3) & treeNode)
            Next

            'Write orphaned SID names in log file
            If Not OrphanedSIDs.Count = 0 Then
                For Each treeNode As String In OrphanedSIDs
                    PrintLine(logfilenumnew, Space(3) & treeNode)
                Next
            End If

            ' Only the first element of each dictionary value is printed, and the keys are
            ' ignored. For example, values whose first items are A, A and B produce the lines A
            ' and B. The match is case-sensitive and needs every value list to hold at least one
            ' item.
            If Not listOfAccounts.Count = 0 Then

                PrintLine(logfilenumnew, "Selected Accounts:")
                For Each KVP As KeyValuePair(Of List(Of String), List(Of String)) In listOfAccounts

                    If Not uniqueAccounts.Contains(KVP.Value(0).ToString()) Then
                        PrintLine(logfilenumnew, Space(3) & KVP.Value(0).ToString())
                        uniqueAccounts.Add(KVP.Value(0).ToString())
                    End If

                Next

            End If

            If permissions.Count <> 0 Then

                ' The first entry of ACEtypelst decides the heading. When that list is empty,
                ' strACEOption decides it instead.
                If ACEtypelst.Count <> 0 Then
                    strACEtype = ACEtypelst(0).ToString()
                Else
                    strACEtype = strACEOption
                End If

                ' An ACE type other than Allow, Deny or Both writes no permission lines at all,
                ' even though permissions were given.
                If String.Equals(strACEtype, "Allow", StringComparison.InvariantCultureIgnoreCase) Then

                    PrintLine(logfilenumnew, "Allow permission:")

                    For Each per As String In permissions
                        PrintLine(logfilenumnew, Space(3) & per)
                    Next

                ElseIf String.Equals(strACEtype, "Deny", StringComparison.InvariantCultureIgnoreCase) Then

                    PrintLine(logfilenumnew, "Deny permission:")

                    For Each per As String In permissions
                        PrintLine(logfilenumnew, Space(3) & per)
                    Next

                ElseIf String.Equals(strACEtype, "Both", StringComparison.InvariantCultureIgnoreCase) Then

                    PrintLine(logfilenumnew, "Both Allow and Deny permissions:")

                    For Each per As String In permissions
                        PrintLine(logfilenumnew, Space(3) & per)
                    Next
                End If
            End If

            ' This line is written on every call, even when no permissions were listed.
            PrintLine(logfilenumnew, "Applyonto type:" & Space(1) & Applyontotype)

            If logfilenumnew <> 0 Then
                FileClose(logfilenumnew)
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description(), "NTFSSecurityManagementSuite-Common-mGlob", "Revokepermissionlognew")
        End Try
    End Sub

    ''' <summary>
    ''' Writes one log entry for a copy-permissions task, listing source and target paths and every
    ''' checked row of the given ListView as a numbered access-control entry.
    ''' </summary>
    Public Sub Copypermissionlognew(ByVal Managertask As String, ByVal sourcepathlst As List(Of String), ByVal targetpathlst As List(Of String), ByVal selectedAccountlist As ListView, ByVal Reportname As String, ByVal selectedoptions As List(Of String))
        Dim deterpermissionfilepath, sAccName, strAccessType, strAccessPermission, strAccessAppliesTo As String
        Dim i As Integer
        ' Any runtime error jumps to err_1, which resumes at close_1. The file is closed there and
        ' the error is not reported anywhere.
        On Error GoTo err_1
        deterpermissionfilepath = Nothing
        strAccessAppliesTo = Nothing
        strAccessPermission = Nothing
        strAccessType = Nothing
        InitModifierLog()

        Dim logfilenumnew As Short

        logfilenumnew = FreeFile()
        FileOpen(logfilenumnew, CurrentPath("Activitylog.log"), OpenMode.Append)

        PrintLine(logfilenumnew, "")
        PrintLine(logfilenumnew, Managertask)
        PrintLine(logfilenumnew, "Template Name:" & Space(1) & Reportname)

        Print(logfilenumnew, "Date and Time:")
        Print(logfilenumnew, Format(Month(Now), "0#") & "-" & Format(DateAndTime.Day(Now), "0#") & "-" & Format(Year(Now), "####"))

        PrintLine(logfilenumnew, " " & Format(Hour(Now), "0#") & ":" & Format(Minute(Now), "0#") & ":" & Format(Second(Now), "0#"))

        PrintLine(logfilenumnew, "Selected options:")

        For Each treeNode As String In selectedoptions
            PrintLine(logfilenumnew, Space(3) & treeNode)
        Next


        PrintLine(logfilenumnew, "Source Folder\File path:")

        For Each path As String In sourcepathlst
            PrintLine(logfilenumnew, Space(3) & path)
        Next


        PrintLine(logfilenumnew, "Target Folder(s)\File(s) path:")

        For Each path As String In targetpathlst
            PrintLine(logfilenumnew, Space(3) & path)
        Next

        PrintLine(logfilenumnew, "Selected Permissions/Access control entries:")

        ' Numbers the entries from 1. The counter advances only for checked items, so the
        ' numbering has no gaps.
        i = 1
        ' Each row is read as account text, then subitem 1 as the access type and subitem 2 as the
        ' permission. A checked row with fewer than three subitems raises an error and ends the
        ' entry early.
        For Each li As ListViewItem In selectedAccountlist.CheckedItems
            sAccName = li.Text.Trim()
            strAccessType = li.SubItems(1).Text
            strAccessPermission = li.SubItems(2).Text

            ' A row with exactly five subitems also gets its applies-to text from index 4, giving
            ' a line such as "1.Users-->Allow-->Read-->This folder only". Index 3 is never
            ' written.
            If li.SubItems.Count = 5 Then
                strAccessAppliesTo = li.SubItems(4).Text
                PrintLine(logfilenumnew, CStr(i) & "." & sAccName & "-->" & strAccessType & "-->" & strAccessPermission & "-->" & strAccessAppliesTo)
                i = i + 1

            Else
                PrintLine(logfilenumnew, CStr(i) & "." & sAccName & "-->" & strAccessType & "-->" & strAccessPermission)
                i = i + 1
            End If

        Next li

' Reached both on normal completion and after an error, so the file is closed on either path.
close_1:
        If logfilenumnew <> 0 Then
            FileClose(logfilenumnew)
        End If
        Exit Sub
err_1:
        ' Resume clears the pending error before the close runs.
        Resume close_1
    End Sub


End Module
