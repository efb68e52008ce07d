' Turns an SDDL security descriptor string into readable text. Parse cuts the string at each colon
' into tagged segments such as owner, group, DACL and SACL, and hands each one to doParse;
' DACParse does the same for a capped number of segments and collects docustomparse output in a
' list. Both parsers split a segment into ACEs at '(' and into fields at ';'. They then name the
' type, flags, rights and trustee from shared lookup tables that LoadMappings fills on first use.
' Hex rights masks are decoded group by group in AccessMaskOrder, and checkselectedRightsexist
' drops any right that a broader entry already covers. Failures in DACParse are appended to a log
' file through WriteToLog, InitLog and CurrentPath.
Imports System.Security.AccessControl
Imports System.Security.Principal

Partial Public Class BuiltinReports
#Region "My Code"
#Region "Classes"
    Partial Friend Class SddlParser

        ''' <summary>
        ''' Folder that CurrentPath puts in front of the log file name; it belongs to each instance,
        ''' unlike the shared lookup tables below.
        ''' </summary>
        Dim mstrLogFolder As String
        ''' <summary>
        ''' Shared by every instance and filled once. doParse, docustomparse and
        ''' checkselectedRightsexist read the tables without checking them, so they depend on Parse
        ''' or DACParse having loaded them first.
        ''' </summary>
        Private Shared AceTypeNames As Dictionary(Of String, String)
        Private Shared AceFlagNames As Dictionary(Of String, String)
        Private Shared AceRightNames As Dictionary(Of String, String)
        ''' <summary>
        ''' Keys are hex digits without a 0x prefix, in the form Convert.ToInt32(ruleval, 16) reads
        ''' them in the decode loops.
        ''' </summary>
        Private Shared AccessMaskNames As Dictionary(Of String, String)
        ''' <summary>
        ''' Sets the order in which mask bit groups are tested against an ACE's rights value;
        ''' AccessMaskNames gives each group its display name.
        ''' </summary>
        Private Shared AccessMaskOrder As List(Of String)
        ''' <summary>
        ''' Two-letter trustee aliases; a trustee field not found here is tried as a SID string
        ''' instead.
        ''' </summary>
        Private Shared TrusteeNames As Dictionary(Of String, String)

        ''' <summary>
        ''' Codes repeat between tables with different meanings (AU is both a type and a trustee, FA
        ''' both a flag and a right), so each field must be looked up only in its own table.
        ''' The tables are made here, and the callers run this only while AceTypeNames is Nothing.
        ''' </summary>
        Private Shared Sub LoadMappings()
            ' Each table is replaced by a new instance before it is filled, and Dictionary.Add
            ' throws on a duplicate key, so every key within one table must stay distinct.
            AceTypeNames = New Dictionary(Of String, String)
            AceFlagNames = New Dictionary(Of String, String)
            AceRightNames = New Dictionary(Of String, String)
            AccessMaskNames = New Dictionary(Of String, String)
            AccessMaskOrder = New List(Of String)
            TrusteeNames = New Dictionary(Of String, String)
            AceTypeNames.Add("A", "Access Allowed")
            AceTypeNames.Add("D", "Access Denied")
            AceTypeNames.Add("OA", "Object Access Allowed")
            AceTypeNames.Add("OD", "Object Access Denied")
            AceTypeNames.Add("AU", "System Audit")
            AceTypeNames.Add("AL", "System Alarm")
            AceTypeNames.Add("OU", "Object System Audit")
            AceTypeNames.Add("OL", "Object System Alarm")
            AceTypeNames.Add("SP", "Central Policy ID")
            AceTypeNames.Add("XA", "Access Allowed Callback")
            AceTypeNames.Add("XD", "Access Denied Callback")
            AceTypeNames.Add("XU", "Audit Callback")
            AceTypeNames.Add("ZA", "Access Allowed Object Callback")
            ' Flag lookups match the whole flags field, so only a field made of exactly one of
            ' these codes gets a name; a combined field such as OICI matches nothing and prints no
            ' Inheritance text.
            AceFlagNames.Add("CI", "Container Inherit")
            AceFlagNames.Add("OI", "Object Inherit")
            AceFlagNames.Add("NP", "No Propogate")
            AceFlagNames.Add("IO", "Inheritance Only")
            AceFlagNames.Add("ID", "Inherited")
            AceFlagNames.Add("SA", "Successful Access Audit")
            AceFlagNames.Add("FA", "Failed Access Audit")
            ' Order matters here. The composite masks (Full Control, Modify, ReadAndExecute, Read,
            ' Write) come before the single bits, because checkselectedRightsexist only drops a
            ' right when a composite that covers it is already in the list. Each string here must
            ' also be a key in AccessMaskNames.
            AccessMaskOrder.Add("1F01FF")
            AccessMaskOrder.Add("301BF")
            AccessMaskOrder.Add("200A9")
            AccessMaskOrder.Add("20089")
            AccessMaskOrder.Add("116")
            AccessMaskOrder.Add("1")
            AccessMaskOrder.Add("80")
            AccessMaskOrder.Add("8")
            AccessMaskOrder.Add("20")
            AccessMaskOrder.Add("2")
            AccessMaskOrder.Add("4")
            AccessMaskOrder.Add("100")
            AccessMaskOrder.Add("10")
            AccessMaskOrder.Add("40")
            AccessMaskOrder.Add("10000")
            AccessMaskOrder.Add("20000")
            AccessMaskOrder.Add("40000")
            AccessMaskOrder.Add("80000")
            ' READ and WRITE are named constants declared elsewhere in BuiltinReports;
            ' checkselectedRightsexist compares against the same constants, so the names stay in
            ' step.
            AccessMaskNames.Add("1F01FF", "Full Control")
            AccessMaskNames.Add("301BF", "Modify")
            AccessMaskNames.Add("200A9", "ReadAndExecute")
            AccessMaskNames.Add("20089", READ)
            AccessMaskNames.Add("116", WRITE)
            AccessMaskNames.Add("1", "List Folder / Read Data")
            AccessMaskNames.Add("80", "Read Attributes")
            AccessMaskNames.Add("8", "Read Extended Attributes")
            AccessMaskNames.Add("20", "Traverse Folder / Execute File")
            AccessMaskNames.Add("2", "Create Files / Write Data")
            AccessMaskNames.Add("4", "Create Folders / Append Data")
            AccessMaskNames.Add("100", "Write Attributes")
            AccessMaskNames.Add("10", "Write Extended Attributes")
            AccessMaskNames.Add("40", "Delete Subfolders and Files")
            AccessMaskNames.Add("10000", "Delete")
            AccessMaskNames.Add("20000", "Read Permissions")
            AccessMaskNames.Add("40000", "Change Permissions")
            AccessMaskNames.Add("80000", "Take Ownership")
            ' Looked up two characters at a time by the string branch of both parsers, so a field
            ' such as GRGW gives Generic Read (Read) followed by Generic Write (Write).
            AceRightNames.Add("GA", "Generic All (Full Control)")
            AceRightNames.Add("GR", "Generic Read (Read)")
            AceRightNames.Add("GW", "Generic Write (Write)")
            AceRightNames.Add("GX", "Generic Execute (Read and Execute)")
            AceRightNames.Add("RC", "Read Permissions")
            AceRightNames.Add("SD", "Delete")
            AceRightNames.Add("WD", "Modify Permissions")
            AceRightNames.Add("WO", "Modify Owner")
            AceRightNames.Add("RP", "Read All Properties")
            AceRightNames.Add("WP", "Write All Properties")
            AceRightNames.Add("CC", "Create All Child Objects")
            AceRightNames.Add("DC", "Delete All Child Objects")
            AceRightNames.Add("LC", "List Contents")
            AceRightNames.Add("SW", "All Validated Writes")
            AceRightNames.Add("LO", "List Object")
            AceRightNames.Add("DT", "Delete Subtree")
            AceRightNames.Add("CR", "All Extended Rights")
            AceRightNames.Add("FA", "File All Access (Full Control)")
            AceRightNames.Add("FR", "File Generic Read (Read)")
            AceRightNames.Add("FW", "File Generic Write (Write)")
            AceRightNames.Add("FX", "File Generic Execute (Read and Execute)")
            AceRightNames.Add("KA", "Key All Access")
            AceRightNames.Add("KR", "Key Read")
            AceRightNames.Add("KW", "Key Write")
            AceRightNames.Add("KX", "Key Execute")
            ' Only field index 5 of each ACE is looked up here, so codes shared with the other
            ' tables never collide.
            TrusteeNames.Add("AO", "Account Operators")
            TrusteeNames.Add("RU", "Alias to allow previous Windows 2000")
            TrusteeNames.Add("AN", "Anonymous Logon")
            TrusteeNames.Add("AU", "Authenticated Users")
            TrusteeNames.Add("BA", "Built-in Administrators")
            TrusteeNames.Add("BG", "Built in Guests")
            TrusteeNames.Add("BO", "Backup Operators")
            TrusteeNames.Add("BU", "Built-in Users")
            TrusteeNames.Add("CA", "Certificate Server Administrators")
            TrusteeNames.Add("CG", "Creator Group")
            TrusteeNames.Add("CO", "Creator Owner")
            TrusteeNames.Add("DA", "Domain Administrators")
            TrusteeNames.Add("DC", "Domain Computers")
            TrusteeNames.Add("DD", "Domain Controllers")
            TrusteeNames.Add("DG", "Domain Guests")
            TrusteeNames.Add("DU", "Domain Users")
            TrusteeNames.Add("EA", "Enterprise Administrators")
            TrusteeNames.Add("ED", "Enterprise Domain Controllers")
            TrusteeNames.Add("WD", "Everyone")
            TrusteeNames.Add("PA", "Group Policy Administrators")
            TrusteeNames.Add("IU", "Interactively logged-on user")
            TrusteeNames.Add("LA", "Local Administrator")
            TrusteeNames.Add("LG", "Local Guest")
            TrusteeNames.Add("LS", "Local Service Account")
            TrusteeNames.Add("SY", "Local System")
            TrusteeNames.Add("NU", "Network Logon User")
            TrusteeNames.Add("NO", "Network Configuration Operators")
            TrusteeNames.Add("NS", "Network Service Account")
            TrusteeNames.Add("PO", "Printer Operators")
            TrusteeNames.Add("PS", "Self")
            TrusteeNames.Add("PU", "Power Users")
            TrusteeNames.Add("RS", "RAS Servers group")
            TrusteeNames.Add("RD", "Terminal Server Users")
            TrusteeNames.Add("RE", "Replicator")
            TrusteeNames.Add("RC", "Restricted Code")
            TrusteeNames.Add("SA", "Schema Administrators")
            TrusteeNames.Add("SO", "Server Operators")
            TrusteeNames.Add("SU", "Service Logon User")
        End Sub

        ''' <summary>
        ''' Returns True when temprightslist should be added, that is, when none of the broader
        ''' entries that cover it is already in lstRights; a name with no case returns False. Every
        ''' case checks Full Control. Decoding 0x1F01FF therefore adds Full Control first to the
        ''' empty list, then rejects Modify and every single bit, leaving only Full Control.
        ''' </summary>
        Function checkselectedRightsexist(temprightslist As String, lstRights As List(Of String)) As Boolean
            Select Case temprightslist
                ' Full Control is refused only when it is already present, which keeps it from
                ' being listed twice.
                Case "Full Control"
                    If lstRights.Contains("Full Control") = False Then
                        Return True
                    End If
                Case "Modify"
                    If lstRights.Contains("Full Control") = False Then
                        Return True
                    End If
                Case "ReadAndExecute"
                    If Not (lstRights.Contains("Full Control") Or lstRights.Contains("Modify")) Then
                        Return True
                    End If
                ' READ yields to ReadAndExecute as well as to the two broader composites, while
                ' WRITE in the next case yields only to Full Control and Modify.
                Case READ
                    If Not (lstRights.Contains("Full Control") Or lstRights.Contains("Modify") Or lstRights.Contains("ReadAndExecute")) Then
                        Return True
                    End If
                Case WRITE
                    If Not (lstRights.Contains("Full Control") Or lstRights.Contains("Modify")) Then
                        Return True
                    End If
                Case "Traverse Folder / Execute File"
                    If Not (lstRights.Contains("Full Control") Or lstRights.Contains("Modify") Or lstRights.Contains("ReadAndExecute")) Then
                        Return True
                    End If
                Case "List Folder / Read Data"
                    If Not (lstRights.Contains("Full Control") Or lstRights.Contains("Modify") Or lstRights.Contains("ReadAndExecute") Or lstRights.Contains(READ)) Then
                        Return True
                    End If
                Case "Read Attributes"
                    If Not (lstRights.Contains("Full Control") Or lstRights.Contains("Modify") Or lstRights.Contains("ReadAndExecute") Or lstRights.Contains(READ)) Then
                        Return True
                    End If
                Case "Read Extended Attributes"
                    If Not (lstRights.Contains("Full Control") Or lstRights.Contains("Modify") Or lstRights.Contains("ReadAndExecute") Or lstRights.Contains(READ)) Then
                        Return True
                    End If
                Case "Create Files / Write Data"
                    If Not (lstRights.Contains("Full Control") Or lstRights.Contains("Modify") Or lstRights.Contains(WRITE)) Then
                        Return True
                    End If
                Case "Create Folders / Append Data"
                    If Not (lstRights.Contains("Full Control") Or lstRights.Contains("Modify") Or lstRights.Contains(WRITE)) Then
                        Return True
                    End If
                Case "Write Attributes"
                    If Not (lstRights.Contains("Full Control") Or lstRights.Contains("Modify") Or lstRights.Contains(WRITE)) Then
                        Return True
                    End If
                Case "Write Extended Attributes"
                    If Not (lstRights.Contains("Full Control") Or lstRights.Contains("Modify") Or lstRights.Contains(WRITE)) Then
                        Return True
                    End If
                ' Delete Subfolders and Files, Change Permissions and Take Ownership are covered
                ' only by Full Control. A mask that matches Modify and also carries one of these
                ' bits lists that right separately.
                Case "Delete Subfolders and Files"
                    If Not (lstRights.Contains("Full Control")) Then
                        Return True
                    End If
                Case "Delete"
                    If Not (lstRights.Contains("Full Control") Or lstRights.Contains("Modify")) Then
                        Return True
                    End If
                ' Read Permissions is dropped under READ or under any broader read composite.
                Case "Read Permissions"
                    If Not (lstRights.Contains("Full Control") Or lstRights.Contains("Modify") Or lstRights.Contains("ReadAndExecute") Or lstRights.Contains(READ)) Then
                        Return True
                    End If
                Case "Change Permissions"
                    If Not (lstRights.Contains("Full Control")) Then
                        Return True
                    End If
                Case "Take Ownership"
                    If Not (lstRights.Contains("Full Control")) Then
                        Return True
                    End If
            End Select
            ' Reached when a covering entry is present or when the name has no case.
            Return False
        End Function

        ''' <summary>
        ''' Formats one DACL or SACL segment: a heading, then for each ACE a counter line and
        ''' indented Type, Inheritance, Permissions and Trustee lines. Seperator ends each line and
        ''' Seperator2 indents it. A segment starting with any other letter, such as the O: and G:
        ''' slices Parse passes in, returns an empty string.
        ''' </summary>
        Function doParse(subSDDL As String, Seperator As String, Seperator2 As String) As String
            Dim outputString As String = ""
            Dim aclType As Char = subSDDL.ToCharArray()(0)
            Dim rightslist As New List(Of String)

            If aclType = "D" OrElse aclType = "S" Then

                If aclType = "D" Then
                    outputString = outputString + "DACL" & Seperator
                Else
                    outputString = outputString + "SACL" & Seperator
                End If

                ' Element 0 holds the D: or S: prefix and any ACL flags before the first ACE, so
                ' counting starts at 1 and the total equals the number of '(' characters.
                Dim AceParts As String() = subSDDL.Split("("c)
                Dim i As Integer
                For i = 1 To AceParts.Length() - 1
                    outputString = outputString + "# " & i.ToString() & " of " & (AceParts.Length() - 1).ToString + Seperator
                    ' ACE fields run type;flags;rights;object GUID;inherited object GUID;trustee,
                    ' so fields 0, 1, 2 and 5 are read and fields 3 and 4 are ignored.
                    Dim parts As String() = AceParts(i).TrimEnd(")").Split(";")
                    Dim val As String = ""
                    Dim j As Integer

                    'ACE Type

                    If (AceTypeNames.ContainsKey(parts(0))) Then
                        ' An unknown type code writes no Type line at all, rather than the raw
                        ' code.
                        outputString = outputString & Seperator2 & "Type: " & AceTypeNames.Item(parts(0)) & Seperator
                    End If

                    If (AceFlagNames.ContainsKey(parts(1))) Then
                        outputString = outputString & Seperator2 & "Inheritance: " & AceFlagNames.Item(parts(1)) & Seperator
                    End If

                    ' A field without a "0x" prefix holds two-letter rights such as FA or FRFX,
                    ' read in pairs by the Step 2 loop.
                    If (parts(2).Length() = 2) OrElse Not parts(2).StartsWith("0x", StringComparison.OrdinalIgnoreCase) Then
                        ' Example: FA gives one pass at j = 0 and writes Permissions: File All
                        ' Access (Full Control); an empty field runs no pass and writes no
                        ' Permissions text.
                        For j = 0 To parts(2).Length() - 1 Step 2

                            val = parts(2).Substring(j, 2)
                            If (AceRightNames.ContainsKey(val)) Then
                                If j = 0 Then
                                    outputString = outputString & Seperator2 & "Permissions: " & AceRightNames.Item(val)
                                Else
                                    outputString = outputString & "|" & AceRightNames.Item(val)
                                End If

                            End If

                        Next
                    ElseIf (parts(2).Length() > 2) Then
                        ' rightslist is shared by all ACEs in the segment, so it must be emptied
                        ' before each hex mask is decoded.
                        rightslist.Clear()
                        Dim fileRight1 As String = parts(2).Substring(0, parts(2).Length())
                        ' A rights field starting with "0x" is read as base 16, and a value that
                        ' isn't hex after it makes Convert.ToInt32 throw out of this method.
                        Dim permissionno As Integer = Convert.ToInt32(fileRight1, 16)
                        Dim finalright As String = ""
                        For Each ruleval As String In AccessMaskOrder
                            Dim rule As Integer = Convert.ToInt32(ruleval, 16)
                            ' A rule counts only when all of its bits are set. For 0x1200A9,
                            ' ReadAndExecute (0x200A9) matches and is added. READ, the single read
                            ' bits and Read Permissions also match but are refused by
                            ' checkselectedRightsexist, and Full Control and Modify fail the test.
                            ' Set bits that no rule fully covers add nothing.
                            If ((permissionno And rule) = rule) Then
                                If AccessMaskNames.ContainsKey(ruleval) Then
                                    ' The first matching name goes in unchecked, since an empty
                                    ' list covers nothing; every later name must pass
                                    ' checkselectedRightsexist.
                                    If rightslist.Count <> 0 Then
                                        If checkselectedRightsexist(AccessMaskNames.Item(ruleval), rightslist) Then
                                            rightslist.Add(AccessMaskNames.Item(ruleval))
                                        End If
                                    Else
                                        rightslist.Add(AccessMaskNames.Item(ruleval))
                                    End If

                                End If
                            End If

                        Next
                        ' Names are joined with commas in AccessMaskOrder order, so composites
                        ' come before single rights.
                        For Each ruletext As String In rightslist
                            If (Not String.Equals(finalright, String.Empty)) Then
                                finalright = finalright & ", " & ruletext
                            Else
                                finalright = finalright & ruletext
                            End If
                        Next
                        outputString = outputString & Seperator2 & "Permissions: " & finalright

                    End If


                    ' Ends the Permissions line; when no rights text was written, this produces an
                    ' empty line.
                    outputString = outputString & Seperator

                    'trsutee
                    If (TrusteeNames.ContainsKey(parts(5))) Then
                        outputString = outputString & Seperator2 & "Trustee: " & TrusteeNames.Item(parts(5)) & Seperator
                    Else
                        ' A field that isn't a valid SID string makes the SecurityIdentifier
                        ' constructor throw, and a SID with no account mapping makes Translate
                        ' throw; either way the raw field text is shown.
                        Try
                            Dim sid As New SecurityIdentifier(parts(5))

                            outputString = outputString & Seperator2 & "Trustee: " & sid.Translate(GetType(System.Security.Principal.NTAccount)).ToString() & Seperator
                        Catch ex As Exception
                            outputString = outputString & Seperator2 & "Trustee: " & parts(5) & Seperator
                        End Try
                    End If
                Next

            End If

            Return outputString
        End Function

        Public Function Parse(SDDL As String) As String
            ' Default layout: CRLF between lines and a tab before each ACE field.
            Return Parse(SDDL, vbCrLf, vbTab)
        End Function

        ''' <summary>
        ''' Walks the colons. Each pass finds the next ':' and slices from two characters before the
        ''' previous colon up to, but not including, the tag letter of the next one, so every slice
        ''' starts with its one-letter tag. For O:BAG:SYD:(A;;FA;;;SY) the loop yields O:BA and
        ''' G:SY, which doParse turns into empty text. The tail D:(A;;FA;;;SY) is decoded after the
        ''' loop.
        ''' </summary>
        Public Function Parse(SDDL As String, Seperator As String, Seperator2 As String) As String


            Dim temp As String = ""
            ' The shared tables load on the first call, and doParse relies on them being present.
            If AceTypeNames Is Nothing Then LoadMappings()
            Dim i As Integer
            i = False

            Dim currentAclIndex As Integer = 0
            Dim nextindex As Integer = 0
            Dim substrSDDL As String
            currentAclIndex = 0
            nextindex = 0
            While (True)
                ' nextindex is the position of the tag letter before the next colon, or -2 when no
                ' colon remains, which ends the loop.
                nextindex = SDDL.IndexOf(":"c, currentAclIndex) - 1
                i = currentAclIndex
                If (nextindex < 0) Then
                    Exit While
                End If
                ' A colon at index 1 gives nextindex 0 on the first pass; there is no earlier
                ' segment to slice then, so only the position advances.
                If (Not nextindex = 0) Then
                    substrSDDL = SDDL.Substring(i - 2, nextindex - i + 2)
                    temp = temp + doParse(substrSDDL, Seperator, Seperator2)
                End If
                ' Moves past the tag letter and its colon so the next IndexOf searches beyond
                ' them.
                currentAclIndex = nextindex + 2
            End While
            ' The tail after the last colon the loop passed is sliced from i - 2, so the input
            ' needs at least one colon for this start index to be valid.
            substrSDDL = SDDL.Substring(i - 2)
            temp += doParse(substrSDDL, Seperator, Seperator2)
            Return temp
        End Function

        ''' <summary>
        ''' Works like Parse but returns one string per DACL segment from docustomparse, in the
        ''' compact '#' and '&amp;&amp;' layout, and logs errors instead of throwing. The loop takes
        ''' at most three passes. The fourth exits before taking its slice, so the tail from i - 2
        ''' carries that segment and everything after it.
        ''' </summary>
        Function DACParse(SDDL As String) As List(Of String)
            Dim mylist As New List(Of String)
            Dim str As String = String.Empty
            If AceTypeNames Is Nothing Then LoadMappings()

            Dim currentAclIndex As Integer = 0
            Dim nextindex As Integer = 0
            Dim substrSDDL As String
            Dim i As Integer = 0
            Dim totalcount As Integer = 0
            currentAclIndex = 0
            nextindex = 0
            Try

                While (True)
                    nextindex = SDDL.IndexOf(":"c, currentAclIndex) - 1
                    totalcount = totalcount + 1
                    i = currentAclIndex
                    If (totalcount > 3) Then
                        Exit While
                    End If
                    If (nextindex < 0) Then
                        Exit While
                    End If

                    If (Not nextindex = 0) Then

                        substrSDDL = SDDL.Substring(i - 2, nextindex - i + 2)
                        str = docustomparse(substrSDDL)
                        ' Empty results, such as those from owner, group and SACL slices, are left
                        ' out.
                        If Not String.IsNullOrEmpty(str) Then
                            mylist.Add(str)
                        End If
                    End If
                    currentAclIndex = nextindex + 2
                End While
                substrSDDL = SDDL.Substring(i - 2)
                ' The tail is added even when docustomparse returns an empty string.
                mylist.Add(docustomparse(substrSDDL))
                Return mylist


            Catch ex As Exception
                ' The Visual Basic runtime fills Err.Number and Err.Description for the caught
                ' exception, and the list built so far is still returned below.
                WriteToLog(Err.Number, Err.Description, "Built-in Reports", "DACParse")
            End Try
            Return mylist

        End Function

        ''' <summary>
        ''' Appends one line to the error log: month-day-year and hour:minute:second, each part
        ''' padded to two digits, then object-function, the error number and the message, separated
        ''' by tabs. InitLog runs first, so a new file gets its header before the entry.
        ''' </summary>
        Public Sub WriteToLog(aErrorNumber As Integer, aErrorMessage As String, aObjectName As String, aFunctionName As String)
            ' Any failure jumps to ErrorHandler, which resumes at CloseFile, so a logging error
            ' never reaches the caller.
            On Error GoTo ErrorHandler

            InitLog()

            Dim iFileNo As Short
            ' iFileNo starts at 0, so the close step below runs only once FreeFile has returned a
            ' number.
            iFileNo = FreeFile()
            FileOpen(iFileNo, CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log"), OpenMode.Append)

            Dim sSp As Short
            sSp = 90 - Len(aObjectName & "-" & aFunctionName)

            ' Print writes no line end, so the date, the time and the PrintLine text all share one
            ' line.
            Print(iFileNo, Format(Month(Now()), "0#") & "-" & Format(Now.Day, "0#") & "-" & Format(Year(Now()), "####"))
            Print(iFileNo, " " & Format(Hour(Now()), "0#") & ":" & Format(Minute(Now()), "0#") & ":" & Format(Second(Now()), "0#"))
            PrintLine(iFileNo, Space(3) & aObjectName & "-" & aFunctionName, vbTab, aErrorNumber, vbTab, aErrorMessage)
CloseFile:
            If iFileNo Then FileClose(iFileNo)
            Exit Sub
ErrorHandler:
            Resume CloseFile
        End Sub

        ''' <summary>
        ''' Opens the log in append mode, which creates it if needed. Only when Dir found no file
        ''' beforehand does it write a banner with the computer name and the operating system name.
        ''' On Error Resume Next means any failing step is skipped and the next one still runs.
        ''' </summary>
        Public Sub InitLog()
            On Error Resume Next

            Dim iFileNo As Short
            Dim fTemp As Boolean

            iFileNo = FreeFile()

            ' Dir gives a zero-length result when no file matches, so fTemp is True only for a new
            ' log.
            fTemp = Not CBool(Len(Dir(CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log"))))
            FileOpen(iFileNo, CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log"), OpenMode.Append)

            If fTemp = True Then
                PrintLine(iFileNo, Space(24) & "Pelvera NTFS Security Management Suite" & Space(1) & "v2.4")
                PrintLine(iFileNo, "-----------------------------------------------------------------------------------------------------------")
                PrintLine(iFileNo, "Copyright © 2014-2019 Pelvera Software Systems Private Limited. All Rights Reserved.")
                PrintLine(iFileNo, "-----------------------------------------------------------------------------------------------------------")
                PrintLine(iFileNo, "Current Computer   : " & Environ("COMPUTERNAME"))
                PrintLine(iFileNo, "Operating System : " & My.Computer.Info.OSFullName)
                PrintLine(iFileNo, "-----------------------------------------------------------------------------------------------------------")
            End If
            If iFileNo Then FileClose(iFileNo)
        End Sub

        Function CurrentPath(ByRef strFileName As String) As String

            ' Adds a backslash only when mstrLogFolder lacks one, so "C:\Logs" and "C:\Logs\" both give
            ' "C:\Logs\" followed by the file name.
            CurrentPath = mstrLogFolder & IIf(Right(mstrLogFolder, 1) <> "\", "\", "") & strFileName
        End Function

        ''' <summary>
        ''' Compact form for DACL segments only: each ACE becomes Type, Inheritance, Permissions and
        ''' Trustee pieces ended by '#', and ACEs are joined with '&amp;&amp;'. For D:(A;;FA;;;SY)
        ''' it returns Type: Access Allowed#Permissions: File All Access (Full
        ''' Control)#Trustee:Local System#. SACL and other segments return an empty string.
        ''' </summary>
        Function docustomparse(subSDDL As String) As String
            Dim outputString As String = ""
            Dim aclType As Char = subSDDL.ToCharArray()(0)
            Dim rightslist As New List(Of String)

            If aclType = "D" OrElse aclType = "S" Then

                If aclType = "D" Then

                    Dim AceParts As String() = subSDDL.Split("("c)
                    Dim i As Integer
                    For i = 1 To AceParts.Length() - 1
                        Dim parts As String() = AceParts(i).TrimEnd(")").Split(";")
                        Dim val As String = ""
                        Dim j As Integer

                        'ACE Type
                        If parts.Length > 1 Then
                            ' ACEs with fewer than two fields are skipped, and '&&' goes in only
                            ' after earlier text, so the first ACE has no leading separator.
                            If Not String.IsNullOrEmpty(outputString) Then outputString = outputString & "&&"
                            If (AceTypeNames.ContainsKey(parts(0))) Then
                                outputString = outputString & "Type: " & AceTypeNames.Item(parts(0)) & "#"
                            End If

                            If (AceFlagNames.ContainsKey(parts(1))) Then
                                outputString = outputString & "Inheritance: " & AceFlagNames.Item(parts(1)) & "#"
                            End If
                            If (parts(2).Length() = 2) OrElse Not parts(2).StartsWith("0x", StringComparison.OrdinalIgnoreCase) Then
                                rightslist.Clear()
                                For j = 0 To parts(2).Length() - 1 Step 2

                                    val = parts(2).Substring(j, 2)
                                    If (AceRightNames.ContainsKey(val)) Then
                                        If j = 0 Then
                                            outputString = outputString & "Permissions: " & AceRightNames.Item(val)
                                        Else
                                            outputString = outputString & "|" & AceRightNames.Item(val)
                                        End If

                                    End If
                                Next
                                ' Closes the permissions piece even when no right name matched.
                                outputString = outputString & "#"
                            ElseIf (parts(2).Length() > 2) Then
                                rightslist.Clear()
                                Dim fileRight1 As String = parts(2).Substring(0, parts(2).Length())
                                Dim permissionno As Integer = Convert.ToInt32(fileRight1, 16)
                                Dim finalright As String = ""
                                For Each ruleval As String In AccessMaskOrder
                                    Dim rule As Integer = Convert.ToInt32(ruleval, 16)
                                    If ((permissionno And rule) = rule) Then
                                        If AccessMaskNames.ContainsKey(ruleval) Then
                                            If rightslist.Count <> 0 Then
                                                If checkselectedRightsexist(AccessMaskNames.Item(ruleval), rightslist) Then
                                                    rightslist.Add(AccessMaskNames.Item(ruleval))
                                                End If
                                            Else
                                                rightslist.Add(AccessMaskNames.Item(ruleval))
                                            End If

                                        End If
                                    End If

                                Next
                                For Each ruletext As String In rightslist
                                    If (Not String.Equals(finalright, String.Empty)) Then
                                        finalright = finalright & ", " & ruletext
                                    Else
                                        finalright = finalright & ruletext
                                    End If
                                Next
                                ' Hex masks decode exactly as in doParse, with all the names
                                ' joined by commas inside one piece.
                                outputString = outputString & "Permissions:" & finalright & "#"

                            End If

                            'trsutee
                            If (TrusteeNames.ContainsKey(parts(5))) Then
                                ' An alias trustee ends with '#' while the SID branch below adds
                                ' none, so the end of each ACE's text depends on which branch
                                ' named the trustee.
                                outputString = outputString & "Trustee:" & TrusteeNames.Item(parts(5)) & "#"
                            Else
                                Try
                                    Dim sid As New SecurityIdentifier(parts(5))

                                    outputString = outputString & "Trustee: " & sid.Translate(GetType(System.Security.Principal.NTAccount)).ToString()
                                Catch ex As Exception
                                    outputString = outputString & "Trustee: " & parts(5)
                                End Try
                            End If
                        End If
                    Next
                End If

            End If

            Return outputString
        End Function
    End Class

    Partial Friend Class az
        ''' <summary>
        ''' Public fields with no initializers, so each dictionary and the rule collection stay
        ''' Nothing until something outside this declaration assigns them.
        ''' </summary>
        Public _allowsharepermissions As Dictionary(Of String, String)
        Public _finalresult As AuthorizationRuleCollection
        Public _aceTypeMapping As Dictionary(Of String, String)
        Public _inheritanceMapping As Dictionary(Of String, String)
        Public _shareAccessRightsMapping As Dictionary(Of String, String)
        Public _sid As String
        Public _AccessRightsMapping As Dictionary(Of String, String)
        Public _FFAccessRightsMapping As Dictionary(Of String, String)
        Public _reports As BuiltinReports
    End Class
#End Region
#End Region
End Class
