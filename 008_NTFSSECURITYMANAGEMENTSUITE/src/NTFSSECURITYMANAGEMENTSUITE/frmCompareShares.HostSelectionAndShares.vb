Imports NTFSSecurityManagementSuiteCommon
Imports NTFSChangeAuditor.Globals
Imports System.IO
Imports IWshRuntimeLibrary
Imports System.Data.OleDb
Imports Pelvera.Windows.Application.Ribbon
Imports System.Collections.Generic
Imports System.Data.SqlClient
Imports NTFSAuditorManager
Imports NTFSManager
Imports System.ServiceModel
Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmCompareShares
    Inherits System.Windows.Forms.Form


#Region "GLOBAL VARIABLES"
    'Make it public since it is being used by the RunManager Utitlity
    'this variable is used to reference the selected node in the treeview
    'this variabe is used as a reference to DC or file server
#End Region


#Region "HOST VALIDATION"


    'Checks how many servers are selected in the treeview
    Public Function EnumerateAndValidateHostSelection(ByRef objTreeview As TreeView, ByRef blnHasRootNode As Boolean) As Boolean
        On Error GoTo ErrorHandler
        Dim blnReturnValue As Boolean = False
        Dim blnHasSelection As Boolean = False
        Dim dctSelectedItems As New Dictionary(Of String, String)
        Dim isSelected As Boolean = False
        Dim rootNode As TreeNode
        Dim sourceNode As TreeNode
        Dim fileServer As String = String.Empty

        If Not objTreeview Is Nothing AndAlso objTreeview.Nodes.Count > 0 Then
            If blnHasRootNode Then
                ' With a root node, scanning starts at the first child of the second top-level
                ' node. The Count > 0 check does not guarantee that a second node exists.
                sourceNode = objTreeview.Nodes(1).FirstNode
            Else
                sourceNode = objTreeview.Nodes(0)
            End If

            If Not sourceNode Is Nothing Then
                'Search File Server
                While (Not sourceNode Is Nothing)
                    rootNode = sourceNode.FirstNode
                    'To avoid validations against PENDING WORK ITEM
                    If Not rootNode.ImageKey = "torch" Then
                        'Verify whether shared folder is getting selected
                        While Not rootNode Is Nothing
                            ' Reset for each node so one node's selection is not carried over to
                            ' the next.
                            isSelected = False
                            If objTreeview.CheckBoxes Then
                                isSelected = rootNode.Checked
                            Else
                                ' Without checkboxes, selection is shown only by the "checked"
                                ' image key.
                                isSelected = IIf((rootNode.ImageKey = "checked"), True, False)
                            End If
                            If isSelected AndAlso rootNode.Parent IsNot Nothing Then
                                fileServer = rootNode.Parent.Text
                                dctSelectedItems.Add(fileServer, rootNode.Text)
                            End If
                            rootNode = rootNode.NextNode
                        End While
                        rootNode = Nothing
                    End If
                    isSelected = False
                    If objTreeview.CheckBoxes Then
                        isSelected = sourceNode.Checked
                    Else
                        isSelected = IIf((sourceNode.ImageKey = "checked"), True, False)
                    End If
                    If isSelected Then
                        fileServer = sourceNode.Text
                    End If
                    sourceNode = sourceNode.NextNode
                End While
            End If

            If Not EnumerateAndValidateHostSelection Then
                blnReturnValue = True
            Else
                blnReturnValue = False
            End If
            dctSelectedItems = Nothing

        End If
        If Not EnumerateAndValidateHostSelection Then
            blnReturnValue = True
        Else
            blnReturnValue = False
        End If
        Return blnReturnValue
