' Appends plain-text activity records to Activitylog.log for CAP apply and revoke runs, single
' permission changes, account replacements and grant operations. Each routine calls
' InitModifierLog, takes a free file number, opens the log in Append mode and writes a block of
' labelled lines with Print and PrintLine. A shared On Error pattern sends any failure to a label
' that closes the file and returns, so logging errors never reach the caller. The routines share
' no state except the log file, so blocks appear in the order the calls are made.
Imports System.Windows.Forms

Partial Public Module mGlob

    Sub ApplyCAPlognew(ByVal Managertask As String, ByVal pathlst As List(Of String), ByVal policyname As String, ByVal SelectedOptions As List(Of String), ByVal Reportname As String)

        ' Any runtime error from here on jumps to err1, which resumes at ErrResume, so a failed
        ' write leaves a partial block but still closes the file and returns quietly.
        On Error GoTo err1
        InitModifierLog()
        ' If InitModifierLog or FreeFile fails, sr still holds its default 0 at ErrResume, and the
        ' sr = 0 test there skips FileClose.
        Dim sr As Short = FreeFile()
nextstr:

        ' Append mode keeps earlier records and adds this block at the end of the log.
        FileOpen(sr, CurrentPath("Activitylog.log", True), OpenMode.Append)
        PrintLine(sr, "")
        PrintLine(sr, Managertask)
        PrintLine(sr, "Template Name:" & Space(1) & Reportname)
        ' Print leaves the line open, so the date and the time that follows land on one line as
        ' MM-DD-YYYY HH:MM:SS; the "0#" format pads single digits, so month 3 becomes "03".
        Print(sr, "Date and Time:")
        Print(sr, Format(Month(Now), "0#") & "-" & Format(DateAndTime.Day(Now), "0#") & "-" & Format(Year(Now), "####"))
        PrintLine(sr, " " & Format(Hour(Now), "0#") & ":" & Format(Minute(Now), "0#") & ":" & Format(Second(Now), "0#"))
        PrintLine(sr, "Folder\File path:")
        For Each pth As String In pathlst
            PrintLine(sr, Space(3) & pth)
        Next

        PrintLine(sr, "Policy Name:")
        PrintLine(sr, Space(3) & policyname)

        ' The options header is written only when there is at least one option, unlike
        ' AddGrantReport, which always writes it.
        If (SelectedOptions.Count <> 0) Then
            PrintLine(sr, "Selected Options:")
            For Each option1 As String In SelectedOptions
                PrintLine(sr, Space(3) & option1)
            Next
        End If

ErrResume:
        If sr = 0 Then Exit Sub
        FileClose(sr)
        Exit Sub
