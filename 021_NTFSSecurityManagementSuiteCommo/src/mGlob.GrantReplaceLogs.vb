' Appends readable activity entries for grant, share-permission and replace operations to
' Activitylog.log. All three routines follow the same sequence. They call InitModifierLog, take a
' free file number and open the log for append. They then write a blank separator line, the task
' title, a timestamp and the lists passed in, with each item indented by three spaces. Any runtime
' error jumps to a handler that resumes at the close step, so the file number is released and the
' caller never sees an exception, but the entry may be left incomplete.
Partial Public Module mGlob
#Region "Nascent Logging"

    'Nascent Logging function for grant permission
    Public Sub Grantpermissionlognew(ByVal Managertask As String, ByVal pathlst As List(Of String), ByVal selectedAccountlist As List(Of String), ByVal permissions As List(Of String), ByVal ACEtype As String, ByVal Applyontotype As String, ByVal Reportname As String, ByVal selectedoptions As List(Of String))
        ' Errors, including a Nothing list in one of the For Each loops, end up at CloseLog, so
        ' whatever was already printed stays in the log.
        On Error GoTo Herr
        InitModifierLog()
        ' If FreeFile or FileOpen fails, i is still zero or holds an unopened number, and the
        ' check at CloseLog decides whether FileClose runs.
        Dim i As Short = FreeFile()
        FileOpen(i, CurrentPath("Activitylog.log", True), OpenMode.Append)
        PrintLine(i, "")
        PrintLine(i, Managertask)
        PrintLine(i, "Template Name:" & Space(1) & Reportname)
        ' Print does not end the line, so the date and the time that follows share one line; "0#"
        ' pads single digits, so month 3 and minute 5 print as "03" and "05".
        Print(i, "Date and Time:")
        Print(i, Format(DateAndTime.Month(Now), "0#") & "-" & Format(DateAndTime.Day(Now), "0#") & "-" & Format(DateAndTime.Year(Now), "####"))
        PrintLine(i, " " & Format(DateAndTime.Hour(Now), "0#") & ":" & Format(DateAndTime.Minute(Now), "0#") & ":" & Format(DateAndTime.Second(Now), "0#"))
        PrintLine(i, "Selected options:")
        For Each selOption In selectedoptions
            PrintLine(i, Space(3) & selOption)
        Next
        PrintLine(i, "Folder\File path:")
        For Each path In pathlst
            PrintLine(i, Space(3) & path)
        Next
        PrintLine(i, "Accounts:")
        For Each user In selectedAccountlist
            PrintLine(i, Space(3) & user)
        Next
        ' The comparison ignores case, so "allow" and "ALLOW" both match; any other value,
        ' including an empty string, is labelled as a deny entry.
        If String.Equals(ACEtype, "Allow", StringComparison.InvariantCultureIgnoreCase) Then
            PrintLine(i, "Allow permission:")
            For Each perm In permissions
                PrintLine(i, Space(3) & perm)
            Next
        Else
            PrintLine(i, "Deny permission:")
            For Each perm In permissions
                PrintLine(i, Space(3) & perm)
            Next
        End If
        PrintLine(i, "ACE Type:" & Space(1) & ACEtype)
        PrintLine(i, "Apply to:" & Space(1) & Applyontotype)

CloseLog:
        ' A Short is used as a Boolean here, so any nonzero file number counts as open.
        If i Then
            FileClose(i)
        End If
        Exit Sub
Herr:
        ' Resume clears the error state and continues at CloseLog, which closes the file and exits
        ' without rethrowing.
        Resume CloseLog
    End Sub
    'Nascent Logging function for manager share permission
    Public Sub ManageSharePermissionlognew(ByVal Managertask As String, ByVal pathlst As List(Of ACE_Information), ByVal selectedAccountlist As List(Of String), ByVal permissions As List(Of String), ByVal ACEtype As String, ByVal Applyontotype As String, ByVal Reportname As String, ByVal selectedoptions As List(Of String))
        On Error GoTo Herr
        InitModifierLog()
        Dim i As Short = FreeFile()
        FileOpen(i, CurrentPath("Activitylog.log", True), OpenMode.Append)
        PrintLine(i, "")
        PrintLine(i, Managertask)
        PrintLine(i, "Template Name:" & Space(1) & Reportname)
        Print(i, "Date and Time:")
        Print(i, Format(DateAndTime.Month(Now), "0#") & "-" & Format(DateAndTime.Day(Now), "0#") & "-" & Format(DateAndTime.Year(Now), "####"))
        PrintLine(i, " " & Format(DateAndTime.Hour(Now), "0#") & ":" & Format(DateAndTime.Minute(Now), "0#") & ":" & Format(DateAndTime.Second(Now), "0#"))
        PrintLine(i, "Applied Rules:")
        For Each selOption In selectedoptions
            PrintLine(i, Space(3) & selOption)
        Next
        PrintLine(i, "Share path:")
        ' Only the SharePath of each ACE_Information item is written; its other members do not
        ' appear in the log.
        For Each path In pathlst
            PrintLine(i, Space(3) & path.SharePath)
        Next
        PrintLine(i, "Accounts:")
        For Each user In selectedAccountlist
            PrintLine(i, Space(3) & user)
        Next
        ' As in the grant log, every ACEtype other than "Allow" is written under the deny heading.
        If String.Equals(ACEtype, "Allow", StringComparison.InvariantCultureIgnoreCase) Then
            PrintLine(i, "Allow permission:")
            For Each perm In permissions
                PrintLine(i, Space(3) & perm)
            Next
        Else
            PrintLine(i, "Deny permission:")
            For Each perm In permissions
                PrintLine(i, Space(3) & perm)
            Next
        End If
        PrintLine(i, "ACE Type:" & Space(1) & ACEtype)
