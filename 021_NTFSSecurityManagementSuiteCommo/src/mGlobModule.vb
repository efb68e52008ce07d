' Keeps two XML settings files in step with caller-supplied values, appends entries to two
' plain-text log files, and supplies the matching tests used to highlight cells in a custom
' report. For each settings file, a CheckandCreate routine first writes an empty DataSet if the
' file is missing, then hands off to a Create routine that reads it back, builds or patches the
' table, and writes the whole DataSet over the file. The database profile holds a single row of
' connection and filter options, while the task profile holds one row per task keyed by task name.
' Each log writer calls its Init routine first, which writes a banner only when the file does not
' yet exist, then reopens the file in append mode. Every routine except InitTaskLog catches its
' own errors, either logging them through WriteToLog or dropping them through On Error handlers.
Imports System.IO

Partial Public Module mGlob



#Region "Task option: Log file"

    ''' <summary>
    ''' Writes the same banner layout as the Init log routines, but to a StreamWriter the caller has
    ''' already opened and still owns; nothing here flushes or closes it, and there is no error
    ''' handling, so a Nothing or closed writer throws straight to the caller.
    ''' </summary>
    Sub InitTaskLog(ByVal InputPath As String, ByRef InputWriter As StreamWriter)

        'Writing the Log File Header part in to the log file'
        InputWriter.WriteLine(Space(24) + "Pelvera NTFS Security Management Suite" + Space(1))
        InputWriter.WriteLine("-----------------------------------------------------------------------------------------------------------")
        InputWriter.WriteLine(mGlob.CopyRight)
        InputWriter.WriteLine("-----------------------------------------------------------------------------------------------------------")
        InputWriter.WriteLine("Current Computer   : " + Environ("COMPUTERNAME"))
        InputWriter.WriteLine("Operating System : " + My.Computer.Info.OSFullName)
        InputWriter.WriteLine("-----------------------------------------------------------------------------------------------------------")

    End Sub

#End Region

#Region "Database profile handling"

    ''' <summary>
    ''' Guarantees the settings file exists before CreateDatabaseXMLFile calls ReadXml, which would
    ''' otherwise throw on a missing file and leave nothing written; the optional parameters are
    ''' passed through in the order CreateDatabaseXMLFile declares them, with DatabaseOption moved
    ''' to third position.
    ''' </summary>
    Public Sub CheckandCreateDatabaseSettings(ByVal SettingsFileName As String, ByVal Database As String, Optional ByVal IsWindows As Boolean = False, Optional ByVal SQLServerName As String = "", Optional ByVal SQLServerUserName As String = "", Optional ByVal EnumSettings As Integer = 0, Optional ByVal DatabaseOption As Boolean = True, Optional ByVal LastlogonDateFilter As Integer = 30, Optional ByVal IncludeLastlogonFilterDate As Boolean = True, Optional ByVal ShowModules As String = "ShowAll", Optional ByVal IsADDomainControllers As Boolean = False, Optional ByVal IsADServers As Boolean = True, Optional ByVal IsADWorkstations As Boolean = False, Optional ByVal blnOptionFromNewDialog As Boolean = False)

        Dim dsDatabaseProfile As DataSet = New DataSet(DATABASE_PROFILE)

        Try
            If File.Exists(SettingsFileName) = False Then

                ' An empty DataSet serialises to just its root element, so the file reads back
                ' with no tables and CreateDatabaseXMLFile takes its create branch.
                dsDatabaseProfile.WriteXml(SettingsFileName)

            End If

            CreateDatabaseXMLFile(SettingsFileName, Database, DatabaseOption, IsWindows, SQLServerName, SQLServerUserName, EnumSettings, LastlogonDateFilter, IncludeLastlogonFilterDate, ShowModules, IsADDomainControllers, IsADServers, IsADWorkstations, blnOptionFromNewDialog)

        Catch ex As Exception

            ' Inside a Catch block VB fills the Err object from the caught exception, so its
            ' number and description reach the shared log and the caller gets no exception.
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Common-mGlob", "CheckandCreateDatabaseSettings")

        Finally

            dsDatabaseProfile = Nothing

        End Try

    End Sub

    ''' <summary>
    ''' Chooses one of three paths after loading the file: with no table it builds a fresh
    ''' twelve-column table with one row; from the new-options dialog it patches the enumeration
    ''' mode and the three AD flags in the existing first row; otherwise it clears all rows, appends
    ''' any columns an older file lacks, and writes one new row with every value. In each case the
    ''' result is written back over FilePath.
    ''' </summary>
    Public Sub CreateDatabaseXMLFile(ByVal FilePath As String, ByVal Database As String, ByVal DatabaseOption As Boolean, Optional ByVal IsWindows As Boolean = False, Optional ByVal SQLServerName As String = Nothing, Optional ByVal SQLServerUserName As String = Nothing, Optional ByVal EnumSettings As Integer = 0, Optional ByVal LastlogonDateFilter As Integer = 30, Optional ByVal IncludeLastlogonFilterDate As Boolean = True, Optional ByVal ShowModules As String = "ShowAll", Optional ByVal IsADDomainControllers As Boolean = False, Optional ByVal IsADServers As Boolean = True, Optional ByVal IsADWorkstations As Boolean = False, Optional ByVal blnOptionFromNewDialog As Boolean = False)


        Dim DSDatabaseProfile As DataSet = New DataSet(DATABASE_PROFILE)
        Dim DTDatabaseProfile As DataTable

        Dim DRDatabaseProfile As DataRow

        Try

            ' Throws if FilePath does not exist; the Catch below then logs the error and the file
            ' is never written.
            DSDatabaseProfile.ReadXml(FilePath)

            ' Columns added by name alone are typed as String, so booleans and integers are stored
            ' as text, for example True as "True" and 30 as "30".
            If DSDatabaseProfile.Tables.Count <= 0 Then

                'Create connection settings table'
                DTDatabaseProfile = New DataTable("Database Details")
                DTDatabaseProfile.Columns.Add("DATABASE")
                DTDatabaseProfile.Columns.Add("Iswindows")
                DTDatabaseProfile.Columns.Add("SQLServerName")
                DTDatabaseProfile.Columns.Add("SQLServerUserName")
                DTDatabaseProfile.Columns.Add("EnumMode")
                DTDatabaseProfile.Columns.Add("IsSingleDatabaseSupported")
                DTDatabaseProfile.Columns.Add("LastlogonFilterDate")
                DTDatabaseProfile.Columns.Add("IncludeLastlogonFilterDate")
                DTDatabaseProfile.Columns.Add("ShowModules")
                DTDatabaseProfile.Columns.Add("IsADDomainControllers")
                DTDatabaseProfile.Columns.Add("IsADServers")
                DTDatabaseProfile.Columns.Add("IsADWorkstations")

                ' Values are assigned by ordinal, so positions 0 to 11 must match the order of the
                ' Columns.Add calls above.
                DRDatabaseProfile = DTDatabaseProfile.NewRow()

                'Database connection setting'
                DRDatabaseProfile(0) = Database
                DRDatabaseProfile(1) = IsWindows
                DRDatabaseProfile(2) = SQLServerName
                DRDatabaseProfile(3) = SQLServerUserName
                DRDatabaseProfile(4) = EnumSettings
                DRDatabaseProfile(5) = DatabaseOption
                DRDatabaseProfile(6) = LastlogonDateFilter
                DRDatabaseProfile(7) = IncludeLastlogonFilterDate
                DRDatabaseProfile(8) = ShowModules
                DRDatabaseProfile(9) = IsADDomainControllers
                DRDatabaseProfile(10) = IsADServers
                DRDatabaseProfile(11) = IsADWorkstations

                DTDatabaseProfile.Rows.Add(DRDatabaseProfile)
                DRDatabaseProfile = Nothing

                ' A DataSet loaded from an empty file has no tables, so the new table is always
                ' added here.
                If DSDatabaseProfile.Tables.Contains(DTDatabaseProfile.TableName) = False Then

                    DSDatabaseProfile.Tables.Add(DTDatabaseProfile)

                End If


                DTDatabaseProfile = Nothing


            Else

                ' Only the enumeration mode (ordinal 4) and the AD flags (ordinals 9 to 11) change
                ' on this path; database and server fields keep the values read from the file.
                ' Rows(0) must exist, so a table with no rows throws, the error is logged and the
                ' file is left as it was.
                If blnOptionFromNewDialog Then

                    ' Missing AD columns are appended at the end of the table; the ordinals 9 to
                    ' 11 below assume the earlier nine columns are already present so that these
                    ' three land in those positions.
                    If Not DSDatabaseProfile.Tables(0).Columns.Contains("IsADDomainControllers") Then
                        DSDatabaseProfile.Tables(0).Columns.Add("IsADDomainControllers")
                    End If

                    If Not DSDatabaseProfile.Tables(0).Columns.Contains("IsADServers") Then
                        DSDatabaseProfile.Tables(0).Columns.Add("IsADServers")
                    End If

                    If Not DSDatabaseProfile.Tables(0).Columns.Contains("IsADWorkstations") Then
                        DSDatabaseProfile.Tables(0).Columns.Add("IsADWorkstations")
                    End If

                    DSDatabaseProfile.Tables(0).Rows(0)(4) = EnumSettings
                    DSDatabaseProfile.Tables(0).Rows(0)(9) = IsADDomainControllers
                    DSDatabaseProfile.Tables(0).Rows(0)(10) = IsADServers
                    DSDatabaseProfile.Tables(0).Rows(0)(11) = IsADWorkstations

                Else


                    'Condition added to handle the database profile settings file stored with the version 1.0'
                    'The below implementation is for the version 2.0 application'
                    DSDatabaseProfile.Tables(0).Rows.Clear()

                    ' Rows were just cleared, so the file always ends with exactly one row. A
                    ' table of nine or fewer columns gets any missing ones appended by name; for
                    ' example, a file with only the first five columns gains seven, reaching
                    ' twelve so that ordinals 5 to 11 line up with the assignments below.
                    If DSDatabaseProfile.Tables(0).Columns.Count <= 9 Then

                        If DSDatabaseProfile.Tables(0).Columns.Contains("IsSingleDatabaseSupported") = False Then
                            DSDatabaseProfile.Tables(0).Columns.Add("IsSingleDatabaseSupported")
                        End If

                        If DSDatabaseProfile.Tables(0).Columns.Contains("LastlogonFilterDate") = False Then
                            DSDatabaseProfile.Tables(0).Columns.Add("LastlogonFilterDate")
                        End If

                        If DSDatabaseProfile.Tables(0).Columns.Contains("IncludeLastlogonFilterDate") = False Then
                            DSDatabaseProfile.Tables(0).Columns.Add("IncludeLastlogonFilterDate")
                        End If

                        If DSDatabaseProfile.Tables(0).Columns.Contains("ShowModules") = False Then
                            DSDatabaseProfile.Tables(0).Columns.Add("ShowModules")
                        End If
                        If DSDatabaseProfile.Tables(0).Columns.Contains("IsADDomainControllers") = False Then
                            DSDatabaseProfile.Tables(0).Columns.Add("IsADDomainControllers")
                        End If
                        If DSDatabaseProfile.Tables(0).Columns.Contains("IsADServers") = False Then
                            DSDatabaseProfile.Tables(0).Columns.Add("IsADServers")
                        End If
                        If DSDatabaseProfile.Tables(0).Columns.Contains("IsADWorkstations") = False Then
                            DSDatabaseProfile.Tables(0).Columns.Add("IsADWorkstations")
                        End If
                    End If


                    ' NewRow uses the table schema as it stands after the appends, so all twelve
                    ' ordinals are valid here.
                    DRDatabaseProfile = DSDatabaseProfile.Tables(0).NewRow()

                    'Database connection setting'
                    DRDatabaseProfile(0) = Database
                    DRDatabaseProfile(1) = IsWindows
                    DRDatabaseProfile(2) = SQLServerName
                    DRDatabaseProfile(3) = SQLServerUserName
                    DRDatabaseProfile(4) = EnumSettings
                    DRDatabaseProfile(5) = DatabaseOption
                    DRDatabaseProfile(6) = LastlogonDateFilter
                    DRDatabaseProfile(7) = IncludeLastlogonFilterDate
                    DRDatabaseProfile(8) = ShowModules
                    DRDatabaseProfile(9) = IsADDomainControllers
                    DRDatabaseProfile(10) = IsADServers
                    DRDatabaseProfile(11) = IsADWorkstations

                    DSDatabaseProfile.Tables(0).Rows.Add(DRDatabaseProfile)
                    DRDatabaseProfile = Nothing

                End If
            End If

            ' AcceptChanges commits the row states, then WriteXml replaces the file with the whole
            ' DataSet; no schema is written, so column types come back as strings on the next
            ' read.
            DSDatabaseProfile.AcceptChanges()
            DSDatabaseProfile.WriteXml(FilePath)

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Common-mGlob", "CreateDatabaseXMLFile")
        Finally
            DSDatabaseProfile = Nothing
        End Try

    End Sub

