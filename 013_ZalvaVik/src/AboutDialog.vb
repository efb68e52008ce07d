' Shows the license state of the running product in a dialog, either for one product or, when the
' license object reports sub-products, on one tab per module. The constructor stores the license
' object and the host callbacks, then DisplayLicense sets the title and banner and always finishes
' in DisplayLicenseExpiry, which reads the license files and picks one of three panels: details,
' evaluation or expiration. The Load handler rebuilds the tabs and moves those three shared panels
' onto them, and each tab change reads the license again for the module whose name the tab caption
' contains. Every read goes through the same license fields and the shared LicenseGlobals state
' (ActiveProduct, SubProduct, LogWriter), and the buttons hand purchase, upgrade and data-folder
' changes back to the host through callbacks.
Imports ZalvaVikLib

Public Class AboutDialog

    ''' <summary>
    ''' License values passed into ReadProductLicense or ReadSubProductLicense and then read to
    ''' decide which panel shows and what it holds; reading a different module or product reuses
    ''' these same fields.
    ''' </summary>
    Private sExpiryon As String = ""
    Private sModules As String = ""
    Private sLicType As String = ""
    Private sIntendedFor As String = ""
    Private sDescription As String = ""
    Private sUserName As String = ""
    ''' <summary>
    ''' Evaluation length in days; the evaluation panel subtracts the current day from it to get the
    ''' remaining days.
    ''' </summary>
    Private sExpiryCount As Short
    Private sValidTo As String = ""
    Private sValidFrom As String = ""
    Private sMaintenanceValidFrom As String = ""
    Private sMaintenanceValidto As String = ""
    Private sLicensedto As String = ""
    Private slicenseterms As String = ""
    Private sLicensedOrg As String = ""
    Private sSubscriptionStartYN As String = ""
    Private sStartDate As String = ""
    Private sMaintenanceValidSTerms As String = ""
    Private sSubscriptionType As String = ""
    Private sSubscriptionActiveYN As String = ""
    Private sMaintenanceVendorName As String = ""
    ''' <summary>
    ''' Install folder shown in the dialog; only the constructor sets it.
    ''' </summary>
    Private sProgramFolder As String = ""
    Private sPackage As String = ""
    ''' <summary>
    ''' License object that answers every product, expiry, subscription and maintenance question.
    ''' Load and the tab handler call it without a null check, so only the full constructor leaves
    ''' the form usable.
    ''' </summary>
    Private oLic As VerifyLicense
    ''' <summary>
    ''' Host callback that receives the old and the new application data folder when the user picks
    ''' a new one. It may be Nothing, in which case the change only appears in the text box.
    ''' </summary>
    Private mUpdateAppFolder As VerifyLicense.UpdateApplicationFolder
    ''' <summary>
    ''' Host callback run by the Upgrade/Purchase button when the license says the upgrade happens
    ''' inside the application.
    ''' </summary>
    Private mUpgradeNowClick As VerifyLicense.UpgradeNow
    ''' <summary>
    ''' Application data folder currently in effect. It is the old path handed to mUpdateAppFolder
    ''' and is replaced by the new path after each callback.
    ''' </summary>
    Private sTempAppFolder As String = ""
    ''' <summary>
    ''' When True, the Shown handler pops a balloon hint over the change-folder button.
    ''' </summary>
    Private mIsShowToolTip As Boolean = False
    ''' <summary>
    ''' Name of the application data subfolder that a newly chosen folder is made to end with.
    ''' </summary>
    Private sAppName As String = ""
    ''' <summary>Initializes a new instance of the AboutDialog class.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    ''' <summary>Initializes a new instance of the AboutDialog class.
    ''' </summary>
    ''' <param name="ularLicense">License object that performs license verification.
    ''' </param>
    ''' <param name="isModuleSpecific">Indicates the license is specifically checked for the module.</param>
    ''' <param name="imageName">Product image.  The image displays at the top left corner.
    ''' </param>
    ''' <param name="programFolder">Program folder shown in the About dialog.
    ''' </param>
    ''' <param name="package">Ex: professional or enterprise.
    ''' </param>
    ''' <param name="applicationdataFolder">Application data folder shown in the About dialog.
    ''' </param>
    ''' <param name="appFolderName">Name of the application data sub folder.
    ''' </param>
    Public Sub New(ByVal ularLicense As VerifyLicense, ByVal isModuleSpecific As Boolean, _
                   ByVal imageName As Object, ByVal programFolder As String, ByVal package As String, _
                   ByVal applicationdataFolder As String, ByVal appFolderName As String, _
                   ByVal isShowToolTip As Boolean,
                   ByVal updateTheAppFolder As VerifyLicense.UpdateApplicationFolder, ByVal logWriter As VerifyLicense.WriteLog, ByVal upgradeIt As VerifyLicense.UpgradeNow)
        ' Runs the parameterless constructor first so InitializeComponent has created every
        ' control before any of them is touched below.
        Me.New()
        mUpdateAppFolder = updateTheAppFolder
        mUpgradeNowClick = upgradeIt
        ' Stores the log writer in shared LicenseGlobals state, so it applies to every later user
        ' of that state, not only to this dialog.
        LicenseGlobals.LogWriter = logWriter
        Me.sTempAppFolder = applicationdataFolder
        Me.mIsShowToolTip = isShowToolTip
        Me.sAppName = appFolderName
        oLic = ularLicense
        Me.sProgramFolder = programFolder
        Me.sPackage = package
        ' The package is set on the license object before DisplayLicense, so it is in place for
        ' every license read that follows.
        oLic.SetPackage(package)

        ' imageName is an Object and is converted to an Image on assignment. A value that can't be
        ' converted raises an error that is swallowed here, leaving the picture box as it was.
        Try
            'Setting the image in the PictureBox object.
            PictureBox1.Image = imageName
        Catch myException As Exception
        End Try
        ' Called here, before the form loads, so the title and banner are ready. Load later
        ' rebuilds the tabs and reads the license again.
        DisplayLicense()
        ' When the dialog is opened for a module and the license has not expired, the close button
        ' is relabelled "&Start" in bold; an expired license keeps the normal caption.
        If isModuleSpecific AndAlso Not (oLic.islicExpired) Then
            cmdClose.Text = "&Start"
            cmdClose.Font = New System.Drawing.Font(Font, System.Drawing.FontStyle.Bold)
        End If
    End Sub

    'To display all license information in the about dialog.
    Public Sub DisplayLicense()
        ' Any error while building the title, banner or folder boxes is discarded; the Finally
        ' block still fills the license panel.
        Try
            Dim sProductTitle As String = ""
            ' DetermineProduct chooses between the module layout (True) and the single-product
            ' layout (False). Every branch point in this form asks it again rather than keeping
            ' the answer.
            If oLic.DetermineProduct() Then
                ' In the module layout the window title uses the product name and the banner has
                ' no version line, because each module tab shows its own version in its caption.
                LicenseGlobals.LogData(LicenseGlobals.ActiveProduct, "", "", "", "", 0, sProductTitle, "", "")
                Me.Text = "About " & LicenseGlobals.ProductName
                lblProductBanner.Text = LicenseGlobals.ProductTitle & sModules
            Else
                ' In the single-product layout sProductTitle is passed to LogData and then used as
                ' the window title, and the banner gets a second line with the product version.
                LicenseGlobals.LogData(LicenseGlobals.ProductName, "", "", "", "", 0, sProductTitle, "", "")
                Me.Text = "About " & sProductTitle
                lblProductBanner.Text = LicenseGlobals.ProductTitle & sModules & Environment.NewLine & "Version: " & LicenseGlobals.ProductVersion
            End If
            lblCopyRight.Text = LicenseGlobals.Copyright & Environment.NewLine & "Email: support@vendor.example" _
                               & "   Web: www.vendor.example"
            ' The folder boxes show the install folder and the current application data folder;
            ' the change-folder button later updates the second one.
            ProgramFilesBox.Text = sProgramFolder
            ProgramDataTextBox.Text = sTempAppFolder
        Catch ex As Exception
        Finally
            DisplayLicenseExpiry()
        End Try
    End Sub

    'display the appropriate information with respect to the license type.
    Private Sub DisplayLicenseExpiry()
        ' The button's font serves as the normal text font, and a bold copy of it is used for the
        ' red "expired" headline.
        Dim normalFont As Font = cmdLicenseAgreement.Font
        Dim premiere As New Font(normalFont, FontStyle.Bold)
        ' Holds the remaining-days figure computed by whichever paid-license branch runs.
        Dim lessDayRealValue As Int32 = 0
        Try
            Dim sEvalInfo As String = ""
            Dim sLogStatus As String = ""
            ' Both branches load the license file the same way. They differ in what they read: the
            ' active module's sub-product license, or the whole product's license by name and
            ' version.
            If oLic.DetermineProduct() Then
                oLic.LoadLicenseFromFile(3, "USE_CONFIG_FILE", LicenseGlobals.License, LicenseGlobals.ProductName, LicenseGlobals.ProductVersion, "", "", "", "", 0, "")
                ' Fields are passed in the same order as in the single-product read, so both
                ' branches feed the same panels from the same variables.
                LicenseGlobals.ReadSubProductLicense("USE_CONFIG_FILE", "GET", LicenseGlobals.License, LicenseGlobals.ActiveProduct, LicenseGlobals.SubProduct, "", "", sExpiryon,
                    sLicensedto, slicenseterms, sLicensedOrg, sLicType, sIntendedFor, sDescription, sExpiryCount, "", sUserName, "", "", "", sValidTo, "",
                    sValidFrom, sMaintenanceValidFrom, sMaintenanceValidto, sSubscriptionType, sSubscriptionActiveYN, sMaintenanceVendorName)
                ' Logs the values just read (subscription flag and type, expiry count) under the
                ' active module. The single-product branch logs under the product name and title
                ' instead.
                LicenseGlobals.LogData(LicenseGlobals.ActiveProduct, LicenseGlobals.ActiveProduct, "", sSubscriptionActiveYN, sSubscriptionType, sExpiryCount, "", sEvalInfo, sLogStatus)
            Else
                oLic.LoadLicenseFromFile(3, "USE_CONFIG_FILE", LicenseGlobals.License, LicenseGlobals.ProductName, LicenseGlobals.ProductVersion, "", "", "", "", 0, "")
                LicenseGlobals.ReadProductLicense("USE_CONFIG_FILE", "GET", LicenseGlobals.License, LicenseGlobals.ProductName, LicenseGlobals.ProductVersion, "", "", sExpiryon,
                    sLicensedto, slicenseterms, sLicensedOrg, sLicType, sIntendedFor, sDescription, sExpiryCount, "", sUserName, "", "", "", sValidTo, "",
                    sValidFrom, sMaintenanceValidFrom, sMaintenanceValidto, sSubscriptionType, sSubscriptionActiveYN, sMaintenanceVendorName)
                LicenseGlobals.LogData(LicenseGlobals.ProductName, LicenseGlobals.ProductTitle, "", sSubscriptionActiveYN, sSubscriptionType, sExpiryCount, "", sEvalInfo, sLogStatus)
            End If
            ' Clearing the rich text box puts the caret at the start, so the SelectedText
            ' assignments below append in order, each taking the colour and font set just before
            ' it.
            txtLicenseInfo.Text = ""
            ' Ensures the description ends with a full stop before it is wrapped: "Licensed for
            ' one seat" becomes "Licensed for one seat.", and an empty description becomes ".".
            If (Not sDescription.EndsWith(".")) Then
                sDescription = sDescription & "."
            End If
            ' The order of tests matters. A missing type shows the error text, then expiry wins
            ' over any type, then come the four paid types, then evaluation. Any other type string
            ' makes no panel visible.
            If sLicType Is Nothing OrElse (sLicType.Trim = "") Then
                pnlExpiration.Visible = True
                pnlExpiration.BringToFront()
                txtLicenseInfo.SelectionColor = Drawing.Color.FromKnownColor(Drawing.KnownColor.ControlText)
                txtLicenseInfo.SelectedText = "Unable to retrieve license information from the license files." & Environment.NewLine & Environment.NewLine
                txtLicenseInfo.SelectedText = "Please uninstall and reinstall the application or contact technical support at support@vendor.example with the product name and version for more information."
            ElseIf oLic.islicExpired Then
                pnlExpiration.Visible = True
                pnlExpiration.BringToFront()
                txtLicenseInfo.Text = ""
                ' For example, with sIntendedFor = "Single License" the headline reads "Your
                ' Single License has expired.".
                Dim expiredText As String = "Your " & sIntendedFor & " has expired."
                ' The bold red headline is inserted first, then the explanation in the normal font
                ' and colour. Setting the font and colour before each insert is what gives the two
                ' styles.
                txtLicenseInfo.SelectionFont = premiere
                txtLicenseInfo.SelectionColor = System.Drawing.Color.Red
                txtLicenseInfo.SelectedText = expiredText
                expiredText = Environment.NewLine & Environment.NewLine & "Please purchase the product to continue using the software by clicking the 'Purchase' button." & Environment.NewLine & Environment.NewLine
                expiredText = expiredText & "Click 'Activate' button to activate the product if you have the valid license."

                txtLicenseInfo.SelectionFont = normalFont
                txtLicenseInfo.SelectionColor = Drawing.Color.FromKnownColor(Drawing.KnownColor.ControlText)
                txtLicenseInfo.SelectedText = expiredText
                ' The Tag holds the address cmdUpgrade_Click opens when the purchase is not
                ' handled inside the application.
                cmdUpgrade.Text = "&Purchase..."
                cmdUpgrade.Tag = "http://www.vendor.example"
            ElseIf (sLicType = "Multi License") Or (sLicType = "Single License") Or (sLicType = "NFR License") Or (sLicType = "Consulting License") Then
                If sLicType = "NFR License" Then
                    ' BringToFront puts this panel over the other two, which sit on the same tab.
                    PnlLicenseDetails.Visible = True
                    PnlLicenseDetails.BringToFront()
                    lblSubscriptionOrMaintenance.Text = "Subscription Active:"
                    ' With a vendor name the type box reads "<vendor> - <intended for>"; otherwise
                    ' it shows just the intended-for text.
                    If sMaintenanceVendorName <> "" Then
                        txtLicenseType.Text = sMaintenanceVendorName & " - " & sIntendedFor
                    Else
                        txtLicenseType.Text = sIntendedFor
                    End If

                    ' A non-empty result is the subscription end date and means the subscription
                    ' is active; an empty result hides the date rows. The empty-string argument
                    ' asks about the whole product rather than a module.
                    Dim sSubscriptionActiveiDate As String = ""
                    If oLic.DetermineProduct() Then
                        sSubscriptionActiveiDate = oLic.GetSubscriptionOrMaintenanceActive(LicenseGlobals.ActiveProduct)
                    Else
                        sSubscriptionActiveiDate = oLic.GetSubscriptionOrMaintenanceActive("")
                    End If

                    ' Active subscription: Yes is checked and is the only enabled option, and the
                    ' date labels are retitled as subscription dates.
                    If Not String.IsNullOrEmpty(sSubscriptionActiveiDate) Then
                        rdoYes.Checked = True
                        rdoYes.Enabled = True
                        rdoNo.Enabled = False
                        rdoNo.Checked = False
                        lblValidFrom.Visible = True
                        txtValidFrom.Visible = True
                        lblValidTo.Visible = True
                        txtValidTo.Visible = True
                        lblValidFrom.Text = "Subscription" & vbCrLf & "Valid From:"
                        lblValidTo.Text = "Subscription" & vbCrLf & "Valid Until:"
                        lblRemainingDays.Visible = True
                        txtRemainingDays.Visible = True
                        If oLic.DetermineProduct() Then
                            ' A license that never expires shows 0 remaining days and flips the
                            ' option back to No, although the date rows stay visible.
                            If Not oLic.IsLicenseNeverExpires(LicenseGlobals.ActiveProduct) Then
                                ' Days left until the returned date, as computed by the license
                                ' object. The integer reaches the text box through an implicit
                                ' conversion to text.
                                lessDayRealValue = oLic.DaysLeftSubscriptionOrMaintenance(sSubscriptionActiveiDate)
                                txtRemainingDays.Text = lessDayRealValue

                            Else
                                txtRemainingDays.Text = "0"
                                rdoYes.Checked = False
                                rdoYes.Enabled = False
                                rdoNo.Enabled = True
                                rdoNo.Checked = True
                            End If
                        Else

                            ' The "" argument asks about the whole product, matching the
                            ' single-product layout.
                            If Not oLic.IsLicenseNeverExpires("") Then
                                lessDayRealValue = oLic.DaysLeftSubscriptionOrMaintenance(sSubscriptionActiveiDate)
                                txtRemainingDays.Text = lessDayRealValue

                            Else
                                txtRemainingDays.Text = "0"
                                rdoYes.Checked = False
                                rdoYes.Enabled = False
                                rdoNo.Enabled = True
                                rdoNo.Checked = True
                            End If
                        End If
                        ' For NFR licenses these boxes are filled only when a subscription date
                        ' came back. With no subscription they keep whatever an earlier display
                        ' put there.
                        txtLicensedto.Text = sUserName
                        txtDescription.Text = FormatLongText(sDescription).Trim
                        ' DisplayDateString formats the dates for display, and the expiry box
                        ' shows the license's valid-to value.
                        txtValidFrom.Text = LicenseGlobals.DisplayDateString(sValidFrom)
                        txtValidTo.Text = LicenseGlobals.DisplayDateString(sValidTo)
                        txtExpiresOn.Text = LicenseGlobals.DisplayDateString(sValidTo)

                    Else
                        rdoYes.Checked = False
                        rdoYes.Enabled = False
                        rdoNo.Enabled = True
                        rdoNo.Checked = True
                        lblValidFrom.Visible = False
                        txtValidFrom.Visible = False
                        lblValidTo.Visible = False
                        txtValidTo.Visible = False
                        lblValidFrom.Text = "Valid From:"
                        lblValidTo.Text = "Valid Until:"
                        lblRemainingDays.Visible = False
                        txtRemainingDays.Visible = False
                    End If

                End If

                ' Consulting licenses follow the NFR flow, but the licensee, description and date
                ' boxes below are filled whether or not a subscription is active.
                If sLicType = "Consulting License" Then
                    PnlLicenseDetails.Visible = True
                    PnlLicenseDetails.BringToFront()
                    lblSubscriptionOrMaintenance.Text = "Subscription Active:"
                    If sMaintenanceVendorName <> "" Then
                        txtLicenseType.Text = sMaintenanceVendorName & " - " & sIntendedFor
                    Else
                        txtLicenseType.Text = sIntendedFor
                    End If

                    Dim sMaintenanceActiveDate As String = ""
                    If oLic.DetermineProduct() Then
                        sMaintenanceActiveDate = oLic.GetSubscriptionOrMaintenanceActive(LicenseGlobals.ActiveProduct)
                    Else
                        sMaintenanceActiveDate = oLic.GetSubscriptionOrMaintenanceActive("")
                    End If

                    ' Same test as for NFR: a non-empty date means an active subscription.
                    If Not String.IsNullOrEmpty(sMaintenanceActiveDate) Then
                        rdoYes.Checked = True
                        rdoYes.Enabled = True
                        rdoNo.Enabled = False
                        rdoNo.Checked = False
                        lblValidFrom.Visible = True
                        txtValidFrom.Visible = True
                        lblValidTo.Visible = True
                        txtValidTo.Visible = True
                        lblValidFrom.Text = "Subscription" & vbCrLf & "Valid From:"
                        lblValidTo.Text = "Subscription" & vbCrLf & "Valid Until:"
                        lblRemainingDays.Visible = True
                        txtRemainingDays.Visible = True
                        If oLic.DetermineProduct() Then
                            If Not oLic.IsLicenseNeverExpires(LicenseGlobals.ActiveProduct) Then
                                lessDayRealValue = oLic.DaysLeftSubscriptionOrMaintenance(sMaintenanceActiveDate)
                                txtRemainingDays.Text = lessDayRealValue
                            Else
                                txtRemainingDays.Text = "0"
                                rdoYes.Checked = False
                                rdoYes.Enabled = False
                                rdoNo.Enabled = True
                                rdoNo.Checked = True
                            End If
                        Else

                            If Not oLic.IsLicenseNeverExpires("") Then
                                lessDayRealValue = oLic.DaysLeftSubscriptionOrMaintenance(sMaintenanceActiveDate)
                                txtRemainingDays.Text = lessDayRealValue

                            Else
                                txtRemainingDays.Text = "0"
                                rdoYes.Checked = False
                                rdoYes.Enabled = False
                                rdoNo.Enabled = True
                                rdoNo.Checked = True
                            End If
                        End If
                    Else
                        rdoYes.Checked = False
                        rdoYes.Enabled = False
                        rdoNo.Enabled = True
                        rdoNo.Checked = True
                        lblValidFrom.Visible = False
                        txtValidFrom.Visible = False
                        lblValidTo.Visible = False
                        txtValidTo.Visible = False
                        lblValidFrom.Text = "Valid From:"
                        lblValidTo.Text = "Valid Until:"
                        lblRemainingDays.Visible = False
                        txtRemainingDays.Visible = False
                    End If
                    txtLicensedto.Text = sUserName
                    txtDescription.Text = FormatLongText(sDescription).Trim
                    txtValidFrom.Text = LicenseGlobals.DisplayDateString(sValidFrom)
                    txtValidTo.Text = LicenseGlobals.DisplayDateString(sValidTo)
                    txtExpiresOn.Text = LicenseGlobals.DisplayDateString(sValidTo)
                ElseIf (sLicType = "Single License") Or (sLicType = "Multi License") Then
                    PnlLicenseDetails.Visible = True
                    PnlLicenseDetails.BringToFront()
                    Dim MaintenanceActiveDate As String = ""
                    Dim MaintenanceStartDate As String = ""
                    lblSubscriptionOrMaintenance.Text = "Maintenance Active:"
                    If oLic.DetermineProduct() Then
                        MaintenanceActiveDate = oLic.GetMaintenanceActive(LicenseGlobals.ActiveProduct)
                        MaintenanceStartDate = oLic.GetMaintenanceValidFrom(LicenseGlobals.ActiveProduct)
                    Else
                        MaintenanceActiveDate = oLic.GetMaintenanceActive("")
                        MaintenanceStartDate = oLic.GetMaintenanceValidFrom("")
                    End If

                    If sMaintenanceVendorName <> "" Then
                        txtLicenseType.Text = sMaintenanceVendorName & " - " & sIntendedFor
                    Else
                        txtLicenseType.Text = sIntendedFor
                    End If
                    ' A non-empty maintenance end date means maintenance is active, so its period
                    ' and remaining days are shown.
                    If Not String.IsNullOrEmpty(MaintenanceActiveDate) Then
                        rdoYes.Checked = True
                        rdoYes.Enabled = True
                        rdoNo.Enabled = False
                        rdoNo.Checked = False
                        lblValidFrom.Visible = True
                        txtValidFrom.Visible = True
                        lblValidTo.Visible = True
                        txtValidTo.Visible = True
                        ' The labels are retitled as maintenance dates, where the NFR and
                        ' consulting branches say subscription.
                        lblValidFrom.Text = "Maintenance" & vbCrLf & "Valid From:"
                        lblValidTo.Text = "Maintenance" & vbCrLf & "Valid Until:"
                        lblRemainingDays.Visible = True
                        txtRemainingDays.Visible = True
                        If oLic.DetermineProduct() Then
                            ' Lifetime maintenance is handled like a license that never expires: 0
                            ' days, and No is selected.
                            If Not oLic.IsMaintenanceValidlifetime(LicenseGlobals.ActiveProduct) Then
                                lessDayRealValue = oLic.DaysLeftSubscriptionOrMaintenance(MaintenanceActiveDate)
                                txtRemainingDays.Text = lessDayRealValue
                            Else
                                txtRemainingDays.Text = "0"
                                rdoYes.Checked = False
                                rdoYes.Enabled = False
                                rdoNo.Enabled = True
                                rdoNo.Checked = True
                            End If

                        Else

                            If Not oLic.IsMaintenanceValidlifetime("") Then
                                lessDayRealValue = oLic.DaysLeftSubscriptionOrMaintenance(MaintenanceActiveDate)
                                txtRemainingDays.Text = lessDayRealValue

                            Else
                                txtRemainingDays.Text = "0"
                                rdoYes.Checked = False
                                rdoYes.Enabled = False
                                rdoNo.Enabled = True
                                rdoNo.Checked = True
                            End If
                        End If
                        ' These boxes show the maintenance period, not the license's own
                        ' valid-from and valid-to values.
                        txtValidFrom.Text = LicenseGlobals.DisplayDateString(MaintenanceStartDate)
                        txtValidTo.Text = LicenseGlobals.DisplayDateString(MaintenanceActiveDate)
                    Else
                        rdoYes.Checked = False
                        rdoYes.Enabled = False
                        rdoNo.Enabled = True
                        rdoNo.Checked = True
                        lblValidFrom.Visible = False
                        txtValidFrom.Visible = False
                        lblValidTo.Visible = False
                        txtValidTo.Visible = False
                        lblValidFrom.Text = "Valid From:"
                        lblValidTo.Text = "Valid Until:"
                        lblRemainingDays.Visible = False
                        txtRemainingDays.Visible = False
                    End If
                    txtLicensedto.Text = sUserName
                    txtDescription.Text = FormatLongText(sDescription).Trim
                    ' Single and multi licenses are shown as perpetual, so the expiry box reads
                    ' NEVER in both the active and inactive cases.
                    txtExpiresOn.Text = "NEVER"
                End If
                ' IIf evaluates both results and returns an Object, which is converted to the
                ' caption. NFR licenses get Purchase, and single, multi and consulting licenses
                ' get Upgrade.
                cmdUpgrade.Text = IIf((sLicType = "NFR License"), "&Purchase...", "&Upgrade...")
                cmdUpgrade.Tag = "http://www.vendor.example"
            ElseIf sLicType = "Evaluation Copy" Then
                pnlEvaluation.Visible = True
                pnlEvaluation.BringToFront()
                ' A 30-day evaluation on day 12 shows 30, 12 and 30 - 12 = 18 remaining days.
                ' GetCurrentDay is called once for each box.
                txtEvalDuration.Text = sExpiryCount
                txtCurrentDay.Text = oLic.GetCurrentDay()
                txtEvalRemainingDays.Text = (sExpiryCount - oLic.GetCurrentDay())
                txtEvalLicenseType.Text = sIntendedFor.Trim
                ' sEvalInfo is appended after the description, then the whole text is wrapped at
                ' about 85 characters per line.
                txtEvalDescription.Text = FormatLongText(sDescription & sEvalInfo).Trim
                cmdUpgrade.Text = "&Purchase..."
                cmdUpgrade.Tag = "http://www.vendor.example"
            End If
            ' The license agreement button is enabled only when License.txt is in the
            ' application's startup folder.
            cmdLicenseAgreement.Enabled = System.IO.File.Exists(System.IO.Path.Combine(System.Windows.Forms.Application.StartupPath, _
                                           "License.txt"))

        Catch ex As Exception
            pnlExpiration.Visible = True
            pnlExpiration.BringToFront()
            txtLicenseInfo.SelectionColor = Drawing.Color.FromKnownColor(Drawing.KnownColor.ControlText)
            txtLicenseInfo.SelectedText = "The following error occurred while loading license information:" & Environment.NewLine & Environment.NewLine
            txtLicenseInfo.SelectionColor = Drawing.Color.Red
            txtLicenseInfo.SelectedText = ex.Message
        End Try
    End Sub
    Private Sub cmdLicenseAgreement_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLicenseAgreement.Click
        ' Opens the agreement text modally with this dialog as its owner.
        Dim licenseAgreement As New LicenseAgreementDialog
        licenseAgreement.LoadAgreement()
        licenseAgreement.ShowDialog(Me)

    End Sub
    Private Sub cmdRegister_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRegister.Click
        ' Shows the activation form modally. Only an OK result redraws the panels and makes the
        ' license object reload; cancelling leaves the dialog as it was.
        Dim oExeLic As LicenseForm = New LicenseForm
        oExeLic = New LicenseForm()
        Dim result As DialogResult = oExeLic.ShowDialog()
        oExeLic.Close()
        If (result = DialogResult.OK) Then
            DisplayLicenseExpiry()
            oLic.ReloadLicense()
        End If

    End Sub

    'Open the website when user clicks the purchase button to do the purchase.
    Private Sub cmdUpgrade_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUpgrade.Click
        ' Acts only while the caption is one of the two the display code sets; any other caption
        ' makes the click do nothing.
        If cmdUpgrade.Text = "&Upgrade..." Or cmdUpgrade.Text = "&Purchase..." Then
            ' When the upgrade happens inside the application, the host callback gets the flag,
            ' and nothing happens if no callback was given. Otherwise the address in Tag opens
            ' with the system's default handler.
            If oLic.UpgradeInApp Then
                If Not mUpgradeNowClick Is Nothing Then
                    mUpgradeNowClick.Invoke(oLic.UpgradeInApp)
                End If
            Else
                Process.Start(cmdUpgrade.Tag)
            End If
        End If
    End Sub
    'Browser application data location and allow user to select different location
    Private Sub cmdChangeAppDataFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdChangeAppDataFolder.Click
        ' The folder browser starts at the folder currently shown.
        AppDataFolderBrowserDialog.SelectedPath = ProgramDataTextBox.Text
        Dim result As DialogResult = AppDataFolderBrowserDialog.ShowDialog()
        ' Nothing changes if the user cancels or picks the folder already shown. The comparison
        ' ignores case, so C:\Data and c:\data count as the same.
        If result = Windows.Forms.DialogResult.OK AndAlso _
           Not String.Equals(ProgramDataTextBox.Text, AppDataFolderBrowserDialog.SelectedPath, StringComparison.InvariantCultureIgnoreCase) Then
            Dim sFullAppFolder As String

            ' Makes the chosen path end with the app subfolder. Picking D:\Data gives
            ' D:\Data\<appName>, while picking D:\Data\<appName> keeps it unchanged.
            If AppDataFolderBrowserDialog.SelectedPath.EndsWith("\" & sAppName, StringComparison.InvariantCultureIgnoreCase) Then
                sFullAppFolder = AppDataFolderBrowserDialog.SelectedPath
            Else
                sFullAppFolder = System.IO.Path.Combine( _
                                    AppDataFolderBrowserDialog.SelectedPath, sAppName)
            End If
            ProgramDataTextBox.Text = sFullAppFolder
            ' The callback receives the old path, then the new one. Its errors are ignored, and
            ' the new path becomes current either way. Without a callback only the text box
            ' changes, and sTempAppFolder keeps the old path.
            If Not mUpdateAppFolder Is Nothing Then
                Try
                    mUpdateAppFolder.Invoke(sTempAppFolder, sFullAppFolder)
                Catch ex As Exception
                Finally
                    sTempAppFolder = sFullAppFolder
                End Try
            End If
        End If
    End Sub

    Private Sub AboutDialog_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' SetToolTip keeps the hint for later hovering, and Show displays it once for 3000 ms,
        ' i.e. 3 seconds.
        If mIsShowToolTip Then
            AppDataChangeFolderBaloonTip.SetToolTip(cmdChangeAppDataFolder, "Change application data folder location if required.")
            AppDataChangeFolderBaloonTip.Show("Change application data folder location if required.", cmdChangeAppDataFolder, 3000)
        End If
    End Sub

    'Retrieve module versions, it will add a tab for each module in the dialog.
    'It will display different module names based on what has been passed from the license object.
    Private Sub AboutDialog_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim sModule As String = String.Empty
        ' Tabs from any earlier layout are removed before they are built for the current license.
        tabModules.TabPages.Clear()
        If oLic.DetermineProduct() Then
            lblModules.Text = "Modules :"
            'Find All the modules and the module version, create the page and add the title page
            For Each key As String In oLic.Subproducts.Keys
                ' Subproducts maps each module name to its version, giving captions such as
                ' "Reports v2.1" for key "Reports" with value "2.1".
                sModule = key & " v" & oLic.Subproducts(key)
                tabModules.TabPages.Add(sModule)
            Next
            'Define the license information into each tab
            For Each objtabl As TabPage In tabModules.TabPages
                ' A control has only one parent, so adding the same three panels to each tab in
                ' turn moves them, and they end up on the last tab. The handler call that follows
                ' then moves them to the selected tab and reads that module's license.
                objtabl.Controls.Add(PnlLicenseDetails)
                objtabl.Controls.Add(pnlEvaluation)
                objtabl.Controls.Add(pnlExpiration)
            Next



            'Show the License Information of the first tab
            tabModules_SelectedIndexChanged(tabModules, New EventArgs())


        Else
            ' Single-product layout: one tab titled with the product title holds all three panels.
            lblModules.Text = "Product :"
            tabModules.TabPages.Add(LicenseGlobals.ProductTitle)
            Me.tabModules.TabPages(0).Controls.Add(Me.PnlLicenseDetails)
            Me.tabModules.TabPages(0).Controls.Add(Me.pnlEvaluation)
            Me.tabModules.TabPages(0).Controls.Add(Me.pnlExpiration)
        End If
        ' Runs after the tab handler, so in the module layout the license is read again for the
        ' module the handler just made active.
        DisplayLicenseExpiry()

    End Sub
    Private Sub tabModules_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tabModules.SelectedIndexChanged
        ' With no tabs there is no selected tab, so nothing is done.
        If tabModules.TabPages.Count <> 0 Then

            ' Empties the selected tab and puts the three shared panels on it, which takes them
            ' off the tab that held them before.
            tabModules.SelectedTab.Controls.Clear()
            tabModules.SelectedTab.Controls.Add(PnlLicenseDetails)
            tabModules.SelectedTab.Controls.Add(pnlEvaluation)
            tabModules.SelectedTab.Controls.Add(pnlExpiration)

            ' Same fonts as in DisplayLicenseExpiry, used for the expired headline.
            Dim normalFont As Font = cmdLicenseAgreement.Font
            Dim premiere As New Font(normalFont, FontStyle.Bold)
            Dim targetDayRealValue As Int32 = 0

            Try
                ' Picks the first module key contained in the tab caption. With keys "Report" and
                ' "Reports", both match "Reports v2.1", so the order of Modules decides. If no key
                ' matches, ActiveProduct keeps its previous value.
                For Each key As String In LicenseGlobals.Modules
                    If tabModules.SelectedTab.Text.Contains(key) Then
                        LicenseGlobals.ActiveProduct = key
                        Exit For
                    End If
                Next
                ' The module's source becomes the sub-product that ReadSubProductLicense reads.
                ' The sub-product version is set from this form's ProductVersion, which is the
                ' version of the assembly containing the form.
                LicenseGlobals.SubProduct = oLic.GetSource(LicenseGlobals.ActiveProduct)
                oLic.SetSubProductVersion(LicenseGlobals.ProductName, Me.ProductVersion, 1)
                ' The license file is loaded here, before the branch, for both layouts.
                oLic.LoadLicenseFromFile(3, "USE_CONFIG_FILE", LicenseGlobals.License, LicenseGlobals.ProductName, LicenseGlobals.ProductVersion, "", "", "", "", 0, "")

                Dim sEvalInfo As String = ""
                Dim sLogStatus As String = ""
                ' From here the panels are chosen and filled as in DisplayLicenseExpiry, except
                ' for the differences noted below.
                If oLic.DetermineProduct() Then
                    LicenseGlobals.ReadSubProductLicense("USE_CONFIG_FILE", "GET", LicenseGlobals.License, LicenseGlobals.ActiveProduct, LicenseGlobals.SubProduct, "", "", sExpiryon,
                        sLicensedto, slicenseterms, sLicensedOrg, sLicType, sIntendedFor, sDescription, sExpiryCount, "", sUserName, "", "", "", sValidTo, "",
                        sValidFrom, sMaintenanceValidFrom, sMaintenanceValidto, sSubscriptionType, sSubscriptionActiveYN, sMaintenanceVendorName)
                    LicenseGlobals.LogData(LicenseGlobals.ActiveProduct, LicenseGlobals.ActiveProduct, "", sSubscriptionActiveYN, sSubscriptionType, sExpiryCount, "", sEvalInfo, sLogStatus)
                Else
                    LicenseGlobals.ReadProductLicense("USE_CONFIG_FILE", "GET", LicenseGlobals.License, LicenseGlobals.ProductName, LicenseGlobals.ProductVersion, "", "", sExpiryon,
                        sLicensedto, slicenseterms, sLicensedOrg, sLicType, sIntendedFor, sDescription, sExpiryCount, "", sUserName, "", "", "", sValidTo, "",
                        sValidFrom, sMaintenanceValidFrom, sMaintenanceValidto, sSubscriptionType, sSubscriptionActiveYN, sMaintenanceVendorName)
                    LicenseGlobals.LogData(LicenseGlobals.ProductName, LicenseGlobals.ProductTitle, "", sSubscriptionActiveYN, sSubscriptionType, sExpiryCount, "", sEvalInfo, sLogStatus)
                End If
                txtLicenseInfo.Text = ""
                If (Not sDescription.EndsWith(".")) Then
                    sDescription = sDescription & "."
                End If
                If sLicType Is Nothing OrElse (sLicType.Trim = "") Then
                    pnlExpiration.Visible = True
                    pnlExpiration.BringToFront()
                    txtLicenseInfo.SelectionColor = Drawing.Color.FromKnownColor(Drawing.KnownColor.ControlText)
                    txtLicenseInfo.SelectedText = "Unable to retrieve license information from the license files." & Environment.NewLine & Environment.NewLine
                    txtLicenseInfo.SelectedText = "Please uninstall and reinstall the application or contact technical support at support@vendor.example with the product name and version for more information."
                ElseIf oLic.islicExpired Then
                    pnlExpiration.Visible = True
                    pnlExpiration.BringToFront()
                    txtLicenseInfo.Text = ""
                    Dim expiredText As String = "Your " & sIntendedFor & " has expired."
                    txtLicenseInfo.SelectionFont = premiere
                    txtLicenseInfo.SelectionColor = System.Drawing.Color.Red
                    txtLicenseInfo.SelectedText = expiredText
                    expiredText = Environment.NewLine & Environment.NewLine & "Please purchase the product to continue using the software by clicking the 'Purchase' button." & Environment.NewLine & Environment.NewLine
                    expiredText = expiredText & "Click 'Activate' button to activate the product if you have the valid license."

                    txtLicenseInfo.SelectionFont = normalFont
                    txtLicenseInfo.SelectionColor = Drawing.Color.FromKnownColor(Drawing.KnownColor.ControlText)
                    txtLicenseInfo.SelectedText = expiredText
                    cmdUpgrade.Text = "&Purchase..."
                    cmdUpgrade.Tag = "http://www.vendor.example"
                ElseIf (sLicType = "Multi License") Or (sLicType = "Single License") Or (sLicType = "NFR License") Or (sLicType = "Consulting License") Then
                    ' Unlike DisplayLicenseExpiry, this NFR branch fills the type box only when a
                    ' subscription date came back.
                    If sLicType = "NFR License" Then
                        PnlLicenseDetails.Visible = True
                        PnlLicenseDetails.BringToFront()
                        Dim licenseValidAddedDate As String = ""
                        lblSubscriptionOrMaintenance.Text = "Subscription Active:"
                        If oLic.DetermineProduct() Then
                            licenseValidAddedDate = oLic.GetSubscriptionOrMaintenanceActive(LicenseGlobals.ActiveProduct)
                        Else
                            licenseValidAddedDate = oLic.GetSubscriptionOrMaintenanceActive("")
                        End If

                        If Not String.IsNullOrEmpty(licenseValidAddedDate) Then
                            rdoYes.Checked = True
                            rdoYes.Enabled = True
                            rdoNo.Enabled = False
                            rdoNo.Checked = False
                            lblValidFrom.Visible = True
                            txtValidFrom.Visible = True
                            lblValidTo.Visible = True
                            txtValidTo.Visible = True
                            lblValidFrom.Text = "Subscription" & vbCrLf & "Valid From:"
                            lblValidTo.Text = "Subscription" & vbCrLf & "Valid Until:"
                            lblRemainingDays.Visible = True
                            txtRemainingDays.Visible = True
                            If oLic.DetermineProduct() Then
                                If Not oLic.IsLicenseNeverExpires(LicenseGlobals.ActiveProduct) Then
                                    targetDayRealValue = oLic.DaysLeftSubscriptionOrMaintenance(licenseValidAddedDate)
                                    txtRemainingDays.Text = targetDayRealValue

                                Else
                                    txtRemainingDays.Text = "0"
                                    rdoYes.Checked = False
                                    rdoYes.Enabled = False
                                    rdoNo.Enabled = True
                                    rdoNo.Checked = True
                                End If
                            Else

                                If Not oLic.IsLicenseNeverExpires("") Then
                                    targetDayRealValue = oLic.DaysLeftSubscriptionOrMaintenance(licenseValidAddedDate)
                                    txtRemainingDays.Text = targetDayRealValue
                                Else
                                    txtRemainingDays.Text = "0"
                                    rdoYes.Checked = False
                                    rdoYes.Enabled = False
                                    rdoNo.Enabled = True
                                    rdoNo.Checked = True
                                End If
                            End If
                            If sMaintenanceVendorName <> "" Then
                                txtLicenseType.Text = sMaintenanceVendorName & " - " & sIntendedFor
                            Else
                                txtLicenseType.Text = sIntendedFor
                            End If
                            txtLicensedto.Text = sUserName
                            txtDescription.Text = FormatLongText(sDescription).Trim
                            txtValidFrom.Text = LicenseGlobals.DisplayDateString(sValidFrom)
                            txtValidTo.Text = LicenseGlobals.DisplayDateString(sValidTo)
                            txtExpiresOn.Text = LicenseGlobals.DisplayDateString(sValidTo)
                        Else
                            rdoYes.Checked = False
                            rdoYes.Enabled = False
                            rdoNo.Enabled = True
                            rdoNo.Checked = True
                            lblValidFrom.Visible = False
                            txtValidFrom.Visible = False
                            lblValidTo.Visible = False
                            txtValidTo.Visible = False
                            lblValidFrom.Text = "Valid From:"
                            lblValidTo.Text = "Valid Until:"
                            lblRemainingDays.Visible = False
                            txtRemainingDays.Visible = False
                        End If
                    End If
                    If sLicType = "Consulting License" Then
                        PnlLicenseDetails.Visible = True
                        PnlLicenseDetails.BringToFront()
                        lblSubscriptionOrMaintenance.Text = "Subscription Active:"
                        If sMaintenanceVendorName <> "" Then
                            txtLicenseType.Text = sMaintenanceVendorName & " - " & sIntendedFor
                        Else
                            txtLicenseType.Text = sIntendedFor
                        End If

                        Dim sSUbscriptionActiveiDate As String = ""
                        If oLic.DetermineProduct() Then
                            sSUbscriptionActiveiDate = oLic.GetSubscriptionOrMaintenanceActive(LicenseGlobals.ActiveProduct)
                        Else
                            sSUbscriptionActiveiDate = oLic.GetSubscriptionOrMaintenanceActive("")
                        End If

                        If Not String.IsNullOrEmpty(sSUbscriptionActiveiDate) Then
                            rdoYes.Checked = True
                            rdoYes.Enabled = True
                            rdoNo.Enabled = False
                            rdoNo.Checked = False
                            lblValidFrom.Visible = True
                            txtValidFrom.Visible = True
                            lblValidTo.Visible = True
                            txtValidTo.Visible = True
                            lblValidFrom.Text = "Subscription" & vbCrLf & "Valid From:"
                            lblValidTo.Text = "Subscription" & vbCrLf & "Valid Until:"
                            lblRemainingDays.Visible = True
                            txtRemainingDays.Visible = True
                            If oLic.DetermineProduct() Then
                                If Not oLic.IsLicenseNeverExpires(LicenseGlobals.ActiveProduct) Then
                                    targetDayRealValue = oLic.DaysLeftSubscriptionOrMaintenance(sSUbscriptionActiveiDate)
                                    txtRemainingDays.Text = targetDayRealValue
                                Else
                                    txtRemainingDays.Text = "0"
                                    rdoYes.Checked = False
                                    rdoYes.Enabled = False
                                    rdoNo.Enabled = True
                                    rdoNo.Checked = True
                                End If
                            Else

                                If Not oLic.IsLicenseNeverExpires("") Then
                                    targetDayRealValue = oLic.DaysLeftSubscriptionOrMaintenance(sSUbscriptionActiveiDate)
                                    txtRemainingDays.Text = targetDayRealValue

                                Else
                                    txtRemainingDays.Text = "0"
                                    rdoYes.Checked = False
                                    rdoYes.Enabled = False
                                    rdoNo.Enabled = True
                                    rdoNo.Checked = True
                                End If
                            End If
                        Else
                            rdoYes.Checked = False
                            rdoYes.Enabled = False
                            rdoNo.Enabled = True
                            rdoNo.Checked = True
                            lblValidFrom.Visible = False
                            txtValidFrom.Visible = False
                            lblValidTo.Visible = False
                            txtValidTo.Visible = False
                            lblValidFrom.Text = "Valid From:"
                            lblValidTo.Text = "Valid Until:"
                            lblRemainingDays.Visible = False
                            txtRemainingDays.Visible = False
                        End If
                        txtLicensedto.Text = sUserName
                        txtDescription.Text = FormatLongText(sDescription).Trim
                        txtValidFrom.Text = LicenseGlobals.DisplayDateString(sValidFrom)
                        txtValidTo.Text = LicenseGlobals.DisplayDateString(sValidTo)
                        txtExpiresOn.Text = LicenseGlobals.DisplayDateString(sValidTo)
                    ElseIf (sLicType = "Single License") Or (sLicType = "Multi License") Then
                        PnlLicenseDetails.Visible = True
                        PnlLicenseDetails.BringToFront()
                        Dim MaintenanceActiveYN As String = ""
                        Dim MaintenanceValidDate As String = ""
                        lblSubscriptionOrMaintenance.Text = "Maintenance Active:"
                        If oLic.DetermineProduct() Then
                            MaintenanceActiveYN = oLic.GetMaintenanceActive(LicenseGlobals.ActiveProduct)
                            MaintenanceValidDate = oLic.GetMaintenanceValidFrom(LicenseGlobals.ActiveProduct)
                        Else
                            MaintenanceActiveYN = oLic.GetMaintenanceActive("")
                            MaintenanceValidDate = oLic.GetMaintenanceValidFrom("")
                        End If
                        ' For single and multi licenses the type box shows the license type
                        ' itself, rather than the intended-for text DisplayLicenseExpiry uses.
                        If sMaintenanceVendorName <> "" Then
                            txtLicenseType.Text = sMaintenanceVendorName & " - " & sLicType
                        Else
                            txtLicenseType.Text = sLicType
                        End If
                        If Not String.IsNullOrEmpty(MaintenanceActiveYN) Then
                            rdoYes.Checked = True
                            rdoYes.Enabled = True
                            rdoNo.Enabled = False
                            rdoNo.Checked = False
                            lblValidFrom.Visible = True
                            txtValidFrom.Visible = True
                            lblValidTo.Visible = True
                            txtValidTo.Visible = True
                            lblValidFrom.Text = "Maintenance" & vbCrLf & "Valid From:"
                            lblValidTo.Text = "Maintenance" & vbCrLf & "Valid Until:"
                            lblRemainingDays.Visible = True
                            txtRemainingDays.Visible = True
                            If oLic.DetermineProduct() Then
                                If Not oLic.IsMaintenanceValidlifetime(LicenseGlobals.ActiveProduct) Then
                                    targetDayRealValue = oLic.DaysLeftSubscriptionOrMaintenance(MaintenanceActiveYN)
                                    txtRemainingDays.Text = targetDayRealValue
                                Else
                                    txtRemainingDays.Text = "0"
                                    rdoYes.Checked = False
                                    rdoYes.Enabled = False
                                    rdoNo.Enabled = True
                                    rdoNo.Checked = True
                                End If

                            Else

                                If Not oLic.IsMaintenanceValidlifetime("") Then
                                    targetDayRealValue = oLic.DaysLeftSubscriptionOrMaintenance(MaintenanceActiveYN)
                                    txtRemainingDays.Text = targetDayRealValue

                                Else
                                    txtRemainingDays.Text = "0"
                                    rdoYes.Checked = False
                                    rdoYes.Enabled = False
                                    rdoNo.Enabled = True
                                    rdoNo.Checked = True
                                End If
                            End If
                            txtValidFrom.Text = LicenseGlobals.DisplayDateString(MaintenanceValidDate)
                            txtValidTo.Text = LicenseGlobals.DisplayDateString(MaintenanceActiveYN)
                        Else
                            rdoNo.Checked = True
                            rdoNo.Enabled = True
                            rdoYes.Checked = False
                            rdoYes.Enabled = False
                            lblValidFrom.Visible = False
                            txtValidFrom.Visible = False
                            lblValidTo.Visible = False
                            txtValidTo.Visible = False
                            lblValidFrom.Text = "Valid From:"
                            lblValidTo.Text = "Valid Until:"
                            lblRemainingDays.Visible = False
                            txtRemainingDays.Visible = False
                        End If
                        txtLicensedto.Text = sUserName
                        txtDescription.Text = FormatLongText(sDescription).Trim
                        txtExpiresOn.Text = "NEVER"
                    End If
                    ' Same caption rule as in DisplayLicenseExpiry: Purchase for NFR, Upgrade for
                    ' the other paid types.
                    cmdUpgrade.Text = IIf((sLicType = "NFR License"), "&Purchase...", "&Upgrade...")
                    cmdUpgrade.Tag = "http://www.vendor.example"
                ElseIf sLicType = "Evaluation Copy" Then
                    pnlEvaluation.Visible = True
                    pnlEvaluation.BringToFront()
                    txtEvalDuration.Text = sExpiryCount
                    txtCurrentDay.Text = oLic.GetCurrentDay()
                    txtEvalRemainingDays.Text = (sExpiryCount - oLic.GetCurrentDay())
                    txtEvalLicenseType.Text = sIntendedFor.Trim
                    Dim lines As String = FormatLongText(sDescription & sEvalInfo)
                    ' Only leading whitespace is trimmed here, but FormatLongText has already
                    ' trimmed both ends, so the text matches what DisplayLicenseExpiry shows.
                    txtEvalDescription.Text = lines.TrimStart
                    cmdUpgrade.Text = "&Purchase..."
                    cmdUpgrade.Tag = "http://www.vendor.example"
                End If
                cmdLicenseAgreement.Enabled = System.IO.File.Exists(System.IO.Path.Combine(System.Windows.Forms.Application.StartupPath, _
                                               "License.txt"))

            Catch ex As Exception
                ' Errors bring the expiration panel over the other two panels on the selected tab
                ' and insert the message in red.
                pnlExpiration.Visible = True
                pnlExpiration.BringToFront()
                txtLicenseInfo.SelectionColor = Drawing.Color.FromKnownColor(Drawing.KnownColor.ControlText)
                txtLicenseInfo.SelectedText = "The following error occurred while loading license information:" & Environment.NewLine & Environment.NewLine
                txtLicenseInfo.SelectionColor = Drawing.Color.Red
                txtLicenseInfo.SelectedText = ex.Message
            End Try

        End If
    End Sub
    ''' <summary>
    ''' Joins the wrapped lines with CRLF and skips the separator while the result is still empty,
    ''' so an empty first line from WordWrap adds no blank line. The final Trim removes the leading
    ''' space WordWrap puts on the first line: "a b" wraps to " a b" and comes back as "a b".
    ''' </summary>
    Private Function FormatLongText(ByVal text As String) As String
        Dim lines As String = String.Empty
        Dim line As String
        For Each line In WordWrap(text, 85)
            If Not String.IsNullOrEmpty(lines) Then
                lines = lines & vbCrLf
            End If
            lines = lines & line
        Next
        Return lines.Trim
    End Function
    ''' <summary>
    ''' Splits on single spaces and adds each word while the line length plus the word length is at
    ''' most maxlength. The joining space is not counted, so a line can reach maxlength + 1
    ''' characters. At 85, a line of 80 characters plus "license" (7) gives 87 &gt; 85, so that line
    ''' is queued and "license" starts the next one.
    ''' </summary>
    Private Function WordWrap(ByVal text As String, ByVal maxlength As Integer) As Queue
        Dim lines As New Queue()
        Dim lineEndIndex As Integer
        ' Consecutive spaces give empty words, and each one adds a lone space to the current line.
        Dim words As String() = text.Split(" ".ToCharArray())
        Dim line As String = ""
        Dim word As String
        For lineEndIndex = 0 To words.GetUpperBound(0)
            word = words(lineEndIndex)
            ' The first word is appended to an empty line, so the first line starts with a space;
            ' later lines start with the word itself.
            If (line.Length + word.Length) <= maxlength Then
                line = line & " " & word
            Else
                ' A first word longer than maxlength queues an empty line before it. A later
                ' overlong word gets a line of its own, because words are never split.
                lines.Enqueue(line)
                line = word
            End If
        Next
        ' The last line is always queued, so even empty text returns one line: "" becomes " ", and
        ' FormatLongText trims it back to "".
        lines.Enqueue(line)
        Return lines
    End Function


End Class
