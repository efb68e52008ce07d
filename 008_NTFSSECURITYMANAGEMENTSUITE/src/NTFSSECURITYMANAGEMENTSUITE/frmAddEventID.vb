' Implements a Windows Forms dialog that adds, edits or shows one event ID alert entry. An entry
' holds one or more comma-separated event IDs, optional e-mail alert settings and a list of host,
' share, folder or file paths. The constructor stores the mode, the server context and the entry
' object. Load then sets the title, restricts input to numbers, sets control states for the mode,
' copies the entry into the controls and attaches auto-complete lists built from ListenerMissions.
' On OK, the input is validated, duplicate IDs are checked against _existingEventIds in Add mode,
' and FillEventInfo writes the controls back into the same entry object before the dialog closes
' with OK. _strShareList is shared state: the Add Shares button builds it, FillEventInfo rebuilds
' it in Edit mode, and the OK handler compares it with the "\\server" host path.
Imports NTFSSecurityManagementSuiteCommon
Imports System.ComponentModel
Imports System.Linq
Imports Forms.Input


Namespace NTFSSECURITYMANAGEMENTSUITE
Public Class frmAddEventID

    ''' <summary>
    ''' Module identifier written to the log by every catch block in this form, together with the
    ''' method name.
    ''' </summary>
    Private Const ModuleName As String = "NTFSSecurityManagementSuite-Main-frmAddEventID"

    ''' <summary>
    ''' Server name; it is shown upper-cased in the title, forms the "\\server" host entry and is
    ''' passed to the share browser.
    ''' </summary>
    Dim strServer As String
    ''' <summary>
    ''' Domain, CSV path and listener path are only forwarded to frmBrowseShare when shares are
    ''' added.
    ''' </summary>
    Dim strDomain As String
    Dim strCSVPath As String
    Dim strListenerPath As String
    ''' <summary>
    ''' Set to True once PopulateModifiedValues loads an entry or FillEventInfo succeeds. It is read
    ''' back through IsLoaded.
    ''' </summary>
    Dim bEvenInfoExists As Boolean
    ''' <summary>
    ''' Assigned only in the ListenerMissions setter. It stays False unless that property is set,
    ''' and it gates SetSourceForAutoCompletion.
    ''' </summary>
    Dim bEditMode As Boolean

    ''' <summary>
    ''' IDs already configured, supplied by the caller. In Add mode they are used to reject
    ''' duplicates and to filter event ID suggestions. When this is Nothing or empty, the duplicate
    ''' check is skipped.
    ''' </summary>
    Friend _existingEventIds As List(Of String)

    ''' <summary>
    ''' The entry being edited or shown. FillEventInfo writes the accepted values into this same
    ''' object, so the caller reads the result from EventInfo after DialogResult.OK.
    ''' </summary>
    Private _EventIDInformation As Channel.EventInfoForAlerts
    ''' <summary>
    ''' Add, Edit or ShowProperties. It decides the title, which controls are editable, whether
    ''' validation runs and whether duplicate IDs are checked.
    ''' </summary>
    Private _enumAutoMailMode As NtfsSecurityReports.AppConstants.EntryAction

    ''' <summary>
    ''' Listener missions whose nested event entries supply the auto-complete suggestions.
    ''' </summary>
    Dim _EventIDInfo As List(Of Channel.ListenerMissionSettings)

    ''' <summary>
    ''' Selected paths joined by "," plus CRLF, for example "\\srv\a," &amp; vbCrLf &amp; "\\srv\b".
    ''' It becomes ShareName, and on OK it is compared with "\\" &amp; strServer to detect a
    ''' whole-host selection.
    ''' </summary>
    Dim _strShareList As String = ""

    ''' <summary>
    ''' Event information object, which is added to this class.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Friend Property EventInfo() As Channel.EventInfoForAlerts
        Get
            Return _EventIDInformation
        End Get
        Set(ByVal value As Channel.EventInfoForAlerts)
            _EventIDInformation = value
        End Set
    End Property

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="EnumAutoMailMode"></param>
    ''' <param name="Domain"></param>
    ''' <param name="Server"></param>
    ''' <param name="csvpath"></param>
    ''' <param name="listenerpath"></param>
    ''' <param name="objEventID"></param>
    ''' <remarks></remarks>
    Friend Sub New(ByVal EnumAutoMailMode As NtfsSecurityReports.AppConstants.EntryAction, ByVal Domain As String, ByVal Server As String, ByVal csvpath As String, ByVal listenerpath As String, ByVal objEventID As Channel.EventInfoForAlerts)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _enumAutoMailMode = EnumAutoMailMode
        strServer = Server
        strDomain = Domain
        strCSVPath = csvpath
        strListenerPath = listenerpath
        ' Stored through the property, so the object passed in is the one later read by
        ' PopulateModifiedValues and GetFormTitle and filled by FillEventInfo.
        EventInfo = objEventID

    End Sub

    ''' <summary>
    ''' True after an entry has been loaded into the controls or saved from them.
    ''' </summary>
    Friend ReadOnly Property IsLoaded() As Boolean
        Get
            Return bEvenInfoExists
        End Get
    End Property

    ''' <summary>
    ''' Listener mission settings used as the source for auto completion.
    ''' Auto completion is enabled unless it is the show properties case.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Friend WriteOnly Property ListenerMissions() As List(Of Channel.ListenerMissionSettings)
        Set(ByVal value As List(Of Channel.ListenerMissionSettings))
            ' Reads _enumAutoMailMode, which the constructor has already set. Because auto
            ' completion is built only during Load, this property has an effect only when it is
            ' assigned between construction and showing the form.
            bEditMode = Not (_enumAutoMailMode = NtfsSecurityReports.AppConstants.EntryAction.ShowProperties)
            _EventIDInfo = value
        End Set
    End Property

    ''' <summary>
    ''' Runs all setup once, when the form first loads.
    ''' </summary>
    Private Sub frmAddAlerts_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LoadAndInitializeForm()
    End Sub

    ''' <summary>
    ''' Load control and do initial settings
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LoadAndInitializeForm()

        'To set title based on user operation selection
        Me.Text = GetFormTitle()

        'Set max char in event id textbox
        SetTextBoxMaxChar()

        ' Controls are locked and the fields filled before the suggestion lists are attached.
        ' Setting SendMailCheckBox.Checked inside this step raises chkSendmail_CheckedChanged.
        EnableControlsBasedOnUserOpSelection()

        ' Builds the suggestion lists from the missions; when bEditMode is False, nothing is
        ' attached.
        SetSourceForAutoCompletion()

    End Sub

    ''' <summary>
    ''' Restrict the event ID and alert threshold textboxes to numbers.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetTextBoxMaxChar()

        ' Both boxes get the same numeric restrictor; they differ only in the IsRestrictZero flag,
        ' which is False for the event ID box and True for the threshold box.
        Dim txtForNumber As IRestrictableInput = New NumericTextBoxRestrictor(EventIdTextBox)
        txtForNumber.IsRestrictZero = False
        txtForNumber.RestrictNonNumberedInput()

        Dim txtForThreshold As IRestrictableInput = New NumericTextBoxRestrictor(AlertThresholdTextBox)
        txtForThreshold.IsRestrictZero = True
        txtForThreshold.RestrictNonNumberedInput()

    End Sub

    ''' <summary>
    ''' Enables and disables the controls , same anologous to Active Modes.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub EnableControlsBasedOnUserOpSelection()

        ' Add mode matches no case, so the designer defaults and empty fields stay as they are.
        Select Case _enumAutoMailMode

            Case NtfsSecurityReports.AppConstants.EntryAction.Edit, NtfsSecurityReports.AppConstants.EntryAction.ShowProperties

                ' Passes True for Edit, which leaves the entry partly editable, and False for
                ' ShowProperties, which makes every field read-only.
                EnableAndDisableControls(_enumAutoMailMode = NtfsSecurityReports.AppConstants.EntryAction.Edit)
                PopulateModifiedValues()

        End Select

    End Sub

    ''' <summary>
    ''' For True (Edit), the event ID stays fixed because the entry is identified by it, so the ID
    ''' box is read-only and Search is disabled, while Remove is shown and one share can be
    ''' selected. For False (ShowProperties), every input is locked and share selection is turned
    ''' off.
    ''' </summary>
    Private Sub EnableAndDisableControls(ByVal blnEnable As Boolean)

        If blnEnable Then

            'To Enable the controls.

            'Event ID
            EventIdTextBox.ReadOnly = True 'In this scenario, it is read-only

            'Event ID
            SearchButton.Enabled = False 'In this scenario, it is Disabled(as it is dependent upon EventID)

            'Remove button
            RemoveButton.Visible = True

            'ListBox 
            ShareListBox.SelectionMode = SelectionMode.One 'Enabled

        Else


            'To disable the controls.

            'ListBox
            ShareListBox.SelectionMode = SelectionMode.None

            'Remove button
            RemoveButton.Visible = False

            ' Share adding and the mail toggle are disabled, so the shown entry cannot be changed.
            SearchButton.Enabled = False
            AddSharesButton.Enabled = False

            SendMailCheckBox.Enabled = False

            'Event ID
            EventIdTextBox.ReadOnly = True

            'Button 
            SearchButton.Enabled = False

            'Textboxes,Richtextbox
            SenderTextBox.ReadOnly = True
            ' Recipients is locked with ReadOnly here, while the mail toggle handlers switch its
            ' Enabled state instead.
            RecipientsTextBox.ReadOnly = True
            SmtpTextBox.ReadOnly = True
            AlertThresholdTextBox.ReadOnly = True
            EventDescTextBox.ReadOnly = True

        End If

    End Sub

    ''' <summary>
    ''' To fill modified values for edit and show properties case.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub PopulateModifiedValues()

        Dim lstEventInfoSpecification As New List(Of String)
        Dim strTempStrValue As String = ""

        ' Without an entry, the fields stay empty and bEvenInfoExists stays False.
        If Not EventInfo Is Nothing Then

            With EventInfo

                ' Only the exact strings "Yes" and "No" load the entry. Any other value leaves
                ' every field empty.
                If .EmailAlertConfigured = "Yes" Then

                    SendMailCheckBox.Checked = True
                    EventIdTextBox.Text = .EventID
                    SenderTextBox.Text = .Sender
                    RecipientsTextBox.Text = .Recipients
                    SmtpTextBox.Text = .SMTPServerName
                    ' The threshold is shown only when alerts are on; the "No" branch clears it.
                    AlertThresholdTextBox.Text = .AlertThreshold
                    EventDescTextBox.Text = .EventIDDescription
                    bEvenInfoExists = True
                    ' ShareName is stored in the _strShareList format, joined by "," and CRLF.
                    strTempStrValue = .ShareName

                    ' Each part is trimmed, which also strips the CRLF. For example, "\\srv\a," &
                    ' vbCrLf & "\\srv\b" becomes the two items "\\srv\a" and "\\srv\b".
                    If strTempStrValue.Contains(",") Then
                        lstEventInfoSpecification = strTempStrValue.Split(",").ToList
                        For Each eachShare As String In lstEventInfoSpecification
                            ShareListBox.Items.Add(eachShare.Trim)
                        Next
                    Else
                        ' A single path is added as it is, without trimming.
                        ShareListBox.Items.Add(strTempStrValue)
                    End If

                ' Alerts are off; the other stored fields are still shown, but the threshold box
                ' is left empty.
                ElseIf .EmailAlertConfigured = "No" Then

                    SendMailCheckBox.Checked = False
                    EventIdTextBox.Text = .EventID
                    SenderTextBox.Text = .Sender
                    RecipientsTextBox.Text = .Recipients
                    SmtpTextBox.Text = .SMTPServerName
                    AlertThresholdTextBox.Text = String.Empty
                    EventDescTextBox.Text = .EventIDDescription
                    bEvenInfoExists = True


                    ' The share list is split the same way as in the "Yes" branch above.
                    strTempStrValue = .ShareName

                    If strTempStrValue.Contains(",") Then
                        lstEventInfoSpecification = strTempStrValue.Split(",").ToList
                        For Each eachShare As String In lstEventInfoSpecification
                            ShareListBox.Items.Add(eachShare.Trim)
                        Next
                    Else
                        ShareListBox.Items.Add(strTempStrValue)
                    End If

                End If

            End With
        End If

    End Sub

    ''' <summary>
    ''' OK button click event
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkButton.Click

        'Flag to check wether we have already shown the message to user stating that event ID configured already.
        Dim EventIDAlreadyExistsMessageShown As Boolean = False

        ' Returns True at once for ShowProperties. Otherwise it returns True only after validation
        ' and FillEventInfo both succeed, so EventInfo already holds the new values below.
        If WillProceedFileValidationAndAddNewEvent(EventIDAlreadyExistsMessageShown) Then

            ' Contains is a substring test on the whole comma list, so "4663,100" matches. The
            ' warning appears only when the host path is the single selected item, compared
            ' case-sensitively: for server "SRV" the value must be exactly "\\SRV".
            If (EventInfo.EventID.Contains("4663") Or EventInfo.EventID.Contains("4670")) AndAlso String.Equals(_strShareList, "\\" & strServer) Then
                Dim strFloodingMessage As String = "Selecting entire Host for the Event IDs('4670','4663') may cause event flooding in NTFS Change Auditor."
                MessageBox.Show(strFloodingMessage, "NTFS Change Auditor", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If

            ' Shows a notice whenever the selection is anything other than the host alone. Both
            ' messages are informational, and the dialog still closes with OK.
            If EventInfo.EventID.Contains("5142") AndAlso Not String.Equals(_strShareList, "\\" & strServer) Then
                Dim strEntireHostMessage As String = "Entire Host will be configured for the Event ID(5142) by default in NTFS Change Auditor."
                MessageBox.Show(strEntireHostMessage, "NTFS Change Auditor", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If

            'this event ID will be configured.
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        End If

    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Me.Close()

    End Sub

    ''' <summary>
    ''' Save event ID information
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function FillEventInfo() As Boolean

        ' Copies the controls into the entry. It returns True on success. On an exception it logs
        ' the error, shows the message and returns the default False, so the dialog stays open.
        Try

            With _EventIDInformation

                ' Edit mode rebuilds the joined list from the current list box items, so removals
                ' made with the Remove button are included. The format matches btnAddShares_Click.
                If _enumAutoMailMode = NtfsSecurityReports.AppConstants.EntryAction.Edit Then
                    _strShareList = ""
                    For Each strLstItem As String In ShareListBox.Items
                        If String.IsNullOrEmpty(_strShareList) Then
                            _strShareList = strLstItem
                        Else
                            _strShareList = _strShareList & "," & _
                                            vbCrLf & strLstItem
                        End If
                    Next
                End If

                ' With alerts on, every mail field is copied from its box.
                If SendMailCheckBox.Checked Then
                    .EventID = EventIdTextBox.Text
                    .EmailAlertConfigured = "Yes"
                    .SMTPServerName = SmtpTextBox.Text
                    .Sender = SenderTextBox.Text
                    .Recipients = RecipientsTextBox.Text
                    ' The box has already passed IsNumeric. CInt rounds a decimal such as "2.5" to
                    ' 2 and throws for values outside the Integer range; that exception is caught
                    ' below.
                    .AlertThreshold = CInt(AlertThresholdTextBox.Text)
                    .EventIDDescription = EventDescTextBox.Text
                    .ShareName = _strShareList

                ElseIf SendMailCheckBox.Checked = False Then
                    .EventID = EventIdTextBox.Text
                    .EmailAlertConfigured = "No"
                    .SMTPServerName = String.Empty
                    .Sender = String.Empty
                    .Recipients = String.Empty
                    ' Nothing assigns the default value of the property's type.
                    .AlertThreshold = Nothing
                    .EventIDDescription = String.Empty
                    .ShareName = _strShareList
                End If

            End With

            ' Reached only when every assignment succeeds.
            bEvenInfoExists = True

            Return True

        Catch ex As Exception
            ' Err.Number reflects the exception caught in this block.
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, ex.Message, ModuleName, "FillEventInfo")
            MessageBox.Show(ex.Message, mGlob.PRODUCT_NAME, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

    End Function

    ''' <summary>
    ''' Validate the added event IDs.
    ''' </summary>
    ''' <param name="EventIDAlreadyExistsMessageShown">To avoid duplicate message </param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function CanValidateAddedEventID(ByRef EventIDAlreadyExistsMessageShown As Boolean) As Boolean

        ' Validates the fields needed for the current checkbox state, then checks for duplicates
        ' in Add mode. The non-short-circuit And runs every validator, so every invalid control
        ' gets its error icon, not only the first one.
        Dim lstAddedEventID As New List(Of String)
        Dim AddedEventIDs As String = ""

        'First validate the inputs and then save event ID information
        If SendMailCheckBox.Checked Then

            If IsValidControl(EventIdTextBox, "IsValidInputs") And _
                IsValidControl(SmtpTextBox, "IsValidInputs") And _
                IsValidControl(SenderTextBox, "IsValidInputs") And _
                IsValidControl(RecipientsTextBox, "IsValidInputs") And _
                IsValidControl(AlertThresholdTextBox, "IsValidInputs") And IsValidListBox(ShareListBox, "IsValidInputs") Then

                    ' Duplicate checks apply only when adding. In Edit mode the ID box is
                    ' read-only, so the check is skipped.
                    If _enumAutoMailMode = NtfsSecurityReports.AppConstants.EntryAction.Add Then

                        If _existingEventIds IsNot Nothing Then
                            If _existingEventIds.Count > 0 Then

                                'Check if the textbox info event id contain comma and Validate the user input for duplication event ID
                                If EventIdTextBox.Text.Contains(",") Then

                                    'Split and get only unique/distinct values
                                    lstAddedEventID = EventIdTextBox.Text.Split(",").Distinct.ToList

                                    ' Example: the text "10,20,10" with existing {"20"} splits to
                                    ' 10, 20, 10, Distinct gives 10 and 20, and Except leaves 10.
                                    ' Parts are not trimmed, so " 20" does not match "20".
                                    lstAddedEventID = lstAddedEventID.Except(_existingEventIds).ToList

                                    ' Every entered ID is already configured, so nothing is left
                                    ' to add.
                                    If lstAddedEventID.Count = 0 Then
                                        'Means already configured
                                        MessageBox.Show(String.Format("Event ID '{0}' already exists.", EventIdTextBox.Text), mGlob.PRODUCT_NAME, MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                                        Return False
                                    Else

                                        'Means configured successfully
                                        For Each strEvent As String In lstAddedEventID
                                            ' Builds ",10,30" and then strips the leading comma,
                                            ' giving "10,30".
                                            AddedEventIDs = AddedEventIDs & "," & strEvent
                                        Next strEvent

                                        ' Already configured IDs are removed from the box without
                                        ' a message, and only the new ones are saved.
                                        EventIdTextBox.Text = AddedEventIDs.TrimStart(",")

                                        Return True

                                    End If

                                Else

                                    'Means that user entered single event ID
                                    If _existingEventIds.Contains(EventIdTextBox.Text) Then
                                        'Means already configured
                                        MessageBox.Show(String.Format("Event ID '{0}' already exists.", EventIdTextBox.Text), mGlob.PRODUCT_NAME, MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                                        ' This is the only branch that sets the caller's flag.
                                        EventIDAlreadyExistsMessageShown = True
                                        Return False
                                    Else
                                        'Means event ID is not in our configured list and hence will be configured.
                                        Return True
                                    End If
                                End If

                            Else
                                ' The list exists but is empty, so any ID is accepted.
                                Return True 'means no alerts so far and so proceed
                            End If
                        Else
                            ' Without a list of configured IDs, the check is skipped.
                            Return True 'first time added alerts
                        End If
                    Else
                        Return True 'edit mode
                    End If
            Else
                ' At least one validator failed; its control now shows an error icon.
                Return False 'invalid input
            End If

            'Without email notification
        ElseIf SendMailCheckBox.Checked = False Then

            ' Without alerts, only the event IDs and the share list are required; both are
            ' evaluated, so both can show errors.
            If IsValidControl(EventIdTextBox, "IsValidInputs") And _
                IsValidListBox(ShareListBox, "IsValidInputs") Then

                If _enumAutoMailMode = NtfsSecurityReports.AppConstants.EntryAction.Add Then

                    If _existingEventIds IsNot Nothing Then

                        If _existingEventIds.Count > 0 Then

                            'Check if the textbox info event id contain comma and Validate the user input.
                            If EventIdTextBox.Text.Contains(",") Then

                                'Split and get only unique/distinct values
                                lstAddedEventID = EventIdTextBox.Text.Split(",").Distinct.ToList

                                ' Same distinct-then-except filtering as the mail branch above.
                                lstAddedEventID = lstAddedEventID.Except(_existingEventIds).ToList

                                If lstAddedEventID.Count = 0 Then
                                    'Means already configured
                                    MessageBox.Show(String.Format("Event ID '{0}' already exists.", EventIdTextBox.Text), mGlob.PRODUCT_NAME, MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                                    Return False
                                Else

                                    'Means configured successfully
                                    For Each strEvent As String In lstAddedEventID
                                        AddedEventIDs = AddedEventIDs & "," & strEvent
                                    Next strEvent

                                    EventIdTextBox.Text = AddedEventIDs.TrimStart(",")

                                    Return True

                                End If

                            Else

                                'Means that user entered single event ID
                                If _existingEventIds.Contains(EventIdTextBox.Text) Then
                                    'Means already configured
                                    MessageBox.Show(String.Format("Event ID '{0}' already exists.", EventIdTextBox.Text), mGlob.PRODUCT_NAME, MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                                    Return False
                                Else
                                    'Means event ID is not in our configured list and hence will be configured.
                                    Return True
                                End If
                            End If
                        Else
                            ' An empty configured list accepts any ID.
                            Return True 'means no alerts so far and so proceed
                        End If
                    Else
                        Return True 'first time added alerts
                    End If
                Else
                    Return True 'edit mode
                End If
            Else
                Return False 'invalid input
            End If

        End If

    End Function

    ''' <summary>
    ''' Validating event of the textboxes
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub TextBoxes_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles EventIdTextBox.Validating, _
                                        SmtpTextBox.Validating, SenderTextBox.Validating, _
                                        RecipientsTextBox.Validating, AlertThresholdTextBox.Validating

        ' Runs only in Add or Edit mode. e.Cancel is never set, so focus can always leave the box;
        ' the only effect is the error icon.
        If (_enumAutoMailMode = NtfsSecurityReports.AppConstants.EntryAction.Add) Or _
            _enumAutoMailMode = NtfsSecurityReports.AppConstants.EntryAction.Edit Then

            ' With alerts on, the box being left is checked; with alerts off, the event ID box is
            ' always rechecked, whichever box raised the event.
            If SendMailCheckBox.Checked Then
                Call IsValidControl(TryCast(sender, Control), "TextBoxes_Validating")
            ElseIf SendMailCheckBox.Checked = False Then
                Call IsValidControl(EventIdTextBox, "IsValidInputs")
            End If

        End If

    End Sub


    ''' <summary>
    ''' Validate the control and show error message.
    ''' </summary>
    ''' <param name="Control">Control which needs to be validated.</param>
    ''' <param name="ValidationCase">which type of control to be validate.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function IsValidControl(ByVal Control As Control, ByVal ValidationCase As String, Optional ByVal ShowMessageBox As Boolean = True) As Boolean

        ' Returns True only on the explicit success paths. Empty text, a failed number check or an
        ' exception all reach the end and return False. ShowMessageBox False suppresses setting
        ' the error text, but it does not change the result.
        Dim strArrNumber() As String = Nothing

        Try

            ' A Nothing control, for example a failed TryCast of the sender, returns False.
            If Not Control Is Nothing Then

                ' Any earlier error on the control is cleared before it is checked again.
                If Not String.IsNullOrEmpty(Control.Text) Then

                    'To reset error message.
                    SetErrorProvider(Control, String.Empty)

                    'Validating according to the case
                    Select Case Control.Name

                        Case RecipientsTextBox.Name, SenderTextBox.Name

                            'For validating semicolon seperated email addresses.
                            Dim strArrEmailListValidation() As String = Control.Text.Split(New Char() {";"c}, StringSplitOptions.RemoveEmptyEntries)
                            For Each strSemicolonSeperatedEmail As String In strArrEmailListValidation
                                strSemicolonSeperatedEmail = strSemicolonSeperatedEmail.TrimEnd()
                                ' The first address that fails stops the loop and returns False,
                                ' leaving the error set.
                                If Utilities.IsValidEmailID(strSemicolonSeperatedEmail) Then
                                    'To reset error message.
                                    SetErrorProvider(Control, String.Empty)
                                Else
                                    'Validate e-mail address BL
                                    If ShowMessageBox Then
                                        SetErrorProvider(Control, "E-mail address must be a valid e-mail address format." & vbCr & "For example 'someone@example.com'.")
                                    End If
                                    Return False
                                End If
                            Next

                            Return True

                        ' The ID box accepts one number or a comma list. For example, "4663,4670"
                        ' passes, while "4663,x" and "1,,2" fail because IsNumeric rejects "x" and
                        ' the empty part.
                        Case EventIdTextBox.Name

                            If Control.Text.Contains(",") Then
                                'Split and get only unique/distinct values
                                strArrNumber = Control.Text.Split(",").Distinct.ToArray

                                For Each strNum As String In strArrNumber

                                    If Not IsNumeric(strNum) Then
                                        'Should contain Numbers.
                                        If ShowMessageBox Then
                                            SetErrorProvider(Control, "Enter a valid number.")
                                        End If
                                        Return False
                                    End If



                                Next
                                SetErrorProvider(Control, String.Empty)
                                Return True
                            Else
                                ' A single value that is not numeric falls out of the Select and
                                ' returns False.
                                If IsNumeric(Control.Text) Then
                                    SetErrorProvider(Control, String.Empty)
                                    Return True
                                Else
                                    'Should contain Numbers.
                                    If ShowMessageBox Then
                                        SetErrorProvider(Control, "Enter a valid number.")
                                    End If
                                End If
                            End If


                        ' The threshold only has to be numeric here. The zero rule is left to the
                        ' input restrictor set up in SetTextBoxMaxChar.
                        Case AlertThresholdTextBox.Name
                            If IsNumeric(Control.Text) Then
                                SetErrorProvider(Control, String.Empty)
                                Return True
                            Else
                                'Should contain Numbers.
                                If ShowMessageBox Then
                                    SetErrorProvider(Control, "Enter a valid number.")
                                End If
                            End If

                        ' Any non-empty SMTP server name is accepted.
                        Case SmtpTextBox.Name
                            'To reset error message.
                            SetErrorProvider(Control, String.Empty)
                            Return True

                    End Select

                Else

                    If ShowMessageBox Then
                        ' Empty text shows the mandatory-field message that matches the control.
                        SetErrorMessageForMandatoryFiels(Control)
                    End If

                End If

            End If

        Catch ex As Exception
            ' The log entry uses the name "ValidateControl", and the function returns False.
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, ex.Message, ModuleName, "ValidateControl")
        End Try


    End Function

    ''' <summary>
    ''' Maps each text box to its mandatory-field message. Other controls, including the description
    ''' box, get none.
    ''' </summary>
    Private Sub SetErrorMessageForMandatoryFiels(ByVal Control As Control)

        Select Case Control.Name

            Case EventIdTextBox.Name
                SetErrorProvider(Control, ValidationMessages.EventIdRequiredMessage)

            Case SmtpTextBox.Name
                SetErrorProvider(Control, ValidationMessages.SmtpRequiredMessage)

            Case SenderTextBox.Name
                SetErrorProvider(Control, ValidationMessages.SenderRequiredMessage)

            Case RecipientsTextBox.Name
                SetErrorProvider(Control, ValidationMessages.RecipientsRequiredMessage)

            Case AlertThresholdTextBox.Name
                SetErrorProvider(Control, ValidationMessages.ThresholdRequiredMessage)

        End Select

    End Sub

    ''' <summary>
    ''' Places the icon left of the control. Passing an empty string clears the error.
    ''' </summary>
    Private Sub SetErrorProvider(ByVal Control As Control, ByVal strError As String)

        InputErrorProvider.SetIconAlignment(Control, ErrorIconAlignment.MiddleLeft)
        InputErrorProvider.SetError(Control, strError)

    End Sub

    ''' <summary>
    ''' Event to validate ListBox.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub lstShare_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ShareListBox.Validating

        ' Validating handler for the share list. In Add or Edit mode, it flags the list as
        ' mandatory when it is empty.
        If _enumAutoMailMode = NtfsSecurityReports.AppConstants.EntryAction.Add OrElse _enumAutoMailMode = NtfsSecurityReports.AppConstants.EntryAction.Edit Then

            If ShareListBox.Items.Count = 0 Then
                'Share name mandatory
                InputErrorProvider.SetIconAlignment(ShareListBox, ErrorIconAlignment.MiddleLeft)
                InputErrorProvider.SetError(ShareListBox, ValidationMessages.ShareRequiredMessage)
            End If

        End If

    End Sub

    ''' <summary>
    ''' A count-only check. The count is read from the argument, while the error is always placed on
    ''' ShareListBox, which is what both callers pass.
    ''' </summary>
    Private Function IsValidListBox(ByVal listbox As ListBox, ByVal ValidationCase As String, Optional ByVal ShowMessageBox As Boolean = True)

        If listbox.Items.Count = 0 Then
            'Share name mandatory
            InputErrorProvider.SetIconAlignment(ShareListBox, ErrorIconAlignment.MiddleLeft)
            InputErrorProvider.SetError(ShareListBox, ValidationMessages.ShareRequiredMessage)
            Return False
        Else
            Return True
        End If


    End Function

    ''' <summary>
    ''' Set intellisense
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetSourceForAutoCompletion()

        ' Flattens every event entry of every mission into EventInfoForAlerts objects, then builds
        ' distinct suggestion lists for the ID, SMTP, sender, threshold and description boxes. It
        ' runs only when ListenerMissions was set and the mode is not ShowProperties. Any
        ' exception is logged, and the remaining lists are skipped.
        Try

            If bEditMode AndAlso Not _EventIDInfo Is Nothing Then

                Dim lstAlerts As New List(Of Channel.EventInfoForAlerts)

                For Each objEventInfoSpec As Channel.ListenerMissionSettings In _EventIDInfo
                    For Each objEventInfo As Channel.EventInfoSpecification In objEventInfoSpec.EventIDInfo
                        With objEventInfo
                            lstAlerts.Add(New Channel.EventInfoForAlerts(.EventID, .ShareName, .EmailAlertConfigured, .SMTPServerName, .Sender, .Recipients, .AlertThreshold, .EventIDDescription))
                        End With
                    Next
                Next

                If lstAlerts.Count > 0 Then

                    'To get Distinct Event ID, sender, recipient,threshold and EventID description
                    If _enumAutoMailMode <> NtfsSecurityReports.AppConstants.EntryAction.Edit Then
                        Dim EventIDListSource As New AutoCompleteStringCollection

                        'If it is add alerts case, only unconfigured eventIDs should be listed in the drop down.
                        Dim EventIDSource As New List(Of String)
                        ' Suggests only IDs not yet configured. This list is not made distinct, so
                        ' one ID appearing in several missions is added more than once.
                        If _existingEventIds IsNot Nothing Then
                            For Each objEventIDInfo As Channel.EventInfoForAlerts In lstAlerts

                                'Get unconfigured event ID(If it is not in our already configured list)
                                If Not _existingEventIds.Contains(objEventIDInfo.EventID) Then
                                    EventIDSource.Add(objEventIDInfo.EventID)
                                End If

                            Next
                        Else
                            EventIDSource.AddRange(lstAlerts.Select(Function(eve) eve.EventID))
                        End If

                        If Not EventIDSource Is Nothing Then
                            EventIDListSource.AddRange(EventIDSource.ToArray)
                            ' Attaches the suggestions even when the filtered list is empty.
                            SetIntellisenseTextBox(EventIdTextBox, EventIDListSource)
                        End If

                    End If

                    'Show configured value in the SMTP seever
                    Dim SMTPserverListSource As New AutoCompleteStringCollection
                    ' Recipients get no suggestion list; only the SMTP, sender, threshold,
                    ' description and ID boxes do.
                    SMTPserverListSource.AddRange((From SMTP In lstAlerts Select SMTP.SMTPServerName).Distinct.ToArray)
                    SetIntellisenseTextBox(SmtpTextBox, SMTPserverListSource)

                    'Show configured value in the Sender Textbox
                    Dim SenderListSource As New AutoCompleteStringCollection
                    SenderListSource.AddRange((From Sender In lstAlerts Select Sender.Sender).Distinct.ToArray)
                    SetIntellisenseTextBox(SenderTextBox, SenderListSource)

                    'Show configured value in the Threshold Textbox
                    Dim ThresholdListSource As New AutoCompleteStringCollection
                    ' The thresholds are converted to strings because the collection holds text;
                    ' Distinct then collapses equal values, for example "5" and "5".
                    ThresholdListSource.AddRange((From threshold In lstAlerts Select strThreshold = threshold.AlertThreshold.ToString).Distinct.ToArray)
                    SetIntellisenseTextBox(AlertThresholdTextBox, ThresholdListSource)

                    'To show description
                    Dim DescSource As New AutoCompleteStringCollection
                    ' A description that is Nothing makes ToString throw. The catch below logs the
                    ' error, and the description box gets no suggestions.
                    DescSource.AddRange((From Desc In lstAlerts Select strDesc = Desc.EventIDDescription.ToString).Distinct.ToArray)
                    SetIntellisenseTextBox(EventDescTextBox, DescSource)


                End If

            End If

        Catch ex As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, ex.Message, ModuleName, "SetSourceForAutoCompletion")
        End Try


    End Sub

    ''' <summary>
    ''' Uses Suggest mode with a custom source, so matches appear in a drop-down list without
    ''' completing the text inline.
    ''' </summary>
    Private Sub SetIntellisenseTextBox(ByVal txtcontrol As TextBox, ByVal autoCollection As AutoCompleteStringCollection)
        Try
            If Not autoCollection Is Nothing Then
                With txtcontrol
                    .AutoCompleteCustomSource = autoCollection
                    .AutoCompleteMode = AutoCompleteMode.Suggest
                    .AutoCompleteSource = AutoCompleteSource.CustomSource
                End With
            End If
        Catch ex As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, ex.Message, ModuleName, "SetIntellisenseTextBox")
        End Try
    End Sub

    ''' <summary>
    ''' Also fires when PopulateModifiedValues sets Checked during Load. The mode guard keeps
    ''' ShowProperties fields locked in that case.
    ''' </summary>
    Private Sub chkSendmail_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SendMailCheckBox.CheckedChanged

        If _enumAutoMailMode = NtfsSecurityReports.AppConstants.EntryAction.Add Or _enumAutoMailMode = NtfsSecurityReports.AppConstants.EntryAction.Edit Then

            If SendMailCheckBox.Checked Then
                ' Recipients is switched with Enabled, while the other boxes use ReadOnly;
                ' SetReadOnlyTextBoxes reverses exactly these five settings.
                SmtpTextBox.ReadOnly = False
                SenderTextBox.ReadOnly = False
                RecipientsTextBox.Enabled = True
                AlertThresholdTextBox.ReadOnly = False
                EventDescTextBox.ReadOnly = False

            ElseIf SendMailCheckBox.Checked = False Then
                SetReadOnlyTextBoxes()
            End If

        End If

    End Sub

    ''' <summary>
    ''' Load event ID
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub btnSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SearchButton.Click

        ' To bring the file picker type dialog box and get the list of events that were added from the UI of the NTFS Change Auditor
        Dim frmeventidchooser As New frmEventIDPicker(String.Empty)
        ' Opens the picker modally. After it closes, its _FindEventID holds the chosen IDs,
        ' possibly ending with a comma.
        frmeventidchooser.ShowDialog()
        If EventIdTextBox.Text = String.Empty Then
            ' An empty box takes the picker result directly, with the trailing comma removed.
            EventIdTextBox.Text = frmeventidchooser._FindEventID.TrimEnd(",")
        Else
            EventIdTextBox.Text = EventIdTextBox.Text.TrimEnd(",")
            ' Appends to the existing IDs. For example, "10," and picker "20," give "10,20"; an
            ' empty picker result gives "10," and then "10" after the trim below.
            EventIdTextBox.Text = EventIdTextBox.Text & "," & frmeventidchooser._FindEventID.TrimEnd(",")
            EventIdTextBox.Text = EventIdTextBox.Text.TrimEnd(",")
        End If
        ' The dialog is disposed only after _FindEventID has been read.
        frmeventidchooser.Dispose()

    End Sub

    Private Sub btnAddShares_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddSharesButton.Click

        'To get host/shares/folder/files
        Dim MasterNodeList = New List(Of String)
        ' The browse dialog receives this list instance, and the selections it holds after the
        ' dialog closes are read below.
        Dim objFileShare As New frmBrowseShare(strDomain, strServer, strCSVPath, strListenerPath, MasterNodeList)
        objFileShare.ShowDialog()
        objFileShare.Dispose()

        'Check to avoid Overriding the Item present in the List
        If Not MasterNodeList Is Nothing Then
            ' Cancelling the browser or choosing nothing leaves the current list unchanged.
            If MasterNodeList.Count > 0 Then

                ' The host entry excludes all others, so a list that already holds the host is
                ' replaced by any new selection. This host test ignores case.
                If ShareListBox.Items.Cast(Of String)().Any(Function(item) String.Equals(item, "\\" & strServer, StringComparison.InvariantCultureIgnoreCase)) Then
                    ' An existing host entry is replaced by any new selection, so the host never
                    ' appears alongside other paths.
                    ShareListBox.Items.Clear()
                    _strShareList = ""
                End If

                For Each strName As String In MasterNodeList

                    'If Host has been selected, the rest of the items should not be added
                    Dim strhostname As String = String.Format("\\{0}", strServer)
                    ' If the host is selected, for example "\\srv" for server "SRV" (compared
                    ' ignoring case), the list becomes that single item and the remaining
                    ' selections are skipped.
                    If (String.Equals(strName, strhostname, StringComparison.InvariantCultureIgnoreCase)) Then

                        'Removing any items, if already added by user
                        ShareListBox.Items.Clear()
                        _strShareList = ""
                        ShareListBox.Items.Add(strName)
                        _strShareList = strName


                        Exit Sub
                    End If

                    ' Paths already listed with exactly the same text are not added again and not
                    ' joined again.
                    If (Not ShareListBox.Items.Contains(strName)) Then
                        ShareListBox.Items.Add(strName)


                        If String.IsNullOrEmpty(_strShareList) Then
                            _strShareList = strName
                        Else
                            ' Joins with "," and CRLF, the format PopulateModifiedValues splits
                            ' and trims.
                            _strShareList = _strShareList & "," & _
                                           vbCrLf & strName
                        End If

                    End If
                Next

            End If
        End If

    End Sub

    ''' <summary>
    ''' Removes the selected path after a Yes confirmation. The Remove button is visible only in
    ''' Edit mode, where FillEventInfo rebuilds _strShareList from the remaining items.
    ''' </summary>
    Private Sub btnRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RemoveButton.Click

        Dim objResult As DialogResult
        Dim strListValue As String = ""

        If Not ShareListBox.SelectedItem Is Nothing Then
            strListValue = ShareListBox.SelectedItem.ToString()
            objResult = MessageBox.Show(String.Format("Do you really want to delete '{0}' from share/folder/file name?", strListValue), "NTFS Change Auditor", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)

            If objResult = System.Windows.Forms.DialogResult.Yes Then
                ShareListBox.Items.Remove(strListValue)
                ShareListBox.Refresh()
            End If
        Else
            MessageBox.Show("Select atleast one share/folder/file name to remove.", "NTFS Change Auditor", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
        End If



    End Sub

#Region "Helper methods"

    ''' <summary>
    ''' Get Form Title
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetFormTitle() As String

        ' For example, server "srv" gives "SRV - Add Event Information" when adding, or "SRV -
        ' [4663] - Modify Event Information" when editing. Modes other than Add read
        ' EventInfo.EventID, so an entry must have been supplied.
        If _enumAutoMailMode = NtfsSecurityReports.AppConstants.EntryAction.Add Then
            Return strServer.ToUpper & " - " & GetUserOperationSelectionTitle()
        Else
            Return strServer.ToUpper & " - " & GetBoundedWord(EventInfo.EventID) & " - " & GetUserOperationSelectionTitle()
        End If

    End Function

    ''' <summary>
    ''' Get user operation seection title
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetUserOperationSelectionTitle() As String

        ' Maps the mode to the title suffix; an unknown mode gives an empty suffix.
        Select Case _enumAutoMailMode

            Case NtfsSecurityReports.AppConstants.EntryAction.Add
                Return TitleStrings.AddTitle

            Case NtfsSecurityReports.AppConstants.EntryAction.Edit
                Return TitleStrings.ModifyTitle

            Case NtfsSecurityReports.AppConstants.EntryAction.ShowProperties
                Return TitleStrings.PropertiesTitle

            Case Else
                Return String.Empty

        End Select

    End Function

    ''' <summary>
    ''' Encloses space seperated words in square bracket.
    ''' </summary>
    ''' <param name="strWordToBound"></param>
    ''' <param name="arrBounds"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetBoundedWord(ByVal strWordToBound As String, Optional ByVal arrBounds() As String = Nothing) As String
        ' Empty or Nothing input returns an empty string. Without bounds the word is bracketed;
        ' with bounds only elements 0 and 1 are used, for example {"(", ")"} turns "x" into "(x)".
        If Not String.IsNullOrEmpty(strWordToBound) Then
            If arrBounds Is Nothing Then
                Return "[" & strWordToBound & "]"
            Else
                Return arrBounds(0) & strWordToBound & arrBounds(1)
            End If
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' Make control(s) readonly.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetReadOnlyTextBoxes()

        ' Reverses the editable settings made when the mail box is checked.
        SmtpTextBox.ReadOnly = True
        SenderTextBox.ReadOnly = True
        RecipientsTextBox.Enabled = False
        AlertThresholdTextBox.ReadOnly = True
        EventDescTextBox.ReadOnly = True

    End Sub

    ''' <summary>
    ''' Check if inputs are vaild. Checks if email notification is enable 
    ''' then validate the email notification inputs else event ID
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function WillProceedFileValidationAndAddNewEvent(ByRef EventIDAlreadyExistsMessageShown As Boolean) As Boolean

        'to avoid validation
        If _enumAutoMailMode = NtfsSecurityReports.AppConstants.EntryAction.ShowProperties Then
            ' ShowProperties skips validation and write-back, so OK only closes the dialog and
            ' leaves EventInfo unchanged.
            Return True
        Else
            ' If validation fails, the function returns the default False and the dialog stays
            ' open with the error icons shown.
            If CanValidateAddedEventID(EventIDAlreadyExistsMessageShown) Then
                'gather information
                Return FillEventInfo()
            End If
        End If

    End Function

#End Region

    ''' <summary>
    ''' Mandatory-field texts shown by the error provider; SetErrorMessageForMandatoryFiels and both
    ''' share-list checks read them.
    ''' </summary>
    Private Class ValidationMessages
        Friend Const InvalidEmailFormat As String = "E-mail address must be a valid e-mail address format." & vbCr & "For example 'someone@example.com'."
        Friend Const EnterValidNumber As String = "Enter a valid number."
        Friend Const SmtpRequiredMessage As String = "'SMTP server name' field is mandatory."
        Friend Const EventIdRequiredMessage As String = "'EVENT ID' field is mandatory."
        Friend Const SenderRequiredMessage As String = "'Sender' field is mandatory."
        Friend Const RecipientsRequiredMessage As String = "'Recipients' field is mandatory."
        Friend Const ThresholdRequiredMessage As String = "'Send Alerts for every __ events' field is mandatory."
        Friend Const ShareRequiredMessage As String = "Share/Folder/File Name field is mandatory."
    End Class

    ''' <summary>
    ''' Title suffixes that GetUserOperationSelectionTitle selects by mode.
    ''' </summary>
    Private Class TitleStrings
        Private Const BaseTitle As String = "Event Information"
        Friend Const AddTitle As String = "Add Event Information"
        Friend Const ModifyTitle As String = "Modify Event Information"
        Friend Const PropertiesTitle As String = "Properties"
    End Class

End Class
End Namespace