#End Region

#Region "Task Configration Log Report"

    ''' <summary>
    ''' Appends one timestamped error line to the task configuration log, calling InitTaskConfigLog
    ''' first so a new file starts with its banner. FF is taken before that call, but
    ''' InitTaskConfigLog closes its own file number before returning, so the number is free again
    ''' when FileOpen uses it below.
    ''' </summary>
    Sub WriteToTaskConfigLog(ByVal aErrorNumber As Integer, ByVal aErrorMessage As String, ByVal aObjectName As String, ByVal aFunctionName As String)

        On Error GoTo PROC_ERR

        Dim FF As Short = FreeFile()

        InitTaskConfigLog()

        FileOpen(FF, CurrentPath("PelveraNTFSSecurityManagementSuiteTaskConfigLog.Log", True), OpenMode.Append)

        Dim Size As Short = 90 - Len(aObjectName & "-" & aFunctionName)

        ' Print writes without ending the line. The "0#" format pads to two digits, so month 3
        ' prints as "03", and Hour returns 0 to 23, giving a 24-hour time.
        Print(FF, Format(Month(Now), "0#") & "-" & Format(DateAndTime.Day(Now), "0#") & "-" & Format(Year(Now), "####"))
        Print(FF, " " & Format(Hour(Now), "0#") & ":" & Format(Minute(Now), "0#") & ":" & Format(Second(Now), "0#"))
        ' PrintLine ends the entry: three spaces, the object and function names joined by a dash,
        ' then the error number and message separated by tabs.
        PrintLine(FF, Space(3) & aObjectName & "-" & aFunctionName & vbTab & aErrorNumber & vbTab & aErrorMessage)