' After any error this logs and falls through to End Function, which returns False.
ErrorHandler:
        mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmEnterpriseWithShare", "EnumerateAndValidateHostSelection")
    End Function
    'Collect the selected Servers;
    ' These servers are collected in a Dictionary(object)
    ' If the parent is Selected the subnodes should also be selected,even if the
    ' user doesn't
    Public Sub CollectSelectedEvalServers(ByRef tvwItems As TreeView, ByRef SelectedComputers As Dictionary(Of String, String))
        Dim objTempNode As TreeNode
        Try
            'Collect all the selected flde
            For Each objTempNode In tvwItems.Nodes
                ' Checked top-level nodes are also seen again inside SearchSubNodes. The
                ' ContainsKey check in AddSelecetedPermisisonstoDictionary keeps the duplicate
                ' out.
                If objTempNode.Checked = True Then
                    Call AddSelecetedPermisisonstoDictionary(objTempNode, SelectedComputers)
                End If
                Call SearchSubNodes(objTempNode, SelectedComputers)
            Next
        Catch objException As Exception

            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmEnterpriseWithShare", "CollectSelectedEvalServers")
        End Try

    End Sub
    'To Add the Selected servers to the Dictionary(object)
    Public Sub AddSelecetedPermisisonstoDictionary(ByVal CurrentNode As TreeNode, ByRef SelectedComputers As Dictionary(Of String, String))
        Dim strNodeNameTag As String = String.Empty
        Dim strComputerName As String = String.Empty
        Dim strDomainName As String = String.Empty
        Try
            strNodeNameTag = CurrentNode.Tag
            ' Only nodes tagged "server", in any letter case, are collected. A Nothing tag never
            ' matches.
            If String.Equals("server", strNodeNameTag, StringComparison.InvariantCultureIgnoreCase) Then
                strComputerName = CurrentNode.Text
                If Not CurrentNode.Parent Is Nothing Then
                    strDomainName = CurrentNode.Parent.Text
                End If
                'Check to see is already added in dictionary;
                'Otherwise add.
                If Not SelectedComputers.ContainsKey(strComputerName) Then
                    SelectedComputers.Add(strComputerName, strDomainName)
                End If
            End If

        Catch objException As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmEnterpriseWithShare", "AddSelecetedPermisisonstoDictionary")
        End Try
    End Sub
    'To Search through the Subnodes and to Add in Dictionary(object)
    Public Sub SearchSubNodes(ByRef PresentNode As TreeNode, ByRef SelectedComputers As Dictionary(Of String, String))
        Dim objTempNode As TreeNode
        Try
            If PresentNode.Checked Then
                Call AddSelecetedPermisisonstoDictionary(PresentNode, SelectedComputers)
            End If
            If PresentNode.Nodes.Count > 0 Then
                For Each objTempNode In PresentNode.Nodes
                    If objTempNode.Checked = True Then
                        Call AddSelecetedPermisisonstoDictionary(objTempNode, SelectedComputers)
                    End If
                    Call SearchSubNodes(objTempNode, SelectedComputers)
                Next
            End If
        Catch objException As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmEnterpriseWithShare", "SearchSubNodes")
        End Try
    End Sub

    '------------------------------------------------------------------'
    '-------------------NTFS Manager Scanning Module-------------------'
    '------------------------------------------------------------------'
    'Processes User Input i.e server name
    Public Sub ProcessManualUserServerInput(ByVal strServerName As String, ByVal blnIsRefresh As Boolean, ByVal ReferenceNode As TreeNode, ByVal ISProfile As Boolean)
        Dim intID As Short

        'Defensive programming
        If colSharedFoldersInfo Is Nothing Then colSharedFoldersInfo = New Collection

        ' The report number is whatever is left of REPORT_ID after "Report" is removed:
        ' "Report221" gives 221. A non-numeric remainder or a value above 32767 raises here, and
        ' this method does not catch it.
        intID = Replace(NtfsSecurityReports.ReportHelpers.REPORT_ID, "Report", "")
        'only NTFS Manager is supportively expecting APS and below versions can only be updated to NTFS Manager V13.
        'To avoid Red Gaurd escaping for NTFS Auditor and NTFS Change AuditoR Enterprise version.
        If intID > 220 Then

            Dim lstServerList As New List(Of String)
            Dim dicServerCredential As New Dictionary(Of String, String)

            If Not lstServerList.Contains(strServerName) Then
                lstServerList.Add(strServerName)
            End If
            Cursor.Current = Cursors.WaitCursor
            ' A normal load collects shares only when some server has no status row yet. A refresh
            ' always recollects.
            If Not blnIsRefresh Then
                ' BackEndDatabase 0 uses DbName, and any other value uses SingleSQLDbName. ResName
                ' is then cleared inside AnyShareMissingStatus for backend 0.
                If AnyShareMissingStatus(lstServerList, "Reports-Enumeration-Shares", IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, NtfsSecurityReports.StartupModule.GObj_DataHandler.DbName("Enumerator"), NtfsSecurityReports.StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator")), NtfsSecurityReports.StartupModule.GObj_DataHandler.GetTableResName("Enumerator")) Then
                    CollectShareFolders(lstServerList, False)
                End If
            Else
                CollectShareFolders(lstServerList, True)
            End If
            'Boolean to check scanning to happen at share folder level

            Call LoadSharesToTreeView(lstServerList, ReferenceNode, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, NtfsSecurityReports.StartupModule.GObj_DataHandler.DbName("Enumerator"), NtfsSecurityReports.StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator")), NtfsSecurityReports.StartupModule.GObj_DataHandler.GetTableResName("Enumerator"), True, ISProfile)
            'Enable OK button if shared folders are selected in treeview
            cmdOK.Enabled = NtfsSecurityReports.ReportHelpers.IsAnySharedFolderSelectedInTreeview(tvwEnterprise)
            Cursor.Current = Cursors.Default
        End If

    End Sub
    'Scanning shares after resolving share paths
    Private Function AnyShareMissingStatus(ByRef ServerList As List(Of String), ByRef strTabName As String, ByRef DbName As String, ByVal ResName As String) As Boolean
        Dim blnMissing As Boolean = False
        Dim strQuery As String = String.Empty
        Dim strServer As String = String.Empty
        'do not convert FQDN names into Netbios
        Dim strReportName As String = Mid(strTabName, InStr(strTabName, "-") + 1)

        If ServerList.Count > 0 Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ResName = String.Empty
            End If
            For Each sServerItem As String In ServerList
                'share name validation
                'In the case of SQL
                If InStr(sServerItem, "\") <> 0 Then
                    strServer = Mid(sServerItem, InStr(sServerItem, "\") + 1)
                Else
                    ' Without a backslash the first character is dropped: "Xfs01" gives "fs01".
                    ' Callers must pass either "DOMAIN\server" or a name with a one-character
                    ' prefix.
                    strServer = Mid(sServerItem, 2)
                End If
                ' Src is stored with a leading "\\", so "fs01" is matched as "\\fs01". ReportName
                ' comes from the tab text after its first dash.
                strQuery = "Select * from " & "[" & ADConnectionManager.GetSQLTablesName() & ResName & "tblStatus]" & "where [Src] = " & mGlob.Quotes("\\" + strServer) & "  And [ReportName] = " & mGlob.Quotes(strReportName)
                If Not NtfsSecurityReports.ReportHelpers.HasData(strQuery, DbName) Then
                    blnMissing = True
                    ' One server with no status row is enough to trigger collection for the whole
                    ' list. An empty list returns False, so nothing is collected.
                    Exit For
                End If
            Next
        End If

        Return blnMissing
    End Function
    'Start the collection process
    'All new shares present in dictionary will be collected
    Private Sub CollectShareFolders(ByVal ServerList As List(Of String), ByVal IsRefreshEnumeration As Boolean)
        Dim Obj As NTFSChangeAuditorAnalyser.Enumerator = Nothing
        Dim s As String() = Nothing
        Dim oCred As New List(Of NTFSSecurityManagementSuiteCommon.DomainUserNameandPasswordInfo)
        Try
            ' These values are set on the shared data handler before the Enumerator receives it.
            ' They also stay set for later users of the handler.
            NtfsSecurityReports.StartupModule.GObj_DataHandler.GStr_Resource = "Comparison"
            NtfsSecurityReports.StartupModule.GObj_DataHandler.GStr_Tab = "Reports-Enumeration-Shares"

            Obj = New NTFSChangeAuditorAnalyser.Enumerator
            Obj.GObj_DataHandler = NtfsSecurityReports.StartupModule.GObj_DataHandler

            If Not ServerList Is Nothing Then
                If ServerList.Count > 0 Then
                    ReDim s(ServerList.Count - 1)
                End If
                For i As Integer = 0 To ServerList.Count - 1
                    Dim source = String.Empty
                    Dim Domain = String.Empty
                    source = ServerList(i).ToString

                    Dim SrcDst = String.Empty
                    SrcDst = source
                    Dim CredInputs As New NTFSSecurityManagementSuiteCommon.DomainUserNameandPasswordInfo

                    'Extracting domain name from source if present
                    If InStr(source, "\") <> 0 Then
                        source = Mid(source, InStr(source, "\") + 1)
                    End If
                    s(i) = source
                    Domain = String.Empty
                    'Extract domain name for retreving user name and password from dictionary
                    If InStr(SrcDst, "\") <> 0 Then
                        ' "CORP\fs01" gives Domain "CORP" and source "fs01". Without a backslash,
                        ' Domain stays empty and source is the whole entry.
                        Domain = Mid(SrcDst, 1, InStr(SrcDst, "\") - 1)
                    End If

                    'Get user name and password for the selected Server
                    CredInputs = NtfsSecurityReports.ReportHelpers.GetComputerDomainNameUserNamePasswordList(source, Me.Handle.ToInt32, Domain)
                    'To get the Server Credentials
                    If Not NTFSSecurityManagementSuiteCommon.Utilities.GetNetBiosDomainName(source, CredInputs.UserName, CredInputs.Password, "", True, Nothing, "") Then
                        With frmSession
                            .ServerNameLabel.Text = source
                            Dim dialogs As DialogResult = .ShowDialog()

                            If (dialogs = DialogResult.Cancel) Then
                                ' Cancel leaves the Try block for the whole batch, so
                                ' Enumerator.CollectFolderWithDictionary is never called, even for
                                ' servers whose credentials were already gathered.
                                Exit Try
                            Else
                                Dim _CredInputs As New NTFSSecurityManagementSuiteCommon.DomainUserNameandPasswordInfo
                                ' After the dialog closes, the credentials are read again through
                                ' the same lookup rather than taken from the dialog, so this
                                ' assumes frmSession stores what the user typed.
                                _CredInputs = NtfsSecurityReports.ReportHelpers.GetComputerDomainNameUserNamePasswordList(source, Me.Handle.ToInt32, Domain)
                                oCred.Add(_CredInputs)
                            End If
                        End With
                    Else
                        oCred.Add(CredInputs)
                    End If

                Next

                ' The Enumerator database or tables are prepared only for backend 0 or 1. Any
                ' other value goes straight to collection.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    NtfsSecurityReports.StartupModule.GObj_DataHandler.CheckDb("Enumerator")
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    NtfsSecurityReports.StartupModule.GObj_DataHandler.CheckSQLDBTables("Enumerator")
                End If
                'Start collecting shares that are selected
                Obj.CollectFolderWithDictionary(oCred, IsRefreshEnumeration)

            End If
            Obj = Nothing
            s = Nothing
        Catch objException As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmEnterpriseWithShare", "CollectShareFolders")
        End Try

    End Sub
    Public Sub AddSharesFromProfile(ByVal dctUserAccounts As List(Of ShareDomainWrapper))
        Try
            ' A Nothing list raises here, and the error is only logged.
            If dctUserAccounts.Count > 0 Then
                For Each objAccount As ShareDomainWrapper In dctUserAccounts
                    'Added for refresh the shares
                    If colSharedFoldersInfo Is Nothing Then
                        colSharedFoldersInfo = New Collection
                    End If
                    'already passing objAccount.SharePath as ByRef
                    Call AddShareToTreeview(objAccount.SharePath, objAccount.DomainName)
                Next
            End If
        Catch objException As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmEnterpriseWithShare", "AddSharesFromProfile")
        End Try

    End Sub

    'Add the shares to the preceding subnode that represent domain ;
    'The shares are added only if the domain has been selected
    Private Sub AddShareToTreeview(ByRef strSharesName As String, ByRef strDomainName As String)
        Try

            Dim objServerNode As TreeNode
            'Added for refresh the shares
            objServerNode = _currentNode.Nodes.Add("*$^&@" & strSharesName, strSharesName, "Shares", "Shares")
            objServerNode.Tag = "*$^&@" & strDomainName
        Catch objException As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmEnterpriseWithShare", "AddSharesfromprofilesintoTreeview")

        End Try
    End Sub

    'Not In Use
    'In two cases the shares are added to a respective domain ;
    'Case1- Member Window Servers
    'Case2- Domain Controller
    Private Sub AddShareToDomainNode(ByVal strFQDN As String, ByVal strFormattedName As String, ByVal strSharesName As String, ByRef objNodetoUpdate As TreeNode,
                       ByVal blnMemeberServerFlag As Boolean, ByVal blnRemoveFirstName As Boolean)
        Dim blnIncludeSubFolders As Boolean = False
        Dim intSubFolderLevel As Integer = 0
        Dim strDomainName As String = String.Empty
        Dim strComputerName As String = String.Empty
        Try
            'This is to get the Domain name
            strDomainName = GetDomianName(strFQDN, blnMemeberServerFlag)
            If strFormattedName.StartsWith("\\") Then
                strComputerName = strFormattedName.Remove(0, 2)
            End If
            ' Share node keys and tags use the same prefix as AddShareToTreeview, so lookups by
            ' the prefixed share name find nodes from either path.
            If Not objNodetoUpdate.Nodes.ContainsKey("*$^&@" & strSharesName) Then
                objNodetoUpdate.Nodes.Add("*$^&@" & strSharesName, strSharesName, "Shares", "Shares")
                objNodetoUpdate.Nodes("*$^&@" & strSharesName).Tag = "*$^&@" & strDomainName
                _currentFolderInfo = New SharedFolderInfo
                _currentFolderInfo.SharedFolderName = strSharesName
                'Add the subfolder related information
                blnIncludeSubFolders = _currentFolderInfo.IncludeSubFolders
                intSubFolderLevel = _currentFolderInfo.SubFolderLevel
                colSharedFoldersInfo.Add(_currentFolderInfo, LCase(strSharesName))
                _currentFolderInfo = Nothing
            End If
        Catch objException As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmEnterpriseWithShare", "AddSharestoRespectiveDomain")
        End Try
    End Sub

    'Get the Domain Name from the Formatted names
    Public Function GetDomianName(ByVal strFormattedName As String, ByVal blnRemoveFirstName As Boolean) As String
        Dim strDomianName As String = String.Empty
        Try
            strDomianName = strFormattedName
            If InStr(strDomianName, "\") <> 0 Then
                'To remove the Computer name from the  formatted name
                strDomianName = Mid(strDomianName, 1, InStr(strDomianName, "\") - 1)
            End If
            If blnRemoveFirstName Then
                'To remove the first character
                strDomianName = strDomianName.Remove(0, 1)
            End If
        Catch objException As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmEnterpriseWithShare", "GetDomianName")
        End Try
        Return strDomianName
    End Function
    'not in use
    'function to load the saved share profiles
    Private Sub LoadSavedShareProfiles(ByRef tvwProfiles As TreeView, Optional ByVal blnClearExisting As Boolean = False)
        Dim EnumerationProfiles As New List(Of String)
        Dim CountProfiles As Integer = 0
        Dim frmUpdateCount As Long = 0
        Dim sharenode As TreeNode
        Dim domainnodeIcon As TreeNode
        Dim prfname As String

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Try
            'If no profiles are available add just the ROOT and SUB NODES of PROFILES(SCAN PROFILES and add new profile nodes)
            ''this method only opens the database and looks for the existing enumeration profiles.
            If blnClearExisting Then
                ' If "SCAN SHARE" does not exist yet, this lookup returns Nothing and the Clear
                ' call raises. The error is logged and the tree is left unchanged.
                tvwProfiles.Nodes("SCAN SHARE").Nodes.Clear()
            End If
            If NtfsSecurityReports.ReportHelpers.GetSavedShareProfiles(EnumerationProfiles) Then
                If EnumerationProfiles.Count > 0 Then
                    'make a sub node named SCANS PROFILES under the root node which helps to save the profile
                    If Not tvwProfiles.Nodes.ContainsKey("SCAN SHARE") Then
                        tvwProfiles.Nodes().Add("SCAN SHARE", "Scan Profiles (Shares)")
                        tvwProfiles.Nodes("SCAN SHARE").ImageKey = "dots"
                        tvwProfiles.Nodes("SCAN SHARE").SelectedImageKey = "dots"
                        tvwProfiles.Nodes("SCAN SHARE").NodeFont = New Font("Tahoma", 8, FontStyle.Bold)
                        tvwProfiles.Nodes("SCAN SHARE").Text &= String.Empty
                    End If
                    'make a node for each profile saved within  SCANS PROFILES
                    '{ProfileName}
                    For Each prfname In EnumerationProfiles
                        If tvwProfiles.Nodes.ContainsKey("SCAN SHARE") Then
                            domainnodeIcon = tvwProfiles.Nodes("SCAN SHARE").Nodes.Add("ShareList", prfname)
                            domainnodeIcon.ImageKey = "ShareList"
                        End If
                        'make the default node {#FOLDER#} un scan below the profile
                        If Not domainnodeIcon.Nodes.ContainsKey("#FOLDER#") Then
                            sharenode = domainnodeIcon.Nodes.Add("#FOLDER#", "Folder")
                            sharenode.Tag = "#FOLDER#"
                        End If
                    Next
                    ' The "Add new profile" link is added after the profiles so that it comes
                    ' last. Calling again without clearing adds another link.
                    tvwProfiles.Nodes("SCAN SHARE").Nodes.Add("Share", "Add new profile")
                    tvwProfiles.Nodes("SCAN SHARE").Nodes("Share").ForeColor = Color.Blue
                    tvwProfiles.Nodes("SCAN SHARE").Nodes("Share").NodeFont = New Font("Tahoma", 8, FontStyle.Underline)
                    tvwProfiles.Nodes("SCAN SHARE").Nodes("Share").Tag = "Share"
                    tvwProfiles.Nodes("SCAN SHARE").Nodes("Share").ImageKey = "dots"
                    tvwProfiles.Nodes("SCAN SHARE").Nodes("Share").SelectedImageKey = "dots"
                End If
            Else
                'TO MAKE SUB NODES
                domainnodeIcon = tvwProfiles.Nodes().Add("SCAN SHARE", "Scan Profiles (Shares)")
                domainnodeIcon.ImageKey = "dots"
                domainnodeIcon.SelectedImageKey = "dots"
                domainnodeIcon.NodeFont = New Font("Tahoma", 8, FontStyle.Bold)
                domainnodeIcon.Text &= String.Empty

                ' This replaces the Tahoma bold font set just above with the default control font
                ' in bold.
                domainnodeIcon.NodeFont = New Font(Control.DefaultFont, FontStyle.Bold)
                domainnodeIcon.Nodes.Add("Share", "Add new profile").ForeColor = Color.Blue
                domainnodeIcon.Nodes("Share").NodeFont = New Font("Tahoma", 8, FontStyle.Underline)
                domainnodeIcon.Nodes("Share").Tag = "Share"
                domainnodeIcon.Nodes("Share").ImageKey = "dots"
                domainnodeIcon.Nodes("Share").SelectedImageKey = "dots"
            End If
            ' This expands the node in ReportTree, not in tvwProfiles.
            If ReportTree.Nodes.ContainsKey("SCAN SHARE") Then
                ReportTree.Nodes.Item("SCAN SHARE").Expand()
            End If

        Catch objException As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmEnterpriseWithShare", "LoadSavedShareProfiles")
        Finally
            ' The cursor is restored here even when loading fails.
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        End Try
    End Sub
#End Region


End Class
End Namespace
