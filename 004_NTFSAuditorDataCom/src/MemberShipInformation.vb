' Holds one permission entry's details as strings, such as SID, inheritance, access type, account
' type, rights and scope. It also records the server, folder and share the entry belongs to, an
' IncludegroupMembership flag and an mGlob object type.
Imports NTFSSecurityManagementSuiteCommon.mGlob

Public Class MemberShipInformation

    Public Property strSidValue As String

    Public Property strIsInherited As String

    Public Property strAccessType As String

    Public Property strAccountType As String

    Public Property strObjectSIDValue As String

    Public Property strPermission As String

    Public Property strApplyTo As String

    Public Property ServerName As String

    Public Property strFolderPath As String

    Public Property strFolderName As String

    Public Property strShareName As String

    Public Property IncludegroupMembership As Boolean

    Public Property objType As [ObjectType]
End Class
