' Appends plain-text entries to the shared Activitylog.log for permission grants, removals and
' inheritance changes, reads the enumeration mode and AD enumeration flags from the settings XML,
' and assigns toolbar images. Each logging method calls InitModifierLog, opens the log in append
' mode under a free file number, writes a header, a date-time line and its fields, then closes the
' file. On any error it jumps to a label that closes the file, so a failed write is dropped
' without reaching the caller. GetEnumSettings drives enumeration setup: it calls FindEnumMode
' first, calls FindEnumSettingsforAD only when the mode is 1, then copies the results onto
' ADConnectionManager.
Imports Microsoft.Win32
Imports System.IO
Imports System.Xml
Imports System.Reflection
Imports Pelvera.Common.Logger

Partial Public Module mGlob

    ''' <summary>
    ''' Writes one multi-account entry: header, date and time, path, each account on its own line,
    ''' then the whole permission string on a single line.
    ''' </summary>
    Public Sub AddAccountsModifierLog(ByVal permissionsession As String, ByVal path As String, ByVal Accountlist As List(Of String), ByVal Permissions As String, Optional ByVal Applyonto As String = "This folder, Subfolders and files")
        ' Any runtime error jumps to ERR, whose Resume CLOSEFILE closes the file and exits without
        ' raising anything to the caller.
        On Error GoTo ERR

        ' Each of the five logging methods calls this before opening Activitylog.log.
        InitModifierLog()
        ' FreeFile returns the next unused file number, and it is kept so the cleanup block closes
        ' exactly this handle.
        Dim FileNumber As Short = FreeFile()
        FileOpen(FileNumber, CurrentPath("Activitylog.log", True), OpenMode.Append)

        If String.IsNullOrEmpty(permissionsession) Then
            Print(FileNumber, permissionsession)
        Else
            ' A blank line separates this entry from the previous one before the section tag.
            PrintLine(FileNumber, " ")
            PrintLine(FileNumber, "<Modify Permissions>")
            PrintLine(FileNumber, "Action performed:" & Space(1) & permissionsession)
        End If

        ' Print adds no newline, so the date and the time that follows share one line. Each part
        ' is zero-padded to two digits by the 0# format, e.g. month 3 and day 7 give 03-07, and
        ' hour 9 with minute 5 gives 09:05.
        Print(FileNumber, "Date and Time:")
        Print(FileNumber, Format(Month(Now), "0#") & "-" & Format(DateAndTime.Day(Now), "0#") & "-" & Format(Year(Now), "####"))
        PrintLine(FileNumber, " " & Format(Hour(Now), "0#") & ":" & Format(Minute(Now), "0#") & ":" & Format(Second(Now), "0#")) ' Right justify string in field.

        PrintLine(FileNumber, "Folder\File path:" & Space(1) & path)

        PrintLine(FileNumber, "Accounts:")
        Dim data As String
        ' Each account is indented three spaces; an empty list writes only the Accounts: label.
        For Each data In Accountlist
            PrintLine(FileNumber, Space(3) & data)
        Next
        PrintLine(FileNumber, "Permissions:" & Space(1) & Permissions)

' Reached both after normal completion and through Resume from ERR, so the file is closed on
' either path.
CLOSEFILE:
        If FileNumber <> 0 Then
            FileClose(FileNumber)
        End If
        Exit Sub
