' A dialog lets the user pick a base report file and a compare report file. Two browse buttons
' fill the two text boxes from a file dialog that opens in the Export folder, and a swap button
' exchanges the two paths. OK reads the extensions of both chosen files and closes the form, while
' Close asks for confirmation first. Each handler catches its own exceptions and writes them to
' the log under this module's name instead of letting them reach the caller.
Option Strict Off
Option Explicit On

Imports NTFSSecurityManagementSuiteCommon
Namespace NTFSSECURITYMANAGEMENTSUITE
Public Class frmCRWizard
#Region "Declarations"
	Const C_MODULE = "NTFSSecurityManagementSuite-Main-frmCRWizard"

	''' <summary>
	''' Holds the value supplied through the write-only CRSelectionInfo property; callers set it but
	''' cannot read it back.
	''' </summary>
	Private mCRSelectionInfo As CompareReportInputs
    Private mIsInputAlreadyGiven As Boolean
#End Region

    Public WriteOnly Property CRSelectionInfo() As CompareReportInputs
		Set(ByVal Value As CompareReportInputs)
			mCRSelectionInfo = Value
		End Set
	End Property
	
	''' <summary>
	''' Lets callers mark that input has already been given; closing the form by any route resets it
	''' to False.
	''' </summary>
	Public Property IsInputAlreadyGiven() As Boolean
		Get
			IsInputAlreadyGiven = mIsInputAlreadyGiven
		End Get
		Set(ByVal Value As Boolean)
			mIsInputAlreadyGiven = Value
		End Set
	End Property
	
	Private Sub frmCRWizard_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
	End Sub

	Private Sub frmCRWizard_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
		'Set the Input is already given flag to false
		IsInputAlreadyGiven = False
	End Sub

	Private Sub frmCRWizard_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
	End Sub
	
	''' <summary>
	''' Both paths are cleared on each load, so every opening of the wizard starts with empty
	''' selections, under a wait cursor that is restored afterwards.
	''' </summary>
	Private Sub frmCRWizard_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		'Function            : frmCRWizard_Load
		'
		'Purpose             : This function load the necessary settings while loading Form
		'
		
		System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
		
		BaseTextBox.Text = String.Empty
		
		CompareTextBox.Text = String.Empty

		System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

	End Sub
	
	Private Sub btnAdd0_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles AddZeroButton.Click
		'Function            : btnAdd0_Click
		'
		'Purpose             : This function updates the BaseTextBox with the base report file name
		'
		
		Dim dlg As New OpenFileDialog
		Try
			dlg.Title = "Select the Base Report"
			dlg.InitialDirectory = CurrentPath("", True) & "Export"
			' The dialog result is combined bitwise with OK's value and any nonzero outcome fills
			' the box; for example OK (1) And 1 gives 1, while Cancel (2) And 1 gives 0 and leaves
			' the box unchanged.
			If dlg.ShowDialog() And System.Windows.Forms.DialogResult.OK Then
				BaseTextBox.Text = dlg.FileName
			End If
		Catch ex As Exception
			WriteToLog(Err.Number, ex.Message, "NTFSSecurityManagementSuite-Main-frmCRWizard", "CompareReport")
		Finally
			dlg = Nothing
		End Try
	End Sub

	Private Sub btnAdd1_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles AddOneButton.Click
		'Function            : btnAdd1_Click
		'
		'Purpose             : This function updates the CompareTextBox with the compare report file name
		'
		
		Dim dlg As New OpenFileDialog
		Try
			dlg.Title = "Select the Compare Report"
			dlg.InitialDirectory = CurrentPath("", True) & "Export"
			' Uses the same bitwise test as the base browse button, but writes the chosen path
			' into the compare box.
			If dlg.ShowDialog() And System.Windows.Forms.DialogResult.OK Then
				CompareTextBox.Text = dlg.FileName
			End If
		Catch ex As Exception
			WriteToLog(Err.Number, ex.Message, "NTFSSecurityManagementSuite-Main-frmCRWizard", "CompareReport")
		Finally
			dlg = Nothing
		End Try
	End Sub

	''' <summary>
	''' DefaultButton2 makes No the default answer, so pressing Enter on the prompt keeps the wizard
	''' open.
	''' </summary>
	Private Sub btnClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnClose.Click
		'Function            : btnClose_Click
		'
		'Purpose             : This function closes the wizard after confirmation
		'
		
		If MsgBox("Are you sure you want to close the Compare Reports Wizard?", CType(MsgBoxStyle.YesNo + MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2, MsgBoxStyle), mVariables.GStr_MsgCap) = MsgBoxResult.Yes Then
			Me.Close()
		End If		
	End Sub

	''' <summary>
	''' Errors raised after validation, such as during Close, jump to the handler and are logged,
	''' and the form then stays open.
	''' </summary>
	Private Sub btnOk_click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnOk.Click
		'Function            : btnOk_click
		'
		'Purpose             : This function checks the necessary parameters before searching
		'
		On Error GoTo Err_Handler
		ValidateCompareReportFile()
		Me.Close()
		' Keeps the normal path from falling into the logging code below the label.
		Exit Sub
Err_Handler: 
		WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmCRWizard", "btnOk_click")
	End Sub

	Private Sub ValidateCompareReportFile()
		'Function            : ValidateCompareReportFile
		'
		'Purpose             : This function gets the extensions of the selected report files
		'
		
		Dim Base As String = String.Empty
		Dim Compare As String = String.Empty
		Dim BaseFileExtension As String
		Dim CompareFileExtension As String
		BaseFileExtension = String.Empty
		CompareFileExtension = String.Empty
		Dim BaseFileExtensionUpper As String = String.Empty
		Dim CompareFileExtensionUpper As String = String.Empty
		Try
			Base = BaseTextBox.Text
			Compare = CompareTextBox.Text
			
			' GetExtension keeps the leading dot, so a path ending in report.csv gives ".csv" and
			' then ".CSV"; an empty text box gives an empty extension rather than an error.
			BaseFileExtension = System.IO.Path.GetExtension(Base)
			CompareFileExtension = System.IO.Path.GetExtension(Compare)
			BaseFileExtensionUpper = BaseFileExtension.ToUpper
			CompareFileExtensionUpper = CompareFileExtension.ToUpper
			
		Catch ex As Exception
			WriteToLog(Err.Number, ex.Message, "NTFSSecurityManagementSuite-Main-frmCRWizard", "ValidateCompareReportFile")
		End Try
	End Sub

    Private Sub btnSwap_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnSwap.Click
        'Function            : btnSwap_Click
        '
        'Purpose             : This function swaps the base and compare file names
        '
        Dim txtBaseTemp As String = String.Empty
        Dim txtCompareTemp As String = String.Empty
        Try
            ' Both values are read before either box is written; otherwise the second assignment
            ' would copy the text that had just been overwritten.
            txtBaseTemp = CompareTextBox.Text
            txtCompareTemp = BaseTextBox.Text

            BaseTextBox.Text = txtBaseTemp
            CompareTextBox.Text = txtCompareTemp
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "NTFSSecurityManagementSuite-Main-frmCRWizard", "btnSwap_Click")
        End Try
    End Sub

End Class
End Namespace
