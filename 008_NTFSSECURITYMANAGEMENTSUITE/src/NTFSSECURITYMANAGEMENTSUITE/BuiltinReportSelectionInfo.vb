Namespace NTFSSECURITYMANAGEMENTSUITE
''' <summary>
''' Plain holder for the report selection choices. No setter checks or converts its value except the
''' three counter properties, so any rule about which combinations make sense has to be kept by the
''' code that fills it in.
''' </summary>
Public Class BuiltinReportSelectionInfo
    Private _strReportName As String = String.Empty
    Private _strReportDescription As String = String.Empty
    Private _strReportCategory As String = String.Empty
    Private _strReportKey As String = String.Empty
    Private _bGroupsRequired As Boolean = False
    ''' <summary>
    ''' These fields have no As clause, so they are typed Object and start as Nothing. They only
    ''' compile with Option Strict Off, and callers must cast whatever they read back.
    ''' </summary>
    Private _objDomainList
    Private _objSharedFolderList
    Private _objEnumeratedSharedFolderList
    Private _objServerList
    Private _objGroupsList
    Private _bIsDialogCancelled As Boolean
    Private _bIsPermissionReport As Boolean
    Private _bIsSearchReport As Boolean
    ''' <summary>
    ''' Each list starts as an empty List rather than Nothing, so callers can call Add or Count on a
    ''' fresh instance without a null check. A setter can still store Nothing.
    ''' </summary>
    Private _objSelectedAceTypes As List(Of String) = New List(Of String)()
    Private _objBasicPermisssions As List(Of String) = New List(Of String)()
    Private _objCommonPermissions As List(Of String) = New List(Of String)()
    Private _objAdvancedPermissions As List(Of String) = New List(Of String)()
    Private _strSearchReportName As String = String.Empty
    Private m_bIncludeFiles As Boolean = False
    Private m_bExactFilePermissions As Boolean = False
    Private m_bHideIdenticalPermissions As Boolean = False
    Private _objFilteredAccounts As List(Of String) = New List(Of String)()
    Private _intInheritanceMode As Integer
    Private m_bExcludeInheritance As Boolean
    Private m_strFilterExpression As String = String.Empty
    Private m_bIsBasic As Boolean
    Private m_bIsAuditReport As Boolean
    ''' <summary>
    ''' Sign-in lists are untyped Object like the selection lists above. Each user-name list and its
    ''' password list is a separate field, and this class does not check that they match in length
    ''' or order.
    ''' </summary>
    Private m_objDomainUserNameList
    Private m_objDomainPasswordList
    Private m_objServerUserNameList
    Private m_objServerPasswordList
    Private m_bIncludeSID As Boolean
    Private m_bIncludeMembership As Boolean
    Private m_bIncludeMember As Boolean

    ' NTFS Manager
    Private m_bIncludeOwner As Boolean
    ''' <summary>
    ''' Unlike the other strings, this one has no initializer, so ACEType reads Nothing until it is
    ''' set.
    ''' </summary>
    Private m_strACEType As String

    'Search Files Recursively
    Private m_objStartStringList As List(Of String) = New List(Of String)()
    Private m_objEndStringList As List(Of String) = New List(Of String)()
    Private m_strCustomFields As String = String.Empty

    Private _bIsVulnerabilitiesReport As Boolean = False

    ' NTFS Accounts
    Private _bExactSearch As Boolean = False
    Private _bNotExactSearch As Boolean = False
    Private _bOnlyUsers As Boolean = False
    Private _bOnlyGroup As Boolean = False
    Private _bShowExactAccount As Boolean = False
    Private _bExactAccount As Boolean = False
    Private _bNotExactAccount As Boolean = False
    Private _bAccountType As Boolean = False
    Private _bACLAllAccount As Boolean = False
    Private _bACLSelectAccount As Boolean = False
    Private _bUnKnownAccounts As Boolean = False
    Private _bDisabledAccounts As Boolean = False
    Private _bExpiredAccounts As Boolean = False

    Private _bAsyncCalled As Boolean

