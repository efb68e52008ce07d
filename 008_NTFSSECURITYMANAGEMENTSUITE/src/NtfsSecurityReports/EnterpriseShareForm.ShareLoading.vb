' Fills and refreshes the share and scan-profile trees of the enterprise form. LoadShares reads
' share rows for a list of servers from the back-end database, either Access through late-bound
' ADODB or SQL Server through the Ex helpers. It passes each row to AddShareNode, which adds one
' child per share under a domain node and records it in colSharedFoldersInfo. Tree events expand
' domain nodes into computers, and expand server or scan-server nodes into shares through
' ProcessManualUserServerInput, first removing the "#SHARE#" and "#USER_NAME#" placeholder
' children. The collapse, expand, key and mouse handlers share the flags _ignoreNextClick,
' _checkStateChanged and _ignoreNodeSelection. The check boxes copy their state into
' ADConnectionManager flags.
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Namespace NtfsSecurityReports
Partial Friend Class frmEnterpriseWithShares
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Adds a share under tndDomain only once per share name and registers a fresh SharedFolderInfo
    ''' under the lower-cased share name. Any error is logged and swallowed, so a bad row never
    ''' stops the LoadShares loop.
    ''' </summary>
    Private Sub AddShareNode(ByVal strDomainName As String, ByVal strServerName As String, ByVal strShareName As String, ByRef tndDomain As TreeNode, ByVal blnEnumerateUsers As Boolean, ByVal blnEnumerateShareUsers As Boolean)

        Dim strFormattedDomainName As String = String.Empty
        Dim strFormattedServerName As String = String.Empty
        Dim blnSubFolders As Boolean
        Dim intSubFolderLevels As Integer
        blnSubFolders = False

        intSubFolderLevels = 0

        Try

            ' blnEnumerateUsers is passed as GetDomianName's "remove first character" flag, so the
            ' node's domain tag depends on it.
            strFormattedDomainName = GetDomianName(strDomainName, blnEnumerateUsers)
            If strServerName.StartsWith("\\") Then
                strFormattedServerName = strServerName.Remove(0, 2)
            End If
            ' The "*$^&@" prefix is used both in the node key and in the tag. TreeNodeCollection
            ' key lookup ignores case, so "Data" and "DATA" count as one share. This matches the
            ' LCase key used for the collection below.
            If tndDomain.Nodes.ContainsKey("*$^&@" & strShareName) = False Then
                tndDomain.Nodes.Add("*$^&@" & strShareName, strShareName, "unchecked1", "unchecked1")
                ' The tag holds the same prefix plus the trimmed domain name. For example,
                ' "CORP\FS01" with blnEnumerateUsers False gives "*$^&@CORP".
                tndDomain.Nodes("*$^&@" & strShareName).Tag = "*$^&@" & strFormattedDomainName

                _currentSharedFolder = New NTFSSecurityManagementSuiteCommon.SharedFolderInfo
                _currentSharedFolder.SharedFolderName = strShareName
                ' These locals only read the defaults of the newly created object; nothing is done
                ' with them afterwards.
                blnSubFolders = _currentSharedFolder.IncludeSubFolders
                intSubFolderLevels = _currentSharedFolder.SubFolderLevel
                ' A Collection key must be unique, and the node-key check above keeps repeated
                ' rows from reaching this Add. _currentSharedFolder is then cleared, so it never
                ' holds a share between calls.
                colSharedFoldersInfo.Add(_currentSharedFolder, LCase(strShareName))
                _currentSharedFolder = Nothing

            End If

        Catch exp As Exception
            ' The label written to the log is "AddSharestoRespectiveDomain", not this method's
            ' name, so search the log by that label.
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(
            Err.Number, Err.Description,
            "NTFSSecurityManagementSuite-Main-frmEnterpriseWithShare",
            "AddSharestoRespectiveDomain")
        End Try

    End Sub

    ''' <summary>
    ''' Keeps the text before the first backslash and can then drop its first character. With
    ''' "CORP\FS01", False gives "CORP" and True gives "ORP". Text without a backslash is kept whole
    ''' before the optional trim.
    ''' </summary>
    Public Function GetDomianName(ByVal strFormattedName As String, ByVal blnRemoveFirstName As Boolean) As String
        Dim stredit As String = String.Empty
        Try
            stredit = strFormattedName
            If InStr(stredit, "\") <> 0 Then
                ' If the backslash is the first character, Mid takes zero characters and the
                ' result is empty.
                stredit = Mid(stredit, 1, InStr(stredit, "\") - 1)
            End If
            If blnRemoveFirstName Then
                ' String.Remove throws on an empty string. The exception is logged, and the value
                ' is returned as it stood before the failure.
                stredit = stredit.Remove(0, 1)
            End If
        Catch ex As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(
            Err.Number, Err.Description,
            "NTFSSecurityManagementSuite-Main-frmEnterpriseWithShare",
            "GetDomianName")
        End Try
        ' Also reached after a caught error, returning whatever stredit held at that point.
        Return stredit
    End Function

    ''' <summary>
    ''' Loads the shares of the given servers into tndDomain. Nothing is queried when colServerList
    ''' is Nothing or empty. strServerName is not a host here: on SQL Server it is spliced into the
    ''' share table name.
    ''' </summary>
    Private Function LoadShares(ByVal colServerList As List(Of String), ByVal tndDomain As TreeNode, ByVal strDBPasssword As String, ByVal strServerName As String, ByVal blnEnumerateUsers As Boolean, ByVal blnEnumerateShareUsers As Boolean) As Boolean

        Dim objConnection As Object
        Dim objRecordset As Object
        Dim blnPresent As Boolean = False
        Dim blnDependent As Boolean = False
        Dim strTempDomainName As String = String.Empty

        Dim blnStructureVariable As Boolean = False

        objConnection = Nothing
        objRecordset = Nothing
        Dim strSImpleServerName As String = String.Empty
        Dim strServerNames As String = String.Empty

        Dim strPC As String
        Try

            If colServerList IsNot Nothing Then
                If colServerList.Count > 0 Then
                    For Each strPC In colServerList
                        strSImpleServerName = strPC
                        If InStr(strSImpleServerName, "\") <> 0 Then
                            ' Only the part after the first backslash is kept as the host. For
                            ' example, "CORP\FS01" becomes "FS01" and is listed as "\\FS01", the
                            ' form the ServerName column is compared against.
                            strSImpleServerName = Mid(strSImpleServerName, InStr(strSImpleServerName, "\") + 1)
                        End If
                        ' Each name is wrapped by mGlob.Quotes and followed by a comma, building
                        ' the value list for the SQL IN clause.
                        strServerNames = strServerNames & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\" & strSImpleServerName) & ","
                    Next
                End If
            End If

            ' With no servers the old colSharedFoldersInfo is left untouched, and no connection is
            ' opened.
            If Len(strServerNames) <> 0 Then
                If strServerNames.EndsWith(",") Then
                    ' Removes the trailing comma so that "a","b", becomes "a","b" inside IN ( ).
                    strServerNames = strServerNames.Remove(Len(strServerNames) - 1, 1)
                End If
                ' The share collection is replaced only when a query is about to run, so it holds
                ' just the shares found by this call.
                colSharedFoldersInfo = New Collection

                ' Access path: the ADODB Connection and Recordset are created late-bound, and the
                ' rows are read forward-only and read-only, once each.
                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    objConnection = CreateObject("ADODB.Connection")
                    If ReportHelpers.OpenConnection(objConnection, strDBPasssword) Then
                        objRecordset = CreateObject("ADODB.Recordset")
                        If ReportHelpers.OpenRecordSet(objRecordset, "Select * from [tblShares] where [ServerName] in (" & _
                        strServerNames & ")", _
                        objConnection, _
                        ReportHelpers.CursorTypes.adOpenForwardOnly, _
                        ReportHelpers.LockTypes.adLockReadOnly) Then

                            ' Each row adds at most one node. Duplicate share paths are filtered
                            ' inside AddShareNode, not in the query.
                            Do While Not objRecordset.EOF
                                AddShareNode(objRecordset("DomainName").Value, objRecordset("ServerName").Value, objRecordset("Share Path").Value, tndDomain, blnEnumerateUsers, blnEnumerateShareUsers)
                                objRecordset.MoveNext()
                            Loop
                            ' The recordset is closed before the connection. The connection is
                            ' closed even when opening the recordset failed.
                            ReportHelpers.CloseRecordset(objRecordset, True)

                        End If
                        ReportHelpers.CloseConnection(objConnection)
                    End If
                ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then

                    ' SQL Server path: objConnection is still Nothing here, and OpenDBConnectionEx
                    ' and OpenRecordsetEx receive the variables and supply the objects.
                    If ReportHelpers.OpenDBConnectionEx(objConnection, strDBPasssword) Then

                        ' The table name is GetSQLTablesName() followed by strServerName and
                        ' "tblShares", giving one share table per scanned server.
                        If NTFSSecurityManagementSuiteCommon.mGlob.OpenRecordsetEx(objConnection, objRecordset, "Select * from [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strServerName & "tblShares] where [ServerName] in (" & _
                        strServerNames & ")") Then
                            Do While Not objRecordset.EOF
                                AddShareNode(objRecordset("DomainName").Value, objRecordset("ServerName").Value, objRecordset("Share Path").Value, tndDomain, blnEnumerateUsers, blnEnumerateShareUsers)
                                objRecordset.MoveNext()
                            Loop
                            ReportHelpers.CloseRecordsetEx(objRecordset)
                        End If

                        ReportHelpers.CloseDBConnectionEx(objConnection)
                    End If
                End If

            End If

        Catch exp As Exception
            ' After logging, resources are released with the helpers that match the active back
            ' end. Every back end other than MSAccess uses the Ex helpers.
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(
            Err.Number, Err.Description,
            "NTFSSecurityManagementSuite-Main-frmEnterpriseWithShare",
            "LoadSharesToTreeView")
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ReportHelpers.CloseRecordset(objRecordset, True)
                ReportHelpers.CloseConnection(objConnection)
            Else
                ReportHelpers.CloseRecordsetEx(objRecordset)
                ReportHelpers.CloseDBConnectionEx(objConnection)
            End If

        End Try

    End Function

    ''' <summary>
    ''' Runs share enumeration for each direct child of RootNode tagged "scanserver", then hands
    ''' every child to TraverseSubNodeAndEnumerateShares so deeper levels are reached. One logged
    ''' catch covers the whole walk, so an error in any branch ends the remaining traversal.
    ''' </summary>
    Public Sub TraverseEachServerNodeAndEnumerateShares(ByRef RootNode As TreeNode)

        Try

            If RootNode.Nodes.Count > 0 Then
                Dim nodSubNodes As TreeNode
                For Each nodSubNodes In RootNode.Nodes
                    ' Tag is an Object and is compared here as a string. Nodes without a tag
                    ' compare as empty and are skipped.
                    If nodSubNodes.Tag = "scanserver" Then
                        If nodSubNodes.Nodes.ContainsKey("#SHARE#") Then
                            ' The placeholder children are removed before enumerating, so they
                            ' never remain beside the real share nodes.
                            nodSubNodes.Nodes("#SHARE#").Remove()
                        End If
                        If nodSubNodes.Nodes.ContainsKey("#USER_NAME#") Then
                            nodSubNodes.Nodes("#USER_NAME#").Remove()
                        End If

                        My.Forms.MainForm.msg.Text = "Searching shares inWorkstations '" + nodSubNodes.Text + "' ..."
                        ' The server is identified as "parent text\node text", for example
                        ' "CORP\FS01". DoEvents then lets the status text repaint before it is
                        ' cleared.
                        ProcessManualUserServerInput(nodSubNodes.Parent.Text + "\" + nodSubNodes.Text, True, nodSubNodes, True)
                        Application.DoEvents()
                        My.Forms.MainForm.msg.Text = ""
                    End If

                    TraverseSubNodeAndEnumerateShares(nodSubNodes)

                Next
            End If
        Catch ex As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(
            Err.Number, Err.Description,
            "NTFSSecurityManagementSuite-Main-frmEnterpriseWithShare",
            "LoadSharesToTreeView")

        End Try

    End Sub

    ''' <summary>
    ''' Recursive depth-first walk that handles the same "scanserver" case at every level. It has no
    ''' own error handling, so exceptions surface in the caller's catch.
    ''' </summary>
    Public Sub TraverseSubNodeAndEnumerateShares(ByRef SubNode As TreeNode)

        If SubNode.Tag = "scanserver" Then

            If SubNode.Nodes.ContainsKey("#SHARE#") Then
                SubNode.Nodes("#SHARE#").Remove()
            End If
            If SubNode.Nodes.ContainsKey("#USER_NAME#") Then
                SubNode.Nodes("#USER_NAME#").Remove()
            End If

            My.Forms.MainForm.msg.Text = "Searching shares inWorkstations '" + SubNode.Text + "' ..."
            ProcessManualUserServerInput(SubNode.Parent.Text + "\" + SubNode.Text, True, SubNode, True)
            Application.DoEvents()
            My.Forms.MainForm.msg.Text = ""
        End If

        If SubNode.Nodes.Count > 0 Then
            Dim nodNewSubNode As TreeNode
            ' Children just added by ProcessManualUserServerInput are visited too, because the
            ' loop reads SubNode.Nodes after the enumeration.
            For Each nodNewSubNode In SubNode.Nodes
                Call TraverseSubNodeAndEnumerateShares(nodNewSubNode)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Builds the "SCAN SHARE" root in the given tree from the saved share profiles.
    ''' blnImportProfiles first clears the existing profile children so a reload does not stack
    ''' duplicates.
    ''' </summary>
    Private Sub LoadShareProfilesTree(ByRef e As TreeView, Optional ByVal blnImportProfiles As Boolean = False)
        Dim strToDisplay As String
        Dim proNewProfileNode As TreeNode
        Dim intProfilePos As Integer = 0
        Dim colProfile As New List(Of String)
        Dim NoOfUsers As Long = 0
        Cursor.Current = Cursors.WaitCursor
        Try

            If blnImportProfiles Then
                e.Nodes("SCAN SHARE").Nodes.Clear()
            End If

            'Saved ProfilesForScanReports
            If ReportHelpers.GetSavedShareProfiles(colProfile) Then
                ' An empty profile list leaves the tree unchanged, and no root is created.
                If colProfile.Count > 0 Then
                    ' The root is created only once. Without blnImportProfiles, profiles already
                    ' shown stay, and the loop adds them again.
                    If Not e.Nodes.ContainsKey("SCAN SHARE") Then
                        e.Nodes.Add("SCAN SHARE", "Scan Profiles (Shares)       ")
                        e.Nodes("SCAN SHARE").ImageKey = "dots"
                        e.Nodes("SCAN SHARE").SelectedImageKey = "dots"
                        e.Nodes("SCAN SHARE").NodeFont = New Font("Tahoma", 8, FontStyle.Bold)
                        e.Nodes("SCAN SHARE").Text += String.Empty
                    End If
                    For Each strToDisplay In colProfile
                        If (e.Nodes.ContainsKey("SCAN SHARE")) Then
                            ' Every profile node gets the key "ShareList", so a lookup by key
                            ' finds only the first one. Profiles are told apart by their text.
                            proNewProfileNode = e.Nodes("SCAN SHARE").Nodes.Add("ShareList", strToDisplay)
                            proNewProfileNode.Tag = "ShareList"
                            proNewProfileNode.ImageKey = "unchecked1"
                            proNewProfileNode.SelectedImageKey = "unchecked1"
                        End If
                    Next strToDisplay
                End If
            Else
                ' This branch runs only when loading the saved profiles fails. It adds a root
                ' holding a single clickable "Share" prompt node, in place of a root already there.
                If e.Nodes.ContainsKey("SCAN SHARE") Then e.Nodes.RemoveByKey("SCAN SHARE")
                proNewProfileNode = e.Nodes.Add("SCAN SHARE", "Scan Profiles (Shares)")
                proNewProfileNode.ImageKey = "dots"
                proNewProfileNode.SelectedImageKey = "dots"
                proNewProfileNode.NodeFont = New Font("Tahoma", 8, FontStyle.Bold)
                proNewProfileNode.Text = proNewProfileNode.Text + String.Empty
                ' This second font assignment replaces the Tahoma font set above.
                proNewProfileNode.NodeFont = New Font(Control.DefaultFont, FontStyle.Bold)
                ' Add returns the new node, so its colour is set in the same statement. The node
                ' is then looked up again by its "Share" key.
                proNewProfileNode.Nodes.Add("Share", "Click here to Add Shares in Scan Profiles").ForeColor = Color.Blue
                proNewProfileNode.Nodes("Share").NodeFont = New Font("Tahoma", 8, FontStyle.Underline)
                proNewProfileNode.Nodes("Share").ImageKey = "dots"
                proNewProfileNode.Nodes("Share").SelectedImageKey = "dots"
            End If

            ' Expansion always targets tvwEnterprise, whichever tree was passed in as e.
            If tvwEnterprise.Nodes.ContainsKey("SCAN SHARE") Then
                tvwEnterprise.Nodes("SCAN SHARE").Expand()
            End If

        Catch ex As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(
                  Err.Number, Err.Description,
                  "NTFSSecurityManagementSuite-Main-frmEnterpriseWithShare",
                  "LoadExitingshareprofilesEnterprise")

        Finally
            ' The wait cursor is restored here even when loading failed and was logged.
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' The three check-box handlers copy their state straight into shared ADConnectionManager
    ''' flags. ScanNoneCheck drives IsADDomainControllers, ScanSelectedCheck drives IsADServers, and
    ''' ScanAllCheck drives IsADWorkstations.
    ''' </summary>
    Private Sub OnDomainControllersCheckChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ScanNoneCheck.CheckedChanged
        If ScanNoneCheck.Checked Then
            NTFSSecurityManagementSuiteCommon.ADConnectionManager.IsADDomainControllers = True
        Else
            NTFSSecurityManagementSuiteCommon.ADConnectionManager.IsADDomainControllers = False
        End If
    End Sub

    Private Sub OnServersCheckChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ScanSelectedCheck.CheckedChanged
        If ScanSelectedCheck.Checked Then
            NTFSSecurityManagementSuiteCommon.ADConnectionManager.IsADServers = True
        Else
            NTFSSecurityManagementSuiteCommon.ADConnectionManager.IsADServers = False
        End If
    End Sub

    Private Sub OnWorkstationsCheckChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ScanAllCheck.CheckedChanged
        If ScanAllCheck.Checked Then
            NTFSSecurityManagementSuiteCommon.ADConnectionManager.IsADWorkstations = True
        Else
            NTFSSecurityManagementSuiteCommon.ADConnectionManager.IsADWorkstations = False
        End If
    End Sub

    ''' <summary>
    ''' Handles AfterCollapse despite its name. It marks the next click to be ignored and clears any
    ''' pending check-state change.
    ''' </summary>
    Private Sub OnTreeNodeBeforeSelect(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeViewEventArgs) Handles ReportTreeView.AfterCollapse
        _ignoreNextClick = True
        _checkStateChanged = False
    End Sub

    ''' <summary>
    ''' Handles AfterExpand despite its name. It fills placeholder children on demand, according to
    ''' the node's image and tag, and turns tree check boxes off at the end.
    ''' </summary>
    Private Sub OnTreeNodeAfterSelect(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeViewEventArgs) Handles ReportTreeView.AfterExpand
        Dim nodCurrentNode As TreeNode
        nodCurrentNode = eventArgs.Node
        ' Nodes showing a check image mark the check state as changed and re-enable click
        ' handling.
        If nodCurrentNode.ImageKey = "unchecked1" Or nodCurrentNode.ImageKey = "checked1" Then
            _checkStateChanged = True
            _ignoreNextClick = False
        End If
        If nodCurrentNode.ImageKey = "net" Then
            Exit Sub
        End If
        ' A first child showing the "torch" image means the domain's computers have not been
        ' loaded yet. The fill call replaces it.
        If nodCurrentNode.FirstNode.ImageKey = "torch" Then

            My.Forms.MainForm.msg.Text = "Searching servers in '" & nodCurrentNode.Text & "' domain..."

            ' _enumerateNodes chooses both the computer image ("unchecked" or "greencomputer") and
            ' the third flag passed to the fill helper.
            If _enumerateNodes Then
                ReportHelpers.FillTreeWithComputersEXForShares(ReportTreeView, nodCurrentNode, False, "unchecked", "", True, False, False)
            Else
                ReportHelpers.FillTreeWithComputersEXForShares(ReportTreeView, nodCurrentNode, True, "greencomputer", "", True, False, False)
            End If

            Application.DoEvents()
            My.Forms.MainForm.msg.Text = ""

            ' The second part of this condition is always true, so the block runs only when the
            ' node is checked.
            If nodCurrentNode.Checked AndAlso (nodCurrentNode.Checked Or Not nodCurrentNode.Checked) Then

                _ignoreNodeSelection = False
                ' The check is flipped before the synthetic click, so OnEnterpriseNodeMouseClick
                ' handles the node as if the user had clicked it. MouseButtons.None marks the
                ' click as synthetic.
                nodCurrentNode.Checked = IIf(nodCurrentNode.Checked = True, False, True)

                OnEnterpriseNodeMouseClick(ReportTreeView, New TreeNodeMouseClickEventArgs(nodCurrentNode, MouseButtons.None, 0, 0, 0))

            End If
        End If

        ' A "server" node still holding its "#SHARE#" placeholder is enumerated once. The domain
        ' is taken from the grandparent, for example "CORP\FS01", and False is passed where
        ' scan-server paths pass True.
        If nodCurrentNode.Tag = "server" And nodCurrentNode.FirstNode.Tag = "#SHARE#" Then
            If nodCurrentNode.Nodes.ContainsKey("#SHARE#") Then
                nodCurrentNode.Nodes("#SHARE#").Remove()
            End If
            If nodCurrentNode.Nodes.ContainsKey("#USER_NAME#") Then
                nodCurrentNode.Nodes("#USER_NAME#").Remove()
            End If

            My.Forms.MainForm.msg.Text = "Searching shares inWorkstations '" + nodCurrentNode.Text + "' ..."
            ProcessManualUserServerInput(nodCurrentNode.Parent.Parent.Text + "\" + nodCurrentNode.Text, True, nodCurrentNode, False)
            Application.DoEvents()
            My.Forms.MainForm.msg.Text = ""
        End If

        If nodCurrentNode.Tag = "scanserver" Then
            If nodCurrentNode.Nodes.ContainsKey("#SHARE#") Then
                nodCurrentNode.Nodes("#SHARE#").Remove()
            End If
            If nodCurrentNode.Nodes.ContainsKey("#USER_NAME#") Then
                nodCurrentNode.Nodes("#USER_NAME#").Remove()
            End If
            ' blnNotEnumerateShare suppresses the share lookup for scan servers. The placeholders
            ' have already been removed either way.
            If Not blnNotEnumerateShare Then
                My.Forms.MainForm.msg.Text = "Searching shares inWorkstations '" + nodCurrentNode.Text + "' ..."
                ProcessManualUserServerInput(nodCurrentNode.Parent.Text + "\" + nodCurrentNode.Text, True, nodCurrentNode, True)
                Application.DoEvents()
                My.Forms.MainForm.msg.Text = ""
            End If
        End If

        ' Expanding a checked "rootscan" node enumerates shares for every scan server below it.
        If nodCurrentNode.Tag = "rootscan" And nodCurrentNode.ImageKey = "checked1" Then

            TraverseEachServerNodeAndEnumerateShares(nodCurrentNode)

        End If
        ReportTreeView.CheckBoxes = False
    End Sub

    Private Sub OnTreeKeyDown2(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles ReportTreeView.KeyDown

        Dim KeyCode As Short = eventArgs.KeyCode
        Dim Shift As Short = eventArgs.KeyData \ &H10000

        ' The helper decides from the key code whether the key should leave the selection alone.
        ' Other keys act like a click.
        _ignoreNodeSelection = ReportHelpers.IgnoreKeyboardInputForNodeSelection(KeyCode)
        If Not _ignoreNodeSelection AndAlso ReportTreeView.SelectedNode IsNot Nothing Then
            KeyCode = 0
            ' The state is flipped, the click handler runs, and then whatever state the handler
            ' left is flipped again. A key press therefore passes a toggled state to the handler
            ' without the key itself changing the check.
            ReportTreeView.SelectedNode.Checked = IIf(ReportTreeView.SelectedNode.Checked = True, False, True)
            OnEnterpriseNodeMouseClick(ReportTreeView, New TreeNodeMouseClickEventArgs(ReportTreeView.SelectedNode, MouseButtons.None, 0, 0, 0))
            ReportTreeView.SelectedNode.Checked = IIf(ReportTreeView.SelectedNode.Checked = True, False, True)
        End If

    End Sub

    Private Sub OnTreeMouseDown2(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles ReportTreeView.MouseDown
        ' MouseButtons values are bit flags, so integer division by &H100000 maps Left (&H100000)
        ' to 1, Right (&H200000) to 2 and Middle (&H400000) to 4.
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000

        Dim X As Single = VB6.PixelsToTwipsX(eventArgs.X)
        Dim Y As Single = VB6.PixelsToTwipsY(eventArgs.Y)

        ' Only a right-button press sets _ignoreNodeSelection. Every other press clears it.
        _ignoreNodeSelection = (Button = 2)
    End Sub

    ''' <summary>
    ''' Resets a share profile to a blank default. ByRef lets a Nothing argument be replaced with a
    ''' new object that the caller then holds.
    ''' </summary>
    Public Sub ResetPreviousItems(ByRef objUserProfileInfoObject As NTFSSuiteDomainScanner.ShareProfileInfo)
        Try

            If IsNothing(objUserProfileInfoObject) Then
                objUserProfileInfoObject = New NTFSSuiteDomainScanner.ShareProfileInfo
            End If

            ' Operation mode 0 and an empty profile name leave no earlier profile selected.
            objUserProfileInfoObject.OperationMode = 0
            objUserProfileInfoObject.ProfileName = String.Empty

            objUserProfileInfoObject.ErrorLogFile = NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True)
            objUserProfileInfoObject.AppPath = NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("", False)

            ' DatabasePath follows the back end: the local SavedShareProfile.dat for Access, or
            ' the SQL database name otherwise.
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objUserProfileInfoObject.DatabasePath = System.IO.Path.Combine(NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("", False), "SavedShareProfile.dat")
            Else
                objUserProfileInfoObject.DatabasePath = NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName()
            End If

            ' MDBDatabasePath always points at the local file, including when SQL Server is the
            ' back end.
            objUserProfileInfoObject.MDBDatabasePath = System.IO.Path.Combine(NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("", False), "SavedShareProfile.dat")

        Catch ex As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(
         Err.Number, Err.Description,
         "NTFSSecurityManagementSuite-Main-frmEnterpriseWithShare",
         "ResetPreviousItems")
        End Try
    End Sub

    ''' <summary>
    ''' Opens the scan profile manager, then rebuilds the "SCANROOTSlash" branch from the saved
    ''' scan-profile computers.
    ''' </summary>
    Private Sub LoadScanProfileComputers()
        Dim result As Boolean
        Dim proScanProfileProperties As NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileDialogResultEnum
        Try

            result = ReportHelpers.InvokeScanProfileMgr(NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileDialogStyleEnum.spDialogStyleClose, proScanProfileProperties, Nothing, "IsMissing", "IsMissing")
            ' The branch is cleared and refilled whatever the dialog returned, so changes made in
            ' the manager show at once. blnNotEnumerateShare is passed through to control share
            ' lookup.
            ReportTreeView.Nodes("SCANROOTSlash").Nodes.Clear()

            ReportHelpers.FillTreeWithScanProfileComputersWithDomains(ReportTreeView, gobjReportInfo.LoadOnlyDomain, False, "unchecked", False, True, False, False, blnNotEnumerateShare, False, False)

        Catch ex As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(
          Err.Number, Err.Description,
          "NTFSSecurityManagementSuite-Main-frmEnterpriseWithShare",
          "ScanProfilesComputer")
        End Try
    End Sub

End Class
End Namespace
