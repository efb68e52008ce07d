' Shows a progress dialog and runs long work while it is on screen: the first Activated or Shown
' after Load, with gProcessingInfo set, calls the method named by CallBackProcedureName on
' DataCollectorObject. The worker reports progress by writing to hidden text boxes. Their
' TextChanged handlers copy the text into matching labels and pump the message loop so the labels
' repaint mid-run. Cancel raises OnCancelClicked and leaves stopping the work to subscribers.
Imports NTFSSecurityManagementSuiteCommon

Public Class frmStatusDialogManager
    ''' <summary>
    ''' Must be assigned before the dialog is shown. If it is Nothing at activation, no callback
    ''' runs and the guard stays False, so a later activation can still start the work.
    ''' </summary>
    Public gProcessingInfo As StatusDialogManager
    ''' <summary>
    ''' Run-once guard. Load sets it to False, and it is set to True just before the callback
    ''' starts.
    ''' </summary>
    Dim mm_ProgressDialogLoaded As Boolean
    ''' <summary>
    ''' Raised when Cancel is clicked. The dialog neither closes itself nor interrupts the running
    ''' callback; subscribers decide what cancelling means.
    ''' </summary>
    Public Event OnCancelClicked()
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' Disables the two description boxes before notifying listeners; Load re-enables them.
        txtOverallProcessDescription.Enabled = False
        txtCurrentProcessDescription.Enabled = False
        RaiseEvent OnCancelClicked()
    End Sub
    ''' <summary>
    ''' Activated fires each time the dialog regains focus, and Shown once where the dialog never
    ''' gets the focus (no window manager), so mm_ProgressDialogLoaded limits the collection
    ''' callback to one run after Load.
    ''' </summary>
    Private Sub frmProgressDialog_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated, Me.Shown
        Dim ls_MethodToRun As String
        Dim my_form As New System.Windows.Forms.Form
        Try
            If Me.InvokeRequired Then
                mGlob.WriteToLog(Err.Number, "InvokeRequired - True", "frmStatusDialogManager", "frmProgressDialog_Activated")
                my_form = Me
                mGlob.WriteToLog(Err.Number, "Form Assigned", "frmStatusDialogManager", "frmProgressDialog_Activated")
                If Not (mm_ProgressDialogLoaded) Then
                    If Not (gProcessingInfo Is Nothing) Then
                        ' Set before the callback because the callback runs inside this handler.
                        ' Any DoEvents during it, including those in the TextChanged handlers
                        ' below, can raise Activated again, and the guard stops a nested second
                        ' run.
                        mm_ProgressDialogLoaded = True
                        If gProcessingInfo.CancelButtonEnabled = False Then
                            cmdCancel.Enabled = False
                        End If
                        ' Clears the caption and resets the cursor through Invoke, so these
                        ' changes run on the thread that owns the form.
                        Me.Invoke(New System.Windows.Forms.MethodInvoker(Sub()
                                                                             my_form.Refresh()
                                                                             my_form.Text = ""
                                                                             my_form.Cursor = System.Windows.Forms.Cursors.Default
                                                                         End Sub))
                        mGlob.WriteToLog(Err.Number, "DoEvents - Started", "frmStatusDialogManager", "frmProgressDialog_Activated")
                        ' Lets pending paint messages run so the dialog is drawn before the
                        ' callback occupies the thread.
                        Application.DoEvents()
                        mGlob.WriteToLog(Err.Number, "DoEvents - Ended", "frmStatusDialogManager", "frmProgressDialog_Activated")

                        ls_MethodToRun = gProcessingInfo.CallBackProcedureName
                        mGlob.WriteToLog(Err.Number, "CallByName - Started", "frmStatusDialogManager", "frmProgressDialog_Activated")
                        ' Late-bound call: the name must match a public parameterless method on
                        ' DataCollectorObject. This handler does not return until that method
                        ' finishes. A bad name or an error inside it ends in the Catch below.
                        CallByName(gProcessingInfo.DataCollectorObject, ls_MethodToRun, CallType.Method)
                        mGlob.WriteToLog(Err.Number, "CallByName - Ended", "frmStatusDialogManager", "frmProgressDialog_Activated")
                    End If
                End If
            Else
                ' Same sequence as the Invoke branch, applied directly because this is the form's
                ' own thread.
                If Not (mm_ProgressDialogLoaded) Then
                    mGlob.WriteToLog(Err.Number, "InvokeRequired - False", "frmStatusDialogManager", "frmProgressDialog_Activated")
                    If Not (gProcessingInfo Is Nothing) Then
                        mm_ProgressDialogLoaded = True
                        If gProcessingInfo.CancelButtonEnabled = False Then
                            cmdCancel.Enabled = False
                        End If
                        Me.Refresh()
                        Me.Text = ""
                        Me.Cursor = System.Windows.Forms.Cursors.Default
                        Application.DoEvents()

                        ls_MethodToRun = gProcessingInfo.CallBackProcedureName
                        mGlob.WriteToLog(Err.Number, "CallByName - Started", "frmStatusDialogManager", "frmProgressDialog_Activated")
                        CallByName(gProcessingInfo.DataCollectorObject, ls_MethodToRun, CallType.Method)
                        mGlob.WriteToLog(Err.Number, "CallByName - Ended", "frmStatusDialogManager", "frmProgressDialog_Activated")
                    End If

                End If
            End If
        Catch ex As Exception
            ' Exceptions, including those thrown from the callback, are logged and swallowed. The
            ' guard is already True, so the callback is not retried on the next activation.
            mGlob.WriteToLog(Err.Number, ex.Message, "frmStatusDialogManager", "frmProgressDialog_Activated")
        End Try
    End Sub

    Private Sub frmProgressDialog_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

    End Sub

    Private Sub frmProgressDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            mGlob.WriteToLog(Err.Number, "Load - Started", "frmStatusDialogManager", "frmProgressDialog_Load")
            ' Re-arms the guard each time the form loads, so each load runs the callback at most
            ' once.
            mm_ProgressDialogLoaded = False
            ' The text boxes are input channels for the worker, and the labels are what the user
            ' sees. Resetting Enabled undoes any earlier Cancel.
            txtOverallProcessDescription.Visible = False
            txtCurrentProcessDescription.Visible = False
            txtCurrentTaskname.Visible = False
            txtOverallProcessDescription.Enabled = True
            txtCurrentProcessDescription.Enabled = True
            txtCurrentTaskname.Enabled = True
            mGlob.WriteToLog(Err.Number, "Load - Ended", "frmStatusDialogManager", "frmProgressDialog_Load")
        Catch ee As Exception
            mGlob.WriteToLog(Err.Number, ee.Message, "frmStatusDialogManager", "frmProgressDialog_Load")
        End Try
    End Sub

    Private Sub lblCurrentProcessDescription_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblCurrentProcessDescription.TextChanged
        ' Repaints the label while the UI thread is busy inside the callback.
        System.Windows.Forms.Application.DoEvents()
    End Sub

    Private Sub lblOverallProcessDescription_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblOverallProcessDescription.TextChanged
        System.Windows.Forms.Application.DoEvents()
    End Sub

    Private Sub lblCurrentTaskname_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblCurrentTaskname.TextChanged
        System.Windows.Forms.Application.DoEvents()
    End Sub

    Private Sub txtCurrentProcessDescription_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtCurrentProcessDescription.TextChanged
        ' Has no DoEvents of its own; the repaint comes from the label's TextChanged handler.
        lblCurrentProcessDescription.Text = Me.txtCurrentProcessDescription.Text
    End Sub

    Private Sub txtHidden_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtHidden.TextChanged
        ' txtHidden drives no label. Changing its text only pumps the message loop, giving the
        ' worker a way to keep the UI responsive.
        System.Windows.Forms.Application.DoEvents()
    End Sub


    Private Sub txtOverallProcessDescription_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtOverallProcessDescription.TextChanged
        ' Setting the label fires its own DoEvents handler, so this update pumps the message loop
        ' twice.
        lblOverallProcessDescription.Text = Me.txtOverallProcessDescription.Text
        System.Windows.Forms.Application.DoEvents()
    End Sub

    Private Sub txtCurrentTaskname_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtCurrentTaskname.TextChanged
        lblCurrentTaskname.Text = Me.txtCurrentTaskname.Text
        System.Windows.Forms.Application.DoEvents()
    End Sub

End Class
