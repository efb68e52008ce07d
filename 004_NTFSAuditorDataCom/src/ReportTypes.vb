Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports NTFSSecurityManagementSuiteCommon

''' <summary>
''' The folder the report pipelines hand from one Dataflow stage to the next: where it is, and
''' whether identical permissions are hidden. The pipelines name it ReportStruct, EligibleUsersData,
''' PowerSearchFolderItem and DmDetails as well (project imports).
''' </summary>
Public Class FolderPipeline
    Public Class FolderWorkItem
        Public Property ServerName As String
        Public Property FolderName As String
        Public Property DomainName As String
        Public Property blnHidePerm As Boolean
    End Class
End Class

''' <summary>
''' Shows the "Working" form while a built-in report is prepared: the collector (DataCollectorObject)
''' prepares the report once the form is up, and the form's cancel raises
''' onReportCollectionCanceled.
''' </summary>
Public Class ProcessingDialog
    Public Event onReportCollectionCanceled()

    Private WithEvents mfrmProgress As ProgressForm
    Private mblnShown As Boolean

    Public Property DataCollectorObject As Object
    Public Property CancelButtonEnabled As Boolean = True

    Public Property ProgressDialog As Object
        Get
            Return mfrmProgress
        End Get
        Set(ByVal Value As Object)
            mfrmProgress = Value
        End Set
    End Property

    Public Sub ShowDialog()
        If mfrmProgress Is Nothing Then Exit Sub
        mblnShown = True
        mfrmProgress.ShowDialog()
    End Sub

    Public Sub CloseDialog()
        If mfrmProgress IsNot Nothing AndAlso mblnShown Then
            mblnShown = False
            mfrmProgress.Close()
        End If
    End Sub

    Public Sub SetReportDescription(ByVal strDescription As String)
        If mfrmProgress IsNot Nothing Then mfrmProgress.lblDescription.Text = strDescription
    End Sub

    Public Sub ShowProgressBar(ByVal blnShow As Boolean)
        If mfrmProgress IsNot Nothing Then mfrmProgress.prgProgress.Visible = blnShow
    End Sub

    Public Sub ShowCancelButton(ByVal blnShow As Boolean)
        If mfrmProgress IsNot Nothing Then mfrmProgress.btnCancel.Visible = blnShow
    End Sub

    Public Sub EnableCancelButton(ByVal blnEnable As Boolean)
        CancelButtonEnabled = blnEnable
        If mfrmProgress IsNot Nothing Then mfrmProgress.btnCancel.Enabled = blnEnable
    End Sub

    Private Sub mfrmProgress_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles mfrmProgress.Shown
        If DataCollectorObject IsNot Nothing Then DataCollectorObject.PrepareReport()
    End Sub

    Private Sub mfrmProgress_CancelClicked() Handles mfrmProgress.CancelClicked
        RaiseEvent onReportCollectionCanceled()
    End Sub
End Class

''' <summary>The "Working" form: a description, a progress bar and a cancel button.</summary>
Public Class ProgressForm
    Inherits Form

    Public Event CancelClicked()
    Friend ReadOnly lblDescription As New Label With {.Dock = DockStyle.Top, .Height = 40}
    Friend ReadOnly prgProgress As New ProgressBar With {.Dock = DockStyle.Top}
    Friend WithEvents btnCancel As New Button With {.Text = "Cancel", .Dock = DockStyle.Bottom}

    Public Sub New()
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.ClientSize = New Drawing.Size(360, 110)
        Me.Controls.Add(btnCancel)
        Me.Controls.Add(prgProgress)
        Me.Controls.Add(lblDescription)
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        RaiseEvent CancelClicked()
    End Sub
End Class

''' <summary>Flags of DsGetDcName (dsgetdc.h).</summary>
<Flags>
Public Enum DsGetDcNameFlags As Integer
    DS_FORCE_REDISCOVERY = &H1
    DS_DIRECTORY_SERVICE_REQUIRED = &H10
    DS_DIRECTORY_SERVICE_PREFERRED = &H20
    DS_GC_SERVER_REQUIRED = &H40
    DS_PDC_REQUIRED = &H80
    DS_BACKGROUND_ONLY = &H100
    DS_IP_REQUIRED = &H200
    DS_KDC_REQUIRED = &H400
    DS_TIMESERV_REQUIRED = &H800
    DS_WRITABLE_REQUIRED = &H1000
    DS_GOOD_TIMESERV_PREFERRED = &H2000
    DS_AVOID_SELF = &H4000
    DS_ONLY_LDAP_NEEDED = &H8000
    DS_IS_FLAT_NAME = &H10000
    DS_IS_DNS_NAME = &H20000
    DS_RETURN_DNS_NAME = &H40000000
    DS_RETURN_FLAT_NAME = &H80000000