ERR:
        Resume CLOSEFILE
    End Sub

    ''' <summary>
    ''' Records one account's advanced removal: the same header and timestamp as the add entry, then
    ''' account, permissions, access control type, apply-to scope, and the task status indented two
    ''' spaces on its own line.
    ''' </summary>
    Public Sub RemoveAdvancedAccountModifierLog(ByVal permissionsession As String, ByVal path As String, ByVal Accountname As String, ByVal permissions As String, ByVal ACEtype As String, ByVal Applyonto As String, ByVal status As String)
        On Error GoTo ERR

        InitModifierLog()
        Dim FileNumber As Short = FreeFile()
        FileOpen(FileNumber, CurrentPath("Activitylog.log", True), OpenMode.Append)

        If String.IsNullOrEmpty(permissionsession) Then
            PrintLine(FileNumber, permissionsession)
        Else
            PrintLine(FileNumber, " ")
            PrintLine(FileNumber, "<Modify Permissions>")
            PrintLine(FileNumber, "Action performed:" & Space(1) & permissionsession)
        End If

        Print(FileNumber, "Date and Time:")
        Print(FileNumber, Format(Month(Now), "0#") & "-" & Format(DateAndTime.Day(Now), "0#") & "-" & Format(Year(Now), "####"))
        PrintLine(FileNumber, " " & Format(Hour(Now), "0#") & ":" & Format(Minute(Now), "0#") & ":" & Format(Second(Now), "0#")) ' Right justify string in field.

        PrintLine(FileNumber, "Folder\File path:" & Space(1) & path)

        PrintLine(FileNumber, "Accountname:" & Space(1) & Accountname)
        PrintLine(FileNumber, "Permissions:" & Space(1) & permissions)
        PrintLine(FileNumber, "Access Control Type:" & Space(1) & ACEtype)
        PrintLine(FileNumber, "Apply To:" & Space(1) & Applyonto)
        PrintLine(FileNumber, "Task Status: ")
        PrintLine(FileNumber, Space(2) & status)

CLOSEFILE:
        If FileNumber <> 0 Then
            FileClose(FileNumber)
        End If
        Exit Sub
ERR:
        Resume CLOSEFILE
    End Sub
    ''' <summary>
    ''' Shorter form of the advanced removal entry that records only path, account and status.
    ''' </summary>
    Public Sub RemoveBasicAccountModifierLog(ByVal permissionsession As String, ByVal path As String, ByVal Accountname As String, ByVal status As String)
        On Error GoTo ERR

        InitModifierLog()
        Dim FileNumber As Short = FreeFile()
        FileOpen(FileNumber, CurrentPath("Activitylog.log", True), OpenMode.Append)

        If String.IsNullOrEmpty(permissionsession) Then
            PrintLine(FileNumber, permissionsession)
        Else
            PrintLine(FileNumber, " ")
            PrintLine(FileNumber, "<Modify Permissions>")
            PrintLine(FileNumber, "Action performed:" & Space(1) & permissionsession)
        End If

        Print(FileNumber, "Date and Time:")
        Print(FileNumber, Format(Month(Now), "0#") & "-" & Format(DateAndTime.Day(Now), "0#") & "-" & Format(Year(Now), "####"))
        PrintLine(FileNumber, " " & Format(Hour(Now), "0#") & ":" & Format(Minute(Now), "0#") & ":" & Format(Second(Now), "0#")) ' Right justify string in field.

        PrintLine(FileNumber, "Folder\File path:" & Space(1) & path)

        PrintLine(FileNumber, "Accountname:" & Space(1) & Accountname)
        PrintLine(FileNumber, "Task Status: ")
        PrintLine(FileNumber, Space(2) & status)

CLOSEFILE:
        If FileNumber <> 0 Then
            FileClose(FileNumber)
        End If
        Exit Sub
ERR:
        Resume CLOSEFILE
    End Sub

    ''' <summary>
    ''' Writes a template-driven grant entry. The Managertask text itself is the header, and paths,
    ''' accounts and permissions are each listed one per line, indented three spaces.
    ''' </summary>
    Public Sub Grantpermissionlog(ByVal Managertask As String, ByVal pathlst As List(Of String), ByVal selectedAccountlist As List(Of String), ByVal permissions As List(Of String), ByVal ACEtype As String, ByVal Applyontotype As String, ByVal Reportname As String)
        On Error GoTo ERR

        InitModifierLog()
        Dim FileNumber As Short = FreeFile()
        FileOpen(FileNumber, CurrentPath("Activitylog.log", True), OpenMode.Append)

        PrintLine(FileNumber, "")
        PrintLine(FileNumber, Managertask)

        PrintLine(FileNumber, "Template Name:" & Space(1) & Reportname)

        Print(FileNumber, "Date and Time:")
        Print(FileNumber, Format(Month(Now), "0#") & "-" & Format(DateAndTime.Day(Now), "0#") & "-" & Format(Year(Now), "####"))
        PrintLine(FileNumber, " " & Format(Hour(Now), "0#") & ":" & Format(Minute(Now), "0#") & ":" & Format(Second(Now), "0#")) ' Right justify string in field.

        PrintLine(FileNumber, "Folder\File path:")
        Dim data As String
        For Each data In pathlst
            PrintLine(FileNumber, Space(3) & data)
        Next
        PrintLine(FileNumber, "Accounts:")
        For Each data In selectedAccountlist
            PrintLine(FileNumber, Space(3) & data)
        Next
        ' The comparison ignores case, so allow or ALLOW labels the list as Allow permission; any
        ' other ACEtype value, including an empty one, labels it Deny permission.
        If String.Equals(ACEtype, "Allow", StringComparison.InvariantCultureIgnoreCase) Then
            PrintLine(FileNumber, "Allow permission:")
            For Each data In permissions
                PrintLine(FileNumber, Space(3) & data)
            Next
        Else
            PrintLine(FileNumber, "Deny permission:")
            For Each data In permissions
                PrintLine(FileNumber, Space(3) & data)
            Next
        End If

        ' The raw ACEtype is written as well, so the log shows the exact value passed even when
        ' the label above fell back to Deny.
        PrintLine(FileNumber, "ACE Type:" & Space(1) & ACEtype)
        PrintLine(FileNumber, "Applyonto type:" & Space(1) & Applyontotype)
