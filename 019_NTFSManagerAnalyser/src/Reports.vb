' Catalogues the reports on domains, machines, accounts, shares and folder or file permissions. It
' maps report IDs of the form "Report" plus a number to descriptions, display names, category IDs
' and per-tab title lists, and builds a readable criteria text from selected filter values. The
' number after "Report" drives the grouping: numbers strictly between 200 and 300 form category 2,
' all others category 1, and only numbers below 200 get criteria text. GetReportTitles reads the
' tab name from the data handler passed through GObj_DataHandler, so that handler must be set
' before titles are requested. Most other members are settings that callers store and read back:
' window handles, text boxes, credentials, and search and permission filters. IsSearchReport is
' the one setting that changes behaviour here, because it switches the column that
' GetUNCFolderPathNameSQLCondition filters on.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports System.Data.SqlClient
Imports NTFSManagerAnalyser.DBConstants
Imports Pelvera.NTFSSecurityManagementSuite.Common
Imports System.Data.OleDb
Imports NTFSManagerAnalyser.FilteringParams

Partial Public Class Reports

#Region "Constant Definitions"

    '------------------------------------------------------------------------------------
    ' Purposes       : Constants used in the Reports
    '
    ' Functions Used : None
    '
    ' Params         : None
    '
    ' Return         : None
    '
    ' Notes          : None
    '------------------------------------------------------------------------------------

    'Declaring constants for Reporting-Groups Data

    Private Const str_BUILTIN As String = "Enumerator"
    Private Const str_SAME_AS_PARENT As String = "Same as parent"

#End Region

#Region "Class and form level object/variable declarations"


    '------------------------------------------------------------------------------------
    ' Purposes       : Declares form and class level variables.
    '
    ' Functions Used : None.
    '
    ' Params         : None.
    '
    ' Return         : None.
    '
    ' Notes          : None.
    '------------------------------------------------------------------------------------
    'Property/variables declarations
    Private m_objDataHandler As DataHandler

#End Region