End Enum

''' <summary>CREDUI_INFO of credui.h.</summary>
<StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)>
Public Structure CREDUI_INFO
    Public cbSize As Integer
    Public hwndParent As IntPtr
    Public pszMessageText As String
    Public pszCaptionText As String
    Public hbmBanner As IntPtr
End Structure

''' <summary>CREDUI_FLAGS of credui.h.</summary>
<Flags>
Public Enum CREDUI_FLAGS As Integer
    INCORRECT_PASSWORD = &H1
    DO_NOT_PERSIST = &H2
    REQUEST_ADMINISTRATOR = &H4
    EXCLUDE_CERTIFICATES = &H8
    REQUIRE_CERTIFICATE = &H10
    SHOW_SAVE_CHECK_BOX = &H40
    ALWAYS_SHOW_UI = &H80
    REQUIRE_SMARTCARD = &H100
    PASSWORD_ONLY_OK = &H200
    VALIDATE_USERNAME = &H400
    COMPLETE_USERNAME = &H800
    PERSIST = &H1000
    SERVER_CREDENTIAL = &H4000
    EXPECT_CONFIRMATION = &H20000
    GENERIC_CREDENTIALS = &H40000
    USERNAME_TARGET_CREDENTIALS = &H80000
    KEEP_USERNAME = &H100000
End Enum

''' <summary>The Win32 error codes the CredUI functions return.</summary>
Public Enum CredUIReturnCodes As Integer
    NO_ERROR = 0
    ERROR_CANCELLED = 1223
    ERROR_NO_SUCH_LOGON_SESSION = 1312
    ERROR_NOT_FOUND = 1168
    ERROR_INVALID_ACCOUNT_NAME = 1315
    ERROR_INSUFFICIENT_BUFFER = 122
    ERROR_INVALID_PARAMETER = 87
    ERROR_INVALID_FLAGS = 1004
End Enum

''' <summary>The lock the report writers of one BuiltinReports share (mobjReportSync).</summary>
''' <summary>
''' BuiltinReports.InheritanceMode as the report selection sets it: which ACEs the search reports
''' weigh (0 all, 1 this folder's, 2 those for subfolders and files, 3 both with the inherited and
''' explicit exclusions).
''' </summary>
Public Enum InheritanceModeValues As Integer
    ThisFolderAndSubfoldersandfiles = 0
    ThisFolderOnly = 1
    SubfoldersandfilesOnly = 2
    ThisFolderSubfoldersandfiles = 3
End Enum

''' <summary>How a domain controller was looked up: in the domain or through a global catalog.</summary>
Namespace DomainLookup
    Public Enum DCSearchMode As Integer
        Domain = 0
        GlobalCatalog = 1
    End Enum
End Namespace

