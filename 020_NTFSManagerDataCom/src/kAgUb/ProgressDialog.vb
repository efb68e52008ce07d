Imports NTFSManagerDataCom
Namespace Global.kAgUb
Friend Class ProgressDialog
    Private Const CallBackProcName As String = "PrepareReport"

    Public Event onReportCollectionCanceled()

    Private Shadows WithEvents objProgressDlg As frmProgM

    Private mRunning As Boolean
    Private mblnCancelRequested As Boolean
    Private blnCancelButtonEnabled As Boolean
    Private blnCancelButtonVisible As Boolean
    Private mobjDataCollector As Object

    Private mlngMaxProgressBarValue As Integer
    Private mblnShowProgressBar As Boolean

    Private mlngPreviousPercentageCompleted As Integer

    Public Sub ShowProgressBar(ByVal blnShow As Boolean)
        If Not objProgressDlg Is Nothing Then
            If mRunning Then
                mblnShowProgressBar = blnShow
                objProgressDlg.sc.Visible = blnShow
            End If
        End If
    End Sub

    Public Sub SetMaxProgressBarValue(ByVal lngValue As Integer)
        On Error GoTo ExitRoutine
        If lngValue > 0 Then
            If Not objProgressDlg Is Nothing Then
                If mRunning Then
                    objProgressDlg.sc.Minimum = 0
                    objProgressDlg.sc.Maximum = lngValue
                    objProgressDlg.sc.Value = 0
                End If
            End If
        End If
ExitRoutine:
    End Sub
    Public Sub SetTitle(ByVal strTitle As String)
        If Not objProgressDlg Is Nothing Then
            If mRunning Then
                objProgressDlg.Text = strTitle
                objProgressDlg.Refresh()
            End If
        End If
    End Sub

    Public Sub SetProgress(ByVal lngCompleted As Integer, ByVal lngTotal As Integer)
        Dim lngPercentCompleted As Integer
        On Error GoTo ExitRoutine
        If (lngCompleted >= 0) And (lngTotal > 0) Then
            If Not objProgressDlg Is Nothing Then
                If mRunning Then
                    lngPercentCompleted = (lngCompleted * 100 / lngTotal)

                    objProgressDlg.sc.Value = lngCompleted

                    If mlngPreviousPercentageCompleted <> lngPercentCompleted Then
                        mlngPreviousPercentageCompleted = lngPercentCompleted
                        Dim strFormCaption As String
                        strFormCaption = Space(1) & CStr(lngPercentCompleted) & "% Completed"
                        objProgressDlg.Text = strFormCaption
                    End If
                    Dim strText As String
                    strText = "Finished " & CStr(lngCompleted) & " of " & CStr(lngTotal)
                    objProgressDlg.sa.Text = strText
                    objProgressDlg.sa.Refresh()
                End If
            End If
        End If
