' Fills Windows Forms tree views for a domain scanner dialog: a tree of saved scan profiles with
' their domains and computers, and a tree of domain computers for share browsing. The profile fill
' reads profile, domain and computer lists in turn and nests them under one root node keyed
' "SCANROOTSlash". Computer nodes are tagged "scanserver" and get "unchecked1" images, which
' SetParentNodeChkImage and GetChildchkImgCount later roll up into a parent's checked state. Both
' fill methods set the shared Processing flag and lock window redraw while they run, then clear
' both when they finish.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Data.OleDb
Imports System.io
Imports System.xml
Imports System.DirectoryServices
Imports NTFSSecurityManagementSuiteCommon
Imports ComputerBrowser
Namespace NTFSSuiteDomainScanner
Partial Public Class frmAccLoadDlg
	Inherits System.Windows.Forms.Form
	
''' <summary>
''' Builds the tree as root, then profile, then domain, then computer, adding each level only when
''' its key is missing. Repeated calls therefore add only what is new unless AB_Forced clears the
''' tree first.
''' </summary>
Public Sub FillTreeWithScanProfileComputersWithDomains(ByRef ATTreeView As TreeView, ByRef ABOnlyDomains As Boolean, Optional ByRef ABWithRoot As Boolean = True, Optional ByRef AStr_SelPict As String = "computers", Optional ByRef AB_Forced As Boolean = False, Optional ByRef ShowLine As Boolean = False)
    Dim CurSN As Object
    Dim StrDName1 As Object
    Dim IntADom As Integer
    Dim IntADom1 As Integer
    Dim StrScanProfileName As String = String.Empty
    Dim intSP As Short
    Dim astrDomains As Object
    Dim astrDomainsSuites As Object
    Dim tnkey As New System.Windows.Forms.TreeNode
    Dim newTn As New System.Windows.Forms.TreeNode
    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
    ATTreeView.Refresh()

    ' Redraw of the whole form stays frozen until LockWindowUpdate(0) runs in the Finally block,
    ' so an exception cannot leave the window locked.
    LockWindowUpdate(ATTreeView.FindForm().Handle.ToInt32)

    Dim AStr_Item As Object = Nothing
    Try
    Processing = True
    ' Without a forced clear, the ContainsKey checks below are what keep a second call from
    ' duplicating profile, domain or computer nodes.
    If AB_Forced = True Then
        ATTreeView.Nodes.Clear()
    End If
    ATTreeView.ImageList = img16by16
    If ShowLine = True Then
        ' The code below indexes Nodes("SCANROOTSlash") directly, so it expects this root to
        ' exist, either created here when ShowLine is True or left over from an earlier call.
        If ATTreeView.Nodes.ContainsKey("SCANROOTSlash") = False Then
            ATTreeView.Nodes.Add("SCANROOTSlash", "Scan Profiles (Computers)  ")
            ATTreeView.Nodes("SCANROOTSlash").ImageKey = "dots"
            ATTreeView.Nodes("SCANROOTSlash").SelectedImageKey = "dots"
            ATTreeView.Nodes("SCANROOTSlash").NodeFont = New System.Drawing.Font("Tahoma", 8, System.Drawing.FontStyle.Bold)
            ATTreeView.Nodes("SCANROOTSlash").Text = ATTreeView.Nodes("SCANROOTSlash").Text & String.Empty
        End If
    End If
    ' GetSavedProfiles fills AStr_Item with the saved profile names. Whether the call returns True
    ' or False, a Nothing result gets the same single "no profile" placeholder node.
    If GetSavedProfiles(AStr_Item, CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True), RetrieveDataFromConfiguration()) Then
        If AStr_Item Is Nothing Then
            If ATTreeView.Nodes("SCANROOTSlash").Nodes.ContainsKey("SCANROOTempty") = False Then
                ATTreeView.Nodes("SCANROOTSlash").Nodes.Add("SCANROOTempty", "<No Profile found. Configure using Scan Profiles Manager.>")
                ATTreeView.Nodes("SCANROOTSlash").Nodes("SCANROOTempty").ImageKey = "dots"
                ATTreeView.Nodes("SCANROOTSlash").Nodes("SCANROOTempty").SelectedImageKey = "dots"
            End If

        Else
        For intSP = 0 To UBound(AStr_Item)
            ' These variables are passed ByRef and reused across profiles, so they are reset so
            ' that one profile's lists cannot carry into the next.
            astrDomains = Nothing
            astrDomainsSuites = Nothing
            StrDName1 = Nothing
            CurSN = Nothing
            StrScanProfileName = String.Empty
            StrScanProfileName = AStr_Item(intSP)
            ' astrDomainsSuites receives the domains of this profile. Each domain then becomes the
            ' second level under the profile node.
            If GetDomainListForScanProfile(StrScanProfileName, astrDomainsSuites, StrDName1, RetrieveDataFromConfiguration(), CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True)) = True Then

                If IsNothing(astrDomainsSuites) = False Then

                    For IntADom1 = 0 To UBound(astrDomainsSuites)
                        ' For each domain, astrDomains receives the names that end up as
                        ' third-level nodes. Despite the variable's name, these are the entries
                        ' tagged "scanserver".
                        If GetComputerListForScanProfile(StrScanProfileName, astrDomainsSuites(IntADom1), astrDomains, CurSN, RetrieveDataFromConfiguration(), CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True)) = True Then

                            If IsNothing(astrDomains) = False Then

                                For IntADom = 0 To UBound(astrDomains)

                                    ' Nodes are only created when ABWithRoot is False. With the
                                    ' default of True, the lists are read but nothing is added
                                    ' under the root.
                                    If ABWithRoot = False Then
                                        If ATTreeView.Nodes("SCANROOTSlash").Nodes.ContainsKey(AStr_Item(intSP)) = False Then
                                            newTn = ATTreeView.Nodes("SCANROOTSlash").Nodes.Add(AStr_Item(intSP), AStr_Item(intSP), AStr_SelPict, AStr_SelPict)
                                        End If
                                        If Not ATTreeView.Nodes("SCANROOTSlash").Nodes.Item(AStr_Item(intSP)).Nodes.ContainsKey(astrDomainsSuites(IntADom1)) Then
                                            ATTreeView.Nodes("SCANROOTSlash").Nodes.Item(AStr_Item(intSP)).Nodes.add(astrDomainsSuites(IntADom1), astrDomainsSuites(IntADom1))
                                        End If
                                        If Not ATTreeView.Nodes("SCANROOTSlash").Nodes.Item(AStr_Item(intSP)).Nodes(astrDomainsSuites(IntADom1)).Nodes.ContainsKey(astrDomains(IntADom)) Then
                                            Dim newTn2 As TreeNode
                                            newTn2 = New TreeNode
                                            newTn2 = ATTreeView.Nodes("SCANROOTSlash").Nodes.Item(AStr_Item(intSP)).Nodes(astrDomainsSuites(IntADom1)).Nodes.Add(astrDomains(IntADom), astrDomains(IntADom))
                                            ' The "scanserver" tag is one of the two tags
                                            ' SetParentNodeChkImage updates, and every computer
                                            ' starts out as "unchecked1".
                                            newTn2.Tag = "scanserver"
                                            newTn2.ImageKey = "unchecked1"
                                            newTn2.SelectedImageKey = "unchecked1"
                                            ' Each new computer node gets a placeholder child
                                            ' keyed USER_TAG, so the node is expandable before any
                                            ' users are loaded.
                                            newTn2.Nodes.Add(USER_TAG, "Searching for users.....")
                                            newTn2.Nodes(USER_TAG).Tag = USER_TAG
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    Next

                End If
            End If
        Next
        End If
        Else

        If AStr_Item Is Nothing Then
            If ATTreeView.Nodes("SCANROOTSlash").Nodes.ContainsKey("SCANROOTempty") = False Then
                ATTreeView.Nodes("SCANROOTSlash").Nodes.Add("SCANROOTempty", "<No Profile found. Configure using Scan Profiles Manager.>")
                ATTreeView.Nodes("SCANROOTSlash").Nodes("SCANROOTempty").ImageKey = "dots"
                ATTreeView.Nodes("SCANROOTSlash").Nodes("SCANROOTempty").SelectedImageKey = "dots"
            End If

        End If

    End If
    If ABWithRoot = True Then
        If Not tnkey Is Nothing Then
            tnkey.Expand()
            ATTreeView.SelectedNode = tnkey
        End If
    Else
        ' In the ABWithRoot False case the root is expanded so the profile nodes are visible right
        ' away.
        If ATTreeView.Nodes.ContainsKey("SCANROOTSlash") = True Then
            ATTreeView.Nodes("SCANROOTSlash").Expand()

        End If
    End If
    Finally
    ' These lines run even if a lookup throws, so the busy flag, redraw lock and wait cursor are
    ' always restored.
    Processing = False
    LockWindowUpdate(0)
    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Try
End Sub

''' <summary>
''' Walks every ancestor of ANode up to the top. Each ancestor tagged "server" or "scanserver" gets
''' "checked1" only when all of its direct children show "checked1", and "unchecked1" otherwise.
''' Ancestors with other tags are passed through unchanged. Only ImageKey changes; SelectedImageKey
''' is left alone.
''' </summary>
Public Sub SetParentNodeChkImage(ByRef ANode As TreeNode)
    If ANode.Parent Is Nothing Then Exit Sub
    If (ANode.ImageKey = "checked1" And Not ANode.ImageKey = "checked1") Then Exit Sub

    Dim parentNode As TreeNode = ANode.Parent

    While Not parentNode Is Nothing
        ' Example: a scanserver node with 3 children, 2 of them "checked1", gives 3 <> 2 and
        ' becomes "unchecked1". When the third child is checked, the counts match and it becomes
        ' "checked1".
        If parentNode.GetNodeCount(False) = GetChildchkImgCount(parentNode) Then
            If parentNode.Tag = "server" Or parentNode.Tag = "scanserver" Then
                parentNode.ImageKey = "checked1"
            End If
        Else
            If parentNode.Tag = "server" Or parentNode.Tag = "scanserver" Then
                parentNode.ImageKey = "unchecked1"
            End If
        End If
        parentNode = parentNode.Parent
    End While
End Sub

''' <summary>
''' Counts only direct children whose ImageKey is "checked1", following FirstNode and then NextNode.
''' The Do loop reads childNode before testing it, so ANode must have at least one child. Callers in
''' SetParentNodeChkImage meet this because each parent checked has the original node below it.
''' </summary>
Public Function GetChildchkImgCount(ByRef ANode As TreeNode) As Short
    Dim childNode As TreeNode = ANode.FirstNode
    Dim cnt As Short = 0

    Do
        If childNode.ImageKey = "checked1" Then
            cnt = cnt + 1
        End If
        childNode = childNode.NextNode
    Loop While Not childNode Is Nothing

    GetChildchkImgCount = cnt
