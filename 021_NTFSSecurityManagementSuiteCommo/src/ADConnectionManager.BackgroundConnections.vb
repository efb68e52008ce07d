' Keeps the saved domain and forest connection lists, held in the shared ConnectionTable and
' ForestConnectionTable DataTables, and reconnects them silently over LDAP. The reconnect routines
' walk a table row by row and choose either the logon-context bind or a saved profile's password.
' They then call the matching binding function and mark rows whose saved-profile bind succeeds as
' "Connected". The domain-list routines open an ADODB connection to the Access file or the SQL
' Server database chosen by BackEndDatabase, and read or add tblADDomains rows. They release the
' connection through the close helpers for that same backend. Failures are written through
' WriteToLog instead of being raised to callers.
#Region "Imports"

Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.DirectoryServices
Imports System.DirectoryServices.ActiveDirectory
Imports System.Security.Principal

#End Region

Partial Public Class ADConnectionManager

#Region "Variable declaration"

#End Region

#Region "Variables"

    Private Shared be As String

#End Region

#Region "Public Procedures"

    ''' <summary>
    ''' Asks the user to confirm, then removes every ForestConnectionTable row whose DC Name matches
    ''' and redraws the grid through LoadExistingForestConnection; the redraw also runs when the
    ''' user answers No.
    ''' </summary>
    Public Shared Sub DeleteForestConnectionEntry(ByVal DCName As String, ByVal dgGrid As System.Windows.Forms.DataGridView)

        Dim Row() As DataRow

        Try

            ' With no entries there is nothing to delete, so the method returns before prompting
            ' and leaves the grid as it is.
            If ForestConnectionTable.Rows.Count <= 0 Then
                Exit Sub
            End If

            If MessageBox.Show("Do you want to delete '" & DCName & "' from the list?", GStr_MsgCap, MessageBoxButtons.YesNo, MessageBoxIcon.Information) = Windows.Forms.DialogResult.Yes Then

                ' Select returns a separate array of the matches, so removing those rows from the
                ' table inside the loop does not disturb the iteration; the brackets are needed
                ' because the column name contains a space.
                Row = ForestConnectionTable.Select("[DC Name]=" & Quotes(DCName))
                For Each trow As DataRow In Row
                    ForestConnectionTable.Rows.Remove(trow)
                Next

            End If

            Call LoadExistingForestConnection(dgGrid)

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "DeleteForestConnectionEntry")
        Finally
            Row = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Copies one saved forest entry into a ForestConnectSelInfo and shows frmForestEnumeration
    ''' modally with OperationMode 1 so the user can change it, then redraws the grid from the table
    ''' once the dialog closes.
    ''' </summary>
    Public Shared Sub EditExistingForestConnection(ByVal strDCName As String, ByVal dgConnectEntries As DataGridView)

        Dim objForestconnSelInfo As New ForestConnectSelInfo
        ' The form is created before the lookup, so when no row matches it is never shown and is
        ' only disposed in the Finally block.
        Dim objConnDetails As New frmForestEnumeration
        Dim NewRow() As DataRow

        Try

            If ForestConnectionTable.Rows.Count <= 0 Then
                Exit Sub
            End If

            Call processupdater.OnProcessStatusUpdate("Collecting existing connection information...")

            NewRow = ForestConnectionTable.Select("[DC Name]=" & Quotes(strDCName))
            For Each trow As DataRow In NewRow
                Call processupdater.OnProcessStatusUpdate("Loading connection information...")
                objForestconnSelInfo.OperationMode = 1
                ' The DC name is copied only when column 1 does not hold "1"; otherwise the info
                ' object keeps its default DCName.
                If Not String.Equals(trow(1).ToString(), "1", StringComparison.InvariantCultureIgnoreCase) Then
                    objForestconnSelInfo.DCName = trow(0).ToString()
                End If
                ' Columns 2 and 4 hold boolean text; any value other than "True", in any letter
                ' case, counts as False.
                If String.Equals(trow(2).ToString(), "True", StringComparison.InvariantCultureIgnoreCase) Then
                    objForestconnSelInfo.Connect = True
                Else
                    objForestconnSelInfo.Connect = False
                End If
                ' Unlike the other columns this one goes through CType, so a DBNull here raises an
                ' exception, which skips the dialog and the grid reload and is only logged.
                If String.Equals(CType(trow(4), String), "True", StringComparison.InvariantCultureIgnoreCase) Then
                    objForestconnSelInfo.StoreApplet = True
                Else
                    objForestconnSelInfo.StoreApplet = False
                End If
                objForestconnSelInfo.UserName = trow(3).ToString()
                objConnDetails.ConnectInfo = objForestconnSelInfo
                ' ShowDialog blocks until the user closes the form; disposing it and clearing the
                ' reference afterwards keeps the Finally block from disposing it a second time.
                objConnDetails.ShowDialog()
                objConnDetails.Dispose()
                objConnDetails = Nothing
                ' Only the first matching row is edited, even if several rows share the DC name.
                Exit For
            Next

            LoadExistingForestConnection(dgConnectEntries)

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "EditExistingForestConnection")
        Finally
            If objConnDetails IsNot Nothing Then
                objConnDetails.Dispose()
            End If
            objConnDetails = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Re-binds the saved domain entries in ConnectionTable without any dialog; nothing happens
    ''' while IsFirstTimeLoad is set.
    ''' </summary>
    Public Shared Sub ConnectUsingInVisibleMode()

        Dim blnResult As Boolean = True
        Dim objConnentry As DataRow
        Dim strDomain As String = String.Empty
        Dim DomainName As String = String.Empty
        Dim Password As String
        Dim blnIsLocal As Boolean = False
        Dim blnIsSavedApplet As Boolean = False
        Dim strDefaultClientLocation As String = String.Empty

        Try

            If Not IsFirstTimeLoad Then

                'we are using some information that stored in certain variables which we are pointing here.
                'now lets connect with the domain.

                If ADConnectionManager.ConnectionTable.Rows.Count > 0 Then
                    ' Column 0 is the domain, 3 the logon-context flag, 4 the account or profile
                    ' name and 5 the saved-credential flag; CBool accepts "True" or "False" text,
                    ' and any other text throws, ending the whole loop in the Catch.
                    For Each objConnentry In ADConnectionManager.ConnectionTable.Rows

                        strDomain = objConnentry(0).ToString()
                        DomainName = objConnentry(0).ToString()
                        blnIsLocal = CBool(objConnentry(3).ToString())
                        strDefaultClientLocation = objConnentry(4).ToString()
                        blnIsSavedApplet = CBool(objConnentry(5).ToString())

                        ' Logon-context entries bind with the current Windows identity, so the
                        ' session password is not used by the bind, and their outcome is not
                        ' written back; saved-credential entries are marked Connected only when
                        ' the profile exists and the bind succeeds; entries with neither flag are
                        ' left untouched.
                        If blnIsLocal Then
                            'we know that the domain is selected as Local. using invisibility mode, so make the connection once again here.
                            MakeBindingInvisibleMode(strDomain, strDefaultClientLocation, StrSessionPassword, True, processupdater.UpdaterUI)
                        ElseIf blnIsSavedApplet Then
                            'this means that the option is for using outside profile so get the list existing profiles and check with it.
                            Password = String.Empty
                            ' The same column-4 value serves both as the profile key for the
                            ' password lookup and as the user name for the LDAP bind.
                            If ProfileManagment.IsProfileExists(strDefaultClientLocation) Then
                                Password = ProfileManagment.GetPasswordForProfile(strDefaultClientLocation)
                                If MakeBindingInvisibleMode(strDomain, strDefaultClientLocation, Password, False, processupdater.UpdaterUI) Then
                                    ADConnectionManager.UpdateConnectionTable(strDomain, "Connected")
                                End If
                            End If
                        End If
                    Next
                End If

            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ConnectUsingInVisible")
        End Try

    End Sub

    ''' <summary>
    ''' Reads the two flags for one domain into the ByRef arguments. Rows.Find needs the table's
    ''' primary key and returns Nothing when no row matches; IndexOf(Nothing) then gives -1, so for
    ''' an unknown or empty name the caller's variables keep whatever values they already held.
    ''' </summary>
    Public Shared Sub FindLogonContextAndAppletStatus(ByVal strDomainName As String, ByRef blnIsLocal As Boolean, ByRef blnIsSavedApplet As Boolean)
        'This procedure is to find out if the profile is stored as local or needed to save as an applet.
        Dim intRowNum As Integer
        Try

            If Not String.IsNullOrEmpty(strDomainName) Then

                If ADConnectionManager.ConnectionTable.Rows.Count > 0 Then

                    intRowNum = ADConnectionManager.ConnectionTable.Rows.IndexOf(ADConnectionManager.ConnectionTable.Rows.Find(strDomainName))

                    If intRowNum > -1 Then
                        blnIsLocal = CBool(ADConnectionManager.ConnectionTable.Rows(intRowNum)("Is LogonContext"))
                        blnIsSavedApplet = CBool(ADConnectionManager.ConnectionTable.Rows(intRowNum)("Is Credential Saved"))
                    End If
                End If

            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "FindLogonContextAndAppletStatus")
        End Try
    End Sub

    ''' <summary>
    ''' Forest counterpart of ConnectUsingInVisibleMode. Here the logon-context flag sits in column
    ''' 2, the account or profile name in column 3 and the saved-credential flag in column 4, and
    ''' successful saved-profile binds are recorded through UpdateForestConnectionTable.
    ''' </summary>
    Public Shared Sub ConnectUsingInVisibleModeForDomains()

        Dim blnResult As Boolean = True
        Dim objConnentry As DataRow
        Dim strDomain As String
        Dim Password As String
        Dim blnIsLocal As Boolean
        Dim blnIsSavedApplet As Boolean
        Dim strDefaultClientLocation As String

        Try

            If Not IsFirstTimeLoad Then

                'we are using some information that stored in certain variables which we are pointing here.
                'now lets connect with the domain.

                If ADConnectionManager.ForestConnectionTable.Rows.Count > 0 Then

                    For Each objConnentry In ADConnectionManager.ForestConnectionTable.Rows

                        strDomain = String.Empty
                        blnIsLocal = False
                        blnIsSavedApplet = False
                        strDefaultClientLocation = String.Empty

                        strDomain = objConnentry(0).ToString()
                        blnIsLocal = CBool(objConnentry(2).ToString())
                        strDefaultClientLocation = objConnentry(3).ToString()
                        blnIsSavedApplet = CBool(objConnentry(4).ToString())

                        ' As with domains, a logon-context bind is attempted but its outcome is
                        ' not recorded; only the saved-profile path changes the status column.
                        If blnIsLocal Then
                            'we know that the domain is selected as Local. using invisibility mode, so make the connection once again here.
                            MakeForestBindingInvisibleMode(strDomain, strDefaultClientLocation, StrSessionPassword, True, processupdater.UpdaterUI)
                        ElseIf blnIsSavedApplet Then
                            'this means that the option is for using outside profile so get the list existing profiles and check with it.
                            Password = String.Empty
                            If ProfileManagment.IsProfileExists(strDefaultClientLocation) Then
                                Password = ProfileManagment.GetPasswordForProfile(strDefaultClientLocation)
                                If MakeForestBindingInvisibleMode(strDomain, strDefaultClientLocation, Password, False, processupdater.UpdaterUI) Then
                                    ADConnectionManager.UpdateForestConnectionTable(strDomain, "Connected")
                                End If
                            End If
                        End If

                    Next
                End If

            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ConnectUsingInVisibleModeForDomains")
        End Try

    End Sub

    Public Shared Sub MakeBackGroundConnections()

        Try

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "MakeBackGroundConnections")
        End Try


    End Sub

    ''' <summary>
    ''' Same lookup as FindLogonContextAndAppletStatus, run against ForestConnectionTable with the
    ''' DC name as the key; a missing row leaves both ByRef flags unchanged.
    ''' </summary>
    Public Shared Sub FindLogonContextAndAppletStatusForForest(ByVal strDCName As String, ByRef blnIsLocal As Boolean, ByRef blnIsSavedApplet As Boolean)
        'This procedure is to find out if the profile is stored as local or needed to save as an applet.
        Dim intRowNum As Integer
        Try

            If Not String.IsNullOrEmpty(strDCName) Then

                If ADConnectionManager.ForestConnectionTable.Rows.Count > 0 Then

                    intRowNum = ADConnectionManager.ForestConnectionTable.Rows.IndexOf(ADConnectionManager.ForestConnectionTable.Rows.Find(strDCName))

                    If intRowNum > -1 Then
                        blnIsLocal = CBool(ADConnectionManager.ForestConnectionTable.Rows(intRowNum)("Is LogonContext"))
                        blnIsSavedApplet = CBool(ADConnectionManager.ForestConnectionTable.Rows(intRowNum)("Is Credential Saved"))
                    End If
                End If

            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "FindLogonContextAndAppletStatusForForest")
        End Try
    End Sub

    ''' <summary>
    ''' Writes a status text such as "Connected" into the ForestConnectionTable row keyed by
    ''' strDCName.
    ''' </summary>
    Public Shared Sub UpdateForestConnectionTable(ByVal strDCName As String, ByVal ConnectionState As String)

        Dim intRowNum As Integer

        Try

            If Not String.IsNullOrEmpty(strDCName) Then

                If ADConnectionManager.ForestConnectionTable.Rows.Count > 0 Then

                    ' When no row has this key, Find returns Nothing, the index becomes -1 and the
                    ' indexer on the next line throws, so the miss only shows in the log.
                    intRowNum = ADConnectionManager.ForestConnectionTable.Rows.IndexOf(ADConnectionManager.ForestConnectionTable.Rows.Find(strDCName))
                    ADConnectionManager.ForestConnectionTable.Rows(intRowNum).Item("Connection Status") = ConnectionState
                    ' AcceptChanges works on the whole table, so any other pending edits or
                    ' removed rows in ForestConnectionTable are committed at the same time and
                    ' their RowState returns to Unchanged.
                    ADConnectionManager.ForestConnectionTable.AcceptChanges()

                End If

            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "UpdateForestConnectionTable")
        End Try

    End Sub

    ''' <summary>
    ''' Fills DomainList with the distinct domain names stored in tblADDomains. When ABForced is
    ''' True, both the domain and server tables are emptied first, and an empty domain table is
    ''' refilled by LoadADDomainList before reading. Names already in DomainList stay and are not
    ''' added twice: with "A" present and rows "A" and "B" stored, the list ends as "A", "B". The
    ''' result is set to True at the start and not changed afterwards, so failures show only in the
    ''' log.
    ''' </summary>
    Public Shared Function GetDomainsADForScanProfile(ByRef DomainList As List(Of String), ByRef ABForced As Boolean) As Boolean
        'This function will be used for bring the list of domains to fill in the CB in home screen
        'The function will get domain names from the database and then it will try to get the DC name for that domain.
        'If DC name is null then we will attempt to reconnect with the domain.
        On Error GoTo Handle
        Dim blnFound As Boolean
        Dim objConn = Nothing
        Dim objRs = Nothing
        Dim lngCount As Long
        Dim blnIsOpen As Boolean = False
        Dim strTableName As Object = String.Empty
        GetDomainsADForScanProfile = True
        If ABForced Then
            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                Zap("tblADDomains", CurrentPath("NTFSSAMain.lst", True), "")
                Zap("tblADServers", CurrentPath("NTFSSAMain.lst", True), "")
            ElseIf BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                ZapSQLTable("[" & GetSQLTablesName() & "MainDB" & "tblADDomains" & "]", GetSQLDBName(), "")
                ZapSQLTable("[" & GetSQLTablesName() & "MainDB" & "tblADServers" & "]", GetSQLDBName(), "")
            End If
        End If

        ' strTableName stays empty for Access, so the same query names [tblADDomains] there and
        ' the prefixed MainDBtblADDomains table on SQL Server.
        If BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            strTableName = GetSQLTablesName() & "MainDB"
        End If
        If Not HasData("Select * from [" & strTableName & "tblADDomains]", IIf(BackEndDatabase = mGlob.backendDatabase.MSAccess, CurrentPath("NTFSSAMain.lst", True), GetSQLDBName())) Then
            Call LoadADDomainList()
        End If

        If BackEndDatabase = mGlob.backendDatabase.MSAccess Then

            ' objConn and objRs are late-bound, so the ADODB members used below are resolved at
            ' run time; on SQL Server the connection comes from OpenDBConnectionEx instead.
            objConn = CreateObject("ADODB.Connection")
            objRs = CreateObject("ADODB.Recordset")

            blnIsOpen = OpenConnection(objConn, CurrentPath("NTFSSAMain.lst", True))
        ElseIf BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            blnIsOpen = OpenDBConnectionEx(objConn, GetSQLDBName())
        End If

        If blnIsOpen Then

            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                ' Access opens a read-only, forward-only client cursor, which is all the loop
                ' needs, since it only reads "Domain Name" and moves forward.
                blnFound = OpenRecordSet(objRs, "Select distinct * from tblADDomains", objConn, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockReadOnly, CursorLocationEnum.adUseClient)
            ElseIf BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                blnFound = OpenRecordsetEx(objConn, objRs, "Select distinct * from [" & strTableName & "tblADDomains]")
            End If

            If blnFound Then
                lngCount = 0

                While Not objRs.EOF
                    If Not DomainList.Contains(objRs("Domain Name").Value) Then
                        DomainList.Add(objRs("Domain Name").Value)
                    End If

                    objRs.MoveNext()
                End While
            End If

        End If