PROC_EXIT:

        ' Any error above jumps to PROC_ERR, which resumes here so the file number is closed; the
        ' failure itself is not reported anywhere.
        If FF <> 0 Then FileClose(FF)
        Exit Sub

PROC_ERR:
        Resume PROC_EXIT

    End Sub

    ' If the Log File Not Exists Then Create log'
    Sub InitTaskConfigLog()
        ' Every failing statement is skipped silently, so a failed open also causes the PrintLine
        ' and FileClose calls that follow to fail and be skipped.
        On Error Resume Next

        Dim dbExists As Boolean
        Dim dbLeng As Short

        dbLeng = FreeFile()

        ' Dir returns an empty name when no file matches, so dbExists is True only when the log
        ' does not exist yet, and the banner is written just once, to a new file.
        dbExists = (Len(Dir(CurrentPath("PelveraNTFSSecurityManagementSuiteTaskConfigLog.Log", True))) = 0)

        FileOpen(dbLeng, CurrentPath("PelveraNTFSSecurityManagementSuiteTaskConfigLog.Log", True), OpenMode.Append)

        If dbExists = True Then
            PrintLine(dbLeng, Space((24)) & "Pelvera NTFS Security Management Suite" & Space(1))
            PrintLine(dbLeng, "-----------------------------------------------------------------------------------------------------------")
            PrintLine(dbLeng, CopyRight)
            PrintLine(dbLeng, "-----------------------------------------------------------------------------------------------------------")
            PrintLine(dbLeng, "Current Computer   : " & Environ("COMPUTERNAME"))
            PrintLine(dbLeng, "Operating System : " & My.Computer.Info.OSFullName)
            PrintLine(dbLeng, "-----------------------------------------------------------------------------------------------------------")
        End If

        FileClose(dbLeng)
    End Sub

