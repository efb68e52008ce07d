' Fills a tree view with domain names read from the back-end database, which is either Access or
' SQL Server as chosen by ADConnectionManager.BackEndDatabase, and first asks a COM component to
' rebuild the domain list when the table is empty or has just been cleared. The rest of the module
' shows one shared tooltip for profile combo boxes, loads saved share and user profile names, and
' loads the details of one share profile. Each of these uses a ShareProfile or UserProfile object
' that is given the application path and error log file before it is queried. Failures are passed
' to WriteToLog and come back as False or an empty result rather than as exceptions.
Imports NTFSSecurityManagementSuiteCommon
Imports NTFSSuiteDomainScanner

Namespace NtfsSecurityReports
Partial Module ReportHelpers

    ''' <summary>
    ''' The result is set to True at the start and no later statement changes it, so the early exit
    ''' and the error path also return True. NetExtend, booTreeView and the calling form's name
    ''' decide where the "Domains" node goes and how each domain node is keyed.
    ''' </summary>
    Private Function PopulateDomainNodes(ByRef tv As TreeView, _
                                 ByRef NetExtend As Boolean, _
                                 ByRef booTreeView As Boolean, _
                                 ByRef strImageKey As String, ByRef DeleteTable As Boolean) As Boolean

        ' Any runtime error jumps to Handler, which logs it and resumes at exit_proc so the
        ' recordset and connection are still closed.
        On Error GoTo Handler

        Dim nodNewMember As New TreeNode()
        Dim nodSlash As New TreeNode()
        Dim conTmp As Object
        Dim rsTmp As Object
        Dim webserver As String = String.Empty
        Dim tmpCon As Object = Nothing
        Dim tmpRst As Object = Nothing
        Dim AllReady As Boolean = False
        Dim Res As Boolean = False

        PopulateDomainNodes = True

        Dim DBPath As String

        ' Clearing the domain and server tables means HasData below finds no rows, so the domain
        ' list is always rebuilt when DeleteTable is True.
        If DeleteTable = True Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                DeleteTableRows("tblDomains", CurrentPath("NTFSSAMain.lst", True), "")
                DeleteTableRows("tblServers", CurrentPath("NTFSSAMain.lst", True), "")

                ' This query is used only to test whether domain rows already exist; the rows for
                ' the tree are read by a separate query further down.
                webserver = NTFS_MDB_DOMAIN_QUERY

            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then

                ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName() & "MainDBtblDomains]", ADConnectionManager.GetSQLDBName, "")
                ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName() & "MainDBtblServers]", ADConnectionManager.GetSQLDBName, "")
                webserver = "Select * from [" & ADConnectionManager.GetSQLTablesName() & "MainDBtblDomains]"

            End If

        Else
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                webserver = NTFS_MDB_DOMAIN_QUERY
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                webserver = "Select * from [" & ADConnectionManager.GetSQLTablesName() & "MainDBtblDomains]"
            End If
        End If

        ' IIf evaluates both branches, so GetSQLDBName and CurrentPath both run whichever back end
        ' is active.
        DBPath = CStr(IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer, ADConnectionManager.GetSQLDBName(), CurrentPath("NTFSSAMain.lst", True)))

        If HasData(webserver, DBPath) = False Then

            ' The refresh time is recorded only when the list is rebuilt for the "greencomputer"
            ' image key.
            If Trim(strImageKey) = "greencomputer" Then
                TreeLastRefreshed = Now
            End If

            conTmp = CreateObject("NTFSSecSuiteSupport.ARKInfo")
            conTmp.ErrorLogFileName = CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True)

            If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then

                conTmp.IsMDB = True
            Else
                conTmp.IsMDB = False

                ' "where 1=2" matches no row but still returns the table's columns; this empty
                ' recordset is handed to the component as rsSQLConnct. If it cannot be opened, the
                ' function leaves before any tree work.
                If GetSQLRecordSet(tmpCon, tmpRst, ADConnectionManager.GetSQLDBName, "Select * from [" & ADConnectionManager.GetSQLTablesName() & "MainDBtblDomains] where 1=2") = False Then
                    Exit Function
                End If

                conTmp.rsSQLConnct = tmpRst
            End If

            conTmp.GetDomainList(CurrentPath("NTFSSAMain.lst", True))

            ' Only the SQL Server branch opened the temporary recordset and connection, so only
            ' that branch closes them here.
            If ADConnectionManager.BackEndDatabase <> mGlob.backendDatabase.MSAccess Then
                CloseRecordsetEx(tmpRst)
                CloseDBConnectionEx(tmpCon)
            End If

            conTmp = Nothing

        End If

        ' Once the list is known to exist, the domains are read back from the store and turned
        ' into tree nodes.
        conTmp = CreateObject("ADODB.Connection")
        rsTmp = CreateObject("ADODB.Recordset")

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

            conTmp = CreateObject("ADODB.Connection")
            rsTmp = CreateObject("ADODB.Recordset")

            AllReady = OpenConnection(conTmp, GObj_DataHandler.DbName("DomainList"))

            If AllReady = True Then
                Res = OpenRecordSet(rsTmp, NTFS_MDB_DOMAIN_QUERY, conTmp, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly)
            End If

        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then

            AllReady = OpenDBConnectionEx(conTmp, GObj_DataHandler.SingleSQLDbName("DomainList"))

            If AllReady = True Then
                Res = OpenRecordsetEx(conTmp, rsTmp, "Select * from [" & ADConnectionManager.GetSQLTablesName() & "MainDBtblDomains]")
            End If

        End If

        ' Both the connection and the recordset must have opened; if either failed, the loop is
        ' skipped and only the cleanup runs.
        If AllReady = True Then
            If Res = True Then

                While Not rsTmp.EOF

                    ' There are three layouts. With NetExtend, "Domains" goes under the first root
                    ' node. With booTreeView alone, it goes at top level and its children get
                    ' empty keys. With neither flag, it goes at top level and its children are
                    ' keyed by domain name.
                    If (booTreeView Or NetExtend) Then


                        If (NetExtend) Then

                            ' The "Slash" group node is created once per tree and then reused. The
                            ' "dots" image replaces strImageKey on this node, and its font is
                            ' bold.
                            If Not tv.Nodes(0).Nodes.ContainsKey("Slash") Then
                                nodSlash = tv.Nodes(0).Nodes.Add("Slash", "Domains", strImageKey, strImageKey)
                                nodSlash.ImageKey = "dots"
                                nodSlash.SelectedImageKey = "dots"
                                nodSlash.NodeFont = New System.Drawing.Font("Tahoma", 8, FontStyle.Bold)
                                nodSlash.Text += String.Empty
                            End If

                            ' A domain is skipped if a node already exists under its plain name or
                            ' under its "D"-prefixed name, which is the name frmChooseComputers
                            ' gives it below. For example, domain "CORP" is skipped if key "CORP"
                            ' or "DCORP" exists.
                            If Not tv.Nodes(0).Nodes.ContainsKey(rsTmp("Domain Name").Value) AndAlso Not tv.Nodes(0).Nodes.ContainsKey("D" & rsTmp("Domain Name").Value) Then
                                nodNewMember = tv.Nodes(0).Nodes.Add(rsTmp("Domain Name").Value, rsTmp("Domain Name").Value, strImageKey, strImageKey)
                            End If

                        Else

                            If Not tv.Nodes.ContainsKey("Slash") Then
                                nodSlash = tv.Nodes.Add("Slash", "Domains", strImageKey, strImageKey)
                                nodSlash.ImageKey = "dots"
                                nodSlash.SelectedImageKey = "dots"
                                nodSlash.NodeFont = New System.Drawing.Font("Tahoma", 8, FontStyle.Bold)
                                nodSlash.Text += String.Empty
                            End If

                            If Not tv.Nodes("Slash").Nodes.ContainsKey(rsTmp("Domain Name").Value) Then
                                nodNewMember = tv.Nodes("Slash").Nodes.Add("", rsTmp("Domain Name").Value, strImageKey, strImageKey)
                            End If

                        End If

                    Else

                        If Not tv.Nodes.ContainsKey("Slash") Then
                            nodSlash = tv.Nodes.Add("Slash", "Domains", strImageKey, strImageKey)
                            nodSlash.ImageKey = "dots"
                            nodSlash.SelectedImageKey = "dots"
                            nodSlash.NodeFont = New System.Drawing.Font("Tahoma", 8, FontStyle.Bold)
                            nodSlash.Text += String.Empty
                        End If

                        If Not tv.Nodes("Slash").Nodes.ContainsKey(rsTmp("Domain Name").Value) AndAlso Not tv.Nodes("Slash").Nodes.ContainsKey("D" & rsTmp("Domain Name").Value) Then
                            nodNewMember = tv.Nodes("Slash").Nodes.Add(rsTmp("Domain Name").Value, rsTmp("Domain Name").Value, strImageKey, strImageKey)
                        End If


                    End If

                    ' In computer-picking mode, each domain node gets one "Searching computers..."
                    ' child with the "torch" image. The ContainsKey test stops a second one being
                    ' added to the same node.
                    If (booTreeView = False) Then

                        If (nodNewMember.Nodes.ContainsKey("Searching computers...") = False) Then
                            nodNewMember.Nodes.Add("Searching computers...", "Searching computers...", "torch", "torch")
                        End If

                        ' Inside frmChooseComputers the key gets a "D" prefix, which is why the
                        ' duplicate checks above also test the "D"-prefixed name.
                        If (tv.FindForm().Name = "frmChooseComputers") Then
                            nodNewMember.Name = "D" & nodNewMember.Text
                        End If

                    Else
                        ' In tree-view mode the key is set to the domain text so that later runs
                        ' find the node with ContainsKey.
                        nodNewMember.Name = nodNewMember.Text
                    End If

                    rsTmp.MoveNext()

                End While

            End If
        End If
        nodSlash.Expand()

' Cleanup picks the close routines that match the back end, because the two back ends open their
' objects through different helpers.
exit_proc:

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            CloseRecordset(rsTmp, True)
            CloseConnection(conTmp)
        Else
            CloseRecordsetEx(rsTmp)
            CloseDBConnectionEx(conTmp)
        End If

        Exit Function

Handler:

        WriteToLog(Err.Number, Err().Description, "mGlob", "GetDomainsEXWithSeperator")
        Resume exit_proc

    End Function

    ''' <summary>
    ''' All four ShowTip wrappers show the same message and title with an info icon. They differ
    ''' only in the type of their combo box parameter, which is not read.
    ''' </summary>
    Public Sub ShowTipForComputerProfile(ByVal infotip As System.Windows.Forms.ToolTip, ByRef Control As System.Windows.Forms.IWin32Window, ByRef cbo As ComboBox)
        ShowTip(infotip, "To create/edit/delete a Scan Profile, click Scan Profiles Manager in the Configuration tab.", Control, "Pelvera NTFS Security Management Suite", ToolTipIcon.Info)
    End Sub

    Public Sub ShowTipForUserProfile(ByVal infotip As System.Windows.Forms.ToolTip, ByRef Control As System.Windows.Forms.IWin32Window, ByRef cbo As ComboBox)
        ShowTip(infotip, "To create/edit/delete a Scan Profile, click Scan Profiles Manager in the Configuration tab.", Control, "Pelvera NTFS Security Management Suite", ToolTipIcon.Info)
    End Sub

    Public Sub ShowTipForComputerProfileStrip(ByVal infotip As System.Windows.Forms.ToolTip, ByRef Control As System.Windows.Forms.IWin32Window, ByRef cbo As ToolStripComboBox)
        ShowTip(infotip, "To create/edit/delete a Scan Profile, click Scan Profiles Manager in the Configuration tab.", Control, "Pelvera NTFS Security Management Suite", ToolTipIcon.Info)
    End Sub

    Public Sub ShowTipForUserProfilestrip(ByVal infotip As System.Windows.Forms.ToolTip, ByRef Control As System.Windows.Forms.IWin32Window, ByRef cbo As ToolStripComboBox)
        ShowTip(infotip, "To create/edit/delete a Scan Profile, click Scan Profiles Manager in the Configuration tab.", Control, "Pelvera NTFS Security Management Suite", ToolTipIcon.Info)
    End Sub

    ''' <summary>
    ''' The combo box ends up with a placeholder item carrying -1 followed by the profile names, or
    ''' with a single EMPTY_PROFILE item. Either way, Finally selects index 0 and restores the
    ''' cursor.
    ''' </summary>
    Public Sub LoadSavedShareProfiles(ByRef objComboBox As System.Windows.Forms.ComboBox)
        Dim ctr As Long
        Dim count As Integer
        Dim lstProfiles As New List(Of String)

        count = 0
        ctr = 0

        Cursor.Current = Cursors.WaitCursor

        Try

            objComboBox.Items.Clear()
            ' GetSavedShareProfiles returns False both when no names are found and when it fails,
            ' so both cases produce the EMPTY_PROFILE item.
            If GetSavedShareProfiles(lstProfiles) Then
                objComboBox.Items.Add(New Microsoft.VisualBasic.Compatibility.VB6.ListBoxItem("--Select a Profile--", -1))

                ' This test always passes when GetSavedShareProfiles returned True, because that
                ' function returns True only when the list has at least one name.
                If lstProfiles.Count > 0 Then

                    For Each acntProfile As String In lstProfiles
                        objComboBox.Items.Add(acntProfile)
                    Next
                    ' Exit Sub inside Try still runs the Finally block, so the placeholder is
                    ' selected and the cursor is reset.
                    Exit Sub

                End If

            Else
                objComboBox.Items.Add(New Microsoft.VisualBasic.Compatibility.VB6.ListBoxItem(EMPTY_PROFILE, -1))
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err().Description, "NTFSSecurityManagementSuite-Main-mGlob", "LoadSavedShareProfiles")
        Finally
            If (objComboBox.Items.Count > 0) Then
                objComboBox.SelectedIndex = 0
            End If
            Cursor.Current = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' The caller's list is cleared first and then filled by ShareProfile. The result is True only
    ''' when at least one name was found; an empty list or an exception gives False.
    ''' </summary>
    Public Function GetSavedShareProfiles(ByRef lstAccountProfiles As List(Of String)) As Boolean

        Dim Rv As Boolean = False
        Dim objShareProfiles As ShareProfile

        Try
            objShareProfiles = New ShareProfile()
            lstAccountProfiles.Clear()
            objShareProfiles.AppPath = CurrentPath("", False)

            objShareProfiles.ErrorLogFileName = CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True)

            objShareProfiles.GetSavedShareProfile(lstAccountProfiles)
            If lstAccountProfiles.Count > 0 Then Return True
            Rv = False

        Catch ex As Exception
            WriteToLog(Err.Number, Err().Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetSavedshareProfiles")
        End Try

        Return Rv

    End Function


    ''' <summary>
    ''' This works the same way as GetSavedShareProfiles, but reads user profile names through
    ''' UserProfile.
    ''' </summary>
    Public Function GetSavedUserProfiles(ByRef lstAccountProfiles As List(Of String)) As Boolean

        Dim Rv As Boolean = False
        Dim objACCProfiles As UserProfile

        Try
            objACCProfiles = New UserProfile()

            lstAccountProfiles.Clear()

            objACCProfiles.AppPath = CurrentPath("", False)

            objACCProfiles.ErrorLogFileName = CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True)
            objACCProfiles.GetSavedUserProfile(lstAccountProfiles)

            If lstAccountProfiles.Count > 0 Then Return True

            Rv = False

        Catch ex As Exception
            WriteToLog(Err.Number, Err().Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetSavedUserProfiles")
        End Try

        Return Rv

    End Function

    ''' <summary>
    ''' The result is whatever GetProfileDetails reports for ProfileName. Unlike the name loaders,
    ''' this function does not clear dctShareAccount first, so any existing entries are left for
    ''' GetProfileDetails to handle.
    ''' </summary>
    Public Function GetSavedShareFolders(ByVal ProfileName As String, ByRef dctShareAccount As List(Of ShareDomainWrapper)) As Boolean

        Dim Rv As Boolean = False
        Dim objShareProfile As New ShareProfile()

        Try

            objShareProfile.AppPath = CurrentPath("", False)

            objShareProfile.ErrorLogFileName = CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True)
            If objShareProfile.GetProfileDetails(ProfileName, dctShareAccount) = True Then
                Rv = True
            End If

        Catch ex As Exception
            ' The log entry carries the name "GetSavedUserAccounts" rather than this function's
            ' name, so search the log under that name.
            WriteToLog(Err.Number, Err().Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetSavedUserAccounts")
        End Try

        Return Rv

    End Function

End Module
End Namespace
