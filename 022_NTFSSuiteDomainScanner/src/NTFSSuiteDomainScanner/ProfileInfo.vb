' Holds one saved scan profile's name, profile type and unsaved-changes flag as plain properties;
' the ProgId attribute gives COM clients a name to create it by. No setter touches IsDirty, so
' callers must set it themselves when they change the name or type.
Namespace NTFSSuiteDomainScanner
<System.Runtime.InteropServices.ProgId("ProfileInfo_NET.ProfileInfo")> Public Class ProfileInfo

    Private strProfileName As String
    Private eProfileType As NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileTypeEnum
    Private lngHandle As Integer
    Private bolIsDirty As Boolean

    Public Property ProfileName() As String
        Get
            ProfileName = strProfileName
        End Get
        Set(ByVal Value As String)
            strProfileName = Value
        End Set
    End Property

    Public Property ProfileType() As NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileTypeEnum
        Get
            ProfileType = eProfileType
        End Get
        Set(ByVal Value As NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileTypeEnum)
            eProfileType = Value
        End Set
    End Property

    Public Property IsDirty() As Boolean
        Get
            IsDirty = bolIsDirty
        End Get
        Set(ByVal Value As Boolean)
            bolIsDirty = Value
        End Set
    End Property

End Class
End Namespace