CLOSEFILE:
        If FileNumber <> 0 Then
            FileClose(FileNumber)
        End If
        Exit Sub
ERR:
        Resume CLOSEFILE
    End Sub

    ''' <summary>
    ''' Logs an inheritance change for one path; its timestamp label is Date Time, unlike the Date
    ''' and Time label of the other entries.
    ''' </summary>
    Public Sub InheritanceLog(ByVal inheritancetask As String, ByVal path As String)
        On Error GoTo ERR

        InitModifierLog()
        Dim FileNumber As Short = FreeFile()
        FileOpen(FileNumber, CurrentPath("Activitylog.log", True), OpenMode.Append)

        PrintLine(FileNumber, "")
        PrintLine(FileNumber, "<Inheritance Change>")
        Print(FileNumber, "Date Time:")
        Print(FileNumber, Format(Month(Now), "0#") & "-" & Format(DateAndTime.Day(Now), "0#") & "-" & Format(Year(Now), "####"))
        PrintLine(FileNumber, " " & Format(Hour(Now), "0#") & ":" & Format(Minute(Now), "0#") & ":" & Format(Second(Now), "0#")) ' Right justify string in field.
        PrintLine(FileNumber, "Folder\File path:" & Space(1) & path)
        ' The task text gets the fixed suffix Was Applied, e.g. passing Enable inheritance writes
        ' Enable inheritance Was Applied after one leading space.
        PrintLine(FileNumber, Space(1) & inheritancetask & " Was Applied")
CLOSEFILE:
        If FileNumber <> 0 Then
            FileClose(FileNumber)
        End If
        Exit Sub
