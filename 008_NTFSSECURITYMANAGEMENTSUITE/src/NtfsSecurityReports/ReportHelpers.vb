' Holds the shared constants, module-wide state and Win32 declarations used by the reporting code,
' plus two routines that fill a TreeView with domains or with the computers of one domain. Both
' routines follow the same sequence: show a wait cursor, freeze drawing of the tree's form through
' LockWindowUpdate, set Processing, choose a source by ADConnectionManager.EnumerationMode, then
' clear Processing, release the freeze with 0 and restore the cursor. Module fields live for the
' whole process, so Processing, DomainProfileName and the other flags read the same from every
' caller. In AD mode the computer routine reads binding options and credentials before
' enumerating; when no options are found, it deletes that domain's stored server rows before
' building nodes.
Imports NTFSSecurityManagementSuiteCommon
#Disable Warning BC42105, BC42106, BC42349, BC42353, BC42354, BC42355, BC42029, BC42030
Namespace NtfsSecurityReports
Partial Module ReportHelpers

    Public Const SHARES_ENUMERATION_TABNAME As String = "Reports-Enumeration-Shares"
    Public Const USERGROUP_ENUMERATION_TABNAME As String = "Reports-Enumeration-UserGroups"
    Public Const ALL_SUBFOLDERS As String = "All"
    Public Const ALL_SHARES As String = "All shares"
    Public Const GIVEN_SHARE As String = "Given share"
    Public Const NOT_APPLICABLE As String = "Not Applicable"

    ''' <summary>
    ''' Unlike its neighbours this is a field, not a Const, so any code can reassign it at run time.
    ''' </summary>
    Public REPORT_ID As String = "Report255"
    Public Const BIF_RETURNONLYFSDIRS As Short = &H1 ' Only Return file system directories.
    Public Event test As ActivityCallback
    ''' <summary>
    ''' Fixed delimiter text for joining and splitting values; it is used as an opaque token.
    ''' </summary>
    Public Const SEPERATOR As String = "*$^&@"
    Public Const SELECT_SERVER As String = "--SELECT A WORKSTATION--"
    Public Const SELECT_DC As String = "--SELECT A DC--"
    Public glNumLicenses As Integer
    Public Const COMMA As String = ","

    Public Const DATABASE_PROFILE As String = "DATABASEPROFILE"
    Public Const DATABASE_PROFILE_FILE As String = "DATABASEPROFILE.XML"
    Public Const DATABASE_DETAILS As String = "Database Details"
    Public Const SQL_DATABASE As String = "SQL"
    Public Const MDB_DATABASE As String = "MDB"

    Public Const SCHEDULE_DETAILS As String = "Schedules.XML"
    Public Const SCHEDULE_PROFILE As String = "Schedules"
    Public Const SCHEDULES As String = "Database Details"


    Public Const ENTERPRISE_PROFILE_DB_NAME As String = "SavedProfiles.dat"
    Public Const ENTERPRISE_SHARE_PROFILE_DATABASE As String = "SavedShareProfile.dat"
    Public Const ENTERPRISE_PROFILE_HOSTS_DB_NAME As String = "Hosts.lst"

    Public Const ENTERPRISE_USER_PROFILE_DATABASE As String = "SavedUserProfile.dat"
    Public Const ENTERPRISE_USER_PROFILE_HOSTS_DB_NAME As String = "UserprofileHost.lst"

    Public Const POWER_SEARCH As String = "Power Search"
    Public Const POWER_SEARCH_DB As String = "PowerSearch.dat"

    Public Const MANAGER_POWER_SEARCH As String = "Manager Power Search"
    Public Const MANAGER_POWER_SEARCH_DB As String = "ManagerPowerSearch.dat"
    Public Const DAC_REPORTS As String = "DAC Reports"

    Public Const UNSAVED_SEARCH As String = "<New search(unsaved)>"
    Public Const EXPORT_UNSAVED_SEARCH As String = "New search(unsaved)"

    Public Const SCANPROF_SHARE As String = "SCPRSHARE"
    Public Const SCANPROF_COMPUTER As String = "SCPRCOMP"
    Public Const SCANPROF_USER As String = "SCPRUSER"
    Public Const SCANPROF_DOMAIN As String = "SCPRDOMAIN"

    Public Const DC_KEY As String = "DC"
    Public Const SC_KEY As String = "SERVER"
    Public Const SC_TEXT As String = "Servers"
    Public Const WK_KEY As String = "WKC"
    Public Const DC_TEXT As String = "Domain Controllers"
    Public Const WK_TEXT As String = "Workstations"
    Public Const SHARE_TAG As String = "#SHARE#"
    Public Const USER_TAG As String = "#USER_NAME#"

    ''' <summary>
    ''' Created when the module is first used and shared by every caller for the life of the
    ''' process.
    ''' </summary>
    Public domain As New NTFSAuditorManager.Domain
    Private _pendingText As String = String.Empty
    Public strmailsubject As String = String.Empty
    Public strfromaddress As String = String.Empty
    Public strmailbody As String = String.Empty
    Public strmailserver As String = String.Empty

    Public Processing As Boolean
    Private _isOpenInProgress As Boolean = False
    Private _lastDomainName As String = String.Empty
    Private _isSearchReport As Boolean = False
    Private _domainProfileName As String = String.Empty
    Public IsFirstTimeLoad As Boolean = False
    Public isReportCancelled As Boolean
    Public Const SCANPROFILE_ROOT As String = "SCANROOT"
    Public Const SCANPROFILE_USER_ROOT As String = "SCANUSERROOT"
    Public Const ROOT_SCAN As String = "rootscan"
    Public Const EMPTY_PROFILE As String = "<No Profile found.>"
    Public Const FOLDER_TAG As String = "#FOLDER#"
    Public Const PERMISSION_MANAGER As String = "Permission Manager"
    Public Const GRANT_PERMISSIONS As String = "Grant Permissions"
    Public Const GRANT_CAP As String = "Apply CAP"
    Public Const Revoke_CAP As String = "Revoke CAP"
    Public Const COPY_PERMISSIONS As String = "Copy Permissions"
    Public Const REVOKE_PERMISSIONS As String = "Revoke Permissions"
    Public Const REPLACE_PERMISSIONS As String = "Replace Permissions"
    Public Const MANAGER_INFO_DB As String = "Schedule"

    Private _dataHandler As New NTFSAuditorManager.DataHandler

    ''' <summary>
    ''' Fetches every row and column of the domains table; no filter is applied.
    ''' </summary>
    Public Const NTFS_MDB_DOMAIN_QUERY As String = "Select * from [tblDomains]"

    Public Const NTFS_MDB_COMPUTER_QUERY As String = "Select * from [tblServers]"
    Public gSource As String
    Public ReportName As String
    Private _stopMerge As Boolean
    Public TreeLastRefreshed As Date
    Public previousnode As TreeNode
    Public GI_ActiveWindows As Short


    ''' <summary>
    ''' The ANSI entry point is bound, so String arguments are marshalled as single-byte text.
    ''' </summary>
    Declare Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" (ByVal hwnd As Integer, ByVal lpOperation As String, ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Integer) As Integer
    Private Declare Function SHAppBarMessage Lib "shell32.dll" (ByVal p0 As Integer, ByRef p1 As AppBarData) As Integer
    ''' <summary>
    ''' The result is a pointer to an item ID list held in a 32-bit Integer. It is passed to
    ''' SHGetPathFromIDList and then released with CoTaskMemFree.
    ''' </summary>
    Public Declare Function SHBrowseForFolder Lib "shell32" (ByRef lpbi As BrowseInfo) As Integer
    Public Declare Sub CoTaskMemFree Lib "ole32.dll" (ByVal hMem As Integer)
    ''' <summary>
    ''' lpBuffer must be preallocated to at least MAX_PATH characters, because the API writes the
    ''' path into it in place.
    ''' </summary>
    Public Declare Function SHGetPathFromIDList Lib "shell32" (ByVal pidList As Integer, ByVal lpBuffer As String) As Integer
    Public Const MAX_PATH As Short = 260
    ''' <summary>
    ''' The message code SHAppBarMessage takes to report the taskbar's screen position.
    ''' </summary>
    Public Const ABM_GETTASKBARPOS As Short = &H5&
    Public Const EVAL_RECORD_COUNT As Long = 10

    ''' <summary>
    ''' The ADO execute option that tells a command not to return a recordset.
    ''' </summary>
    Public Const adExecuteNoRecords As Short = &H80
    ' The same user32 call as mGlob's, which also runs on where user32 is absent.
    Public Function LockWindowUpdate(ByVal hwndLock As Integer) As Integer
        Return mGlob.LockWindowUpdate(hwndLock)
    End Function
    Public Declare Function SetParent Lib "user32" (ByVal hWndChild As Integer, ByVal hWndNewParent As Integer) As Integer
    ''' <summary>
    ''' Two overloads share the same entry point; the compiler picks one by whether lParam is a
    ''' String or a Long.
    ''' </summary>
    Public Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByRef lParam As String) As Integer
    Public Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByRef lParam As Long) As Integer
    Public Declare Function GetWindowLong Lib "user32" Alias "GetWindowLongA" (ByVal hwnd As Integer, ByVal nIndex As Integer) As Integer
    Public Declare Function EnableWindow Lib "user32" (ByVal hwnd As Integer, ByVal fEnable As Integer) As Integer
    Public Declare Function ReleaseCapture Lib "user32" () As Integer
    Public Declare Function HideCaret Lib "user32" (ByVal hwnd As Integer) As Integer
    Public Declare Function ShowCaret Lib "user32" (ByVal hwnd As Integer) As Integer

    ''' <summary>
    ''' Index passed to GetWindowLong to read a window's style bits; test them against WS_DISABLED
    ''' to see whether the window is disabled.
    ''' </summary>
    Public Const GWL_STYLE As Short = -16
    Public Const TV_FIRST As Short = &H1100
    ''' <summary>
    ''' Evaluates to &amp;H1100 + 25 = &amp;H1119, the tree-view message that returns the control's
    ''' tooltip window handle.
    ''' </summary>
    Public Const TVM_GETTOOLTIPS As Integer = TV_FIRST + 25
    Public Const WS_DISABLED As Integer = &H8000000
    Private Const _globalMarker As String = "NTFSSecurityManagementSuite-Main-mGlob"
    Public Const BYDATE As String = "By Date"
    Public Const ByREPORT As String = "By reports"
    Private _inputAlreadyGiven As Boolean
    ''' <summary>
    ''' Each of these properties only reads or writes its private backing field, with no validation
    ''' or side effects.
    ''' </summary>
    Public Property DomainProfileName() As String
        Get
            Return _domainProfileName
        End Get
        Set(ByVal Value As String)
            _domainProfileName = Value
        End Set
    End Property
    Public Property IsSearchReport() As Boolean
        Get
            Return _isSearchReport
        End Get
        Set(ByVal Value As Boolean)
            _isSearchReport = Value
        End Set
    End Property
    Public Property StopMerge() As Boolean
        Get
            Return _stopMerge
        End Get
        Set(ByVal Value As Boolean)
            _stopMerge = Value
        End Set
    End Property
    Public Property IsInputAlreadyGiven() As Boolean
        Get
            Return _inputAlreadyGiven
        End Get
        Set(ByVal Value As Boolean)
            _inputAlreadyGiven = Value
        End Set
    End Property
    ''' <summary>
    ''' Every parameter is ByRef, so a caller passing variables will see any change the enumeration
    ''' makes to them. ABOnlyDomains and AStr_SelPict are forwarded unchanged to the enumerator.
    ''' </summary>
    Public Sub FillTreeWithDomains(ByRef ATTreeView As TreeView, ByRef ABOnlyDomains As Boolean, Optional ByRef ABWithRoot As Boolean = True, Optional ByRef AStr_SelPict As String = "computers", Optional ByRef AB_Forced As Boolean = False)

        ' *************************************************************************************************************
        ' ** Description: Will list all domains in the network
        ' *************************************************************************************************************

        Dim IObj_NodeRoot As TreeNode = Nothing   'holds root node

        ' Setting Cursor.Current lasts only until the message loop runs again, which is why the
        ' cursor is restored explicitly at the end.
        Cursor.Current = Cursors.WaitCursor ' <- temporary

        'changes TV to a "watch" cursor
        'refresh the treeview

        ATTreeView.Refresh()

        ' These are required to lock screen during update
        ' So that users don't see root move to the top
        LockWindowUpdate(ATTreeView.FindForm().Handle.ToInt32)

        ' Set the processing global to indicate that we are
        ' processing a population request.
        Processing = True

        ' When AB_Forced is False, the existing nodes stay in place and the enumerator works on
        ' the populated tree.
        If AB_Forced Then
            ' If we forced the load, then clear the tree out so we are
            ' starting from scratch
            ATTreeView.Nodes.Clear()
        End If

        ' Node image keys used below, such as "net", must exist in this shared image list.
        ATTreeView.ImageList = MainForm.img16by16

        ' AddRootTreeNode reports success and supplies the root node. If it fails or ABWithRoot is
        ' False, IObj_NodeRoot stays Nothing, and the expand-and-select step later is skipped.
        If ABWithRoot = True Then
            'take care of the root node first
            If AddRootTreeNode(ATTreeView, GObj_DataHandler.GStr_Resource, IObj_NodeRoot, "net") Then
                ' Only the computer-choosing form relabels the root; every other form keeps the
                ' resource text from GObj_DataHandler.
                If ATTreeView.FindForm().Name = "frmChooseComputers" Then
                    IObj_NodeRoot.Text = "Enterprise"
                End If
                IObj_NodeRoot.ForeColor = SystemColors.Highlight
                IObj_NodeRoot.NodeFont = New Font(Control.DefaultFont, FontStyle.Bold)
                IObj_NodeRoot.Text = IObj_NodeRoot.Text & String.Empty

            End If

        End If

        ' Clears any profile name left by an earlier call, so the enumeration below runs according
        ' to the current mode.
        DomainProfileName = String.Empty
        If String.IsNullOrEmpty(DomainProfileName) Then
            ' Exactly one enumerator runs, chosen by mode. If the mode is neither value, no
            ' domains are added, but the root node is still expanded and selected.
            If ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.NTFS_DOMAIN_ENUMERATION Then

                GetDomains(ATTreeView, ABOnlyDomains, ABWithRoot, AStr_SelPict, AB_Forced)

            ElseIf ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.ADModeEnumeration Then

                ADConnectionManager.GetDomainsAD(ATTreeView, ABOnlyDomains, ABWithRoot, AStr_SelPict, AB_Forced)
            End If
        End If
        ' Expanding and selecting happen after enumeration, so the domains just added are shown
        ' under the highlighted root.
        If ABWithRoot Then
            If Not IObj_NodeRoot Is Nothing Then
                IObj_NodeRoot.Expand()
                ATTreeView.SelectedNode = IObj_NodeRoot
            End If
        End If
        ' Processing is reset before the window lock is released, so other code polling the flag
        ' sees the load as finished.
        Processing = False

        ' Reset the lock on the window
        LockWindowUpdate(0)
        ' set the mouse cursor to "current standard"
        Cursor.Current = Cursors.Default    ' <- temporary

    End Sub

    'To be used from other forms when manipulating the treeview

    Public Sub FillTreeWithComputers(ByRef ATTreeView As TreeView, ByRef ANodeDomain As TreeNode, Optional ByRef ABWithSelectedPicture As Boolean = True, Optional ByRef AStr_SelPict As String = "greencomputer", Optional ByRef AStr_DomainName As String = "", Optional ByRef ABWithRoot As Boolean = True)
        Cursor.Current = Cursors.WaitCursor ' <- temporary

        ATTreeView.ImageList = MainForm.img16by16

        ATTreeView.Refresh()
        ' These are required to lock screen during update
        ' So that users don't see root move to the top
        LockWindowUpdate(ATTreeView.FindForm().Handle.ToInt32)

        ' Set the processing global to indicate that we are
        ' processing a population request.
        Processing = True

        ' Three branches: the NTFS mode enumerates directly, the AD mode goes through binding, and
        ' any other mode only builds nodes from what is already stored.
        If ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.NTFS_DOMAIN_ENUMERATION Then

            GetComputersInDomain(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)

        ElseIf ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.ADModeEnumeration Then

            Dim strdomainname As String = String.Empty
            ' Both operands are always evaluated (And, not AndAlso). The node text is used only
            ' when a root exists and a node was given; otherwise the caller's AStr_DomainName is
            ' used. For example, with ABWithRoot False and AStr_DomainName "CORP", the domain name
            ' is "CORP".
            If ((ABWithRoot) And (ANodeDomain IsNot Nothing)) Then
                strdomainname = ANodeDomain.Text
            Else
                strdomainname = AStr_DomainName
            End If

            ' This account segment stays empty unless the back end is SQL Server. It is spliced
            ' into the table name at the delete step, giving "[" & GetSQLTablesName & "MainDB" &
            ' "tblADServers]" on SQL Server.
            Dim strosql_account = String.Empty

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                strosql_account = "MainDB"
            End If

            If (ADConnectionManager.GetBindingOptions(strdomainname, False, Nothing, True)) Then

                ' The stored credentials are cleared first so that GetBindingCredentials fills
                ' them fresh for this domain, rather than leaving values from a previous domain.
                ADConnectionManager.ServerEnumUserName = String.Empty
                ADConnectionManager.ServerEnumPassword = String.Empty

                Dim blIsLocalAccount As Boolean = False
                NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetBindingCredentials(strdomainname, ADConnectionManager.ServerEnumUserName, ADConnectionManager.ServerEnumPassword, blIsLocalAccount)
                ADConnectionManager.IsLocalBinding = blIsLocalAccount
                ' Uses the credentials and local-binding flag just obtained. AddNodes then runs
                ' afterwards on the same tree and node.
                NTFSSecurityManagementSuiteCommon.ADConnectionManager.ShowStatusEnumeration("enumerate", ADConnectionManager.ServerEnumUserName, ADConnectionManager.ServerEnumPassword, ADConnectionManager.IsLocalBinding, ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)

                AddNodes(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
            Else

                ' No binding options means the previously stored server rows for this domain are
                ' removed: from tblADServers in the Access list file, or from the prefixed SQL
                ' table, filtered by the quoted domain name.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                    DeleteTableRows("tblADServers", mGlob.CurrentPath("NTFSSAMain.lst", True), "[Domain Name]=" & Quotes(strdomainname))
                Else

                    ZapSQLTable("[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName & strosql_account & "tblADServers]", NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName, "[Domain Name]=" & Quotes(strdomainname))
                End If

                AddNodes(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
                ' After AddNodes, an error image on the domain node marks a failed lookup. The
                ' first child is then relabelled with error images, which requires ANodeDomain and
                ' its FirstNode to exist at this point.
                If ANodeDomain.ImageKey = "domainerror" Then

                    ANodeDomain.FirstNode.Text = "No Servers/Workstations found"
                    ANodeDomain.ImageKey = "domainerror"
                    ANodeDomain.FirstNode.ImageKey = "computererror"
                    ANodeDomain.FirstNode.SelectedImageKey = "computererror"
                End If
            End If
        Else
            ' No enumeration happens in this mode; the tree is built only from data AddNodes can
            ' reach.
            AddNodes(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)

            If ANodeDomain.ImageKey = "domainerror" Then

                ANodeDomain.FirstNode.Text = "No Servers/Workstations found"
                ANodeDomain.ImageKey = "domainerror"
                ANodeDomain.FirstNode.ImageKey = "computererror"
                ANodeDomain.FirstNode.SelectedImageKey = "computererror"
            End If
        End If


        ' The host form is enabled at the end whatever state it was in before the call.
        ATTreeView.FindForm().Enabled = True

        ' The cleanup order differs from FillTreeWithDomains: the cursor is restored before the
        ' window lock is released, though both complete before returning.
        Processing = False

        ' set the mouse cursor to "current standard"
        Cursor.Current = Cursors.Default    ' <- temporary

        ' Reset the lock on the window
        LockWindowUpdate(0)

    End Sub

End Module
End Namespace
