' Lets the user choose between the default scan and a named scan profile, manage profiles, and
' record that choice for every report node in a tree view. ApplyScanProfileToSelectedReports opens
' the TempScheduleInfo database through ReportHelpers. For each node it deletes the report's
' tblSchedules row, sets its host input option, then inserts a fresh row. CanApplyScanProfile
' decides whether applying is allowed, EnableOKButton keeps the OK and Edit buttons in step with
' the radio buttons and combo box, and ArrangeEnterpriseLayout hides the profile controls when
' they are not needed. Errors are logged, not raised.
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports NTFSSecurityManagementSuiteCommon
Imports NtfsSecurityReports

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmCompareShares
    Inherits Form

    Public WithEvents ToolTip1 As ToolTip
    Public WithEvents addstrip As ToolStrip
    Public WithEvents lblDescription As Label
    Public WithEvents tvwApplyToReports As TreeView
    Public WithEvents tvwSelected As TreeView
    Public WithEvents FraSeparator As GroupBox
    Public WithEvents cmdOK As Button
    Public WithEvents cmdCancel As Button
    Public WithEvents cmdApplyTo As Button
    Public WithEvents Frame2 As GroupBox
    Public WithEvents optScanOption0 As RadioButton
    Public WithEvents cmdNewProfile As Button
    Public WithEvents cboScanProfiles As ComboBox
    Public WithEvents optScanOption1 As RadioButton
    Public WithEvents cmdEditProfile As Button
    Public WithEvents tvwEnterprise As TreeView
    Public WithEvents tbrTools As ToolStrip

#Region "Declarations"
    Private WithEvents mobjProcessingDialog As ProgressDialogController
#End Region

    Private WithEvents mobjupdateDialog As ProgressDialogController

    ''' <summary>
    ''' Reads and writes the _isUpdating field directly, with no checks on assignment.
    ''' </summary>
    Public Property IsErrorFreeStatus() As Boolean
        Get
            Return _isUpdating
        End Get
        Set(ByVal value As Boolean)
            _isUpdating = value
        End Set
    End Property

    ''' <summary>
    ''' Hands out the list held in _domainList itself, so a caller that changes the returned list
    ''' changes the form's list.
    ''' </summary>
    Public Property ErrorDescription() As List(Of String)
        Get
            Return _domainList
        End Get
        Set(ByVal value As List(Of String))
            _domainList = value
        End Set
    End Property

    Public Property IsDirectoryEnumerated() As Boolean
        Get
            Return _isLoaded
        End Get
        Set(ByVal value As Boolean)
            _isLoaded = value
        End Set
    End Property

#Region "ApplyScanProfileToSelectedReports"
    ''' <summary>
    ''' A node's Name serves as the report type and the STab key, so delete-then-insert leaves one
    ''' schedule row per report each time this runs.
    ''' </summary>
    Private Sub ApplyScanProfileToSelectedReports(ByRef poTreeview As Object, ByRef iOption As NTFSSecurityManagementSuiteCommon.mVariables.ReportHostInputOptionEnum, ByRef strScanProfileName As String, ByRef lResultant As NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileTypeEnum)

        ' A failure at any node jumps to the handler, which logs it and resumes at ERR_Exit, so
        ' reports handled before that node keep their new rows while later ones are skipped.
        On Error GoTo ERR_Handler
        Dim cRecordset = Nothing
        Dim cConn = Nothing
        Dim i As Short
        Dim strReportInstanceName As String
        Dim strReportType As String


        'Initialize
        cConn = CreateObject("ADODB.Connection")
        cRecordset = CreateObject("ADODB.Recordset")

        If ReportHelpers.OpenConnection(cConn, GObj_DataHandler.DbName("TempScheduleInfo")) = True Then

            ' With zero nodes the loop body never runs and nothing is written.
            For i = 0 To poTreeview.Nodes.Count - 1
                strReportInstanceName = poTreeview.Nodes(i).Name
                'find the reporttype given 
                strReportType = strReportInstanceName
                'Remove the deferred portion
                cConn.Execute("Delete from tblSchedules where [STab] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strReportType), , mGlob.adExecuteNoRecords)

                ReportHelpers.SetReportHostInputOption(strReportType, Nothing, True, iOption, strScanProfileName, lResultant)

                ' The WHERE 1=2 filter returns no rows; the query only opens an empty updatable
                ' recordset so that AddNew can append one row.
                If ReportHelpers.OpenRecordSet(cRecordset, "SELECT * FROM tblSchedules WHERE 1=2", cConn, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic) = True Then
                    cRecordset.AddNew()

                    'Configuration file related
                    cRecordset("Src Name") = strScanProfileName

                    Dim strRtbl As String
                    ' RLevel keeps the text before the first hyphen: "Domains-Trust" gives InStr
                    ' 8, so Mid takes characters 1 to 7, "Domains"; a name without a hyphen is
                    ' stored whole.
                    If strReportType.Contains("-") Then
                        strRtbl = Mid(strReportType, 1, InStr(strReportType, "-") - 1)
                    Else
                        strRtbl = strReportType
                    End If

                    cRecordset("RLevel") = strRtbl
                    cRecordset("STab") = strReportType
                    cRecordset("Host Input Option") = iOption

                    cRecordset.Update()
                    cRecordset.Close()

                End If

            Next i
        End If


ERR_Exit:

        ' Reached both after a normal loop and through Resume from the handler, so both ADO
        ' objects are passed for closing on either path.
        ReportHelpers.CloseConnection(cRecordset)
        ReportHelpers.CloseConnection(cConn)

        Exit Sub

ERR_Handler:
        WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmEnterpriseWithShare", "ApplyScanProfileToSelectedReports")
        Resume ERR_Exit

    End Sub
#End Region

#Region "CanApplyScanProfile"
    ''' <summary>
    ''' Returns False at once when the host input flag is False. Otherwise it checks every node,
    ''' shows a message for each one titled "Domains-Trust", and returns False if any matched.
    ''' </summary>
    Private Function CanApplyScanProfile(ByRef pobjNodeObject As Object, ByRef pblbHostInputOption As Boolean) As Boolean

        Dim blRet As Boolean = True
        Dim i As Short

        CanApplyScanProfile = False
        If pblbHostInputOption = False Then
            Exit Function
        End If

        For i = 0 To pobjNodeObject.Nodes.Count - 1
            If pobjNodeObject.Nodes(i).text = "Domains-Trust" Then
                MsgBox("A Scan Profile cannot be applied to " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(pobjNodeObject.Nodes(i).Text) & " report.", MsgBoxStyle.Information, GStr_MsgCap)
                blRet = False
            End If
        Next
        CanApplyScanProfile = blRet

    End Function
#End Region

#Region "EnableOKButton"
    ''' <summary>
    ''' Option 0 always enables OK. Option 1 enables OK and Edit only when the selected item's
    ''' ItemData is not -1, and disables both when it is. With an empty combo box or neither option
    ''' checked, the buttons keep their previous state.
    ''' </summary>
    Private Sub EnableOKButton()

        Try
            If optScanOption0.Checked = True Then
                cmdOK.Enabled = True
            ElseIf optScanOption1.Checked = True Then
                If cboScanProfiles.Items.Count > 0 Then
                    If (VB6.GetItemData(cboScanProfiles, cboScanProfiles.SelectedIndex) = -1) Then
                        cmdOK.Enabled = False
                        cmdEditProfile.Enabled = False
                    Else
                        cmdOK.Enabled = True
                        cmdEditProfile.Enabled = True
                    End If
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmEnterpriseWithShare", "EnableOKButton")
        End Try

    End Sub
