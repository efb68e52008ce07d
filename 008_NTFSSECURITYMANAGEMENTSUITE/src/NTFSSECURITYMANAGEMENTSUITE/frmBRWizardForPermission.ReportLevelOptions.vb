' Loads the wizard's report options from the Reports database and reflects them on the form. The
' database is reached through ADODB objects when the backend is MS Access, or through the
' ReportHelpers and mGlob helpers when it is SQL Server. PopulateSharedFolders fills a folder grid
' and the shared col Collection from tblSharedFoldersList, calling ApplySubFolderSettings for
' folders already held in col. GetFolderPermBuiltinReportLevelOptions returns saved per-report
' flags through ByRef arguments. SetCustomFields rebuilds the Fields list from a per-report
' default column list, and UpdateOptionVisibility sets the option checkboxes for the report key in
' _reportSelection.
#Region "Imports Directives"
Imports NTFSSecurityManagementSuiteCommon
Imports System.Runtime.InteropServices
Imports System.IO
Imports VB = Microsoft.VisualBasic
Imports System.Windows.Forms
Imports System.Security.AccessControl
Imports System.DirectoryServices
Imports System.ServiceProcess
Imports System.Drawing
Imports NtfsSecurityReports

#End Region

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmBRWizardForPermission
    Inherits System.Windows.Forms.Form

#Region "New Variables"

#End Region