''' <summary>Where a directory search for a user's domain starts: the domain or the whole forest.</summary>
Namespace ADSearch
    Public Module ADSearchModule
        Public Enum SearchParent As Integer
            Domain = 0
            Forest = 1
        End Enum
    End Module
End Namespace

''' <summary>
''' Back ends the report code of other versions names beside ADConnectionManager.BackEndDatabase's
''' two (mGlob.backendDatabase: Access 0, SQL Server 1): SQL CE 3.5 and SQLite are not offered here,
''' so their branches are never taken.
''' </summary>
Public Enum NTFSAuditor_BackEnd_Type As Integer
    AccessDB = 0
    SQLServer = 1
    SQLCE35DB = 2
    Sqlite = 3
End Enum

''' <summary>
''' The base BuiltinReports.MembershipByDcInfo.vb (a fragment of another version of the collector) gives the class;
''' the collector uses nothing of it.
''' </summary>
Public Class Background
End Class

''' <summary>The name forms a directory account can be given in.</summary>
Namespace ADDeclarations
    Public Enum NameFormat As Integer
        SamAccountName = 0
        UserPrincipalName = 1
        DistinguishedName = 2
    End Enum
End Namespace

''' <summary>An account to reach a domain with, as the domain-controller lookups hand it back.</summary>
Namespace Global.NTFSAuditorCommon.Impersonation
    Public Class Credential
        Public Property UserName As String
        Public Property Password As String
    End Class
End Namespace

''' <summary>Which kind of domain controller a lookup found.</summary>
Namespace DomainHelper
    Public Class DomainInfo
        Public Enum DomainControllerKind As Integer
            Writable = 0
            [ReadOnly] = 1
            GlobalCatalog = 2
        End Enum
    End Class
End Namespace

''' <summary>The kinds of automated alert a vulnerability report can raise.</summary>
Namespace AutomatedAlerts
    Public Enum AlertType As Integer
        None = 0
        Email = 1
    End Enum
End Namespace

Friend Class ReportSyncObject
End Class

''' <summary>Settings the collectors share across BuiltinReports instances: the application folder.</summary>
Friend Module Common
    Friend gstrAppPath As String
End Module

''' <summary>
''' Asks for the account to connect to a domain with. On OK the name and password go into the
''' ConnectAsInfo (ConnectAsInfoObject) and LoginCanceled is False; on Cancel LoginCanceled is True.
''' </summary>
Friend Class frmConnectAs
    Inherits Form

    Public Property ConnectAsInfoObject As Object
    Private ReadOnly txtUserName As New TextBox With {.Location = New Drawing.Point(100, 40), .Width = 220}
    Private ReadOnly txtPassword As New TextBox With {.Location = New Drawing.Point(100, 70), .Width = 220, .UseSystemPasswordChar = True}
    Private ReadOnly lblDomain As New Label With {.Location = New Drawing.Point(12, 12), .Size = New Drawing.Size(310, 20)}
    Private WithEvents cmdOK As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Location = New Drawing.Point(166, 104)}
    Private ReadOnly cmdCancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Location = New Drawing.Point(247, 104)}

    Public Sub New()
        Text = "Connect As"
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Drawing.Size(334, 138)
        AcceptButton = cmdOK
        CancelButton = cmdCancel
        Controls.AddRange(New Control() {lblDomain, New Label With {.Text = "User name:", .Location = New Drawing.Point(12, 43), .AutoSize = True}, txtUserName,
                                         New Label With {.Text = "Password:", .Location = New Drawing.Point(12, 73), .AutoSize = True}, txtPassword, cmdOK, cmdCancel})
    End Sub

    Private Sub frmConnectAs_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        If ConnectAsInfoObject Is Nothing Then Exit Sub
        lblDomain.Text = "Domain: " & ConnectAsInfoObject.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyDomainName)
        txtUserName.Text = ConnectAsInfoObject.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyUserName) & ""
        ConnectAsInfoObject.SetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyLoginCanceled, True)
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        If ConnectAsInfoObject Is Nothing Then Exit Sub
        ConnectAsInfoObject.SetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyUserName, txtUserName.Text)
        ConnectAsInfoObject.SetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyPassword, txtPassword.Text)
        ConnectAsInfoObject.SetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyLoginCanceled, False)
    End Sub
End Class
