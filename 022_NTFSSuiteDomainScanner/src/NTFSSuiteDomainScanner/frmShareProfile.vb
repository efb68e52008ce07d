' Windows Forms dialog that collects UNC share paths in the grdFolders grid and saves them under a
' profile name in an Access or SQL Server database. Paths arrive in four ways: typed in, imported
' from a text or CSV file under a processing dialog, picked from a share tree, or loaded from a
' domain enumeration whose query results arrive when statusupdater raises ProcessStart. Each route
' ends in an AddCollectedSharedFolderToListview overload, which skips paths already listed and
' keeps the domain in the row Tag. ADConnectionManager.BackEndDatabase is read at call time by
' most data methods to choose table names and connection helpers, and cmdOK_Click switches it to
' write an Access copy.
Imports System.IO
Imports Vb = Microsoft.VisualBasic
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports NTFSSecurityManagementSuiteCommon
Imports ComputerBrowser
Namespace NTFSSuiteDomainScanner
Public Class frmShareProfile
    ''' <summary>
    ''' Module name that most handlers here pass to WriteToLog, so log entries can be traced to this
    ''' form.
    ''' </summary>
    Public Const MODULE_NAME = "frmShareProfile"
    ''' <summary>
    ''' Path picked in the import file dialog; cmdImportFolderUNCPathFromFile_Click sets it and
    ''' Prepare runs the import from it.
    ''' </summary>
    Private strFile As String
    ''' <summary>
    ''' Processing dialog for the current import; Prepare updates its text and closes it, so it must
    ''' be set before Prepare runs.
    ''' </summary>
    Private WithEvents mobjProcessingDialog As ProcessingDialog

    ''' <summary>
    ''' Adds the typed UNC path to the grid after trimming it, validating it, checking for
    ''' duplicates and resolving its domain; each rejection shows a message and leaves both the grid
    ''' and the text box unchanged.
    ''' </summary>
    Private Sub cmdAddFolder_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAddFolder.Click
        On Error GoTo Err_Handler
        Dim strComputerName As String = ""
        Dim strErrorDescription As String = ""
        Dim strNetbiosComputerName As String = ""
        Dim strDomainName As String = ""
        Dim strFullFolderPath As String
        Dim varErrorInfo As Object = Nothing
        strFullFolderPath = Trim(txtFolderPath.Text)
        ' One trailing backslash is dropped before validation, since IsValidUNCPath rejects it:
        ' \\srv\share\ becomes \\srv\share.
        If Vb.Right(strFullFolderPath, 1) = "\" Then
            strFullFolderPath = Mid(strFullFolderPath, 1, Len(strFullFolderPath) - 1)
        End If
        If IsValidUNCPath(strFullFolderPath) = False Then
            MsgBox("The share/folder UNC path is incorrect.", MsgBoxStyle.Exclamation, GStr_MsgCap)
            Exit Sub
        Else
            ' The duplicate test runs case-insensitively against the grid's cell text, not against
            ' colRepFolders.
            If ListItemPresentBR(Me.grdFolders, strFullFolderPath) = True Then
                MsgBox("The specified share/folder UNC path already exists in the list.", MsgBoxStyle.Exclamation, GStr_MsgCap)
                Exit Sub
            Else
                ' Outside the full edition, a path may be added only when its computer's domain
                ' can be resolved; an empty domain or a failed lookup stops here and shows the
                ' lookup's error text.
                If GB_FullVersion = False Then
                    If GetComputerNameFromUncPath(strFullFolderPath, strComputerName) = True Then
                        ' The form's handle is passed on, and GetComputerDomainName hands it to
                        ' the lookup object as WindowHWND.
                        If GetComputerDomainName(strComputerName, vbNullString, vbNullString, True, Me.Handle.ToInt32, strDomainName, strNetbiosComputerName, varErrorInfo) = True Then
                            If ISEmpty(strDomainName) = True Then
                                MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, GStr_MsgCap)
                                Exit Sub
                            End If
                        Else
                            strErrorDescription = "An unknown error occurred."
                            If IsNothing(varErrorInfo) = False Then
                                ' varErrorInfo is the two-element array built by
                                ' GetComputerDomainName: index 0 holds the code and index 1 the
                                ' description.
                                strErrorDescription = varErrorInfo(1)
                                varErrorInfo = Nothing
                            End If
                            MsgBox("Unable to determine domain name to which the computer belongs." & vbCrLf & vbCrLf & "The following error occurred while connecting to " & Trim(strComputerName) & ":" & vbCrLf & strErrorDescription, MsgBoxStyle.Exclamation, GStr_MsgCap)
                            Exit Sub
                        End If
                    End If
                End If
                ' The lookup runs again in every edition, and here its results only decide the
                ' row's Tag; the return values are ignored, so in the full edition a failed lookup
                ' just leaves the domain empty.
                Call GetComputerNameFromUncPath(strFullFolderPath, strComputerName)
                Call GetComputerDomainName(strComputerName, vbNullString, vbNullString, True, Me.Handle.ToInt32, strDomainName, strNetbiosComputerName, varErrorInfo)
                ' Existence is checked on the file system, so a missing or unreachable share or
                ' folder is rejected even when the path text is valid.
                If Directory.Exists(strFullFolderPath) = False And File.Exists(strFullFolderPath) = False Then
                    MsgBox("The share/folder UNC path is incorrect.", MsgBoxStyle.Exclamation, GStr_MsgCap)
                    Exit Sub
                Else
                    ' The domain goes into the row Tag only when both the domain and the NetBIOS
                    ' computer name came back; otherwise the row is tagged with an empty string.
                    If ISEmpty(strDomainName) = False And ISEmpty(strNetbiosComputerName) = False Then
                        Dim sDomainInfo As String = String.Empty
                        sDomainInfo = "D" & strDomainName & "\" & strNetbiosComputerName
                        Call AddCollectedSharedFolderToListview(grdFolders, strFullFolderPath, colRepFolders, strDomainName)
                    Else
                        Call AddCollectedSharedFolderToListview(grdFolders, strFullFolderPath, colRepFolders, "")
                    End If
                End If
            End If
        End If
        ' Both buttons follow the grid's row count, so they stay disabled until at least one path
        ' is listed.
        cmdRemove.Enabled = (grdFolders.Rows.Count > 0)
        cmdOK.Enabled = (grdFolders.Rows.Count > 0)
        txtFolderPath.Text = Nothing
        If IsNothing(varErrorInfo) = False Then
            varErrorInfo = Nothing
        End If
        Exit Sub
' Any runtime error is only logged; no message is shown and the text box keeps its text.
Err_Handler:
        Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cmdAddFolder_Click")
    End Sub

    ''' <summary>
    ''' Syntax-only check that a path has the form \\computer\share. It must start with two
    ''' backslashes, must not end with one, must contain no further double backslash and none of the
    ''' reserved characters tested below, and must have a backslash at or after position 3. For
    ''' example, \\srv\share passes, \\srv fails the last test and \\srv\\share fails the
    ''' double-backslash test. Nothing is resolved on the network.
    ''' </summary>
    Public Function IsValidUNCPath(ByRef strUncpath As String) As Boolean
        IsValidUNCPath = False
        If ISEmpty(strUncpath) = True Then
            Exit Function
        End If
        If Vb.Left(strUncpath, 2) <> "\\" Then
            Exit Function
        End If
        If Vb.Right(strUncpath, 1) = "\" Then
            Exit Function
        End If
        ' Occurs counts the leading pair, so a count of one is the normal case; a second pair
        ' anywhere makes the path invalid.
        If Occurs(strUncpath, "\\") > 1 Then
            Exit Function
        End If
        If InStr(strUncpath, "/") Then
            Exit Function
        End If
        If InStr(strUncpath, "[") Then
            Exit Function
        End If
        If InStr(strUncpath, "]") Then
            Exit Function
        End If
        If InStr(strUncpath, ":") Then
            Exit Function
        End If
        If InStr(strUncpath, "|") Then
            Exit Function
        End If
        If InStr(strUncpath, "<") Then
            Exit Function
        End If
        If InStr(strUncpath, ">") Then
            Exit Function
        End If
        If InStr(strUncpath, "+") Then
            Exit Function
        End If
        If InStr(strUncpath, ";") Then
            Exit Function
        End If
        If InStr(strUncpath, ",") Then
            Exit Function
        End If
        If InStr(strUncpath, "?") Then
            Exit Function
        End If
        If InStr(strUncpath, "*") Then
            Exit Function
        End If
        If InStr(strUncpath, "=") Then
            Exit Function
        End If
        ' Searching from position 3 skips the leading pair and requires a separator after the
        ' computer name. Because a backslash at position 3 would already have made Occurs return
        ' 2, this also guarantees GetComputerNameFromUncPath a non-empty name.
        If InStr(3, strUncpath, "\") = 0 Then
            Exit Function
        End If
        IsValidUNCPath = True
    End Function

    ''' <summary>
    ''' Looks up a ListView item by the lowercase name used as its key; a missing key or any lookup
    ''' error leaves the result False. This form's grid uses ListItemPresentBR instead.
    ''' </summary>
    Public Function ListItemPresent(ByRef objListView As ListView, ByRef strAccountName As String) As Boolean
        On Error Resume Next
        If ISEmpty(strAccountName) = False Then
            Err.Clear()
            Dim objlvItem As ListViewItem = objListView.Items(LCase(strAccountName))
            If Err.Number = 0 And (objlvItem Is Nothing) = False Then
                ListItemPresent = True
            End If
        End If
    End Function
    ''' <summary>
    ''' Extracts the computer name between the leading double backslash and the next backslash. For
    ''' \\srv\share the separator is at position 6, and Mid(path, 3, 6 - 3) gives srv. When no
    ''' separator follows position 2, it returns False and leaves strComputerName as it was.
    ''' </summary>
    Public Function GetComputerNameFromUncPath(ByVal strUncpath As String, ByRef strComputerName As String) As Boolean

        On Error GoTo Err_Handler
        Dim lngLocateDoublebackslash As Short
        lngLocateDoublebackslash = InStr(3, strUncpath, "\")
        If lngLocateDoublebackslash > 0 Then
            strComputerName = Mid(strUncpath, 3, lngLocateDoublebackslash - 3)
            GetComputerNameFromUncPath = True
        End If
Exit_Function:
        Exit Function
Err_Handler:
        Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetComputerNameFromUncPath")
        GetComputerNameFromUncPath = False
        Resume Exit_Function
    End Function
    ''' <summary>
    ''' Resolves a computer's NetBIOS name and domain through a COM object created by ProgID and
    ''' writes both into the ByRef outputs. A non-zero return code or a runtime error gives False
    ''' plus a two-element varErrorInfo array of code and description, which callers read at index
    ''' 1; the error is logged as well.
    ''' </summary>
    Public Function GetComputerDomainName(ByVal strComputerName As String, ByVal strUserName As String, ByVal strPassword As String, ByVal blnShowConnectAsDlg As Boolean, ByVal lngHandletoWindow As Integer, ByRef strNetbiosDomainName As String, ByRef strNetbiosComputerName As String, ByRef varErrorInfo As Object) As Boolean

        On Error GoTo Err_Handler
        Dim lngRetVal As Integer
        Dim objDomain As Object
        Dim strErrDesc As String = ""
        objDomain = CreateObject("NTFSSecSuiteSupport.ARKInfo")
        With objDomain
            ' The COM object is given the suite's error log path and the caller's window handle
            ' before the lookup runs.
            .ErrorLogFileName = CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True)
            .WindowHWND = lngHandletoWindow
            lngRetVal = .GetNETBIOSName(strComputerName, strUserName, strPassword, blnShowConnectAsDlg, strNetbiosComputerName, strNetbiosDomainName, strErrDesc)
        End With
        If lngRetVal <> 0 Then
            ' A return of -1 always gets the fixed exception text, replacing any description the
            ' lookup supplied. Any other non-zero code keeps its own description, or gets the
            ' unknown-error text when that description is empty.
            If lngRetVal = -1 Then
                strErrDesc = "An exception occurred."
            End If
            ' The array keeps the layout that cmdAddFolder_Click and the import read: code first,
            ' then text.
            varErrorInfo = New Object(1) {}
            varErrorInfo(0) = lngRetVal
            If ISEmpty(strErrDesc) = True Then
                strErrDesc = "An unknown error occurred."
            End If
            varErrorInfo(1) = strErrDesc
            GetComputerDomainName = False
            Call WriteToLog(lngRetVal, strErrDesc, MODULE_NAME, "GetComputerDomainName")
        Else
            GetComputerDomainName = True
        End If
Exit_Function:
        ' Both the success path and the error path pass through Exit_Function, so the COM
        ' reference is released either way.
        objDomain = Nothing
        Exit Function
Err_Handler:
        ' A runtime error, such as CreateObject failing for an unregistered ProgID, produces the
        ' same array layout from Err.Number and Err.Description.
        lngRetVal = Err.Number
        strErrDesc = Err.Description
        varErrorInfo = New Object(1) {}
        varErrorInfo(0) = lngRetVal
        varErrorInfo(1) = strErrDesc
        GetComputerDomainName = False
        Call WriteToLog(lngRetVal, strErrDesc, MODULE_NAME, "GetComputerDomainName")
        Resume Exit_Function
    End Function
    ''' <summary>
    ''' Adds one path row to the grid and a SharedFolderInfo entry to colInfo, keyed by the
    ''' lowercase path, unless the grid already shows the path. Column 0 holds the path and column 1
    ''' a blue underlined Remove link, handled by grdFolders_CellContentClick. The row Tag holds the
    ''' domain, which CollectShareFolders later saves.
    ''' </summary>
    Private Sub AddCollectedSharedFolderToListview(ByRef ListView As DataGridView, ByRef strAccountName As String, ByRef colInfo As Collection, ByVal strDomainName As String)
        Dim itmAddRow As Integer
        Dim strSplitPath() As String
        ' With Resume Next, a failing step is skipped and the later steps still run. For example,
        ' if colInfo already holds the key, as happens when a path was removed through the Remove
        ' link and then added again, Add raises a duplicate-key error and the row is still added.
        On Error Resume Next
        If ListView IsNot Nothing Then
            Err.Clear()
            If strSplitPath Is Nothing Then
                Err.Clear()
                If Not (ListItemPresentBR(ListView, strAccountName) = True) Then
                    Dim grdShareList As DataGridView
                    Dim objShareFolder As New SharedFolderInfo()
                    objShareFolder.SharedFolderName = strAccountName
                    Dim blnIncludeSubFolder As Boolean = objShareFolder.IncludeSubFolders
                    Dim shtSubFolderLevel As Short = objShareFolder.SubFolderLevel
                    ' The key is lowercased so that paths differing only in case share one entry;
                    ' the local reference is then dropped, leaving colInfo to hold the object.
                    colInfo.Add(objShareFolder, LCase(strAccountName))
                    objShareFolder = Nothing
                    Dim strSharePath As String = ""
                    ' Rows are added through Invoke when called off the UI thread, from the copies
                    ' in grdShareList and strSharePath.
                    If ListView.InvokeRequired = True Then
                        grdShareList = ListView
                        strSharePath = strAccountName
                        ' ListView, the path and the domain are passed as Invoke arguments so that
                        ' AddShareRow builds the row on the grid's thread; Invoke waits until the
                        ' row is done.
                        ListView.Invoke(New Action(Of DataGridView, String, String)(AddressOf AddShareRow), grdShareList, strSharePath, strDomainName)
                    Else
                        ' On the grid's own thread the row is built directly; ClearSelection keeps
                        ' the new row from showing as selected.
                        itmAddRow = ListView.Rows.Add()
                        ListView.Rows(itmAddRow).Cells(0).Value = strAccountName
                        ListView.Rows(itmAddRow).Cells(1).Value = "Remove"
                        ListView.Rows(itmAddRow).Cells(1).Style.ForeColor = System.Drawing.Color.Blue
                        ListView.Rows(itmAddRow).Cells(1).Style.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Underline)
                        ListView.Rows(itmAddRow).Tag = strDomainName
                        ListView.ClearSelection()
                    End If
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' The row AddCollectedSharedFolderToListview adds on the grid's own thread.
    ''' </summary>
    Private Sub AddShareRow(ByVal grdShareList As DataGridView, ByVal strSharePath As String, ByVal strDomainName As String)
        ' Builds the same row layout as the direct branch of AddCollectedSharedFolderToListview:
        ' the path, the Remove link, the domain in the Tag, and then a cleared selection.
        Dim itmAddRow As Integer = grdShareList.Rows.Add()
        grdShareList.Rows(itmAddRow).Cells(0).Value = strSharePath
        grdShareList.Rows(itmAddRow).Cells(1).Value = "Remove"
        grdShareList.Rows(itmAddRow).Cells(1).Style.ForeColor = System.Drawing.Color.Blue
        grdShareList.Rows(itmAddRow).Cells(1).Style.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Underline)
        grdShareList.Rows(itmAddRow).Tag = strDomainName
        grdShareList.ClearSelection()
    End Sub
    ''' <summary>
    ''' Counts occurrences by restarting InStr one character past each hit, so overlapping matches
    ''' are counted: in \\\x the pair is found at positions 1 and 2, giving 2. The loop always runs
    ''' once more than the number of hits, hence the final minus one; a string with no hit gives 0.
    ''' </summary>
    Public Function Occurs(ByVal AStr_Source As String, ByVal AStr_Search As String) As Short  'Finds the count of the substring in the given string.
        Dim IntInstr As Short
        Dim IntCount As Short
        Do
            IntInstr = InStr(IntInstr + 1, AStr_Source, AStr_Search)
            IntCount = IntCount + 1
        Loop Until IntInstr = 0
        Occurs = IntCount - 1
    End Function
    ''' <summary>
    ''' On OK, the checked shares come from the enterprise tree when SelectedButtonIndex is 0 and
    ''' from the scan-profile tree otherwise. mGlob.IsInputAlreadyGiven is set for the whole
    ''' application and not reset here. The picker is the host program's "Select Shares" form,
    ''' created by its full name.
    ''' </summary>
    Private Sub AddServer_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles AddServer.Click
        ' Under Resume Next, if the picker cannot be created or shown, dlgResult stays at Nothing,
        ' which is not OK, so nothing is collected and only the button states are refreshed.
        On Error Resume Next
        Dim dlgResult As DialogResult
        Dim objInfo As New SearchInfo
        ' These SearchInfo settings are handed to the picker through gobjReportInfo before it is
        ' shown.
        mGlob.IsInputAlreadyGiven = True
        objInfo.IsPermissionsReport = True
        objInfo.ReportID = "Report277"
        objInfo.EnableApplyToOption = False
        objInfo.OperationMode = True
        objInfo.ReportName = "Report277"
        objInfo.HostSelectionDescriptionType = SearchInfo.PowerExportActionEnum.PowerExoprtActionSharedFolderSelection
        objInfo.IsSearchReport = True
        objInfo.EnumObjectType = 1

        Dim objSearchReportSort As Object = CreateObject("NtfsSecurityReports.EnterpriseShareForm")
        objSearchReportSort.gobjReportInfo = objInfo

        dlgResult = Nothing
        dlgResult = objSearchReportSort.ShowDialog

        If dlgResult = Windows.Forms.DialogResult.OK Then
            ' With blnIsCanelled False and blnCollect True, the tree walk both records shares in
            ' colRepFolders and adds grid rows.
            CollectSelectedShares(IIf(objSearchReportSort.SelectedButtonIndex = 0, objSearchReportSort.tvwEnterprise, objSearchReportSort.tvwScanProfiles), False, True)
        End If

        objSearchReportSort = Nothing
        cmdRemove.Enabled = (grdFolders.Rows.Count > 0)
        cmdOK.Enabled = (grdFolders.Rows.Count > 0)
    End Sub
    ''' <summary>
    ''' Walks the picker's tree and records or adds each checked node that is not a server node.
    ''' blnCollect controls the colRepFolders step, and blnIsCanelled set to True suppresses grid
    ''' rows. Each top-level node is then handed to SearchSharesSubNodes, which handles its whole
    ''' subtree. Any exception ends the walk and is logged.
    ''' </summary>
    Public Sub CollectSelectedShares(ByRef trvShareFolder As TreeView, ByVal blnIsCanelled As Boolean, ByVal blnCollect As Boolean)

        Dim strControlData As String = String.Empty
        Dim strTriggerRecord As String = String.Empty
        Dim blnIncludeSubFolders As Boolean = False
        Dim shtSubFolderLevel As Integer = 0
        Try
            For Each objNode As TreeNode In trvShareFolder.Nodes
                ' A node counts as selected when its ImageKey is checked1 and its Tag is neither
                ' server nor scanserver.
                If (Not objNode Is Nothing) And (objNode.ImageKey = "checked1") And Not (objNode.Tag = "server" Or objNode.Tag = "scanserver") Then

                    strControlData = objNode.Tag
                    If blnCollect = True Then
                        If Not String.IsNullOrEmpty(strControlData) Then
                            ' At the top level, only a Tag of exactly #SHARE# is recorded in
                            ' colRepFolders; the subtree walk records tags that carry the marker
                            ' prefix instead.
                            If strControlData = "#SHARE#" Then
                                Dim objShareFolder As New SharedFolderInfo()
                                objShareFolder.SharedFolderName = objNode.Text
                                blnIncludeSubFolders = objShareFolder.IncludeSubFolders
                                shtSubFolderLevel = objShareFolder.SubFolderLevel
                                If colRepFolders.Contains(LCase(objNode.Text)) = False Then
                                    colRepFolders.Add(objShareFolder, LCase(objNode.Text))
                                End If
                                objShareFolder = Nothing
                            End If
                        End If
                    End If
                End If

                If (objNode.ImageKey = "checked1") And Not (objNode.Tag = "server" Or objNode.Tag = "scanserver") Then
                    strTriggerRecord = objNode.Tag
                    If blnIsCanelled = False Then
                        If Not String.IsNullOrEmpty(strTriggerRecord) Then
                            ' Grid rows are added only for tags that start with the marker prefix,
                            ' and each row shows the node's text, not its tag.
                            If strTriggerRecord.StartsWith("*$^&@") Then
                                Dim strAccountName As String = strTriggerRecord.Replace("*$^&@", "").Trim

                                ' The domain comes from an ancestor. When the grandparent is
                                ' tagged WKC, DC or SERVER, the great-grandparent's text is used;
                                ' otherwise the grandparent's text is used. For a share under a
                                ' computer under a WKC-tagged group under a domain node, the row
                                ' gets the domain node's text.
                                If objNode.Parent.Parent.Tag = "WKC" Or objNode.Parent.Parent.Tag = "DC" Or objNode.Parent.Parent.Tag = "SERVER" Then
                                    AddCollectedSharedFolderToListview(grdFolders, objNode.Text, objNode.Parent.Parent.Parent.Text)
                                Else
                                    AddCollectedSharedFolderToListview(grdFolders, objNode.Text, objNode.Parent.Parent.Text)
                                End If
                            End If
                        End If
                    End If
                End If

                ' Every top-level node goes to SearchSharesSubNodes, which repeats the checks for
                ' the node itself before it looks at the children.
                SearchSharesSubNodes(objNode, blnIsCanelled, blnCollect)
            Next
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CollectSelectedShares")
        End Try
    End Sub

    ''' <summary>
    ''' Handles PresentNode and then each direct child with the same selection test, recording
    ''' entries in colRepFolders and adding grid rows, and then recurses into each child. A child is
    ''' therefore examined twice, once in its parent's loop and again as PresentNode. The
    ''' colRepFolders.Contains check and the grid duplicate check in the add method keep the second
    ''' pass from adding anything.
    ''' </summary>
    Public Sub SearchSharesSubNodes(ByRef PresentNode As Windows.Forms.TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)
        Dim strControlData As String = String.Empty
        Dim strTriggerRecord As String = String.Empty
        Dim blnIncludeSubFolders As Boolean = False
        Dim shtSubFolderLevel As Integer = 0
        Try
            If (Not PresentNode Is Nothing) And (PresentNode.ImageKey = "checked1") And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then

                strControlData = PresentNode.Tag
                If blnCollect = True Then
                    If Not String.IsNullOrEmpty(strControlData) Then
                        ' In the subtree walk, a tag with the marker prefix, rather than #SHARE#,
                        ' marks a share to record.
                        If strControlData.StartsWith("*$^&@") Then
                            Dim objShareFolder As New SharedFolderInfo()
                            objShareFolder.SharedFolderName = PresentNode.Text
                            blnIncludeSubFolders = objShareFolder.IncludeSubFolders
                            shtSubFolderLevel = objShareFolder.SubFolderLevel
                            If colRepFolders.Contains(LCase(PresentNode.Text)) = False Then
                                colRepFolders.Add(objShareFolder, LCase(PresentNode.Text))
                            End If
                            objShareFolder = Nothing
                        End If
                    End If
                End If
            End If

            ' strTriggerRecord stays empty for an unchecked node or a server node, which skips the
            ' add step below.
            If (PresentNode.ImageKey = "checked1") And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                strTriggerRecord = PresentNode.Tag
            End If
            If blnIsCancelled = False Then
                If Not String.IsNullOrEmpty(strTriggerRecord) Then
                    If strTriggerRecord.StartsWith("*$^&@") Then
                        ' Same ancestor rule as in CollectSelectedShares: skip one level further
                        ' up when the grandparent is a WKC, DC or SERVER node.
                        If PresentNode.Parent.Parent.Tag = "WKC" Or PresentNode.Parent.Parent.Tag = "DC" Or PresentNode.Parent.Parent.Tag = "SERVER" Then
                            AddCollectedSharedFolderToListview(grdFolders, PresentNode.Text, PresentNode.Parent.Parent.Parent.Text)
                        Else
                            AddCollectedSharedFolderToListview(grdFolders, PresentNode.Text, PresentNode.Parent.Parent.Text)
                        End If
                    End If
                End If
            End If


            If PresentNode.Nodes.Count > 0 Then
                For Each seletedNode As TreeNode In PresentNode.Nodes
                    If seletedNode IsNot Nothing Then
                        strControlData = String.Empty
                        strControlData = seletedNode.Tag
                        If blnCollect = True Then
                            If Not String.IsNullOrEmpty(strControlData) Then
                                If strControlData.StartsWith("*$^&@") Then
                                    Dim objShareFolder As New SharedFolderInfo()
                                    objShareFolder.SharedFolderName = seletedNode.Text
                                    blnIncludeSubFolders = objShareFolder.IncludeSubFolders
                                    shtSubFolderLevel = objShareFolder.SubFolderLevel
                                    If colRepFolders.Contains(LCase(seletedNode.Text)) = False Then
                                        colRepFolders.Add(objShareFolder, LCase(seletedNode.Text))
                                    End If
                                    objShareFolder = Nothing
                                End If

                            End If
                        End If

                        ' Reset for each child so that a previous sibling's tag cannot trigger a
                        ' row for this child.
                        strTriggerRecord = String.Empty
                        If (seletedNode.ImageKey = "checked1") And Not (seletedNode.Tag = "server" Or seletedNode.Tag = "scanserver") Then
                            strTriggerRecord = seletedNode.Tag
                            If blnIsCancelled = False Then
                                If Not String.IsNullOrEmpty(strTriggerRecord) Then
                                    If strTriggerRecord.StartsWith("*$^&@") Then
                                        If seletedNode.Parent.Parent.Tag = "WKC" Or seletedNode.Parent.Parent.Tag = "DC" Or seletedNode.Parent.Parent.Tag = "SERVER" Then
                                            AddCollectedSharedFolderToListview(grdFolders, seletedNode.Text, seletedNode.Parent.Parent.Parent.Text)
                                        Else
                                            AddCollectedSharedFolderToListview(grdFolders, seletedNode.Text, seletedNode.Parent.Parent.Text)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                    ' Recursion happens for every child, checked or not, so checked shares deep
                    ' under unchecked nodes are still found.
                    SearchSharesSubNodes(seletedNode, blnIsCancelled, blnCollect)
                Next
            End If

        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SearchSharesSubNodes")
        End Try
    End Sub
    ''' <summary>
    ''' Resets the grid to an empty, read-only, two-column layout with no new-row line, so
    ''' Rows.Count always equals the number of listed paths. Column widths go through a twips round
    ''' trip: at 96 DPI a 400-pixel grid is 6000 twips, giving 3900 and 600 twips, which is 260 and
    ''' 40 pixels.
    ''' </summary>
    Private Sub BuildListviewHeader(ByRef grdFolders As DataGridView)
        grdFolders.Refresh()
        grdFolders.AllowUserToAddRows = False
        grdFolders.AllowUserToResizeRows = False
        grdFolders.ReadOnly = True
        grdFolders.RowHeadersVisible = False
        grdFolders.Rows.Clear()
        grdFolders.Columns.Clear()
        grdFolders.Columns.Add("Folder Path", "Folder Path")
        grdFolders.Columns.Add("Remove", "Remove")
        grdFolders.Columns(0).Width = TwipsToPixelsX(PixelsToTwipsX(grdFolders.Width) * 0.65)
        grdFolders.Columns(1).Width = TwipsToPixelsX(PixelsToTwipsX(grdFolders.Width) * 0.1)
    End Sub

    ''' <summary>
    ''' Leaves mShareInfo unset, so ShareInfo must be assigned before the form loads; both
    ''' frmShareProfile_Load and cmdOK_Click read it.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' Prepares the grid. In Edit mode it locks the profile name and refills the grid from the
    ''' saved shares; in create mode the name stays editable and the grid stays empty. cmdOK keeps
    ''' its designer state here.
    ''' </summary>
    Private Sub frmShareProfile_Load(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles MyBase.Load
        Try
            BuildListviewHeader(Me.grdFolders)
            If mShareInfo.OperationMode = ShareProfileInfo.Modes.Edit Then
                'For edit profile
                txtProfileName.ReadOnly = True
                txtProfileName.Text = mShareInfo.ProfileName
                LoadExistingShares(mShareInfo.ShareDomWrapper)
            Else
                'For Create profile
                txtProfileName.ReadOnly = False
            End If
            cmdRemove.Enabled = (grdFolders.Rows.Count > 0)
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "frmShareProfile_Load")
        End Try
    End Sub
    ''' <summary>
    ''' Lets the user pick a .txt or .csv file and runs the import inside a modal processing dialog
    ''' that receives this form as its data collector. Prepare, which performs the import, reads
    ''' strFile and mobjProcessingDialog, so both are set before the dialog is shown. The button
    ''' states are refreshed after the dialog closes.
    ''' </summary>
    Private Sub cmdImportFolderUNCPathFromFile_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdImportFolderUNCPathFromFile.Click
        On Error GoTo Err_Handler
        dlgOpenFileDialog.FileName = ""
        dlgOpenFileDialog.Filter = "Text And CSV Documents (*.txt,*.csv)| *.txt;*.csv"
        If dlgOpenFileDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
            strFile = String.Empty
            strFile = dlgOpenFileDialog.FileName
            If (ISEmpty(strFile) = False) Then
                mobjProcessingDialog = New ProcessingDialog()
                mobjProcessingDialog.DialogCaption = "Importing..."
                mobjProcessingDialog.DataCollectorObject = Me
                Dim objProgress As New frmProgressDialog
                mobjProcessingDialog.ProgressDialog = objProgress
                mobjProcessingDialog.ShowDialog()
            End If
        End If
        cmdRemove.Enabled = (grdFolders.Rows.Count > 0)
        cmdOK.Enabled = (grdFolders.Rows.Count > 0)
        Exit Sub
