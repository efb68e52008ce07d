' Stores and reads evaluation-mode domain and computer lists in a data file through late-bound ADO
' objects, formats the in-memory evaluation computer dictionary for display, loads and writes
' backend database settings through a settings XML file, and fills a tree view with computers
' according to the current enumeration mode. The three database functions share one pattern: On
' Error GoTo sends failures to a handler that logs, sets the result to False and resumes at a
' cleanup label. That label closes the recordset and connection only when
' ADConnectionManager.BackEndDatabase is MSAccess, a value that GetConfigOptions assigns.
' SaveEvaluationComputersName writes the table that GetAppEvalComputerList reads back.
Imports System.Xml
Imports System.ServiceProcess
Imports System.IO
Imports System.Security.AccessControl
Imports VB = Microsoft.VisualBasic
Imports NTFSSecurityManagementSuiteCommon

Namespace NtfsSecurityReports
Partial Module ReportHelpers

    '' Save the evaluation computer details
    ''------------------------------------------------------------------------
    Public Function SaveEvaluationComputersName(ByVal EvalComputers As Dictionary(Of String, String)) As Boolean
        ''Declare the variable
        Dim bIsUpdated As Boolean = False
        ' Both objects start as Nothing so the cleanup label can run even when an error strikes
        ' before they are created.
        Dim objConnection As Object = Nothing
        Dim objRS As Object = Nothing
        ' The result stays False unless at least one row is written, so an empty dictionary
        ' returns False.
        SaveEvaluationComputersName = False
        Dim bIsOpen As Boolean = False
        Dim strDomain As String = String.Empty
        On Error GoTo ErrorHandler
        ' DeleteTableRows runs before the count check, so it is called on every invocation,
        ' including when the dictionary is empty.
        DeleteTableRows("tblEvalComputerInfo", mGlob.CurrentPathNew("NTFSSAevn.dat", True), "")
        If EvalComputers.Count > 0 Then
            objConnection = CreateObject("ADODB.Connection")
            bIsOpen = OpenConnection(objConnection, mGlob.CurrentPathNew("NTFSSAevn.dat", True))
            If bIsOpen = True Then
                objRS = CreateObject("ADODB.Recordset")
                ' The WHERE 1=2 filter returns no rows. The recordset is opened only so AddNew can
                ' append to it, not to read existing data.
                bIsOpen = OpenRecordSet(objRS, "SELECT * FROM [tblEvalComputerInfo] WHERE 1=2", objConnection, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                For Each ComputerName As String In EvalComputers.Keys
                    ' The key comes from the same dictionary, so TryGetValue always finds it here
                    ' and fills strDomain.
                    EvalComputers.TryGetValue(ComputerName, strDomain)
                    ' bIsOpen now holds the recordset open result. If the open failed, the loop
                    ' still walks the keys but adds nothing, and the function returns False.
                    If (bIsOpen) Then
                        objRS.AddNew()
                        objRS("Domain Name") = strDomain
                        objRS("Server Name") = ComputerName
                        objRS.Update()
                        ' Setting True on each pass means a single successful Update is enough for
                        ' the function to report success.
                        SaveEvaluationComputersName = True
                    End If
                Next
            End If
        End If
' This label is reached both on the normal path and through Resume after an error, so cleanup
' happens exactly once either way.
Err_Renamed:
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            CloseRecordset(objRS, True)
        End If
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            CloseConnection(objConnection)
        End If
        Exit Function
ErrorHandler:
        ' The error is logged and the result is forced to False, even if some rows were already
        ' updated before the failure.
        mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "SaveEvaluationComputersName")
        SaveEvaluationComputersName = False
        Resume Err_Renamed
    End Function

    ''Get detail from evaluation mode Eval
    ''------------------------------------------------------------------------

    Public Function GetAppEvalDomainList(ByRef varEvaluationDomainList As Object) As Boolean
        On Error GoTo ErrorHandler

        ''''Declare variable
        Dim objConnection As Object = Nothing
        Dim objRs As Object = Nothing
        Dim bIsOpen As Boolean = False
        Dim bVal As Boolean = False
        Dim nRow As Short

        ''Initialize the variable
        GetAppEvalDomainList = False

        ''Check the variable is nothing
        If Not IsNothing(varEvaluationDomainList) Then
            ' A ByRef array left from an earlier call is cleared first. If the table has no rows,
            ' the caller gets Nothing back while the function still returns True.
            varEvaluationDomainList = Nothing
        End If

        ''create connection object
        objConnection = CreateObject("ADODB.Connection")

        '================
        'Connect to the EVAL database file.

        bIsOpen = OpenConnection(objConnection, mGlob.CurrentPath("NTFSSAevn.dat", True))

        If bIsOpen = True Then

            objRs = CreateObject("ADODB.Recordset")
            ' The value 3 is the ADO client-side cursor location.
            objRs.CursorLocation = 3
            bVal = OpenRecordSet(objRs, "SELECT * FROM [tblEvalInfo]", objConnection, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly)

            If bVal Then
                If Not objRs.EOF And Not objRs.Bof Then
                    ' The array is sized to one element, index 0, only when the recordset has
                    ' rows. This matches the loop limit below.
                    ReDim varEvaluationDomainList(0)
                End If
                nRow = 0
                ''Get current Machine name list from database
                Do While Not objRs.EOF And nRow < 1
                    varEvaluationDomainList(nRow) = ValueOrDefault(objRs("Domain Name").Value, Nothing)
                    nRow = nRow + 1
                    objRs.MoveNext()
                Loop

                GetAppEvalDomainList = True
            End If
        End If

err_Renamed:
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            CloseRecordset(objRs, True)
        End If
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            CloseConnection(objConnection)
        End If
        Exit Function

ErrorHandler:
        mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetAppEvalDomainList")
        GetAppEvalDomainList = False
        Resume err_Renamed
    End Function

    ''Get detail from evaluation mode
    ''------------------------------------------------------------------------

    Public Function GetAppEvalComputerList(ByRef EvaluationComputerList As Dictionary(Of String, String)) As Boolean
        ' The caller must pass an existing dictionary, because entries are added to it directly.
        ' Entries already in it are kept.
        On Error GoTo ErrorHandler
        Dim objConnection As Object = Nothing
        Dim objRs As Object = Nothing
        Dim bIsOpen As Boolean = False
        Dim bVal As Boolean = False
        Dim nRow As Short
        GetAppEvalComputerList = False
        objConnection = CreateObject("ADODB.Connection")
        bIsOpen = OpenConnection(objConnection, mGlob.CurrentPathNew("NTFSSAevn.dat", True))
        If bIsOpen = True Then
            objRs = CreateObject("ADODB.Recordset")
            objRs.CursorLocation = 3
            bVal = OpenRecordSet(objRs, "SELECT * FROM [tblEvalComputerInfo]", objConnection, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly)
            If bVal Then
                nRow = 0
                'Get current Machine name list from database
                Do While Not objRs.EOF And nRow < 3
                    If Not EvaluationComputerList.ContainsKey(CStr(objRs("Server Name").Value)) Then
                        EvaluationComputerList.Add(CStr(objRs("Server Name").Value), CStr(objRs("Domain Name").Value))
                        nRow = nRow + 1
                    End If
                    objRs.MoveNext()
                Loop
                ' A read with zero rows still returns True, leaving the dictionary unchanged.
                GetAppEvalComputerList = True
            End If
        End If
Err_Renamed:
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            CloseRecordset(objRs, True)
        End If
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            CloseConnection(objConnection)
        End If
        Exit Function
' An error partway through the loop returns False, but any entries added before the error stay in
' the caller's dictionary.
ErrorHandler:
        mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetAppEvalComputerList")
        GetAppEvalComputerList = False
        Resume Err_Renamed
    End Function

    ''Make formated Evaluation server name
    ''------------------------------------------------------------------------

    Public Function MakeFormattedEvalServerName() As String
        ''Intialize the variable
        MakeFormattedEvalServerName = String.Empty
        Try
            For Each ComputerName As String In AppConstants.EvalComputers.Keys
                Dim strDomain As String = String.Empty
                AppConstants.EvalComputers.TryGetValue(ComputerName, strDomain)
                ' Each entry is prepended, so the output is in reverse enumeration order. Example:
                ' {S1: D1, S2: D2} gives "D1\S1 , " after the first pass and "D2\S2 , D1\S1 , "
                ' after the second.
                MakeFormattedEvalServerName = strDomain & "\" & ComputerName & " , " & MakeFormattedEvalServerName
            Next
            ''Remove the last comma
            If MakeFormattedEvalServerName.EndsWith(" , ") Then
                ' This trims the trailing " , " left by the last prepend, so the example becomes
                ' "D2\S2 , D1\S1". An empty dictionary yields an empty string.
                MakeFormattedEvalServerName = MakeFormattedEvalServerName.Remove(MakeFormattedEvalServerName.Length - 3, 3)
            End If
        Catch ex As Exception
            ' On failure the exception is only logged, and the caller gets whatever text was built
            ' before the error.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "MakeFormattedEvalServerName")
        End Try
    End Function

    ''get COnfigs option for managing
    ''------------------------------------------------------------------------

    Public Sub GetConfigOptions()
        Dim isWindowsAuth As Boolean
        Dim isNewDB As Boolean
        Try
            ' If the settings file is missing, it is created first from the current
            ' ADConnectionManager values with MDB_DATABASE as the database. The Windows-auth flag
            ' is True when CurrentAuthMode is 0.
            If IO.File.Exists(IO.Path.Combine(mGlob.CurrentPath("Settings", True), "SQLServerDetails.xml")) = False Then
                mGlob.CheckandCreateDatabaseSettings(IO.Path.Combine(mGlob.CurrentPath("Settings", True), "SQLServerDetails.xml"), MDB_DATABASE, CBool(IIf(ADConnectionManager.CurrentAuthMode = 0, True, False)), ADConnectionManager.SQLServerName, ADConnectionManager.SQLServerUserName, ADConnectionManager.EnumerationMode, CUInt(ADConnectionManager.SQLDatabaseCreation), ADConnectionManager.LastlogonFilterDate, ADConnectionManager.IncludeLastlogonFilterDate, CStr(IIf(ADConnectionManager.DisplayModules = mGlob.ModulesToDisplay.ShowAll, "ShowAll", "LicensedOnly")), ADConnectionManager.IsADDomainControllers, ADConnectionManager.IsADServers, ADConnectionManager.IsADWorkstations, False)
            End If

            ' Both flags are reset because FindDatabase receives them ByRef and fills them from
            ' the settings file.
            isWindowsAuth = False
            isNewDB = False

            ' Properties passed ByRef are written back after the call, so SQLServerName and
            ' SQLServerUserName take the values read from the file. A return of MDB_DATABASE
            ' selects MSAccess, and any other value selects SQL Server.
            Select Case StartupModule.FindDatabase(IO.Path.Combine(mGlob.CurrentPath("Settings", True), "SQLServerDetails.xml"), isWindowsAuth, ADConnectionManager.SQLServerName, ADConnectionManager.SQLServerUserName, isNewDB)

                Case MDB_DATABASE
                    ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess
                Case Else
                    ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer
            End Select

            ' The new-database flag from the file decides whether the SQL database is marked as
            ' needing creation or as already existing.
            If isNewDB = True Then
                ADConnectionManager.SQLDatabaseCreation = mGlob.SQLDatabaseCreation.REQUIRED_CREATION
            Else
                ADConnectionManager.SQLDatabaseCreation = mGlob.SQLDatabaseCreation.ALREADY_EXISTS
            End If

            If isWindowsAuth = False Then
                ADConnectionManager.CurrentAuthMode = mGlob.AuthenticationMode.SQLAuthentication
                ' With SQL authentication, the password is not kept in the settings file. It is
                ' looked up by the user name just loaded.
                ADConnectionManager.SQLServerUserPassword = ProfileManagment.GetPasswordForProfile(ADConnectionManager.SQLServerUserName)
            Else
                ADConnectionManager.CurrentAuthMode = mGlob.AuthenticationMode.WindowsAuthentication
            End If
        Catch ex As Exception
            ' Any failure is only logged, so backend and authentication fields may be left partly
            ' updated from this call.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetConfigOptions")
        End Try
    End Sub

    ''Set Config options for mange
    ''------------------------------------------------------------------------

    Public Sub SetConfigOptions(ByVal strdatabase As String)
        Try
            ' When the settings file does not exist yet, it is created with MDB_DATABASE and the
            ' Sub exits, so strdatabase is ignored on that call. Only later calls record the
            ' requested database.
            If IO.File.Exists(IO.Path.Combine(mGlob.CurrentPath("Settings", True), "SQLServerDetails.xml")) = False Then
                mGlob.CheckandCreateDatabaseSettings(IO.Path.Combine(mGlob.CurrentPath("Settings", True), "SQLServerDetails.xml"), MDB_DATABASE, CBool(IIf(ADConnectionManager.CurrentAuthMode = 0, True, False)), ADConnectionManager.SQLServerName, ADConnectionManager.SQLServerUserName, ADConnectionManager.EnumerationMode, CUInt(ADConnectionManager.SQLDatabaseCreation), ADConnectionManager.LastlogonFilterDate, ADConnectionManager.IncludeLastlogonFilterDate, CStr(IIf(ADConnectionManager.DisplayModules = mGlob.ModulesToDisplay.ShowAll, "ShowAll", "LicensedOnly")), ADConnectionManager.IsADDomainControllers, ADConnectionManager.IsADServers, ADConnectionManager.IsADWorkstations, False)
                Exit Sub
            End If
            ' The file is rewritten from the current ADConnectionManager state plus strdatabase,
            ' so any manager fields changed since loading are saved as well.
            mGlob.CheckandCreateDatabaseSettings(IO.Path.Combine(mGlob.CurrentPath("Settings", True), "SQLServerDetails.xml"), strdatabase, CBool(IIf(ADConnectionManager.CurrentAuthMode = 0, True, False)), ADConnectionManager.SQLServerName, ADConnectionManager.SQLServerUserName, ADConnectionManager.EnumerationMode, CUInt(ADConnectionManager.SQLDatabaseCreation), ADConnectionManager.LastlogonFilterDate, ADConnectionManager.IncludeLastlogonFilterDate, CStr(IIf(ADConnectionManager.DisplayModules = mGlob.ModulesToDisplay.ShowAll, "ShowAll", "LicensedOnly")), ADConnectionManager.IsADDomainControllers, ADConnectionManager.IsADServers, ADConnectionManager.IsADWorkstations, False)

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "SetConfigOptions")
        End Try
    End Sub

    '-----------------------------------------------------------------------------------------------------------------',
    'PROCEDURE NAME : FillTreeWithComputersEXForShares
    '------------------------------------------------------------------------------------------------------------------',
    'DESCRIPTION    : This procedure is used to show/get the computers in the specified domain, workgroup or computer group.
    'PARAMETERS     : ATTreeView                -  Holds the handle of the TreeView Control.
    '                 ANodeDomain               -  Holds the instance of the Root/Domain node.
    '                 AStr_SelPict              -  Holds the information about the icon to be displayed.
    '                 AStr_DomainName           -  Holds the Domain name
    '                 ABWithRoot                -  True - The root Node (Domain/Computer) plus all the child nodes.
    '                                              False - Only the Child Nodes.
    '------------------------------------------------------------------------------------------------------------------

    Public Sub FillTreeWithComputersEXForShares(ByRef ATTreeView As TreeView, _
                                                ByRef ANodeDomain As TreeNode, _
                                                Optional ByRef ABWithSelectedPicture As Boolean = True, _
                                                Optional ByRef AStr_SelPict As String = "greencomputer", _
                                                Optional ByRef AStr_DomainName As String = "", _
                                                Optional ByRef ABWithRoot As Boolean = True, _
                                                Optional ByRef IsCompareACL As Boolean = False, _
                                                Optional ByRef ModifyPermissions As Boolean = False)

        ' The wait cursor and LockWindowUpdate suspend redrawing of the whole form while nodes are
        ' added. Both are undone at the end of this Sub.
        Cursor.Current = Cursors.WaitCursor
        ATTreeView.Refresh()
        LockWindowUpdate(ATTreeView.FindForm.Handle.ToInt32())

        ' Processing stays True for the whole fill and is reset at the end of this Sub.
        Processing = True
        ' The enumeration mode picks one of three paths: direct population for AD mode,
        ' credential-based enumeration for NTFS domain mode, and the locally stored list for any
        ' other mode.
        If ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.ADModeEnumeration Then

            If ModifyPermissions Then
                PopulateComputersInDomain(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot, IsCompareACL, ModifyPermissions)
            Else
                PopulateComputersInDomain(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot, IsCompareACL, False)
            End If

        ElseIf ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.NTFS_DOMAIN_ENUMERATION Then
            Dim varGroupName As String = String.Empty
            Dim gbool As Boolean

            ' The group to enumerate is the root node's text when the root is included and
            ' present. Otherwise it is the domain name passed in.
            If (ABWithRoot And (Not ANodeDomain Is Nothing)) Then
                varGroupName = ANodeDomain.Text
            Else
                varGroupName = AStr_DomainName
            End If

            If ADConnectionManager.GetBindingOptions(varGroupName, False, Nothing, True) = True Then
                Dim _strUsername As String
                Dim _strPassword As String

                ' The stored credentials are cleared before GetBindingCredentials fills the locals
                ' ByRef. The results are then copied back into ADConnectionManager for
                ' ShowStatusEnumeration.
                ADConnectionManager.ServerEnumUserName = String.Empty
                ADConnectionManager.ServerEnumPassword = String.Empty
                _strUsername = ADConnectionManager.ServerEnumUserName
                _strPassword = ADConnectionManager.ServerEnumPassword
                gbool = False

                ADConnectionManager.GetBindingCredentials(varGroupName, _strUsername, _strPassword, gbool)

                ADConnectionManager.ServerEnumPassword = _strPassword
                ADConnectionManager.ServerEnumUserName = _strUsername
                ADConnectionManager.IsLocalBinding = gbool

                ' Enumeration runs before AddNodesForShares, so the tree is built from the freshly
                ' enumerated data.
                Call ADConnectionManager.ShowStatusEnumeration("enumerateex", ADConnectionManager.ServerEnumUserName, ADConnectionManager.ServerEnumPassword, ADConnectionManager.IsLocalBinding, ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)

                AddNodesForShares(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot, IsCompareACL, ModifyPermissions)

            Else
                ' When no binding options exist for the group, its rows in tblADServers are
                ' removed first. AddNodesForShares therefore builds from a list without that
                ' domain's entries.
                Call DeleteTableRows("tblADServers", mGlob.CurrentPath("NTFSSAMain.lst", True), "[Domain Name]=" & Quotes(varGroupName))
                AddNodesForShares(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot, IsCompareACL, ModifyPermissions)

                ' AddNodesForShares marks the domain node with "domainerror" when nothing was
                ' found. The first child node is then relabelled and given error icons so the
                ' empty result is visible.
                If ANodeDomain.ImageKey = "domainerror" Then
                    ANodeDomain.FirstNode.Text = "No Servers/Workstations found"
                    ANodeDomain.ImageKey = "domainerror"
                    ANodeDomain.FirstNode.ImageKey = "computererror"
                    ANodeDomain.FirstNode.SelectedImageKey = "computererror"
                End If
            End If

        Else

            ' Modes other than the two enumeration modes skip enumeration and build the nodes
            ' straight from existing data.
            AddNodesForShares(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot, IsCompareACL, ModifyPermissions)

            If ANodeDomain.ImageKey = "domainerror" Then
                ANodeDomain.FirstNode.Text = "No Servers/Workstations found"
                ANodeDomain.ImageKey = "domainerror"
                ANodeDomain.FirstNode.ImageKey = "computererror"
                ANodeDomain.FirstNode.SelectedImageKey = "computererror"
            End If
        End If

        ' The form is re-enabled and window updates are unlocked by passing 0, which restores
        ' drawing after the lock set at the start.
        ATTreeView.FindForm.Enabled = True
        Processing = False
        LockWindowUpdate(0)
        Cursor.Current = Cursors.Default
    End Sub

End Module
End Namespace