#End Region

#Region "Task configration file handling"

    ''' <summary>
    ''' Same pattern as CheckandCreateDatabaseSettings: it creates an empty file if none exists so
    ''' that CreateTaskXMLFile can read it without failing.
    ''' </summary>
    Public Sub CheckandCreateTaskSettings(ByVal SettingsFileName As String, ByVal TaskName As String, ByVal BackEnd As String, ByVal IsSingleDB As Boolean)

        Dim dsDatabaseProfile As DataSet = New DataSet(SCHEDULE_PROFILE)

        Try
            If File.Exists(SettingsFileName) = False Then

                dsDatabaseProfile.WriteXml(SettingsFileName)
            End If

            CreateTaskXMLFile(SettingsFileName, TaskName, BackEnd, IsSingleDB)

        Catch ex As Exception

            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Common-mGlob", "CheckandCreateTaskSettings")
        Finally

            dsDatabaseProfile = Nothing

        End Try

    End Sub


    ''' <summary>
    ''' Inserts or updates the row for TaskName, keeping other tasks untouched. For example, if the
    ''' file already holds a row keyed "Nightly", that row's BackEnd and single-database flag are
    ''' overwritten; any other name adds a new row.
    ''' </summary>
    Public Sub CreateTaskXMLFile(ByVal FilePath As String, ByVal TaskName As String, ByVal BackEnd As String, ByVal IsSingleDb As Boolean)

        Dim DSTaskProfile As DataSet = New DataSet(SCHEDULE_PROFILE)
        Dim DTTaskProfile As DataTable

        Dim DRTaskProfile As DataRow

        Try

            DSTaskProfile.ReadXml(FilePath)

            If DSTaskProfile.Tables.Count <= 0 Then
                'Create connection settings table'
                DTTaskProfile = New DataTable("Database Details")
                DTTaskProfile.Columns.Add("TaskName")
                DTTaskProfile.Columns.Add("BackEnd")
                DTTaskProfile.Columns.Add("IsSingleDatabaseSupported")
                ' The key makes TaskName unique within the new table; it is not stored in the XML,
                ' which is why the else branch sets it again after every read.
                DTTaskProfile.PrimaryKey = {DTTaskProfile.Columns("TaskName")}

                DRTaskProfile = DTTaskProfile.NewRow()

                'Database connection setting'
                DRTaskProfile(0) = TaskName
                DRTaskProfile(1) = BackEnd
                DRTaskProfile(2) = IsSingleDb

                DTTaskProfile.Rows.Add(DRTaskProfile)
                DRTaskProfile = Nothing

                If DSTaskProfile.Tables.Contains(DTTaskProfile.TableName) = False Then

                    DSTaskProfile.Tables.Add(DTTaskProfile)

                End If

                DTTaskProfile = Nothing

            Else
                ' Rows.Find needs a primary key and throws without one. Setting the key also fails
                ' if the file holds duplicate or empty task names, in which case the error is
                ' logged and the file is not rewritten.
                DSTaskProfile.Tables(0).PrimaryKey = {DSTaskProfile.Tables(0).Columns("TaskName")}
                DRTaskProfile = DSTaskProfile.Tables(0).Rows.Find(TaskName)

                ' Files with only the TaskName and BackEnd columns gain the third column here, so
                ' that ordinal 2 is valid in both branches below; a row already found stays valid
                ' after the column is added.
                If DSTaskProfile.Tables(0).Columns.Count <= 2 Then
                    DSTaskProfile.Tables(0).Columns.Add("IsSingleDatabaseSupported")
                End If

                ' Find returns Nothing when no row has this task name, which sends control to the
                ' insert branch.
                If Not (DRTaskProfile Is Nothing) Then
                    'Database connection setting'
                    DRTaskProfile(0) = TaskName
                    DRTaskProfile(1) = BackEnd
                    DRTaskProfile(2) = IsSingleDb

                Else
                    DRTaskProfile = DSTaskProfile.Tables(0).NewRow()
                    'Database connection setting'
                    DRTaskProfile(0) = TaskName
                    DRTaskProfile(1) = BackEnd
                    DRTaskProfile(2) = IsSingleDb

                    DSTaskProfile.Tables(0).Rows.Add(DRTaskProfile)
                End If


                DRTaskProfile = Nothing

            End If

            DSTaskProfile.AcceptChanges()
            DSTaskProfile.WriteXml(FilePath)

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Common-mGlob", "CreateTaskXMLFile")



        Finally
            DSTaskProfile = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Deletes the row keyed by TaskName and rewrites the file. When the name is absent, Find
    ''' returns Nothing, IndexOf gives -1, nothing is removed, and the unchanged rows are still
    ''' written back. A missing file makes ReadXml throw, which is logged.
    ''' </summary>
    Public Sub RemoveFromTaskXML(ByVal FilePath As String, ByVal TaskName As String)
        Dim DSTaskProfile As DataSet = New DataSet(SCHEDULE_PROFILE)
        Dim index As Integer
        Try
            DSTaskProfile.ReadXml(FilePath)
            If DSTaskProfile.Tables.Count > 0 Then
                ' The key has to be set again after each read because the XML holds no schema;
                ' Find depends on it.
                DSTaskProfile.Tables(0).PrimaryKey = {DSTaskProfile.Tables(0).Columns("TaskName")}
                index = 0
                index = DSTaskProfile.Tables(0).Rows.IndexOf(DSTaskProfile.Tables(0).Rows.Find(TaskName))
                If index > -1 Then
                    ' RemoveAt takes the row out of the collection entirely rather than marking it
                    ' deleted, so WriteXml no longer outputs it.
                    DSTaskProfile.Tables(0).Rows.RemoveAt(index)
                End If
                DSTaskProfile.Tables(0).AcceptChanges()
                DSTaskProfile.WriteXml(FilePath)
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Common-mGlob", "RemoveFromTaskXML")
        End Try
    End Sub
