Imports NTFSSecurityManagementSuiteCommon.mGlob
Imports NTFSSecurityManagementSuiteCommon.ADConnectionManager
Imports NTFSSuiteDomainScanner
Imports Microsoft.VisualBasic.Compatibility


Namespace NtfsSecurityReports
Partial Module ReportHelpers

    ''' <summary>
    ''' This function returns whether the account name is the well known SID or not
    ''' </summary>
    ''' <param name="InputName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IsWellKnownSID(ByVal InputName As String) As Boolean
        Dim blnIsWellKnownSID As Boolean = False
        Try
            If String.Equals(InputName, "Everyone", StringComparison.InvariantCultureIgnoreCase) Then
                blnIsWellKnownSID = True
                Exit Try
            End If
            If String.Equals(InputName, "Null Authority", StringComparison.InvariantCultureIgnoreCase) Then
                blnIsWellKnownSID = True
                Exit Try
            End If
            If String.Equals(InputName, "Nobody", StringComparison.InvariantCultureIgnoreCase) Then
                blnIsWellKnownSID = True
                Exit Try
            End If
            If String.Equals(InputName, "World Authority", StringComparison.InvariantCultureIgnoreCase) Then
                blnIsWellKnownSID = True
                Exit Try
            End If
            If String.Equals(InputName, "Local Authority", StringComparison.InvariantCultureIgnoreCase) Then
                blnIsWellKnownSID = True
                Exit Try
            End If
            If String.Equals(InputName, "Local", StringComparison.InvariantCultureIgnoreCase) Then
                blnIsWellKnownSID = True
                Exit Try
            End If
            If String.Equals(InputName, "Console Logon", StringComparison.InvariantCultureIgnoreCase) Then
                blnIsWellKnownSID = True
                Exit Try
            End If
            If String.Equals(InputName, "Creator Authority", StringComparison.InvariantCultureIgnoreCase) Then
                blnIsWellKnownSID = True
                Exit Try
            End If
            If String.Equals(InputName, "Creator Owner", StringComparison.InvariantCultureIgnoreCase) Then
                blnIsWellKnownSID = True
                Exit Try
            End If
            If String.Equals(InputName, "Creator Group", StringComparison.InvariantCultureIgnoreCase) Then
                blnIsWellKnownSID = True
                Exit Try
            End If
            If String.Equals(InputName, "Creator Owner Server", StringComparison.InvariantCultureIgnoreCase) Then
                blnIsWellKnownSID = True
                Exit Try
            End If
            If String.Equals(InputName, "Creator Group Server", StringComparison.InvariantCultureIgnoreCase) Then
                blnIsWellKnownSID = True
                Exit Try
            End If
            If String.Equals(InputName, "Owner Rights", StringComparison.InvariantCultureIgnoreCase) Then
                blnIsWellKnownSID = True
                Exit Try
            End If
            If String.Equals(InputName, "Non-unique Authority", StringComparison.InvariantCultureIgnoreCase) Then
                blnIsWellKnownSID = True
                Exit Try
            End If
            If String.Equals(InputName, "NT Authority", StringComparison.InvariantCultureIgnoreCase) Then
                blnIsWellKnownSID = True
                Exit Try
            End If
            If String.Equals(InputName, "Dialup", StringComparison.InvariantCultureIgnoreCase) Then
                blnIsWellKnownSID = True
                Exit Try
            End If
            If String.Equals(InputName, "Network", StringComparison.InvariantCultureIgnoreCase) Then
                blnIsWellKnownSID = True
                Exit Try
            End If
            If String.Equals(InputName, "Batch", StringComparison.InvariantCultureIgnoreCase) Then
                blnIsWellKnownSID = True
                Exit Try
            End If
            If String.Equals(InputName, "Interactive", StringComparison.InvariantCultureIgnoreCase) Then
                blnIsWellKnownSID = True
                Exit Try
            End If
            If String.Equals(InputName, "Logon Session", StringComparison.InvariantCultureIgnoreCase) Then
                blnIsWellKnownSID = True
                Exit Try
            End If
            If String.Equals(InputName, "Service", StringComparison.InvariantCultureIgnoreCase) Then
                blnIsWellKnownSID = True
                Exit Try
            End If
            If String.Equals(InputName, "Anonymous", StringComparison.InvariantCultureIgnoreCase) Then
                blnIsWellKnownSID = True
                Exit Try
            End If
            If String.Equals(InputName, "Proxy", StringComparison.InvariantCultureIgnoreCase) Then
                blnIsWellKnownSID = True
                Exit Try
            End If
            If String.Equals(InputName, "Principal Self", StringComparison.InvariantCultureIgnoreCase) Then
                blnIsWellKnownSID = True
                Exit Try
            End If
            If String.Equals(InputName, "Authenticated Users", StringComparison.InvariantCultureIgnoreCase) Then
                blnIsWellKnownSID = True
                Exit Try
            End If
            If String.Equals(InputName, "Restricted Code", StringComparison.InvariantCultureIgnoreCase) Then
                blnIsWellKnownSID = True
                Exit Try
            End If
            If String.Equals(InputName, "Terminal Server Users", StringComparison.InvariantCultureIgnoreCase) Then
                blnIsWellKnownSID = True
                Exit Try
            End If
            If String.Equals(InputName, "Remote Interactive Logon", StringComparison.InvariantCultureIgnoreCase) Then
                blnIsWellKnownSID = True
                Exit Try
            End If
            If String.Equals(InputName, "This Organization", StringComparison.InvariantCultureIgnoreCase) Then
                blnIsWellKnownSID = True
                Exit Try
            End If
            If String.Equals(InputName, "Local System", StringComparison.InvariantCultureIgnoreCase) Then
                blnIsWellKnownSID = True
                Exit Try
            End If
            If String.Equals(InputName, "NT Authority", StringComparison.InvariantCultureIgnoreCase) Then
                blnIsWellKnownSID = True

                Exit Try
            End If
            If String.Equals(InputName, "Service", StringComparison.InvariantCultureIgnoreCase) Then
                blnIsWellKnownSID = True
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "IsWellKnownSID")
        End Try
        Return blnIsWellKnownSID
    End Function

    ''' <summary>
    ''' This function returns whether the account name contains invalid character or not
    ''' </summary>
    ''' <param name="strAccountName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function HasInvalidAccountNameChars(ByVal strAccountName As String) As Boolean
        Dim blnResult As Boolean
        Try
            blnResult = False
            If strAccountName.IndexOfAny(New Char() {"/"c, """"c, "["c, "]"c, ":"c, "|"c, "<"c, ">"c, "+"c, "="c, ";"c, ","c, "?"c, "*"c, "@"c}) = -1 Then
                blnResult = False
                Exit Try
            End If
            blnResult = True

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "HasInvalidAccountNameChars")
        End Try
        Return blnResult
    End Function

    ''' <summary>
    ''' This function deletes database files that are temporary created by the product. these files created when reuse enumeration data option is uncheck
    ''' </summary>
    ''' <param name="strAppPath"></param>
    ''' <remarks></remarks>
    Public Sub DeleteAllTempDBsInAppPath(ByVal strAppPath As String)
        Try
            'Get the files that are having the extension '*.ark'           
            Dim strFiles() As String = IO.Directory.GetFiles(strAppPath, "*.ark")
            'First check whether the reuse enumeration data is enabled 
            If My.Settings.ReuseEnumeration = True Then
                Dim strFile As String = ""
                'declare a variable to verify if GObj_DataHandler is null or not
                Dim blnIsDataHandlerNull As Boolean
                'check GObj_DataHandler iv null
                If GObj_DataHandler Is Nothing Then
                    GObj_DataHandler = New NTFSAuditorManager.DataHandler
                    GObj_DataHandler.GStr_Path = strAppPath 'set the path
                    blnIsDataHandlerNull = True 'set the value
                End If
                'Call Datahandler dbname function to get the dbname
                strFile = GObj_DataHandler.DbName("Enumerator") 'get the database file path.
                'Loop through the strFiles array and delete the temp db files
                For Each dbFile As String In strFiles
                    'check whether the path of the file is not equals the actual database file
                    If String.Compare(IO.Path.GetFileName(strFile), IO.Path.GetFileName(dbFile), True, System.Globalization.CultureInfo.InvariantCulture) <> 0 Then
                        Kill(dbFile) 'delete the db file
                    End If
                Next
                'check whether blnIsDataHandlerNull is true
                If blnIsDataHandlerNull = True Then
                    'set nothing to the GObj_DataHandler object if blnIsDataHandlerNull is true.
                    GObj_DataHandler = Nothing
                End If
            Else
                Dim strFilePath As String = ""
                'get the current directory path and delete all temp dbs in it
                Kill(CurrentPath(strFilePath) & "\*.ark")
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "NTFSSecurityManagementSuite-Main-mGlob", "DeleteAllTempDBsInAppPath")
        End Try
    End Sub

    Public Sub ShowAccountProfileMgr()
        Try

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "ShowAccountProfileMgr")
        End Try
    End Sub

    ''' <summary>
    ''' This function returns the Account Profiles
    ''' </summary>
    ''' <param name="lstAccountProfiles"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetSavedAccountProfiles(ByRef lstAccountProfiles As List(Of String)) As Boolean
        Dim blnReturn As Boolean = False
        Dim objUserProfile As New UserProfile
        Try
            lstAccountProfiles.Clear()
            objUserProfile.AppPath = CurrentPath("")
            objUserProfile.ErrorLogFileName = CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True)
            objUserProfile.GetSavedUserProfile(lstAccountProfiles)
            If lstAccountProfiles.Count > 0 Then
                blnReturn = True
            Else
                blnReturn = False
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetSavedAccountProfiles")
        End Try
        Return blnReturn
    End Function

    ''' <summary>
    ''' This function load the saved account profiles to the combo box
    ''' </summary>
    ''' <param name="objComboBox"></param>
    ''' <remarks></remarks>
    Public Sub LoadSavedAccountProfiles(ByRef objComboBox As ComboBox)
        Dim strProfile As String
        Dim lstAccountProfiles As New List(Of String)
        Dim intCounter As Integer = 0
        Dim lngIndex As Long = 0


        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Try

            objComboBox.Items.Clear()
            If GetSavedAccountProfiles(lstAccountProfiles) Then
                objComboBox.Items.Add(New VB6.ListBoxItem("--Select a Profile--", -1))
                If lstAccountProfiles.Count > 0 Then
                    For Each strProfile In lstAccountProfiles
                        objComboBox.Items.Add(strProfile)
                    Next
                    Exit Sub
                End If
            Else
                objComboBox.Items.Add(New VB6.ListBoxItem(EMPTY_PROFILE, -1))
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "LoadSavedAccountProfiles")
        Finally
            If objComboBox.Items.Count > 0 Then
                objComboBox.SelectedIndex = 0
            End If
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' This function create the account profile and then update the combo box
    ''' </summary>
    ''' <param name="objCombo"></param>
    ''' <remarks></remarks>
    Public Sub CreateAccountProfile(ByVal objCombo As ComboBox)
        Dim blnUpdate As Boolean = False
        Dim objUserProfile As UserProfile
        Dim strProfileName As String = String.Empty
        Dim lngIndex As Long
        Try
            objUserProfile = New UserProfile
            objUserProfile.AppPath = CurrentPath("")
            objUserProfile.ErrorLogFileName = CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True)
            objUserProfile.CreateNewAccountProfile(strProfileName)
            objUserProfile = Nothing
            LoadSavedAccountProfiles(objCombo)
            If objCombo.Items.Count > 0 AndAlso (Not String.IsNullOrEmpty(strProfileName)) Then
                lngIndex = objCombo.FindStringExact(strProfileName)
                If lngIndex >= 0 Then
                    objCombo.SelectedIndex = lngIndex
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "CreateAccountProfile")
        End Try
    End Sub

    ''' <summary>
    ''' This function edits the account profile
    ''' </summary>
    ''' <param name="StrProfileName"></param>
    ''' <remarks></remarks>
    Public Function EditAccountProfile(ByVal StrProfileName As String)
        Dim objUserProfile As UserProfile
        Dim blnResult As Boolean = False
        Try
            objUserProfile = New UserProfile
            objUserProfile.AppPath = CurrentPath("")
            objUserProfile.ErrorLogFileName = CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True)
            If IsSavedAccountProfileExists(StrProfileName) Then
                If objUserProfile.EditExistingProfile(StrProfileName) Then
                    blnResult = True
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "EditAccountProfile")
        End Try
        Return blnResult
    End Function

    ''' <summary>
    ''' This function checks whether the saved profile name exists or not
    ''' </summary>
    ''' <param name="ProfileName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function IsSavedAccountProfileExists(ByVal ProfileName As String) As Boolean
        Dim blnExists As Boolean = False
        Dim strCondition As String = String.Empty
        Dim strDBName As String = String.Empty
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                strDBName = CurrentPath(ENTERPRISE_USER_PROFILE_DATABASE, True)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                strDBName = GetSQLDBName()
            End If
            strCondition = "[Profile Name]=" & Quotes(ProfileName)
            'check whether the record count is not zero
            If GetRecordCount(IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, "[tblUserSavedProfiles]", "[" & GetSQLTablesName() & "SCPRUSERtblUserSavedProfiles]"), strDBName, strCondition) > 0 Then
                blnExists = True
            Else
                blnExists = False
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "IsSavedAccountProfileExists")
        End Try
        Return blnExists
    End Function

    ''' <summary>
    ''' This function returns the total record count of the table
    ''' </summary>
    ''' <param name="strTableName"></param>
    ''' <param name="strDatabase"></param>
    ''' <param name="strCondition"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function GetRecordCount(ByVal strTableName As String, ByVal strDatabase As String, ByVal strCondition As String) As Integer
        Dim objCon As Object = Nothing
        Dim objRs As Object = Nothing
        Dim blnResult As Boolean
        Dim blnResult1 As Boolean = False
        Dim intRetn As Integer = 0
        On Error GoTo ErrSaveSelection 'when an error occurs, it goes to the error handler
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            objCon = CreateObject("ADODB.Connection")
            objRs = CreateObject("ADODB.RecordSet")
            blnResult = OpenConnection(objCon, strDatabase)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            blnResult = OpenDBConnectionEx(objCon, strDatabase)
        End If
        'check whether 'Open Connection' returns true
        If blnResult = True Then
            objRs = CreateObject("ADODB.RecordSet") 'create Recordset object
            objRs = objCon.Execute("Select distinct count(*) as Field1 from " & strTableName & IIf(Len(strCondition) > 0, " Where " & strCondition, "")) 'get the total record by executingthe sql stmt
            '' Read the records below
            If Not objRs Is Nothing Then
                If objRs.State Then
                    If Not objRs.EOF Then
                        'get the total records from the record set
                        intRetn = CInt(objRs("Field1").Value)
                    End If
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        blnResult1 = True
                        CloseRecordset(objRs, blnResult1)
                    Else
                        CloseRecordsetEx(objRs)
                    End If
                End If
            End If
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseConnection(objCon) 'close the DbConnection object
            Else
                CloseDBConnectionEx(objCon)
            End If
        End If
ExitHandler: '
        GetRecordCount = intRetn
        If Not objCon Is Nothing Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseConnection(objCon) 'close the DbConnection object
            Else
                CloseDBConnectionEx(objCon)
            End If
        End If
        If Not objCon Is Nothing Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                blnResult1 = True
                CloseRecordset(objRs, blnResult1)
            Else
                CloseRecordsetEx(objRs)
            End If
        End If
        Exit Function
        'handle the errors if any
ErrSaveSelection:
        WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetRecordCount") 'Write to the Log
        intRetn = -1
        Resume ExitHandler
    End Function

    ''' <summary>
    ''' This function returns the account profile users
    ''' </summary>
    ''' <param name="ProfileName"></param>
    ''' <param name="dctUserAccount"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetSavedUserAccounts(ByVal ProfileName As String, ByRef dctUserAccount As Dictionary(Of String, List(Of String))) As Boolean
        Dim objUserProfile As New UserProfile
        Dim blnResult As Boolean = False
        Try
            objUserProfile.AppPath = CurrentPath("")
            objUserProfile.ErrorLogFileName = CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True)
            If objUserProfile.GetProfileDetails(ProfileName, dctUserAccount) Then
                blnResult = True
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetSavedUserAccounts")
        End Try
        Return blnResult
    End Function


    ''' <summary>
    ''' This function handles the saving of account list for the scan profile
    ''' </summary>
    ''' <param name="objListView"></param>
    ''' <param name="strTaskName"></param>
    ''' <param name="strReportID"></param>
    ''' <param name="strDBName"></param>
    ''' <param name="blnHideIdenticalPermissions"></param>
    ''' <remarks></remarks>
    Public Sub SaveAccountsListForScanProfile(ByRef objListView As ListView, ByVal strTaskName As String, ByVal strReportID As String, ByVal strDBName As String, Optional ByVal blnHideIdenticalPermissions As Boolean = True)
        Dim intIndex As Short
        Dim objCon As Object = Nothing
        Dim objRsEnum As Object = Nothing
        Dim strResourcePath As String

        On Error Resume Next 'when an error occurs, it proceeds to the next line

        ''Delete the records from the database.
        DeleteTableRows("tblAccountsList", strDBName, "[ReportID] = " & Quotes(strReportID))

        objCon = CreateObject("ADODB.Connection") 'create Connection object
        If OpenConnection(objCon, strDBName) Then 'open the database
            'create recordset Object
            objRsEnum = CreateObject("ADODB.Recordset")
            If OpenRecordSet(objRsEnum, "Select * from [tblAccountsList] where 1=2", objCon, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic) Then 'Open the resource table
                For intIndex = 0 To objListView.Items.Count - 1 'loop through the listview items
                    objRsEnum.AddNew() 'add new record in the recordset
                    'check whether task name empty
                    If Not ISEmpty(Trim(strTaskName)) Then
                        objRsEnum("TaskName").Value = strTaskName 'store task name in the recordset
                    End If
                    'set the value that are selected
                    strResourcePath = String.Empty
                    strResourcePath = objListView.Items(intIndex).SubItems(1).Tag
                    If Not String.IsNullOrEmpty(strResourcePath) Then
                        'check whether the path starts with "\\" 
                        If strResourcePath.StartsWith("\\") = True Then
                            strResourcePath = strResourcePath.Remove(0, 2) 'remove the starting "\\"
                        End If
                    End If
                    objRsEnum("ServerName").Value = strResourcePath
                    objRsEnum("Account Name").Value = objListView.Items(intIndex).Text
                    objRsEnum("ReportID").Value = strReportID
                    objRsEnum.Update() 'update the record
                Next
                If Not blnHideIdenticalPermissions Then
                    objRsEnum.AddNew()

                    If Not ISEmpty(Trim(strTaskName)) Then
                        objRsEnum("TaskName").Value = strTaskName
                    End If
                    objRsEnum("Account Name").Value = "Same as parent"
                    objRsEnum("ReportID").Value = strReportID
                    objRsEnum.Update()
                End If
                CloseRecordset(objRsEnum) 'close the recordset
            End If
            CloseConnection(objCon) 'close the connection if the database successfully opened
        End If
    End Sub
End Module
End Namespace
