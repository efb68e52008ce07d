Imports System.Security.AccessControl
Imports System.Security.Principal

Partial Public Class BuiltinReports
#Region "My Code"
#Region "Classes"
    Partial Friend Class o7z1s

        ''' <summary>
        ''' Folder that CurrentPath joins with the log file name.
        ''' </summary>
        Dim IS7bJ As String
        Private Shared FgsTJZ As Dictionary(Of String, String)
        Private Shared BNDFg As Dictionary(Of String, String)
        Private Shared hUDSoZ As Dictionary(Of String, String)
        Private Shared pd As Dictionary(Of String, String)
        Private Shared ukKTV As List(Of String)
        Private Shared pe As Dictionary(Of String, String)

        ''' <summary>
        ''' Codes repeat between tables with different meanings (AU is both a type and a trustee, FA
        ''' both a flag and a right), so each field must be looked up only in its own table.
        ''' Dictionary.Add throws on a repeated key, so this must run only once.
        ''' </summary>
        Private Shared Sub LoadMappings()
            FgsTJZ.Add("A", "Access Allowed")
            FgsTJZ.Add("D", "Access Denied")
            FgsTJZ.Add("OA", "Object Access Allowed")
            FgsTJZ.Add("OD", "Object Access Denied")
            FgsTJZ.Add("AU", "System Audit")
            FgsTJZ.Add("AL", "System Alarm")
            FgsTJZ.Add("OU", "Object System Audit")
            FgsTJZ.Add("OL", "Object System Alarm")
            FgsTJZ.Add("SP", "Central Policy ID")
            FgsTJZ.Add("XA", "Access Allowed Callback")
            FgsTJZ.Add("XD", "Access Denied Callback")
            FgsTJZ.Add("XU", "Access Allowed Object Callback")
            FgsTJZ.Add("ZA", "Audit Callback")
            BNDFg.Add("CI", "Container Inherit")
            BNDFg.Add("OI", "Object Inherit")
            BNDFg.Add("NP", "No Propogate")
            BNDFg.Add("IO", "Inheritance Only")
            BNDFg.Add("ID", "Inherited")
            BNDFg.Add("SA", "Successful Access Audit")
            BNDFg.Add("FA", "Failed Access Audit")
            ' Order matters here. The composite masks (Full Control, Modify, ReadAndExecute, Read,
            ' Write) come before the single bits, because checkselectedRightsexist only drops a
            ' right when a composite that covers it is already in the list. Each string here must
            ' also be a key in pd.
            ukKTV.Add("1F01FF")
            ukKTV.Add("301BF")
            ukKTV.Add("200A9")
            ukKTV.Add("20089")
            ukKTV.Add("116")
            ukKTV.Add("1")
            ukKTV.Add("80")
            ukKTV.Add("8")
            ukKTV.Add("20")
            ukKTV.Add("2")
            ukKTV.Add("4")
            ukKTV.Add("100")
            ukKTV.Add("10")
            ukKTV.Add("40")
            ukKTV.Add("10000")
            ukKTV.Add("20000")
            ukKTV.Add("40000")
            ukKTV.Add("80000")
            pd.Add("1F01FF", "Full Control")
            pd.Add("301BF", "Modify")
            pd.Add("200A9", "ReadAndExecute")
            pd.Add("20089", READ)
            pd.Add("116", WRITE)
            pd.Add("1", "List Folder / Read Data")
            pd.Add("80", "Read Attributes")
            pd.Add("8", "Read Extended Attributes")
            pd.Add("20", "Traverse Folder / Execute File")
            pd.Add("2", "Create Files / Write Data")
            pd.Add("4", "Create Folders / Append Data")
            pd.Add("100", "Write Attributes")
            pd.Add("10", "Write Extended Attributes")
            pd.Add("40", "Delete Subfolders and Files")
            pd.Add("10000", "Delete")
            pd.Add("20000", "Read Permissions")
            pd.Add("40000", "Change Permissions")
            pd.Add("80000", "Take Ownership")
            hUDSoZ.Add("GA", "Generic All (Full Control)")
            hUDSoZ.Add("GR", "Generic Read (Read)")
            hUDSoZ.Add("GW", "Generic Write (Write)")
            hUDSoZ.Add("GX", "Generic Execute (Read and Execute)")
            hUDSoZ.Add("RC", "Read Permissions")
            hUDSoZ.Add("SD", "Delete")
            hUDSoZ.Add("WD", "Modify Permissions")
            hUDSoZ.Add("WO", "Modify Owner")
            hUDSoZ.Add("RP", "Read All Properties")
            hUDSoZ.Add("WP", "Write All Properties")
            hUDSoZ.Add("CC", "Create All Child Objects")
            hUDSoZ.Add("DC", "Delete All Child Objects")
            hUDSoZ.Add("LC", "List Contents")
            hUDSoZ.Add("SW", "All Validated Writes")
            hUDSoZ.Add("LO", "List Object")
            hUDSoZ.Add("DT", "Delete Subtree")
            hUDSoZ.Add("CR", "All Extended Rights")
            hUDSoZ.Add("FA", "File All Access (Full Control)")
            hUDSoZ.Add("FR", "File Generic Read (Read)")
            hUDSoZ.Add("FW", "File Generic Write (Write)")
            hUDSoZ.Add("FX", "File Generic Execute (Read and Execute)")
            hUDSoZ.Add("KA", "Key All Access")
            hUDSoZ.Add("KR", "Key Read")
            hUDSoZ.Add("KW", "Key Write")
            hUDSoZ.Add("KX", "Key Execute")
            pe.Add("AO", "Account Operators")
            pe.Add("RU", "Alias to allow previous Windows 2000")
            pe.Add("AN", "Anonymous Logon")
            pe.Add("AU", "Authenticated Users")
            pe.Add("BA", "Built-in Administrators")
            pe.Add("BG", "Built in Guests")
            pe.Add("BO", "Backup Operators")
            pe.Add("BU", "Built-in Users")
            pe.Add("CA", "Certificate Server Administrators")
            pe.Add("CG", "Creator Group")
            pe.Add("CO", "Creator Owner")
            pe.Add("DA", "Domain Administrators")
            pe.Add("DC", "Domain Computers")
            pe.Add("DD", "Domain Controllers")
            pe.Add("DG", "Domain Guests")
            pe.Add("DU", "Domain Users")
            pe.Add("EA", "Enterprise Administrators")
            pe.Add("ED", "Enterprise Domain Controllers")
            pe.Add("WD", "Everyone")
            pe.Add("PA", "Group Policy Administrators")
            pe.Add("IU", "Interactively logged-on user")
            pe.Add("LA", "Local Administrator")
            pe.Add("LG", "Local Guest")
            pe.Add("LS", "Local Service Account")
            pe.Add("SY", "Local System")
            pe.Add("NU", "Network Logon User")
            pe.Add("NO", "Network Configuration Operators")
            pe.Add("NS", "Network Service Account")
            pe.Add("PO", "Printer Operators")
            pe.Add("PS", "Self")
            pe.Add("PU", "Power Users")
            pe.Add("RS", "RAS Servers group")
            pe.Add("RD", "Terminal Server Users")
            pe.Add("RE", "Replicator")
            pe.Add("RC", "Restricted Code")
            pe.Add("SA", "Schema Administrators")
            pe.Add("SO", "Server Operators")
            pe.Add("SU", "Service Logon User")
        End Sub

        ''' <summary>
        ''' Returns True when temprightslist should still be added, meaning none of the composite
        ''' rights that include it is already in lstRights. Full Control covers every case, so a
        ''' 0x1F01FF mask prints only "Full Control". Any text not named in a Case returns False.
        ''' </summary>
        Function checkselectedRightsexist(temprightslist As String, lstRights As List(Of String)) As Boolean
            Select Case temprightslist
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
                Case "Delete Subfolders and Files"
                    If Not (lstRights.Contains("Full Control")) Then
                        Return True
                    End If
                Case "Delete"
                    If Not (lstRights.Contains("Full Control") Or lstRights.Contains("Modify")) Then
                        Return True
                    End If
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
            Return False
        End Function

        Function doParse(subSDDL As String, Seperator As String, Seperator2 As String) As String
            Dim outputString As String = ""
            Dim aclType As Char = subSDDL.ToCharArray()(0)
            Dim rightslist As New List(Of String)

            ' Only DACL and SACL sections produce text; owner, group and any other section return
            ' an empty string. An empty subSDDL throws when its first character is read.
            If aclType = "D" OrElse aclType = "S" Then

                If aclType = "D" Then
                    outputString = outputString + "DACL" & Seperator
                Else
                    outputString = outputString + "SACL" & Seperator
                End If

                Dim AceParts As String() = subSDDL.Split("("c)
                Dim i As Integer
                ' Index 0 is the ACL header such as "D:PAI", so ACEs start at 1 and the count
                ' shown is AceParts.Length - 1.
                For i = 1 To AceParts.Length() - 1
                    outputString = outputString + "# " & i.ToString() & " of " & (AceParts.Length() - 1).ToString + Seperator
                    ' Trimming the closing parenthesis leaves the six ACE fields: type, flags,
                    ' rights, object GUID, inherited object GUID and trustee. parts(5) is read
                    ' below, so each ACE must have all six.
                    Dim parts As String() = AceParts(i).TrimEnd(")").Split(";")
                    Dim val As String = ""
                    Dim j As Integer

                    'ACE Type

                    If (FgsTJZ.ContainsKey(parts(0))) Then
                        outputString = outputString & Seperator2 & "Type: " & FgsTJZ.Item(parts(0)) & Seperator
                    End If

                    ' The whole flags field is used as the key, so only a field holding exactly
                    ' one of the listed codes gets an Inheritance line.
                    If (BNDFg.ContainsKey(parts(1))) Then
                        outputString = outputString & Seperator2 & "Inheritance: " & BNDFg.Item(parts(1)) & Seperator
                    End If

                    ' A two-character field is a single string right such as FA, so the Step 2
                    ' loop runs only once, with j = 0.
                    If (parts(2).Length() = 2) Then
                        For j = 0 To parts(2).Length() - 1 Step 2

                            val = parts(2).Substring(j, 2)
                            If (hUDSoZ.ContainsKey(val)) Then
                                If j = 0 Then
                                    outputString = outputString & Seperator2 & "Permissions: " & hUDSoZ.Item(val)
                                Else
                                    outputString = outputString & "|" & hUDSoZ.Item(val)
                                End If

                            End If

                        Next
                    ElseIf (parts(2).Length() > 2) Then
                        ' rightslist is reset for each ACE so that rights from an earlier entry
                        ' don't suppress this one's.
                        rightslist.Clear()
                        Dim fileRight1 As String = parts(2).Substring(0, parts(2).Length())
                        ' Any rights field longer than two characters is read as base 16. A "0x"
                        ' prefix is accepted, and a value that isn't hex makes Convert.ToInt32
                        ' throw out of this method.
                        Dim permissionno As Integer = Convert.ToInt32(fileRight1, 16)
                        Dim finalright As String = ""
                        For Each ruleval As String In ukKTV
                            Dim rule As Integer = Convert.ToInt32(ruleval, 16)
                            ' A right matches only when all of its bits are set in the mask. For
                            ' example, 0x1301BF contains 0x301BF, so "Modify" is added first.
                            ' ReadAndExecute, Read, Write, the single read/write bits, Delete and
                            ' Read Permissions also match, but they are dropped because Modify
                            ' covers them, which leaves just "Modify".
                            If ((permissionno And rule) = rule) Then
                                If pd.ContainsKey(ruleval) Then
                                    If rightslist.Count <> 0 Then
                                        If checkselectedRightsexist(pd.Item(ruleval), rightslist) Then
                                            rightslist.Add(pd.Item(ruleval))
                                        End If
                                    Else
                                        rightslist.Add(pd.Item(ruleval))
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
                        outputString = outputString & Seperator2 & "Permissions: " & finalright

                    End If


                    outputString = outputString & Seperator

                    'trsutee
                    If (pe.ContainsKey(parts(5))) Then
                        outputString = outputString & Seperator2 & "Trustee: " & pe.Item(parts(5)) & Seperator
                    Else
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
            ' Default layout puts one field per line, each indented by a tab.
            Return Parse(SDDL, vbCrLf, vbTab)
        End Function

        Public Function Parse(SDDL As String, Seperator As String, Seperator2 As String) As String


            Dim temp As String = ""
            If FgsTJZ Is Nothing Then LoadMappings()
            Dim i As Integer
            i = False

            Dim currentAclIndex As Integer = 0
            Dim nextindex As Integer = 0
            Dim substrSDDL As String
            currentAclIndex = 0
            nextindex = 0
            While (True)
                ' nextindex is the position of the letter before the next colon, such as the D of
                ' "D:". A value of -1 or -2 (colon at the very start, or no colon left) ends the
                ' scan. A value of 0 means the first tag starts the string, so there is no earlier
                ' section to emit yet.
                nextindex = SDDL.IndexOf(":"c, currentAclIndex) - 1
                i = currentAclIndex
                If (nextindex < 0) Then
                    Exit While
                End If
                If (Not nextindex = 0) Then
                    ' Cuts out the previous section, from its tag letter up to (but not including)
                    ' the next tag letter. For example, with "O:BAG:SYD:(A;;FA;;;SY)" the loop
                    ' passes yield "O:BA" and "G:SY", and the tail taken after the loop is
                    ' "D:(A;;FA;;;SY)". The owner and group sections give empty text from doParse.
                    substrSDDL = SDDL.Substring(i - 2, nextindex - i + 2)
                    temp = temp + doParse(substrSDDL, Seperator, Seperator2)
                End If
                currentAclIndex = nextindex + 2
            End While
            substrSDDL = SDDL.Substring(i - 2)
            temp += doParse(substrSDDL, Seperator, Seperator2)
            Return temp
        End Function

        Function DACParse(SDDL As String) As List(Of String)
            Dim mylist As New List(Of String)
            Dim str As String = String.Empty
            If FgsTJZ Is Nothing Then LoadMappings()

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
                    ' The cap ends the scan after three colons, so the third section and
                    ' everything after it reach docustomparse as one string.
                    If (totalcount > 3) Then
                        Exit While
                    End If
                    If (nextindex < 0) Then
                        Exit While
                    End If

                    If (Not nextindex = 0) Then

                        substrSDDL = SDDL.Substring(i - 2, nextindex - i + 2)
                        str = docustomparse(substrSDDL)
                        If Not String.IsNullOrEmpty(str) Then
                            mylist.Add(str)
                        End If
                    End If
                    currentAclIndex = nextindex + 2
                End While
                substrSDDL = SDDL.Substring(i - 2)
                ' Unlike the sections handled in the loop, this result is added even when it is
                ' empty.
                mylist.Add(docustomparse(substrSDDL))
                Return mylist


            Catch ex As Exception
                ' Err is filled from the caught exception, so the log gets its number and message.
                ' The list built up to this point is still returned.
                WriteToLog(Err.Number, Err.Description, "Built-in Reports", "DACParse")
            End Try
            Return mylist

        End Function

        Public Sub WriteToLog(aErrorNumber As Integer, aErrorMessage As String, aObjectName As String, aFunctionName As String)
            On Error GoTo ErrorHandler

            ' InitLog runs first so that a new log file gets its header before the first entry.
            InitLog()

            Dim iFileNo As Short
            iFileNo = FreeFile()
            FileOpen(iFileNo, CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log"), OpenMode.Append)

            Dim sSp As Short
            sSp = 90 - Len(aObjectName & "-" & aFunctionName)

            Print(iFileNo, String.Format(Month(Now()), "0#") & "-" & String.Format(Now.Day, "0#") & "-" & String.Format(Year(Now()), "####"))
            Print(iFileNo, " " & String.Format(Hour(Now()), "0#") & ":" & String.Format(Minute(Now()), "0#") & ":" & String.Format(Second(Now()), "0#"))
            PrintLine(iFileNo, Space(3) & aObjectName & "-" & aFunctionName, vbTab, aErrorNumber, vbTab, aErrorMessage)
CloseFile:
            If iFileNo Then FileClose(iFileNo)
            Exit Sub
ErrorHandler:
            ' Any I/O error jumps here and still closes the file; the error is not passed back to
            ' the caller.
            Resume CloseFile
        End Sub

        Public Sub InitLog()
            On Error Resume Next

            Dim iFileNo As Short
            Dim fTemp As Boolean

            iFileNo = FreeFile()

            ' fTemp is True when Dir finds no log file, so the header is written only when the
            ' file is first created. On Error Resume Next means any failure in this routine is
            ' skipped silently.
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

            ' Adds a backslash only when IS7bJ lacks one, so "C:\Logs" and "C:\Logs\" both give
            ' "C:\Logs\" followed by the file name.
            CurrentPath = IS7bJ & IIf(Right(IS7bJ, 1) <> "\", "\", "") & strFileName
        End Function

        Function docustomparse(subSDDL As String) As String
            Dim outputString As String = ""
            Dim aclType As Char = subSDDL.ToCharArray()(0)
            Dim rightslist As New List(Of String)

            ' Only DACL sections produce text here; SACL and all other sections return an empty
            ' string.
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
                            ' ACEs are separated by "&&" and each field ends with "#", which is
                            ' the layout callers of DACParse receive.
                            If Not String.IsNullOrEmpty(outputString) Then outputString = outputString & "&&"
                            If (FgsTJZ.ContainsKey(parts(0))) Then
                                outputString = outputString & "Type: " & FgsTJZ.Item(parts(0)) & "#"
                            End If

                            If (BNDFg.ContainsKey(parts(1))) Then
                                outputString = outputString & "Inheritance: " & BNDFg.Item(parts(1)) & "#"
                            End If
                            If (parts(2).Length() = 2) Then
                                rightslist.Clear()
                                For j = 0 To parts(2).Length() - 1 Step 2

                                    val = parts(2).Substring(j, 2)
                                    If (hUDSoZ.ContainsKey(val)) Then
                                        If j = 0 Then
                                            outputString = outputString & "Permissions: " & hUDSoZ.Item(val)
                                        Else
                                            outputString = outputString & "|" & hUDSoZ.Item(val)
                                        End If

                                    End If
                                    outputString = outputString & "#"
                                Next
                            ElseIf (parts(2).Length() > 2) Then
                                rightslist.Clear()
                                Dim fileRight1 As String = parts(2).Substring(0, parts(2).Length())
                                Dim permissionno As Integer = Convert.ToInt32(fileRight1, 16)
                                Dim finalright As String = ""
                                For Each ruleval As String In ukKTV
                                    Dim rule As Integer = Convert.ToInt32(ruleval, 16)
                                    If ((permissionno And rule) = rule) Then
                                        If pd.ContainsKey(ruleval) Then
                                            If rightslist.Count <> 0 Then
                                                If checkselectedRightsexist(pd.Item(ruleval), rightslist) Then
                                                    rightslist.Add(pd.Item(ruleval))
                                                End If
                                            Else
                                                rightslist.Add(pd.Item(ruleval))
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
                                outputString = outputString & "Permissions:" & finalright & "#"

                            End If

                            'trsutee
                            If (pe.ContainsKey(parts(5))) Then
                                outputString = outputString & "Trustee:" & pe.Item(parts(5)) & "#"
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