ERR:
        Resume CLOSEFILE
    End Sub

    ''' <summary>
    ''' Loads enumeration settings from the settings XML in the Settings folder and pushes them onto
    ''' ADConnectionManager.
    ''' </summary>
    Public Sub GetEnumSettings()
        Try
            Dim EnumMode As Integer
            Dim IsADDomainControllers As Boolean = False
            Dim IsADServers As Boolean = False
            Dim IsADWorkstations As Boolean = False
            ' EnumMode starts at 0, so a missing file, no matching row or a read error leaves it
            ' at 0 and selects domain enumeration.
            FindEnumMode(Path.Combine(CurrentPath("Settings", True), SQL_SERVER_SETTINGS), EnumMode)
            ' The AD flags start False and are read only in mode 1.
            If EnumMode = 1 Then
                FindEnumSettingsforAD(Path.Combine(CurrentPath("Settings", True), SQL_SERVER_SETTINGS), IsADDomainControllers, IsADServers, IsADWorkstations)
            End If
            ' Only 0 maps to domain enumeration. Any other value, e.g. 2, selects AD mode, and for
            ' a value other than 1 the three flags are pushed as False because they were never
            ' read.
            If EnumMode = 0 Then
                ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.NTFS_DOMAIN_ENUMERATION
            Else
                ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.ADModeEnumeration
                ADConnectionManager.IsADDomainControllers = IsADDomainControllers
                ADConnectionManager.IsADServers = IsADServers
                ADConnectionManager.IsADWorkstations = IsADWorkstations
            End If
        Catch ex As Exception
            ' Errors are logged under this method's name and not rethrown, leaving
            ' ADConnectionManager with whatever was assigned before the failure.
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Common-mGlob", "GetEnumSettings")
        End Try

    End Sub
    ''' <summary>
    ''' Returns True and sets EnumMode from the first row whose DATABASE column passes the filter.
    ''' It returns False and leaves EnumMode untouched when the file is absent, has no tables or no
    ''' row matches.
    ''' </summary>
    Public Function FindEnumMode(ByVal FilePath As String, ByRef EnumMode As Integer) As Boolean
        Dim ActualDatabaseName As String = String.Empty
        Dim dsDatabase As New Data.DataSet(DATABASE_PROFILE)
        FindEnumMode = False
        Try
            If File.Exists(FilePath) Then
                dsDatabase.ReadXml(FilePath)
                If dsDatabase.Tables.Count > 0 Then
                    ' A missing Database Details table, or an EnumMode value that cannot convert
                    ' to Integer, raises an exception that the Catch logs, and the function then
                    ' returns False.
                    Dim drdatabaseProfile() As Data.DataRow = dsDatabase.Tables("Database Details").Select("[DATABASE]<>" & Quotes(""))
                    Dim dr As Data.DataRow
                    For Each dr In drdatabaseProfile
                        ActualDatabaseName = dr("DATABASE").ToString
                        EnumMode = CType(dr("EnumMode"), Integer)
                        ' Returning inside the loop means only the first matching row is read.
                        Return True
                    Next
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Common-mGlob", "FindEnumMode")
        End Try
    End Function
    ''' <summary>
    ''' Uses the same file and row selection as FindEnumMode, but reads the three AD device flags
    ''' instead of the mode.
    ''' </summary>
    Public Function FindEnumSettingsforAD(ByVal FilePath As String, ByRef IsADDomainControllers As Boolean, ByRef IsADServers As Boolean, ByRef IsADWorkstations As Boolean) As Boolean
        Dim ActualDatabaseName As String = String.Empty
        Dim dsDatabase As New Data.DataSet(DATABASE_PROFILE)
        FindEnumSettingsforAD = False
        Try
            If File.Exists(FilePath) Then
                dsDatabase.ReadXml(FilePath)
                If dsDatabase.Tables.Count > 0 Then
                    Dim drdatabaseProfile() As Data.DataRow = dsDatabase.Tables("Database Details").Select("[DATABASE]<>" & Quotes(""))
                    Dim dr As Data.DataRow
                    For Each dr In drdatabaseProfile
                        ActualDatabaseName = dr("DATABASE").ToString
                        ' Each flag is read only if its column exists, so a settings file without
                        ' these columns keeps the values the caller passed in.
                        If dsDatabase.Tables("Database Details").Columns.Contains("IsADDomainControllers") Then IsADDomainControllers = dr("IsADDomainControllers")
                        If dsDatabase.Tables("Database Details").Columns.Contains("IsADServers") Then IsADServers = dr("IsADServers")
                        If dsDatabase.Tables("Database Details").Columns.Contains("IsADWorkstations") Then IsADWorkstations = dr("IsADWorkstations")
                        Return True
                    Next
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Common-mGlob", "FindEnumSettingsforAD")
        End Try

    End Function
    ''' <summary>
    ''' Gives the toolbar the image list and sets each item's ImageKey from its Tag, so each
    ''' button's image is looked up by key in the new list.
    ''' </summary>
    Public Sub SetToolBarButtonsImage(ByRef objToolBar As ToolStrip, ByRef objImageList As Object)
        ' Every error is skipped, so a failing assignment or item does not stop the remaining
        ' items from being processed.
        On Error Resume Next
        objToolBar.ImageList = objImageList 'set new imagelist for the toolbar object
        Dim intButtonLoc As Int16 'loop variable

        'loop through all the buttons on our toolbar objToolBar
        With objToolBar.Items
            ' Items with an empty Tag keep their current ImageKey.
            For intButtonLoc = 0 To .Count - 1
                'if the tag property is not empty
                If .Item(intButtonLoc).Tag <> "" Then
                    'get the image for each image from the image list
                    'using the tag property value for the current button
                    .Item(intButtonLoc).ImageKey = .Item(intButtonLoc).Tag
                End If
            Next
        End With
    End Sub
End Module
