Imports System.IO
Imports System.Text.RegularExpressions

''' <summary>What frmEnumeration shows for a domain connection being added (OperationMode 0) or edited (1).</summary>
Public Class ConnectionSelInfo
    Public Property OperationMode As Integer
    Public Property SelectDomain As Boolean
    Public Property EnterDomainName As Boolean
    Public Property DomainName As String = String.Empty
    Public Property Connect As Boolean
    Public Property StoreApplet As Boolean
    Public Property UserName As String = String.Empty
End Class

''' <summary>What frmForestEnumeration shows for a forest connection being added (OperationMode 0) or edited (1).</summary>
Public Class ForestConnectSelInfo
    Public Property OperationMode As Integer
    Public Property DCName As String = String.Empty
    Public Property Connect As Boolean
    Public Property StoreApplet As Boolean
    Public Property UserName As String = String.Empty
End Class

''' <summary>One access entry of a share, as the share-permission jobs collect and log it.</summary>
Public Class ACE_Information
    Public Property ServerName As String
    Public Property DomainName As String
    Public Property SharePath As String
    Public Property ShareName As String
    Public Property ShareLocalPath As String
    Public Property UserName As String
    Public Property SID As String
    Public Property Permission As String
    Public Property AllowORDeny As Boolean
    Public Property Maximumusers As Integer
    Public Property ConnectAsUserName As String
End Class

Public Class PermissionManagerinfo

    ' The selection a permission wizard or scheduled task hands to NTFSManagerAnalyser.PermissionAnalyser;
    ' IsErrorFreeStatus and ErrorDescription come back with the outcome.
    Public Property SharedFolderList As List(Of String) = New List(Of String)
    Public Property SharedFolder As String = String.Empty
    Public Property SharedFolderCounter As Integer
    Public Property SourceFolderName As String = String.Empty
    Public Property SelectedAccounts As List(Of String) = New List(Of String)
    Public Property SelectedReplaceAccounts As List(Of String) = New List(Of String)
    Public Property SelectedAccountname As String = String.Empty
    Public Property SelectedAccountsid As System.Security.Principal.SecurityIdentifier
    Public Property SelectedAccountIndex As Dictionary(Of Integer, String) = New Dictionary(Of Integer, String)
    Public Property lstSelectedIndex As List(Of Integer) = New List(Of Integer)
    Public Property OrphanedSID As List(Of String) = New List(Of String)
    Public Property SelectedOptions As List(Of String) = New List(Of String)
    Public Property SelectedAceTypes As String = String.Empty
    Public Property SelectedAceTypeList As List(Of String) = New List(Of String)
    Public Property SelectedApplyonto As String = String.Empty
    Public Property ApplyPermissions As List(Of String) = New List(Of String)
    Public Property Allowpermissions As System.Security.AccessControl.FileSystemRights
    Public Property Denypermissions As System.Security.AccessControl.FileSystemRights
    Public Property Inheritenceflag As Short
    Public Property Propagationflag As Short
    Public Property inheritanceoptions As Integer
    Public Property ApplyImmediate As Boolean
    Public Property ApplySubDirs As Boolean
    Public Property ApplySubFiles As Boolean
    Public Property ApplyLeafNodes As Boolean
    Public Property ApplyonNlevel As Boolean
    Public Property ApplyUptoNlevel As Boolean
    Public Property ApplyafterNlevel As Boolean
    Public Property IncludeLevels As Boolean
    Public Property Subfolderlevel As Integer
    Public Property SearchStartStringList As List(Of String) = New List(Of String)
    Public Property SearchEndStringList As List(Of String) = New List(Of String)
    Public Property SearchReportName As String = String.Empty
    Public Property ResetAllPermissions As Boolean
    Public Property AddwithExistAccPermissions As Boolean
    Public Property ResetExistAccPermissions As Boolean
    Public Property RemoveChildExplicity As Boolean
    Public Property IncludeDescendants As Boolean
    Public Property AllowInheritance As Boolean
    Public Property CopyInheritance As Boolean
    Public Property RemoveInheritance As Boolean
    Public Property RemoveAllAccount As Boolean
    Public Property RemoveSelectedAccount As Boolean
    Public Property RemoveOrphanedAccount As Boolean
    Public Property RemoveallPermissionsEntry As Boolean
    Public Property RemoveselectedPermissionsEntry As Boolean
    Public Property RemoveoptionAllAccount As Boolean
    Public Property RemoveoptionselectedAccount As Boolean
    Public Property ExactMatch As Boolean
    Public Property ReplaceExistPermissions As Boolean
    Public Property ReplaceNewPermissions As Boolean
    Public Property ReplaceLeafNodes As Boolean
    Public Property ReplaceonNlevel As Boolean
    Public Property ReplaceUptoNlevel As Boolean
    Public Property ReplaceafterNlevel As Boolean
    Public Property ReplacePermissionsReport As Boolean
    Public Property ReplacePermissionsEntries As Dictionary(Of List(Of String), List(Of String)) = New Dictionary(Of List(Of String), List(Of String))
    Public Property RevokeCAP As Boolean
    Public Property RevokeSpecifiedCAP As Boolean
    Public Property PolicyName As String = String.Empty
    Public Property PolicySid As String = String.Empty
    Public Property Basicpermission As Boolean
    Public Property SpecialAllowper As Boolean
    Public Property SpecialDenyper As Boolean
    Public Property IslocalDrive As Boolean
    Public Property Count As List(Of String) = New List(Of String)
    Public Property CopyPermission As System.Windows.Forms.ListView
    Public Property Flaglist As System.Windows.Forms.ListView
    Public Property SID As System.Windows.Forms.ListView
    Public Property Rights As System.Windows.Forms.ListView
    Public Property ApplyOnTo As System.Windows.Forms.ListView
    Public Property SelectedACE As System.Windows.Forms.ListView
    Public Property IsErrorFreeStatus As Boolean = True
    Public Property ErrorDescription As List(Of String) = New List(Of String)
    ' Set by the main window before a wizard opens; the wizard clears IsDialogCancelled on Finish.
    Public Property ReportCategory As String = String.Empty
    Public Property ReportKey As String = String.Empty
    Public Property IspermissionReport As Boolean
    Public Property IsSearchReport As Boolean
    Public Property IsDialogCancelled As Boolean
    Public Property GroupsRequired As Boolean
    Public Property SourceFolderList As List(Of String) = New List(Of String)
    Public Property TargetFolderList As List(Of String) = New List(Of String)

    ''' <summary>One access entry of a path as the modify forms list it; Index is its place in Shares.</summary>
    Public Structure ShareType
        Dim Index As Integer
        Dim sharepath As String
        Dim AccountName As String
        Dim Sidvalue As System.Security.Principal.SecurityIdentifier
        Dim Permissions As System.Security.AccessControl.FileSystemRights
        Dim AccessType As Short
        Dim inheritanceflag As Short
        Dim Propagationflag As Short
        Dim Isinherited As Boolean
    End Structure

    ''' <summary>The access entries listed for the selected path (mGlob.shareEnum); ShareCount counts them.</summary>
    Public Structure ShareCollection
        Public Shares() As ShareType
        Public ShareCount As Integer

        Public Sub Clear()
            Shares = Nothing
            ShareCount = 0
        End Sub

        Public Sub Add(ByVal path As String, ByVal Accountname As String, ByVal permissions As System.Security.AccessControl.FileSystemRights, ByVal AccessType As Short, ByVal inheritanceflag As Short, ByVal propagationflag As Short, ByVal Isinherited As Boolean, ByVal Sid As System.Security.Principal.IdentityReference)
            If Shares Is Nothing Then
                ReDim Shares(0)
            Else
                ReDim Preserve Shares(Shares.Length)
            End If
            Shares(Shares.Length - 1).Index = Shares.Length - 1
            Shares(Shares.Length - 1).sharepath = path
            Shares(Shares.Length - 1).AccountName = Accountname
            Shares(Shares.Length - 1).Sidvalue = CType(Sid.Translate(GetType(System.Security.Principal.SecurityIdentifier)), System.Security.Principal.SecurityIdentifier)
            Shares(Shares.Length - 1).Permissions = permissions
            Shares(Shares.Length - 1).AccessType = AccessType
            Shares(Shares.Length - 1).inheritanceflag = inheritanceflag
            Shares(Shares.Length - 1).Propagationflag = propagationflag
            Shares(Shares.Length - 1).Isinherited = Isinherited
            ShareCount = Shares.Length
        End Sub
    End Structure

End Class

''' <summary>The task's log streams (task info, task status, validation info) and its start and end times.</summary>
Public Class ValidatorStreamInfo
    Public Property OpenStream As StreamWriter
    Public Property OpenTaskUpdaterStream As StreamWriter
    Public Property OpenValidatorStream As StreamWriter
    Public Property TaskStartTime As String
    Public Property TaskEndTime As String

    ''' <summary>The time between TaskStartTime and TaskEndTime (or now, while the task runs), as hh:mm:ss.</summary>
    Public Function GetTotalTimeElapsed() As String
        Dim dtStart, dtEnd As Date
        If Not Date.TryParse(TaskStartTime, dtStart) Then Return String.Empty
        If Not Date.TryParse(TaskEndTime, dtEnd) Then dtEnd = Date.Now
        Return (dtEnd - dtStart).ToString("hh\:mm\:ss")
    End Function
End Class

Public Class RegexUtilities
    Public Function IsValidEmail(ByVal strIn As String) As Boolean
        If String.IsNullOrEmpty(strIn) Then Return False
        Return Regex.IsMatch(strIn, "^[^@\s]+@[^@\s]+\.[^@\s]+$")
    End Function
End Class
