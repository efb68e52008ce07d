' Holds a domain selection as plain get/set properties: DomainName, HostName, UserName, AuthInfo,
' DCNameInputOption, and flags for cancel, logon context and saved credentials. The constructor
' calls Initialize, so a new instance has no domain name and is not cancelled.
Namespace NtfsSecurityReports
Friend Class Domain

#Region "Declarations"
    Private msDomainName As String
    Private mbDialogCanceled As Boolean
    Private msHostName As String
    Private msUserName As String
    Private msAuthInfo As String
    Private mnDCNameInputOption As NTFSSecurityManagementSuiteCommon.Channel.DomainControllerNameInputOptionEnum
    Private mbOption As Boolean
    Private mbLogonContext As Boolean
    Private mbCredentialSaved As Boolean
#End Region

#Region "Properties"
    Public Property DomainName() As String
        Get
            Return msDomainName
        End Get
        Set(ByVal Value As String)
            msDomainName = Value
        End Set
    End Property
    ''' <summary>
    ''' Starts False and changes here only through this setter or Initialize.
    ''' </summary>
    Public Property IsDialogCanceled() As Boolean
        Get
            Return mbDialogCanceled
        End Get
        Set(ByVal Value As Boolean)
            mbDialogCanceled = Value
        End Set
    End Property
    Public Property HostName() As String
        Get
            Return msHostName
        End Get
        Set(ByVal Value As String)
            msHostName = Value
        End Set
    End Property
    Public Property UserName() As String
        Get
            Return msUserName
        End Get
        Set(ByVal Value As String)
            msUserName = Value
        End Set
    End Property
    Public Property AuthInfo() As String
        Get
            Return msAuthInfo
        End Get
        Set(ByVal Value As String)
            msAuthInfo = Value
        End Set
    End Property
    Public Property DCNameInputOption() As NTFSSecurityManagementSuiteCommon.Channel.DomainControllerNameInputOptionEnum
        Get
            Return mnDCNameInputOption
        End Get
        Set(ByVal value As NTFSSecurityManagementSuiteCommon.Channel.DomainControllerNameInputOptionEnum)
            mnDCNameInputOption = value
        End Set
    End Property
    Public Property IsCredentialSaved() As Boolean
        Get
            Return mbCredentialSaved
        End Get
        Set(ByVal Value As Boolean)
            mbCredentialSaved = Value
        End Set
    End Property
    Public Property IsLogonContext() As Boolean
        Get
            Return mbLogonContext
        End Get
        Set(ByVal Value As Boolean)
            mbLogonContext = Value
        End Set
    End Property

#End Region

#Region "Procedures"
    ''' <summary>
    ''' Clears only the domain name and the cancel flag; HostName, UserName, AuthInfo,
    ''' DCNameInputOption and the logon and credential flags keep whatever was last set, so calling
    ''' it again on the same instance resets the selection but not those values.
    ''' </summary>
    Public Sub Initialize()
        msDomainName = Nothing
        mbDialogCanceled = False
    End Sub

#End Region

#Region "Constructor"
    'Domain object
    Public Sub New()
        MyBase.New()
        'Reset the domain selection
        Initialize()
    End Sub

#End Region

End Class
End Namespace
