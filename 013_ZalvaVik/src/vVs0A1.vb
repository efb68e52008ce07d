' The evaluation component 021's mGlob.ShowAboutDialog drives: it gathers the product data, keeps
' the evaluation (ZalvaVikLib.VerifyLicense) and opens AboutDialog.
Imports System.IO
Imports ZalvaVikLib

Public Enum EvalTypeEnum
    None = 0
    Evaluation = 1
End Enum

Public Class vVs0A1

    Private mCompanyPath As String = ""
    Private mAppName As String = ""
    Private mAppShortName As String = ""
    Private mAppVersion As String = ""
    Private mCopyright As String = ""
    Private mErrorLogPath As String = ""
    Private mModuleVersionList As New Dictionary(Of String, String)

    Public Sub CmpnyName(ByVal companyPath As String)
        mCompanyPath = companyPath
    End Sub

    Public Sub AppName(ByVal name As String)
        mAppName = name
    End Sub

    Public Sub AppShortName(ByVal shortName As String)
        mAppShortName = shortName
    End Sub

    Public Sub AppVersion(ByVal version As String)
        mAppVersion = version
    End Sub

    Public Sub Cp(ByVal copyright As String)
        mCopyright = copyright
    End Sub

    ''' <summary>Module names and versions; each gets its own tab in the dialog.</summary>
    Public ReadOnly Property ModuleVersionList() As Dictionary(Of String, String)
        Get
            Return mModuleVersionList
        End Get
    End Property

    ''' <summary>The error log the dialog's licence log lines go to.</summary>
    Public Sub HideSystemErrorEmailTab(ByVal errorLogPath As String)
        mErrorLogPath = errorLogPath
    End Sub

    ''' <summary>Starts (on the first run) or reads the evaluation; False once it has expired.</summary>
    Public Function EvalValidation(ByVal productName As String, ByVal showMessage As Boolean) As Boolean
        Dim oLic As New VerifyLicense(mCompanyPath)
        EvalValidation = Not oLic.islicExpired
        If showMessage AndAlso Not EvalValidation Then
            MessageBox.Show("The evaluation period of " & productName & " has expired.", productName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
    End Function

    ''' <summary>
    ''' Opens the About dialog on the evaluation record EvalValidation keeps (under the CmpnyName
    ''' folder, or under licenseDataFolder when none was given).
    ''' </summary>
    Public Function ShowDialog(ByVal owner As IWin32Window, ByVal isModuleSpecific As Boolean, ByVal image As Object, ByVal programFolder As String,
                               ByVal licenseDataFolder As String, ByVal applicationDataFolder As String, ByVal appFolderName As String, ByVal isShowToolTip As Boolean,
                               ByVal updateAppFolder As VerifyLicense.UpdateApplicationFolder, ByVal licenseActivated As VerifyLicense.LicenseActivated,
                               ByVal upgradeNow As VerifyLicense.UpgradeNow) As DialogResult
        ' licenseActivated is never called: activation always refuses.
        Dim oLic As New VerifyLicense(IIf(mCompanyPath = "", licenseDataFolder, mCompanyPath))
        For Each item As KeyValuePair(Of String, String) In mModuleVersionList
            oLic.Subproducts.Add(item.Key, item.Value)
        Next
        oLic.UpgradeInApp = Not upgradeNow Is Nothing
        LicenseGlobals.ProductName = mAppName
        LicenseGlobals.ProductTitle = mAppName
        LicenseGlobals.ProductVersion = mAppVersion
        LicenseGlobals.Copyright = mCopyright
        LicenseGlobals.Modules = New List(Of String)(mModuleVersionList.Keys)
        Using dlg As New AboutDialog(oLic, isModuleSpecific, image, programFolder, mAppShortName, applicationDataFolder, appFolderName, isShowToolTip,
                                     updateAppFolder, AddressOf WriteLogLine, upgradeNow)
            Return dlg.ShowDialog(owner)
        End Using
    End Function

    Private Sub WriteLogLine(ByVal message As String)
        If mErrorLogPath = "" Then Exit Sub
        Try
            File.AppendAllText(mErrorLogPath, Now.ToString() & vbTab & "About" & vbTab & message & Environment.NewLine)
        Catch ex As Exception
        End Try
    End Sub

End Class