End Function

''' <summary>
''' Fills the computers under a domain node for share selection, choosing the source by
''' ADConnectionManager.EnumerationMode. Domain enumeration mode goes to LoadDomainComputers. AD
''' mode tries a credentialed enumeration first. Any other mode goes straight to
''' ComputerTreeForm.AddNodesForShares.
''' </summary>
Public Sub FillTreeWithComputersEXForShares(ByRef ATTreeView As TreeView, ByRef ANodeDomain As TreeNode, Optional ByRef ABWithSelectedPicture As Boolean = True, Optional ByRef AStr_SelPict As String = "greencomputer", Optional ByRef AStr_DomainName As String = "", Optional ByRef ABWithRoot As Boolean = True)
    Dim IsLocalBind As Boolean
    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
    ATTreeView.Refresh()

    LockWindowUpdate(ATTreeView.FindForm().Handle.ToInt32)
    Processing = True


    If ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.NTFS_DOMAIN_ENUMERATION Then

        Call LoadDomainComputers(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
    ElseIf ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.ADModeEnumeration Then
        Dim StrDomainAtTextApi As String = String.Empty
        ' The domain name comes from the node's text when a root node is in use; otherwise it
        ' comes from AStr_DomainName.
        If ABWithRoot = True And Not ANodeDomain Is Nothing Then
            StrDomainAtTextApi = ANodeDomain.Text
        Else
            StrDomainAtTextApi = AStr_DomainName
        End If
        Dim StrRootDom As String = StrDomainAtTextApi
        Dim isLocalBinding As Boolean = False
        If ADConnectionManager.GetBindingOptions(StrRootDom, isLocalBinding, Nothing, True) = True Then
            ' The shared credential fields are emptied before being passed to
            ' GetBindingCredentials for this domain, and the binding flag it returns is stored
            ' back on the manager.
            ADConnectionManager.ServerEnumUserName = String.Empty
            ADConnectionManager.ServerEnumPassword = String.Empty
            IsLocalBind = False
            ADConnectionManager.GetBindingCredentials(StrDomainAtTextApi, ADConnectionManager.ServerEnumUserName, ADConnectionManager.ServerEnumPassword, IsLocalBind)
            ADConnectionManager.IsLocalBinding = IsLocalBind
            ' The status enumeration runs with the credentials just obtained, and only after that
            ' are the share nodes added to the tree.
            ADConnectionManager.ShowStatusEnumeration("enumerateex", ADConnectionManager.ServerEnumUserName, ADConnectionManager.ServerEnumPassword, ADConnectionManager.IsLocalBinding, ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
            ComputerTreeForm.AddNodesForShares(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
        Else
            Dim sqlQuery As String = "tblADServers"
            ' When no binding options are found, Zap is called on the tblADServers table, filtered
            ' to rows whose Domain Name equals this domain, before the tree is filled.
            Call Zap(sqlQuery, CurrentPath("NTFSSAMain.lst", True), "[Domain Name]=" & Quotes(StrDomainAtTextApi))

            ComputerTreeForm.AddNodesForShares(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
            ' A "domainerror" image after the fill means no computers were added. The code then
            ' relabels the domain's first child and gives it error icons, so it expects that child
            ' to exist.
            If ANodeDomain.ImageKey = "domainerror" Then
                ANodeDomain.FirstNode.Text = "No Servers/Workstations found"
                ANodeDomain.ImageKey = "domainerror"
                ANodeDomain.FirstNode.ImageKey = "computererror"
                ANodeDomain.FirstNode.SelectedImageKey = "computererror"
            End If
        End If

    Else

        ComputerTreeForm.AddNodesForShares(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
        If ANodeDomain.ImageKey = "domainerror" Then
            ANodeDomain.FirstNode.Text = "No Servers/Workstations found"
            ANodeDomain.ImageKey = "domainerror"
            ANodeDomain.FirstNode.ImageKey = "computererror"
            ANodeDomain.FirstNode.SelectedImageKey = "computererror"
        End If
    End If

    ' The form is re-enabled and the busy state cleared only when every branch above finishes
    ' without throwing, since this method has no Finally block.
    ATTreeView.FindForm().Enabled = True
    Processing = False
    LockWindowUpdate(0)
    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
End Sub

End Class
End Namespace
