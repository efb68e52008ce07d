' Fills an About dialog with product text, install folders and a colour-formatted license summary,
' and wires its buttons to open the license text, run the license check, open the purchase page or
' close. Load sets the captions, paths and button style, then calls ShowLicenseInfo.
' ShowLicenseInfo chooses its message from global license variables and builds it through the two
' Append helpers. The Activate button calls the same method again after the license checks. Those
' helpers call members late-bound, which needs Option Strict Off.
Option Strict Off
Option Explicit On

Imports NTFSSecurityManagementSuiteCommon
Namespace NtfsSecurityReports
	Friend Class AboutForm
		Inherits System.Windows.Forms.Form
		
		Private Const CloseCaption As String = "&Close"
		Private Const StartCaption As String = "&Start"
		
		''' <summary>
		''' Write-only, and only read in the Load handler, so it must be set before the form is
		''' shown or it has no effect.
		''' </summary>
		Public WriteOnly Property DialogButtonStyle() As NTFSSecurityManagementSuiteCommon.mVariables.DialogButtonStyleEnum
			Set(ByVal Value As NTFSSecurityManagementSuiteCommon.mVariables.DialogButtonStyleEnum)
				DefaultButton = Value
			End Set
		End Property
		
		Private DefaultButton As NTFSSecurityManagementSuiteCommon.mVariables.DialogButtonStyleEnum
		
		''' <summary>
		''' This handler closes the form whether the button reads Close or Start.
		''' </summary>
		Private Sub OnCloseClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
			Me.Close()
		End Sub
		
		Private Sub cmdLicAgreement_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdLicAgreement.Click
			' Shown modally, so this form waits until the license dialog is closed.
			Dim frmLicense As New ZalvaVikLib.LicenseAgreementDialog
			frmLicense.LoadAgreement()
			frmLicense.ShowDialog()
		End Sub
		
		Private Sub cmdActivate_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdActivate.Click
			' Called once for each of the two products, with True as the first argument, before
			' the panel is rebuilt. The rebuild reads whatever the global license variables hold
			' after these calls.
			mGlob.CheckEval(True, "NTFS Security Auditor", "4.1.0")
			mGlob.CheckEval(True, "NTFS Security Manager", "3.1.0")
			ShowLicenseInfo()
		End Sub
		
		Private Sub cmdPurchase_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles cmdPurchase.Click
			' Opens whatever address the Tag holds. Load sets the Tag, and ShowLicenseInfo may
			' replace it.
			System.Diagnostics.Process.Start("iexplore.exe", cmdPurchase.Tag)
		End Sub
		
		Private Sub AboutForm_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
			Me.Icon = MainForm.Icon
			' Matching the form background makes the read-only text area blend in with the dialog.
			txtLicenseInfo.BackColor = Me.BackColor
			Me.Text = "About Pelvera NTFS Security Management Suite"
			
			cmdPurchase.Tag = "http://www.pelvera.example"
			' Dir returns an empty string when no file matches, so the button is enabled only if
			' License.txt exists at the built path.
			cmdLicAgreement.Enabled = (Len(Dir(ReportHelpers.ProgramFilePath(("License.txt"), True), FileAttribute.Normal)) > 0)
			
			lblProductName.Text = "Pelvera NTFS Security Management Suite" & ControlChars.CrLf & "Version: 2.1"
			lblCopyright.Text = "Copyright © 2014-2016 Pelvera Software Systems Private Limited. All Rights Reserved."
			lblCopyright.Text = "Copyright © 2014-2016 Pelvera Software Systems Private Limited. All Rights Reserved." & ControlChars.CrLf & "Email: support@pelvera.example   Web: www.pelvera.example"
			txtProgramFolder.Text = ReportHelpers.ProgramFilePath("", True)
			txtApplicationFolder.Text = RetrieveDataFromInstallState("ProgramData")
			
			' Close style gives the regular "&Close" caption, and Start style gives a bold
			' "&Start". Any other value leaves the designer caption and font in place.
			If DefaultButton = NTFSSecurityManagementSuiteCommon.mVariables.DialogButtonStyleEnum.DialogButtonClose Then
				cmdClose.Text = "&Close"
				cmdClose.Font = New Font(System.Windows.Forms.Control.DefaultFont, FontStyle.Regular)
			ElseIf DefaultButton = NTFSSecurityManagementSuiteCommon.mVariables.DialogButtonStyleEnum.DialogButtonStart Then 
				cmdClose.Text = StartCaption
				cmdClose.Font = New Font(System.Windows.Forms.Control.DefaultFont, FontStyle.Bold)
			End If
			' Runs last, after the controls it writes to have been set up.
			ShowLicenseInfo()
		End Sub
		
		''' <summary>
		''' Rebuilds the license box from scratch. A blank license type gives the failure notice.
		''' Otherwise an expired evaluation wins, then the licensed and evaluation branches are
		''' tested in order. Branches that match set the Purchase button caption and target.
		''' </summary>
		Private Sub ShowLicenseInfo()
			Dim strText As String
			' Clears the old text so a second call, from Activate, does not append to the first.
			txtLicenseInfo.Text = vbNullString
			
			'Program is not licensed
			If (NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(Trim(gstrLicenseType))) Then
				strText = "Unable to retrieve license information from the license files." & vbCrLf & vbCrLf & "Please uninstall and reinstall the application or contact technical support at support@pelvera.example with the product name and version for more information."
				AppendRegularText(txtLicenseInfo, strText)
				
			Else
				'Check whether the Eval has expired.
				If gblnEvalExpired Then
					' The expiry line is added in red bold, and the instructions that follow are
					' plain.
					strText = "Your " & gstrLicenseDisplayName & " has expired." & vbCrLf & vbCrLf
					AppendHighlightedText(txtLicenseInfo, strText, System.Drawing.Color.Red)
					
					strText = "Please purchase the product to continue using the software by clicking the 'Purchase' button. " & vbCrLf & vbCrLf & "Click 'Register' button to register the product if you have the valid license."
					AppendRegularText(txtLicenseInfo, strText)
					cmdPurchase.Text = "&Purchase..."
					
				ElseIf gFennodexEvalType = FENNODEXEvalType.None Or gFennodexEvalType = FENNODEXEvalType.None Then 
					
					'For licensed version of the products
					strText = "License Type: " & gstrLicenseDisplayName & vbCrLf & vbCrLf & "This product is licensed to: " & gstrCustomerName & vbCrLf & vbCrLf & gstrLicenseDescription
					AppendRegularText(txtLicenseInfo, strText)
					' Licensed users get the same button relabelled as Upgrade.
					cmdPurchase.Text = "&Upgrade..."
					cmdPurchase.Tag = "http://www.pelvera.example"
					
				ElseIf gFennodexEvalType = FENNODEXEvalType.None Then 
					strText = "You are on day" & Space(1)
					AppendHighlightedText(txtLicenseInfo, strText, System.Drawing.Color.Black)
					
					' The day counts use the digit format, so 7 prints as 7 and 30 as 30. Each
					' number is appended in red, between black bold words.
					strText = Format(giNthEvalDay, "###")
					AppendHighlightedText(txtLicenseInfo, strText, System.Drawing.Color.Red)
					
					strText = Space(1) & "of your" & Space(1)
					AppendHighlightedText(txtLicenseInfo, strText, System.Drawing.Color.Black)
					
					strText = Format(giMaxEvalDays, "###")
					AppendHighlightedText(txtLicenseInfo, strText, System.Drawing.Color.Red)
					
					strText = Space(1) & "day evaluation period."
					AppendHighlightedText(txtLicenseInfo, strText, System.Drawing.Color.Black)
					
					
					' Starts with blank lines so the plain block sits below the highlighted day
					' sentence.
					strText = vbCrLf & vbCrLf & "License Type: " & gstrLicenseDisplayName & vbCrLf & vbCrLf & "This NFR version is licensed to: " & gstrCustomerName & vbCrLf & vbCrLf & gstrLicenseDescription
					AppendRegularText(txtLicenseInfo, strText)
					cmdPurchase.Text = "&Purchase..."
					cmdPurchase.Tag = "http://www.pelvera.example"
					
				ElseIf gFennodexEvalType = FENNODEXEvalType.Evaluation Then 
					strText = "You are on day" & Space(1)
					AppendHighlightedText(txtLicenseInfo, strText, System.Drawing.Color.Black)
					
					strText = Format(giNthEvalDay, "###")
					AppendHighlightedText(txtLicenseInfo, strText, System.Drawing.Color.Red)
					
					strText = Space(1) & "of your" & Space(1)
					AppendHighlightedText(txtLicenseInfo, strText, System.Drawing.Color.Black)
					
					strText = Format(giMaxEvalDays, "###")
					AppendHighlightedText(txtLicenseInfo, strText, System.Drawing.Color.Red)
					
					strText = Space(1) & "day evaluation period."
					AppendHighlightedText(txtLicenseInfo, strText, System.Drawing.Color.Black)
					
					Dim strEvalDomainText As String
					' Added after the license description, on the same line, separated by one
					' space.
					strEvalDomainText = "This evaluation version generates reports for a single domain only."
					strText = vbCrLf & vbCrLf & "License Type: " & gstrLicenseDisplayName & vbCrLf & vbCrLf & gstrLicenseDescription & Space(1) & strEvalDomainText
					AppendRegularText(txtLicenseInfo, strText)
					cmdPurchase.Text = "&Purchase..."
					cmdPurchase.Tag = "http://www.pelvera.example"
					
				End If
			End If
			
			' Puts the caret back at the first character, after the appends left it at the end.
			txtLicenseInfo.SelectionStart = 0
			cmdLicAgreement.Enabled = (Len(Dir(ReportHelpers.ProgramFilePath(("License.txt"), True), FileAttribute.Normal)) > 0)
			
		End Sub
		
		''' <summary>
		''' Late-bound call that works on any control exposing SelectionColor.
		''' </summary>
		Private Sub SetSelectionColor(ByRef objectName As Object, ByRef color As System.Drawing.Color)
			objectName.SelectionColor = color
		End Sub
		
		
		''' <summary>
		''' Places the caret at the end of the text and sets colour and bold font. SelectedText then
		''' inserts the text there, because the selection is empty. After that the caret moves past
		''' the new text, and the font and colour are reset so later text does not stay bold or
		''' coloured.
		''' </summary>
		Private Sub AppendHighlightedText(ByRef strTextControl As Object, ByVal strNewText As String, ByRef strColor As System.Drawing.Color)
			'Fix the starting point of the text
			strTextControl.SelectionStart = Len(strTextControl.Text)
			
			'Display the text and color it based on its importance
			strTextControl.SelectionColor = strColor
			strTextControl.SelectionFont = New Font(System.Windows.Forms.Control.DefaultFont, FontStyle.Bold)
			strTextControl.SelectedText = strNewText
			strTextControl.SelectionStart = Len(strTextControl.Text)
			
			'Reset the font to Regular Font
			strTextControl.SelectionFont = New Font(System.Windows.Forms.Control.DefaultFont, FontStyle.Regular)
			
			' Resets the colour to the system text colour, not to black.
			Call SetSelectionColor(strTextControl, System.Drawing.SystemColors.ControlText)
		End Sub
		
		'This sub just adds text in black color
		Private Sub AppendRegularText(ByRef strTextControl As Object, ByVal strNewText As String)
			'Reset the font to Regular Font and color to black
			strTextControl.SelectionFont = New Font(System.Windows.Forms.Control.DefaultFont, FontStyle.Regular)
			' Uses the system text colour, which may differ from black under custom themes.
			strTextControl.SelectionColor = System.Drawing.SystemColors.ControlText
			
			'Display the selected text to black colored regular font
			strTextControl.SelectionStart = Len(strTextControl.Text)
			' Inserts at the end, in the same way as the highlighted helper but in regular font.
			strTextControl.SelectedText = strNewText
			strTextControl.SelectionStart = Len(strTextControl.Text)
		End Sub

        Private Sub ApplicationFolderLabel_Click(sender As Object, e As EventArgs) Handles ApplicationFolderLabel.Click

        End Sub

        Private Sub ProgramFolderLabel_Click(sender As Object, e As EventArgs) Handles ProgramFolderLabel.Click

        End Sub
    End Class
End Namespace