CloseLog:
        If i Then
            FileClose(i)
        End If
        Exit Sub
Herr:
        Resume CloseLog
    End Sub
    'Nascent Logging function for replace permission
    Public Sub Replacepermissionlog(ByVal Managertask As String, ByVal pathlst As List(Of String), ByVal selectedReplacelist As List(Of String), ByVal selectedAccountlist As List(Of String), ByVal permissions As List(Of String), ByVal ACEtype As String, ByVal Applyontotype As String, ByVal Reportname As String, ByVal ReplaceExistPermissions As Boolean)
        On Error GoTo Herr

        InitModifierLog()

        Dim i As Short = FreeFile()
        FileOpen(i, CurrentPath("Activitylog.log", True), OpenMode.Append)
        PrintLine(i, "")
        PrintLine(i, Managertask)
        ' The report name line is skipped only for an exact empty string; a Nothing name is not
        ' equal to String.Empty, so its label is still printed.
        If Not String.Equals(Reportname, String.Empty) Then
            PrintLine(i, "Report Name:" & Space(1) & Reportname)
        End If
        Print(i, "Date Time:")
        Print(i, Format(DateAndTime.Month(Now), "0#") & "-" & Format(DateAndTime.Day(Now), "0#") & "-" & Format(DateAndTime.Year(Now), "####"))
        PrintLine(i, " " & Format(DateAndTime.Hour(Now), "0#") & ":" & Format(DateAndTime.Minute(Now), "0#") & ":" & Format(DateAndTime.Second(Now), "0#"))
        PrintLine(i, "Folder\File path:")
        For Each path In pathlst
            PrintLine(i, Space(3) & path)
        Next
        ' Count is converted to Boolean, so the heading appears only for a non-empty list; the
        ' loop after it writes the items either way.
        If selectedReplacelist.Count Then
            PrintLine(i, "Account to replace:")
        End If
        For Each user In selectedReplacelist
            PrintLine(i, Space(3) & user)
        Next
        If selectedAccountlist.Count Then
            PrintLine(i, "Account(s) to replace with:")
        End If
        For Each user In selectedAccountlist
            PrintLine(i, Space(3) & user)
        Next
        ' When existing permissions are kept, no permission, ACE type or apply-to lines are
        ' written at all.
        If Not ReplaceExistPermissions Then
            If permissions.Count Then
                If String.Equals(ACEtype, "Allow", StringComparison.InvariantCultureIgnoreCase) Then
                    PrintLine(i, "Allow permission:")
                    For Each perm In permissions
                        PrintLine(i, Space(3) & perm)
                    Next
                ElseIf String.Equals(ACEtype, "Deny", StringComparison.InvariantCultureIgnoreCase) Then
                    PrintLine(i, "Deny permission:")
                    For Each perm In permissions
                        PrintLine(i, Space(3) & perm)
                    Next
                ElseIf String.Equals(ACEtype, "Both", StringComparison.InvariantCultureIgnoreCase) Then
                    PrintLine(i, "Both Allow and Deny permissions:")
                    For Each perm In permissions
                        PrintLine(i, Space(3) & perm)
                    Next
                End If
                PrintLine(i, "ACE Type:" & Space(1) & ACEtype)
                PrintLine(i, "Applyonto type:" & Space(1) & Applyontotype)
            End If
        End If
CloseLog:
        If i Then
            FileClose(i)
        End If
        Exit Sub
Herr:
        Resume CloseLog
    End Sub
#End Region
End Module
