' Licensing library of the About dialog (Imports ZalvaVikLib in AboutDialog.vb), written from its
' callers. The product runs as an evaluation counted from its first run: the first-run date is kept
' in a record file under the application data folder the caller passes (or under the user's
' application data when none is given). No key, setting, date or class makes it licensed, and the
' activation path (LicenseForm) always refuses.
Imports System.IO
Imports System.Globalization
Imports System.Windows.Forms

Namespace Global.ZalvaVikLib

    Public Class VerifyLicense

        ''' <summary>Called with the old and the new application data folder.</summary>
        Public Delegate Sub UpdateApplicationFolder(ByVal oldFolder As String, ByVal newFolder As String)
        ''' <summary>Receives each line LicenseGlobals.LogData writes.</summary>
        Public Delegate Sub WriteLog(ByVal message As String)
        ''' <summary>Called when the user asks for an upgrade inside the application.</summary>
        Public Delegate Sub UpgradeNow(ByVal updateAutomatically As Boolean)
        ''' <summary>Called after an activation succeeds; activation always refuses, so it is never called.</summary>
        Public Delegate Sub LicenseActivated(ByVal evalType As Global.ZalvaVik.EvalTypeEnum, ByVal sendRegistrationToServer As Boolean)

        ''' <summary>Length of the evaluation in days, counted from the first run.</summary>
        Public Const EvaluationDays As Short = 30
        Private Const RECORD_FILE As String = "FirstRun.lic"
        Private Const DATE_FORMAT As String = "yyyy-MM-dd"

        Private mRecordPath As String
        Private mPackage As String = ""
        Private mSubProductVersion As String = ""
        Private mSubproducts As New Dictionary(Of String, String)
        Private mUpgradeInApp As Boolean = False

        ''' <summary>Keeps the first-run record under the user's application data folder.</summary>
        Public Sub New()
            Me.New("")
        End Sub

        ''' <summary>Keeps the first-run record under the given application data folder.</summary>
        Public Sub New(ByVal appDataFolder As String)
            If String.IsNullOrEmpty(appDataFolder) Then
                appDataFolder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "ZalvaVik")
            End If
            mRecordPath = Path.Combine(appDataFolder, RECORD_FILE)
            LicenseGlobals.License = mRecordPath
        End Sub

        ''' <summary>The module names and versions of a module-based product.</summary>
        Public ReadOnly Property Subproducts() As Dictionary(Of String, String)
            Get
                Return mSubproducts
            End Get
        End Property

        ''' <summary>True when the host handles upgrades itself (an upgrade callback was given).</summary>
        Public Property UpgradeInApp() As Boolean
            Get
                Return mUpgradeInApp
            End Get
            Set(ByVal value As Boolean)
                mUpgradeInApp = value
            End Set
        End Property

        ''' <summary>True for a module-based product (one licence tab per module).</summary>
        Public Function DetermineProduct() As Boolean
            Return mSubproducts.Count > 0
        End Function

        Public Sub SetPackage(ByVal package As String)
            mPackage = package
        End Sub

        Public Sub SetSubProductVersion(ByVal productName As String, ByVal version As String, ByVal index As Integer)
            mSubProductVersion = version
        End Sub

        ''' <summary>The licence source of a module: the first-run record the whole product shares.</summary>
        Public Function GetSource(ByVal product As String) As String
            Return mRecordPath
        End Function

        ''' <summary>Reads the first-run record, writing it with today's date on the first run.</summary>
        Public Function LoadLicenseFromFile(ByVal mode As Integer, ByVal source As String, ByVal license As String, ByVal productName As String, ByVal productVersion As String,
                                            ByVal key As String, ByVal machine As String, ByVal user As String, ByVal organisation As String, ByVal count As Integer, ByVal extra As String) As Boolean
            LicenseGlobals.License = mRecordPath
            FirstRunDate(mRecordPath)
            Return True
        End Function

        Public Sub ReloadLicense()
            LoadLicenseFromFile(3, "USE_CONFIG_FILE", mRecordPath, LicenseGlobals.ProductName, LicenseGlobals.ProductVersion, "", "", "", "", 0, "")
        End Sub

        ''' <summary>The day of the evaluation: 1 on the day of the first run.</summary>
        Public Function GetCurrentDay() As Integer
            Return CInt((Date.Today - FirstRunDate(mRecordPath)).TotalDays) + 1
        End Function

        Public ReadOnly Property islicExpired() As Boolean
            Get
                Return GetCurrentDay() > EvaluationDays
            End Get
        End Property

        ' An evaluation has no subscription or maintenance: these give empty dates and False.
        Public Function GetSubscriptionOrMaintenanceActive(ByVal product As String) As String
            Return ""
        End Function

        Public Function GetMaintenanceActive(ByVal product As String) As String
            Return ""
        End Function

        Public Function GetMaintenanceValidFrom(ByVal product As String) As String
            Return ""
        End Function

        Public Function IsLicenseNeverExpires(ByVal product As String) As Boolean
            Return False
        End Function

        Public Function IsMaintenanceValidlifetime(ByVal product As String) As Boolean
            Return False
        End Function

        ''' <summary>Days from today until the given date (negative once it is past).</summary>
        Public Function DaysLeftSubscriptionOrMaintenance(ByVal endDate As String) As Integer
            Dim dtEnd As Date
            If Not Date.TryParseExact(endDate, DATE_FORMAT, CultureInfo.InvariantCulture, DateTimeStyles.None, dtEnd) Then Return 0
            Return CInt((dtEnd - Date.Today).TotalDays)
        End Function

        ''' <summary>The first-run date held in the record; the record is written on the first call.</summary>
        Friend Shared Function FirstRunDate(ByVal recordPath As String) As Date
            Dim dtFirst As Date
            If File.Exists(recordPath) AndAlso Date.TryParseExact(File.ReadAllText(recordPath).Trim, DATE_FORMAT, CultureInfo.InvariantCulture, DateTimeStyles.None, dtFirst) Then
                Return dtFirst
            End If
            Directory.CreateDirectory(Path.GetDirectoryName(recordPath))
            File.WriteAllText(recordPath, Date.Today.ToString(DATE_FORMAT, CultureInfo.InvariantCulture))
            Return Date.Today
        End Function

        Friend Shared Function DateToString(ByVal value As Date) As String
            Return value.ToString(DATE_FORMAT, CultureInfo.InvariantCulture)
        End Function

    End Class

    Public Module LicenseGlobals

        Public ActiveProduct As String = ""
        Public ProductName As String = ""
        Public ProductTitle As String = ""
        Public ProductVersion As String = ""
        Public SubProduct As String = ""
        ''' <summary>Path of the first-run record the licence is read from.</summary>
        Public License As String = ""
        Public Copyright As String = ""
        Public Modules As New List(Of String)
        Public LogWriter As VerifyLicense.WriteLog

        ''' <summary>Shows a stored yyyy-MM-dd date in the user's short date format.</summary>
        Public Function DisplayDateString(ByVal value As String) As String
            Dim dtValue As Date
            If Date.TryParseExact(value, "yyyy-MM-dd", CultureInfo.InvariantCulture, DateTimeStyles.None, dtValue) Then
                Return dtValue.ToShortDateString()
            End If
            Return value
        End Function

        ''' <summary>Fills the title and evaluation text for display and hands a line to LogWriter.</summary>
        Public Sub LogData(ByVal product As String, ByVal title As String, ByVal detail As String, ByVal subscriptionActiveYN As String, ByVal subscriptionType As String,
                           ByVal expiryCount As Short, ByRef productTitle As String, ByRef evalInfo As String, ByRef logStatus As String)
            If String.IsNullOrEmpty(productTitle) Then
                productTitle = IIf(String.IsNullOrEmpty(title), product, title)
            End If
            If expiryCount > 0 AndAlso License <> "" Then
                Dim nDay As Integer = CInt((Date.Today - VerifyLicense.FirstRunDate(License)).TotalDays) + 1
                evalInfo = " This is day " & nDay & " of the " & expiryCount & "-day evaluation."
            End If
            logStatus = ""
            If Not LogWriter Is Nothing Then
                LogWriter.Invoke(product & ": " & productTitle & evalInfo)
                logStatus = "Logged"
            End If
        End Sub

        ''' <summary>Reads the product's licence: always the evaluation counted from the first run.</summary>
        Public Sub ReadProductLicense(ByVal source As String, ByVal action As String, ByVal license As String, ByVal product As String, ByVal version As String,
                                      ByVal key As String, ByVal machine As String, ByRef expiryOn As String, ByRef licensedTo As String, ByRef licenseTerms As String,
                                      ByRef licensedOrg As String, ByRef licType As String, ByRef intendedFor As String, ByRef description As String,
                                      ByRef expiryCount As Short, ByRef serial As String, ByRef userName As String, ByRef email As String, ByRef phone As String,
                                      ByRef address As String, ByRef validTo As String, ByRef registeredOn As String, ByRef validFrom As String,
                                      ByRef maintenanceValidFrom As String, ByRef maintenanceValidTo As String, ByRef subscriptionType As String,
                                      ByRef subscriptionActiveYN As String, ByRef maintenanceVendorName As String)
            Dim dtFirst As Date = VerifyLicense.FirstRunDate(license)
            Dim dtEnd As Date = dtFirst.AddDays(VerifyLicense.EvaluationDays - 1)
            licType = "Evaluation Copy"
            intendedFor = "Evaluation Copy"
            description = product & " " & version & " runs as an evaluation from its first run"
            expiryCount = VerifyLicense.EvaluationDays
            licensedTo = Environment.UserName
            userName = Environment.UserName
            licensedOrg = ""
            licenseTerms = ""
            validFrom = VerifyLicense.DateToString(dtFirst)
            validTo = VerifyLicense.DateToString(dtEnd)
            expiryOn = validTo
            maintenanceValidFrom = ""
            maintenanceValidTo = ""
            subscriptionType = ""
            subscriptionActiveYN = ""
            maintenanceVendorName = ""
        End Sub

        ''' <summary>Reads a module's licence: the product's evaluation, shared by all modules.</summary>
        Public Sub ReadSubProductLicense(ByVal source As String, ByVal action As String, ByVal license As String, ByVal product As String, ByVal subProduct As String,
                                         ByVal key As String, ByVal machine As String, ByRef expiryOn As String, ByRef licensedTo As String, ByRef licenseTerms As String,
                                         ByRef licensedOrg As String, ByRef licType As String, ByRef intendedFor As String, ByRef description As String,
                                         ByRef expiryCount As Short, ByRef serial As String, ByRef userName As String, ByRef email As String, ByRef phone As String,
                                         ByRef address As String, ByRef validTo As String, ByRef registeredOn As String, ByRef validFrom As String,
                                         ByRef maintenanceValidFrom As String, ByRef maintenanceValidTo As String, ByRef subscriptionType As String,
                                         ByRef subscriptionActiveYN As String, ByRef maintenanceVendorName As String)
            ReadProductLicense(source, action, license, product, "", key, machine, expiryOn, licensedTo, licenseTerms, licensedOrg, licType, intendedFor, description,
                               expiryCount, serial, userName, email, phone, address, validTo, registeredOn, validFrom, maintenanceValidFrom, maintenanceValidTo,
                               subscriptionType, subscriptionActiveYN, maintenanceVendorName)
        End Sub

    End Module

    ''' <summary>Activation form: every key is refused, the product stays an evaluation.</summary>
    Public Class LicenseForm
        Inherits Form

        Private txtKey As New TextBox
        Private WithEvents cmdActivate As New Button
        Private cmdCancel As New Button

        Public Sub New()
            Me.Text = "Activate"
            Me.FormBorderStyle = FormBorderStyle.FixedDialog
            Me.ClientSize = New Drawing.Size(360, 80)
            txtKey.SetBounds(10, 12, 340, 20)
            cmdActivate.Text = "&Activate"
            cmdActivate.SetBounds(190, 45, 75, 25)
            cmdCancel.Text = "Cancel"
            cmdCancel.DialogResult = DialogResult.Cancel
            cmdCancel.SetBounds(275, 45, 75, 25)
            Me.Controls.AddRange(New Control() {txtKey, cmdActivate, cmdCancel})
            Me.CancelButton = cmdCancel
        End Sub

        Private Sub cmdActivate_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdActivate.Click
            MessageBox.Show("The product cannot be activated. It continues to run as an evaluation.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Me.DialogResult = DialogResult.Cancel
        End Sub
    End Class

    ''' <summary>Shows License.txt from the program folder.</summary>
    Public Class LicenseAgreementDialog
        Inherits Form

        Private txtAgreement As New TextBox

        Public Sub New()
            Me.Text = "License Agreement"
            Me.ClientSize = New Drawing.Size(600, 450)
            txtAgreement.Multiline = True
            txtAgreement.ReadOnly = True
            txtAgreement.ScrollBars = ScrollBars.Both
            txtAgreement.Dock = DockStyle.Fill
            Me.Controls.Add(txtAgreement)
        End Sub

        Public Sub LoadAgreement()
            Dim strFile As String = Path.Combine(Application.StartupPath, "License.txt")
            If File.Exists(strFile) Then txtAgreement.Text = File.ReadAllText(strFile)
        End Sub
    End Class

End Namespace
