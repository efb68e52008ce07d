Imports System.Windows.Forms

Namespace Global.Pelvera.Windows.Application.UI

    Public Class ProcessStartEventArgs
        Inherits EventArgs
        Public ReadOnly Property ProcessName As String
        Public ReadOnly Property Argument As Object
        Public Sub New(ByVal strProcessName As String, ByVal objArgument As Object)
            ProcessName = strProcessName
            Argument = objArgument
        End Sub
    End Class

    Public Class ProcessCancelEventArgs
        Inherits EventArgs
        Public ReadOnly Property ProcessName As String
        Public Sub New(ByVal strProcessName As String)
            ProcessName = strProcessName
        End Sub
    End Class

    ''' <summary>
    ''' Shows a modal status dialog and runs the caller's work inside it: StartProcess opens the
    ''' dialog and raises ProcessStart with the process name; the handler reports progress through
    ''' OnProcessStatusUpdate, and the dialog closes when the handler returns. The Cancel button
    ''' raises ProcessCancel, which the caller answers (CancelProcess, its own flags).
    ''' </summary>
    Public Class ProcessStatusUpdater

        Public Event ProcessStart(ByVal sender As Object, ByVal e As ProcessStartEventArgs)
        Public Event ProcessCancel(ByVal sender As Object, ByVal e As ProcessCancelEventArgs)

        Private WithEvents mDialog As Form
        Private WithEvents mCancelButton As Button
        Private mStatusLabel As Label
        Private mProgressBar As ProgressBar
        Private mProcessName As String = String.Empty
        Private mArgument As Object
        Private mCanCancel As Boolean
        Private mMarqueeStyle As Boolean
        Private mShowProgressBar As Boolean = True

        Public Sub New(ByVal blnCanCancel As Boolean)
            mCanCancel = blnCanCancel
        End Sub

        ''' <summary>True once CancelProcess has been called for the running process.</summary>
        Public ReadOnly Property IsCancelled As Boolean

        ''' <summary>The status dialog, as owner for dialogs opened while the process runs.</summary>
        Public ReadOnly Property UpdaterUI As IWin32Window
            Get
                Return mDialog
            End Get
        End Property

        Public Property CanCancel As Boolean
            Get
                Return mCanCancel
            End Get
            Set(ByVal value As Boolean)
                mCanCancel = value
                If mCancelButton IsNot Nothing Then mCancelButton.Enabled = value
            End Set
        End Property

        Public Property MarqueeStyle As Boolean
            Get
                Return mMarqueeStyle
            End Get
            Set(ByVal value As Boolean)
                mMarqueeStyle = value
                If mProgressBar IsNot Nothing Then mProgressBar.Style = If(value, ProgressBarStyle.Marquee, ProgressBarStyle.Blocks)
            End Set
        End Property

        Public Property ShowProgressBar As Boolean
            Get
                Return mShowProgressBar
            End Get
            Set(ByVal value As Boolean)
                mShowProgressBar = value
                If mProgressBar IsNot Nothing Then mProgressBar.Visible = value
            End Set
        End Property

        Public Sub StartProcess(ByVal owner As IWin32Window, ByVal strProcessName As String, Optional ByVal objArgument As Object = Nothing)
            mProcessName = strProcessName
            mArgument = objArgument
            _IsCancelled = False
            mDialog = New Form With {.Text = "Please wait", .FormBorderStyle = FormBorderStyle.FixedDialog, .ControlBox = False,
                                     .StartPosition = If(owner Is Nothing, FormStartPosition.CenterScreen, FormStartPosition.CenterParent),
                                     .ClientSize = New System.Drawing.Size(380, 110), .ShowInTaskbar = False}
            mStatusLabel = New Label With {.Location = New System.Drawing.Point(12, 12), .Size = New System.Drawing.Size(356, 36)}
            mProgressBar = New ProgressBar With {.Location = New System.Drawing.Point(12, 50), .Size = New System.Drawing.Size(356, 18),
                                                 .Style = If(mMarqueeStyle, ProgressBarStyle.Marquee, ProgressBarStyle.Blocks), .Visible = mShowProgressBar}
            mCancelButton = New Button With {.Text = "Cancel", .Location = New System.Drawing.Point(293, 76), .Enabled = mCanCancel}
            mDialog.Controls.AddRange(New Control() {mStatusLabel, mProgressBar, mCancelButton})
            Try
                mDialog.ShowDialog(owner)
            Finally
                mDialog.Dispose()
                mDialog = Nothing
                mCancelButton = Nothing
                mStatusLabel = Nothing
                mProgressBar = Nothing
            End Try
        End Sub

        ''' <summary>Shows the text in the status dialog while the process runs.</summary>
        Public Sub OnProcessStatusUpdate(ByVal strStatus As String)
            If mStatusLabel IsNot Nothing Then
                mStatusLabel.Text = strStatus
                System.Windows.Forms.Application.DoEvents()
            End If
        End Sub

        ''' <summary>Marks the running process cancelled; the dialog closes when its work returns.</summary>
        Public Sub CancelProcess()
            _IsCancelled = True
            CanCancel = False
            OnProcessStatusUpdate("Cancelling...")
        End Sub

        Private Sub mDialog_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles mDialog.Shown
            Try
                System.Windows.Forms.Application.DoEvents()
                RaiseEvent ProcessStart(Me, New ProcessStartEventArgs(mProcessName, mArgument))
            Finally
                If mDialog IsNot Nothing Then mDialog.Close()
            End Try
        End Sub

        Private Sub mCancelButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mCancelButton.Click
            RaiseEvent ProcessCancel(Me, New ProcessCancelEventArgs(mProcessName))
        End Sub

    End Class

End Namespace