ExitRoutine:
    End Sub

    Public Sub ShowDialog()
        If Not objProgressDlg Is Nothing Then
            mRunning = True
            objProgressDlg.gProcessingInfo = Me
            objProgressDlg.ShowDialog()
            Application.DoEvents()
        End If
    End Sub

    Public Sub ShowDialog_WithParent(ByVal parent As System.Windows.Forms.Form)
        If Not objProgressDlg Is Nothing Then
            mRunning = True
            objProgressDlg.gProcessingInfo = Me
            objProgressDlg.ShowDialog(CType(parent, System.Windows.Forms.IWin32Window))
            Application.DoEvents()
        End If
    End Sub

    Public Sub CloseDialog()
        If Not objProgressDlg Is Nothing Then
            If mRunning Then
                mRunning = False
                objProgressDlg.Close()
            End If
        End If
    End Sub

    Public Property ProgressDialog() As Object
        Get
            ProgressDialog = objProgressDlg
        End Get
        Set(ByVal Value As Object)
            objProgressDlg = CType(Value, frmProgM)
        End Set
    End Property

    Public Property DataCollectorObject() As Object
        Get
            DataCollectorObject = mobjDataCollector
        End Get
        Set(ByVal Value As Object)
            mobjDataCollector = Value
        End Set
    End Property

    Public Property CancelButtonEnabled() As Boolean
        Get
            CancelButtonEnabled = blnCancelButtonEnabled
        End Get
        Set(ByVal Value As Boolean)
            blnCancelButtonEnabled = Value
        End Set
    End Property

    Public Property CancelButtonVisible() As Boolean
        Get
            CancelButtonVisible = blnCancelButtonVisible
        End Get
        Set(ByVal Value As Boolean)
            blnCancelButtonVisible = Value
        End Set
    End Property

    Public ReadOnly Property CallBackProcedureName() As String
        Get
            CallBackProcedureName = CallBackProcName
        End Get
    End Property

    Private Sub Initialize()
        mRunning = False
        blnCancelButtonEnabled = True
        blnCancelButtonVisible = True
    End Sub

    Public Sub New()
        MyBase.New()
        Initialize()
    End Sub


    Private Sub objProgressDlg_OnCancelClicked() Handles objProgressDlg.OnCancelClicked
        If Not objProgressDlg Is Nothing Then
            RaiseEvent onReportCollectionCanceled()
        End If
    End Sub

    Public Sub SetReportDescription(ByVal strDescription As String)
        If Not objProgressDlg Is Nothing Then
            If mRunning Then
                objProgressDlg.sb.Text = strDescription
                objProgressDlg.sb.Refresh()
            End If
        End If
    End Sub

    Public Sub SetReportItemDescription(ByVal strDescription As String)
        If Not objProgressDlg Is Nothing Then
            If mRunning Then
                objProgressDlg.sa.Text = strDescription
                objProgressDlg.sa.Refresh()
            End If
        End If
    End Sub
    Public Sub EnableCancelButton(ByVal blnEnable As Boolean)
        If Not objProgressDlg Is Nothing Then
            If mRunning Then
                blnCancelButtonEnabled = blnEnable
                objProgressDlg.WUBKx.Enabled = blnEnable
            End If
        End If
    End Sub

    Public Sub ShowCancelButton(ByVal blnShow As Boolean)
        If Not objProgressDlg Is Nothing Then
            If mRunning Then
                blnCancelButtonVisible = blnShow
                objProgressDlg.WUBKx.Visible = blnShow
            End If
        End If
    End Sub

    Public Function GetReportNameIndicatorTextControl() As System.Windows.Forms.RichTextBox
        Dim objTextBox As System.Windows.Forms.RichTextBox
        objTextBox = Nothing
        If Not objProgressDlg Is Nothing Then
            If mRunning Then
                objTextBox = objProgressDlg.sd
            End If
        End If
        GetReportNameIndicatorTextControl = objTextBox
    End Function

    Public Function GetReportItemIndicatorTextControl() As System.Windows.Forms.RichTextBox
        Dim objTextBox As System.Windows.Forms.RichTextBox
        objTextBox = Nothing
        If Not objProgressDlg Is Nothing Then
            If mRunning Then
                objTextBox = objProgressDlg.txtCurrentProcessDescription
            End If
        End If
        GetReportItemIndicatorTextControl = objTextBox
    End Function

    Public Function GetCancelDialogHWND() As Integer
        Dim hWndResult As Integer
        hWndResult = 0
        If Not objProgressDlg Is Nothing Then
            If mRunning Then
                hWndResult = objProgressDlg.Handle.ToInt32
            End If
        End If
        GetCancelDialogHWND = hWndResult
    End Function

    Public Function GetCancelButtonHWND() As Integer
        Dim hWndResult As Integer
        hWndResult = 0
        If Not objProgressDlg Is Nothing Then
            If mRunning Then
                hWndResult = objProgressDlg.WUBKx.Handle.ToInt32
            End If
        End If
        GetCancelButtonHWND = hWndResult
    End Function

    Public Function GetReportNameIndicatorHWND() As Integer
        Dim hWndResult As Integer
        hWndResult = 0
        If Not objProgressDlg Is Nothing Then
            If mRunning Then
                hWndResult = objProgressDlg.sd.Handle.ToInt32
            End If
        End If
        GetReportNameIndicatorHWND = hWndResult
    End Function

    Public Function GetReportItemIndicatorHWND() As Integer
        Dim hWndResult As Integer
        hWndResult = 0
        If Not objProgressDlg Is Nothing Then
            If mRunning Then
                hWndResult = objProgressDlg.txtCurrentProcessDescription.Handle.ToInt32
            End If
        End If
        GetReportItemIndicatorHWND = hWndResult
    End Function
End Class
End Namespace
