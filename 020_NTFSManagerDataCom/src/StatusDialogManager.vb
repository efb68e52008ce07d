Imports NTFSManagerDataCom
Public Class StatusDialogManager
    Private CallBackProcName As String = "PrepareReport"

    Public Event onReportCollectionCanceled()

    Private Shadows WithEvents objProgressDlg As frmStatusDialogManager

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
                objProgressDlg.pbrProgress.Visible = blnShow
            End If
        End If
    End Sub

    Public Sub SetMaxProgressBarValue(ByVal lngValue As Integer)
        On Error GoTo ExitRoutine
        If lngValue > 0 Then
            If Not objProgressDlg Is Nothing Then
                If mRunning Then
                    objProgressDlg.pbrProgress.Minimum = 0
                    objProgressDlg.pbrProgress.Maximum = lngValue
                    objProgressDlg.pbrProgress.Value = 0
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

                    objProgressDlg.pbrProgress.Value = lngCompleted

                    If mlngPreviousPercentageCompleted <> lngPercentCompleted Then
                        mlngPreviousPercentageCompleted = lngPercentCompleted
                        Dim strFormCaption As String
                        strFormCaption = Space(1) & CStr(lngPercentCompleted) & "% Completed"
                        objProgressDlg.Text = strFormCaption
                    End If
                    Dim strText As String
                    strText = "Finished " & CStr(lngCompleted) & " of " & CStr(lngTotal)
                    objProgressDlg.lblCurrentProcessDescription.Text = strText
                    objProgressDlg.lblCurrentProcessDescription.Refresh()
                End If
            End If
        End If
ExitRoutine:
    End Sub

    ''' <summary>The size the progress dialog opens with; 0 keeps the designer's size.</summary>
    Public Property DialogWidth As Integer
    Public Property DialogHeight As Integer

    Public Sub ShowDialog()
        If Not objProgressDlg Is Nothing Then
            If DialogWidth > 0 AndAlso DialogHeight > 0 Then objProgressDlg.Size = New System.Drawing.Size(DialogWidth, DialogHeight)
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
            objProgressDlg = CType(Value, frmStatusDialogManager)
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

    Public Property CallBackProcedureName() As String
        Get
            CallBackProcedureName = CallBackProcName
        End Get
        Set(ByVal Value As String)
            CallBackProcName = Value
        End Set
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
                objProgressDlg.lblOverallProcessDescription.Text = strDescription
                objProgressDlg.lblOverallProcessDescription.Refresh()
            End If
        End If
    End Sub

    Public Sub SetReportItemDescription(ByVal strDescription As String)
        If Not objProgressDlg Is Nothing Then
            If mRunning Then
                objProgressDlg.lblCurrentProcessDescription.Text = strDescription
                objProgressDlg.lblCurrentProcessDescription.Refresh()
            End If
        End If
    End Sub
    Public Sub EnableCancelButton(ByVal blnEnable As Boolean)
        If Not objProgressDlg Is Nothing Then
            If mRunning Then
                blnCancelButtonEnabled = blnEnable
                objProgressDlg.cmdCancel.Enabled = blnEnable
            End If
        End If
    End Sub

    Public Sub ShowCancelButton(ByVal blnShow As Boolean)
        If Not objProgressDlg Is Nothing Then
            If mRunning Then
                blnCancelButtonVisible = blnShow
                objProgressDlg.cmdCancel.Visible = blnShow
            End If
        End If
    End Sub

    Public Function GetReportNameIndicatorTextControl() As System.Windows.Forms.RichTextBox
        Dim objTextBox As System.Windows.Forms.RichTextBox
        objTextBox = Nothing
        If Not objProgressDlg Is Nothing Then
            If mRunning Then
                objTextBox = objProgressDlg.txtOverallProcessDescription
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

    Public Function GetReportTasknameTextControl() As System.Windows.Forms.RichTextBox
        Dim objTextBox As System.Windows.Forms.RichTextBox
        objTextBox = Nothing
        If Not objProgressDlg Is Nothing Then
            If mRunning Then
                objTextBox = objProgressDlg.txtCurrentTaskname
            End If
        End If
        GetReportTasknameTextControl = objTextBox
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
                hWndResult = objProgressDlg.cmdCancel.Handle.ToInt32
            End If
        End If
        GetCancelButtonHWND = hWndResult
    End Function

    Public Function GetReportNameIndicatorHWND() As Integer
        Dim hWndResult As Integer
        hWndResult = 0
        If Not objProgressDlg Is Nothing Then
            If mRunning Then
                hWndResult = objProgressDlg.txtOverallProcessDescription.Handle.ToInt32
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
