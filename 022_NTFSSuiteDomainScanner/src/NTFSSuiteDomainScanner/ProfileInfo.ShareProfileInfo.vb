' Holds the settings of one share-scanning profile: its name, the modes it is opened in, the scan
' profile it is tied to, database and error-log paths, and a list of share/domain wrappers. The
' class only stores these values and never reads, checks or links them, so callers must set each
' one and decide what it means.
Imports System.Data.OleDb
Imports System.ServiceProcess
Imports Microsoft.Win32
Imports System.Text.ASCIIEncoding
Imports System.Security.Cryptography

Namespace NTFSSuiteDomainScanner
Public Class ShareProfileInfo
    ''' <summary>
    ''' The explicit values 0 to 2 let a Modes value convert to and from an Integer such as
    ''' OperationMode.
    ''' </summary>
    Enum Modes
        Create = 0
        Edit = 1
        Delete = 2
    End Enum

    ''' <summary>
    ''' The string fields start as empty strings, so reading them before they are set gives ""
    ''' rather than Nothing.
    ''' </summary>
    Private m_profileName As String = String.Empty
    ''' <summary>
    ''' This is a plain Integer, so it can hold any number, and nothing here keeps it to the Modes
    ''' values.
    ''' </summary>
    Private m_operationMode As Integer
    Private m_selectedScanProfileName As String = String.Empty
    Private m_databasePath As String = String.Empty
    Private m_mdbDatabasePath As String = String.Empty
    Private m_errorLogFile As String = String.Empty
    ''' <summary>
    ''' This stays Nothing until a caller assigns a list. The getter returns that same list object,
    ''' so any change made through it is seen by every holder.
    ''' </summary>
    Private m_shareDomWrapper As List(Of NTFSSecurityManagementSuiteCommon.ShareDomainWrapper)

    ''' <summary>
    ''' With no initializer, this starts at the enum's default of 0, which is Create.
    ''' </summary>
    Public Property ScanProfileMode() As Modes
    Public Property AppPath() As String = String.Empty
    Public Property ShareDomWrapper() As List(Of NTFSSecurityManagementSuiteCommon.ShareDomainWrapper)
        Get
            Return m_shareDomWrapper
        End Get
        Set(ByVal value As List(Of NTFSSecurityManagementSuiteCommon.ShareDomainWrapper))
            m_shareDomWrapper = value
        End Set
    End Property

    Public Property ErrorLogFile() As String
        Get
            Return m_errorLogFile
        End Get
        Set(ByVal value As String)
            m_errorLogFile = value
        End Set
    End Property

    Public Property ProfileName() As String
        Get
            Return m_profileName
        End Get
        Set(ByVal value As String)
            m_profileName = value
        End Set
    End Property

    Public Property OperationMode() As Integer
        Get
            Return m_operationMode
        End Get
        Set(ByVal value As Integer)
            m_operationMode = value
        End Set
    End Property

    Public Property SelectedScanProfileName() As String
        Get
            Return m_selectedScanProfileName
        End Get
        Set(ByVal value As String)
            m_selectedScanProfileName = value
        End Set
    End Property

    Public Property DatabasePath() As String
        Get
            Return m_databasePath
        End Get
        Set(ByVal value As String)
            m_databasePath = value
        End Set
    End Property

    Public Property MDBDatabasePath() As String
        Get
            Return m_mdbDatabasePath
        End Get
        Set(ByVal value As String)
            m_mdbDatabasePath = value
        End Set
    End Property

End Class

Public Class SupportInfo

End Class
End Namespace
