' Loads shared-folder entries for the power search wizard and handles key and mouse events on its
' trees. Host names for a task are read from tblHostsListForObjectEnum in an Access or SQL Server
' back end, chosen by ADConnectionManager.BackEndDatabase. Each "domain\host" value is split into
' host and domain, turned into account info and handed to an enumerator that collects shares.
' Stored shares from tblShares are then placed in GridFolderList through AddShareRow, which keeps
' one SharedFolderInfo per path in a collection keyed by the lower-cased path. The tree handlers
' share the _isDirty flag: navigation keys set it, and a node click that arrives while it is set
' only clears it.
Imports NTFSSecurityManagementSuiteCommon
Imports NtfsSecurityReports

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmPowerSearchWizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns True as soon as one host listed for the task and entry type has no row in tblStatus
    ''' for the report name. Returns False when every host has a status row, when no hosts are
    ''' listed, or when the connection or recordset cannot be opened.
    ''' </summary>
    Private Function AnyHostMissingStatus(ByRef strTaskName As String, ByRef MStr_entryType As String, ByRef strexpResFile As String) As Boolean
        Dim obj_WSDBConn As Object
        Dim obj_Rs As Object
        Dim blnDBOpenFlg As Boolean
        Dim blnRsopenFlg As Boolean
        Dim strPath As String
        Dim MStr_ReportName As String
        Dim StrReportAtLocation As String

        ' Initialising the objects 
        obj_WSDBConn = Nothing
        obj_Rs = Nothing

        blnDBOpenFlg = False
        blnRsopenFlg = False
        AnyHostMissingStatus = False
        StrReportAtLocation = String.Empty
        ' The report name is the text after the first "-", so "Reports-Enumeration-Shares" gives
        ' "Enumeration-Shares". With no dash, InStr returns 0 and Mid starts at 1, giving the
        ' whole entry type.
        MStr_ReportName = Mid$(MStr_entryType, InStr(MStr_entryType, "-") + 1)
        ' Access opens an ADO connection to the Power Search database file. SQL Server opens a
        ' shared database and also reads a resource prefix for table names. StrReportAtLocation
        ' therefore stays empty under Access.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

            ' create the connection with the DB  
            obj_WSDBConn = CreateObject("ADODB.Connection")
            blnDBOpenFlg = ReportHelpers.OpenConnection(obj_WSDBConn, StartupModule.GObj_DataHandler.DbName("Power Search"))

        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then

            'create the connection with the DB  
            blnDBOpenFlg = ReportHelpers.OpenDBConnectionEx(obj_WSDBConn, StartupModule.GObj_DataHandler.SingleSQLDbName("Power Search"))

            StrReportAtLocation = StartupModule.GObj_DataHandler.GetTableResName("Power Search")

        End If

        'Check if connections are opened
        If blnDBOpenFlg = True Then

            ' The same host query is issued in both branches. Under SQL Server the table name
            ' gains the schema and resource prefix.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                ' create the recordset object 
                obj_Rs = CreateObject("ADODB.Recordset")
                ' frame the SQL query 
                blnRsopenFlg = ReportHelpers.OpenRecordSet(obj_Rs, "Select * from [tblHostsListForObjectEnum] where [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName) & " And [Enum Object Type] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(MStr_entryType), obj_WSDBConn, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockReadOnly)

            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then

                ' The prefix pieces and the base table name are joined inside a single pair of
                ' brackets, so they form one table identifier.
                blnRsopenFlg = mGlob.OpenRecordsetEx(obj_WSDBConn, obj_Rs, "Select * from [" & ADConnectionManager.GetSQLTablesName() & StrReportAtLocation & "tblHostsListForObjectEnum] where [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName) & " And [Enum Object Type] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(MStr_entryType))

            End If

            ' check the RecordSet 
            If blnRsopenFlg = True Then
                ' check the EOF 
                While Not obj_Rs.EOF
                    strPath = obj_Rs("Host Name").Value
                    ' Only the part after the first backslash is kept, so "CORP\SRV01" becomes
                    ' "SRV01". A value without a backslash is used as is.
                    If InStr(strPath, "\") <> 0 Then
                        strPath = Mid$(strPath, InStr(strPath, "\") + 1)
                    End If

                    ' Status rows store the source as a UNC name, so the host is checked as
                    ' "\\SRV01" together with the report name. The query is run through HasData
                    ' against strexpResFile, not through the connection opened above.
                    If ReportHelpers.HasData("Select * from [" & ADConnectionManager.GetSQLTablesName() & StrReportAtLocation & "tblStatus] where [Src] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\" & strPath) & "  And [ReportName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(MStr_ReportName), strexpResFile) = False Then
                        AnyHostMissingStatus = True
                        ' One missing host is enough to decide the result, so the remaining rows
                        ' are not read.
                        Exit While
                    End If
                    obj_Rs.MoveNext()
                End While
                ' close the recordset object 
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ' Recordsets and connections are closed with the helper that matches the back
                    ' end that opened them.
                    Call ReportHelpers.CloseRecordset(obj_Rs, True)
                Else
                    Call ReportHelpers.CloseRecordsetEx(obj_Rs)
                End If
            End If

            ' close the database connection
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                Call ReportHelpers.CloseConnection(obj_WSDBConn)
            Else
                Call ReportHelpers.CloseDBConnectionEx(obj_WSDBConn)
            End If
        End If

    End Function

    ''' <summary>
    ''' Builds a quoted, comma-separated list of the selected account types and then calls
    ''' ResetFilterState. For example, users plus global groups give "'User','Global Group'" once
    ''' the trailing comma is removed.
    ''' </summary>
    Private Sub BuildObjectTypeFilter(ByVal strFolders As String, ByRef MObj_DataGridView As DataGridView, ByRef strDomainName As String, ByRef strUserName As String, ByVal blnUsers As Boolean, ByVal blnLocalGroup As Boolean, ByVal blnGlobalGroup As Boolean)

        ' With On Error Resume Next, any failing statement is skipped and the sub carries on.
        On Error Resume Next

        Dim strGroup As String

        strGroup = ""

        If blnUsers = True Then
            strGroup = strGroup & "'User',"
        End If

        If blnLocalGroup = True Then
            strGroup = strGroup & "'Local Group',"
        End If

        If blnGlobalGroup = True Then
            strGroup = strGroup & "'Global Group',"
        End If

        ' The last character is trimmed only when at least one type was added, so Len minus 1
        ' never runs on an empty string.
        If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strGroup) = False Then
            strGroup = Strings.Left(strGroup, Len(strGroup) - 1)
        End If

        Call ResetFilterState()

    End Sub

    ''' <summary>
    ''' Enumerates shares for the given "domain\host" paths. One account-info entry is built per
    ''' path, and all of them are passed to the enumerator in a single call.
    ''' </summary>
    Private Sub LoadSharesFromPaths(ByVal lstPaths As Generic.List(Of String))

        Dim objEnumerator As NTFSChangeAuditorAnalyser.Enumerator
        Dim objAccountInfo As Generic.List(Of DomainUserNameandPasswordInfo)
        Dim strArr() As String = Nothing

        objAccountInfo = New Generic.List(Of DomainUserNameandPasswordInfo)

        ' The shared data handler's resource and tab are set before the enumerator is given the
        ' same handler object.
        StartupModule.GObj_DataHandler.GStr_Resource = "Reports"
        StartupModule.GObj_DataHandler.GStr_Tab = "Reports-Enumeration-Shares"

        objEnumerator = New NTFSChangeAuditorAnalyser.Enumerator
        objEnumerator.GObj_DataHandler = StartupModule.GObj_DataHandler

        If lstPaths IsNot Nothing Then

            If lstPaths.Count > 0 Then
                ReDim strArr(lstPaths.Count - 1)
            End If

            Dim intCnt As Integer = 0

            ' The loop runs from 0 to Count-1. A Nothing list skips the whole block, and an empty
            ' list produces no iterations.
            For intIndex As Integer = intCnt To lstPaths.Count - 1

                Dim strName As String
                Dim strBackServerName As String
                Dim objData As DomainUserNameandPasswordInfo
                Dim strTmpServerName As String

                strName = String.Empty
                strName = lstPaths(intIndex).ToString

                strBackServerName = String.Empty
                strBackServerName = strName

                ' The host name is the text after the first backslash. strBackServerName keeps the
                ' full value so the domain part can be taken from it below.
                If InStr(strName, "\") <> 0 Then
                    strName = Mid$(strName, InStr(strName, "\") + 1)
                End If

                strArr(intIndex) = strName

                strTmpServerName = String.Empty
                ' The domain is the text before the first backslash: "CORP\SRV01" gives "CORP",
                ' and "SRV01" gives an empty domain.
                If InStr(strBackServerName, "\") <> 0 Then
                    strTmpServerName = Mid$(strBackServerName, 1, InStr(strBackServerName, "\") - 1)
                End If

                objData = New DomainUserNameandPasswordInfo
                ' Credentials for each host are looked up by host name, the form's window handle
                ' and the domain.
                objData = ReportHelpers.GetComputerDomainNameUserNamePasswordList(strName, Handle.ToInt32, strTmpServerName)

                objAccountInfo.Add(objData)

            Next

            ' The Enumerator database or tables are checked for the active back end before the
            ' enumerator writes its results.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                StartupModule.GObj_DataHandler.CheckDb("Enumerator")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                StartupModule.GObj_DataHandler.CheckSQLDBTables("Enumerator")
            End If

            objEnumerator.CollectFolderWithDictionary(objAccountInfo, False)

        End If
        objEnumerator = Nothing
        strArr = Nothing

    End Sub

    ''' <summary>
    ''' Works like LoadSharesFromPaths, but reads the host list for the task from
    ''' tblHostsListForObjectEnum, using rows whose entry type is "Reports-Enumeration-Shares".
    ''' </summary>
    Private Sub LoadSharesFromDatabase(ByRef strTaskName As String)

        Dim objEnumerator As NTFSChangeAuditorAnalyser.Enumerator
        Dim objAccountInfo As Generic.List(Of DomainUserNameandPasswordInfo)
        Dim objDBConnection As Object = Nothing
        Dim objRecordSet As Object = Nothing
        Dim blnDB As Boolean
        Dim blnRScreated As Boolean
        Dim intCntr As Int16
        Dim blnEOF As Boolean
        Dim strArr() As String = Nothing
        Dim strCompName As String
        Dim strDomName As String
        Dim strDbTableName As String

        objAccountInfo = New Generic.List(Of DomainUserNameandPasswordInfo)

        blnDB = False
        blnRScreated = False

        strDbTableName = String.Empty

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

            objDBConnection = CreateObject("ADODB.Connection")

            blnDB = ReportHelpers.OpenConnection(objDBConnection, StartupModule.GObj_DataHandler.DbName("Power Search"))

        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then

            blnDB = ReportHelpers.OpenDBConnectionEx(objDBConnection, StartupModule.GObj_DataHandler.SingleSQLDbName("Power Search"))

            strDbTableName = StartupModule.GObj_DataHandler.GetTableResName("Power Search")

        End If

        objEnumerator = New NTFSChangeAuditorAnalyser.Enumerator


        If blnDB = True Then

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                objRecordSet = CreateObject("ADODB.Recordset")

                ' In ADO, a cursor location of 3 means a client-side cursor. This makes
                ' RecordCount available for sizing strArr below, and the SQL Server branch asks
                ' for adUseClient for the same reason.
                objRecordSet.CursorLocation = 3

                blnRScreated = ReportHelpers.OpenRecordSet(objRecordSet, "Select * from [tblHostsListForObjectEnum] where [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName) & " And [Enum Object Type] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("Reports-Enumeration-Shares"), objDBConnection, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockReadOnly)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then

                blnRScreated = ReportHelpers.OpenRecordsetEx_WithLocation(objDBConnection, objRecordSet, "Select * from [" & ADConnectionManager.GetSQLTablesName() & strDbTableName & "tblHostsListForObjectEnum] where [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName) & " And [Enum Object Type] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("Reports-Enumeration-Shares"), ReportHelpers.CursorLocationEnum.adUseClient)
            End If

            If blnRScreated = True Then
                ' blnEOF records whether the host query returned no rows. The final step reads it
                ' to decide whether to run the enumerator.
                blnEOF = objRecordSet.EOF
                If Not blnEOF Then

                    ' The handler setup and the Enumerator table check happen only when there is
                    ' at least one host to enumerate.
                    StartupModule.GObj_DataHandler.GStr_Resource = "Reports"
                    StartupModule.GObj_DataHandler.GStr_Tab = "Reports-Enumeration-Shares"

                    objEnumerator.GObj_DataHandler = StartupModule.GObj_DataHandler

                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        StartupModule.GObj_DataHandler.CheckDb("Enumerator")
                    ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                        StartupModule.GObj_DataHandler.CheckSQLDBTables("Enumerator")
                    End If

                    ' The array is sized from RecordCount. intCntr starts at -1, so the first
                    ' increment writes index 0 and the last row writes RecordCount-1.
                    ReDim strArr(objRecordSet.recordcount - 1)

                End If

                intCntr = -1

                While Not objRecordSet.EOF
                    Dim strName As String

                    strCompName = String.Empty

                    strName = objRecordSet("Host Name").Value

                    strCompName = strName


                    If InStr(strName, "\") <> 0 Then
                        strName = Mid$(strName, (InStr(strName, "\") + 1))
                    End If
                    intCntr = intCntr + 1
                    strArr(intCntr) = strName

                    strDomName = String.Empty

                    ' The domain is split from the unmodified "domain\host" value. "CORP\SRV01"
                    ' yields host "SRV01" and domain "CORP".
                    If InStr(strCompName, "\") <> 0 Then
                        strDomName = Mid$(strCompName, 1, InStr(strCompName, "\") - 1)
                    End If

                    Dim objData As New DomainUserNameandPasswordInfo

                    objData = ReportHelpers.GetComputerDomainNameUserNamePasswordList(strName, Handle.ToInt32, strDomName)

                    objAccountInfo.Add(objData)

                    objRecordSet.MoveNext()

                End While
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    Call ReportHelpers.CloseRecordset(objRecordSet, True)
                Else
                    Call ReportHelpers.CloseRecordsetEx(objRecordSet)
                End If
            End If

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                Call ReportHelpers.CloseConnection(objDBConnection)
            Else
                Call ReportHelpers.CloseDBConnectionEx(objDBConnection)
            End If

        End If

        ' The enumerator is skipped when the host query came back empty, because blnEOF is only
        ' set True from the recordset.
        If blnEOF = False Then
            objEnumerator.CollectFolderWithDictionary(objAccountInfo, False)

        End If

        objEnumerator = Nothing
        strArr = Nothing
    End Sub

    ''' <summary>
    ''' Fills GridFolderList with the shares stored in tblShares for the servers chosen for
    ''' strEntryType. strResFile names the database, and strRptName is the SQL Server table prefix.
    ''' </summary>
    Private Sub LoadSharesForServers(ByRef MObj_ListView As ListView, ByRef strEntryType As String, ByRef strResFile As String, ByRef MCol_PathCollection As Collection, ByVal strRptName As String)

        On Error Resume Next
        Dim blnOpenConn As Boolean
        Dim MObj_Connection As Object = Nothing
        Dim MRs_Object As Object = Nothing
        Dim blnOpenRecordSet As Boolean
        Dim strAccountList As String


        blnOpenConn = False
        blnOpenRecordSet = False


        ' The returned text is placed directly after "in" in the query below, so it must already
        ' be a complete parenthesised list. An empty result skips all database work.
        strAccountList = PrepareSelectedServersListForShareEnum(strEntryType)


        If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strAccountList) = False Then

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                MObj_Connection = CreateObject("ADODB.Connection")

                blnOpenConn = ReportHelpers.OpenConnection(MObj_Connection, strResFile)

            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then

                'create the connection with the DB  
                blnOpenConn = ReportHelpers.OpenDBConnectionEx(MObj_Connection, strResFile)

            End If

            If blnOpenConn = True Then

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                    MRs_Object = CreateObject("ADODB.Recordset")

                    blnOpenRecordSet = ReportHelpers.OpenRecordSet(MRs_Object, "Select * from [tblShares] where [ServerName] in " & strAccountList, MObj_Connection, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockReadOnly)

                ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then

                    ' The SQL Server table name is the schema, then strRptName, then tblShares,
                    ' all inside one pair of brackets.
                    blnOpenRecordSet = mGlob.OpenRecordsetEx(MObj_Connection, MRs_Object, "Select * from [" & ADConnectionManager.GetSQLTablesName() & strRptName & "tblShares] where [ServerName] in " & strAccountList)

                End If


                If blnOpenRecordSet = True Then


                    While Not MRs_Object.EOF

                        ' Each share path is added together with its domain. AddShareRow skips
                        ' paths already present in the grid.
                        AddShareRow(GridFolderList, MRs_Object("Share Path").Value, MCol_PathCollection, MRs_Object("DomainName").value)

                        MRs_Object.MoveNext()

                    End While

                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        Call ReportHelpers.CloseRecordset(MRs_Object, True)
                    Else
                        Call ReportHelpers.CloseRecordsetEx(MRs_Object)
                    End If

                End If

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    Call ReportHelpers.CloseConnection(MObj_Connection)
                Else
                    Call ReportHelpers.CloseDBConnectionEx(MObj_Connection)
                End If

            End If
        End If

        ' The first row is selected whenever the grid holds any rows, including rows that were
        ' there before this call.
        If GridFolderList.Rows.Count > 0 Then
            GridFolderList.Rows(0).Selected = True
        End If

    End Sub

    ''' <summary>
    ''' Most actions are enabled once the grid has at least one row.
    ''' </summary>
    Private Sub UpdateButtonStates()
        cmdEditFolderSettings.Enabled = GridFolderList.Rows.Count > 0
        chkSelectAllFolders.Enabled = GridFolderList.Rows.Count > 0
        chkHideIdenticalPermissions.Enabled = GridFolderList.Rows.Count > 0
        ApplyPermissionsCheckBox.Enabled = GridFolderList.Rows.Count > 0
        ' Cancel also needs either more than one row or a shared folder that the helper reports as
        ' selected.
        cmdCancel.Enabled = GridFolderList.Rows.Count > 1 Or ReportHelpers.IsAnySharedFolderSelectedInListviewBR(GridFolderList)
        SaveButton.Enabled = GridFolderList.Rows.Count > 0
        ExportButton.Enabled = GridFolderList.Rows.Count > 0
        ButtonNextStep.Enabled = GridFolderList.Rows.Count > 0
    End Sub

    ''' <summary>
    ''' Adds one grid row for a share or computer name unless the grid already lists it. Each added
    ''' name also gets a SharedFolderInfo in MCol_PathCollection, keyed by its lower-cased name.
    ''' </summary>
    Private Sub AddShareRow(ByRef MObj_DataGridView As DataGridView, ByRef strName As String, ByRef MCol_PathCollection As Collection, ByVal strDomain As String)

        On Error Resume Next

        Dim intLevel As Int16
        Dim strShareItem() As String = Nothing
        Dim objSfInfo As SharedFolderInfo
        Dim blnInclude As Boolean
        Dim strIsComputerName As String
        Dim strComputerName As String
        Dim intRowIndex As Integer
        Dim objGridView As DataGridView
        Dim strItemName As String

        strIsComputerName = String.Empty
        strComputerName = String.Empty

        If Not MObj_DataGridView Is Nothing Then
            Err.Clear()

            If strShareItem Is Nothing Then

                If ReportHelpers.ListItemPresentBR(MObj_DataGridView, strName) = False Then

                    Err.Clear()

                    objSfInfo = New SharedFolderInfo
                    objSfInfo.SharedFolderName = strName

                    ' The include-subfolders flag and depth are read from a freshly created
                    ' SharedFolderInfo, so the new row shows its default settings.
                    blnInclude = objSfInfo.IncludeSubFolders

                    intLevel = objSfInfo.SubFolderLevel

                    ' A name that GetComputerNameFromUncPath does not treat as a UNC share is
                    ' shown as a whole computer. For example, "SRV01" is displayed as "SRV01 (All
                    ' Shares)".
                    If NTFSSecurityManagementSuiteCommon.mGlob.GetComputerNameFromUncPath(strName, strIsComputerName) = False Then

                        strIsComputerName = strName
                        strComputerName = " (All Shares)"
                    Else
                        strComputerName = ""
                    End If

                    ' The collection is created on first use. Because it is passed ByRef, the
                    ' caller receives the new instance.
                    If IsNothing(MCol_PathCollection) Then
                        MCol_PathCollection = New Collection
                    End If

                    ' Collection.Add raises an error when the key already exists. Under On Error
                    ' Resume Next that error is passed over and the row is still added.
                    MCol_PathCollection.Add(objSfInfo, LCase(strName))

                    objSfInfo = Nothing

                    ' When called from a non-UI thread, the row is built on the grid's own thread
                    ' through ReportHelpers.AddFolderOptionsRow, which receives the display name,
                    ' include flag and domain.
                    If MObj_DataGridView.InvokeRequired Then
                        objGridView = MObj_DataGridView
                        strItemName = strName
                        MObj_DataGridView.Invoke(New Action(Of DataGridView, String, Boolean, String)(AddressOf NtfsSecurityReports.ReportHelpers.AddFolderOptionsRow), objGridView, strItemName & strComputerName, blnInclude, strDomain)
                    Else
                        ' The column order is name, include-subfolders flag, depth ("All"), and
                        ' then Edit and Remove cells styled as blue underlined links.
                        intRowIndex = MObj_DataGridView.Rows.Add()
                        MObj_DataGridView.Rows(intRowIndex).Cells(0).Value = strName & strComputerName
                        MObj_DataGridView.Rows(intRowIndex).Cells(1).Value = blnInclude
                        MObj_DataGridView.Rows(intRowIndex).Cells(2).Value = "All"
                        MObj_DataGridView.Rows(intRowIndex).Cells(3).Value = "Edit..."
                        MObj_DataGridView.Rows(intRowIndex).Cells(4).Value = "Remove"

                        MObj_DataGridView.Rows(intRowIndex).Cells(3).Style.ForeColor = Color.Blue
                        MObj_DataGridView.Rows(intRowIndex).Cells(3).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
                        MObj_DataGridView.Rows(intRowIndex).Cells(4).Style.ForeColor = Color.Blue
                        MObj_DataGridView.Rows(intRowIndex).Cells(4).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)

                        ' The row's Tag keeps the domain, which the visible cells do not show.
                        MObj_DataGridView.Rows(intRowIndex).Tag = strDomain
                    End If

                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Adds a ListView entry keyed by the lower-cased name, with the include flag in sub-item 1 and
    ''' the depth in sub-item 2.
    ''' </summary>
    Private Sub AddShareListItem(ByRef MObj_ListView As ListView, ByRef strName As String, ByRef MCol_PathCollection As Collection, ByVal KeysIndex As String)

        On Error Resume Next

        If Not MObj_ListView Is Nothing Then
            Err.Clear()

            Dim blnInclude As Boolean
            Dim intLevel As Int16
            Dim objListItem As ListViewItem
            ' ListView.Items looked up by key returns Nothing when no item has that key, and only
            ' that case adds a new item.
            objListItem = MObj_ListView.Items(LCase$(strName))

            If objListItem Is Nothing Then

                objListItem = MObj_ListView.Items.Add(LCase$(strName), strName, KeysIndex)

                Err.Clear()

                Dim objSfInfo As SharedFolderInfo
                objSfInfo = New SharedFolderInfo
                objSfInfo.SharedFolderName = strName

                blnInclude = objSfInfo.IncludeSubFolders

                intLevel = objSfInfo.SubFolderLevel

                MCol_PathCollection.Add(objSfInfo, LCase(strName))

                objSfInfo = Nothing
                If objListItem.SubItems.Count > 1 Then
                    objListItem.SubItems.Item(1).Text = blnInclude
                Else
                    ' A new item starts with only its main text, so the sub-item is inserted
                    ' rather than updated.
                    objListItem.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, blnInclude))
                End If


                ' A depth of 0 is shown as "All", and any other value is shown as the number
                ' itself.
                If intLevel = 0 Then
                    If objListItem.SubItems.Count > 2 Then
                        objListItem.SubItems.Item(2).Text = "All"
                    Else
                        objListItem.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, "All"))
                    End If
                Else
                    If objListItem.SubItems.Count > 2 Then
                        objListItem.SubItems.Item(2).Text = intLevel
                    Else
                        objListItem.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, intLevel))
                    End If
                End If

            End If
        End If

    End Sub

    Private Sub ResetFilterState()
    End Sub

    ''' <summary>
    ''' A domain node whose first child carries the "torch" image gets a status message. DoEvents
    ''' lets the label repaint before the message is cleared.
    ''' </summary>
    Private Sub OnDomainNodeAfterSelect(ByVal Sender As Object, ByVal e As TreeViewEventArgs)
        Dim nd As TreeNode

        nd = e.Node
        If nd.FirstNode IsNot Nothing AndAlso nd.FirstNode.ImageKey = "torch" Then
            MainForm.msg.Text = "Searching servers in '" & nd.Text & "' domain..."
            Application.DoEvents()
            MainForm.msg.Text = ""
        End If

    End Sub

    Private Sub OnNavigationKeyDown(ByVal Sender As Object, ByVal e As KeyEventArgs)
        Dim KeyCode As Int16, Shift As Int16

        KeyCode = e.KeyCode
        ' Integer division by &H10000 moves the modifier bits into the low bits: Shift gives 1,
        ' Control gives 2 and Alt gives 4.
        Shift = e.KeyData \ &H10000

        ' Home, End and the arrow keys set _isDirty, so the click handlers ignore the next node
        ' click. Any other key clears the flag.
        Select Case KeyCode
            Case Keys.End, Keys.Home, Keys.Left, Keys.Up, Keys.Right, Keys.Down
                _isDirty = True
            Case Else
                _isDirty = False
        End Select
    End Sub

    Private Sub OnKeyPressSuppressSpace(ByVal Sender As Object, ByVal e As KeyPressEventArgs)
        Dim Keyascii As Int16

        ' Enter (13) and space (32) are swallowed: the character becomes Chr(0), the event is
        ' marked handled, and _isDirty is cleared.
        Keyascii = Asc(e.KeyChar)
        If Keyascii = 13 Or Keyascii = 32 Then
            Keyascii = 0
            _isDirty = False
        End If
        e.KeyChar = Chr(Keyascii)
        If Keyascii = 0 Then e.Handled = True
    End Sub

    Private Sub OnNodeCheckClick(ByVal Sender As Object, ByVal e As TreeNodeMouseClickEventArgs)

        Dim nd As TreeNode
        nd = e.Node

        On Error Resume Next

        ' A click that arrives while navigation has marked the tree dirty only resets the flag.
        If _isDirty Then
            _isDirty = False
            Exit Sub
        End If

        ' Only nodes showing a "checked" or "unchecked" image act as check boxes, and all other
        ' nodes are left alone.
        If nd.ImageKey <> "unchecked" And nd.ImageKey <> "checked" Then Exit Sub


        nd.ImageKey = IIf(nd.ImageKey = "unchecked", "checked", "unchecked")
        ' The selected image follows the new state, so a node looks the same whether it is
        ' selected or not.
        nd.SelectedImageKey = nd.ImageKey

        If nd.ImageKey = "unchecked" Then
        ElseIf nd.ImageKey = "checked" Then

        End If


    End Sub

    Private Sub OnDomainNodeBeforeSelect(ByVal Sender As Object, ByVal e As TreeViewEventArgs)
        Dim nd As TreeNode

        nd = e.Node
        ' This handler mirrors the after-select handler, but it reads FirstNode without checking
        ' it for Nothing first.
        If nd.FirstNode.ImageKey = "torch" Then
            MainForm.msg.Text = "Searching servers in '" & nd.Text & "' domain..."
            Application.DoEvents()
            MainForm.msg.Text = ""
        End If

    End Sub

    Private Sub OnNavigationKeyUp(ByVal Sender As Object, ByVal e As KeyEventArgs)
        Dim KeyCode As Int16, Shift As Int16

        KeyCode = e.KeyCode
        Shift = e.KeyData \ &H10000


        ' Releasing any key clears the flag. A click therefore counts as navigation only while a
        ' navigation key is still down.
        _isDirty = False

    End Sub

    Private Sub OnKeyPressClearSuppression(ByVal Sender As Object, ByVal e As KeyPressEventArgs)
        Dim Keyascii As Int16

        Keyascii = Asc(e.KeyChar)
        If Keyascii = 13 Or Keyascii = 32 Then
            Keyascii = 0
            _isDirty = False
        End If
        e.KeyChar = Chr(Keyascii)
        If Keyascii = 0 Then e.Handled = True
    End Sub

    Private Sub OnComputerNodeClick(ByVal Sender As Object, ByVal e As TreeNodeMouseClickEventArgs)

        Dim nd As TreeNode
        nd = e.Node

        On Error Resume Next

        ' As with the check-box nodes, a click during keyboard navigation only clears the flag.
        If _isDirty Then
            _isDirty = False
            Exit Sub
        End If

        Err.Clear()

        Err.Clear()

        If nd.ImageKey = "greencomputer" Then
        End If


    End Sub

    Private Sub OnKeyDownAddFolder(ByVal Sender As Object, ByVal e As KeyEventArgs) Handles txtFolderPath.KeyDown
        ' Pressing Enter in the folder path box runs the Add Folder click handler with
        ' cmdAddFolder as the sender. SuppressKeyPress stops the Enter from reaching KeyPress and
        ' the text box.
        If e.KeyValue = 13 Then
            AddFolderButton_Click(cmdAddFolder, New EventArgs())
            e.SuppressKeyPress = True
        End If
    End Sub

End Class
End Namespace
