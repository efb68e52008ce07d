Namespace NtfsSecurityReports
Partial Module ReportHelpers

    Private Const SCAN_PROFILE_LOG As String = "PelveraNTFSSecurityManagementSuiteErrorLog.Log"

    ''' <summary>The computer scan profiles (022's ScanProfile) on the data folder.</summary>
    Private Function NewScanProfile() As NTFSSuiteDomainScanner.ScanProfile
        Dim objProfile As New NTFSSuiteDomainScanner.ScanProfile
        objProfile.Initialize(CurrentPath(, True), CurrentPath(SCAN_PROFILE_LOG), mGlob.VersionNumber)
        Return objProfile
    End Function

    ''' <summary>The type of a saved scan profile; False when the profile is not found.</summary>
    Public Function GetScanProfileType(ByVal strProfileName As String, ByRef eProfileType As Object) As Boolean
        Dim eType As NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileTypeEnum
        If NewScanProfile().GetProfileType(strProfileName, eType) Then
            eProfileType = eType
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Opens the scan profile manager with the given buttons; the profile list of cboProfiles (when
    ''' given) is loaded again afterwards and the applied profile selected. True when a profile was
    ''' applied.
    ''' </summary>
    Public Function InvokeScanProfileMgr(ByVal eDialogStyle As NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileDialogStyleEnum, ByRef eResult As NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileDialogResultEnum, ByVal cboProfiles As ComboBox, Optional ByVal varSelected As Object = "IsMissing", Optional ByVal varFlags As Object = "IsMissing") As Boolean
        Dim varProfileInfo As Object = Nothing
        eResult = ShowProfileManagerDialog(eDialogStyle, varProfileInfo)
        If cboProfiles IsNot Nothing Then
            LoadSavedProfiles(cboProfiles)
            If eResult = NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileDialogResultEnum.spDialogResultApply Then LoadSelectedScanProfile(CStr(varProfileInfo), cboProfiles)
        End If
        Return eResult = NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileDialogResultEnum.spDialogResultApply
    End Function

    ''' <summary>
    ''' Creates a new scan profile or edits strProfileName in the profile editor, then loads the
    ''' profiles into cboProfiles again with the edited (or new) one selected; its name comes back in
    ''' strNewProfileName.
    ''' </summary>
    Public Sub InvokeScanProfileDialog(ByVal cboProfiles As ComboBox, ByVal strProfileName As String, ByVal eDisposition As NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileCreationDispositionEnum, ByRef strNewProfileName As String, ByVal intFlags As Integer)
        Dim objProfile As NTFSSuiteDomainScanner.ScanProfile = NewScanProfile()
        Dim frmEditor As New ComputerBrowser.ProfileEditorDialog
        frmEditor.creationDisposition = eDisposition
        frmEditor.AppPath = CurrentPath(, True)
        frmEditor.ProfileName = strProfileName
        frmEditor.ErrorLogFileName = CurrentPath(SCAN_PROFILE_LOG)
        frmEditor.Flags = intFlags
        frmEditor.ProfileObject = objProfile
        frmEditor.ShowDialog()
        strNewProfileName = frmEditor.ProfileName
        If cboProfiles IsNot Nothing Then
            LoadSavedProfiles(cboProfiles)
            LoadSelectedScanProfile(strNewProfileName, cboProfiles)
        End If
    End Sub

    ''' <summary>Shows the computers of a saved scan profile.</summary>
    Public Sub PreviewScanProfile(ByVal strProfileName As String)
        Dim frmPreview As New ComputerBrowser.ProfileViewerDialog
        frmPreview.ProfileObject = NewScanProfile()
        frmPreview.ProfileName = strProfileName
        frmPreview.AppPath = CurrentPath(, True)
        frmPreview.ErrorLogFileName = CurrentPath(SCAN_PROFILE_LOG)
        frmPreview.ShowDialog()
    End Sub

    ''' <summary>
    ''' The evaluation allows only its evaluation domains: True when every domain of the scan
    ''' profile is one of them.
    ''' </summary>
    Public Function IsValidScanProfileDomainList(ByVal strProfileName As String) As Boolean
        Dim varDomainList As Object = Nothing
        Dim varEntriesRead As Object = Nothing
        If Not NewScanProfile().GetProfileDomainList(strProfileName, varDomainList, varEntriesRead) OrElse varDomainList Is Nothing Then Return False
        For Each varDomain As Object In varDomainList
            If Not LookupEvaluationDomainList(CStr(varDomain), mVariables.gvarAppEvaluationDomainList) Then Return False
        Next
        Return True
    End Function

    ''' <summary>Tells the user that the evaluation covers its evaluation domains only.</summary>
    Public Sub ShowAppEvalDomainRestrictionMessage()
        MsgBox("The Evaluation version only allows reports on the evaluation domain.", MsgBoxStyle.Information, GStr_MsgCap)
    End Sub

End Module
End Namespace