#End Region

#Region "Common functions added for Custom Report"
    ''' <summary>
    ''' Returns True when the "Folder Path" column value contains any listed item, and also passes
    ''' the result out through highlightitem. Any other column name gives False without scanning.
    ''' Contains is case-sensitive. The item "Access is denied" also matches on the shorter text "is
    ''' denied", so "Access to the path is denied" is highlighted. With no As clause, the return
    ''' type is Object holding a Boolean.
    ''' </summary>
    Public Function IsListContaningItem(ByVal Input As String, ByVal ItemsList As List(Of String), ByVal columnname As String, ByRef highlightitem As Boolean)
        Dim blnhighlightItem As Boolean = False
        Try
            If String.Equals(columnname, "Folder Path", StringComparison.InvariantCultureIgnoreCase) Then
                For Each item As String In ItemsList
                    If item = "Access is denied" AndAlso Input.Contains("is denied") Then
                        blnhighlightItem = True
                        Exit For
                    End If
                    If Input.Contains(item) Then
                        blnhighlightItem = True
                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception
            ' A Nothing Input or list lands here; the result stays False and is still copied to
            ' highlightitem below.
            WriteToLog(Err.Number, Err.Description, "CustomHtml export", "IsListContaningItem")
        End Try
        highlightitem = blnhighlightItem
        Return blnhighlightItem
    End Function

    ''' <summary>
    ''' Applies the same substring test to the "Inherited" and "Security" columns. The item "Blocked
    ''' Inheritance" matches any value containing a case-sensitive "No", so both "No" and "None"
    ''' count.
    ''' </summary>
    Public Function IsListContaningPermissioons(ByVal Input As String, ByVal ItemsList As List(Of String), ByVal Columnname As String, ByRef highlightitem As Boolean)
        Dim blnhighlightItem As Boolean = False
        Try
            If String.Equals(Columnname, "Inherited", StringComparison.InvariantCultureIgnoreCase) Or String.Equals(Columnname, "Security", StringComparison.InvariantCultureIgnoreCase) Then
                For Each item As String In ItemsList
                    If item = "Blocked Inheritance" AndAlso Input.Contains("No") Then
                        blnhighlightItem = True
                        Exit For
                    End If
                    If Input.Contains(item) Then
                        blnhighlightItem = True
                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "CustomHtml export", "IsListContaningItem")
        End Try
        highlightitem = blnhighlightItem
        Return blnhighlightItem
    End Function


    ''' <summary>
    ''' Uses the Select Case True pattern, so the first Case whose expression is True wins and order
    ''' sets priority: errors outrank everything else. For example, (False, True, True) gives the
    ''' permissions-or-account text, while (True, True, False) gives the errors text. The final case
    ''' covers the only combination the earlier ones miss, all three False, which returns an empty
    ''' string.
    ''' </summary>
    Public Function GetHighlightcomments(ByVal IsErrorhighlighted As Boolean, ByVal IsPermissionsHighlighted As Boolean, ByVal IsAccountHighlighted As Boolean) As String
        Dim Get_str_ As String = Nothing, blncheckvalue As Boolean = True
        Try
            Select Case blncheckvalue
                Case IsErrorhighlighted
                    Get_str_ = "Highlighted because of Errors"
                Case IsPermissionsHighlighted And IsAccountHighlighted
                    Get_str_ = "Highlighted because of Permissions or Account status"
                Case IsPermissionsHighlighted And Not IsAccountHighlighted
                    Get_str_ = "Highlighted because of Permissions"
                Case Not IsPermissionsHighlighted And IsAccountHighlighted
                    Get_str_ = "Highlighted because of Accounts"
                Case Not IsErrorhighlighted And Not IsPermissionsHighlighted And Not IsAccountHighlighted
                    Get_str_ = ""
            End Select
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "CustomHtml export", "GetHighlightcomments")
        End Try
        Return Get_str_
    End Function


    ''' <summary>
    ''' Each recognised list item, compared without regard to case, maps to a shorter keyword
    ''' searched case-sensitively in the "Account Type" value; for example, the item "expired
    ''' accounts" with the value "Expired" gives True. Unrecognised items are skipped.
    ''' </summary>
    Public Function IsListContaningselectedAccounts(ByVal Input As String, ByVal ItemsList As List(Of String), ByVal Columnname As String, ByRef highlightitem As Boolean)
        Dim blnhighlightItem As Boolean = False
        Try
            If String.Equals(Columnname, "Account Type", StringComparison.InvariantCultureIgnoreCase) Then
                For Each item As String In ItemsList
                    If String.Equals(item, "Unknown Accounts", StringComparison.InvariantCultureIgnoreCase) Then
                        If Input.Contains("Unknown") Then
                            blnhighlightItem = True
                            Exit For
                        End If
                    ElseIf String.Equals(item, "Expired Accounts", StringComparison.InvariantCultureIgnoreCase) Then
                        If Input.Contains("Expired") Then
                            blnhighlightItem = True
                            Exit For
                        End If
                    ElseIf String.Equals(item, "Disabled Accounts", StringComparison.InvariantCultureIgnoreCase) Then
                        If Input.Contains("Disabled") Then
                            blnhighlightItem = True
                            Exit For
                        End If
                    ElseIf String.Equals(item, "Well Known Sid", StringComparison.InvariantCultureIgnoreCase) Then
                        If Input.Contains("Well") Then
                            blnhighlightItem = True
                            Exit For
                        End If
                    End If

                Next
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "CustomHtml export", "IsListContaningItem")
        End Try
        highlightitem = blnhighlightItem
        Return blnhighlightItem
    End Function