' Any runtime error jumps to Handle, which logs it and resumes here, so the recordset and
' connection are closed on both the normal and the error path.
Finished:
        If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            CloseRecordset(objRs, True)
        Else
            CloseRecordsetEx(objRs)
        End If


        If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            CloseConnection(objConn)
        Else
            CloseDBConnectionEx(objConn)
        End If


        Exit Function
Handle:
        WriteToLog(Err.Number, Err.Description, "NTFS AUDTIOR-mGlob", "GetDomainsADForScanProfile")
        Resume Finished
    End Function

    Public Shared Function MakeBindingInvisibleMode(ByVal strDomainName As String, ByVal Username As String, ByVal Password As String, Optional ByVal IsLocal As Boolean = False, Optional ByVal ParentWindow As System.Windows.Forms.IWin32Window = Nothing) As Boolean

        Dim domEntry As DirectoryServices.DirectoryEntry
        Dim bln As Boolean = False
        domEntry = New DirectoryEntry()
        Dim strDefaultDC As String = String.Empty

        Try

            strDefaultDC = GetPDCName(strDomainName, False)

            If Not String.IsNullOrEmpty(strDefaultDC) Then
                strDefaultDC = strDefaultDC.Replace("\\", "").Trim()
            End If

            If String.IsNullOrEmpty(strDefaultDC) Then
                WriteToLog(0, "The specified domain does not exist or cannot be contacted.", MODULE_NAME, "MakeBindingInVisibleMode for domain=" & strDomainName)
                Exit Function
            End If

            ' The placeholder entry created at declaration is released before being replaced; the
            ' Finally block disposes whichever instance is current.
            domEntry.Dispose()
            ' With IsLocal the bind uses the current Windows identity, and Username and Password
            ' are ignored.
            If Not IsLocal Then
                If Not String.IsNullOrEmpty(strDefaultDC) Then
                    domEntry = New DirectoryEntry("LDAP://" & strDefaultDC, Username, Password)
                End If
            Else
                If Not String.IsNullOrEmpty(strDefaultDC) Then
                    domEntry = New DirectoryEntry("LDAP://" & strDefaultDC)
                End If
            End If

            ' DirectoryEntry binds lazily, so reading Guid is what contacts the server, and a
            ' failed bind throws into the Catch; a Guid's text is never empty, so reaching this
            ' check means success.
            If domEntry IsNot Nothing Then
                If domEntry.Guid.ToString() IsNot Nothing Then
                    If Not String.IsNullOrEmpty(domEntry.Guid.ToString()) Then
                        bln = True
                    End If
                End If
            End If

        Catch ex As Exception

            ' When the error is -2147023677 and a DC name is known, the network connection to
            ' \\<dc> is cancelled forcibly through WNetCancelConnection2; bln is then set to False
            ' regardless, so the function still reports failure.
            If Not Err.Number = -2147467259 Then

                If Err.Number = -2147023677 AndAlso Not String.IsNullOrEmpty(strDefaultDC) Then
                    'here close the local connection
                    Dim strComputer As String = String.Empty

                    strComputer = strDefaultDC

                    If Not String.IsNullOrEmpty(strComputer) Then
                        bln = Not (WNetCancelConnection2("\\" & strComputer, 0, True) = 0)
                    End If

                End If

            End If

            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "MakeBindingInvisibleMode for domain=" & strDomainName)
            bln = False
        Finally
            If domEntry IsNot Nothing Then
                domEntry.Dispose()
            End If
        End Try

        Return bln

    End Function

    Public Shared Function MakeForestBindingInvisibleMode(ByVal strDCName As String, ByVal Username As String, ByVal Password As String, Optional ByVal IsLocal As Boolean = False, Optional ByVal ParentWindow As System.Windows.Forms.IWin32Window = Nothing) As Boolean

        Dim domEntryRoot As DirectoryServices.DirectoryEntry = Nothing

        MakeForestBindingInvisibleMode = False

        Try

            If Not IsLocal Then

                If Not String.IsNullOrEmpty(strDCName) Then

                    If Not String.IsNullOrEmpty(Username) AndAlso Not String.IsNullOrEmpty(Password) Then
                        domEntryRoot = New DirectoryEntry("LDAP://" & strDCName & "/RootDSE", Username, Password, AuthenticationTypes.ServerBind)
                    Else
                        domEntryRoot = New DirectoryEntry("LDAP://" & strDCName & "/RootDSE")
                    End If

                Else
                    domEntryRoot = New DirectoryEntry("LDAP://RootDSE")
                End If

            Else

                domEntryRoot = New DirectoryEntry("LDAP://" & strDCName & "/RootDSE")

            End If

            ' As in MakeBindingInvisibleMode, reading Guid forces the bind; any exception is
            ' logged and the result stays False.
            If domEntryRoot IsNot Nothing Then
                If domEntryRoot.Guid.ToString() IsNot Nothing Then
                    If Not String.IsNullOrEmpty(domEntryRoot.Guid.ToString()) Then
                        MakeForestBindingInvisibleMode = True
                    End If
                End If
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "MakeForestBindingInvisibleMode for DC=" & strDCName)
            MakeForestBindingInvisibleMode = False
        Finally
            If domEntryRoot IsNot Nothing Then
                domEntryRoot.Dispose()
            End If
        End Try

    End Function

    ''' <summary>
    ''' Starts processupdater with the "IVMODE" key; an exception from the start is logged rather
    ''' than passed on.
    ''' </summary>
    Public Shared Sub ShowStatusForExistingBindings()

        Try
            'This is to show the status which is done for IVMODE.
            processupdater.StartProcess(Nothing, "IVMODE", Nothing)

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ShowStatusForExistingBindings")
        End Try

    End Sub

    ''' <summary>
    ''' Same as ShowStatusForExistingBindings, with the "DOMENUM" key.
    ''' </summary>
    Public Shared Sub ShowStatusForDomainEnumeration()

        Try
            'This is to show the status of domain enumeration
            processupdater.StartProcess(Nothing, "DOMENUM", Nothing)

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ShowStatusForDomainEnumeration")
        End Try

    End Sub

    ''' <summary>
    ''' Wraps LoadADDomainList between two status messages; if it throws, the closing message is
    ''' never sent and the error is logged.
    ''' </summary>
    Public Shared Sub MakeDomainEnumeration()

        Try

            'here update the UI
            Call processupdater.OnProcessStatusUpdate("Initializing domain enumeration....")

            Call LoadADDomainList()

            'here update the UI
            Call processupdater.OnProcessStatusUpdate("Finishing domain enumeration....")


            Exit Sub

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "MakeDomainEnumeration")
        End Try

    End Sub

    ''' <summary>
    ''' Adds the domains of the current forest to tblADDomains, skipping any whose NetBIOS name is
    ''' already stored. It then calls GetConnectedForestEntries while the connection is still open.
    ''' The recordset and connection are closed through the backend-specific helpers on both the
    ''' success path and the Catch path.
    ''' </summary>
    Public Shared Sub LoadADDomainListWithUpdater()

        Dim objADService As DirectoryEntry = New DirectoryEntry()
        Dim objConn = Nothing
        Dim objRs = Nothing
        Dim blnOpen As Boolean = False
        Dim blnFound As Boolean = False
        Dim strSQL As String = String.Empty
        Dim FLDomains As System.DirectoryServices.ActiveDirectory.DomainCollection
        Dim domain As System.DirectoryServices.ActiveDirectory.Domain
        Dim FLForest As System.DirectoryServices.ActiveDirectory.Forest
        Dim strDomain As String

        Try

            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objConn = CreateObject("ADODB.Connection")
                objRs = CreateObject("ADODB.Recordset")
                blnOpen = OpenConnection(objConn, CurrentPath("NTFSSAMain.lst", True))
            ElseIf BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                blnOpen = OpenDBConnectionEx(objConn, GetSQLDBName())
            End If

            If blnOpen Then

                If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ' The "where 1=2" filter returns no rows; the recordset is opened only so
                    ' AddNew and Update have the table's columns, and the optimistic lock on
                    ' Access lets rows be written.
                    blnFound = OpenRecordSet(objRs, "select * from [" & "tblADDomains" & "]" & " where 1=2", objConn, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockOptimistic, CursorLocationEnum.adUseClient)
                ElseIf BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    blnFound = OpenRecordsetEx(objConn, objRs, "select * from [" & GetSQLTablesName() & "MainDB" & "tblADDomains" & "]" & " where 1=2")
                End If

                If blnFound Then

                    'here we are going to enumerate the domains list using default forest.
                    FLForest = Forest.GetCurrentForest()
                    ' Forest.GetCurrentForest uses the forest of the current security context; if
                    ' it cannot be reached, the exception ends the method through the Catch.
                    FLDomains = FLForest.Domains

                    For Each domain In FLDomains

                        strDomain = String.Empty
                        ' The DNS name from the forest is turned into a NetBIOS name, which
                        ' becomes the key checked against the table.
                        strDomain = GetNetBiosDomainName(domain.Name.ToString(), String.Empty, String.Empty, String.Empty, Nothing)

                        If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                            strSQL = "Select * from [tblADDomains] where [Domain Name]=" & Quotes(strDomain)
                        Else
                            strSQL = "Select * from [" & GetSQLTablesName() & "MainDB" & "tblADDomains" & "]" & " where [Domain Name]=" & Quotes(strDomain)
                        End If

                        ' HasData runs a separate query for each domain. A row is added only when
                        ' no stored row has this NetBIOS name and the name is not empty, so a
                        ' second run adds nothing new.
                        If Not HasData(strSQL, IIf(BackEndDatabase = mGlob.backendDatabase.MSAccess, CurrentPath("NTFSSAMain.lst", True), GetSQLDBName())) AndAlso Not String.IsNullOrEmpty(strDomain) Then

                            Call objRs.Addnew()
                            objRs("Domain Name") = strDomain
                            ' The "Forest Name" column receives the domain's own DNS name from the
                            ' enumeration.
                            objRs("Forest Name") = domain.Name.ToString()
                            Call objRs.Update()
                        End If

                    Next

                    GetConnectedForestEntries()

                End If

                If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseRecordset(objRs, True)
                Else
                    CloseRecordsetEx(objRs)
                End If


            End If

            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseConnection(objConn)
            Else
                CloseDBConnectionEx(objConn)
            End If

            Exit Sub

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadADDomainListWithUpdater")
            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseRecordset(objRs, True)
                CloseConnection(objConn)
            Else
                CloseRecordsetEx(objRs)
                CloseDBConnectionEx(objConn)
            End If
            Exit Sub
        Finally

            If objConn IsNot Nothing Then
                objConn = Nothing
            End If
            If objRs IsNot Nothing Then
                objRs = Nothing
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Lists domains for each saved forest entry that is currently connected, using the shared
    ''' ForestEnumUserName and ForestEnumPassword fields as working storage, which keep the last
    ''' processed row's values after the loop.
    ''' </summary>
    Public Shared Sub GetConnectedForestEntriesWithUpdater()

        Dim strState As String = String.Empty
        Dim blnIsLocal As Boolean = False
        Dim strDCName As String = String.Empty 'Domain name of PDC
        Dim row As DataRow

        Try

            If ADConnectionManager.ForestConnectionTable.Rows.Count > 0 Then

                For Each row In ADConnectionManager.ForestConnectionTable.Rows

                    If row IsNot Nothing Then

                        ' Column 3 seeds the user name and the password is cleared each pass, so a
                        ' password from the previous row is never reused.
                        ADConnectionManager.ForestEnumUserName = row(3).ToString()
                        strState = row(5).ToString()
                        blnIsLocal = CBool(row(2).ToString())
                        strDCName = row(0).ToString()
                        ADConnectionManager.ForestEnumPassword = String.Empty

                        ' String.Equals here is ordinal and case-sensitive, so only the exact text
                        ' "Connected" in column 5 qualifies.
                        If String.Equals(strState, "Connected") Then
                            Call FindCredentialsofForestConnectionManager(strDCName, ADConnectionManager.ForestEnumUserName, ADConnectionManager.ForestEnumPassword)

                            ' The domain listing runs only when both shared fields are non-empty
                            ' after the credential lookup, so entries without a stored user and
                            ' password are skipped.
                            If Not String.IsNullOrEmpty(ADConnectionManager.ForestEnumUserName) AndAlso Not String.IsNullOrEmpty(ADConnectionManager.ForestEnumPassword) Then
                                GetADDomainListForConnectedEntries(False, blnIsLocal, strDCName, ADConnectionManager.ForestEnumUserName, ADConnectionManager.ForestEnumPassword)
                            End If

                        End If

                    End If

                Next

            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetConnectedForestEntriesWithUpdater")
        End Try


    End Sub


#End Region


End Class
