' Builds the splash screen's license summary. On load, each row of the shared module list gives a
' module name and key, and these are passed one at a time to a helper. The helper runs the shared
' license check and appends a line for that module to a form-level text field. The label is set
' only once, after every row is handled.
Imports NTFSSecurityManagementSuiteCommon

Namespace NtfsSecurityReports
Friend Class frmSplash

    ' Used to get licensing info from each module.
    Dim gstrLicenseInfo As String = ""

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New()
        ' This is a shared property, so it turns off cross-thread checks for every control in the
        ' process, not just this form.
        frmSplash.CheckForIllegalCrossThreadCalls = False
        InitializeComponent()
    End Sub

    Private Sub frmSplash_Load(eventSender As System.Object, eventArgs As System.EventArgs) Handles MyBase.Load
        'Display the copyright message on the screen
        lblProductName.Text = "Pelvera NTFS Security Management Suite"
        lblCopyright.Text = "Copyright © 2014-2016 Pelvera Software Systems Private Limited. All Rights Reserved." & vbNewLine & "Email: support@suitevendor.example   Web: www.suitevendor.example"

        ' Using Short limits the count: CShort overflows if the list ever holds more than 32767
        ' rows.
        Dim intModule As Short
        Dim intModules As Short
        Dim strModule As String
        Dim strModuleKey As String

        ' Determine the number of modules.
        intModules = CShort(mGlob.Modules.Items.Count)

        ' Get each module's info.
        lblLicenseInfo.Text = ""
        ' With no rows the loop is skipped and the label stays empty.
        For intModule = 0 To intModules - 1 Step 1
            strModule = mGlob.Modules.Items.Item(intModule).Text
            ' The key comes from the second column, so a row without that column throws here.
            strModuleKey = mGlob.Modules.Items.Item(intModule).SubItems(1).Text
            GetModuleInfo(strModule, strModuleKey)
        Next intModule

        ' Display license info.
        lblLicenseInfo.Text = gstrLicenseInfo

    End Sub

    '********************************************************************************
    ' Purpose : Accumulates the licensing info from each module.
    '
    ' Inputs  : strProductName ' Module's name.
    '           strProductKey  ' Module's license key.
    '
    ' Outputs : None.
    '********************************************************************************

    Private Sub GetModuleInfo(ByVal strProductName As String, ByVal strProductKey As String)
        ' The check runs first because the branches below read the shared type, name and customer
        ' fields after it returns.
        mGlob.CheckEval(False, strProductName, strProductKey)
        '
        ' Add a CRLF if necessary.
        '
        If gstrLicenseInfo <> "" Then
            ' Adds a separator only between entries, so modules A and B show as "A: X", then "B:
            ' Y" on the next line, with no leading blank line.
            gstrLicenseInfo = gstrLicenseInfo & vbNewLine
        End If
        '
        ' Add module name plus ':'.
        '
        gstrLicenseInfo = gstrLicenseInfo & strProductName & ": "

        ' The replace is case-sensitive and changes the shared description, so "Software" is left
        ' as it is.
        mGlob.gstrLicenseDescription = mGlob.gstrLicenseDescription.Replace("software", "module")

        ' In evaluation mode only the display name follows the colon. If that name is empty, the
        ' entry stays as "A: ".
        If mGlob.gFennodexEvalType = mGlob.FENNODEXEvalType.Evaluation Then
            If Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(mGlob.gstrLicenseDisplayName) Then
                gstrLicenseInfo = gstrLicenseInfo & mGlob.gstrLicenseDisplayName
            End If
        ElseIf mGlob.gFennodexEvalType = mGlob.FENNODEXEvalType.Evaluation Or mGlob.gFennodexEvalType = mGlob.FENNODEXEvalType.Evaluation Then
            gstrLicenseInfo = gstrLicenseInfo & "This Module is licensed to: " & vbNewLine & mGlob.gstrCustomerName & vbNewLine & "(" & mGlob.gstrLicenseDisplayName & ")"
        ElseIf mGlob.gFennodexEvalType = mGlob.FENNODEXEvalType.None Then
            gstrLicenseInfo = gstrLicenseInfo & "This NFR version is licensed to: " & vbNewLine & mGlob.gstrCustomerName & vbNewLine & "(" & mGlob.gstrLicenseDisplayName & ")"
        ElseIf mGlob.gFennodexEvalType = mGlob.FENNODEXEvalType.None Then
            gstrLicenseInfo = gstrLicenseInfo & mGlob.gstrLicenseDisplayName
        ElseIf mGlob.gFennodexEvalType = mGlob.FENNODEXEvalType.None Then
            gstrLicenseInfo = gstrLicenseInfo & "This consulting version is licensed to: " & vbNewLine & mGlob.gstrCustomerName & vbNewLine & "(" & mGlob.gstrLicenseDisplayName & ")"
        End If

    End Sub

    Private Sub CloseSplash()
        Me.Close()
    End Sub

End Class
End Namespace
