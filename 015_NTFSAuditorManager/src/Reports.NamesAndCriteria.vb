' Supplies the display title for each report ID of the form "ReportN", the fixed filter choices a
' report offers, the captions for those choices, and a readable text of the filters a user picked.
' GetReportName works only from the ID passed in. The two choice lists and both captions key off
' objDataHandler.GStr_Tab with its "Reports-" prefix removed, so they follow whichever report tab
' is current. GetCriteriaDescription takes the caller's ID and values but reads its labels from
' the caption properties, so the current tab must already name the same report. Reports numbered
' 200 or above have titles here but no choice lists, captions or description text.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports System.Collections.Generic
Partial Public Class Reports
	
	
#Region "NAME-DESCRIPTION-CRITERIA1-CRITERIA2 SELECTION"

	''' <summary>
	''' Looks the title up from the exact ID string passed in; the numbers are not a continuous run,
	''' so the local administrators report is "Report114", and "Report14" falls through to the empty
	''' result. The value is typed Object, but every branch assigns a string.
	''' </summary>
	Public ReadOnly Property GetReportName(ByVal strReportID As String) As Object
		Get
			Select Case strReportID
				Case "Report1"
					GetReportName = "List of trusted and trusting domains" 'DOMAIN
				Case "Report2"
					GetReportName = "List of machines with their OS and service pack" 'MACHINES
				Case "Report3"
					GetReportName = "List of Windows Servers" 'WINDOWS SERVERS
				Case "Report4"
					GetReportName = "List of Domain Controllers" 'DOMAIN CONTROLLERS
				Case "Report5"
					GetReportName = "List of Application Servers (IIS, Exchange Server, SQL Server etc.)" 'APPLICATION SERVERS
				Case "Report6"
					GetReportName = "List of machines that run TCPIP services (FTP, telnet etc.)" 'TCPIP SERVICES
				Case "Report7"
					GetReportName = "List of machines that have auditing enabled (or disabled)" 'AUDITING
				Case "Report8"
					GetReportName = "List of Users and Groups" 'USERS AND GROUPS'
				Case "Report9"
					GetReportName = "List of User accounts" 'USER ACCOUNTS
				Case "Report10"
					GetReportName = "List of Local and Global groups" 'GROUPS ACCOUNTS
				Case "Report11"
					GetReportName = "List of disabled user accounts" 'DISABLED USERS ACCOUNTS'
				Case "Report12"
					GetReportName = "List of locked-out user accounts" 'LOCKED-OUT USER ACCOUNTS'
				Case "Report13"
					GetReportName = "Password settings of all user accounts (Password never expires etc.)" 'UNMANAGED USERS ACCOUNTS'
				Case "Report114"
					GetReportName = "Members of Local Administrators group" 'LOCAL ADMIN
				Case "Report15"
					GetReportName = "Log on rights assigned for all accounts (Log on locally etc.)" 'RIGHTS
				Case "Report16"
					GetReportName = "List of Shares" 'SHARES
				Case "Report17"
					GetReportName = "List of Shares with permissions" 'SHARE PERMISSIONS
				Case "Report210"
					GetReportName = "File and Folder Ownership"
				Case "Report219"
					GetReportName = "Data Owner’s SOX permissions report"
				Case "Report304"
					GetReportName = "List of scheduled tasks" 'SCHEDULED TASKS
				Case "Report305"
					GetReportName = "List of applications installed in a machine" 'APPLICATIONS
				Case "Report318"
					GetReportName = "Privileges assigned for all accounts" 'LOCAL ACCOUNT POLICY
					'DACL Reports
				Case "Report222"
					GetReportName = "List of permissions for specific users and groups on folders" 'FOLDER SPECIFIC
				Case "Report211"
					GetReportName = "List of permissions for folders" 'FOLDER DACL
				Case "Report213"
					GetReportName = "List of all permissions for folders (Inherited & Explicit)" 'FOLDER DACL ALL PERMISSION
				Case "Report223"
					GetReportName = "List of permissions for specific users and groups on files" 'FILE SPECIFIC
				Case "Report212"
					GetReportName = "List of permissions for files" 'FILE DACL
					'EFFECTIVE ACCESS
				Case "Report214"
					GetReportName = "List of effective permissions for users and groups on folders" 'FOLDER EFFECTIVE
				Case "Report215"
					GetReportName = "List of effective permissions for users and groups on files" 'FILE EFFECTIVE
				Case "Report224"
					GetReportName = "List of effective permissions for specific users and groups on folders" 'FOLDER SPECIFIC EFFECTIVE
				Case "Report225"
					GetReportName = "List of effective permissions for specific users and groups on files" 'FILE SPECIFIC EFFECTIVE
				Case "Report231"
					GetReportName = "List of all explicit permissions for folders" 'EXPLICIT FOLDER
				Case "Report232"
					GetReportName = "List of folders with broken inheritance and their permissions" 'BROKEN INHERITANCE
				Case "Report233"
					GetReportName = "List of permissions for orphaned accounts on folders" 'ORPHANED ACCOUNT FOLDER
				Case "Report234"
					GetReportName = "List of permissions for disabled user accounts on folders" 'DISABLED USER FOLDER
				Case "Report235"
					GetReportName = "List of permissions for accounts having destructive access on folders" 'DESTRUCTIVE ACCESS FOLDER
				Case "Report236"
					GetReportName = "List of folders that have Deny permissions set (both Explicit and Inherited)" 'DENY ACCESS FOLDER
				Case "Report237"
					GetReportName = "List of user accounts that have indirect access to folders due to nested group membership" 'NESTED GROUP FOLDER
				Case "Report238"
					GetReportName = "List of Effective Access for specific user and groups on folders" 'EFFECTIVE ACCESS FOLDER
				Case "Report239"
					GetReportName = "List of folders that have permissions for 'Everyone' group" 'EVERYONE FOLDER
				Case "Report240"
					GetReportName = "List of folders that have different permissions from parent folder" 'DIFFERENT PERMISSION FOLDER
				' Any unlisted ID, including a tab value that still carries the "Reports-" prefix,
				' yields an empty string rather than an error.
				Case Else
					GetReportName = ""
			End Select
		End Get
	End Property

	''' <summary>
	''' Builds a readable filter text such as "( User Type = a OR User Type = b ) AND ( Account
	''' Status = c )", with each value wrapped by Quotes. The report ID is taken from strReportID,
	''' but both captions are read from objDataHandler.GStr_Tab. The two must name the same report, or the
	''' text pairs one report's values with another's caption.
	''' </summary>
	Public ReadOnly Property GetCriteriaDescription(ByVal strReportID As Object, ByVal varCriteria1 As Object, Optional ByVal varCriteria2 As Object = Nothing, Optional ByVal blnDefaultCriteria As Object = True) As String
		Get
			Dim varCriteriaValue As String = ""
			Dim intCount, intFirstCount, intSecondCount As Short
			Dim sCrt1, sCrt2, sConjunction As String
			Dim intReportID As Short

			' The ID must be the bare "ReportN" form: removing "Report" from "Report9" leaves "9",
			' but a prefixed tab value such as "Reports-Report9" leaves "s-9", which cannot
			' convert to Short and throws.
			intReportID = CType(Replace(CType(strReportID, String), "Report", ""), Short)

			' Only reports numbered below 200 get a description; for any higher number the result
			' stays an empty string.
			If intReportID < 200 Then

				' blnDefaultCriteria is an Object that defaults to True and is tested for truth.
				' With the default, both counts stay 0, so each loop runs once and the text shows
				' only element 0 of each array.
				If blnDefaultCriteria Then
					intFirstCount = 0
					intSecondCount = 0
				Else
					If Not IsNothing(varCriteria1) Then
						' UBound gives the last index, not the length, so a three-element array
						' yields 2 and the inclusive loop below visits indexes 0, 1 and 2.
						intFirstCount = CType(UBound(varCriteria1), Short)
					End If
					If Not IsNothing(varCriteria2) Then
						intSecondCount = CType(UBound(varCriteria2), Short)
					End If
				End If


				'FIRST CRITERIA

				If strReportID = "Report1" Then
					' Report1 uses the short label "Domains:" in place of its longer caption
					' "Trusted/Trusting Domains:" from GetCriteria1Caption.
					sCrt1 = "Domains:"
				Else
					sCrt1 = GetCriteria1Caption
				End If
				' Drops the final character, the trailing colon, so "User Type:" becomes "User
				' Type". The caption must not be empty: a tab that names no known report gives a
				' length of -1, which VB.Left rejects with an exception.
				sCrt1 = VB.Left(sCrt1, Len(sCrt1) - 1)

				varCriteriaValue = varCriteriaValue & "("
				' Report2 joins its values with AND. Every other report joins with OR, and the
				' second group below always uses OR.
				If strReportID <> "Report2" Then
					sConjunction = " OR"
				Else
					sConjunction = " AND"
				End If

				' Each pass appends one condition and a trailing conjunction, for example " User
				' Type = q1 OR User Type = q2 OR", where q1 and q2 stand for the values as wrapped
				' by Quotes.
				For intCount = 0 To intFirstCount
					varCriteriaValue = varCriteriaValue & " " & sCrt1 & " = " & Quotes(varCriteria1(intCount)) & sConjunction
				Next intCount
				' Cuts exactly the length of the last conjunction, 3 for " OR" or 4 for " AND",
				' and closes the group. The example above becomes "( User Type = q1 OR User Type =
				' q2 )".
				varCriteriaValue = VB.Left(varCriteriaValue, Len(varCriteriaValue) - Len(sConjunction)) & " )"

				' The second group is added only when a second array is supplied. Its entry is an
				' array index into varCriteria2, so the blnDefaultCriteria rule above applies to
				' it too.
				If Not IsNothing(varCriteria2) Then

					'SECOND CRITERIA

					sCrt2 = GetCriteria2Caption
					' Same colon trim as the first caption. The current tab must have a second
					' caption, which only the nine reports listed in GetCriteria2Caption have;
					' otherwise the -1 length makes VB.Left throw.
					sCrt2 = VB.Left(sCrt2, Len(sCrt2) - 1)

					varCriteriaValue = varCriteriaValue & " AND ("
					If strReportID <> "Report114" Then

						For intCount = 0 To intSecondCount
							varCriteriaValue = varCriteriaValue & " " & sCrt2 & " = " & Quotes(varCriteria2(intCount)) & " OR"
						Next intCount
					Else
						' For Report114, each value loses its first two characters through
						' Mid(..., 3) before it is quoted. The other reports quote the value
						' whole.
						For intCount = 0 To intSecondCount
							varCriteriaValue = varCriteriaValue & " " & sCrt2 & " = " & Quotes(Mid(varCriteria2(intCount), 3)) & " OR"
						Next intCount
					End If

					' Removes the letters of the last "OR" and closes the second group. The
					' combined result reads like "( A = x ) AND ( B = y OR B = z )".
					varCriteriaValue = VB.Left(varCriteriaValue, Len(varCriteriaValue) - 2) & " )"

				End If
			End If
			' Returns the built text, which is empty for reports numbered 200 and above.
			GetCriteriaDescription = varCriteriaValue

		End Get
	End Property

	''' <summary>
	''' Returns the first set of filter choices for the report on the current tab, in display order.
	''' Tabs with no case here, including every report numbered 200 or above, leave the array
	''' unassigned.
	''' </summary>
	Public ReadOnly Property GetCriteria1() As String()
		Get
			Dim arrstrCriteria1() As String = Nothing

			' GStr_Tab is compared after "Reports-" is removed, so both "Reports-Report9" and
			' "Report9" match the "Report9" case.
			With objDataHandler
				Select Case Replace(.GStr_Tab, "Reports-", "")
					Case "Report1" 'DOMAIN
						ReDim arrstrCriteria1(1)
						arrstrCriteria1(0) = "Trusted"
						arrstrCriteria1(1) = "Trusting"
					Case "Report2" 'MACHINES
						ReDim arrstrCriteria1(3)
						arrstrCriteria1(0) = "OS type (e.g. Windows 2000 Server)"
						arrstrCriteria1(1) = "Server type (e.g. Domain Controller, Member Server)"
						arrstrCriteria1(2) = "Service Pack"
						arrstrCriteria1(3) = "Build Number"
					Case "Report3" 'WINDOWS SERVERS
						ReDim arrstrCriteria1(8)
						arrstrCriteria1(0) = "Windows 2008 Server"
						arrstrCriteria1(1) = "Windows 2003 Server"
						arrstrCriteria1(2) = "Windows 2000 Server"
						arrstrCriteria1(3) = "Windows NT Server"
						arrstrCriteria1(4) = "Windows Vista"
						arrstrCriteria1(5) = "Windows 7 Enterprise"
						arrstrCriteria1(6) = "Windows 2000 Professional"
						arrstrCriteria1(7) = "Windows XP Professional"
						arrstrCriteria1(8) = "Windows NT Workstation"
					Case "Report4" 'DOMAIN CONTROLLERS
						ReDim arrstrCriteria1(3)
						arrstrCriteria1(0) = "Windows 2008 Server"
						arrstrCriteria1(1) = "Windows 2003 Server"
						arrstrCriteria1(2) = "Windows 2000 Server"
						arrstrCriteria1(3) = "Windows NT Server"
					Case "Report5" 'APPLICATION SERVERS
						ReDim arrstrCriteria1(3)
						arrstrCriteria1(0) = "Windows 2008 Server"
						arrstrCriteria1(1) = "Windows 2003 Server"
						arrstrCriteria1(2) = "Windows 2000 Server"
						arrstrCriteria1(3) = "Windows NT Server"
					Case "Report6" 'TCPIP SERVICES
						ReDim arrstrCriteria1(8)
						arrstrCriteria1(0) = "Windows 2008 Server"
						arrstrCriteria1(1) = "Windows 2003 Server"
						arrstrCriteria1(2) = "Windows 2000 Server"
						arrstrCriteria1(3) = "Windows NT Server"
						arrstrCriteria1(4) = "Windows Vista"
						arrstrCriteria1(5) = "Windows 7 Enterprise"
						arrstrCriteria1(6) = "Windows 2000 Professional"
						arrstrCriteria1(7) = "Windows XP Professional"
						arrstrCriteria1(8) = "Windows NT Workstation"
					Case "Report7" 'AUDITING
						ReDim arrstrCriteria1(8)
						arrstrCriteria1(0) = "Windows 2008 Server"
						arrstrCriteria1(1) = "Windows 2003 Server"
						arrstrCriteria1(2) = "Windows 2000 Server"
						arrstrCriteria1(3) = "Windows NT Server"
						arrstrCriteria1(4) = "Windows Vista"
						arrstrCriteria1(5) = "Windows 7 Enterprise"
						arrstrCriteria1(6) = "Windows 2000 Professional"
						arrstrCriteria1(7) = "Windows XP Professional"
						arrstrCriteria1(8) = "Windows NT Workstation"
					Case "Report8" 'USERS AND GROUPS'
						ReDim arrstrCriteria1(3)
						arrstrCriteria1(0) = "Built-in User"
						arrstrCriteria1(1) = "Custom User"
						arrstrCriteria1(2) = "Local Group"
						arrstrCriteria1(3) = "Global Group"
					Case "Report9" 'USER ACCOUNTS
						ReDim arrstrCriteria1(1)
						arrstrCriteria1(0) = "Built-in User"
						arrstrCriteria1(1) = "Custom User"
					Case "Report10" 'GROUPS ACCOUNTS
						ReDim arrstrCriteria1(1)
						arrstrCriteria1(0) = "Local Group"
						arrstrCriteria1(1) = "Global Group"
					Case "Report11" 'DISABLED USERS ACCOUNTS'
						ReDim arrstrCriteria1(1)
						arrstrCriteria1(0) = "Built-in User"
						arrstrCriteria1(1) = "Custom User"
					Case "Report12" 'LOCKED-OUT USER ACCOUNTS'
						ReDim arrstrCriteria1(1)
						arrstrCriteria1(0) = "Built-in User"
						arrstrCriteria1(1) = "Custom User"
					Case "Report13" 'UNMANAGED USERS ACCOUNTS'
						ReDim arrstrCriteria1(1)
						arrstrCriteria1(0) = "Built-in User"
						arrstrCriteria1(1) = "Custom User"
					Case "Report15" 'ACCOUNTS RIGHTS
						ReDim arrstrCriteria1(1)
						arrstrCriteria1(0) = "User"
						arrstrCriteria1(1) = "Group"
					' Report16 and Report17 share the same two share types.
					Case "Report16", "Report17" 'SHARES / SHARE PERMISSIONS
						ReDim arrstrCriteria1(1)
						arrstrCriteria1(0) = "Folder Share"
						arrstrCriteria1(1) = "Admin Share"
					Case "Report114" 'LOCAL ADMIN
						ReDim arrstrCriteria1(1)
						arrstrCriteria1(0) = "User"
						arrstrCriteria1(1) = "Group"
				End Select
			End With
			GetCriteria1 = VB6.CopyArray(arrstrCriteria1)
		End Get
	End Property

	''' <summary>
	''' Returns the second set of choices. Only Report4, 5, 6, 7, 11, 12, 13, 114 and 15 define one,
	''' the same nine that have a second caption, so other tabs leave the array unassigned.
	''' </summary>
	Public ReadOnly Property GetCriteria2() As String()
		Get
			Dim arrstrCriteria2() As String = Nothing

			With objDataHandler
				Select Case Replace(.GStr_Tab, "Reports-", "")
					Case "Report4" 'DOMAIN CONTROLLERS
						ReDim arrstrCriteria2(1)
						arrstrCriteria2(0) = "Primary Domain Controller"
						arrstrCriteria2(1) = "Backup Domain Controller"
					Case "Report5" 'APPLICATION SERVERS
						ReDim arrstrCriteria2(2)
						arrstrCriteria2(0) = "IIS Server"
						arrstrCriteria2(1) = "Exchange Server"
						arrstrCriteria2(2) = "SQL Server"
					Case "Report6" 'TCPIP SERVICES
						ReDim arrstrCriteria2(2)
						arrstrCriteria2(0) = "TCP/IP Services"
						arrstrCriteria2(1) = "Telnet Services"
						arrstrCriteria2(2) = "FTP Servcies"
					Case "Report7" 'AUDITING
						ReDim arrstrCriteria2(1)
						arrstrCriteria2(0) = "Enabled"
						arrstrCriteria2(1) = "Disabled"
					Case "Report11" 'DISABLED USER
						ReDim arrstrCriteria2(1)
						arrstrCriteria2(0) = "Disabled"
						arrstrCriteria2(1) = "Active"
					Case "Report12" 'LOCKED-OUT USER
						ReDim arrstrCriteria2(1)
						arrstrCriteria2(0) = "Locked Out"
						arrstrCriteria2(1) = "Not Locked Out"
					Case "Report13" 'UNMANAGED USERS ACCOUNTS'
						ReDim arrstrCriteria2(2)
						arrstrCriteria2(0) = "Password never expires"
						arrstrCriteria2(1) = "User must change password at next logon"
						arrstrCriteria2(2) = "User cannot change password"
					Case "Report114" 'LOCAL ADMIN
						' Seventeen group names, indexes 0 to 16. When Report114 values reach
						' GetCriteriaDescription, their first two characters are removed there.
						ReDim arrstrCriteria2(16)
						arrstrCriteria2(0) = "Administrators"
						arrstrCriteria2(1) = "Account Operators"
						arrstrCriteria2(2) = "Backup Operators"
						arrstrCriteria2(3) = "Domain Admins"
						arrstrCriteria2(4) = "Domain Computers"
						arrstrCriteria2(5) = "Domain Controllers"
						arrstrCriteria2(6) = "Domain Guests"
						arrstrCriteria2(7) = "Domain Users"
						arrstrCriteria2(8) = "Enterprise Admins"
						arrstrCriteria2(9) = "Guests"
						arrstrCriteria2(10) = "Power Users"
						arrstrCriteria2(11) = "Pre-Windows 2000 Compatible Access"
						arrstrCriteria2(12) = "Print Operators"
						arrstrCriteria2(13) = "Replicator"
						arrstrCriteria2(14) = "Schema Admins"
						arrstrCriteria2(15) = "Server Operators"
						arrstrCriteria2(16) = "Users"
					Case "Report15" 'RIGHTS
						ReDim arrstrCriteria2(2)
						arrstrCriteria2(0) = "Log on locally"
						arrstrCriteria2(1) = "Log on as a service"
						arrstrCriteria2(2) = "Log on as a batch job"
				End Select
			End With

			GetCriteria2 = VB6.CopyArray(arrstrCriteria2)
		End Get
	End Property

	''' <summary>
	''' Returns the label shown above the first choice list. It is defined for exactly the seventeen
	''' reports that GetCriteria1 fills, and each label ends in a colon, which
	''' GetCriteriaDescription trims.
	''' </summary>
	Public ReadOnly Property GetCriteria1Caption() As String
		Get
			Dim strCriteria1Caption As String

			With objDataHandler
				Select Case Replace(.GStr_Tab, "Reports-", "")

					Case "Report1" 'DOMAIN
						strCriteria1Caption = "Trusted/Trusting Domains:"
					Case "Report2" 'MACHINES
						strCriteria1Caption = "Properties:"
					Case "Report3" 'WINDOWS SERVERS
						' Reports 3 to 7 all label their first list "OS Type:", matching the
						' Windows version names they offer.
						strCriteria1Caption = "OS Type:"
					Case "Report4" 'DOMAIN CONTROLLERS
						strCriteria1Caption = "OS Type:"
					Case "Report5" 'APPLICATION SERVERS
						strCriteria1Caption = "OS Type:"
					Case "Report6" 'TCPIP SERVICES
						strCriteria1Caption = "OS Type:"
					Case "Report7" 'AUDITING
						strCriteria1Caption = "OS Type:"
					Case "Report8" 'USERS AND GROUPS'
						strCriteria1Caption = "Account Type:"
					Case "Report9" 'USER ACCOUNTS
						strCriteria1Caption = "User Type:"
					Case "Report10" 'GROUPS ACCOUNTS
						strCriteria1Caption = "Group Type:"
					Case "Report11" 'DISABLED USERS ACCOUNTS'
						strCriteria1Caption = "User Type:"
					Case "Report12" 'LOCKED-OUT USER ACCOUNTS'
						strCriteria1Caption = "User Type:"
					Case "Report13" 'UNMANAGED USERS ACCOUNTS'
						strCriteria1Caption = "User Type:"
					Case "Report114" 'LOCAL ADMIN
						strCriteria1Caption = "Account Type:"
					Case "Report15" 'RIGHTS
						strCriteria1Caption = "Account Type:"
					Case "Report16", "Report17" 'SHARES / SHARE PERMISSIONS
						strCriteria1Caption = "Share Type:"
					' Tabs without a first list get an empty caption. GetCriteriaDescription
					' cannot trim an empty caption, so that method must not be called for these
					' tabs.
					Case Else
						strCriteria1Caption = ""
				End Select
			End With
			GetCriteria1Caption = strCriteria1Caption
		End Get
	End Property

	''' <summary>
	''' Returns the label for the second choice list. It starts as an empty string, so any tab
	''' without a second list, such as Report1 or Report16, returns "".
	''' </summary>
	Public ReadOnly Property GetCriteria2Caption() As String
		Get
			Dim strCriteria2Caption As String

			strCriteria2Caption = ""
			With objDataHandler
				Select Case Replace(.GStr_Tab, "Reports-", "")
					Case "Report4" 'DOMAIN CONTROLLERS
						strCriteria2Caption = "Domain Controller type:"
					Case "Report5" 'APPLICATION SERVERS
						strCriteria2Caption = "Application Server Type:"
					Case "Report6" 'TCPIP SERVICES
						strCriteria2Caption = "Running Service:"
					Case "Report7" 'AUDITING
						strCriteria2Caption = "Audit Setting:"
					Case "Report11" 'DISABLED USER
						strCriteria2Caption = "Account Status:"
					Case "Report12" 'LOCKED-OUT USER
						strCriteria2Caption = "Account Status:"
					Case "Report13" 'UNMANAGED USERS ACCOUNTS'
						strCriteria2Caption = "Password Settings:"
					Case "Report114" 'LOCAL ADMIN
						strCriteria2Caption = "Groups:"
					Case "Report15" 'RIGHTS
						strCriteria2Caption = "Rights:"
				End Select
			End With
			GetCriteria2Caption = strCriteria2Caption
		End Get
	End Property
#End Region

End Class
