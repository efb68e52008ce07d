Namespace NtfsSecurityReports
Friend Class ProgressDialogController
  Public Event onReportCollectionCanceled As CancelCallback
  Public CALLBACK_PROCEDURE_NAME As String = "Prepare"

  Private m_blnDialogDisplayed As Boolean
  Private WithEvents objProgressDlg As ProgressDialog
  Private m_blnReserved As Boolean
  Private m_blnCancelButtonEnabled As Boolean
  Private m_blnCancelButtonVisible As Boolean
  Private m_objDataCollector As Object
  Private m_strDialogCaption As String
  Private m_lngQueryHandle As Integer
  Private m_blnProgressBarVisible As Boolean
  Private m_lngLastPercent As Integer

  Public Delegate Sub CancelCallback()

  Public Property DialogCaption() As String
    Get
      DialogCaption = m_strDialogCaption
    End Get
    Set(ByVal Value As String)
      m_strDialogCaption = Trim(Value)
    End Set
  End Property

  Public Property ProgressDialog() As Object
    Get
      ProgressDialog = objProgressDlg
    End Get
    Set(ByVal Value As Object)
      objProgressDlg = CType(Value, ProgressDialog)
    End Set
  End Property

  Public Property DataCollectorObject() As Object
    Get
      DataCollectorObject = m_objDataCollector
    End Get
    Set(ByVal Value As Object)
      m_objDataCollector = Value
    End Set
  End Property

  Public Property CancelButtonEnabled() As Boolean
    Get

      'Indicates the ability of the Cancel Collection Button.
      CancelButtonEnabled = m_blnCancelButtonEnabled

    End Get
    Set(ByVal Value As Boolean)
      'Sets the ability of the Cancel Collection Button.
      'Value must be true or false.
      m_blnCancelButtonEnabled = Value
    End Set
  End Property

  Public Property CancelButtonVisible() As Boolean
    Get

      'Indicates the visibility of the Cancel Collection Button.
      CancelButtonVisible = m_blnCancelButtonVisible

    End Get
    Set(ByVal Value As Boolean)
      'Sets the visibility of the Cancel Collection Button.
      'Value must be true or false.
      m_blnCancelButtonVisible = Value
    End Set
  End Property

  Public ReadOnly Property CallBackProcedureName() As String
    Get
      'Retrieve the callback procedure name.
      CallBackProcedureName = CALLBACK_PROCEDURE_NAME
    End Get
  End Property

  Public Sub ShowDialog()
    'Start the Dialog.

    If Not objProgressDlg Is Nothing Then
      m_blnDialogDisplayed = True
      objProgressDlg.gProcessingInfo = Me
      objProgressDlg.ShowDialog()
      Application.DoEvents()
    End If

  End Sub

  Public Sub CloseDialog()
    'Close the dialog.
    If Not objProgressDlg Is Nothing AndAlso m_blnDialogDisplayed Then
      m_blnDialogDisplayed = False
      objProgressDlg.Close()
    End If

  End Sub

  Private Sub class_initialize_Renamed()
    'Initializes the Class.
    m_blnDialogDisplayed = False
    m_blnCancelButtonEnabled = True
    m_blnCancelButtonVisible = True
  End Sub
  Public Sub New()
    MyBase.New()
    class_initialize_Renamed()
  End Sub
  Private Sub objProgressDlg_onCancelButtonClicked() _
    Handles objProgressDlg.OnCancelClicked

    'Raised when the cancel button on the Dialog is clicked.
    'Raise the onReportCollectionCanceled event to the client
    'to take action to stop any activity required

    If Not objProgressDlg Is Nothing Then
      RaiseEvent onReportCollectionCanceled()
      ReportHelpers.isReportCancelled = True
      SetCancel()
    End If

  End Sub

  Public Sub SetReportDescription _
    (ByVal strDescription As String)

    'Set the Report Description (supplied and displayed to the user).
    If Not objProgressDlg Is Nothing AndAlso _
      m_blnDialogDisplayed Then
      objProgressDlg.OverallProcessLabel.Text = strDescription
      objProgressDlg.OverallProcessLabel.Refresh()
    End If

  End Sub


  Public Sub SetReportItemDescription _
    (ByVal strDescription As String)

    'Set the Report Item Description (supplied and displayed to the user).
    If Not objProgressDlg Is Nothing AndAlso _
      m_blnDialogDisplayed Then
      objProgressDlg.CurrentProcessLabel. _
        Text = strDescription
      objProgressDlg.CurrentProcessLabel. _
        Refresh()
    End If

  End Sub

  Public Sub EnableCancelButton _
    (ByVal blnEnable As Boolean)

    'Controls the ability of the user to click
    'the Cancel Button
    If Not objProgressDlg Is Nothing AndAlso _
      m_blnDialogDisplayed Then
      m_blnCancelButtonEnabled = blnEnable
      objProgressDlg.CancelCommandButton.Enabled = _
        blnEnable
    End If
  End Sub

  Public Sub ShowCancelButton(ByVal blnShow As Boolean)
    'Controls the visibility of the Cancel Button
    If Not objProgressDlg Is Nothing AndAlso _
     m_blnDialogDisplayed Then
      m_blnCancelButtonVisible = blnShow
      objProgressDlg.CancelCommandButton.Visible = blnShow
    End If
  End Sub

  Public Function GetHiddenTextBoxHWND() As Integer
    'Returns the hWnd of the Hidden Text Box
    'Control. This Box can be set if needed to return
    'information back to the calling client process.
    GetHiddenTextBoxHWND = 0
    If Not objProgressDlg Is Nothing AndAlso m_blnDialogDisplayed Then
      GetHiddenTextBoxHWND = objProgressDlg.HiddenTextBox.Handle.ToInt32
    End If
  End Function

  Public Function GetReportNameIndicatorTextControl() As System.Windows.Forms.RichTextBox
    'Return a reference to the Report Name Indicator
    'Text Control.

    GetReportNameIndicatorTextControl = Nothing
    If Not objProgressDlg Is Nothing AndAlso _
    m_blnDialogDisplayed Then
      GetReportNameIndicatorTextControl = _
      objProgressDlg.OverallProcessDescription
    End If
  End Function

  Public Function GetReportItemIndicatorTextControl() As System.Windows.Forms.RichTextBox
    'Return a reference to the Report Item Indicator
    'Text Control.

    GetReportItemIndicatorTextControl = Nothing
    If Not objProgressDlg Is Nothing AndAlso _
    m_blnDialogDisplayed Then
      GetReportItemIndicatorTextControl = _
        objProgressDlg.txtCurrentProcessDescription
    End If

  End Function

  Public Function GetCancelDialogHWND() As Integer

    'Returns the HWND of the dialog.

    GetCancelDialogHWND = 0
    If Not objProgressDlg Is Nothing AndAlso _
    m_blnDialogDisplayed Then
      GetCancelDialogHWND = objProgressDlg.Handle.ToInt32
    End If

  End Function

  Public Function GetCancelButtonHWND() As Integer

    'Returns the HWND of the Cancel Button on the dialog.

    GetCancelButtonHWND = 0
    If Not objProgressDlg Is Nothing AndAlso _
    m_blnDialogDisplayed Then
      GetCancelButtonHWND = objProgressDlg.CancelCommandButton.Handle.ToInt32
    End If

  End Function

  Public Function GetReportNameIndicatorHWND() As Integer
    'Returns the HWND of the Current Report Name Indicator.

    GetReportNameIndicatorHWND = 0
    If Not objProgressDlg Is Nothing AndAlso _
    m_blnDialogDisplayed Then
      GetReportNameIndicatorHWND = _
              objProgressDlg.OverallProcessDescription.Handle.ToInt32
    End If

  End Function

  Public Function GetReportItemIndicatorHWND() As Integer
    'Returns the HWND of the Current Report Item Indicator.

    GetReportItemIndicatorHWND = 0
    If Not objProgressDlg Is Nothing AndAlso _
      m_blnDialogDisplayed Then
      GetReportItemIndicatorHWND = objProgressDlg. _
        txtCurrentProcessDescription.Handle.ToInt32
    End If

  End Function

  Public Sub ShowProgressBar(ByVal blnShow As Boolean)
    'Displays/Hides the Progress Bar.
    If Not objProgressDlg Is Nothing AndAlso _
    m_blnDialogDisplayed Then
      m_blnProgressBarVisible = blnShow
      objProgressDlg.ProgressIndicator.Visible = blnShow
    End If

  End Sub

  Public Sub ShowMarquee(ByVal blnShow As Boolean)
    If Not objProgressDlg Is Nothing AndAlso _
      m_blnDialogDisplayed Then
      If blnShow Then
        objProgressDlg.ProgressIndicator.Style = ProgressBarStyle.Marquee
      Else
        objProgressDlg.ProgressIndicator.Style = ProgressBarStyle.Blocks
      End If
    End If


  End Sub

  Public Function GetHiddenTextBoxText() As String
    GetHiddenTextBoxText = ""
    If Not objProgressDlg Is Nothing AndAlso _
      m_blnDialogDisplayed Then
      GetHiddenTextBoxText = objProgressDlg.HiddenTextBox.Text
    End If
  End Function

  Public Sub SetTitle(ByVal strTitle As String)
    'Sets the title of the dialog to the text supplied
    'by the client

    If Not objProgressDlg Is Nothing AndAlso _
    m_blnDialogDisplayed Then
      objProgressDlg.Text = strTitle
      objProgressDlg.Refresh()
    End If

  End Sub

  Public Sub SetCancel()
    'Sets the response in the Text Box to a C
    'for Canceled.

    If Not objProgressDlg Is Nothing AndAlso _
    m_blnDialogDisplayed Then
      objProgressDlg.HiddenTextBox.Clear()
      objProgressDlg.HiddenTextBox.Text = "C"
      objProgressDlg.HiddenTextBox.Refresh()
    End If

  End Sub

  Public Function GetHiddenItemrTextControl() As System.Windows.Forms.TextBox
    'Returns a reference to the hidden text box.

    GetHiddenItemrTextControl = Nothing
    If Not objProgressDlg Is Nothing AndAlso _
    m_blnDialogDisplayed Then
      GetHiddenItemrTextControl = objProgressDlg.HiddenTextBox
    End If
  End Function

  Public Sub SetProgress _
    (ByVal lngCompleted As Integer, ByVal lngTotal As Integer)
    'Sets the Progress of the Report Collection.


    'If we specified the values and the Processing Info dlg is
    'displayed, set the Report Items Description indicator.
    Dim lngPercent As Integer
    On Error GoTo ErrorHandle

    If lngCompleted >= 0 And lngTotal > 0 Then

      'Update the Progress Bar control.

      If Not objProgressDlg Is Nothing And m_blnDialogDisplayed Then

        lngPercent = (CDbl(lngCompleted) * 100) / lngTotal

        objProgressDlg.ProgressIndicator.Value = _
          lngCompleted

        If m_lngLastPercent <> lngPercent Then
          'If we have a new percentage value.
          m_lngLastPercent = lngPercent
          'Update the Progressbar dialog caption.
          objProgressDlg.Text = Space(1) & lngPercent & "% Completed"
        End If

        'Update the text control.
        objProgressDlg.CurrentProcessLabel. _
          Text = "Finished " & lngCompleted & _
          " of " & lngTotal
        objProgressDlg.CurrentProcessLabel.Refresh()
      End If

    End If

