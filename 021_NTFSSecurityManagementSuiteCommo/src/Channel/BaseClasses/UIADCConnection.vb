Imports NTFSSecurityManagementSuiteCommon.Channel.BaseClasses

Namespace Channel.BaseClasses
    ''' <summary>
    ''' Type: Base Class
    ''' Inherits <seealso cref="NTFSSecurityManagementSuiteCommon.Channel.BaseClasses.NTFSConnection"/>
    ''' This Class variable serves the basic
    ''' functionality of AD Connection coupled with
    ''' the specific Domain Controller Selection
    ''' Option which is utmost important to find
    ''' the path for connecting to the Domain Controller.
    ''' This path is largely requisite to making both
    ''' UI level as well as AppDomain level Connections
    ''' </summary>
    ''' <remarks></remarks>
    Public Class UIADCConnection
        Inherits NTFSConnection
        Implements IDCInputOption

        ''' <summary>
        ''' Parameterless construction leaves this at the enum's zero value.
        ''' </summary>
        Private _dcinputoption As DomainControllerNameInputOptionEnum

#Region "Constructors"
        Public Sub New()
        End Sub
        Public Sub New(ByVal HostName As String, ByVal DomainName As String, ByVal UserName As String, ByVal Password As String, ByVal DCInputOption As DomainControllerNameInputOptionEnum)
            ' EventQuery is not forwarded, so it takes the base default of "".
            MyBase.New(HostName, DomainName, UserName, Password)
            _dcinputoption = DCInputOption
        End Sub
#End Region

#Region "Properties"

        ''' <summary>
        ''' Interface variable which
        ''' stands for Input options to get the Domain Controller (DC) name. In it possible cases enter the DC manually within the application or autogenerate the same
        ''' from some other classes.
        ''' <para>
        ''' Applicable for various windows services. Generally used to inform the services about the way to handle the
        ''' DC entry. 
        ''' </para>
        ''' </summary>
        ''' <remarks></remarks>
        Public Overridable Property DCInputOption As DomainControllerNameInputOptionEnum Implements IDCInputOption.DCInputOption
            Get
                ' Overridable. ListenerMissionSettings hides it with Overloads but forwards to
                ' this accessor, so both read this field.
                Return _dcinputoption
            End Get
            Set(value As DomainControllerNameInputOptionEnum)
                _dcinputoption = value
            End Set
        End Property
#End Region
    End Class
End Namespace
