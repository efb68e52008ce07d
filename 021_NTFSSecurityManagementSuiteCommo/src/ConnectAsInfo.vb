Imports NTFSSecurityManagementSuiteCommon.ConnectionManager

''' <summary>
''' COM clients create this class by this ProgID. Changing the string breaks them.
''' </summary>
<System.Runtime.InteropServices.ProgIdAttribute("ConnectAsInfo_NET.ConnectAsInfo")> _
Public Class ConnectAsInfo

#Region "Private Variables"
'=========================================================================
'API:         ConnectAsInfo
'
'Summary:     Implements private variables for the properties of the 
'             ConnectAsInfo object.
'=========================================================================
Private pvtConnectionStatus As ConMGRConnectionStatusEnum
'=========================================================================
Private pvt_varDomain As String
'=========================================================================
Private pvt_varHost As String
'=========================================================================
Private pvtUser As String
'=========================================================================
Private pvtPassword As String
'=========================================================================
Private pvtLoginCanceled As Boolean
'=========================================================================
Private pvtConnectionID As String
'=========================================================================
Private pvtLastError As Integer
'=========================================================================
Private pvtLastErrorDesc As String
'=========================================================================
#End Region

#Region "Property Set/Get Procedures"
'=========================================================================
'API:         Class_ConMGRPropertyEnum
'
'Summary:     Implements the property set/get procedures for the properties 
'             of the ConnectAsInfo object.
'=========================================================================
Private Property LastConnectErrorDesc() As String
    '=====================================================================
    '     This string is the description text of the most recent 
    '     connection error which occured.
    '=====================================================================
    Get
        ' Reading the description clears it. A second read returns Nothing until a new error
        ' is stored.
        LastConnectErrorDesc = pvtLastErrorDesc
        pvtLastErrorDesc = Nothing
    End Get

    Set(ByVal Value As String)
        pvtLastErrorDesc = Value
    End Set
End Property

Private Property LastConnectError() As Integer
    Get
        ' Reading the error code resets it to 0, so each error is reported to one reader only.
        LastConnectError = pvtLastError
        pvtLastError = 0
    End Get

    Set(ByVal Value As Integer)
        pvtLastError = Value
    End Set
End Property

Private Property LoginCanceled() As Boolean
    '=====================================================================
    '     T -> The login attempt was canceled by the user
    '     F -> The login attempt was not canceled by the user
    '=====================================================================
    Get
        LoginCanceled = pvtLoginCanceled
    End Get

    Set(ByVal Value As Boolean)
        pvtLoginCanceled = Value
    End Set
End Property

''' <summary>
''' All values are private. Outside code reaches them only through GetInfo and SetInfo, keyed by
''' ConMGRPropertyEnum.
''' </summary>
Private Property DomainName() As String
    Get
        DomainName = pvt_varDomain
    End Get

    Set(ByVal Value As String)
        pvt_varDomain = Value
    End Set
End Property

Private Property HostName() As String
    Get
        HostName = pvt_varHost
    End Get

    Set(ByVal Value As String)
        pvt_varHost = Value
    End Set
End Property

Private Property UserName() As String
    Get
        UserName = pvtUser
    End Get

    Set(ByVal Value As String)
        pvtUser = Value
    End Set
End Property

Private Property Password() As String
    Get
        Password = pvtPassword
    End Get

    Set(ByVal Value As String)
        pvtPassword = Value
    End Set
End Property

Private Property ConnectionStatus() As ConMGRConnectionStatusEnum
    '=====================================================================
    '     A status code indicating the status of the connection
    '=====================================================================
    Get
        ConnectionStatus = pvtConnectionStatus
    End Get

    Set(ByVal Value As ConMGRConnectionStatusEnum)
        pvtConnectionStatus = Value
    End Set
End Property

Private Property ConnectionID() As String
    '=====================================================================
    '     This string stores the ConnectionID for this connection.
    '=====================================================================
    Get
        ConnectionID = pvtConnectionID
    End Get

    Set(ByVal Value As String)
        pvtConnectionID = Value
    End Set
End Property
'=========================================================================

#End Region

#Region "GetInfo and SetInfo Methods"
''' <summary>
''' Returns Nothing for a property name not listed below. PropertyName is ByRef but is never
''' reassigned.
''' </summary>
Public Function GetInfo(ByRef PropertyName As mVariables.ConMGRPropertyEnum) As Object
    '=========================================================================
    'API:         GetInfo
    '
    'Summary:     This gets Info from the ConnectAsInfo object given the passed
    '             propertyname.
    '=========================================================================
    'Logic:       1. Given the proptery name return the respective info.
    '=========================================================================
    'Parameters:  PropertyName -> Index for the required info.
    '=========================================================================
    'Returns:     Returns the property value infor for the specifed. 
    '             property name.
    '=========================================================================
    Dim vGetInfo As Object
    '=========================================================================
    vGetInfo = Nothing
    '=========================================================================
    'Based on PropertyName, cast requested property value Get Info
    '=========================================================================
    Select Case PropertyName
        Case mVariables.ConMGRPropertyEnum.ConMgrPropertyDomainName
            vGetInfo = DomainName
        Case mVariables.ConMGRPropertyEnum.ConMgrPropertyHostName
            vGetInfo = HostName
        Case mVariables.ConMGRPropertyEnum.ConMgrPropertyUserName
            vGetInfo = UserName
        Case mVariables.ConMGRPropertyEnum.ConMgrPropertyPassword
            vGetInfo = Password
        Case mVariables.ConMGRPropertyEnum.ConMgrPropertyConnectionStatus
            vGetInfo = ConnectionStatus
        Case mVariables.ConMGRPropertyEnum.ConMgrPropertyLoginCanceled
            vGetInfo = LoginCanceled
        Case mVariables.ConMGRPropertyEnum.ConMgrPropertyConnectionID
            vGetInfo = ConnectionID
        Case mVariables.ConMGRPropertyEnum.ConMgrPropertyLastConnectionError
            ' Fetching the last error here consumes it. See LastConnectError.
            vGetInfo = LastConnectError
        Case mVariables.ConMGRPropertyEnum.ConMgrPropertyLastConnectionErrorDesc
            ' Fetching the description here also clears it.
            vGetInfo = LastConnectErrorDesc
    End Select
    '=========================================================================
    'Return requested property value
    '=========================================================================
    GetInfo = vGetInfo
    '=========================================================================
End Function

''' <summary>
''' Values arrive as Object and are converted at run time to each property's type. A value that
''' cannot convert, such as text for LoginCanceled, throws InvalidCastException. Unknown
''' property names are ignored.
''' </summary>
Public Sub SetInfo(ByRef PropertyName As mVariables.ConMGRPropertyEnum, ByRef varPropValue As Object)
    '=========================================================================
    'API:         SetInfo
    '
    'Summary:     This sets Info from the ConnectAsInfo object given the passed
    '             propertyname.
    '=========================================================================
    'Logic:       1. Given the property name and value, set the propertyvalue.
    '=========================================================================
    'Parameters:  ByRef PropertyName -> Index for the required info
    '             ByRef varPropValue -> Values to set.
    '=========================================================================
    'Returns:     None
    '=========================================================================
    Select Case PropertyName
        Case mVariables.ConMGRPropertyEnum.ConMgrPropertyDomainName
            DomainName = varPropValue
        Case mVariables.ConMGRPropertyEnum.ConMgrPropertyHostName
            HostName = varPropValue
        Case mVariables.ConMGRPropertyEnum.ConMgrPropertyUserName
            UserName = varPropValue
        Case mVariables.ConMGRPropertyEnum.ConMgrPropertyPassword
            Password = varPropValue
        Case mVariables.ConMGRPropertyEnum.ConMgrPropertyConnectionStatus
            ' The Object is converted to ConMGRConnectionStatusEnum through its underlying
            ' number, so any integer is accepted, even one the enum does not name.
            ConnectionStatus = varPropValue
        Case mVariables.ConMGRPropertyEnum.ConMgrPropertyLoginCanceled
            LoginCanceled = varPropValue
        Case mVariables.ConMGRPropertyEnum.ConMgrPropertyConnectionID
            ConnectionID = varPropValue
        Case mVariables.ConMGRPropertyEnum.ConMgrPropertyLastConnectionError
            LastConnectError = varPropValue
        Case mVariables.ConMGRPropertyEnum.ConMgrPropertyLastConnectionErrorDesc
            LastConnectErrorDesc = varPropValue
    End Select
End Sub
#End Region

'=========================================================================
'API:         ConnectAsInfo
'
'Summary:     This private procedure, called whenever the object is created, 
'             initializes the private data variables to default values.
'=========================================================================
'Logic:       1. Initialize all private information to default values.
'=========================================================================
'Parameters:  None
'=========================================================================
'Returns:     None
'=========================================================================
Private Sub InitInfo()
    '=====================================================================
    'Starting state.
    '=====================================================================
    pvt_varDomain = Nothing
    pvt_varHost = Nothing
    pvtUser = Nothing
    pvtPassword = Nothing
    pvtLoginCanceled = False
    pvtConnectionID = Nothing
    ' Every new object starts as not connected. The last error and its description are not set
    ' here and keep their default values of 0 and Nothing.
    pvtConnectionStatus = ConMGRConnectionStatusEnum.ConMGRConnectionStatusNotConnected
    '=====================================================================
End Sub
'=========================================================================
Public Sub New()
    ' Resets all values to their starting state. COM creation by ProgID also runs this
    ' constructor.
    InitInfo()
End Sub
'=========================================================================

End Class
