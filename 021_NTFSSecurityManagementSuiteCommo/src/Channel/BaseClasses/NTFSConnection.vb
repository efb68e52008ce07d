Imports NTFSSecurityManagementSuiteCommon.Channel.BaseClasses
Imports System.Xml.Serialization

Namespace Channel.BaseClasses
    ''' <summary>
    ''' Abstract Base Class which
    ''' serves as the foundation for NTFS Specific Connection
    ''' Classes
    ''' </summary>
    ''' <remarks></remarks>
    Public MustInherit Class NTFSConnection : Implements INTFSConnection
        ''' <summary>
        ''' None of the setters validate, so empty or Nothing values are stored as given.
        ''' </summary>
        Private _domainname As String
        Private _hostname As String
        Private _username As String
        Private _password As String
        Private _EventQuery As String

#Region "Constructors"
        ''' <summary>
        ''' Public parameterless constructor for XmlSerializer. All fields start as Nothing here,
        ''' EventQuery included.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' EventQuery defaults to "", unlike the parameterless constructor, which leaves it
        ''' Nothing.
        ''' </summary>
        Public Sub New(ByVal HostName As String, ByVal DomainName As String, ByVal UserName As String, ByVal Password As String, Optional ByVal EventQuery As String = "")
            _hostname = HostName
            _domainname = DomainName
            _username = UserName
            _password = Password
            _EventQuery = EventQuery
        End Sub
#End Region

#Region "Properties"
        ''' <summary>
        ''' Gets or Sets the DomainName Value
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property DomainName() As String Implements INTFSConnection.DomainName

            Get
                Return _domainname
            End Get
            Set(ByVal value As String)
                _domainname = value
            End Set
        End Property
        ''' <summary>
        ''' Gets or Sets the Name of the Machine on which
        ''' the Query has to be executed
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property HostName() As String Implements INTFSConnection.HostName

            Get
                Return _hostname
            End Get
            Set(ByVal value As String)
                _hostname = value
            End Set
        End Property
        ''' <summary>
        ''' Gets or Sets the password which
        ''' will be used to establish the connection
        ''' using impersonation and other techniques
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <XmlIgnore()>
        Public Property Password() As String Implements INTFSConnection.Password
            Get
                ' XmlIgnore keeps the password out of serialized XML; after deserialization it is
                ' Nothing and must be set again.
                Return _password
            End Get
            Set(ByVal value As String)
                _password = value
            End Set
        End Property
        ''' <summary>
        ''' Gets or Sets the UserName which
        ''' will be used to establish the connection
        ''' using impersonation and other techniques
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property UserName() As String Implements INTFSConnection.UserName
            Get
                Return _username
            End Get
            Set(ByVal value As String)
                _username = value
            End Set
        End Property

        ''' <summary>
        '''     Gets or sets the query to be used as a filter for the events to be retrieved.
        ''' </summary>

        Public Property EventQuery As String Implements INTFSConnection.EventQuery
            Get
                Return _EventQuery
            End Get
            Set(value As String)
                _EventQuery = value
            End Set
        End Property
#End Region

    End Class
End Namespace