#Region "Public Property"

    ''' <summary>
    ''' Backed by m_strFilterExpression. It starts as String.Empty, not Nothing.
    ''' </summary>
    Public Property FilterConditions() As String
        Get
            Return m_strFilterExpression
        End Get
        Set(ByVal value As String)
            m_strFilterExpression = value
        End Set
    End Property

    Public Property IsBasic() As Boolean
        Get
            Return m_bIsBasic
        End Get
        Set(ByVal value As Boolean)
            m_bIsBasic = value
        End Set
    End Property

    Public Property IsAuditReport() As Boolean
        Get
            Return m_bIsAuditReport
        End Get
        Set(ByVal value As Boolean)
            m_bIsAuditReport = value
        End Set
    End Property

#Region "Get Set Username Password for Sharing"

    Public Property DomainUserNameList() As Object
        Get
            Return m_objDomainUserNameList
        End Get
        Set(ByVal value As Object)
            m_objDomainUserNameList = value
        End Set
    End Property

    Public Property DomainPasswordList() As Object
        Get
            Return m_objDomainPasswordList
        End Get
        Set(ByVal value As Object)
            m_objDomainPasswordList = value
        End Set
    End Property

    Public Property ServerUserNameList() As Object
        Get
            Return m_objServerUserNameList
        End Get
        Set(ByVal value As Object)
            m_objServerUserNameList = value
        End Set
    End Property

    Public Property ServerPasswordList() As Object
        Get
            Return m_objServerPasswordList
        End Get
        Set(ByVal value As Object)
            m_objServerPasswordList = value
        End Set
    End Property


#End Region 'Get Set Username Password for Sharing

    Public Property IncludeSID() As Boolean
        Get
            Return m_bIncludeSID
        End Get
        Set(ByVal value As Boolean)
            m_bIncludeSID = value
        End Set
    End Property


    Public Property IncludeMembership() As Boolean
        Get
            Return m_bIncludeMembership
        End Get
        Set(ByVal value As Boolean)
            m_bIncludeMembership = value
        End Set
    End Property


    Public Property IncludeMember() As Boolean
        Get
            Return m_bIncludeMember
        End Get
        Set(ByVal value As Boolean)
            m_bIncludeMember = value
        End Set
    End Property

    ''' <summary>
    ''' Backed by m_bIncludeOwner. The field name leaves out "files".
    ''' </summary>
    Public Property IncludefilesOwner() As Boolean
        Get
            Return m_bIncludeOwner
        End Get
        Set(ByVal value As Boolean)
            m_bIncludeOwner = value
        End Set
    End Property


    Public Property ACEType() As String
        Get
            Return m_strACEType
        End Get
        Set(ByVal value As String)
            m_strACEType = value
        End Set
    End Property

    Public Property ExcludeInheritance() As Boolean
        Get
            Return m_bExcludeInheritance
        End Get
        Set(ByVal value As Boolean)
            m_bExcludeInheritance = value
        End Set
    End Property

    ''' <summary>
    ''' This property returns the Inheritance mode and allows users to set Inheritance mode
    ''' </summary>

    Public Property InheritanceMode() As Integer
        Get
            ' Starts at 0 and takes any Integer, because the setter does no range check.
            Return _intInheritanceMode
        End Get
        Set(ByVal value As Integer)
            _intInheritanceMode = value
        End Set
    End Property

    ''' <summary>
    ''' This property returns the list of commonly selected permissions by the user and allows
    ''' also to the user to set list of permissions.
    ''' </summary>

    Public Property CommonPermissions() As List(Of String)
        Get
            ' The getter returns the stored List itself, not a copy. Adding to the returned list
            ' changes this object's selection.
            Return _objCommonPermissions
        End Get
        Set(ByVal value As List(Of String))
            _objCommonPermissions = value
        End Set
    End Property

    ''' <summary>
    ''' This property stores the selected accounts list and also sets the accounts list
    ''' </summary>

    Public Property SelectedAccounts() As List(Of String)
        Get
            ' Backed by _objFilteredAccounts. The setter keeps the caller's List reference, so
            ' later changes the caller makes to that list show up here.
            Return _objFilteredAccounts
        End Get
        Set(ByVal value As List(Of String))
            _objFilteredAccounts = value
        End Set
    End Property

    ''' <summary>
    ''' This property returns the flag to indicate whether hide identical permission is set or not.
    ''' </summary>

    Public Property HideIdenticalPermissions() As Boolean
        Get
            Return m_bHideIdenticalPermissions
        End Get
        Set(ByVal value As Boolean)
            m_bHideIdenticalPermissions = value
        End Set
    End Property

    ''' <summary>
    ''' This property returns the flag to indicate whether Exact file permission is set or not.
    ''' </summary>

    Public Property ExactPermissions() As Boolean
        Get
            ' Backed by m_bExactFilePermissions.
            Return m_bExactFilePermissions
        End Get
        Set(ByVal value As Boolean)
            m_bExactFilePermissions = value
        End Set
    End Property

    ''' <summary>
    ''' This property returns the flag to indicate whether Include Files is set or not.
    ''' </summary>

    Public Property IncludeFiles() As Boolean
        Get
            Return m_bIncludeFiles
        End Get
        Set(ByVal value As Boolean)
            m_bIncludeFiles = value
        End Set
    End Property

    ''' <summary>
    ''' This shared report selection info will be used for loading the report.
    ''' </summary>

    Public Property SearchReportName() As String
        Get
            Return _strSearchReportName
        End Get
        Set(ByVal value As String)
            _strSearchReportName = value
        End Set
    End Property

    ''' <summary>
    ''' Exposed as String but stored in an Integer field, so every set is a String-to-Integer
    ''' conversion. Setting "7" reads back as "7", and a fresh instance reads "0". A value that is
    ''' not numeric throws InvalidCastException on set.
    ''' </summary>
    Public Property ServerCounter() As String
        Get
            Return _intServerCounter
        End Get
        Set(ByVal value As String)
            _intServerCounter = value
        End Set
    End Property
    Private _intServerCounter As Integer

    ''' <summary>
    ''' Same String-over-Integer storage as ServerCounter. Setting "12" stores 12 and reads back
    ''' "12".
    ''' </summary>
    Public Property DomainCounter() As String
        Get
            Return _intDomainCounter
        End Get
        Set(ByVal value As String)
            _intDomainCounter = value
        End Set
    End Property
    Private _intDomainCounter As Integer

    ''' <summary>
    ''' Same String-over-Integer storage as ServerCounter. Text that is not a number, such as "abc",
    ''' throws on set instead of being kept.
    ''' </summary>
    Public Property SharedFolderCounter() As String
        Get
            Return _intSharedFolderCounter
        End Get
        Set(ByVal value As String)
            _intSharedFolderCounter = value
        End Set
    End Property
    Private _intSharedFolderCounter As Integer

    ''' <summary>
    ''' This returns the report name.
    ''' </summary>

    Public Property ReportName() As String
        Get
            Return _strReportName
        End Get
        Set(ByVal value As String)
            _strReportName = value
        End Set
    End Property

    ''' <summary>
    ''' This returns the report key.
    ''' </summary>

    Public Property ReportKey() As String
        Get
            Return _strReportKey
        End Get
        Set(ByVal value As String)
            _strReportKey = value
        End Set
    End Property

    ''' <summary>
    ''' This returns the report Description.
    ''' </summary>

    Public Property ReportDescription() As String
        Get
            Return _strReportDescription
        End Get
        Set(ByVal value As String)
            _strReportDescription = value
        End Set
    End Property

    ''' <summary>
    ''' This returns the report Category.
    ''' </summary>

    Public Property ReportCategory() As String
        Get
            Return _strReportCategory
        End Get
        Set(ByVal value As String)
            _strReportCategory = value
        End Set
    End Property

    ''' <summary>
    ''' This returns the flag whether Groups option is required in the selections window or not.
    ''' </summary>

    Public Property GroupsRequired() As Boolean
        Get
            Return _bGroupsRequired
        End Get
        Set(ByVal value As Boolean)
            _bGroupsRequired = value
        End Set
    End Property

    ''' <summary>
    ''' This property returns the Domain List and also used to set the domain list.
    ''' </summary>

    Public Property DomainList() As Object
        Get
            Return _objDomainList
        End Get
        Set(ByVal value As Object)
            _objDomainList = value
        End Set
    End Property

    ''' <summary>
    ''' This property returns the list of shared folders and also used to set the shared folders selected in the selections window
    ''' </summary>

    Public Property SharedFolderList() As Object
        Get
            ' The setter stores whatever object is passed, and the getter hands back that same
            ' object.
            Return _objSharedFolderList
        End Get
        Set(ByVal value As Object)
            _objSharedFolderList = value
        End Set
    End Property

    ''' <summary>
    ''' This property returns the list of enumerated shared folders and also used to set the enumerated shared folders 
    ''' selected in the selections window
    ''' </summary>

    Public Property EnumeratedSharedFolderList() As Object
        Get
            Return _objEnumeratedSharedFolderList
        End Get
        Set(ByVal value As Object)
            _objEnumeratedSharedFolderList = value
        End Set
    End Property


    Public Property ServerList() As Object
        Get
            Return _objServerList
        End Get
        Set(ByVal value As Object)
            _objServerList = value
        End Set
    End Property

    ''' <summary>
    ''' This property returns the list of groups and also used to set the Groups selected in the selections window
    ''' </summary>

    Public Property GroupsList() As Object
        Get
            Return _objGroupsList
        End Get
        Set(ByVal value As Object)
            _objGroupsList = value
        End Set
    End Property

    ''' <summary>
    ''' This flag informs whether selection of loading reports is cancelled or not.
    ''' </summary>

    Public Property IsDialogCancelled() As Boolean
        Get
            ' A new instance reads False here, so it counts as not cancelled until something sets
            ' this flag.
            Return _bIsDialogCancelled
        End Get
        Set(ByVal value As Boolean)
            _bIsDialogCancelled = value
        End Set
    End Property

    ''' <summary>
    ''' This returns the flag whether permission report is selected in the selection window or not.
    ''' </summary>

    Public Property IspermissionReport() As Boolean
        Get
            Return _bIsPermissionReport
        End Get
        Set(ByVal value As Boolean)
            _bIsPermissionReport = value
        End Set
    End Property

    ''' <summary>
    ''' This flag informs whether searching method in the selection window is selected or not.
    ''' </summary>

    Public Property IsSearchReport() As Boolean
        Get
            Return _bIsSearchReport
        End Get
        Set(ByVal value As Boolean)
            _bIsSearchReport = value
        End Set
    End Property


    ''' <summary>
    ''' This property returns the selected Ace Types and also used to set the Ace Types listed in the selections window
    ''' </summary>

    Public Property SelectedAceTypes() As List(Of String)
        Get
            ' The setter keeps the reference passed in, so two selection objects given the same
            ' List share it.
            Return _objSelectedAceTypes
        End Get
        Set(ByVal value As List(Of String))
            _objSelectedAceTypes = value
        End Set
    End Property

    ''' <summary>
    ''' This property returns list of basic permissions and also used to set the list of basic permissions in the selections window.
    ''' </summary>

    Public Property BasicPermissions() As List(Of String)
        Get
            Return _objBasicPermisssions
        End Get
        Set(ByVal value As List(Of String))
            _objBasicPermisssions = value
        End Set
    End Property

    ''' <summary>
    ''' This property returns the Advanced permissions listed in the selections window and also used to set the 
    ''' advanced permissions in the selections window.
    ''' </summary>

    Public Property AdvancedPermissions() As List(Of String)
        Get
            Return _objAdvancedPermissions
        End Get
        Set(ByVal value As List(Of String))
            _objAdvancedPermissions = value
        End Set
    End Property