#End Region

#Region "EditScanProfile"
    ''' <summary>
    ''' Opens the profile dialog in edit mode only for a selected item whose ItemData is not -1,
    ''' using the item's text as the profile name.
    ''' </summary>
    Private Sub EditScanProfile(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEditProfile.Click

        Dim strProfileName As String = ""
        Dim strProfileFullName As String = ""

        If cboScanProfiles.Items.Count > 0 Then
            If cboScanProfiles.SelectedIndex >= 0 Then
                If (VB6.GetItemData(cboScanProfiles, cboScanProfiles.SelectedIndex) <> -1) Then
                    strProfileName = VB6.GetItemString(cboScanProfiles, cboScanProfiles.SelectedIndex)
                    ReportHelpers.InvokeScanProfileDialog(cboScanProfiles, strProfileName, NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileCreationDispositionEnum.spDispositionEditExisting, strProfileFullName, 1)
                End If
            End If
        End If

        ' Focus returns to the Edit button only while it is both enabled and visible.
        If cmdEditProfile.Enabled = True And cmdEditProfile.Visible = True Then
            cmdEditProfile.Focus()
        End If

    End Sub
#End Region

#Region "NewScanProfile"
    ''' <summary>
    ''' Create mode passes the selected profile's name when a valid item is selected, and an empty
    ''' name otherwise.
    ''' </summary>
    Private Sub NewScanProfile(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNewProfile.Click

        Dim strProfileName As String = ""
        Dim strProfileFullName As String = ""

        If cboScanProfiles.Items.Count > 0 Then
            If cboScanProfiles.SelectedIndex >= 0 Then
                If (VB6.GetItemData(cboScanProfiles, cboScanProfiles.SelectedIndex) <> -1) Then
                    strProfileName = VB6.GetItemString(cboScanProfiles, cboScanProfiles.SelectedIndex)
                End If
            End If
        End If

        ReportHelpers.InvokeScanProfileDialog(cboScanProfiles, strProfileName, NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileCreationDispositionEnum.spDispositionCreateNew, strProfileFullName, 1)

    End Sub
#End Region

#Region "ArrangeEnterpriseLayout"
    ''' <summary>
    ''' Acts only when enableIt is False; with True the layout is left as it is, and idefScanOption
    ''' plays no part.
    ''' </summary>
    Private Sub ArrangeEnterpriseLayout(ByVal idefScanOption As Boolean, ByVal enableIt As Boolean)

        If enableIt = False Then

            optScanOption0.Visible = False
            optScanOption1.Visible = False
            cboScanProfiles.Visible = False
            cmdNewProfile.Visible = False
            cmdEditProfile.Visible = False

            ' Arithmetic is in twips: a left margin of 100 and the tree moved up to the hidden
            ' radio button's top. If FraSeparator sits at 3000 twips and the tree top at 500, the
            ' height is 3000 − (500 + 100) = 2400. The width likewise leaves 100 twips before the
            ' client area's right edge.
            tvwEnterprise.Left = CInt(VB6.TwipsToPixelsX(100))
            tvwEnterprise.Top = optScanOption0.Top
            tvwEnterprise.Height = CInt(VB6.TwipsToPixelsY(VB6.PixelsToTwipsY(FraSeparator.Top) - (VB6.PixelsToTwipsY(tvwEnterprise.Top) + 100)))
            tvwEnterprise.Width = CInt(VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(Me.ClientRectangle.Width) - (VB6.PixelsToTwipsX(tvwEnterprise.Left) + 100)))
        End If
    End Sub
#End Region

End Class
End Namespace
