' Wraps a progress form so long-running report collection can show progress, descriptions and a
' Cancel button without touching the form directly. ShowDialog marks the wrapper as shown, hands
' the form a reference to this object through gProcessingInfo and opens it modally. Afterwards
' every setter and getter acts only while the shown flag is set and a form is assigned; otherwise
' it does nothing or returns 0, Nothing or an empty string. Cancellation passes from the form's
' OnCancelClicked event through onReportCollectionCanceled and a shared cancelled flag, then into
' a status code in a hidden text box that callers read back by text, control or window handle.
Option Strict Off
Imports System.ComponentModel
Imports ComputerBrowser

Namespace NTFSSuiteDomainScanner
Public Class ProcessingDialog

    ''' <summary>
    ''' Returned by CallBackProcedureName; this class does not use the string otherwise.
    ''' </summary>
    Private Const cmPrepare = "Prepare"
    ''' <summary>
    ''' Set just before the modal form opens and cleared by CloseDialog; it gates every update so
    ''' nothing is written to a form that has not been shown.
    ''' </summary>
    Private bolIsShown As Boolean
    Public Event onReportCollectionCanceled()

    ''' <summary>
    ''' WithEvents lets objProgressDlg_OnCancelClicked receive the form's cancel event; assigning a
    ''' different form through ProgressDialog moves the handler to the new instance.
    ''' </summary>
    Private WithEvents objProgressDlg As frmProgressDialog
    Private bolIsCancelled As Boolean
    Private bolCancelButtonEnabled As Boolean
    Private bolCancelButtonVisible As Boolean
    Private objDataCollector As Object
    Private strDialogCaption As String
    Private lngPrevSteps As Integer
    Private bolProgressBarVisible As Boolean
    Private lngPrevPercent As Integer
    Private bolIsScheduleMode As Boolean

    Public Property IsScheduleMode() As Boolean
        Get
            Return bolIsScheduleMode
        End Get
        Set(ByVal Value As Boolean)
            bolIsScheduleMode = Value
        End Set
    End Property

    Public Property DialogCaption() As String
        Get
            Return strDialogCaption
        End Get
        Set(ByVal Value As String)
            ' Surrounding spaces are removed when the value is stored, so the getter returns the
            ' trimmed text.
            strDialogCaption = Trim(Value)
        End Set
    End Property

    ''' <summary>
    ''' Typed Object but stored in a frmProgressDialog field; with Option Strict Off the conversion
    ''' happens at run time, so assigning anything else throws an invalid cast error.
    ''' </summary>
    Public Property ProgressDialog() As Object
        Get
            ProgressDialog = objProgressDlg
        End Get
        Set(ByVal Value As Object)
            objProgressDlg = Value
        End Set
    End Property

    Public Property DataCollectorObject() As Object
        Get
            DataCollectorObject = objDataCollector
        End Get
        Set(ByVal Value As Object)
            objDataCollector = Value
        End Set
    End Property

    ''' <summary>
    ''' These two properties only store the flags; EnableCancelButton and ShowCancelButton store
    ''' them and also apply them to the button while the form is shown.
    ''' </summary>
    Public Property CancelButtonEnabled() As Boolean
        Get
            CancelButtonEnabled = bolCancelButtonEnabled
        End Get
        Set(ByVal Value As Boolean)
            bolCancelButtonEnabled = Value
        End Set
    End Property

    Public Property CancelButtonVisible() As Boolean
        Get
            CancelButtonVisible = bolCancelButtonVisible
        End Get
        Set(ByVal Value As Boolean)
            bolCancelButtonVisible = Value
        End Set
    End Property

    Public ReadOnly Property CallBackProcedureName() As String
        Get
            CallBackProcedureName = cmPrepare
        End Get
    End Property

    ''' <summary>
    ''' The shown flag and gProcessingInfo are set before ShowDialog because the call is modal and
    ''' blocks until the form closes. Updates made while the form is open, including any the form
    ''' makes through gProcessingInfo, therefore already pass the shown check. Does nothing if no
    ''' form is assigned.
    ''' </summary>
    Public Sub ShowDialog()
        If Not objProgressDlg Is Nothing Then
            bolIsShown = True
            objProgressDlg.gProcessingInfo = Me
            objProgressDlg.ShowDialog()
            System.Windows.Forms.Application.DoEvents()
        End If
    End Sub

    ''' <summary>
    ''' Closes only when ShowDialog has marked the form as shown, and clears the flag first so later
    ''' updates are ignored.
    ''' </summary>
    Public Sub CloseDialog()
        If Not objProgressDlg Is Nothing Then
            If bolIsShown Then
                bolIsShown = False
                objProgressDlg.Close()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Defaults: not shown, Cancel button enabled and visible.
    ''' </summary>
    Private Sub Class_Initialize()
        bolIsShown = False
        bolCancelButtonEnabled = True
        bolCancelButtonVisible = True
    End Sub

    Public Sub New()
        Class_Initialize()
    End Sub

    ''' <summary>
    ''' On cancel, listeners of onReportCollectionCanceled run first, then the shared
    ''' isReportCancelled flag is set, then SetCancel writes the cancelled code into the hidden text
    ''' box; SetCancel still requires the shown flag.
    ''' </summary>
    Private Sub objProgressDlg_OnCancelClicked() Handles objProgressDlg.OnCancelClicked
        If Not objProgressDlg Is Nothing Then
            RaiseEvent onReportCollectionCanceled()
            NTFSSecurityManagementSuiteCommon.mGlob.isReportCancelled = True
            Me.SetCancel()
        End If

    End Sub

    Public Sub SetReportDescription(ByVal strDescription As String)
        If Not objProgressDlg Is Nothing Then
            If bolIsShown Then
                ' Refresh repaints the label at once, so the new text appears even while the
                ' caller is busy.
                objProgressDlg.lblOverallProcessDescription.Text = strDescription
                objProgressDlg.lblOverallProcessDescription.Refresh()
            End If
        End If
    End Sub

    Public Sub SetReportItemDescription(ByVal strDescription As String)
        If Not objProgressDlg Is Nothing Then
            If bolIsShown Then
                objProgressDlg.lblCurrentProcessDescription.Text = strDescription
                objProgressDlg.lblCurrentProcessDescription.Refresh()
            End If
        End If

    End Sub

    Public Sub EnableCancelButton(ByVal blnEnable As Boolean)
        If Not objProgressDlg Is Nothing Then
            If bolIsShown Then
                bolCancelButtonEnabled = blnEnable
                objProgressDlg.cmdCancel.Enabled = blnEnable
            End If
        End If
    End Sub

    Public Sub ShowCancelButton(ByVal blnShow As Boolean)
        If Not objProgressDlg Is Nothing Then
            If bolIsShown Then
                bolCancelButtonVisible = blnShow
                objProgressDlg.cmdCancel.Visible = blnShow
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns 0 when no form is shown, so callers must treat 0 as no window; the other handle
    ''' getters follow the same rule.
    ''' </summary>
    Public Function GetHiddenTextBoxHWND() As Integer
        GetHiddenTextBoxHWND = 0
        If Not objProgressDlg Is Nothing Then
            If bolIsShown Then
                GetHiddenTextBoxHWND = objProgressDlg.txtHidden.Handle.ToInt32
            End If
        End If
    End Function

    Public Function GetReportNameIndicatorTextControl() As System.Windows.Forms.RichTextBox
        GetReportNameIndicatorTextControl = Nothing
        If Not objProgressDlg Is Nothing Then
            If bolIsShown Then
                GetReportNameIndicatorTextControl = objProgressDlg.txtOverallProcessDescription
            End If
        End If
    End Function

    Public Function GetReportItemIndicatorTextControl() As System.Windows.Forms.RichTextBox
        GetReportItemIndicatorTextControl = Nothing
        If Not objProgressDlg Is Nothing Then
            If bolIsShown Then
                GetReportItemIndicatorTextControl = objProgressDlg.txtCurrentProcessDescription
            End If
        End If
    End Function

    Public Function GetCancelDialogHWND() As Integer
        GetCancelDialogHWND = 0
        If Not objProgressDlg Is Nothing Then
            If bolIsShown Then
                GetCancelDialogHWND = objProgressDlg.Handle.ToInt32
            End If
        End If
    End Function

    Public Function GetCancelButtonHWND() As Integer
        GetCancelButtonHWND = 0
        If Not objProgressDlg Is Nothing Then
            If bolIsShown Then
                GetCancelButtonHWND = objProgressDlg.cmdCancel.Handle.ToInt32
            End If
        End If
    End Function

    Public Function GetReportNameIndicatorHWND() As Integer
        GetReportNameIndicatorHWND = 0
        If Not objProgressDlg Is Nothing Then
            If bolIsShown Then
                GetReportNameIndicatorHWND = objProgressDlg.txtOverallProcessDescription.Handle.ToInt32
            End If
        End If
    End Function

    Public Function GetReportItemIndicatorHWND() As Integer
        GetReportItemIndicatorHWND = 0
        If Not objProgressDlg Is Nothing Then
            If bolIsShown Then
                GetReportItemIndicatorHWND = objProgressDlg.txtCurrentProcessDescription.Handle.ToInt32
            End If
        End If
    End Function

    Public Sub ShowProgressBar(ByVal blnShow As Boolean)
        If Not objProgressDlg Is Nothing Then
            If bolIsShown Then
                bolProgressBarVisible = blnShow
                objProgressDlg.pbrProgress.Visible = blnShow
            End If
        End If
    End Sub

    Public Sub ShowMarquee(ByVal blnShow As Boolean)
        If Not objProgressDlg Is Nothing Then
            If bolIsShown Then
                ' Marquee animates without a value; turning it off restores the block style that
                ' SetProgress values fill.
                objProgressDlg.pbrProgress.Style = If(blnShow, ProgressBarStyle.Marquee, ProgressBarStyle.Blocks)
            End If
        End If
    End Sub

    Public Function GetHiddenTextBoxText() As String
        GetHiddenTextBoxText = ""
        If Not objProgressDlg Is Nothing Then
            If bolIsShown Then
                GetHiddenTextBoxText = objProgressDlg.txtHidden.Text
            End If
        End If
        GetHiddenTextBoxText = GetHiddenTextBoxText
    End Function

    Public Sub SetTitle(ByVal strTitle As String)
        If Not objProgressDlg Is Nothing Then
            If bolIsShown Then
                objProgressDlg.Text = strTitle
                objProgressDlg.Refresh()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Clears the text, stores the cancelled status code and refreshes, so readers of the hidden
    ''' text such as GetHiddenTextBoxText see it at once.
    ''' </summary>
    Public Sub SetCancel()
        If Not objProgressDlg Is Nothing Then
            If bolIsShown Then
                objProgressDlg.txtHidden.Clear()
                objProgressDlg.txtHidden.Text = DB_REPORT_STATUS_CANCELLED
                objProgressDlg.txtHidden.Refresh()
            End If
        End If
    End Sub

    Public Function GetHiddenItemrTextControl() As System.Windows.Forms.TextBox
        GetHiddenItemrTextControl = Nothing
        If Not objProgressDlg Is Nothing Then
            If bolIsShown Then
                GetHiddenItemrTextControl = objProgressDlg.txtHidden
            End If
        End If
    End Function

    Public Sub SetProgress(ByVal lngCompleted As Integer, ByVal lngTotal As Integer)
        ' Any runtime error jumps to ErrHandler and the rest of the update is skipped silently.
        ' Examples are a value above the bar's Maximum, or an Integer overflow in lngCompleted *
        ' 100 once lngCompleted passes 21474836.
        On Error GoTo ErrHandler

        Dim lngCurPercent As Integer
        Dim strText As String

        ' Negative counts are ignored and a total of 0 is rejected, which also prevents division
        ' by zero.
        If lngCompleted >= 0 And lngTotal > 0 Then
            If Not objProgressDlg Is Nothing Then
                If bolIsShown Then
                    ' The / operator divides as Double and CInt rounds to nearest, ties to even: 1
                    ' of 3 gives 33.33 and then 33, 2 of 3 gives 66.67 and then 67, and 1 of 8
                    ' gives 12.5 and then 12.
                    lngCurPercent = CInt((lngCompleted * 100) / lngTotal)
                    ' The raw count, not the percent, goes into Value, so it must lie within the
                    ' range set by SetMaxProgressBarValue; that maximum is expected to equal
                    ' lngTotal.
                    objProgressDlg.pbrProgress.Value = lngCompleted
                    ' The title is rewritten only when the whole-number percent changes; since
                    ' lngPrevPercent starts at 0, a first call at 0% leaves the title unchanged.
                    If lngPrevPercent <> lngCurPercent Then
                        lngPrevPercent = lngCurPercent
                        Dim cmDescText As String
                        cmDescText = Space(1) & lngCurPercent & "% Completed"
                        CType(objProgressDlg, Form).Text = cmDescText
                    End If
                    strText = "Finished " & lngCompleted & " of " & lngTotal
                    objProgressDlg.lblCurrentProcessDescription.Text = strText
                    objProgressDlg.lblCurrentProcessDescription.Refresh()
                End If
            End If
        End If

' Reached both by falling through after a normal update and by an error jump; either way the
' method just returns.
ErrHandler:
        Exit Sub
    End Sub

    Public Sub SetMaxProgressBarValue(ByVal lngValue As Integer)
        On Error GoTo ErrHandler

        ' Zero or negative maximums are ignored, leaving the previous range in place.
        If lngValue > 0 Then
            If Not objProgressDlg Is Nothing Then
                If bolIsShown Then
                    ' Resets the range to 0 through lngValue and moves the bar back to empty for a
                    ' new run.
                    objProgressDlg.pbrProgress.Minimum = 0
                    objProgressDlg.pbrProgress.Maximum = lngValue
                    objProgressDlg.pbrProgress.Value = 0
                End If
            End If
        End If

ErrHandler:
        Exit Sub
    End Sub

End Class

End Namespace