#Region "Properties/Methods and Modules"

    '------------------------------------------------------------------------------------
    ' Purposes       : Declares the properites/methods and modules that are used

    '------------------------------------------------------------------------------------
    Dim m_PermissionsReportStatusWindowHandle As Integer
    ''' <summary>
    ''' Handles are held as Integer values supplied by the caller. The class only stores them and
    ''' returns them through the properties of the same names.
    ''' </summary>
    Dim m_PermissionsReportFolderNameWindowHandle As Integer
    ''' <summary>
    ''' Control references owned by the caller. Only the reference is kept, and it is handed back
    ''' unchanged by the matching property.
    ''' </summary>
    Dim m_PermissionReportFolderTexbox As System.Windows.Forms.RichTextBox
    Dim m_PermissionReportFolderProcessingTexbox As System.Windows.Forms.RichTextBox
    Dim m_PermissionReportFolderTexbox_PowerExport As System.Windows.Forms.TextBox
    Dim m_PermissionReportFolderProcessingTexbox_PowerExport As System.Windows.Forms.TextBox
    Dim m_PermissionReportCancel As System.Windows.Forms.TextBox
    Dim m_PermissionsReportCancelWindowHandle As Integer
    ''' <summary>
    ''' Filled only through the write-only ConnectionMGRObject property, which converts the incoming
    ''' Object to this type.
    ''' </summary>
    Dim m_objConnectionManager As NTFSSecurityManagementSuiteCommon.ConnectionManager
    ''' <summary>
    ''' The user name and password are kept exactly as given through ConnectAsUserName and
    ''' ConnectAsUserPassword, with no check on set.
    ''' </summary>
    Dim m_strConnectAsUserName As String
    Dim m_strConnectAsUserPassword As String
    ''' <summary>
    ''' Unlike the Integer handles above, this handle is stored as a String.
    ''' </summary>
    Dim m_CurrentWindowHandle As String

    ''' <summary>
    ''' As the Default property, it can be read with an indexer such as objReports("Report5"). It
    ''' has no As clause, so under Option Strict Off it returns an Object holding the String.
    ''' </summary>
    Default Public ReadOnly Property GetReportDescription(ByVal strReportID As String)
        '-----------------------------------------------------------------------------------
        ' Purposes      : This function gets the report description of the specified report
        '
        ' Parameters    : Takes the report id as a parameter
        '
        ' Output/Return : Returns the description of the given Report
        '-----------------------------------------------------------------------------------
        Get
        Dim strReportDesc As String = ""

        ' Matches the whole ID string. The IDs are the same ones carried after the semicolon in
        ' GetReportTitles and handled by GetReportName.
        Select Case strReportID

            Case "Report1"
                strReportDesc = "This report lists the trusted and trusting domains."

            Case "Report2"
                strReportDesc = "This report lists all servers with their OS Type, Server Type, Service Pack and Build Number."

            Case "Report3"
                strReportDesc = "This report lists all servers with the installed Windows Operating System."

            Case "Report4"
                strReportDesc = "This report lists all Domain Controllers (PDC and BDC)."

            Case "Report5"
                strReportDesc = "This report lists all Servers running with IIS, Exchange Server and SQL Server."

            Case "Report6"
                strReportDesc = "This report lists all Servers running with TCP/IP,FTP and Telnet services."

            Case "Report7"
                strReportDesc = "This report list all Servers that have AUDITING Enabled or Disabled."

            Case "Report8"
                strReportDesc = "This report lists all Built-in and Custom User accounts, and Local and Global Group accounts in a machine."

            Case "Report9"
                strReportDesc = "This report lists all Built-in and Custom User accounts in a machine."

            Case "Report10"
                strReportDesc = "This report lists all Local and Global Group accounts in a machine."

            Case "Report11"
                strReportDesc = "This report lists all Built-in and Custom User accounts that are Disabled or Active."

            Case "Report12"
                strReportDesc = "This report lists all Built-in and Custom User accounts that are locked-out or not locked-out."

            Case "Report13"
                strReportDesc = "This report lists all Built-in and Custom User accounts with their password settings (Password never expires, User must change password at next logon and User cannot change password)."

            ' This ID has three digits. The same spelling appears in GetReportTitles,
            ' GetReportName and the special case in GetCriteriaDescription, so all four must
            ' change together. As the number 114 it falls in category 1.
            Case "Report114"
                strReportDesc = "This report lists the User and Group accounts that belong to a Built-in or Custom Group."

            Case "Report15"
                strReportDesc = "This report lists all User and Group accounts with their Log on rights (Log on locally, Log on as a service and Log on as a batch job)."

            Case "Report16"
                strReportDesc = "This report lists all shares with their Path, maximum uses and comment."

            Case "Report17"
                strReportDesc = "This report lists all shares with their corresponding permissions."

            ' IDs of 300 and above are outside the 201–299 range, so GetReportCategoryIDForReport
            ' places them in category 1 together with the non-permission reports.
            Case "Report301"
                strReportDesc = "This report lists all machines with their currently logged on User account."

            Case "Report302"
                strReportDesc = "This report lists all machines with their shared Printers."

            Case "Report303"
                strReportDesc = "This report lists all machines with their logical drives and their size."

            Case "Report304"
                strReportDesc = "This report lists all scheduled tasks in a machine."

            Case "Report305"
                strReportDesc = "This report lists all installed applications in a machine."

            Case "Report318"
                strReportDesc = "This report lists the privileges assigned for all accounts in a machine."

            ' IDs 211 to 225 lie strictly between 200 and 300, which makes them category 2.
            ' GetCriteriaDescription returns empty text for them because they are not below 200.
            Case "Report222"
                strReportDesc = "This report lists the folder permissions assigned to a specific user/group account."

            Case "Report224"
                strReportDesc = "This report lists the effective permissions assigned to a specific user/group account for a set of folders."

            Case "Report225"
                strReportDesc = "This report lists the effective permissions assigned to a specific user/group account for files available in a set of folders."

            Case "Report211"
                strReportDesc = "This report lists the permissions assigned to a specific folder."

            Case "Report213"
                strReportDesc = "This report lists the permissions (explicit and inherit) assigned to the users for a set of folders."

            Case "Report214"
                strReportDesc = "This report lists the effective permissions for users and groups assigned to set of folders."

            Case "Report215"
                strReportDesc = "This report lists the effective permissions for users and groups assigned to files available in a set of folders."

            Case "Report223"
                strReportDesc = "This report lists the file permissions assigned to a specific user/group account."

            Case "Report212"
                strReportDesc = "This report lists the permissions assigned to files under a specific folder."
            ' An unknown ID gives an empty description rather than raising an error.
            Case Else
                strReportDesc = ""
        End Select

        GetReportDescription = strReportDesc

        End Get
    End Property

#End Region
	
#Region "Report related information routines."

	Public ReadOnly Property GetReportCategories() As String()
		'-----------------------------------------------------------------------------------
		' Purposes      : This property gets the list of report categories
		'
		' Parameters    : None
		'
		' Output/Return : Returns the set of report categories
		'
		' Modified on   : Januaryb 23, 2006 at 2:35 am
		'-----------------------------------------------------------------------------------
		Get

		' Two fixed entries, returned in this order.
		Dim strCategories(1) As String
		strCategories(0) = "Permissions"
        strCategories(1) = "Shares and Resources"

        ' VB6.CopyArray hands the caller a copy of the local array rather than the array itself.
        GetReportCategories = VB6.CopyArray(strCategories)

    End Get
	End Property

	Public ReadOnly Property GetDisplayNameOfReportCategories() As String()
		'-----------------------------------------------------------------------------------
		' Purposes      : This property gets the list of report categories
		'
		' Parameters    : None
		'
		' Output/Return : Returns the display names of the report categories
		'
		' Modified on   : May 30, 2006
		'-----------------------------------------------------------------------------------
		Get

		Dim strCategories(1) As String
		' Each entry has the form "display text;category ID". The number after the semicolon
		' matches the IDs that GetReportCategoryIDForReport returns and that
		' GetReportCategoryNamesForID accepts.
		strCategories(0) = "Domains, Users and Groups and Shares and Resources;1"
		strCategories(1) = "Permissions;2"

		GetDisplayNameOfReportCategories = VB6.CopyArray(strCategories)

	End Get
	End Property

	Public ReadOnly Property GetReportCategoryIDForReport(ByVal strReportID As String) As Short
		'-----------------------------------------------------------------------------------
		' Purposes      : This property returns the corresponding report category ID
		'                 for the given Report ID
		'
		' Parameters    : strReportID --> string --> Report ID
		'
		' Output/Return : Short --> ID of the category to which the report is related to.
		'
		' Modified on   : January 23,2006 at 2.54 am
		'-----------------------------------------------------------------------------------
		Get

        Dim iCategoryID As Short
        iCategoryID = 0
        Dim i As Short
        ' Under Option Strict Off the remaining text is converted to Short implicitly, so
        ' "Report222" becomes 222. A remainder that is not numeric, or is above 32767, makes the
        ' conversion throw.
        i = Replace(strReportID, "Report", "")
        ' Both bounds are strict. 222 gives category 2, while 200, 300, 114 and 301 all give
        ' category 1.
        If i > 200 And i < 300 Then
            iCategoryID = 2
        Else
            iCategoryID = 1
        End If

        GetReportCategoryIDForReport = iCategoryID

    End Get
	End Property

	Public ReadOnly Property GetReportCategoryNamesForID(ByVal iCategoryID As Short) As String()
		'---------------------------------------------------------------------------------
		' Purposes          : Returns the report category names for the report category ids.
		' Notes             : This would be useful when we have to show the list report
		'                   : categories for the Given criteria.
		'
		'
		' Parameters        : iCategoryID --> the report category ID (1 for Domains, Users and Groups
		'                   : and Shares and Resources, 2 for Permissions)
		'
		' Output/Return     : Returns the Report Category names for the category ID.
		'
		' Functions Called  : None
		'
		' Revision History  : This function was written on January 23, 2006 at 1:35 am
		'---------------------------------------------------------------------------------
		Get

		' These counts set the array sizes: three names for category 1 and one for category 2.
		' Each ReDim therefore uses the count minus one as the upper bound.
		Const NUM_OF_DOMAIN_RPTS As Short = 3
		Const NUM_OF_PERM_RPTS As Short = 1

		Dim strReportCategories() As String

		' Only IDs 1 and 2 are handled here.
		Select Case iCategoryID

            Case 1 'Domains,Users and Groups and Shares and Resources
				ReDim strReportCategories(NUM_OF_DOMAIN_RPTS - 1)
				strReportCategories(0) = "Domains"
				strReportCategories(1) = "Users and Groups"
                strReportCategories(2) = "Shares and Resources"
            Case 2 'Permissions
				ReDim strReportCategories(NUM_OF_PERM_RPTS - 1)
				strReportCategories(0) = "Permissions"

		End Select

		GetReportCategoryNamesForID = VB6.CopyArray(strReportCategories)

	End Get
	End Property

	Public ReadOnly Property GetReportTitles() As String()
		'-----------------------------------------------------------------------------------
		' Purposes      : This function returns the report titles related to the
		'                 current Report category.
		'
		' Parameters    : None
		'
		' Output/Return : The set of report titles.
		'
		' Modified on   : January 23, 2006 at 2:02 am
		'-----------------------------------------------------------------------------------
		Get

		Dim strReportTitles() As String

		' The tab name comes from the handler set through GObj_DataHandler, with the "Reports-"
		' prefix removed. For example, "Reports-Permissions" selects the nine permission titles.
		' "Domains1" and "Users and Groups1" carry a trailing 1, while "Shares and Resources" and
		' "Permissions" do not. If no handler was assigned, reading GStr_Tab fails with a null
		' reference.
		Select Case Replace(m_objDataHandler.GStr_Tab, "Reports-", "")
			Case "Domains1"
				' 1 --> Domains
				ReDim strReportTitles(6)
				' Each title has the form "display name;report ID". The display part repeats the
				' text GetReportName returns for that ID, and the part after the semicolon is the
				' ID understood by the other properties.
				strReportTitles(0) = "List of trusted and trusting domains;Report1"
                strReportTitles(1) = "List of machines with their OS and service pack;Report2"
                strReportTitles(2) = "List of Windows Servers;Report3"
				strReportTitles(3) = "List of Domain Controllers;Report4"
				strReportTitles(4) = "List of Application Servers (IIS, Exchange Server, SQL Server etc.);Report5"
                strReportTitles(5) = "List of machines that run TCPIP services (FTP, telnet etc.);Report6"
				strReportTitles(6) = "List of machines that have auditing enabled (or disabled);Report7"

			Case "Users and Groups1"
				' 2 --> Users and Groups
                ReDim strReportTitles(9)
                strReportTitles(0) = "List of Users and Groups;Report8"
                strReportTitles(1) = "List of User accounts;Report9"
                strReportTitles(2) = "List of Local and Global groups;Report10"
                strReportTitles(3) = "List of disabled user accounts;Report11"
                strReportTitles(4) = "List of locked-out user accounts;Report12"
                strReportTitles(5) = "Password settings of all user accounts (Password never expires etc.);Report13"
                strReportTitles(6) = "Members of Local Administrators group;Report114"
                strReportTitles(7) = "Log on rights assigned for all accounts (Log on locally etc.);Report15"
                ' Report301 and Report318 appear under this tab even though their numbers are in
                ' the 300s. The other 300-range IDs known to GetReportName (Report302 to
                ' Report305) appear in none of these title lists.
                strReportTitles(8) = "List of currently logged on users;Report301"
                strReportTitles(9) = "Privileges assigned for all accounts;Report318"

			Case "Shares and Resources"
				' 3 --> Shares and Resources
				ReDim strReportTitles(1)
				strReportTitles(0) = "List of Shares;Report16"
                strReportTitles(1) = "List of Shares with permissions;Report17"

            Case "Permissions"
                'ACL
                ReDim strReportTitles(8)
                ' This array order sets the display order; it does not follow the numeric IDs.
                strReportTitles(0) = "List of permissions for specific users and groups on folders;Report222"
                strReportTitles(1) = "List of permissions for folders;Report211"
                strReportTitles(2) = "List of permissions for specific users and groups on files;Report223"
                strReportTitles(3) = "List of permissions for files;Report212"
                strReportTitles(4) = "List of all permissions for folders (Inherited & Explicit);Report213"
                strReportTitles(5) = "List of effective permissions for users and groups on folders;Report214"
                strReportTitles(6) = "List of effective permissions for users and groups on files;Report215"
                strReportTitles(7) = "List of effective permissions for specific users and groups on folders;Report224"
                strReportTitles(8) = "List of effective permissions for specific users and groups on files;Report225"

		End Select

		GetReportTitles = VB6.CopyArray(strReportTitles)

	End Get
	End Property

	''' <summary>
	''' Like GetReportDescription, this property has no As clause and returns Object.
	''' </summary>
	Public ReadOnly Property GetReportName(ByVal strReportID As String)
		'-----------------------------------------------------------------------------------
		' Purposes      : This function returns the display name of the appropriate report
		'                 for the input report ID
		'
		' Parameters    : strReportID >>> string >>> Report ID
		'
		' Outputs       : strReportName >>> string >>> Display name of the report.
		'
		' Notes         : January 25,2006 at 5.10 pm
		'-----------------------------------------------------------------------------------
		Get

		Dim strReportName As String

		' Uses the same set of IDs as GetReportDescription. Each name equals the title text in
		' GetReportTitles, so renaming a report means editing both places.
		Select Case strReportID
			Case "Report1"
				strReportName = "List of trusted and trusting domains"
            Case "Report2"
                strReportName = "List of machines with their OS and service pack"
            Case "Report3"
                strReportName = "List of Windows Servers"
			Case "Report4"
				strReportName = "List of Domain Controllers"
			Case "Report5"
				strReportName = "List of Application Servers (IIS, Exchange Server, SQL Server etc.)"
            Case "Report6"
                strReportName = "List of machines that run TCPIP services (FTP, telnet etc.)"
			Case "Report7"
                strReportName = "List of machines that have auditing enabled (or disabled)"
            Case "Report8"
                strReportName = "List of Users and Groups"
            Case "Report9"
                strReportName = "List of User accounts"
            Case "Report10"
                strReportName = "List of Local and Global groups"
            Case "Report11"
                strReportName = "List of disabled user accounts"
            Case "Report12"
                strReportName = "List of locked-out user accounts"
            Case "Report13"
                strReportName = "Password settings of all user accounts (Password never expires etc.)"
            Case "Report114"
                strReportName = "Members of Local Administrators group"
            Case "Report15"
                strReportName = "Log on rights assigned for all accounts (Log on locally etc.)"
            Case "Report16"
                strReportName = "List of Shares"
            Case "Report17"
                strReportName = "List of Shares with permissions"
            Case "Report301"
                strReportName = "List of currently logged on users"
            Case "Report302"
                strReportName = "List of printers"
            Case "Report303"
                strReportName = "List of machines with their logical drives and their size"
            Case "Report304"
                strReportName = "List of scheduled tasks"
            Case "Report305"
                strReportName = "List of applications installed in a machine"
            Case "Report318"
                strReportName = "Privileges assigned for all accounts"
            Case "Report222"
                strReportName = "List of permissions for specific users and groups on folders"
            Case "Report211"
                strReportName = "List of permissions for folders"
            Case "Report213"
                strReportName = "List of all permissions for folders (Inherited & Explicit)"
            Case "Report223"
                strReportName = "List of permissions for specific users and groups on files"
            Case "Report212"
                strReportName = "List of permissions for files"
            Case "Report214"
                strReportName = "List of effective permissions for users and groups on folders"
            Case "Report215"
                strReportName = "List of effective permissions for users and groups on files"
            Case "Report224"
                strReportName = "List of effective permissions for specific users and groups on folders"
            Case "Report225"
                strReportName = "List of effective permissions for specific users and groups on files"

            ' An unknown ID yields an empty name.
            Case Else
				strReportName = ""

		End Select

		GetReportName = strReportName

	End Get
	End Property

	''' <summary>
	''' The criteria arrays and blnDefaultCriteria are late-bound Objects. When blnDefaultCriteria
	''' is True, only element 0 of each array is read.
	''' </summary>
	Public ReadOnly Property GetCriteriaDescription(ByVal strReportID As Object, ByVal varCriteria1 As Object, Optional ByVal varCriteria2 As Object = Nothing, Optional ByVal blnDefaultCriteria As Object = True) As String
        '-----------------------------------------------------------------------------------
        ' Purposes      : Gets the Criteria description text
        '
        ' Parameters    : strReportID --> Name of the selected report
        '               : varCriteria1 --> Array of Values for the first column
        '               : varCriteria2 --> Array of Values for the second column
        '               : blnDefaultCriteria --> True when varCriteria are Nothing, or they contain
        '                                        done
        '
        ' Output/Return : Returns the criteria description text
        '
        ' Notes         : Revised on September 01, 2005 at 4.00 pm
        '-----------------------------------------------------------------------------------
        Get

        Dim strCriteria As String = "" 'Current criteria text
        Dim strCriteima1 As String 'Name of Criteria 1
        Dim strCriteima2 As String 'Name of Criteria 2
        Dim strCriteimaValue As String 'Criteria values
        Dim strColumnOper As String 'Column operator
        Dim numCriteria1 As Short, UBound1 As Short
        Dim numCriteria2 As Short, UBound2 As Short
        Dim numReportID As Short


        ' The same implicit Short conversion as in GetReportCategoryIDForReport. Any number of 200
        ' or more, which covers the permission and 300-range reports, skips the whole block and
        ' returns an empty string.
        numReportID = Replace(strReportID, "Report", "")

        If numReportID < 200 Then
            ' With default criteria both upper bounds stay 0. Only element 0 of varCriteria1, and
            ' of varCriteria2 if one is given, is described, whatever the array length.
            If blnDefaultCriteria Then
                UBound1 = 0
                UBound2 = 0
            Else
                ' Otherwise the bounds follow the arrays. An array passed as Nothing leaves its
                ' bound at 0.
                If Not IsNothing(varCriteria1) Then UBound1 = UBound(varCriteria1)
                If Not IsNothing(varCriteria2) Then UBound2 = UBound(varCriteria2)
            End If

            ' Report1 uses the fixed caption "Domains:", and every other report takes its caption
            ' from GetCriteria1Caption.
            If strReportID = "Report1" Then
                strCriteima1 = "Domains:"
            Else
                strCriteima1 = GetCriteria1Caption()
            End If

            ' Drops the last character of the caption, so "Domains:" becomes "Domains".
            strCriteima1 = Left(strCriteima1, Len(strCriteima1) - 1)
            strCriteria = strCriteria & "("

            ' Report2 joins its values with AND, and every other report joins them with OR.
            If strReportID <> "Report2" Then
                strColumnOper = " OR"
            Else
                strColumnOper = " AND"
            End If

            ' Example: Report1 with values A and B, not default. The loop produces "( Domains = qA
            ' OR Domains = qB OR", where qA and qB are the values after mGlob.Quotes.
            For numCriteria1 = 0 To UBound1
                strCriteria = strCriteria & " " _
                                & strCriteima1 & " = " & mGlob.Quotes(varCriteria1(numCriteria1)) & strColumnOper
            Next numCriteria1

            ' Cuts the trailing operator by its own length (3 characters for " OR", 4 for " AND")
            ' and closes the bracket. The example above becomes "( Domains = qA OR Domains = qB
            ' )".
            strCriteria = Left(strCriteria, Len(strCriteria) - Len(strColumnOper)) & " )"
            ' The second group is appended with AND whenever a second array was passed, even when
            ' blnDefaultCriteria is True.
            If Not IsNothing(varCriteria2) Then
                strCriteima2 = GetCriteria2Caption()
                strCriteima2 = Left(strCriteima2, Len(strCriteima2) - 1)
                strCriteria = strCriteria & " AND ("
                ' For Report114, Mid(value, 3) removes the first two characters of each value
                ' before quoting, so "xyABC" is shown as ABC.
                If strReportID <> "Report114" Then
                    For numCriteria2 = 0 To UBound2
                        strCriteria = strCriteria & " " _
                                        & strCriteima2 & " = " & mGlob.Quotes(varCriteria2(numCriteria2)) _
                                        & " OR"
                    Next numCriteria2
                Else
                    For numCriteria2 = 0 To UBound2
                        strCriteria = strCriteria & " " _
                                        & strCriteima2 & " = " & mGlob.Quotes(Mid(varCriteria2(numCriteria2), 3)) _
                                        & " OR"
                    Next numCriteria2

                End If

                ' Removes the two characters of the final "OR", keeping the space before it, and
                ' then closes the group.
                strCriteria = Left(strCriteria, Len(strCriteria) - 2) & " )"
            End If
        End If

        GetCriteriaDescription = strCriteria

    End Get
	End Property

    '-201308M-Revamp 1.6.3.0 292 - New report added
    Private Function GetUNCFolderPathNameSQLCondition(ByVal strUNCPath As String, Optional ByVal strColumn As String = "[Folder Path]") As String

        Dim strCriteria As String
        On Error GoTo FillbyDescErr
        ' Starts as Nothing, so an empty path yields Nothing rather than an empty condition.
        strCriteria = Nothing
        ' mGlob.ISEmpty decides whether a path was given. A LIKE condition is built only when it
        ' was.
        If (Not mGlob.ISEmpty(strUNCPath)) Then
            ' Search reports always match on [Folder/File Path] and ignore strColumn. Other
            ' reports use strColumn, which defaults to [Folder Path]. IsSearchReport must
            ' therefore be set before this function is called.
            If IsSearchReport = False Then
                ' Wildcards on both sides make this a "contains" match. For example, "\\srv\data"
                ' gives an opening bracket, then [Folder Path] like, then the quoted
                ' "%\\srv\data%", then a closing bracket.
                strCriteria = "(" + strColumn & " like " &
                mGlob.Quotes("%" + strUNCPath + "%") + ")"
            Else
                strCriteria = "([Folder/File Path] like " &
                mGlob.Quotes("%" + strUNCPath + "%") + ")"
            End If
        End If

