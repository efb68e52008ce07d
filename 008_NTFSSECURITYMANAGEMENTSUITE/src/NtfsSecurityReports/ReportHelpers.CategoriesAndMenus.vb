' Manages report data and the report UI: it deletes rows from a database table through ADO, pads
' text to a fixed width, fills a TreeView with resource categories or with one category's fields,
' and sets the main form's popup menu and toolbar items to suit the active MDI child. The tree
' loaders get top-level names from GObj_DataHandler.ExportPlusCategories. For each name they
' create a manager object with CreateObjectForARKManager, give it a DataHandler set to CurrentPath
' and the resource name, and read its Categories or Fields. Child node keys take the form
' "category-subcategory" or "category-field", and later key lookups depend on that form.
' SetMenuFor reads only My.Forms.MainForm and its active child.
Imports NTFSSecurityManagementSuiteCommon
Imports NTFSSecurityManagementSuiteCommon.mGlob
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Namespace NtfsSecurityReports
Partial Module ReportHelpers

    ''' <summary>
    ''' Builds "Delete from &lt;table&gt;" and adds " Where &lt;condition&gt;" only when
    ''' astrCondition is non-empty, so an empty condition deletes every row. The table name and
    ''' condition go into the SQL text as given. The function returns True only when open, execute
    ''' and close all complete, and False on any raised error.
    ''' </summary>
    Public Function DeleteTableRows(ByVal Astr_TableName As String, ByVal Astr_DbName As String, Optional ByVal astrCondition As String = "") As Boolean

        On Error GoTo Err_Zap
        Dim lobj_Conn As Object

        ' Late-bound ADO connection, opened by OpenConnection against Astr_DbName before the
        ' delete runs.
        lobj_Conn = CreateObject("ADODB.Connection")
        Call OpenConnection(lobj_Conn, Astr_DbName)

        'So far so good. Now delete from the table.
        lobj_Conn.Execute("Delete from " & Astr_TableName & IIf(Len(astrCondition) > 0, " Where " & astrCondition, ""), , adExecuteNoRecords)
        Call CloseConnection(lobj_Conn)

        DeleteTableRows = True
        Exit Function

Err_Zap:
        DeleteTableRows = False
        ' GoTo -1 clears the error that is being handled, so the Resume Next below takes effect
        ' and an error from CloseConnection is ignored instead of escaping the function.
        On Error GoTo -1
        On Error Resume Next
        Call CloseConnection(lobj_Conn)
    End Function


    ''' <summary>
    ''' Appends astrAddCharacter past the target width, then cuts with Left to exactly
    ''' aiResultWidth. For example, "abc" at width 5 grows to "abc   " and is cut to "abc  ". Input
    ''' longer than the width is truncated: "abcdefg" at width 5 gives "abcde".
    ''' </summary>
    Public Function Pad(ByVal aInfo As Object, ByVal aiResultWidth As Short, Optional ByVal astrAddCharacter As String = " ") As String
        Dim lstrLine As String
        Dim liLoop As Short
        Dim liCurr As Short

        lstrLine = aInfo

        liCurr = Len(lstrLine)

        ' Runs width minus length plus one times, which is one more than needed; Left removes the
        ' extra. When the input is already longer, the loop does not run.
        For liLoop = liCurr To aiResultWidth
            lstrLine = lstrLine & astrAddCharacter
        Next

        Pad = Left(lstrLine, aiResultWidth)

    End Function


    ''' <summary>
    ''' Adds one root node per category, each with a child per subcategory, and sets every node to
    ''' the "unchecked" image. On an error the handler logs it and resumes at the next statement, so
    ''' one failing category can leave a node without some or all of its children.
    ''' </summary>
    Public Sub LoadCategories(ByRef ATree As TreeView, ByVal AB_ForDomain As Boolean)
        On Error GoTo Err_Load
        Dim j As Short, i As Short ' variable for referencing array
        Dim arr() As String ' declares array
        Dim arrCategories() As String
        Dim objTemp As Object
        ' One DataHandler is shared by every manager object in the loop. Its gstr_resource is
        ' reset for each category before the handler is assigned.
        Dim objDH As Object = New NTFSAuditorManager.DataHandler
        Dim kChildKey As String ' child node key
        Dim lstrText As String 'temp string to check string when equal to Installed Applications then Installed
        Dim liUBound_Arr As Short

        objDH.GStr_Path = CurrentPath(, True)


        ' The category list comes from the module-level GObj_DataHandler, not from objDH.
        arr = GObj_DataHandler.ExportPlusCategories(AB_ForDomain)
        With ATree

            For j = 0 To UBound(arr) 'start loop

                ' Apart from the two names mapped below, the manager name is the category name
                ' minus its last character, so "SystemInfos" asks for "SystemInfo". A category name
                ' must have at least one character.
                If arr(j) = "Users and Groups1" Then
                    objTemp = CreateObjectForARKManager("User")
                ElseIf arr(j) = "Shares and Resources" Then
                    objTemp = CreateObjectForARKManager("Resource")
                Else
                    objTemp = CreateObjectForARKManager(arr(j).Substring(0, Len(arr(j)) - 1))
                End If
                ' Only the display text changes for "SystemInfos"; the node key stays as the raw
                ' name, because Nodes.Item and Find look nodes up by that key.
                lstrText = arr(j)
                If arr(j) = "SystemInfos" Then
                    lstrText = "System Info"
                End If

                .Nodes.Add(arr(j), lstrText)
                'turn the default of tree
                .Nodes.Item(arr(j)).ImageKey = "unchecked"
                objDH.gstr_resource = arr(j)
                objTemp.GObj_DataHandler = objDH

                ' Copies the manager's Categories into a String array so UBound and indexing work
                ' on it.
                arrCategories = VB6.CopyArray(objTemp.Categories)

                liUBound_Arr = UBound(arrCategories)

                For i = 0 To liUBound_Arr
                    ' "Installed Applications" is shortened in the key only. For example, under
                    ' "SystemInfos" its key is "SystemInfos-Installed" and its text is unchanged.
                    kChildKey = arr(j) & "-" & IIf(arrCategories(i) = "Installed Applications", "Installed", arrCategories(i))


                    ' Find searches the whole tree and takes the first match, so the parent is
                    ' located by key. A key repeated elsewhere in the tree would attach the child
                    ' to the first match.
                    .Nodes.Find(arr(j), True)(0).Nodes.Add(kChildKey, arrCategories(i))
                    .Nodes.Find(kChildKey, True)(0).ImageKey = "unchecked"

                Next
                objTemp = Nothing
            Next j
        End With
        Exit Sub

