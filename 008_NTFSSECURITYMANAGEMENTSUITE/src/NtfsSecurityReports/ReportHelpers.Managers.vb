Namespace NtfsSecurityReports
Partial Module ReportHelpers

    ''' <summary>
    ''' The auditor manager of a resource, named by the resource without its plural "s": "Domain"
    ''' gives the domain manager, "Report" the built-in reports, any other (Resource, Shares and
    ''' Resource) the shares-and-resources manager. The caller hands it GObj_DataHandler.
    ''' </summary>
    Public Function CreateObjectForARKManager(ByVal strManagerName As String) As Object
        Select Case strManagerName
            Case "Domain"
                Return New NTFSAuditorManager.Domain
            Case "Report"
                Return New NTFSAuditorManager.Reports
            Case Else
                Return New NTFSAuditorManager.Resource
        End Select
    End Function

    ''' <summary>The "Enterprise - ..." root node of a resource's tree (as 022's account loader adds it).</summary>
    Public Function AddRootTreeNode(ByRef objTreeview As TreeView, strInternalResourceName As String, ByRef RootNodeReference As TreeNode, Optional ByVal strNodeImage As Object = "net") As Boolean
        On Error GoTo L1
        RootNodeReference = Nothing
        If Not objTreeview Is Nothing And Not ISEmpty(Trim(strInternalResourceName)) Then
            'Add the domain node to the treeview.
            If UCase(strInternalResourceName) = UCase("SystemInfos") Then
                ' Resource names are matched case-insensitively. For example, "users" gives
                ' "Enterprise - USERS AND GROUPS". Any unknown name is shown upper-cased, so
                ' "printers" gives "Enterprise - PRINTERS".
                RootNodeReference = objTreeview.Nodes.Add("", "Enterprise - " & UCase("SystemInfo"), strNodeImage)
            ElseIf UCase(strInternalResourceName) = UCase("Registrys") Then
                RootNodeReference = objTreeview.Nodes.Add("", "Enterprise - " & UCase("Registry"), strNodeImage)
            ElseIf UCase(strInternalResourceName) = UCase("Users") Then
                RootNodeReference = objTreeview.Nodes.Add("", "Enterprise - " & UCase("Users and Groups"), strNodeImage)
            ElseIf UCase(strInternalResourceName) = UCase("Resources") Then
                RootNodeReference = objTreeview.Nodes.Add("", "Enterprise - " & UCase("Shares and Resources"), strNodeImage)
            Else
                RootNodeReference = objTreeview.Nodes.Add("", "Enterprise - " & UCase(strInternalResourceName), strNodeImage)
            End If
            AddRootTreeNode = True
        End If
L0:
        Exit Function
L1:
        mGlob.WriteToLog(Err.Number, Err.Description, "ReportHelpers", "AddRootTreeNode")
        AddRootTreeNode = False
        ' Resume clears the error state before leaving with False.
        Resume L0
    End Function

    ''' <summary>Lets the tree show each node's ToolTipText on hover.</summary>
    Public Sub EnableTreeviewTooltips(ByVal objTreeView As TreeView)
        objTreeView.ShowNodeToolTips = True
    End Sub

End Module
End Namespace
