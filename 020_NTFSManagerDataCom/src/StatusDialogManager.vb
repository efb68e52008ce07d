Imports NTFSManagerDataCom
''' <summary>
''' Drives a frmStatusDialogManager for a collector: the dialog runs CallBackProcedureName on
''' DataCollectorObject when it shows. Members that touch the dialog do nothing (or give Nothing)
''' unless a dialog is assigned and shown.
''' </summary>
Public Class StatusDialogManager
    Public Event onReportCollectionCanceled()

    Private Shadows WithEvents objProgressDlg As frmStatusDialogManager
    Private mRunning As Boolean

    Public Property DataCollectorObject As Object
    Public Property CancelButtonEnabled As Boolean = True
    Public Property CallBackProcedureName As String = "PrepareReport"
    ''' <summary>The size the progress dialog opens with; 0 keeps the designer's size.</summary>
    Public Property DialogWidth As Integer
    Public Property DialogHeight As Integer

    Public Property ProgressDialog() As Object
        Get
            ProgressDialog = objProgressDlg
        End Get
        Set(ByVal Value As Object)
            objProgressDlg = CType(Value, frmStatusDialogManager)
        End Set
    End Property

    ''' <summary>The dialog while it is shown, else Nothing.</summary>
    Private Function RunningDialog() As frmStatusDialogManager
        If mRunning Then Return objProgressDlg
        Return Nothing
    End Function

    Public Sub ShowDialog()
        If Not objProgressDlg Is Nothing Then
            If DialogWidth > 0 AndAlso DialogHeight > 0 Then objProgressDlg.Size = New System.Drawing.Size(DialogWidth, DialogHeight)
            mRunning = True
            objProgressDlg.gProcessingInfo = Me
            objProgressDlg.ShowDialog()
            Application.DoEvents()
        End If
    End Sub

    Public Sub CloseDialog()
        If RunningDialog() IsNot Nothing Then
            mRunning = False
            objProgressDlg.Close()
        End If
    End Sub

    Private Sub objProgressDlg_OnCancelClicked() Handles objProgressDlg.OnCancelClicked
        RaiseEvent onReportCollectionCanceled()
    End Sub

    Public Sub SetTitle(ByVal strTitle As String)
        If RunningDialog() Is Nothing Then Exit Sub
        objProgressDlg.Text = strTitle
        objProgressDlg.Refresh()
    End Sub

    Public Sub SetReportDescription(ByVal strDescription As String)
        If RunningDialog() Is Nothing Then Exit Sub
        objProgressDlg.lblOverallProcessDescription.Text = strDescription
        objProgressDlg.lblOverallProcessDescription.Refresh()
    End Sub

    Public Sub ShowProgressBar(ByVal blnShow As Boolean)
        If RunningDialog() IsNot Nothing Then objProgressDlg.pbrProgress.Visible = blnShow
    End Sub

    Public Sub ShowCancelButton(ByVal blnShow As Boolean)
        If RunningDialog() IsNot Nothing Then objProgressDlg.cmdCancel.Visible = blnShow
    End Sub

    Public Function GetReportNameIndicatorTextControl() As System.Windows.Forms.RichTextBox
        Return If(RunningDialog() Is Nothing, Nothing, objProgressDlg.txtOverallProcessDescription)
    End Function
    Public Function GetReportItemIndicatorTextControl() As System.Windows.Forms.RichTextBox
        Return If(RunningDialog() Is Nothing, Nothing, objProgressDlg.txtCurrentProcessDescription)
    End Function
    Public Function GetReportTasknameTextControl() As System.Windows.Forms.RichTextBox
        Return If(RunningDialog() Is Nothing, Nothing, objProgressDlg.txtCurrentTaskname)
    End Function
End Class