#End Region

#Region "Task option: Modifier"

    ''' <summary>
    ''' Writes the activity log banner only when Activitylog.log does not yet exist, using the same
    ''' Dir-based test as InitTaskConfigLog, but reports failures through WriteToLog instead of
    ''' skipping them.
    ''' </summary>
    Sub InitModifierLog()

        Dim dbExists As Boolean
        Dim dbLeng As Short

        Try

            dbLeng = FreeFile()

            dbExists = (Len(Dir(CurrentPath("Activitylog.log", True))) = 0)

            FileOpen(dbLeng, CurrentPath("Activitylog.log", True), OpenMode.Append)

            If dbExists = True Then
                PrintLine(dbLeng, Space((24)) & "Pelvera NTFS Security Management Suite" & Space(1) & "Activitylog")
                PrintLine(dbLeng, "-----------------------------------------------------------------------------------------------------------")
                PrintLine(dbLeng, CopyRight)
                PrintLine(dbLeng, "-----------------------------------------------------------------------------------------------------------")
                PrintLine(dbLeng, "Current Computer   : " & Environ("COMPUTERNAME"))
                PrintLine(dbLeng, "Operating System : " & My.Computer.Info.OSFullName)
                PrintLine(dbLeng, "-----------------------------------------------------------------------------------------------------------")
            End If

            FileClose(dbLeng)


        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Common-mGlob", "InitModifierLog")
        End Try

    End Sub

    ''' <summary>
    ''' Appends a status block to the activity log after InitModifierLog has made sure the banner
    ''' exists. On success it lists any messages supplied; otherwise it prints an "Errors:" heading
    ''' even if the list is empty. A Nothing list throws at its first use, and PROC_ERR then closes
    ''' the file after the lines already printed.
    ''' </summary>
    Sub TaskStatusReport(ByVal IsErrorFreeStatus As Boolean, ByVal ErrorDescription As List(Of String))

        On Error GoTo PROC_ERR

        Dim FF As Short = FreeFile()

        Dim strError As String

        InitModifierLog()

        FileOpen(FF, CurrentPath("Activitylog.log", True), OpenMode.Append)

        If IsErrorFreeStatus = True Then
            PrintLine(FF, "Task Status: ")
            PrintLine(FF, Space(2) & "Task Completed Successfully. ")
            ' Count is converted to Boolean, so any nonzero count counts as True and the messages
            ' are listed.
            If ErrorDescription.Count Then
                For Each ErrorString As String In ErrorDescription
                    PrintLine(FF, Space(2) & ErrorString)
                Next
            End If
        Else
            PrintLine(FF, "Task Status: ")
            PrintLine(FF, Space(2) & "Task completed with the following errors.")
            PrintLine(FF, "Errors: ")
            For Each strError In ErrorDescription
                PrintLine(FF, Space(2) & strError)
            Next
        End If

PROC_EXIT:
        ' Errors resume here through PROC_ERR, so the file number is closed whether or not every
        ' line was written.
        If FF <> 0 Then FileClose(FF)
        Exit Sub

PROC_ERR:
        Resume PROC_EXIT

    End Sub

#End Region

End Module