ErrorHandle:
  End Sub

  Public Sub SetMaxProgressBarValue(ByVal lngValue As Integer)

    'Sets the value of the maximum length of the Progress Bar used to
    'indicate the progress into the Report Collection.
    On Error GoTo ErrorHandle
    If lngValue > 0 Then
      If Not objProgressDlg Is Nothing And m_blnDialogDisplayed Then
        objProgressDlg.ProgressIndicator.Minimum = 0
        objProgressDlg.ProgressIndicator.Maximum = lngValue
        objProgressDlg.ProgressIndicator.Value = 0
      End If
    End If
ErrorHandle:

  End Sub

  Public Sub StatusForPermissionChangeReport()
    objProgressDlg.OverallProcessDescription.Text = "Collecting Data.."
  End Sub

  Public Sub CurrentlyProcessingForChangeReport(ByVal processingdate As String)
    objProgressDlg.txtCurrentProcessDescription.Text = ""
    processingdate = CDate(processingdate).ToShortDateString
    objProgressDlg.txtCurrentProcessDescription.Text = "Currently Processing: " & processingdate

  End Sub

  Public Sub LoadChangeHistory()
    objProgressDlg.OverallProcessDescription.Text = "Loading Data.."
    objProgressDlg.txtCurrentProcessDescription.Text = ""
  End Sub

  Private Sub CancelCollection() Handles Me.onReportCollectionCanceled

  End Sub


End Class
End Namespace