#Region "User Defined Sub Procedures"

    ''' <summary>
    ''' Reads the tblSharedFoldersList rows for one report. A folder not yet in col gets a new
    ''' SharedFolderInfo in col and a new display row in DG. A folder already in col instead takes
    ''' its include and level settings from grdFolders. On Error Resume Next means a failed lookup,
    ''' open or cell read moves on to the next statement rather than leaving the method. The
    ''' strCurrentFolder argument is matched against the ReportID column, not against a folder path.
    ''' </summary>
    Private Sub PopulateSharedFolders(ByRef DG As DataGridView, ByRef strCurrentFolder As String, ByRef col As Collection)
        '***********************************************************************
        '   Routine Name    :   PopulateSharedFolders 
        '   *****************************************************************
        '   Parameters          : strCurrentFolder As String
        '   *****************************************************************
        '   Purpose             : *Gets the property of the file/Folder 
        '                           *Showes in the datatdrid
        '   *****************************************************************

        On Error Resume Next

        Dim sharedfolder As SharedFolderInfo
        Dim blnToggle As Boolean
        Dim cFolderPath As String
        ' Counter into grdFolders rows, advanced once for each record whose folder is already in
        ' col.
        Dim lngRowIndex As Integer
        Dim adoCon As Object = Nothing
        Dim adoRs As Object = Nothing
        Dim sSQL As String
        Dim blnIncludeSubItem As Boolean
        ' Folder Level from the record; a value of 0 is shown as "All" sub-folder levels.
        Dim shLevel As Short
        Dim lngRowCount As Integer
        Dim blnGottoEOF As Boolean = False
        Dim blnRecsetOpen As Boolean = False
        blnToggle = False
        lngRowIndex = 0
        Dim StrUNCComputerName As String = String.Empty
        Dim cbuildprefix As String = String.Empty
        Dim tstrDbFullResPath As String = ""
        Dim drRow As New DataGridViewRow
        Dim istreg As String
        Dim strtemdata As String = String.Empty

        Cursor.Current = Cursors.WaitCursor
        ' Freezes painting of DG while rows are added. Because of Resume Next, the release at the
        ' end of the method is reached even after errors.
        ReportHelpers.LockWindowUpdate(DG.Handle.ToInt32)

        'Create the connection reference.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            adoCon = CreateObject("ADODB.Connection")
            ' blnToggle records whether the connection opened. For any other backend value it
            ' stays False, and no records are read.
            blnToggle = ReportHelpers.OpenConnection(adoCon, StartupModule.GObj_DataHandler.DbName("Reports"))
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            blnToggle = ReportHelpers.OpenDBConnectionEx(adoCon, StartupModule.GObj_DataHandler.SingleSQLDbName("Reports"))
            tstrDbFullResPath = StartupModule.GObj_DataHandler.GetTableResName("Reports")
        End If

        ' The folder value is quoted by mGlob.Quotes. The table name is built from the SQL
        ' table prefix plus the resource path, which is empty for backend 0.
        sSQL = "Select * from [" & ADConnectionManager.GetSQLTablesName() & tstrDbFullResPath & "tblSharedFoldersList] where [ReportID] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strCurrentFolder)
        If blnToggle Then 'Opens the recordset.
            'Create the recordset.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                adoRs = CreateObject("ADODB.Recordset")
                ' Access reads use a forward-only, read-only cursor, which is enough for the
                ' single pass made below.
                blnRecsetOpen = ReportHelpers.OpenRecordSet(adoRs, sSQL, adoCon, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockReadOnly)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                blnRecsetOpen = mGlob.OpenRecordsetEx(adoCon, adoRs, sSQL)
            End If

            If blnRecsetOpen Then

                Dim blnEOF As Boolean
                blnGottoEOF = adoRs.EOF

                Do While Not adoRs.EOF
                    cFolderPath = adoRs("Folder Path").Value

                    ' Fills StrUNCComputerName from a UNC path. When that fails, the whole path is
                    ' used in its place and the row label gets the " (All Shares)" suffix.
                    If NTFSSecurityManagementSuiteCommon.mGlob.GetComputerNameFromUncPath(cFolderPath, StrUNCComputerName) = False Then
                        StrUNCComputerName = cFolderPath
                        cbuildprefix = " (All Shares)"
                    Else
                        cbuildprefix = ""
                    End If
                    ' Clears any earlier error so that the Err.Number test below reflects only the
                    ' Collection lookup on the next line.
                    Err.Clear()

                    'Keep to fetch the include subfolders data
                    sharedfolder = col(LCase(cFolderPath))
                    ' A Collection lookup with a missing key raises an error, which Resume Next
                    ' turns into a nonzero Err.Number. That is how a folder not yet in col is
                    ' detected. Collection keys match regardless of case, so the LCase form also
                    ' finds keys stored in their original case.
                    If Err.Number = 0 Then
                        ' grdFolders is read by a counter that advances only on matched folders,
                        ' so the Nth matched record takes its settings from the Nth grdFolders
                        ' row.
                        sharedfolder.IncludeSubFolders = grdFolders.Rows(lngRowIndex).Cells(1).Value
                        sharedfolder.SubFolderLevel = grdFolders.Rows(lngRowIndex).Cells(2).Value
                        lngRowIndex = lngRowIndex + 1
                        ApplySubFolderSettings(DG.Rows(LCase(cFolderPath)), cFolderPath, sharedfolder.IncludeSubFolders, sharedfolder.SubFolderLevel, col)
                        ' This runs after the counter has advanced, so it clears the selection on
                        ' the next grdFolders row, not on the row just read.
                        grdFolders.Rows(lngRowIndex).Selected = False

                        ' A folder already in col gets no new grid row and is not added to col a
                        ' second time.
                        GoTo GetNextRecord
                    Else 'New dummy Data to be set as shared folder not found
                        sharedfolder = New SharedFolderInfo
                    End If

                    ' The domain name read here is kept as the Tag of the grid row added below.
                    istreg = adoRs("DomainName").Value.ToString
                    drRow.Tag = adoRs("DomainName").Value.ToString

                    blnIncludeSubItem = adoRs("Include subFolders").Value
                    sharedfolder.IncludeSubFolders = blnIncludeSubItem
                    shLevel = adoRs("Folder Level").Value
                    sharedfolder.SharedFolderName = adoRs("Folder Path").Value

                    ' Builds the text for cell 2. A positive level is shown as its number, level 0
                    ' as "All", and excluded sub-folders as "Not Applicable". For example, Include
                    ' subFolders True with Folder Level 3 gives "3", and with Level 0 gives "All".
                    If blnIncludeSubItem = True Then


                        If shLevel > 0 Then
                            sharedfolder.SubFolderLevel = shLevel
                            strtemdata = shLevel
                        ElseIf shLevel = 0 Then
                            sharedfolder.SubFolderLevel = 0
                            strtemdata = "All"
                        End If

                    Else
                        strtemdata = "Not Applicable"
                    End If
                    ' Keyed by the folder path as read. Later lookups pass LCase of the path,
                    ' which still matches because Collection keys ignore case.
                    col.Add(sharedfolder, sharedfolder.SharedFolderName)
                    lngRowCount = DG.Rows.Add
                    ' Column layout: 0 is the folder label plus suffix, 1 the include flag, 2 the
                    ' level text, and 3 and 4 the Edit and Remove actions styled as blue
                    ' underlined links.
                    DG.Rows(lngRowCount).Cells(0).Value = sharedfolder.SharedFolderName & cbuildprefix
                    DG.Rows(lngRowCount).Cells(1).Value = blnIncludeSubItem
                    DG.Rows(lngRowCount).Cells(2).Value = strtemdata
                    '----------------------On deploymeny->Changes----------------
                    DG.Rows(lngRowCount).Cells(3).Value = "Edit..."
                    DG.Rows(lngRowCount).Cells(4).Value = "Remove"
                    DG.Rows(lngRowCount).Cells(3).Style.ForeColor = Color.Blue
                    DG.Rows(lngRowCount).Cells(3).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
                    DG.Rows(lngRowCount).Cells(4).Style.ForeColor = Color.Blue
                    DG.Rows(lngRowCount).Cells(4).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
                    DG.Rows(lngRowCount).Tag = istreg
                    '-------------------------------------------------------------

GetNextRecord:
                    'Added For Handle Error
                    Err.Clear()

                    'Move to the next record
                    adoRs.MoveNext()
                Loop
                ' Access recordsets close through CloseRecordset with blnEOF set to True, and SQL
                ' Server ones through CloseRecordsetEx. Connections are closed with the same split
                ' below.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    blnEOF = True
                    ReportHelpers.CloseRecordset(adoRs, blnEOF)
                Else
                    ReportHelpers.CloseRecordsetEx(adoRs)
                End If

            End If

            'Close the Connection object.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ReportHelpers.CloseConnection(adoCon)
            Else
                ReportHelpers.CloseDBConnectionEx(adoCon)
            End If

        End If
        ' Passing 0 to LockWindowUpdate releases the paint lock taken at the start.
        ReportHelpers.LockWindowUpdate(0)
        Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Looks up the SharedFolderInfo stored in col under the folder path and sets its
    ''' IncludeSubFolders flag to cFriend. The level passed in iManID is placed only in a local
    ''' array and is not applied to the stored object. The method does nothing when the DG row is
    ''' Nothing.
    ''' </summary>
    Private Sub ApplySubFolderSettings(ByRef DG As DataGridViewRow, ByRef strCurrentFolder As String, ByRef cFriend As Boolean, ByRef iManID As Short, ByRef col As Collection)
        '***********************************************************************
        '   Routine Name    :   ApplySubFolderSettings 
        '   *****************************************************************
        '   Parameters          : ByRef DG As DataGridViewRow, ByRef strCurrentFolder As String, ByRef cFriend As Boolean, ByRef iManID As Short, ByRef col As Collection
        '   *****************************************************************
        '   Purpose             :   Adding the data in the Row 
        '
        '   *****************************************************************


        If DG IsNot Nothing Then
            Dim sharedfolder As SharedFolderInfo
            Dim dummydata() As String
            ' There is no local error handler, so a missing key raises an error back to the
            ' caller.
            sharedfolder = col(LCase(strCurrentFolder))
            dummydata = New String() {strCurrentFolder, cFriend, iManID}
            sharedfolder.IncludeSubFolders = cFriend
        End If
    End Sub

    ''' <summary>
    ''' Reads the first matching row of tblFolderPermReportLevelOptions, selected by report ID, task
    ''' name or both, and copies its options into the ByRef arguments. Only
    ''' blnHideIdenticalPermissions is reset up front. The other arguments keep their caller values
    ''' when no row is found or when both keys are empty. Flag columns holding "Y" become True and
    ''' any other value False, while Unknown, Disabled and Expired are converted directly from their
    ''' column values.
    ''' </summary>
    Public Sub GetFolderPermBuiltinReportLevelOptions(ByVal strDBFullPath As String, ByVal strReportID As String,
                                                      ByRef blnHideIdenticalPermissions As Boolean, ByVal strResName As String,
                                                      ByRef blnIncludeMembership As Boolean, ByRef blnIncludeSid As String,
                                                      ByRef ExcludeInheritance As Boolean, ByRef FilterConditions As String,
                                                      ByRef CustomFields As String, ByRef blnIncludeMember As Boolean,
                                                      ByRef blnUnknown As Boolean, ByRef blnDisabled As Boolean,
                                                      ByRef blnExpired As Boolean, ByRef blnIncludefilesOwner As Boolean,
                                                      Optional ByVal strTaskName As String = "")
        '***************************************************************************************
        '   Routine Name   :    GetFolderPermBuiltinReportLevelOptions
        '***************************************************************************************
        '   Purpose        :   Get the Folder Permission BuiltinReport LevelOptions
        '   Parameters     :   Name                Type         Purpose
        '                      strDBFullPath        String
        '                      strReportID          String
        '                      blnHideIdenticalPermissions Boolean As           Passing Boolean Value
        '                      strResName           String
        '                      blnIncludeMembership Boolean
        '                      blnincludeSid        String As      Passing Boolean Value
        '                      
        '***************************************************************************************
        '   Purpose               Parameters      Return type        Remarks
        '   Checks condition      yes             Nothing            For getting report level options for 
        '                                                            the folder permission combination Report.
        '***************************************************************************************

        On Error GoTo L1

        Dim adoCon As Object = Nothing
        Dim adoRs As Object = Nothing
        Dim blnToggle As Boolean = False
        Dim blnRecsetOpen As Boolean = False
        blnHideIdenticalPermissions = False
        'Declaring of variable 
        Dim cWhere As String
        Dim cSQL As String
        Dim blnEOF As Boolean

        'Check for empty strReportID and strTaskName, If both empty dont perform the operation
        If Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strReportID) Or Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strTaskName) Then
            'Create the connection reference
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                adoCon = CreateObject("ADODB.Connection")
                'Open the connection
                blnToggle = ReportHelpers.OpenConnection(adoCon, strDBFullPath)
                ' Access tables are addressed without a resource path, so the table name becomes
                ' the prefix plus the table name only.
                strResName = ""
            Else
                blnToggle = ReportHelpers.OpenDBConnectionEx(adoCon, strDBFullPath)
            End If

            ' If connection was opened successfully 
            If blnToggle Then
                'Assigning empty value for cwhere variable
                cWhere = Nothing
                'Setting the value to csql veriable 
                cSQL = "SELECT * FROM [" & ADConnectionManager.GetSQLTablesName() & strResName & "tblFolderPermReportLevelOptions] "

                'For strReportID
                If Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strReportID) Then
                    'Setting the value to cwhere veriable 
                    cWhere = "WHERE [ReportID] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strReportID)
                End If

                'Added for New version 5.0
                If Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strTaskName) Then
                    ' Combines both filters. For example, report ID R1 with task T gives WHERE
                    ' [ReportID] = quoted R1 AND [TaskName] = quoted T, and a task name alone
                    ' gives WHERE [TaskName] = quoted T.
                    If Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(cWhere) Then 'Added for New version 5.0
                        cWhere = cWhere & " AND [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName)
                    Else
                        cWhere = " WHERE [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName)
                    End If
                End If

                cSQL = cSQL & cWhere

                'Create the recordset.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    adoRs = CreateObject("ADODB.Recordset")
                    'Opens the recordset
                    blnRecsetOpen = ReportHelpers.OpenRecordSet(adoRs, cSQL, adoCon, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockReadOnly)
                Else
                    blnRecsetOpen = mGlob.OpenRecordsetEx(adoCon, adoRs, cSQL)
                End If

                'If recordset is opened successfully
                If blnRecsetOpen Then
                    'Check for end of file                    
                    If Not adoRs.EOF Then
                        ' Only the first row is read, even when several rows match the filter.
                        blnHideIdenticalPermissions = IIf(adoRs("Hide Identical Permissions").Value = "Y", True, False)
                        blnIncludeMembership = IIf(adoRs("Include Membership").Value = "Y", True, False)
                        ' blnIncludeSid is declared as String, so the caller receives the text
                        ' "True" or "False".
                        blnIncludeSid = IIf(adoRs("Include SID").Value = "Y", True, False)
                        ExcludeInheritance = IIf(adoRs("ExcludeInheritance").Value = "Y", True, False)
                        FilterConditions = adoRs("FilterConditions").Value.ToString
                        CustomFields = adoRs("CustomFields").Value.ToString
                        blnIncludeMember = IIf(adoRs("Include Member").Value = "Y", True, False)
                        ' A Null in these columns cannot convert to Boolean. That raises an error
                        ' and jumps to L1, and any outputs already assigned keep their new values.
                        blnUnknown = adoRs("Unknown").Value
                        blnDisabled = adoRs("Disabled").Value
                        blnExpired = adoRs("Expired").Value
                        blnIncludefilesOwner = IIf(adoRs("Include Files").Value = "Y", True, False)
                    End If

                    'Closing of recordset 
                    'close the database file
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        blnEOF = True
                        ReportHelpers.CloseRecordset(adoRs, blnEOF)
                    Else
                        ReportHelpers.CloseRecordsetEx(adoRs)
                    End If
                End If 'for Recordset

                'close the connection
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseConnection(adoCon)
                Else
                    ReportHelpers.CloseDBConnectionEx(adoCon)
                End If
            End If 'for connection
        End If 'for strReportID or strTaskName
' L0 is reached both after the normal path and, through Resume L0, after an error. It closes
' whatever recordset and connection objects are still set.
L0:
        'If connection is not closed then close the connection
        If (adoRs IsNot Nothing) Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                blnEOF = True
                ReportHelpers.CloseRecordset(adoRs, blnEOF)
            Else
                ReportHelpers.CloseRecordsetEx(adoRs)
            End If
        End If
        If (adoCon IsNot Nothing) Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ReportHelpers.CloseConnection(adoCon)
            Else
                ReportHelpers.CloseDBConnectionEx(adoCon)
            End If
        End If
        Exit Sub

' Logs the error number and description under this routine's name, then resumes at L0 so that
' cleanup still runs.
L1:      'If error occurs in this function 
        '------ Log to file system of the Error details ..... Added on 09-Feb-2010  
        mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "GetFolderPermBuiltinReportLevelOptions")

        '----------------------------------------------------------
        Resume L0
    End Sub

    ''' <summary>
    ''' Chooses a default bracketed column list for a known report ID and rebuilds Fields from it.
    ''' Report216 and Report226 share the same list. Fields is filled from these defaults even when
    ''' the CustomFields member is the value returned.
    ''' </summary>
    Public Function SetCustomFields(ByVal strReportID As String) As String
        'SetCustomFields
        SetCustomFields = String.Empty
        Dim arrFields() As String
        Dim _Field As String
        Select Case strReportID
            Case "Report222"
                SetCustomFields = "[User Name],[Full Path], [Folder Path], [Sub-Folders], [Owner], [Account Type], [Access Type], [Inherited], [Security], [Apply To]"
            Case "Report211"
                SetCustomFields = "[Full Path],[Folder Path], [Sub-Folders], [Owner], [User Name],[Account Type],[Access Type],[Inherited], [Security], [Apply To]"
            Case "Report223"
                SetCustomFields = "[User Name],[Full Path], [Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner],[Account Type],[Access Type], [Inherited],[Security], [Apply To]"
            Case "Report212"
                SetCustomFields = "[Full Path],[Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner],[User Name],[Account Type] ,[Access Type],[Inherited], [Security], [Apply To]"
            Case "Report213"
                SetCustomFields = "[Full Path],[Folder Path], [Sub-Folders], [Owner], [User Name], [Account Type], [Access Type], [Security], [Inherited], [Apply To],[Type(Inherited & Explicit)]"
            Case "Report214"
                SetCustomFields = "[Full Path],[Folder Path], [Sub-Folders], [Owner], [User/Group Name], [Account Type], [Type (Inherited & Explicit)],[Effective Permissions]"
            Case "Report224"
                SetCustomFields = "[User/Group Name],[Full Path],[Folder Path], [Sub-Folders], [Owner], [Account Type], [Type (Inherited & Explicit)],[Effective Permissions]"
            Case "Report215"
                SetCustomFields = "[Full Path],[Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner], [User/Group Name], [Account Type], [Type (Inherited & Explicit)],[Effective Permissions]"
            Case "Report225"
                SetCustomFields = "[User/Group Name],[Full Path],[Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner], [Account Type], [Type (Inherited & Explicit)],[Effective Permissions]"
            Case "Report226"
                SetCustomFields = "[Folder Path], [Sub-Folders], [Owner], [Applied Policy], [User Name], [Account Type], [Access Limited by], [Security]"
            Case "Report216"
                SetCustomFields = "[Folder Path], [Sub-Folders], [Owner], [Applied Policy], [User Name], [Account Type], [Access Limited by], [Security]"
            Case "Report217"
                SetCustomFields = "[Domain Name], [Policy Name],[Rule Name] ,[Rule Condition],[User Name] , [Access Type], [Security]"
            Case "Report218"
                SetCustomFields = "[Folder Path], [Sub-Folders], [Owner], [Applied Policy]"
            Case "Report210"
                SetCustomFields = "[Full Path],[Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner]"

        End Select
        ' An unknown report ID leaves an empty list, and Fields is then left as it was.
        If Not String.IsNullOrWhiteSpace(SetCustomFields) Then

            Fields.Clear()
            ' Splits on commas and strips spaces and brackets from each part. For example, "
            ' [Sub-Folders]" trims to "[Sub-Folders]" and then to "Sub-Folders". Column names
            ' contain no commas, so each part is one whole column.
            arrFields = SetCustomFields.Split(",")
            For Each _Field In arrFields
                _Field = _Field.Trim()
                _Field = _Field.TrimStart("[")
                _Field = _Field.TrimEnd("]")
                Fields.Add(_Field.Trim())
            Next
        End If
        ' Returns the CustomFields member; when it is blank, the report's default list built above.
        If String.IsNullOrWhiteSpace(CustomFields) Then Return SetCustomFields
        Return CustomFields
    End Function

    ''' <summary>
    ''' Shows, hides, enables or disables the option checkboxes according to
    ''' _reportSelection.ReportKey.
    ''' </summary>
    Private Sub UpdateOptionVisibility()
        ' The membership and SID options are hidden for Report213, 214, 215, 224 and 225, and
        ' shown for every other key.
        If _reportSelection.ReportKey = "Report213" Or _reportSelection.ReportKey = "Report214" Or _reportSelection.ReportKey = "Report215" Or _reportSelection.ReportKey = "Report224" Or _reportSelection.ReportKey = "Report225" Then

            chkIncludeMembership.Visible = False
            chkIncludeSID.Visible = False

        Else

            chkIncludeMembership.Visible = True
            chkIncludeSID.Visible = True

        End If

        ' The include-member option is hidden only for Report213.
        If _reportSelection.ReportKey = "Report213" Then

            chkIncludeMember.Visible = False

        Else

            chkIncludeMember.Visible = True

        End If


        ' For Report211 through 215 the owner and resolve-name options are shown and enabled.
        If _reportSelection.ReportKey = "Report211" Or _reportSelection.ReportKey = "Report212" Or _reportSelection.ReportKey = "Report213" Or _reportSelection.ReportKey = "Report214" Or _reportSelection.ReportKey = "Report215" Then
            cbIncludeOwner.Visible = True
            cbResolveAccNam.Visible = True
            cbIncludeOwner.Enabled = True
            cbResolveAccNam.Enabled = True
        ElseIf _reportSelection.ReportKey = "Report222" Or _reportSelection.ReportKey = "Report223" Then
            cbIncludeOwner.Visible = True
            cbResolveAccNam.Visible = True
            cbIncludeOwner.Enabled = False
            cbIncludeOwner.Checked = False
            cbResolveAccNam.Enabled = False
        Else
            cbIncludeOwner.Visible = False
            cbResolveAccNam.Visible = False
        End If
    End Sub

#End Region


End Class
End Namespace
