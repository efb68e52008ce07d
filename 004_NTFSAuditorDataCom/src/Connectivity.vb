' Declares the Win32 network-connection interface from Mpr.dll: the NETRESOURCE layout, enums for
' its scope, type, display-type and usage fields, the ANSI entry points for adding a connection,
' and the flag and error-code constants those calls use. Nothing here holds state. Callers fill a
' NETRESOURCE, pass it by reference with flags, and compare the integer result with the error
' constants.
Imports System.Runtime.InteropServices.Marshal

Public Class Connectivity
    ''' <summary>
    ''' Field order must match the native NETRESOURCE structure, since VB lays structure members out
    ''' in declaration order; the strings reach native code as ANSI pointers because the declares
    ''' below are Ansi.
    ''' </summary>
    Public Structure NETRESOURCE
        Public dwScope As Int32
        Public dwType As Int32
        Public dwDisplayType As Int32
        Public dwUsage As Int32
        Public lpLocalName As String
        Public lpRemoteName As String
        Public lpComment As String
        Public lpProvider As String
    End Structure
    Public Enum NETRESOURCEScope As Integer
        RESOURCE_CONNECTED = &H1
        RESOURCE_GLOBALNET = &H2
        RESOURCE_REMEMBERED = &H3
    End Enum
    Public Enum NETRESOURCEType As Integer
        RESOURCETYPE_ANY = &H0
        RESOURCETYPE_DISK = &H1
        RESOURCETYPE_PRINT = &H2
    End Enum
    Public Enum NETRESOURCEDisplayType As Integer
        RESOURCEDISPLAYTYPE_GENERIC = &H0
        RESOURCEDISPLAYTYPE_DOMAIN = &H1
        RESOURCEDISPLAYTYPE_SERVER = &H2
        RESOURCEDISPLAYTYPE_SHARE = &H3
    End Enum
    Public Enum NETRESOURCEUsage As Integer
        RESOURCEUSAGE_CONNECTABLE = &H1
        RESOURCEUSAGE_CONTAINER = &H2
    End Enum


    ''' <summary>
    ''' Both declares bind the ANSI (A) exports explicitly, so the resource strings, password and
    ''' user name are converted to ANSI before the call.
    ''' </summary>
    Public Declare Ansi Function WNetAddConnection2 Lib "Mpr.dll" Alias "WNetAddConnection2A" (ByRef lpNetResource As NETRESOURCE, ByVal lpPassword As String, ByVal lpUserName As String, ByVal dwFlags As Integer) As Integer
    Public Declare Ansi Function WNetAddConnection3 Lib "Mpr.dll" Alias "WNetAddConnection3A" (ByVal hwndOwner As Integer, ByRef lpNetResource As NETRESOURCE, ByVal lpPassword As String, ByVal lpUserName As String, ByVal dwFlags As Integer) As Integer
    ''' <summary>
    ''' These are bit flags and can be combined with Or; CONNECT_INTERACTIVE lets the system show a
    ''' dialog to the user.
    ''' </summary>
    Public Const CONNECT_UPDATE_PROFILE = &H1
    Public Const CONNECT_INTERACTIVE = &H8

    ''' <summary>
    ''' Return codes of the calls above: zero means success, and any other value is a Win32 error
    ''' code such as the ones listed here.
    ''' </summary>
    Public Const NO_ERROR = 0
    Public Const ERROR_BAD_DEV_TYPE = 66
    Public Const ERROR_BAD_NET_NAME = 67
    Public Const ERROR_INVALID_PASSWORD = 86
    Public Const ERROR_ALREADY_ASSIGNED = 85
    Public Const ERROR_BAD_DEVICE = 1200
    Public Const ERROR_BAD_PROFILE = 1206
    Public Const ERROR_BAD_PROVIDER = 1204
    Public Const ERROR_BUSY = 170
    Public Const ERROR_CANCELLED = 1223
    Public Const ERROR_CANNOT_OPEN_PROFILE = 1205
    Public Const ERROR_DEVICE_ALREADY_REMEMBERED = 1202
    Public Const ERROR_EXTENDED_ERROR = 1208
    Public Const ERROR_NO_NET_OR_BAD_PATH = 1203
    Public Const ERROR_ACCESS_DENIED = 5
    Public Const ERROR_ALREADY_CONNECTED = &H4C3
    Dim pi As Long

End Class
