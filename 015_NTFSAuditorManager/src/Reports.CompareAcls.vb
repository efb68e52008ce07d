' Builds the two compare-ACL share reports by gathering per-share options from the report database
' and passing them to a BuiltinReports object. Both methods follow the same path. On interactive
' runs they first clear earlier results. They then read the folder-wide options and, for each
' non-blank share in Param, read its stored levels and status, may ask whether to refresh a
' canceled collection, and append its settings to seven parallel arrays. When at least one share
' is kept, the tables are checked, a BuiltinReports instance is configured with interactive or
' export controls, and the report matching Report_Name runs. The Access or SQL back end selects
' the database names and clearing routines.
Imports NTFSSecurityManagementSuiteCommon
Imports NTFSAuditorDataCom

Partial Public Class Reports

    ''' <summary>
    ''' Connection manager handed to each BuiltinReports instance as its ConnectionMGRObject; these
    ''' methods only read it.
    ''' </summary>
    Private mObjConnection As ConnectionManager

#Region "Permissions Settings"

    ''' <summary>
    ''' Gathers per-share settings from Param and, only when Report_Name is Report258, runs the
    ''' export variant, which also receives Folders. A WindowID above zero enables the refresh
    ''' prompt. Any nonzero WindowID selects the interactive controls. Inter requests clearing of
    ''' earlier results first.
    ''' </summary>
    Private Sub GetSharePermissionsForCompareACLsExportReport(ByRef Report_Name As String, ByRef WindowID As Integer, ByRef Inter As Boolean, ByRef Target As ObjectTypeEnum, Optional ByRef Param As Object = Nothing, Optional ByRef Folders As String = Nothing)

        Dim IncludeDisabledObjects, IsSubfolder, IsEnumerateGroup, IncludeInheritance, IsExcludeInheritance, IsIncludeSubFolder As Boolean
        Dim EImpAll As DialogResult
        Dim SubFolderLevel As Short
        Dim ReportStatus As String
        Dim xx, yy, TableCreate, TableIndex As Short
        Dim lstSelectedFolders, lstExcludeFolders, lstNestedGroups As List(Of String)
        Dim oBuiltinReport As BuiltinReports
        Dim SearchText, Search_All_Text, Gstr_FilterData As Object
        Dim SID, Backend, TrusteeName As String
        Dim ReportTable() As String
        Dim SelectedFolder As String
        ' The arrays from here to IsEnumerateMember are parallel. Index i in each holds the values
        ' for the i-th kept share. They start as Nothing and grow only through ReDim Preserve in
        ' the loop below.
        Dim tblCopy() As Object = Nothing
        Dim Exclude_Folder() As Object = Nothing
        Dim Selected_Country() As Object = Nothing
        Dim Exclude_Country() As Object = Nothing
        Dim EnumerateMember() As Object = Nothing
        Dim Nested_Country() As Object = Nothing
        Dim IsNestedGroup() As Object
        Dim IsEnumerateMember() As Object = Nothing
        lstExcludeFolders = Nothing
        lstSelectedFolders = Nothing
        lstNestedGroups = Nothing
        SelectedFolder = String.Empty
        ReportStatus = String.Empty
        SID = String.Empty
        IsNestedGroup = Nothing
        SearchText = Nothing
        Search_All_Text = Nothing
        Gstr_FilterData = Nothing

        With objDataHandler
            ' Resets the shared grid's columns before new report data is produced.
            .GGrid.ColumnCount = 0
            Backend = .DbName("Enumerator")

            ' Only interactive runs clear old results. The clearing calls repeat for every
            ' non-blank share and every entry in Tables, so 3 shares and 2 tables make 12 Zap
            ' calls in all.
            If Inter Then
                If ADConnectionManager.BackEndDatabase = backendDatabase.MSAccess Then
                    If Not IsNothing(Param) And IsArray(Param) Then
                        For xx = 0 To UBound(Param)
                            If Trim(Param(xx)) <> "" Then
                                For TableIndex = 0 To UBound(Tables)
                                    Call Zap(Tables(TableIndex), .DbName(), "")
                                    Call Zap("tblStatus", .DbName(), "ReportName = " & Quotes(Report_Name))
                                Next TableIndex
                            End If
                        Next xx
                    End If
                Else
                    ' The SQL path targets the database from GetSQLDBName. The status table name
                    ' is assembled in brackets from the tables prefix, the current timestamp and
                    ' tblStatus.
                    If Not IsNothing(Param) And IsArray(Param) Then
                        For xx = 0 To UBound(Param)
                            If Trim(Param(xx)) <> "" Then
                                For TableIndex = 0 To UBound(Tables)
                                    Call ZapSQLTable(Tables(TableIndex), ADConnectionManager.GetSQLDBName(), "")
                                    Call ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTimeStamp & "tblStatus]", ADConnectionManager.GetSQLDBName(), "ReportName = " & Quotes(Report_Name))
                                Next TableIndex
                            End If
                        Next xx

                    End If
                End If
            End If

            TableCreate = 0
            yy = 0
            ' Without an array in Param, TableCreate stays 0 and the method ends without
            ' configuring or running a report.
            If Not IsNothing(Param) And IsArray(Param) Then
                ' Folder-wide options are read once per call. IIf evaluates both DbName and
                ' SingleSQLDbName before choosing by back end.
                Call GetFolderOptionsForSharedFolder(IIf(ADConnectionManager.BackEndDatabase = backendDatabase.MSAccess, .DbName(), .SingleSQLDbName()), Report_Name, IsExcludeInheritance, IsIncludeSubFolder)
                For xx = 0 To UBound(Param)
                    If Trim(Param(xx)) <> "" Then
                        ' The variables passed here are what the lines below store for this share,
                        ' so after this call they must hold this share's values rather than the
                        ' previous share's.
                        Call GetCompareFolderLevels(Param(xx), IIf(ADConnectionManager.BackEndDatabase = backendDatabase.MSAccess, .DbName(), .SingleSQLDbName()), Report_Name, IsSubfolder, IncludeInheritance, IncludeDisabledObjects, IsEnumerateGroup, SubFolderLevel, SelectedFolder, SID)
                        ' Status lookup key built by joining the share and its settings with
                        ' pipes. For example, share Data with True, False, False, True, level 2
                        ' and folder D:\Data gives Data|True|False|False|True|2|D:\Data.
                        TrusteeName = Param(xx) & "|" & IsSubfolder & "|" & IncludeInheritance & "|" & IncludeDisabledObjects & "|" & IsEnumerateGroup & "|" & SubFolderLevel & "|" & SelectedFolder
                        Call GetBuiltinReportStatus(TrusteeName, Report_Name, IIf(ADConnectionManager.BackEndDatabase = backendDatabase.MSAccess, .DbName(), .SingleSQLDbName()), ReportStatus, objDataHandler.Gstr_TableTimeStamp)
                        ' Only a status of C combined with a positive WindowID prompts. EImpAll
                        ' keeps its last answer across later shares, so after one Yes the
                        ' following shares are kept without another prompt unless they also show
                        ' C.
                        If ReportStatus = "C" And WindowID > 0 Then
                            EImpAll = MessageBox.Show("The previous data collection was canceled." & vbNewLine & "Do you want to refresh data ?", mVariables.GStr_MsgCap, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                        End If
                        ' Yes and No only matter when WindowID > 0. With WindowID 0 or below,
                        ' no prompt is shown and every share is kept.
                        If EImpAll = DialogResult.Yes And WindowID > 0 Then
                            ' Appends at index TableCreate-1. ReDim Preserve to upper bound
                            ' TableCreate leaves one trailing empty slot, so after two shares each
                            ' array has three slots with indices 0 and 1 filled.
                            TableCreate = TableCreate + 1
                            ReDim Preserve tblCopy(TableCreate)
                            tblCopy(TableCreate - 1) = Param(xx)
                            ReDim Preserve Selected_Country(TableCreate)
                            ' The mapping is fixed. Selected_Country gets IsSubfolder,
                            ' Exclude_Country gets IncludeInheritance, EnumerateMember gets
                            ' IncludeDisabledObjects, Nested_Country gets IsEnumerateGroup,
                            ' IsEnumerateMember gets SubFolderLevel and IsNestedGroup gets the
                            ' SID. BuiltinReports receives them in that argument order.
                            Selected_Country(TableCreate - 1) = IsSubfolder
                            ReDim Preserve Exclude_Country(TableCreate)
                            Exclude_Country(TableCreate - 1) = IncludeInheritance
                            ReDim Preserve EnumerateMember(TableCreate)
                            EnumerateMember(TableCreate - 1) = IncludeDisabledObjects
                            ReDim Preserve Nested_Country(TableCreate)
                            Nested_Country(TableCreate - 1) = IsEnumerateGroup
                            ReDim Preserve IsEnumerateMember(TableCreate)
                            IsEnumerateMember(TableCreate - 1) = SubFolderLevel
                            ReDim Preserve IsNestedGroup(TableCreate)
                            IsNestedGroup(TableCreate - 1) = SID
                        ElseIf EImpAll = DialogResult.No And WindowID > 0 Then
                            ' Declining abandons the whole call, including shares already
                            ' appended, so no report runs.
                            GoTo Crowbar
                        Else
                            ' Reached while EImpAll is still DialogResult.None, so every share
                            ' lands here until some prompt is answered. The append matches the Yes
                            ' branch exactly.
                            TableCreate = TableCreate + 1
                            ReDim Preserve tblCopy(TableCreate)
                            tblCopy(TableCreate - 1) = Param(xx)
                            ReDim Preserve Selected_Country(TableCreate)
                            Selected_Country(TableCreate - 1) = IsSubfolder
                            ReDim Preserve Exclude_Country(TableCreate)
                            Exclude_Country(TableCreate - 1) = IncludeInheritance
                            ReDim Preserve EnumerateMember(TableCreate)
                            EnumerateMember(TableCreate - 1) = IncludeDisabledObjects
                            ReDim Preserve Nested_Country(TableCreate)
                            Nested_Country(TableCreate - 1) = IsEnumerateGroup
                            ReDim Preserve IsEnumerateMember(TableCreate)
                            IsEnumerateMember(TableCreate - 1) = SubFolderLevel
                            ReDim Preserve IsNestedGroup(TableCreate)
                            IsNestedGroup(TableCreate - 1) = SID
                        End If
                    End If
                Next xx
            End If

            ' Configuration and the report call happen only if at least one share was kept.
            If TableCreate > 0 Then
                ' ReportTable is a copy of Tables. Its entries 0 and 1 are passed as the report's
                ' two tables, so Tables must hold at least two names.
                ReportTable = Tables.Clone
                ' The resource database or SQL tables are checked before BuiltinReports starts
                ' writing.
                If ADConnectionManager.BackEndDatabase = backendDatabase.MSAccess Then .CheckDb(.GStr_Resource) Else .CheckSQLDBTables(.GStr_Resource)
                oBuiltinReport = New BuiltinReports
                oBuiltinReport.AppPath = GStr_AppPath
                oBuiltinReport.ConnectionMGRObject = mObjConnection
                oBuiltinReport.ErrorLogFileName = objDataHandler.GStr_Path & "PelveraNTFSSecurityManagementSuiteErrorLog.Log"
                oBuiltinReport.MainWindowHandle = PermissionsReportFolderNameWindowHandle
                oBuiltinReport.TimeStampName = objDataHandler.Gstr_TableTimeStamp
                oBuiltinReport.ValidatorInfo = ValidatorInfo
                ' Only the first kept share's level becomes the object-wide Subfolderlevel. The
                ' per-share levels still travel in the IsEnumerateMember array.
                oBuiltinReport.Subfolderlevel = IsEnumerateMember(0).ToString
                oBuiltinReport.IncludeSubFolder = IsIncludeSubFolder
                oBuiltinReport.ExcludeInheritance = IsExcludeInheritance
                ' Here any nonzero WindowID counts as true, including negative values, while the
                ' prompt above required WindowID > 0. A negative WindowID therefore runs
                ' interactively without ever prompting.
                If WindowID Then
                    oBuiltinReport.IsInteractive = "Y"
                    oBuiltinReport.PermissionReportFolderTexboxORG = PermissionReportFolderTexbox
                    oBuiltinReport.PermissionReportFolderProcessingTexboxORG = PermissionReportFolderProcessingTexbox
                    oBuiltinReport.PermissionReportCancel = PermissionReportCancel
                Else
                    ' Non-interactive runs report progress through the PowerExport text boxes
                    ' instead, and no cancel control is wired.
                    oBuiltinReport.PermissionReportFolderProcessingTexboxORG_PowerExport = PermissionReportFolderProcessingTexbox_PowerExport
                    oBuiltinReport.PermissionReportFolderTexboxORG_PowerExport = PermissionReportFolderTexbox_PowerExport
                    oBuiltinReport.IsInteractive = "N"
                End If
                ' Only Report258 is dispatched. For any other name, the configured object is
                ' discarded unused.
                If Report_Name = "Report258" Then
                    oBuiltinReport.GetSharePermissionsForCompareACLsExport(Folders, tblCopy, Selected_Country, Exclude_Country, EnumerateMember, Nested_Country, IsEnumerateMember, ReportTable(0), ReportTable(1), IsNestedGroup)
                End If
            End If
        End With
' Target of the jump taken when the refresh prompt is declined.
Crowbar:
    End Sub


    ''' <summary>
    ''' Same collection steps as the export method, but it dispatches only Report257. Its report
    ''' call takes no Folders argument. Inter, WindowID and Param play the same roles.
    ''' </summary>
    Private Sub GetShareFoldersPermissionsForCompareACLsReport(ByRef Report_Name As String, ByRef WindowID As Integer, ByRef Inter As Boolean, ByRef Target As ObjectTypeEnum, Optional ByRef Param As Object = Nothing, Optional ByRef Folders As String = Nothing)

        Dim IncludeDisabledObjects, IsSubfolder, IsEnumerateGroup, IncludeInheritance, IsExcludeInheritance, IsIncludeSubFolder As Boolean
        Dim EImpAll As DialogResult
        Dim SubFolderLevel As Short
        Dim ReportStatus As String
        Dim xx, yy, TableCreate, TableIndex As Short
        Dim lstSelectedFolders, lstExcludeFolders, lstNestedGroups As List(Of String)
        Dim oBuiltinReport As BuiltinReports
        Dim SearchText, Search_All_Text, Gstr_FilterData As Object
        Dim SID, Backend, TrusteeName As String
        Dim ReportTable() As String
        Dim SelectedFolder As String
        Dim tblCopy() As Object = Nothing
        Dim Exclude_Folder() As Object = Nothing
        Dim Selected_Country() As Object = Nothing
        Dim Exclude_Country() As Object = Nothing
        Dim EnumerateMember() As Object = Nothing
        Dim Nested_Country() As Object = Nothing
        Dim IsNestedGroup() As Object
        Dim IsEnumerateMember() As Object = Nothing
        lstExcludeFolders = Nothing
        lstSelectedFolders = Nothing
        lstNestedGroups = Nothing
        SelectedFolder = String.Empty
        ReportStatus = String.Empty
        SID = String.Empty
        IsNestedGroup = Nothing
        SearchText = Nothing
        Search_All_Text = Nothing
        Gstr_FilterData = Nothing

        With objDataHandler
            ' Column reset of the shared grid, done before any clearing or collection.
            .GGrid.ColumnCount = 0
            Backend = .DbName("Enumerator")

            ' Interactive runs clear every table in Tables and this report's tblStatus rows. The
            ' calls repeat once for each non-blank share.
            If Inter Then
                If ADConnectionManager.BackEndDatabase = backendDatabase.MSAccess Then
                    If Not IsNothing(Param) And IsArray(Param) Then
                        For xx = 0 To UBound(Param)
                            If Trim(Param(xx)) <> "" Then
                                For TableIndex = 0 To UBound(Tables)
                                    Call Zap(Tables(TableIndex), .DbName(), "")
                                    Call Zap("tblStatus", .DbName(), "ReportName = " & Quotes(Report_Name))
                                Next TableIndex
                            End If
                        Next xx
                    End If
                Else
                    ' SQL clearing uses ZapSQLTable with the bracketed, timestamp-prefixed status
                    ' table name.
                    If Not IsNothing(Param) And IsArray(Param) Then
                        For xx = 0 To UBound(Param)
                            If Trim(Param(xx)) <> "" Then
                                For TableIndex = 0 To UBound(Tables)
                                    Call ZapSQLTable(Tables(TableIndex), ADConnectionManager.GetSQLDBName(), "")
                                    Call ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTimeStamp & "tblStatus]", ADConnectionManager.GetSQLDBName(), "ReportName = " & Quotes(Report_Name))
                                Next TableIndex
                            End If
                        Next xx

                    End If
                End If
            End If

            TableCreate = 0
            yy = 0
            ' If Param is not an array, nothing is collected and the method ends with TableCreate
            ' at 0.
            If Not IsNothing(Param) And IsArray(Param) Then
                ' Reads the exclude-inheritance and include-subfolder options once for the whole
                ' report, not per share.
                Call GetFolderOptionsForSharedFolder(IIf(ADConnectionManager.BackEndDatabase = backendDatabase.MSAccess, .DbName(), .SingleSQLDbName()), Report_Name, IsExcludeInheritance, IsIncludeSubFolder)
                For xx = 0 To UBound(Param)
                    If Trim(Param(xx)) <> "" Then
                        ' This share's settings must be in these variables after the call, because
                        ' the lines below store them under the share's index.
                        Call GetCompareFolderLevels(Param(xx), IIf(ADConnectionManager.BackEndDatabase = backendDatabase.MSAccess, .DbName(), .SingleSQLDbName()), Report_Name, IsSubfolder, IncludeInheritance, IncludeDisabledObjects, IsEnumerateGroup, SubFolderLevel, SelectedFolder, SID)
                        ' The pipe-joined key identifies this share and its settings when the
                        ' previous collection status is looked up.
                        TrusteeName = Param(xx) & "|" & IsSubfolder & "|" & IncludeInheritance & "|" & IncludeDisabledObjects & "|" & IsEnumerateGroup & "|" & SubFolderLevel & "|" & SelectedFolder
                        Call GetBuiltinReportStatus(TrusteeName, Report_Name, IIf(ADConnectionManager.BackEndDatabase = backendDatabase.MSAccess, .DbName(), .SingleSQLDbName()), ReportStatus, objDataHandler.Gstr_TableTimeStamp)
                        ' EImpAll starts as DialogResult.None and is changed only by a prompt,
                        ' which needs status C and WindowID > 0.
                        If ReportStatus = "C" And WindowID > 0 Then
                            EImpAll = MessageBox.Show("The previous data collection was canceled." & vbNewLine & "Do you want to refresh data ?", mVariables.GStr_MsgCap, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                        End If
                        ' The Yes and fall-through branches append identically. They differ only
                        ' in whether a prompt was answered.
                        If EImpAll = DialogResult.Yes And WindowID > 0 Then
                            ' Grows every parallel array to upper bound TableCreate and fills slot
                            ' TableCreate-1. One extra empty slot always trails the filled ones.
                            TableCreate = TableCreate + 1
                            ReDim Preserve tblCopy(TableCreate)
                            tblCopy(TableCreate - 1) = Param(xx)
                            ReDim Preserve Selected_Country(TableCreate)
                            Selected_Country(TableCreate - 1) = IsSubfolder
                            ReDim Preserve Exclude_Country(TableCreate)
                            Exclude_Country(TableCreate - 1) = IncludeInheritance
                            ReDim Preserve EnumerateMember(TableCreate)
                            EnumerateMember(TableCreate - 1) = IncludeDisabledObjects
                            ReDim Preserve Nested_Country(TableCreate)
                            Nested_Country(TableCreate - 1) = IsEnumerateGroup
                            ReDim Preserve IsEnumerateMember(TableCreate)
                            IsEnumerateMember(TableCreate - 1) = SubFolderLevel
                            ReDim Preserve IsNestedGroup(TableCreate)
                            IsNestedGroup(TableCreate - 1) = SID
                        ElseIf EImpAll = DialogResult.No And WindowID > 0 Then
                            ' Leaves the method at once, and any shares gathered so far are not
                            ' reported.
                            GoTo Crowbar
                        Else
                            ' Shares reach this branch while no prompt has been answered, or when
                            ' WindowID is zero or below.
                            TableCreate = TableCreate + 1
                            ReDim Preserve tblCopy(TableCreate)
                            tblCopy(TableCreate - 1) = Param(xx)
                            ReDim Preserve Selected_Country(TableCreate)
                            Selected_Country(TableCreate - 1) = IsSubfolder
                            ReDim Preserve Exclude_Country(TableCreate)
                            Exclude_Country(TableCreate - 1) = IncludeInheritance
                            ReDim Preserve EnumerateMember(TableCreate)
                            EnumerateMember(TableCreate - 1) = IncludeDisabledObjects
                            ReDim Preserve Nested_Country(TableCreate)
                            Nested_Country(TableCreate - 1) = IsEnumerateGroup
                            ReDim Preserve IsEnumerateMember(TableCreate)
                            IsEnumerateMember(TableCreate - 1) = SubFolderLevel
                            ReDim Preserve IsNestedGroup(TableCreate)
                            IsNestedGroup(TableCreate - 1) = SID
                        End If
                    End If
                Next xx
            End If

            ' Skips all setup when no share was kept, for example when every Param entry was
            ' blank.
            If TableCreate > 0 Then
                ' The first two names in the cloned table list are passed to the report call as
                ' its target tables.
                ReportTable = Tables.Clone
                If ADConnectionManager.BackEndDatabase = backendDatabase.MSAccess Then .CheckDb(.GStr_Resource) Else .CheckSQLDBTables(.GStr_Resource)
                oBuiltinReport = New BuiltinReports
                oBuiltinReport.AppPath = GStr_AppPath
                oBuiltinReport.ConnectionMGRObject = mObjConnection
                oBuiltinReport.ErrorLogFileName = objDataHandler.GStr_Path & "PelveraNTFSSecurityManagementSuiteErrorLog.Log"
                oBuiltinReport.MainWindowHandle = PermissionsReportFolderNameWindowHandle
                oBuiltinReport.TimeStampName = objDataHandler.Gstr_TableTimeStamp
                oBuiltinReport.ValidatorInfo = ValidatorInfo
                ' The object-wide Subfolderlevel is taken from the first kept share only.
                oBuiltinReport.Subfolderlevel = IsEnumerateMember(0).ToString
                oBuiltinReport.IncludeSubFolder = IsIncludeSubFolder
                oBuiltinReport.ExcludeInheritance = IsExcludeInheritance
                ' Nonzero WindowID, positive or negative, selects the interactive controls and the
                ' cancel control. Zero selects the PowerExport controls.
                If WindowID Then
                    oBuiltinReport.IsInteractive = "Y"
                    oBuiltinReport.PermissionReportFolderTexboxORG = PermissionReportFolderTexbox
                    oBuiltinReport.PermissionReportFolderProcessingTexboxORG = PermissionReportFolderProcessingTexbox
                    oBuiltinReport.PermissionReportCancel = PermissionReportCancel
                Else
                    oBuiltinReport.PermissionReportFolderProcessingTexboxORG_PowerExport = PermissionReportFolderProcessingTexbox_PowerExport
                    oBuiltinReport.PermissionReportFolderTexboxORG_PowerExport = PermissionReportFolderTexbox_PowerExport
                    oBuiltinReport.IsInteractive = "N"
                End If
                ' Any report name other than Report257 leaves the prepared object unused.
                If Report_Name = "Report257" Then
                    oBuiltinReport.GetShareFoldersPermissionsForCompareACLs(tblCopy, Selected_Country, Exclude_Country, EnumerateMember, Nested_Country, IsEnumerateMember, ReportTable(0), ReportTable(1), IsNestedGroup)
                End If
            End If
        End With
' Exit point shared by normal completion and a declined refresh prompt.
Crowbar:
    End Sub

#End Region

End Class