err1:
        ' Resume clears the pending error and continues at the close-and-exit code instead of
        ' raising to the caller.
        Resume ErrResume

    End Sub

    ''' <summary>
    ''' Records a revoke run; the revoke mode lines depend on which flag is set.
    ''' </summary>
    Sub RevokeCAPlognew(ByVal Managertask As String, ByVal pathlst As List(Of String), ByVal policyname As String, ByVal RevokeCAP As Boolean, ByVal RevokeSpecifiedCAP As Boolean, ByVal Applymode As Boolean, ByVal IncludeFiles As Boolean, ByVal Reportname As String)

        On Error GoTo err1
        InitModifierLog()
        Dim sr As Short = FreeFile()
nextstr:

        FileOpen(sr, CurrentPath("Activitylog.log", True), OpenMode.Append)
        PrintLine(sr, "")
        PrintLine(sr, Managertask)
        PrintLine(sr, "Template Name:" & Space(1) & Reportname)
        Print(sr, "Date and Time:")
        Print(sr, Format(Month(Now), "0#") & "-" & Format(DateAndTime.Day(Now), "0#") & "-" & Format(Year(Now), "####"))
        PrintLine(sr, " " & Format(Hour(Now), "0#") & ":" & Format(Minute(Now), "0#") & ":" & Format(Second(Now), "0#"))
        PrintLine(sr, "Revoke Mode:")
        ' RevokeCAP is checked first, so it wins when both flags are true; when both are false
        ' only the "Revoke Mode:" label and the paths are logged.
        If (RevokeCAP) Then
            PrintLine(sr, Space(1) & "Revoke any applied CAP from selected shares and folders")
            If (Applymode) Then
                PrintLine(sr, Space(1) & "Apply to all the sub-folders.")
            End If
            If (IncludeFiles) Then
                PrintLine(sr, Space(1) & "Include files present inside folders.")
            End If
        ElseIf (RevokeSpecifiedCAP) Then
            PrintLine(sr, Space(1) & "Revoke a specific CAP from selected shares and folders.")
            If (Applymode) Then
                PrintLine(sr, Space(1) & "Apply to all the sub-folders.")
            End If
            If (IncludeFiles) Then
                PrintLine(sr, Space(1) & "Include files present inside folders.")
            End If
            ' The policy name is logged only for the specific-CAP mode, since revoking any CAP
            ' does not name one.
            PrintLine(sr, "Policy Name:")
            PrintLine(sr, Space(3) & policyname)
        End If

        PrintLine(sr, "Folder\File path:")
        For Each pth As String In pathlst
            PrintLine(sr, Space(3) & pth)
        Next

ErrResume:
        If sr = 0 Then Exit Sub
        FileClose(sr)
        Exit Sub
err1:
        Resume ErrResume

    End Sub

    ''' <summary>
    ''' Logs one permission entry; Applyonto defaults to "This folder, Subfolders and files" when
    ''' the caller omits it.
    ''' </summary>
    Sub ModifierLog(ByVal permissionsession As String, ByVal typeofval As String, ByVal path As String, ByVal Accountname As String, ByVal Permissions As String, ByVal IsBasicpermission As Boolean, Optional ByVal Applyonto As String = "This folder, Subfolders and files")

        On Error GoTo err1
        InitModifierLog()
        Dim sr As Short = FreeFile()
nextstr:

        FileOpen(sr, CurrentPath("Activitylog.log", True), OpenMode.Append)

        ' An empty or null session skips the "<Modify Permissions>" header, so a later call with
        ' an empty session adds its lines under the header written by an earlier call.
        If String.IsNullOrEmpty(permissionsession) Then
            PrintLine(sr, permissionsession)
        Else
            PrintLine(sr, " ")
            PrintLine(sr, "<Modify Permissions>")
            PrintLine(sr, "Action performed:" & Space(1) & permissionsession)
        End If

        ' Only an "Old Values:" block, matched without regard to case, gets a timestamp; any other
        ' label is written alone, so an old/new pair logged back to back shares the first block's
        ' time.
        If (String.Equals(typeofval, "Old Values:", StringComparison.InvariantCultureIgnoreCase)) Then
            Print(sr, "Date and Time:")
            Print(sr, Format(Month(Now), "0#") & "-" & Format(DateAndTime.Day(Now), "0#") & "-" & Format(Year(Now), "####"))
            PrintLine(sr, " " & Format(Hour(Now), "0#") & ":" & Format(Minute(Now), "0#") & ":" & Format(Second(Now), "0#"))
            PrintLine(sr, typeofval)
        Else
            PrintLine(sr, typeofval)
        End If

        PrintLine(sr, "Folder\File path:" & Space(1) & path)
        PrintLine(sr, "Account Name:" & Space(1) & Accountname)
        PrintLine(sr, "Permissions:" & Space(1) & Permissions)
        PrintLine(sr, "Applyontotype:" & Space(1) & Applyonto)

ErrResume:
        If sr = 0 Then Exit Sub
        FileClose(sr)
        Exit Sub
err1:
        Resume ErrResume

    End Sub

    ''' <summary>
    ''' Logs the replacement of one account by one or more new accounts on a path, with optional
    ''' rights, access type and scope fields.
    ''' </summary>
    Sub ModifierLogforReplace(ByVal permissionsession As String, ByVal path As String, ByVal OldAccountname As String, ByVal NewAccountName As List(Of String), ByVal rights As String, ByVal AccessType As String, ByVal ApplyTo As String, ByVal status As String)
        On Error GoTo err1
        InitModifierLog()
        Dim sr As Short = FreeFile()
nextstr:

        FileOpen(sr, CurrentPath("Activitylog.log", True), OpenMode.Append)

        If String.IsNullOrEmpty(permissionsession) Then
            PrintLine(sr, permissionsession)
        Else
            PrintLine(sr, " ")
            PrintLine(sr, "<Modify Permissions>")
            PrintLine(sr, "Action performed:" & Space(1) & permissionsession)
        End If

        ' Unlike ModifierLog, every replace entry is timestamped regardless of the session text.
        Print(sr, "Date and Time:")
        Print(sr, Format(Month(Now), "0#") & "-" & Format(DateAndTime.Day(Now), "0#") & "-" & Format(Year(Now), "####"))
        PrintLine(sr, " " & Format(Hour(Now), "0#") & ":" & Format(Minute(Now), "0#") & ":" & Format(Second(Now), "0#"))
        PrintLine(sr, "Folder\File path:" & Space(1) & path)
        PrintLine(sr, "Accounts:")
        PrintLine(sr, "Old Account:")
        PrintLine(sr, Space(1) & OldAccountname)
        PrintLine(sr, "New Account:")
        ' Each new account gets its own line with a one-space indent under "New Account:".
        For Each Account As String In NewAccountName
            PrintLine(sr, Space(1) & Account)
        Next

        ' A single space marks a field as not applicable and suppresses its line; an empty string
        ' is still printed with an empty value.
        If rights <> " " Then
            PrintLine(sr, "Permissions:" & Space(1) & rights)
        End If

        If AccessType <> " " Then
            PrintLine(sr, "Access Type:" & Space(1) & AccessType)
        End If

        If ApplyTo <> " " Then
            PrintLine(sr, "ApplyTo:" & Space(1) & ApplyTo)
        End If

        PrintLine(sr, "Status:" & Space(1) & status)

ErrResume:
        If sr = 0 Then Exit Sub
        FileClose(sr)
        Exit Sub
err1:
        Resume ErrResume

    End Sub

    ''' <summary>
    ''' Writes a grant block listing options, paths, accounts and the permissions under an Allow or
    ''' Deny heading.
    ''' </summary>
    Sub AddGrantReport(ByVal Managertask As String, ByVal Reportview As DataGridView, ByVal pathlst As List(Of String), ByVal selectedAccountlist As List(Of String), ByVal permissions As List(Of String), ByVal ACEtype As String, ByVal Applyontotype As String, ByVal Reportname As String, ByVal selectedoptions As List(Of String))
        On Error GoTo err1
        InitModifierLog()
        Dim sr As Short = FreeFile()

        FileOpen(sr, CurrentPath("Activitylog.log", True), OpenMode.Append)

        PrintLine(sr, "")
        PrintLine(sr, Managertask)
        PrintLine(sr, "Template Name:" & Space(1) & Reportname)
        Print(sr, "Date and Time:")
        Print(sr, Format(Month(Now), "0#") & "-" & Format(DateAndTime.Day(Now), "0#") & "-" & Format(Year(Now), "####"))
        PrintLine(sr, " " & Format(Hour(Now), "0#") & ":" & Format(Minute(Now), "0#") & ":" & Format(Second(Now), "0#"))
        PrintLine(sr, "Selected options:")
        For Each option1 As String In selectedoptions
            PrintLine(sr, Space(3) & option1)
        Next
        PrintLine(sr, "Folder\File path:")
        For Each pth As String In pathlst
            PrintLine(sr, Space(3) & pth)
        Next
        PrintLine(sr, "Accounts:")
        For Each value As String In selectedAccountlist
            PrintLine(sr, Space(3) & value)
        Next
        ' Any ACEtype other than "Allow", matched without regard to case, including an empty
        ' value, is listed under "Deny permission:", while the raw ACEtype is still written below.
        If String.Equals(ACEtype, "Allow", StringComparison.InvariantCultureIgnoreCase) Then
            PrintLine(sr, "Allow permission:")
            For Each value As String In permissions
                PrintLine(sr, Space(3) & value)
            Next

        Else
            PrintLine(sr, "Deny permission:")
            For Each value As String In permissions
                PrintLine(sr, Space(3) & value)
            Next
        End If

        PrintLine(sr, "ACE Type:" & Space(1) & ACEtype)
        PrintLine(sr, "Applyonto type:" & Space(1) & Applyontotype)
ErrResume:
        If sr = 0 Then Exit Sub
        FileClose(sr)
        Exit Sub
err1:
        Resume ErrResume

    End Sub

End Module