#Region "Search Files Recursively"

    Public Property SearchStartStringlist() As List(Of String)
        Get
            ' The start and end lists are independent fields. Nothing here keeps their counts
            ' equal or their entries paired.
            Return m_objStartStringList
        End Get
        Set(ByVal value As List(Of String))
            m_objStartStringList = value
        End Set
    End Property

    Public Property SearchEndStringlist() As List(Of String)
        Get
            Return m_objEndStringList
        End Get
        Set(ByVal value As List(Of String))
            m_objEndStringList = value
        End Set
    End Property

    Public Property CustomFields() As String
        Get
            Return m_strCustomFields
        End Get
        Set(ByVal value As String)
            m_strCustomFields = value
        End Set
    End Property

#End Region 'Search Files Recursively

    Public Property IsVulnerabilitiesReport() As Boolean
        Get
            Return _bIsVulnerabilitiesReport
        End Get
        Set(ByVal value As Boolean)
            _bIsVulnerabilitiesReport = value
        End Set
    End Property

#Region "NTFS Accounts"

    ''' <summary>
    ''' Backed by _bExactSearch. Exact and NotExact are separate flags, and nothing here stops both
    ''' from being True or both False.
    ''' </summary>
    Public Property Exact() As Boolean
        Get
            Return _bExactSearch
        End Get
        Set(ByVal value As Boolean)
            _bExactSearch = value
        End Set
    End Property

    Public Property NotExact() As Boolean
        Get
            Return _bNotExactSearch
        End Get
        Set(ByVal value As Boolean)
            _bNotExactSearch = value
        End Set
    End Property

    ''' <summary>
    ''' OnlyUsers and OnlyGroup are stored independently. Setting one does not clear the other.
    ''' </summary>
    Public Property OnlyUsers() As Boolean
        Get
            Return _bOnlyUsers
        End Get
        Set(ByVal value As Boolean)
            _bOnlyUsers = value
        End Set
    End Property

    Public Property OnlyGroup() As Boolean
        Get
            Return _bOnlyGroup
        End Get
        Set(ByVal value As Boolean)
            _bOnlyGroup = value
        End Set
    End Property

    ''' <summary>
    ''' ShowExactAccount, ExactAccount and NotExactAccount each keep their own value. No setter
    ''' changes another flag.
    ''' </summary>
    Public Property ShowExactAccount() As Boolean
        Get
            Return _bShowExactAccount
        End Get
        Set(ByVal value As Boolean)
            _bShowExactAccount = value
        End Set
    End Property

    Public Property ExactAccount() As Boolean
        Get
            Return _bExactAccount
        End Get
        Set(ByVal value As Boolean)
            _bExactAccount = value
        End Set
    End Property

    Public Property NotExactAccount() As Boolean
        Get
            Return _bNotExactAccount
        End Get
        Set(ByVal value As Boolean)
            _bNotExactAccount = value
        End Set
    End Property


    Public Property AccountType() As Boolean
        Get
            Return _bAccountType
        End Get
        Set(ByVal value As Boolean)
            _bAccountType = value
        End Set
    End Property

    ''' <summary>
    ''' ACLAllAccount and ACLSelectAccount are separate flags, and this class does not keep them
    ''' exclusive.
    ''' </summary>
    Public Property ACLAllAccount() As Boolean
        Get
            Return _bACLAllAccount
        End Get
        Set(ByVal value As Boolean)
            _bACLAllAccount = value
        End Set
    End Property

    Public Property ACLSelectAccount() As Boolean
        Get
            Return _bACLSelectAccount
        End Get
        Set(ByVal value As Boolean)
            _bACLSelectAccount = value
        End Set
    End Property

    ''' <summary>
    ''' Backed by _bUnKnownAccounts. It defaults to False like the other account filters.
    ''' </summary>
    Public Property UnknownAccounts() As Boolean
        Get
            Return _bUnKnownAccounts
        End Get
        Set(ByVal value As Boolean)
            _bUnKnownAccounts = value
        End Set
    End Property

    Public Property DisabledAccounts() As Boolean
        Get
            Return _bDisabledAccounts
        End Get
        Set(ByVal value As Boolean)
            _bDisabledAccounts = value
        End Set
    End Property

    Public Property ExpiredAccounts() As Boolean
        Get
            Return _bExpiredAccounts
        End Get
        Set(ByVal value As Boolean)
            _bExpiredAccounts = value
        End Set
    End Property

#End Region 'NTFS Accounts

    Public Property IsAsyncNeeded() As Boolean
        Get
            ' Backed by _bAsyncCalled and defaults to False.
            Return _bAsyncCalled
        End Get
        Set(ByVal value As Boolean)
            _bAsyncCalled = value
        End Set
    End Property

#End Region

End Class
End Namespace