Err_Handler:
        Call WriteToLog(Err.Number, Err.Description, "frmPowerExport", "cmdImportFolderUNCPathFromFile_Click")
    End Sub
    ''' <summary>
    ''' Runs the import for strFile while the processing dialog is showing, then closes the dialog
    ''' and reports success or failure. The cancel button is hidden because the import loop never
    ''' checks for cancellation. mobjProcessingDialog must already be set, since CloseDialog is
    ''' called outside the null check.
    ''' </summary>
    Public Sub Prepare()
        Dim objShoBlink As Boolean
        If Not (mobjProcessingDialog Is Nothing) Then
            mobjProcessingDialog.ShowCancelButton(False)
            mobjProcessingDialog.SetReportDescription("Processing """ & strFile & """. Please wait...")
            objShoBlink = ImportUNCFolderPathListFromFile(strFile)
        End If
        mobjProcessingDialog.CloseDialog()
        ' objShoBlink is the import's result; ImportUNCFolderPathListFromFile describes which
        ' entries make it True.
        If objShoBlink = True Then
            MsgBox("Imported successfully.", MsgBoxStyle.Information, GStr_MsgCap)
        Else
            MsgBox("Unable to import list of UNC paths to folders. The file is either invalid or does not contain valid entries.", MsgBoxStyle.Exclamation, GStr_MsgCap)
        End If
    End Sub
    ''' <summary>
    ''' Reads the file field by field with the legacy FreeFile, FileOpen and Input calls, and splits
    ''' each field at commas. Each entry that passes IsValidUNCPath has its domain resolved and is
    ''' added through AddCollectedSharedFolderToListview. objvarlist collects computers whose domain
    ''' lookup failed, so later entries on those computers are skipped without another connection
    ''' attempt. A runtime error forces the result to False.
    ''' </summary>
    Public Function ImportUNCFolderPathListFromFile(ByVal strFilePathName As String) As Boolean
        Dim eResult As Boolean
        Dim intFileNo As Short
        On Error GoTo Err_Handler
        Dim strCompName As String
        Dim strTotalCompName As String
        Dim objvarlist As New List(Of String)
        Dim strLine As String = ""
        Dim strCurrentFolderPath As String = ""
        If Not ISEmpty(strFilePathName) = True Then
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            intFileNo = FreeFile()
            FileOpen(intFileNo, strFilePathName, OpenMode.Input)
            Do While Not EOF(intFileNo)
                ' Input reads one comma- or line-delimited field per call, so Split separates
                ' further only when a field was enclosed in quotes and contained commas.
                Input(intFileNo, strCurrentFolderPath)
                Dim strPaths() As String = Split(strCurrentFolderPath, ",")
                strLine = Trim(strLine)

                For Each strDomain As String In strPaths
                    strLine = strDomain.Trim(" "c)
                    strLine = Trim(strLine)
                    ' As in cmdAddFolder_Click, one trailing backslash is dropped so that
                    ' \\srv\share\ is accepted.
                    If Vb.Right(strLine, 1) = "\" Then
                        strLine = Mid(strLine, 1, Len(strLine) - 1)
                    End If
                    If IsValidUNCPath(Trim(strLine)) = True Then
                        If Not mobjProcessingDialog Is Nothing Then mobjProcessingDialog.SetReportItemDescription(strLine)
                        strCompName = String.Empty
                        strTotalCompName = String.Empty
                        Dim strDomainName As String = String.Empty
                        Dim varErrorInfo As Object = Nothing
                        Dim strErrDesc As String = String.Empty
                        ' Outside the full edition, the entry's computer must resolve to a domain.
                        ' An empty domain leaves the rest of this field unread; a failed lookup
                        ' does the same and also adds the computer to objvarlist.
                        If GB_FullVersion = False Then
                            If GetComputerNameFromUncPath(strLine, strCompName) = True Then
                                If objvarlist.Contains(strCompName) = False Then
                                    ' Argument order matters: the lookup writes the domain into
                                    ' strTotalCompName and the NetBIOS computer name into
                                    ' strDomainName, so strTotalCompName is the value later stored
                                    ' as the row's domain.
                                    If GetComputerDomainName(strCompName, vbNullString, vbNullString, True, Me.Handle.ToInt32, strTotalCompName, strDomainName, varErrorInfo) = True Then
                                        If ISEmpty(strTotalCompName) = True Then
                                            MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, GStr_MsgCap)
                                            Exit For
                                        End If
                                    Else
                                        strErrDesc = "An unknown error occurred."
                                        If IsNothing(varErrorInfo) = False Then
                                            strErrDesc = varErrorInfo(1)
                                            varErrorInfo = Nothing
                                        End If
                                        MsgBox("Unable to determine domain name to which the computer belongs." & vbCrLf & vbCrLf & "The following error occurred while connecting to " & Trim(strCompName) & ":" & vbCrLf & strErrDesc, MsgBoxStyle.Exclamation, GStr_MsgCap)
                                        objvarlist.Add(strCompName)
                                        Exit For
                                    End If
                                End If
                            End If
                        End If
                        ' This lookup runs in every edition for computers not yet in objvarlist,
                        ' so in the restricted edition each such computer is queried twice per
                        ' entry.
                        If GetComputerNameFromUncPath(strLine, strCompName) = True Then
                            If objvarlist.Contains(strCompName) = False Then
                                If GetComputerDomainName(strCompName, vbNullString, vbNullString, True, Me.Handle.ToInt32, strTotalCompName, strDomainName, varErrorInfo) = True Then
                                    If ISEmpty(strTotalCompName) = True Then
                                        MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, GStr_MsgCap)
                                        Exit For
                                    End If
                                Else
                                    strErrDesc = "An unknown error occurred."
                                    If IsNothing(varErrorInfo) = False Then
                                        strErrDesc = varErrorInfo(1)
                                        varErrorInfo = Nothing
                                    End If
                                    MsgBox("Unable to determine domain name to which the computer belongs." & vbCrLf & vbCrLf & "The following error occurred while connecting to " & Trim(strCompName) & ":" & vbCrLf & strErrDesc, MsgBoxStyle.Exclamation, GStr_MsgCap)
                                    objvarlist.Add(strCompName)
                                    Exit For
                                End If
                            End If
                        End If
                        ' Entries whose computer is in objvarlist are skipped here, yet they still
                        ' set eResult below.
                        If Not objvarlist.Contains(strCompName) Then
                            ' The row Tag is the domain only when both the domain and the computer
                            ' name resolved; a path that cannot be reached stops this field with a
                            ' message.
                            If ISEmpty(strTotalCompName) = False And ISEmpty(strDomainName) = False Then
                                Dim sDomainInfo As String = String.Empty
                                sDomainInfo = "D" & strTotalCompName & "\" & strDomainName
                                If Directory.Exists(strLine) = False And File.Exists(strLine) = False Then
                                    MsgBox("Unable to access """ & strLine & """", MsgBoxStyle.Exclamation, GStr_MsgCap)
                                    ' Each Exit For ends only the current field's entries; the Do
                                    ' loop carries on with the next field of the file.
                                    Exit For
                                Else
                                    Call AddCollectedSharedFolderToListview(grdFolders, strLine, colRepFolders, strTotalCompName)
                                End If
                            Else
                                If Directory.Exists(strLine) = False And File.Exists(strLine) = False Then
                                    MsgBox("Unable to access """ & strLine & """", MsgBoxStyle.Exclamation, GStr_MsgCap)
                                    Exit For
                                Else
                                    Call AddCollectedSharedFolderToListview(grdFolders, strLine, colRepFolders, "")
                                End If
                            End If
                            eResult = True
                        End If
                        ' eResult becomes True for every valid entry processed without an early
                        ' exit, including entries skipped through objvarlist, so True means at
                        ' least one such entry was met.
                        eResult = True
                    End If
                Next

            Loop
        End If
Exit_Function:
        ' intFileNo is still 0 only if FreeFile never ran, so the file is closed on both the
        ' normal exit and the error exit.
        If intFileNo <> 0 Then
            FileClose(intFileNo)
        End If
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        ImportUNCFolderPathListFromFile = eResult
        Exit Function
Err_Handler:
        Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ImportUNCFolderPathListFromFile")
        ' An error after some rows were added still returns False, although those rows stay in the
        ' grid.
        eResult = False
        Resume Exit_Function
    End Function

    ''' <summary>
    ''' Removes the selected items from the ListView passed in and then selects an item near the
    ''' last removed index; on any error the Catch selects the last item instead. The Remove button
    ''' state is still taken from grdFolders.
    ''' </summary>
    Public Sub RemoveListItem(ByRef lvFolder As ListView)
        Dim lngDeletedIndex As Integer = 0
        Dim lvItem As ListViewItem

        Try
            If lvFolder.SelectedItems.Count > 0 Then
                For Each lvItem In lvFolder.SelectedItems
                    lngDeletedIndex = lvItem.Index
                    lvFolder.Items.Remove(lvItem)
                Next
            End If
            If lvFolder.Items.Count > 0 Then
                If lngDeletedIndex <> -1 Then
                    If lngDeletedIndex > lvFolder.Items.Count Then
                        lvFolder.Items(lngDeletedIndex).Selected = True
                    Else
                        lvFolder.Items(lngDeletedIndex - 1).Selected = True
                    End If
                Else
                    lvFolder.Items(lvFolder.Items.Count - 1).Selected = True
                End If
            End If
            cmdRemove.Enabled = (grdFolders.Rows.Count > 0)
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "RemoveListItem")
            If (lvFolder.Items.Count > 0) Then
                lvFolder.Items(lvFolder.Items.Count - 1).Selected = True
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Takes the profile to create or edit; its OperationMode, ProfileName and ShareDomWrapper
    ''' drive frmShareProfile_Load.
    ''' </summary>
    Public Sub New(ByVal objProfile As ShareProfileInfo)
        MyBase.New()
        InitializeComponent()
        mShareInfo = objProfile
    End Sub
    ''' <summary>
    ''' ShareInfo and mShareInfo refer to the same profile; cmdOK_Click sets ProfileName on it and
    ''' reads its database paths and log file.
    ''' </summary>
    Public Property ShareInfo() As ShareProfileInfo
        Get
            Return mShareInfo
        End Get
        Set(ByVal value As ShareProfileInfo)
            mShareInfo = value
        End Set
    End Property

    ''' <summary>
    ''' Set by btnEnumerate_Click from the domain selection dialog and handed to the data handler as
    ''' the selected accounts.
    ''' </summary>
    Public Property selectedAccountlist() As List(Of String)
        Get
            Return _selectedAccountlist
        End Get
        Set(ByVal value As List(Of String))
            _selectedAccountlist = value
        End Set
    End Property

    ''' <summary>
    ''' Set by btnEnumerate_Click; the literal value select Domain means no domain was chosen and
    ''' stops the enumeration.
    ''' </summary>
    Public Property selectedDomainName() As String
        Get
            Return _selectedDomainName
        End Get
        Set(ByVal value As String)
            _selectedDomainName = value
        End Set
    End Property

    ''' <summary>
    ''' Saves by replacement: every stored row with the profile name is deleted, then one row is
    ''' inserted per grid line, so an edited profile ends up with exactly the grid's paths. Setting
    ''' DialogResult to OK closes the modal form. A validation failure leaves the form open with a
    ''' balloon tip.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        Dim ShareDomWrapper As New List(Of ShareDomainWrapper)
        Dim blnValid As Boolean = False
        Try
            blnValid = ValidateInputs()
            If blnValid = True Then
                ShareInfo.ProfileName = txtProfileName.Text.Trim()
                ' ProfileName is set before the delete so that the delete and the insert use the
                ' same trimmed name.
                DeleteShareProfileInDB(ShareInfo.ProfileName, ShareInfo.DatabasePath, ShareInfo.ErrorLogFile)
                ShareDomWrapper = CollectShareFolders(Me.grdFolders)
                SaveProfileInDB(ShareInfo, ShareDomWrapper)
                Me.DialogResult = DialogResult.OK
            End If

            ' With SQL Server as the back end (1), the profile is also written to the Access
            ' database at MDBDatabasePath. BackEndDatabase is switched to 0 so the shared helpers
            ' pick Access table names and connections, then set back to 1. If anything in between
            ' throws, the Finally sets it back to 1. This block runs only when
            ' ValidateInputs passed.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer And blnValid = True Then
                ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess
                Try
                If IsSavedProfileExists(ShareInfo.MDBDatabasePath, txtProfileName.Text.Trim()) Then
                    DeleteShareProfileInMDB(ShareInfo.MDBDatabasePath, txtProfileName.Text.Trim())
                End If
                ' The Access rows for this name were just deleted, so in create mode the existence
                ' check inside ValidateInputsforMDB finds none and passes.
                If ValidateInputsforMDB() = True Then
                    ShareInfo.ProfileName = txtProfileName.Text.Trim()
                    DeleteShareProfileInDB(ShareInfo.ProfileName, ShareInfo.MDBDatabasePath, ShareInfo.ErrorLogFile)
                    ShareDomWrapper = CollectShareFolders(Me.grdFolders)
                    SaveProfileInMDB(ShareInfo, ShareDomWrapper)
                    Me.DialogResult = DialogResult.OK
                End If
                Finally
                    ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer
                End Try
            End If

        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cmdOK_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every Access row of the named profile from the file at strdbName. It is called from
    ''' cmdOK_Click while BackEndDatabase is switched to Access, which is also what allows its close
    ''' calls to run.
    ''' </summary>
    Private Function DeleteShareProfileInMDB(ByVal strdbName As String, ByVal strProfileName As String) As Boolean
        On Error GoTo L1
        Dim objConnection As Object = Nothing
        Dim objRecordset As Object = Nothing
        Dim eResult As Boolean = False
        Dim blnOpen As Boolean = False
        Dim eReturn As Boolean = False
        Dim strQuery As String = String.Empty
        Dim strTablename As String = String.Empty
        blnOpen = OpenConnection(objConnection, strdbName)
        strTablename = "[tblShareSavedProfileDetails]"
        If blnOpen = True Then
            objConnection.Execute("DELETE FROM " & strTablename & " WHERE [Profile Name] = " & Quotes(strProfileName), , mGlob.adExecuteNoRecords)
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseConnection(objConnection)
            End If
        End If
L0:
        eReturn = eResult
        If Not (objRecordset Is Nothing) Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseRecordset(objRecordset)
            End If
        End If
        If Not (objConnection Is Nothing) Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseConnection(objConnection)
            End If
        End If
        Return eReturn
L1:
        Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "DeleteShareProfileInMDB")
        eResult = False
        Resume L0
    End Function

    ''' <summary>
    ''' Checks, in this order, that the profile name is not blank, that the grid has at least one
    ''' row, and, in create mode only, that no saved profile in DatabasePath uses the name. The
    ''' first failure shows a balloon tip on the offending control and returns False. Edit mode
    ''' skips the name check because saving deletes the old rows first.
    ''' </summary>
    Public Function ValidateInputs() As Boolean
        Dim eResult As Boolean = False
        Dim strShareProfileName As String = String.Empty
        Try
            strShareProfileName = txtProfileName.Text.Trim()
            If Not String.IsNullOrEmpty(strShareProfileName) Then
                If grdFolders.Rows.Count > 0 Then
                    eResult = True
                    If ShareInfo.OperationMode = ShareProfileInfo.Modes.Edit Or Not IsSavedProfileExists(ShareInfo.DatabasePath, strShareProfileName) Then
                        eResult = True
                    Else
                        ShowBaloonTooltip(InfoTip, "Profile already exists.", txtProfileName, "Pelvera NTFS Security Management Suite", ToolTipIcon.Info)
                        eResult = False
                    End If
                Else
                    ShowBaloonTooltip(InfoTip, "Select atleast one share path to create a profile.", grdFolders, "Pelvera NTFS Security Management Suite", ToolTipIcon.Warning)
                    eResult = False
                End If
            Else
                ShowBaloonTooltip(InfoTip, "Profile name cannot be empty.", txtProfileName, "Pelvera NTFS Security Management Suite", ToolTipIcon.Warning)
                eResult = False
            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ValidateInputs")
        End Try
        Return eResult
    End Function

    ''' <summary>
    ''' Turns each grid row into a ShareDomainWrapper, taking the path from column 0 and the domain
    ''' from the row Tag set when the row was added. The grid has no new-row line, so every row is a
    ''' real path; an empty grid gives an empty list.
    ''' </summary>
    Public Function CollectShareFolders(ByRef ShareFolders As DataGridView) As List(Of ShareDomainWrapper)
        Dim ShareDomWrapper As New List(Of ShareDomainWrapper)
        Try
            If ShareFolders.Rows.Count > 0 Then
                Dim objShareInfo As ShareDomainWrapper
                For Each objRow As DataGridViewRow In ShareFolders.Rows
                    objShareInfo = New ShareDomainWrapper
                    objShareInfo.SharePath = objRow.Cells(0).Value
                    objShareInfo.DomainName = objRow.Tag
                    ShareDomWrapper.Add(objShareInfo)
                Next
            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CollectShareFolder")
        End Try
        Return ShareDomWrapper
    End Function

    ''' <summary>
    ''' Deletes all rows of the profile from the table for the current back end: the plain Access
    ''' table, or the SQL table whose name is prefixed by GetSQLTablesName. The matching close
    ''' helper runs even when the open failed.
    ''' </summary>
    Private Function DeleteShareProfileInDB(ByVal strProfileName As String, ByVal strDbName As String, ByVal strErrorLogFile As String) As Boolean
        Dim objConnection As Object = Nothing
        Dim blnOpen As Boolean = False
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            blnOpen = OpenConnection(objConnection, strDbName)
        Else
            blnOpen = OpenDBConnectionEx(objConnection, strDbName)
        End If
        If blnOpen = True Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objConnection.Execute("DELETE FROM [tblShareSavedProfileDetails] WHERE [Profile Name] = " & Quotes(strProfileName), , mGlob.adExecuteNoRecords)
            Else
                objConnection.Execute("DELETE FROM [" & ADConnectionManager.GetSQLTablesName() & "SCPRSHAREtblShareSavedProfileDetails] WHERE [Profile Name] = " & Quotes(strProfileName), , mGlob.adExecuteNoRecords)
            End If
        End If
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            CloseConnection(objConnection)
        Else
            CloseDBConnectionEx(objConnection)
        End If
    End Function

    ''' <summary>
    ''' Inserts one row per wrapper with the profile name, share path and domain. The WHERE 1=2
    ''' query opens the table with its columns but no rows, so AddNew and Update only append.
    ''' Returns True when at least one row was written; an empty list or a failed open gives False.
    ''' Errors go to the profile's own log file when it names one.
    ''' </summary>
    Private Function SaveProfileInDB(ByVal objToSaveinDb As ShareProfileInfo, ByVal ShareDomWrapper As List(Of ShareDomainWrapper)) As Boolean
        On Error GoTo L1
        Dim objConnection As Object = Nothing
        Dim objRecordset As Object = Nothing
        Dim eResult As Boolean = False
        Dim blnOpen As Boolean = False
        Dim eReturn As Boolean = False
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            blnOpen = OpenConnection(objConnection, objToSaveinDb.DatabasePath)
        Else
            blnOpen = OpenDBConnectionEx(objConnection, objToSaveinDb.DatabasePath)
        End If
        If blnOpen = True Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ' Access uses the plain table name with explicit cursor options; SQL Server goes
                ' through OpenRecordsetEx with the prefixed table name.
                eReturn = OpenRecordSet(objRecordset, "SELECT * FROM [tblShareSavedProfileDetails] WHERE 1=2", objConnection, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockOptimistic, mGlob.CursorLocationEnum.adUseClient)
            Else
                eReturn = OpenRecordsetEx(objConnection, objRecordset, "SELECT * FROM [" & ADConnectionManager.GetSQLTablesName() & "SCPRSHAREtblShareSavedProfileDetails] WHERE 1=2")
            End If
            If eReturn = True Then
                For Each objcol As ShareDomainWrapper In ShareDomWrapper
                    objRecordset.AddNew()
                    objRecordset("Profile Name") = objToSaveinDb.ProfileName
                    objRecordset("Share Path") = objcol.SharePath
                    objRecordset("Domain Name") = objcol.DomainName
                    objRecordset.Update()
                    eResult = True
                Next
            End If
        End If
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            CloseConnection(objConnection)
        Else
            CloseDBConnectionEx(objConnection)
        End If
L0:
        eReturn = eResult
        If Not (objRecordset Is Nothing) Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseRecordset(objRecordset)
            Else
                CloseRecordsetEx(objRecordset)
            End If
        End If
        If Not (objConnection Is Nothing) Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseConnection(objConnection)
            Else
                CloseDBConnectionEx(objConnection)
            End If
        End If
        Return eReturn
L1:
        If Not ISEmpty(objToSaveinDb.ErrorLogFile) Then
            WriteToLogFile(objToSaveinDb.ErrorLogFile, Err.Number, Err.Description, MODULE_NAME, "SaveProfileInDB")
        End If
        eResult = False
        Resume L0
    End Function

    ''' <summary>
    ''' Counts the rows with the profile name in the table for the current back end; any non-zero
    ''' count means the name is taken. On an exception the result stays False.
    ''' </summary>
    Private Function IsSavedProfileExists(ByVal strDbName As String, ByVal strProfileName As String) As Boolean
        Dim eResult As Boolean
        Dim strFilter As String = String.Empty
        Dim strProfileTable As String = String.Empty
        Try

            strFilter = "[Profile Name]=" & Quotes(strProfileName)
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                strProfileTable = "[tblShareSavedProfileDetails]"
            Else
                strProfileTable = "[" & ADConnectionManager.GetSQLTablesName() & "SCPRSHAREtblShareSavedProfileDetails]"
            End If

            If GetRecordCount(strProfileTable, strDbName, strFilter) <> 0 Then
                eResult = True
            Else
                eResult = False
            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "IsSavedProfileExists")
        End Try
        Return eResult
    End Function
    ''' <summary>
    ''' Replays the saved shares through the same add method used for typed paths, so colRepFolders
    ''' is rebuilt and a path repeated in the saved list produces only one row.
    ''' </summary>
    Public Sub LoadExistingShares(ByVal ShareDomainCollection As List(Of ShareDomainWrapper))
        Try
            For Each objcol As ShareDomainWrapper In ShareDomainCollection
                AddCollectedSharedFolderToListview(grdFolders, objcol.SharePath, colRepFolders, objcol.DomainName)
            Next
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadExistingShares")
        End Try
    End Sub
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub
    ''' <summary>
    ''' Shared record of chosen shares, keyed by lowercase path and filled by the add and tree-walk
    ''' methods; grid row removal does not touch it.
    ''' </summary>
    Dim colRepFolders As New Collection
    ''' <summary>
    ''' Its ProcessStart event drives the share load started by btnEnumerate_Click.
    ''' </summary>
    Private WithEvents statusupdater As New Pelvera.Windows.Application.UI.ProcessStatusUpdater(False)
    Private mShareInfo As ShareProfileInfo
    ''' <summary>
    ''' Carries the domain, host, resource, tab and table settings used by the enumeration,
    ''' SetDomain_Host, FillListview and the report status queries.
    ''' </summary>
    Dim objDataHandler As New NTFSAuditorManager.DataHandler
    Dim objShareDomain As Object = Nothing
    Private _selectedAccountlist As List(Of String)
    Private _selectedDomainName As String
    ''' <summary>
    ''' Enumerates the shares of a domain chosen in DomainSelectionDialog and loads them into the
    ''' grid. The data handler is pointed at the Domains resource and its tables are checked for the
    ''' current back end. The Domain object is given stored credentials, and CollectCustomizedShares
    ''' runs before statusupdater starts the LoadShares process. Under Resume Next, a failing step
    ''' is skipped and the rest still run.
    ''' </summary>
    Private Sub btnEnumerate_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnEnumerate.Click
        On Error Resume Next
        Dim AStr_UserName As String = String.Empty
        Dim AStr_Pwd As String = String.Empty
        Dim objAccountSelection As Object = Nothing
        Dim objDomain As NTFSAuditorManager.Domain = Nothing
        Dim dlgResult As DialogResult = Nothing
        Dim objconmgr As Object = Nothing
        Dim strDomainName As String = String.Empty
        Dim strConnectAsUserName As String = String.Empty
        Dim strSharestoEnumerate As String = String.Empty
        Dim strComputerNames As String = String.Empty
        Dim blnUseCachedCredentials As Boolean = False
        Dim blnRetVal As Boolean
        Dim EnumMode As Short
        Dim objInfo As New SearchInfo
        mGlob.IsInputAlreadyGiven = True
        objInfo.IsPermissionsReport = True
        objInfo.ReportID = "Report277"
        objInfo.EnableApplyToOption = False
        objInfo.OperationMode = True
        objInfo.ReportName = "Report277"
        objInfo.HostSelectionDescriptionType = SearchInfo.PowerExportActionEnum.PowerExoprtActionSharedFolderSelection
        objInfo.IsSearchReport = True
        objInfo.EnumObjectType = 1
        Dim objDomInfo As New DomainSelectionDialog

        objDomInfo.gobjReportInfo = objInfo
        dlgResult = objDomInfo.ShowDialog()
        With objDataHandler
            If dlgResult = Windows.Forms.DialogResult.OK Then
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
                selectedDomainName = objDomInfo.SelectedDomainname
                selectedAccountlist = objDomInfo.SelectedAccountlist
                .GStr_Domain = selectedDomainName
                .GStr_Resource = "Domains"
                .GStr_Tab = "Domains-Shares-Enum"
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ' The table check matches the back end: CheckDb for Access, or
                    ' CheckSQLDBTables, called late-bound through CObj, for SQL Server.
                    objDataHandler.CheckDb(".")
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    CObj(objDataHandler).CheckSQLDBTables(".")
                End If

                objDomInfo = Nothing
                ' The literal select Domain means no domain was picked, and the rest of the
                ' enumeration is skipped.
                If Not (String.Equals(selectedDomainName, "select Domain", StringComparison.InvariantCultureIgnoreCase)) Then
                    .Gstr_SelectedAccount = selectedAccountlist
                    objDomain = New NTFSAuditorManager.Domain()
                    objDomain.GObj_DataHandler = objDataHandler
                    objDomain.ConnectionMGRObject = gobjConnectionMGR
                    ' SetDomain_Host with Domains overwrites GStr_Domain with the text of the
                    ' selected node in the active MDI child's enterprise tree, replacing the
                    ' domain assigned from the dialog above.
                    Me.SetDomain_Host(CObj(MdiParent.ActiveMdiChild).tvwEnterprise, .GStr_Resource)
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                        objDataHandler.Gstr_TableTimeStamp = SetTimeStamp(.GStr_Resource)
                    End If
                    ' Stored connection-manager credentials for the domain go to the Domain
                    ' object; when there is no entry, both are cleared.
                    If gobjConnectionMGR.GetConnectionObject(selectedDomainName, objconmgr) Then
                        objDomain.ConnectAsUserName = objconmgr.GetInfo(ScanConstants.ConMGRPropertyEnum.ConMGRPropertyUserName)
                        objDomain.ConnectAsUserPassword = objconmgr.GetInfo(ScanConstants.ConMGRPropertyEnum.ConMGRPropertyPassword)
                        objconmgr = Nothing
                    Else
                        objDomain.ConnectAsUserName = Nothing
                        objDomain.ConnectAsUserPassword = Nothing
                    End If
                    blnRetVal = True
                    objconmgr = True
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                        .Gstr_TableTimeStamp = "StandardDom"
                    End If
                    ' EnumMode starts at 0. In AD enumeration mode, when the tab is not
                    ' Domains-Trust and the data handler's form is not cancelled, the computer
                    ' list is saved first and EnumMode becomes 1 for CollectCustomizedShares.
                    If ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.ADModeEnumeration Then
                        If (EnumMode = 0) Then
                            If (Not (.GStr_Tab = "Domains-Trust")) Then
                                If (Not (CObj(.GFrm).IsCancelled)) Then
                                    Call ADConnectionManager.SaveComputerListForADEntireDomainScan(selectedDomainName, .DbName(.GStr_Resource), objDataHandler.SingleSQLDbName(.GStr_Resource))
                                    EnumMode = 1
                                End If
                            End If
                        End If
                    End If
                    objDomain.EnumMode = ADConnectionManager.EnumerationMode
                    blnRetVal = True
                    ' These credentials, not the connection-manager ones set on objDomain above,
                    ' are the ones passed to CollectCustomizedShares.
                    ADConnectionManager.GetUserNamePasswordForDomain(selectedDomainName, AStr_UserName, AStr_Pwd)
                    blnRetVal = objDomain.CollectCustomizedShares(AStr_UserName, AStr_Pwd, strDomainName, True, EnumMode, strSharestoEnumerate, strComputerNames)
                    ' objShareDomain hands the domain object to statusupdater_ProcessStart, which fills the
                    ' grid from its Query, so it must be set before StartProcess.
                    objShareDomain = objDomain
                    statusupdater.StartProcess(Nothing, "LoadShares", Nothing)
                    cmdRemove.Enabled = (grdFolders.Rows.Count > 0)
                    cmdOK.Enabled = (grdFolders.Rows.Count > 0)
                End If
            End If
        End With
    End Sub

    ''Module to fill the shares to the Listview
    Public Sub FillListview(ByVal objDomain)
        ' Picks the loader for the current back end; both loaders run objDomain.Query against the
        ' database the data handler names under the . key and add each result row through the
        ' three-argument add overload.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            FillListViewMDB(grdFolders, objDomain.Query, objDataHandler.DbName("."), , False, True)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            FillListViewSQL(grdFolders, objDomain.Query, objDataHandler.SingleSQLDbName("."), , False, True)
        End If
    End Sub
    ''' <summary>
    ''' Maps a resource name to its table prefix: Resources gives Resource, Domains gives
    ''' StandardDom, and any other name gives an empty string.
    ''' </summary>
    Public Function SetTimeStamp(ByVal TabName As String) As String    'Module to set the Time Stamp for the Reports Values to be entered in the tblStatus Table.
        Dim AStr_TimeStampTable As String = String.Empty
        Try
            If TabName = "Resources" Then
                AStr_TimeStampTable = "Resource"
            ElseIf TabName = "Domains" Then
                AStr_TimeStampTable = "StandardDom"
            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SetTimeStamp")
        End Try
        Return (AStr_TimeStampTable)
    End Function

    ''' <summary>
    ''' Builds the same grid row as the four-argument overload and is used for tree picks and query
    ''' results. Unlike that overload, it records nothing in colRepFolders, does not clear the
    ''' selection, and catches and logs errors instead of resuming.
    ''' </summary>
    Private Sub AddCollectedSharedFolderToListview(ByRef ListView As DataGridView, ByRef strAccountName As String, ByVal strDomainName As String)
        '' TO COLLECT THE SHARES FOR DOMAINS ONLY 
        Dim strSplitPath() As String
        Try
            Dim itmAddRow As Integer
            Dim strSharePath As String
            Dim grdShareList As DataGridView
            If Not (ListView Is Nothing) Then
                Err.Clear()
                If Not (ListItemPresentBR(ListView, strAccountName) = True) Then
                    If strSplitPath Is Nothing Then
                        Err.Clear()
                        Dim objShareFolder As New SharedFolderInfo()
                        objShareFolder.SharedFolderName = strAccountName
                        Dim blnIncludeSubFolder As Boolean = objShareFolder.IncludeSubFolders
                        Dim shtSubFolderLevel As Short = objShareFolder.SubFolderLevel
                        objShareFolder = Nothing
                        ' Off the UI thread the row is built inside Invoke, which runs the lambda
                        ' on the grid's thread and waits for it to finish.
                        If ListView.InvokeRequired = True Then
                            grdShareList = ListView
                            strSharePath = strAccountName
                            ListView.Invoke(New MethodInvoker(Sub()
                                                                  itmAddRow = grdShareList.Rows.Add()
                                                                  grdShareList.Rows(itmAddRow).Cells(0).Value = strSharePath
                                                                  grdShareList.Rows(itmAddRow).Cells(1).Value = "Remove"
                                                                  grdShareList.Rows(itmAddRow).Cells(1).Style.ForeColor = System.Drawing.Color.Blue
                                                                  grdShareList.Rows(itmAddRow).Cells(1).Style.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Underline)
                                                                  grdShareList.Rows(itmAddRow).Tag = strDomainName
                                                              End Sub))
                        Else
                            itmAddRow = ListView.Rows.Add()
                            ListView.Rows(itmAddRow).Cells(0).Value = strAccountName
                            ListView.Rows(itmAddRow).Cells(1).Value = "Remove"
                            ListView.Rows(itmAddRow).Cells(1).Style.ForeColor = System.Drawing.Color.Blue
                            ListView.Rows(itmAddRow).Cells(1).Style.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Underline)
                            ListView.Rows(itmAddRow).Tag = strDomainName
                        End If
                    End If

                End If
            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AddCollectedSharedFolderToListview")
        End Try
    End Sub
    ''' <summary>
    ''' Fills a DataSet from the Access file with AStr_Query and adds each row, with the path from
    ''' column 0 and the domain from column 1, posting a status message per share. LockWindowUpdate
    ''' holds back repainting of the grid while the rows are added, and it is released afterwards
    ''' and in the error handler.
    ''' </summary>
    Public Sub FillListViewMDB(ByRef lstview As System.Windows.Forms.DataGridView, ByRef AStr_Query As String, ByRef AStr_DbFullPath As String, Optional ByRef AStr_GrdHeader As String = "", Optional ByRef blnMergeCol2 As Boolean = False, Optional ByRef blnClearGrid As Boolean = True) 'Module to fill the Listview
        On Error GoTo Err_Handler
        Dim oLEDBConn As OleDbConnection = Nothing
        Dim oLEDBAdpt As OleDbDataAdapter = Nothing
        Dim AStr_matchedData As String = String.Empty
        Dim vKeepData As Object = Nothing
        Dim oLEDBDs As DataSet = Nothing
        Dim oDataRows As DataRow
        Dim vKeepBlank As New Object
        Dim VarSplitArr As String() = Nothing
        Dim BlnColGroup1 As Boolean
        Dim blnColGroup2 As Boolean
        If OpenOLEDBConnection(oLEDBConn, AStr_DbFullPath) = True Then
            oLEDBAdpt = New OleDbDataAdapter(AStr_Query, oLEDBConn)
            oLEDBDs = New DataSet
            LockWindowUpdate(lstview.Handle.ToInt32)
            oLEDBAdpt.Fill(oLEDBDs, "ResultTable")
            BlnColGroup1 = False
            blnColGroup2 = False
            statusupdater.OnProcessStatusUpdate("Loading Shares from the Domainlist")
            For Each oDataRows In oLEDBDs.Tables("ResultTable").Rows
                ' Each value passes through Nvl with an empty-string default before reaching the
                ' add method, which skips paths already in the grid.
                AddCollectedSharedFolderToListview(lstview, Nvl(oDataRows.Item(0), ""), Nvl(oDataRows.Item(1), ""))
                statusupdater.OnProcessStatusUpdate("Loading Share: " & Nvl(oDataRows.Item(0), ""))
            Next
            LockWindowUpdate(0)
        End If
        lstview.Refresh()
        CloseOLEDBConnection(oLEDBConn)
        If Not (oLEDBAdpt Is Nothing) Then
            oLEDBAdpt.Dispose()
            oLEDBAdpt = Nothing
        End If
        If Not (oLEDBDs Is Nothing) Then
            oLEDBDs.Dispose()
            oLEDBDs = Nothing
        End If
        If Not (VarSplitArr Is Nothing) Then
            VarSplitArr = Nothing
        End If
        Exit Sub
' The handler logs the error and resumes at the statement after the one that failed, so the
' remaining rows and the cleanup still run.
Err_Handler:
        Call WriteToLog(Err.Number, Err.Description, "mGolb", "FillListView")
        LockWindowUpdate(CInt(System.IntPtr.Zero))
        If Not (Err.Number = 0) Then
            If (Err.Number = 3265) Then
                Resume Next
            End If
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "FillListView")
            Resume Next
        End If
        LockWindowUpdate(0)
        CloseOLEDBConnection(oLEDBConn)
    End Sub

    ''' <summary>
    ''' SQL Server counterpart of FillListViewMDB. The connection uses
    ''' ADConnectionManager.GetSQLDBName rather than AStr_DbFullPath, and it is closed right after
    ''' Fill, since the DataSet holds the results without it.
    ''' </summary>
    Public Sub FillListViewSQL(ByRef lstview As System.Windows.Forms.DataGridView, ByRef AStr_Query As String, ByRef AStr_DbFullPath As String, Optional ByRef AStr_GrdHeader As String = "", Optional ByRef blnMergeCol2 As Boolean = False, Optional ByRef blnClearGrid As Boolean = True) 'Module to fill the Listview
        ''''''''ONLY FOR SQL
        On Error GoTo Err_Handler
        Dim oSQLConn As SqlConnection = Nothing
        Dim oSQLAdpt As SqlDataAdapter = Nothing
        Dim AStr_matchedData As String = String.Empty
        Dim vKeepData As Object = Nothing
        Dim oSQLDs As DataSet = Nothing
        Dim oDataRows As DataRow
        Dim vKeepBlank As New Object
        Dim VarSplitArr As String() = Nothing
        Dim BlnColGroup1 As Boolean
        Dim blnColGroup2 As Boolean
        If OpenSQLConnection(oSQLConn, ADConnectionManager.GetSQLDBName) = True Then 'SQL
            oSQLAdpt = New SqlDataAdapter(AStr_Query, oSQLConn)
            oSQLDs = New DataSet
            oSQLAdpt.Fill(oSQLDs, "ResultTable")
            oSQLAdpt = Nothing
            CloseSQLConnection(oSQLConn)
            BlnColGroup1 = False
            blnColGroup2 = False
            statusupdater.OnProcessStatusUpdate("Loading Shares from the Domain")
            For Each oDataRows In oSQLDs.Tables("ResultTable").Rows
                AddCollectedSharedFolderToListview(lstview, Nvl(oDataRows.Item(0), ""), Nvl(oDataRows.Item(1), ""))
                statusupdater.OnProcessStatusUpdate("Loading Share: " & Nvl(oDataRows.Item(0), ""))
            Next
            LockWindowUpdate(0)
        End If
        lstview.Refresh()
        CloseSQLConnection(oSQLConn)
        If Not (oSQLAdpt Is Nothing) Then
            oSQLAdpt.Dispose()
            oSQLAdpt = Nothing
        End If
        If Not (oSQLDs Is Nothing) Then
            oSQLDs.Dispose()
            oSQLDs = Nothing
        End If
        If Not (VarSplitArr Is Nothing) Then
            VarSplitArr = Nothing
        End If
        Exit Sub
Err_Handler:
        Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "FillListViewSql")
        LockWindowUpdate(CInt(System.IntPtr.Zero))
        If Not (Err.Number = 0) Then
            If (Err.Number = 3265) Then
                Resume Next
            End If
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "FillListViewSql")
            Resume Next
        End If
        LockWindowUpdate(0)
        If Not (oSQLAdpt Is Nothing) Then
            oSQLAdpt.Dispose()
            oSQLAdpt = Nothing
        End If
        If Not (oSQLDs Is Nothing) Then
            oSQLDs.Dispose()
            oSQLDs = Nothing
        End If
        CloseSQLConnection(oSQLConn)
    End Sub
    ''' <summary>
    ''' Sets the data handler's GStr_Domain and GStr_Host from the tree's selected node, according
    ''' to the resource. For Registrys with a greencomputer node, the text LAB\PC01 gives the host
    ''' PC01, and the Name DLAB\PC01 gives the domain Mid(Name, 2, 5 - 2) = LAB. Domains and
    ''' EnvironmentInfos use the node text as the domain. Policies and Users use the parent as the
    ''' domain and the node as the host. Any other resource takes the host from the text and leaves
    ''' the domain empty.
    ''' </summary>
    Public Sub SetDomain_Host(ByRef ATree As TreeView, ByRef AStr_Resource As String)
        ''''''''' Sets the Domain/Host/ADPath Values.
        On Error GoTo Err_Handler
        ' With no selected node, the property access raises an error, which is logged; a missing
        ' tree just returns.
        If ATree Is Nothing Then Exit Sub
        With ATree
            If AStr_Resource = "Registrys" Then
                objDataHandler.GStr_Domain = .SelectedNode.Text
                objDataHandler.GStr_Host = ""
                If (.SelectedNode.Name = "") And (.SelectedNode.ImageKey = "computers") Then
                    objDataHandler.GStr_Domain = .SelectedNode.Text
                    objDataHandler.GStr_Host = ""
                ElseIf (.SelectedNode.ImageKey = "greencomputer") Then
                    objDataHandler.GStr_Host = IIf(InStr(.SelectedNode.Text, "\") = 0, .SelectedNode.Text, Mid(.SelectedNode.Text, InStr(.SelectedNode.Text, "\") + 1))
                    objDataHandler.GStr_Domain = Mid(.SelectedNode.Name, 2, InStr(.SelectedNode.Name, "\") - 2)
                End If
            ElseIf (AStr_Resource = "Domains") Or (AStr_Resource = "EnvironmentInfos") Then
                objDataHandler.GStr_Domain = .SelectedNode.Text
                objDataHandler.GStr_Host = ""
            ElseIf AStr_Resource = "Policies" Then
                objDataHandler.GStr_Domain = .SelectedNode.Parent.Text
                objDataHandler.GStr_Host = .SelectedNode.Text
            ElseIf AStr_Resource = "Users" Then
                If Not .SelectedNode.Parent Is Nothing Then
                    objDataHandler.GStr_Domain = .SelectedNode.Parent.Text
                    objDataHandler.GStr_Host = .SelectedNode.Text
                End If
            Else
                objDataHandler.GStr_Host = IIf(InStr(.SelectedNode.Text, "\") = 0, .SelectedNode.Text, Mid(.SelectedNode.Text, InStr(.SelectedNode.Text, "\") + 1))
                objDataHandler.GStr_Domain = ""
            End If
        End With
        Exit Sub
Err_Handler:
        Call WriteToLog(Err.Number, Err.Description, "mGlob", "SetDomain_Host")
    End Sub
    ''' <summary>
    ''' Builds a status query for folders, files or shares against the Access tblStatus or the
    ''' prefixed SQL status table, filtered by \\host for resources or by domain for shares. It then
    ''' lets GetReportStatusWithTableName fill ReportGenerated and Status. Any other resource leaves
    ''' both unchanged.
    ''' </summary>
    Public Function GetReportCollectionDate(ByVal strResource As String, ByRef ReportGenerated As String, ByRef Status As String) As Boolean
        Dim AStr_Query As String = String.Empty
        Try
            If strResource = "Resources-Folders" Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    AStr_Query = "Select ReportStatus,ReportDate from tblStatus Where Src=" & Quotes("\\" & objDataHandler.GStr_Host) & " And ReportName = " & Quotes("Folders")
                Else
                    AStr_Query = "Select ReportStatus,ReportDate from [" & ADConnectionManager.GetSQLTablesName() & "ResourcetblStatus] Where Src=" & Quotes("\\" & objDataHandler.GStr_Host) & " And ReportName = " & Quotes("Folders")
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    Call GetReportStatusWithTableName(AStr_Query, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, objDataHandler.DbName("Resources"), objDataHandler.SingleSQLDbName("Resources")), ReportGenerated, Status)
                Else
                    Call GetReportStatusWithTableName(AStr_Query, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, objDataHandler.DbName("Resources"), objDataHandler.SingleSQLDbName("Resources")), ReportGenerated, Status)
                End If
            ElseIf strResource = "Resources-Files" Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    AStr_Query = "Select ReportStatus,ReportDate from tblStatus Where Src=" & Quotes("\\" & objDataHandler.GStr_Host) & " And ReportName = " & Quotes("Files")
                Else
                    AStr_Query = "Select ReportStatus,ReportDate from [" & ADConnectionManager.GetSQLTablesName() & "ResourcetblStatus] Where Src=" & Quotes("\\" & objDataHandler.GStr_Host) & " And ReportName = " & Quotes("Files")
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    Call GetReportStatusWithTableName(AStr_Query, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, objDataHandler.DbName("Resources"), objDataHandler.SingleSQLDbName("Resources")), ReportGenerated, Status)
                Else
                    Call GetReportStatusWithTableName(AStr_Query, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, objDataHandler.DbName("Resources"), objDataHandler.SingleSQLDbName("Resources")), ReportGenerated, Status)
                End If
            ElseIf strResource = "Domains-Shares" Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    AStr_Query = "Select ReportStatus,ReportDate from tblStatus Where Src=" & Quotes(objDataHandler.GStr_Domain) & " And ReportName = " & Quotes("Shares")
                Else
                    AStr_Query = "Select ReportStatus,ReportDate from [" & ADConnectionManager.GetSQLTablesName() & "StandardDomtblStatus] Where Src=" & Quotes(objDataHandler.GStr_Domain) & " And ReportName = " & Quotes("Shares")
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    Call GetReportStatusWithTableName(AStr_Query, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, objDataHandler.DbName("Domains"), objDataHandler.SingleSQLDbName("Domains")), ReportGenerated, Status)
                Else
                    Call GetReportStatusWithTableName(AStr_Query, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, objDataHandler.DbName("Domains"), objDataHandler.SingleSQLDbName("Domains")), ReportGenerated, Status)
                End If
            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetReportCollectionDate")
        End Try
    End Function
    ''' <summary>
    ''' Reads the first status row returned by strQuery. No row gives NotCollected, C gives Canceled
    ''' and D gives Done, the last two with the row's date; any other code leaves the outputs as
    ''' they were. An exception sets the status to Error. The Finally block closes whatever was
    ''' opened and restores the default cursor. Returns the status string.
    ''' </summary>
    Public Function GetReportStatusWithTableName(ByRef strQuery As String, ByVal Astr_DbName As String, ByRef ReportGeneratedDate As String, ByRef ReportStatus As String) As String ' To Provide the information that whether the report is generated or not.
        Dim intErrorNumber As Integer
        Dim intIsTableExists As Short
        Dim objConnection As Object = Nothing
        Dim objRecordset As Object = Nothing
        Dim strTableName As String = String.Empty
        intIsTableExists = 0
        Dim strErrorDescription As String = String.Empty
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then 'MDB
                objConnection = CreateObject("ADODB.Connection")
                objRecordset = CreateObject("ADODB.Recordset")
                objConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Astr_DbName)
            Else
                OpenDBConnectionEx(objConnection, Astr_DbName)
            End If

            ' State is non-zero while the connection or recordset is open, so it can be tested as
            ' a Boolean.
            If objConnection.State Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then 'MDB
                    objRecordset.Open(strQuery, objConnection, ScanConstants.CursorTypeEnum.adOpenForwardOnly, ScanConstants.LockTypeEnum.adLockReadOnly)
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then 'SQL
                    OpenRecordsetEx(objConnection, objRecordset, strQuery)
                End If

                If objRecordset.State Then
                    If objRecordset.EOF Then
                        ReportStatus = "NotCollected"
                        ReportGeneratedDate = "Not Collected"
                    Else
                        If objRecordset("ReportStatus").Value = "C" Then
                            ReportStatus = "Canceled"
                            ReportGeneratedDate = objRecordset("ReportDate").Value
                        ElseIf (objRecordset("ReportStatus").Value = "D") Then
                            ReportStatus = "Done"
                            ReportGeneratedDate = objRecordset("ReportDate").Value
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            Call WriteToLog(intErrorNumber, strErrorDescription, "modGlob", "GetReportStatusWithTableName")
            If Not intErrorNumber = -2147467259 Then
                Call WriteToLog(intErrorNumber, strErrorDescription, "modGlob", "GetReportStatusWithTableName")
            End If
            ReportStatus = "Error"
        Finally
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            If Not (objRecordset Is Nothing) Then
                If objRecordset.State Then
                    objRecordset.Close()
                End If
            End If
            If Not (objConnection Is Nothing) Then
                If objConnection.State Then
                    objConnection.Close()
                End If
            End If
            objConnection = Nothing
            objRecordset = Nothing
        End Try
        GetReportStatusWithTableName = ReportStatus
    End Function
    ''' <summary>
    ''' Raised by StartProcess in btnEnumerate_Click; "LoadShares" fills the grid from objShareDomain.
    ''' </summary>
    Private Sub statusupdater_ProcessStart(ByVal sender As Object, ByVal e As Pelvera.Windows.Application.UI.ProcessStartEventArgs) Handles statusupdater.ProcessStart

        ' Marquee style shows activity without a percentage, since the load reports only text
        ' messages.
        statusupdater.MarqueeStyle = True
        Select Case e.ProcessName
            Case "LoadShares"
                'Calling the FillListview Module After Loading the Shares.
                FillListview(objShareDomain)
        End Select
    End Sub
    ''' <summary>
    ''' Runs the same three checks as ValidateInputs, but the name check reads MDBDatabasePath.
    ''' cmdOK_Click calls it while BackEndDatabase is Access, so the Access table name is used.
    ''' </summary>
    Public Function ValidateInputsforMDB() As Boolean
        Dim eResult As Boolean = False
        Dim strShareProfileName As String = String.Empty
        Try
            strShareProfileName = txtProfileName.Text.Trim()
            If Not String.IsNullOrEmpty(strShareProfileName) Then
                If grdFolders.Rows.Count > 0 Then
                    eResult = True
                    If ShareInfo.OperationMode = ShareProfileInfo.Modes.Edit Or Not IsSavedProfileExists(ShareInfo.MDBDatabasePath, strShareProfileName) Then
                        eResult = True
                    Else
                        ShowBaloonTooltip(InfoTip, "Profile already exists.", txtProfileName, "Pelvera NTFS Security Management Suite", ToolTipIcon.Info)
                        eResult = False
                    End If
                Else
                    ShowBaloonTooltip(InfoTip, "Select atleast one share path to create a profile.", grdFolders, "Pelvera NTFS Security Management Suite", ToolTipIcon.Warning)
                    eResult = False
                End If
            Else
                ShowBaloonTooltip(InfoTip, "Profile name cannot be empty.", txtProfileName, "Pelvera NTFS Security Management Suite", ToolTipIcon.Warning)
                eResult = False
            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ValidateInputs")
        End Try
        Return eResult
    End Function

    ''' <summary>
    ''' Access-only counterpart of SaveProfileInDB that writes to MDBDatabasePath. It opens with
    ''' OpenConnection whatever the back end, but its close calls run only when BackEndDatabase is
    ''' Access, as it is during the Access copy step of cmdOK_Click.
    ''' </summary>
    Private Function SaveProfileInMDB(ByVal objToSaveinDb As ShareProfileInfo, ByVal ShareDomWrapper As List(Of ShareDomainWrapper)) As Boolean
        On Error GoTo L1
        Dim objConnection As Object = Nothing
        Dim objRecordset As Object = Nothing
        Dim eResult As Boolean = False
        Dim blnOpen As Boolean = False
        Dim eReturn As Boolean = False
        blnOpen = OpenConnection(objConnection, objToSaveinDb.MDBDatabasePath)
        If blnOpen = True Then
            eReturn = OpenRecordSet(objRecordset, "SELECT * FROM [tblShareSavedProfileDetails] WHERE 1=2", objConnection, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockOptimistic, mGlob.CursorLocationEnum.adUseClient)
            If eReturn = True Then
                For Each strCol As ShareDomainWrapper In ShareDomWrapper
                    objRecordset.AddNew()
                    objRecordset("Profile Name") = objToSaveinDb.ProfileName
                    objRecordset("Share Path") = strCol.SharePath
                    objRecordset("Domain Name") = strCol.DomainName
                    objRecordset.Update()
                    eResult = True
                Next
            End If
        End If
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            CloseConnection(objConnection)
        End If
L0:
        eReturn = eResult
        If Not (objRecordset Is Nothing) Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseRecordset(objRecordset)
            End If
        End If
        If Not (objConnection Is Nothing) Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseConnection(objConnection)
            End If
        End If
        Return eReturn
L1:
        If Not ISEmpty(objToSaveinDb.ErrorLogFile) Then
            WriteToLogFile(objToSaveinDb.ErrorLogFile, Err.Number, Err.Description, MODULE_NAME, "SaveProfileInMDB")
        End If
        eResult = False
        Resume L0
    End Function
    ''' <summary>
    ''' Case-insensitive search of every cell in every row for strAccountName. A cell containing
    ''' (All Shares) is cut at its first ( and trimmed, so \\srv\data (All Shares) matches
    ''' \\srv\data. A blank name returns False, and the scan continues after a match without
    ''' changing the result.
    ''' </summary>
    Public Function ListItemPresentBR(ByRef objListView As DataGridView, ByRef strAccountName As String) As Boolean
        On Error Resume Next
        Dim strFilterCount As Integer
        Dim m As Integer
        Dim strCellValue As String
        Dim RowTempcurr As String()
        If ISEmpty(strAccountName) = False Then
            Err.Clear()
            For strFilterCount = 0 To (objListView.Rows.Count - 1)
                For m = 0 To (objListView.ColumnCount - 1)
                    If Not (objListView.Rows(strFilterCount).Cells(m).Value = Nothing) Then
                        strCellValue = objListView.Rows(strFilterCount).Cells(m).Value.ToString()

                        If objListView.Rows(strFilterCount).Cells(m).Value.ToString().Contains(" (All Shares)") = True Then
                            RowTempcurr = strCellValue.Split("("c)
                            strCellValue = RowTempcurr(0).Trim()
                        End If
                        If String.Equals(strCellValue, strAccountName, StringComparison.InvariantCultureIgnoreCase) Then
                            ListItemPresentBR = True
                        End If
                    End If
                Next
            Next
        End If
    End Function


    ''' <summary>
    ''' A click on a Remove link in column 1 deletes that row; header clicks report row -1 and are
    ''' ignored. Only cmdOK is disabled when the grid empties.
    ''' </summary>
    Private Sub grdFolders_CellContentClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles grdFolders.CellContentClick
        Try
            If e.RowIndex <> -1 Then
                If (e.ColumnIndex = 1) Then
                    If grdFolders.Rows.Count > 0 Then
                        grdFolders.Rows.RemoveAt(e.RowIndex)
                        If grdFolders.Rows.Count = 0 Then
                            cmdOK.Enabled = False
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "grdFolders_CellContentClick")
        End Try

    End Sub
    ''' <summary>
    ''' Fills dctShareAccount with the saved paths and domains of ProfileName through a ShareProfile
    ''' object set up with the application path and the error log; returns True only when
    ''' GetProfileDetails reports success.
    ''' </summary>
    Public Function GetSavedShareFolders(ByVal ProfileName As String, ByRef dctShareAccount As List(Of ShareDomainWrapper)) As Boolean
        Dim eResult As Boolean = False
        Dim objShareProfile As New ShareProfile
        Try
            With objShareProfile
                .AppPath = CurrentPath("", False)
                .ErrorLogFileName = CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True)
            End With
            If objShareProfile.GetProfileDetails(ProfileName, dctShareAccount) = True Then
                eResult = True
            End If

        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetSavedUserAccounts")
        End Try
        Return eResult
    End Function

    Private Sub txtFolderPath_KeyDown(sender As Object, e As KeyEventArgs) Handles txtFolderPath.KeyDown
        ' Enter runs the same handler as the Add button.
        If e.KeyValue = Keys.Enter Then
            cmdAddFolder_Click(cmdAddFolder, New EventArgs)
        End If
    End Sub

    Private Sub grdFolders_CellMouseLeave(sender As Object, e As DataGridViewCellEventArgs) Handles grdFolders.CellMouseLeave
        grdFolders.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Shows the hand cursor only over column-1 cells that hold Remove; CellMouseLeave resets it.
    ''' </summary>
    Private Sub grdFolders_CellMouseMove(sender As Object, e As DataGridViewCellMouseEventArgs) Handles grdFolders.CellMouseMove
        Try
            If e.RowIndex <> -1 Then
                If (e.ColumnIndex = 1) Then
                    If grdFolders.Rows(e.RowIndex).Cells(1).Value = "Remove" Then
                        grdFolders.Cursor = Cursors.Hand
                    Else
                        grdFolders.Cursor = Cursors.Default
                    End If
                Else
                    grdFolders.Cursor = Cursors.Default
                End If
            End If

        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "grdFolders_CellMouseMove")
        End Try
    End Sub
End Class
End Namespace