Err_Load:

        WriteToLog(Err.Number, Err.Description, "mGlob", "LoadCategories")
        ' Logs the error and continues with the statement after the one that failed.
        Resume Next
    End Sub

    ''' <summary>
    ''' Does the same work as LoadCategories, but adds the category nodes under RootNode rather than
    ''' at the tree root. The image key is passed to Nodes.Add instead of being set afterwards.
    ''' blnLoadReportsForDomain is only read.
    ''' </summary>
    Public Sub LoadCategoriesEx(ByRef ATree As TreeView, ByRef RootNode As TreeNode, ByRef blnLoadReportsForDomain As Boolean)
        On Error GoTo Err_Load
        Dim j As Short, i As Short ' variable for referencing array
        Dim arr() As String ' declares array
        Dim arrCategories() As String
        Dim objTemp As Object
        Dim objDH As Object = New NTFSAuditorManager.DataHandler
        Dim kChildKey As String ' child node key
        Dim lstrText As String 'temp string to check string when equal to Installed Applications then Installed
        Dim liUBound_Arr As Short

        objDH.GStr_Path = CurrentPath(, True)
        arr = GObj_DataHandler.ExportPlusCategories(blnLoadReportsForDomain)
        With ATree

            For j = 0 To UBound(arr) 'start loop
                If arr(j) = "Users and Groups1" Then
                    objTemp = CreateObjectForARKManager("User")
                ElseIf arr(j) = "Shares and Resources" Then
                    objTemp = CreateObjectForARKManager("Resource")
                Else
                    objTemp = CreateObjectForARKManager(arr(j).Substring(0, Len(arr(j)) - 1))
                End If

                lstrText = arr(j)
                If arr(j) = "SystemInfos" Then
                    lstrText = "System Info"
                End If

                'add the parent nodes at starting
                RootNode.Nodes.Add(arr(j), lstrText, "unchecked")
                objDH.gstr_resource = arr(j)
                objTemp.GObj_DataHandler = objDH


                'call the function for getting the categories
                arrCategories = VB6.CopyArray(objTemp.Categories)

                ' The loop below runs once for each subcategory of the current category.
                liUBound_Arr = UBound(arrCategories)
                'loop arrCategories
                For i = 0 To liUBound_Arr
                    'assign the node key
                    kChildKey = arr(j) & "-" & IIf(arrCategories(i) = "Installed Applications", "Installed", arrCategories(i))

                    'and add childnode
                    RootNode.Nodes(arr(j)).Nodes.Add(kChildKey, arrCategories(i), "unchecked", "unchecked")

                Next
                objTemp = Nothing

            Next j
        End With
        Exit Sub

Err_Load:

        WriteToLog(Err.Number, Err.Description, "mGlob", "LoadCategoriesEx")
        Resume Next

    End Sub

    ''' <summary>
    ''' Replaces the tree with a flat list of fields for one category. The manager name is
    ''' AStr_Category minus its last character. This has none of the special cases in
    ''' LoadCategories, so "Shares and Resources" asks for "Shares and Resource". AStr_Key is passed
    ''' to the DataHandler as GStr_Tab.
    ''' </summary>
    Public Sub LoadFields(ByRef ATree As TreeView, ByRef AStr_Category As String, ByRef AStr_Key As String)
        Dim j, i As Short, arr() As String ' variable for referencing array ' declares array
        Dim arrFields As String
        Dim strTag As String
        Dim objTemp As Object
        Dim objDH As Object = New NTFSAuditorManager.DataHandler

        objDH.GStr_Path = CurrentPath(, True)

        objTemp = CreateObjectForARKManager(AStr_Category.Substring(0, Len(AStr_Category) - 1))
        objDH.gstr_resource = AStr_Category
        objDH.GStr_Tab = AStr_Key


        objTemp.GObj_DataHandler = objDH

        ' Stops the form's window from redrawing while nodes are added. The form is disabled and
        ' the wait cursor shown until the steps at the end reverse all three.
        LockWindowUpdate(ATree.FindForm.Handle.ToInt32())
        ATree.FindForm.Enabled = False
        Cursor.Current = Cursors.WaitCursor
        ATree.Nodes.Clear()
        ' The main form's image list supplies the "unchecked" image used by the nodes.
        ATree.ImageList = My.Forms.MainForm.img16by16

        strTag = objTemp.Fields

        'for each resource convert the field to array

        arr = Split(strTag, ",")
        ' check the items and add it to node collection of the resource category

        j = UBound(arr)
        ' Each comma-separated entry has its brackets stripped and is trimmed. Its key also drops
        ' spaces: "[First Name]" becomes the text "First Name" and the key "<category>-FirstName".
        For i = 0 To j

            'now add the tree node under the respective parent
            arrFields = Trim(Replace(Replace(arr(i), "[", ""), "]", ""))
            ATree.Nodes.Add(AStr_Category & "-" & Replace(arrFields, " ", ""), arrFields, "unchecked")

        Next

        ATree.FindForm.Enabled = True
        Cursor.Current = Cursors.Default
        LockWindowUpdate(0)
        objTemp = Nothing
        objDH = Nothing
        Exit Sub
    End Sub



    ''' <summary>
    ''' AStr_Type is compared with "Main", "Tv" and "Grid". lblnIsGrid means the child's grid has at
    ''' least one row, and lblnIsDropped means it has at least one column. x and Y are not read.
    ''' </summary>
    Public Sub SetMenuFor(ByVal AStr_Type As String, Optional ByVal x As Single = 0, Optional ByVal Y As Single = 0)
        'This function will handle the Property changes to the menu based on the control type
        Dim lblnIsGrid, lblnIsDropped As Boolean
        ' The child's grid is reached late-bound through CObj. If a statement fails, it is skipped
        ' and the flag keeps its default of False.
        On Error Resume Next

        With My.Forms.MainForm
            If .ActiveMdiChild Is Nothing Then
                lblnIsGrid = False
                lblnIsDropped = False
            ElseIf .ActiveMdiChild.Name = "frmPermissionsChangeHistory" Or .ActiveMdiChild.Name = "frmCAPHistory" Then
                lblnIsGrid = (CObj(.ActiveMdiChild).dgvReportViewer.RowCount >= 1)
                lblnIsDropped = (CObj(.ActiveMdiChild).dgvReportViewer.ColumnCount > 0)
            Else
                lblnIsGrid = (CObj(.ActiveMdiChild).Grd1.RowCount >= 1)
                lblnIsDropped = (CObj(.ActiveMdiChild).Grd1.ColumnCount > 0)
            End If
            '***************************
            '*       Refresh           *
            '***************************
            .MnuPopupRefresh.Visible = Not (AStr_Type = "Main")
            ' The refresh item is always enabled for the tree. Otherwise it is enabled only once
            ' the grid has columns, even if it has no rows.
            .MnuPopupRefresh.Enabled = IIf(AStr_Type = "Tv", True, lblnIsDropped) 'New added for handling dropped report which result is empty
            .MnuPopupSep1.Visible = Not (AStr_Type = "Main")

            ' On the report-viewer forms, customize and filter are hidden and the forest toolbar
            ' buttons are shown. Export and refresh appear only for "Grid" and are enabled only
            ' when rows exist, which overrides the refresh settings made above.
            If .ActiveMdiChild.Name = "frmBuiltinReport" Or .ActiveMdiChild.Name = "frmPowerSearchReports" Or .ActiveMdiChild.Name = "frmManagerPowerSearchReports" Or .ActiveMdiChild.Name = "frmPermissionsChangeHistory" _
                Or .ActiveMdiChild.Name = "frmCAPHistory" Or .ActiveMdiChild.Name = "frmCompareReports" Or .ActiveMdiChild.Name = "frmVulnerabilitiesReports" Then
                '***************************
                '*       Customize         *
                '***************************
                .MnuPopupCustomize.Visible = False
                .MnuPopupCustomize.Enabled = False
                .MnuPopupFilter.Visible = False
                .MnuPopupFilter.Enabled = False
                .MnuPopupSep3.Visible = False

                ' Toolbar items are looked up by name in tbAction.Items.
                .tbAction.Items("tsbmnuAddForest").Visible = True
                .tbAction.Items("tsbmnuChangeForest").Visible = True
                '***************************
                '*        Customize        *
                '***************************
                .MnuPopupCustomize.Visible = False
                .MnuPopupCustomize.Enabled = False
                .MnuPopupFilter.Visible = False
                .MnuPopupFilter.Enabled = False
                .MnuPopupSep3.Visible = False
                '***************************
                '*        Export           *
                '***************************
                .MnuPopupExport.Visible = (AStr_Type = "Grid")
                .MnuPopupExport.Enabled = lblnIsGrid
                '***************************
                '*        PowerExport      *
                '***************************
                .MnuPopupPowerExport.Visible = False
                .MnuPopupPowerExport.Enabled = False
                '***************************
                '*       Refresh           *
                '***************************
                .MnuPopupRefresh.Visible = (AStr_Type = "Grid")
                .MnuPopupRefresh.Enabled = lblnIsGrid
            ElseIf .ActiveMdiChild.Name = "frmEnterprise" Then
                'if ad connection manager is forest then show the add forest and change forest menus
                If ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.ADModeEnumeration Then
                    .tbAction.Items("tsbmnuAddForest").Visible = True
                    .tbAction.Items("tsbmnuChangeForest").Visible = True
                    '***************************
                    '*        Customize        *
                    '***************************
                    .MnuPopupCustomize.Visible = False
                    .MnuPopupCustomize.Enabled = False
                    .MnuPopupFilter.Visible = False
                    .MnuPopupFilter.Enabled = False
                    .MnuPopupSep3.Visible = False
                    '***************************
                    '*        Export           *
                    '***************************
                    .MnuPopupExport.Visible = (AStr_Type = "Grid")
                    .MnuPopupExport.Enabled = lblnIsGrid
                    '***************************
                    '*        PowerExport      *
                    '***************************
                    .MnuPopupPowerExport.Visible = False
                    .MnuPopupPowerExport.Enabled = False
                    '***************************
                    '*       Refresh           *
                    '***************************
                    .MnuPopupRefresh.Visible = False
                    .MnuPopupRefresh.Enabled = False
                End If
            Else
                '***************************
                '*        Customize        *
                '***************************
                .MnuPopupCustomize.Visible = (AStr_Type = "Grid")
                .MnuPopupCustomize.Enabled = lblnIsDropped
                ' The filter item is hidden for the registry form whatever AStr_Type is.
                If .ActiveMdiChild.Name = "frmRegistry" Then
                    .MnuPopupFilter.Visible = False
                    .MnuPopupFilter.Enabled = False
                Else
                    '***************************
                    '*        Filter           *
                    '***************************
                    .MnuPopupFilter.Visible = (AStr_Type = "Grid")
                    .MnuPopupFilter.Enabled = lblnIsDropped
                End If
                .MnuPopupSep3.Visible = (AStr_Type = "Grid")
            End If
            '***************************
            '*        Export           *
            '***************************
            .MnuPopupExport.Visible = (AStr_Type = "Grid")
            .MnuPopupExport.Enabled = lblnIsGrid
            .MnuPopupSep4.Visible = (AStr_Type = "Grid")
        End With
    End Sub

End Module
End Namespace
