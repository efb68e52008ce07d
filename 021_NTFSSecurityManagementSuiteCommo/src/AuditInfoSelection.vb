''' <summary>
''' Holds the choices for one audit report as plain read-write properties: report identity and text,
''' which outcomes to include, the shares, permissions and users to cover, matching and scope
''' options, and application and error-log paths. Strings start empty, flags start False and the
''' three lists start as empty lists, so a new instance returns no Nothing until a setter assigns
''' it. No property checks its value or relates it to another.
''' </summary>
Public Class AuditInfoSelection
    Private _ReportName As String = String.Empty
    Property ReportName() As String
        Get
            Return _ReportName
        End Get
        Set(ByVal value As String)
            _ReportName = value
        End Set
    End Property

    Private _ReportDescription As String = String.Empty
    Property ReportDescription() As String
        Get
            Return _ReportDescription
        End Get
        Set(ByVal value As String)
            _ReportDescription = value
        End Set
    End Property


    Private _IsSuccess As Boolean = False
    Property IsSuccess() As Boolean
        Get
            Return _IsSuccess
        End Get
        Set(ByVal value As Boolean)
            _IsSuccess = value
        End Set
    End Property

    Private _IsFailure As Boolean = False
    Property IsFailure() As Boolean
        Get
            Return _IsFailure
        End Get
        Set(ByVal value As Boolean)
            _IsFailure = value
        End Set
    End Property


    ''' <summary>
    ''' The setter keeps the given list reference, so later changes made by the caller to that list
    ''' show through this property, and assigning Nothing makes the getter return Nothing.
    ''' </summary>
    Private _ShareWrapper As New List(Of ShareFolderWrapper)
    Property ShareWrapper() As List(Of ShareFolderWrapper)
        Get
            Return _ShareWrapper
        End Get
        Set(ByVal value As List(Of ShareFolderWrapper))
            _ShareWrapper = value
        End Set
    End Property
    Private _Permissions As New List(Of String)
    Property Permissions() As List(Of String)
        Get
            Return _Permissions
        End Get
        Set(ByVal value As List(Of String))
            _Permissions = value
        End Set
    End Property
    Private _UserList As New List(Of String)
    Property UserList() As List(Of String)
        Get
            Return _UserList
        End Get
        Set(ByVal value As List(Of String))
            _UserList = value
        End Set
    End Property
    Private _AppPath As String = String.Empty
    Property AppPath() As String
        Get
            Return _AppPath
        End Get
        Set(ByVal value As String)
            _AppPath = value
        End Set
    End Property

    Private _ReportID As String = String.Empty
    Property ReportID() As String
        Get
            Return _ReportID
        End Get
        Set(ByVal value As String)
            _ReportID = value
        End Set
    End Property

    Private _IsExactPermissions As Boolean = False
    Property IsExactPermissions() As Boolean
        Get
            Return _IsExactPermissions
        End Get
        Set(ByVal value As Boolean)
            _IsExactPermissions = value
        End Set
    End Property
    Private _ErroLogFilePath As String = String.Empty
    Property ErroLogFilePath() As String
        Get
            Return _ErroLogFilePath
        End Get
        Set(ByVal value As String)
            _ErroLogFilePath = value
        End Set
    End Property
    ''' <summary>
    ''' Starts at 0 and accepts any Integer; no set of allowed values is enforced here.
    ''' </summary>
    Private _InheritanceMode As Integer
    Property InheritanceMode() As Integer
        Get
            Return _InheritanceMode
        End Get
        Set(ByVal value As Integer)
            _InheritanceMode = value
        End Set
    End Property
    Private _IncludeFiles As Boolean = False
    Property IncludeFiles() As Boolean
        Get
            Return _IncludeFiles
        End Get
        Set(ByVal value As Boolean)
            _IncludeFiles = value
        End Set
    End Property
    ''' <summary>
    ''' Unlike the other flags it has no explicit initializer, but as a Boolean field it still
    ''' starts False.
    ''' </summary>
    Private _IsAll As Boolean
    Property IsAll() As Boolean
        Get
            Return _IsAll
        End Get
        Set(ByVal value As Boolean)
            _IsAll = value
        End Set
    End Property
End Class

''' <summary>
''' Identifies one share by its name, domain and server plus a numeric level; the texts start empty
''' and the level starts at 0.
''' </summary>
Public Class ShareFolderWrapper
    Private _ShareName As String = String.Empty
    Property ShareName() As String
        Get
            Return _ShareName
        End Get
        Set(ByVal value As String)
            _ShareName = value
        End Set
    End Property
    Private _DomainName As String = String.Empty
    Property DomainName() As String
        Get
            Return _DomainName
        End Get
        Set(ByVal value As String)
            _DomainName = value
        End Set
    End Property
    Private _ServerName As String = String.Empty
    Property ServerName() As String
        Get
            Return _ServerName
        End Get
        Set(ByVal value As String)
            _ServerName = value
        End Set
    End Property
    ''' <summary>
    ''' The property is named ShareFolderLevel while its backing field is _ShareLevel, so outside
    ''' code reaches this value only as ShareFolderLevel.
    ''' </summary>
    Private _ShareLevel As Long
    Property ShareFolderLevel() As Long
        Get
            Return _ShareLevel
        End Get
        Set(ByVal value As Long)
            _ShareLevel = value
        End Set
    End Property
End Class