' Both the normal path and the error path end here, so On Error GoTo 0 always clears the handler
' before the function returns.
FILLBYDESCEXIT:
        On Error GoTo 0
        GetUNCFolderPathNameSQLCondition = strCriteria
        Exit Function

FillbyDescErr:
        ' The error is logged with the class and function names. The result is reset to Nothing so
        ' that no partial condition is returned.
        NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "Reports", "GetUNCFolderPathNameSQLCondition")
        strCriteria = Nothing
        ' Resuming at the exit label returns through the common exit path instead of falling back
        ' into the failed statement.
        Resume FILLBYDESCEXIT
    End Function

    ''' <summary>
    ''' Write-only and late-bound: under Option Strict Off the Object is converted to DataHandler on
    ''' assignment, so a value of any other type fails here. GetReportTitles needs this to be set
    ''' first.
    ''' </summary>
    Public WriteOnly Property GObj_DataHandler() As Object
        Set(ByVal Value As Object)
            m_objDataHandler = Value
        End Set
    End Property

    ''' <summary>
    ''' Plain storage: the getter and setter only read and write the backing field.
    ''' </summary>
    Public Property PermissionsReportStatusWindowHandle() As Integer
        Get
            PermissionsReportStatusWindowHandle = m_PermissionsReportStatusWindowHandle
        End Get
        Set(ByVal Value As Integer)
            m_PermissionsReportStatusWindowHandle = Value
        End Set
    End Property

    Public Property PermissionsReportFolderNameWindowHandle() As Integer
        Get
            PermissionsReportFolderNameWindowHandle = m_PermissionsReportFolderNameWindowHandle
        End Get
        Set(ByVal Value As Integer)
            m_PermissionsReportFolderNameWindowHandle = Value
        End Set
    End Property

    ''' <summary>
    ''' Holds a RichTextBox reference owned by the caller. Only the reference is stored; its text is
    ''' never copied.
    ''' </summary>
    Public Property PermissionReportFolderTexbox() As System.Windows.Forms.RichTextBox
        Get
            PermissionReportFolderTexbox = m_PermissionReportFolderTexbox
        End Get
        Set(ByVal Value As System.Windows.Forms.RichTextBox)
            m_PermissionReportFolderTexbox = Value
        End Set
    End Property

    Public Property PermissionReportFolderProcessingTexbox() As System.Windows.Forms.RichTextBox
        Get
            PermissionReportFolderProcessingTexbox = m_PermissionReportFolderProcessingTexbox
        End Get
        Set(ByVal Value As System.Windows.Forms.RichTextBox)
            m_PermissionReportFolderProcessingTexbox = Value
        End Set
    End Property

    ''' <summary>
    ''' The _PowerExport pair uses plain TextBox controls and is kept apart from the RichTextBox
    ''' pair above.
    ''' </summary>
    Public Property PermissionReportFolderTexbox_PowerExport() As System.Windows.Forms.TextBox
        Get
            PermissionReportFolderTexbox_PowerExport = m_PermissionReportFolderTexbox_PowerExport
        End Get
        Set(ByVal Value As System.Windows.Forms.TextBox)
            m_PermissionReportFolderTexbox_PowerExport = Value
        End Set
    End Property

    Public Property PermissionReportFolderProcessingTexbox_PowerExport() As System.Windows.Forms.TextBox
        Get
            PermissionReportFolderProcessingTexbox_PowerExport = m_PermissionReportFolderProcessingTexbox_PowerExport
        End Get
        Set(ByVal Value As System.Windows.Forms.TextBox)
            m_PermissionReportFolderProcessingTexbox_PowerExport = Value
        End Set
    End Property

    Public Property PermissionsReportCancelWindowHandle() As Integer
        Get
            PermissionsReportCancelWindowHandle = m_PermissionsReportCancelWindowHandle
        End Get
        Set(ByVal Value As Integer)
            m_PermissionsReportCancelWindowHandle = Value
        End Set
    End Property

    ''' <summary>
    ''' This is a TextBox reference, not a handle. It sits alongside
    ''' PermissionsReportCancelWindowHandle, which holds an Integer.
    ''' </summary>
    Public Property PermissionReportCancel() As System.Windows.Forms.TextBox
        Get
            PermissionReportCancel = m_PermissionReportCancel
        End Get
        Set(ByVal Value As System.Windows.Forms.TextBox)
            m_PermissionReportCancel = Value
        End Set
    End Property

    ''' <summary>
    ''' Stores and returns the String form of the handle without conversion.
    ''' </summary>
    Public Property CurrentWindowHandle() As String
        Get
            CurrentWindowHandle = m_CurrentWindowHandle
        End Get
        Set(ByVal Value As String)
            m_CurrentWindowHandle = Value
        End Set
    End Property

    ''' <summary>
    ''' Write-only: under Option Strict Off the Object is converted to ConnectionManager on
    ''' assignment, so an unrelated type fails at this point.
    ''' </summary>
    Public WriteOnly Property ConnectionMGRObject() As Object
        Set(ByVal Value As Object)
            m_objConnectionManager = Value
        End Set
    End Property

    '-201308M-Revamp 1.6.4.0 428 - The string list for the new filter option for the search report must be stored.
    Dim m_SearchStartStringlist As List(Of String) 'The string list variable is to store the start string value for the new filter option
    ''' <summary>
    ''' The field has no initial list and stays Nothing until assigned, so readers need to allow for
    ''' Nothing.
    ''' </summary>
    Public Property SearchStartStringlist() As List(Of String)
        Get
            Return m_SearchStartStringlist
        End Get
        Set(value As List(Of String))
            m_SearchStartStringlist = value
        End Set
    End Property
    'The string list variable is to store the end string value for the new filter option
    Dim m_SearchEndStringlist As List(Of String)
    ''' <summary>
    ''' Set independently of SearchStartStringlist; nothing here checks that the two lists have the
    ''' same length.
    ''' </summary>
    Public Property SearchEndStringlist() As List(Of String)
        Get
            Return m_SearchEndStringlist
        End Get
        Set(value As List(Of String))
            m_SearchEndStringlist = value
        End Set
    End Property
    Dim _ValidatorInfo As NTFSSecurityManagementSuiteCommon.ValidatorStreamInfo
    ''' <summary>
    ''' Stores the validator stream info object by reference and returns the same object.
    ''' </summary>
    Public Property ValidatorInfo() As NTFSSecurityManagementSuiteCommon.ValidatorStreamInfo
        Get
            ValidatorInfo = _ValidatorInfo
        End Get
        Set(ByVal Value As NTFSSecurityManagementSuiteCommon.ValidatorStreamInfo)
            _ValidatorInfo = Value
        End Set
    End Property
    Private m_AuditReportInfoSelection As NTFSSecurityManagementSuiteCommon.AuditInfoSelection
    ''' <summary>
    ''' Stores the audit selection exactly as given; no member of this class reads it.
    ''' </summary>
    Public Property AuditReportInfoSelection() As NTFSSecurityManagementSuiteCommon.AuditInfoSelection
        Get
            AuditReportInfoSelection = Me.m_AuditReportInfoSelection
        End Get
        Set(ByVal Value As NTFSSecurityManagementSuiteCommon.AuditInfoSelection)
            Me.m_AuditReportInfoSelection = Value
        End Set
    End Property

    ''' <summary>
    ''' Boolean fields start as False, so each option stays off until a caller sets it.
    ''' </summary>
    Dim m_IsBasic As Boolean
    Public Property IsBasic() As Boolean
        Get
            IsBasic = m_IsBasic
        End Get
        Set(ByVal Value As Boolean)
            m_IsBasic = Value
        End Set
    End Property
    Dim m_IncludeSID As Boolean
    ''' <summary>
    ''' A plain flag with no side effects on set.
    ''' </summary>
    Public Property IncludeSID() As Boolean
        Get
            IncludeSID = m_IncludeSID
        End Get
        Set(ByVal Value As Boolean)
            m_IncludeSID = Value
        End Set
    End Property

    Dim m_IncludeMembership As Boolean
    Public Property IncludeMembership() As Boolean
        Get
            IncludeMembership = m_IncludeMembership
        End Get
        Set(ByVal Value As Boolean)
            m_IncludeMembership = Value
        End Set
    End Property
    Dim m_InheritanceMode As Integer
    ''' <summary>
    ''' InheritanceMode is a plain Integer, and no range is checked when it is set.
    ''' </summary>
    Public Property InheritanceMode() As Integer
        Get
            InheritanceMode = m_InheritanceMode
        End Get
        Set(ByVal Value As Integer)
            m_InheritanceMode = Value
        End Set
    End Property
    ''' <summary>The permission text that a search shown as explicit only (InheritanceMode 2) leaves out of [Permissions] (SelectClause).</summary>
    Public Property ADCriteria() As String
    ''' <summary>
    ''' ExactPermissions starts as False, like the other flags.
    ''' </summary>
    Dim m_ExactPermissions As Boolean
    Public Property ExactPermissions() As Boolean
        Get
            ExactPermissions = m_ExactPermissions
        End Get
        Set(ByVal Value As Boolean)
            m_ExactPermissions = Value
        End Set
    End Property

    Dim m_IncludeFiles As Boolean
    Public Property IncludeFiles() As Boolean
        Get
            IncludeFiles = m_IncludeFiles
        End Get
        Set(ByVal Value As Boolean)
            m_IncludeFiles = Value
        End Set
    End Property

    ''' <summary>
    ''' Backing field for EnumMode, which is exposed further down next to the connection settings.
    ''' </summary>
    Dim m_EnumMode As Integer

    Dim m_IsAuditReport As Boolean
    Public Property IsAuditReport() As Boolean
        Get
            IsAuditReport = m_IsAuditReport
        End Get
        Set(ByVal Value As Boolean)
            m_IsAuditReport = Value
        End Set
    End Property

    Dim m_IsSearchReport As Boolean
    ''' <summary>
    ''' GetUNCFolderPathNameSQLCondition reads this to choose the path column, so it must be set
    ''' before that call.
    ''' </summary>
    Public Property IsSearchReport() As Boolean
        Get
            IsSearchReport = m_IsSearchReport
        End Get
        Set(ByVal Value As Boolean)
            m_IsSearchReport = Value
        End Set
    End Property

    Dim m_ReportName As String
    ''' <summary>
    ''' Stored as given. It is separate from GetReportName, which neither reads nor writes it.
    ''' </summary>
    Public Property ReportName() As String
        Get
            ReportName = m_ReportName
        End Get
        Set(ByVal Value As String)
            m_ReportName = Value
        End Set
    End Property

    Dim m_SelectedAceTypes As List(Of String)
    ''' <summary>
    ''' The list settings start as Nothing. Assigning one shares the caller's list, so later changes
    ''' made through the caller's reference are visible here.
    ''' </summary>
    Public Property SelectedAceTypes() As List(Of String)
        Get
            SelectedAceTypes = m_SelectedAceTypes
        End Get
        Set(ByVal Value As List(Of String))
            m_SelectedAceTypes = Value
        End Set
    End Property

    Dim m_BasicPermissions As List(Of String)
    ''' <summary>
    ''' The basic, common and advanced permission lists are three independent settings, each stored
    ''' by reference.
    ''' </summary>
    Public Property BasicPermissions() As List(Of String)
        Get
            BasicPermissions = m_BasicPermissions
        End Get
        Set(ByVal Value As List(Of String))
            m_BasicPermissions = Value
        End Set
    End Property

    Dim m_CommonPermissions As List(Of String)
    Public Property CommonPermissions() As List(Of String)
        Get
            CommonPermissions = m_CommonPermissions
        End Get
        Set(ByVal Value As List(Of String))
            m_CommonPermissions = Value
        End Set
    End Property

    Dim m_AdvancedPermissions As List(Of String)
    Public Property AdvancedPermissions() As List(Of String)
        Get
            AdvancedPermissions = m_AdvancedPermissions
        End Get
        Set(ByVal Value As List(Of String))
            m_AdvancedPermissions = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns and sets the m_EnumMode field declared earlier, with no validation.
    ''' </summary>
    Public Property EnumMode() As Integer
        Get
            EnumMode = m_EnumMode
        End Get
        Set(ByVal Value As Integer)
            m_EnumMode = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored and returned as a plain string, with no check on set.
    ''' </summary>
    Public Property ConnectAsUserName() As String
        Get
            ConnectAsUserName = m_strConnectAsUserName
        End Get
        Set(ByVal Value As String)
            m_strConnectAsUserName = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored and returned exactly as given, with no transformation.
    ''' </summary>
    Public Property ConnectAsUserPassword() As String
        Get
            ConnectAsUserPassword = m_strConnectAsUserPassword
        End Get
        Set(ByVal Value As String)
            m_strConnectAsUserPassword = Value
        End Set
    End Property

    Dim m_strUNCPath As String
    ''' <summary>
    ''' Stores the path without validation. GetUNCFolderPathNameSQLCondition takes its path as a
    ''' parameter and does not read this field.
    ''' </summary>
    Public Sub PutUNCFolderPathName(ByVal strPath As String)
        m_strUNCPath = strPath
    End Sub

#End Region

End Class
