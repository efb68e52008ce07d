' Turns SDDL security-descriptor strings into readable text for the revoke wizard and writes
' failures to a text error log. Parse walks the string section by section, splitting at each
' colon, and hands each piece to doParse. doParse expands DACL or SACL entries into type,
' inheritance, permission and trustee lines. DACParse walks the string the same way but hands each
' piece to docustomparse, which builds a compact "#"- and "&&"-delimited record of DACL entries
' only. Both expanders share lookup tables that InitializeTables fills when AceTypeNames is still
' Nothing, and both use checkselectedRightsexist to drop rights already covered by a broader one.
' WriteToLog calls InitLog before appending so that a new log file starts with a banner, and both
' find the file through CurrentPath.
Imports Microsoft.VisualBasic.FileSystem
Imports System.Security.AccessControl
Imports System.Security.Cryptography
Imports System.Security.Permissions
Imports System.Security.Principal
Imports System.IO
Imports System.Drawing.Image
Imports System.Drawing.Bitmap
Imports System.Xml.XPath
Imports NTFSManagerAnalyser
Imports NTFSManagerCollector
Imports Pelvera.NTFSSuite.DomainScanner

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmRevokeCAP
    Inherits System.Windows.Forms.Form

    Partial Friend Class SddlLookup
        '-----------Variable for Parsing
        '-----------------------------------------------------------------------------------------------------------
        Public Function checkselectedRightsexist(ByVal temprightslist As String, ByVal lstRights As List(Of String)) As Boolean
            Dim temprights As String = String.Empty

            ' Returns True when the candidate right is not already implied by a broader right in
            ' lstRights, which tells the caller it may add it. For example, "Write" checked
            ' against a list holding "Modify" returns False.
            Select Case temprightslist
                Case "Full Control"
                    If Not lstRights.Contains("Full Control") Then Return True
                Case "Modify"
                    If Not lstRights.Contains("Full Control") Then Return True
                Case "ReadAndExecute"
                    If Not (lstRights.Contains("Full Control") Or lstRights.Contains("Modify")) Then Return True
                Case "Read"
                    If Not (lstRights.Contains("Full Control") Or lstRights.Contains("Modify") Or lstRights.Contains("ReadAndExecute")) Then Return True
                Case "Write"
                    If Not (lstRights.Contains("Full Control") Or lstRights.Contains("Modify")) Then Return True
                Case "Traverse Folder / Execute File"
                    If Not (lstRights.Contains("Full Control") Or lstRights.Contains("Modify") Or lstRights.Contains("ReadAndExecute")) Then Return True
                Case "List Folder / Read Data"
                    If Not (lstRights.Contains("Full Control") Or lstRights.Contains("Modify") Or lstRights.Contains("ReadAndExecute") Or lstRights.Contains("Read")) Then Return True
                Case "Read Attributes"
                    If Not (lstRights.Contains("Full Control") Or lstRights.Contains("Modify") Or lstRights.Contains("ReadAndExecute") Or lstRights.Contains("Read")) Then Return True
                Case "Read Extended Attributes"
                    If Not (lstRights.Contains("Full Control") Or lstRights.Contains("Modify") Or lstRights.Contains("ReadAndExecute") Or lstRights.Contains("Read")) Then Return True
                Case "Create Files / Write Data"
                    If Not (lstRights.Contains("Full Control") Or lstRights.Contains("Modify") Or lstRights.Contains("Write")) Then Return True
                Case "Create Folders / Append Data"
                    If Not (lstRights.Contains("Full Control") Or lstRights.Contains("Modify") Or lstRights.Contains("Write")) Then Return True
                Case "Write Attributes"
                    If Not (lstRights.Contains("Full Control") Or lstRights.Contains("Modify") Or lstRights.Contains("Write")) Then Return True
                Case "Write Extended Attributes"
                    If Not (lstRights.Contains("Full Control") Or lstRights.Contains("Modify") Or lstRights.Contains("Write")) Then Return True
                Case "Delete Subfolders and Files"
                    If Not lstRights.Contains("Full Control") Then Return True
                Case "Delete"
                    If Not (lstRights.Contains("Full Control") Or lstRights.Contains("Modify")) Then Return True
                Case "Read Permissions"
                    If Not (lstRights.Contains("Full Control") Or lstRights.Contains("Modify") Or lstRights.Contains("ReadAndExecute") Or lstRights.Contains("Read")) Then Return True
                Case "Change Permissions"
                    If Not lstRights.Contains("Full Control") Then Return True
                Case "Take Ownership"
                    If Not lstRights.Contains("Full Control") Then Return True
            End Select

            ' Reached when a covering right is already present, or when the name has no case
            ' above, so unlisted names are never added after the first.
            Return False
        End Function
        '-----------------------------------------------------------------------------------------------------------
        Public Function doParse(ByVal subSDDL As String, ByVal Seperator As String, ByVal Seperator2 As String) As String
            Dim sddldata As String = ""
            ' The first character picks the section: D for DACL and S for SACL. Owner, group and
            ' any other section yield an empty string, and the input must not be empty.
            Dim firstchar = subSDDL.ToCharArray()(0)
            Dim selectedRights As New List(Of String)
            If firstchar = "D"c OrElse firstchar = "S"c Then
                If firstchar = "D"c Then
                    sddldata &= "DACL" & Seperator
                Else
                    sddldata &= "SACL" & Seperator
                End If

                ' Splitting on "(" leaves the section prefix, such as "D:PAI", in element 0, so
                ' the loop starts at 1 and the ACE total is Length - 1. For
                ' "D:(A;;FA;;;SY)(A;;FR;;;BU)" this prints "# 1 of 2" and "# 2 of 2".
                Dim dacls() As String : dacls = subSDDL.Split("(")
                Dim i As Integer
                For i = 1 To dacls.Length - 1
                    sddldata &= "# " & i.ToString & " of " & (dacls.Length - 1).ToString & Seperator
                    ' An ACE body splits on ";" into type, flags, rights, object GUID, inherited
                    ' object GUID and trustee SID. Index 5 must exist, or an
                    ' IndexOutOfRangeException escapes to the caller.
                    Dim subSDDLTextData() As String : subSDDLTextData = dacls(i).TrimEnd(")").Split(";")
                    sddldata &= ""
                    'Type
                    If AceTypeNames.ContainsKey(subSDDLTextData(0)) Then
                        sddldata &= Seperator2 & "Type: " & AceTypeNames(subSDDLTextData(0)) & Seperator
                    End If
                    'Inheritance
                    If AceFlagNames.ContainsKey(subSDDLTextData(1)) Then
                        ' The whole flags field is looked up as one key, so a combination such as
                        ' "OICI" must be in AceFlagNames as a unit. A combination missing from the
                        ' table prints no Inheritance line.
                        sddldata &= Seperator2 & "Inheritance: " & AceFlagNames(subSDDLTextData(1)) & Seperator
                    End If
                    'Permissions
                    If subSDDLTextData(2).Length = 2 OrElse Not subSDDLTextData(2).StartsWith("0x", StringComparison.OrdinalIgnoreCase) Then
                        ' Short codes such as "FA" or "GRGW" are read two characters at a time.
                        ' Text longer than two characters that starts with "0x" is a numeric mask
                        ' and goes to the branch below.
                        Dim k As Integer
                        For k = 0 To subSDDLTextData(2).Length - 1 Step 2
                            Dim tempPermission As String : tempPermission = subSDDLTextData(2).Substring(k, 2)
                            If GenericRightNames.ContainsKey(tempPermission) Then
                                If k = 0 Then
                                    ' Pairs are joined with "|", and only the pair at offset 0
                                    ' writes the "Permissions:" heading.
                                    sddldata &= Seperator2 & "Permissions: " & GenericRightNames(tempPermission)
                                Else
                                    sddldata &= "|" & GenericRightNames(tempPermission)
                                End If
                            End If
                        Next
                    ElseIf subSDDLTextData(2).Length > 2 Then
                        ' The list is reset for each ACE, so suppression compares only rights
                        ' taken from the same mask.
                        selectedRights.Clear()
                        Dim templhs As String = subSDDLTextData(2).Substring(0, subSDDLTextData(2).Length)
                        ' Rights starting with "0x" are read as a hex mask.
                        ' Convert.ToInt32 accepts the "0x" prefix, and text after it that is not
                        ' hex throws FormatException.
                        Dim currentint As Integer = Convert.ToInt32(templhs, 16)
                        Dim finalrights As String = ""

                        ' AccessMasks is scanned in its stored order, and a mask counts only when
                        ' every one of its bits is set in currentint. The first match is always
                        ' kept, and later ones must pass checkselectedRightsexist, so a broader
                        ' right has to come earlier in AccessMasks to hide its parts. An
                        ' eight-digit value with the top bit set converts to a negative Integer,
                        ' but the And test still compares bits.
                        For Each k As String In AccessMasks
                            Dim actualint As Integer = Convert.ToInt32(k, 16)
                            If (currentint And actualint) = actualint Then
                                If AccessRightNames.ContainsKey(k) Then
                                    If selectedRights.Count <> 0 Then
                                        If checkselectedRightsexist(AccessRightNames(k), selectedRights) Then
                                            selectedRights.Add(AccessRightNames(k))
                                        End If
                                    Else
                                        selectedRights.Add(AccessRightNames(k))
                                    End If
                                End If
                            End If
                        Next

                        ' Kept names are joined with ", ", so a mask that matches "Read" and then
                        ' "Write" prints "Read, Write", because neither right covers the other.
                        For Each p As String In selectedRights

                            If Not String.Equals(finalrights, String.Empty) Then
                                finalrights = finalrights & ", " & p
                            Else
                                finalrights &= p
                            End If
                        Next

                        sddldata &= Seperator2 & "Permissions: " & finalrights

                    End If
                    ' This separator ends the Permissions line and is written even when no
                    ' permission name matched.
                    sddldata &= Seperator
                    'Trustee
                    If SidAliasNames.ContainsKey(subSDDLTextData(5)) Then
                        ' Short aliases such as "SY" or "BA" are looked up in SidAliasNames.
                        sddldata &= Seperator2 & "Trustee: " & SidAliasNames(subSDDLTextData(5)) & Seperator
                    Else
                        ' Other values are parsed as SID strings and translated to an account
                        ' name. Text that is not a valid SID, or a SID with no account mapping,
                        ' throws, and the raw field is printed instead.
                        Try
                            Dim oSID As New SecurityIdentifier(subSDDLTextData(5))
                            sddldata &= Seperator2 & "Trustee: " & oSID.Translate(GetType(NTAccount)).ToString & Seperator
                        Catch ex As Exception
                            sddldata &= Seperator2 & "Trustee: " & subSDDLTextData(5) & Seperator
                        End Try
                    End If

                Next
            End If
            ' Owner and group sections give an empty result, so Parse appends nothing for them.
            Return sddldata
        End Function
        '-----------------------------------------------------------------------------------------------------------
        Public Function Parse(ByVal SDDL As String) As String
            ' Default layout: one item per line, with detail lines indented by a tab.
            Return Parse(SDDL, Microsoft.VisualBasic.vbCrLf, vbTab)
        End Function
        '-----------------------------------------------------------------------------------------------------------
        Public Function Parse(ByVal SDDL As String, ByVal Seperator As String, ByVal Seperator2 As String) As String
            Dim parsedData As String = ""
            ' The lookup tables are filled lazily, and AceTypeNames being Nothing is taken to mean
            ' none are filled yet.
            If AceTypeNames Is Nothing Then InitializeTables()
            Dim subSDDL As String
            Dim counter As Integer = 0
            Dim startcounter As Integer = 0
            Dim endcounter As Integer = 0
            Do
                ' endcounter is the index just before the next ':', which is the next section
                ' letter, and counter sits just after the previous ':'. For
                ' "O:BAG:SYD:(A;;FA;;;SY)" the passes give endcounter 0, which is skipped, then
                ' "O:BA", then "G:SY", and the loop exits when no ':' remains.
                endcounter = SDDL.IndexOf(":"c, startcounter) - 1
                counter = startcounter
                ' IndexOf returns -1 when no colon is left, which makes endcounter -2.
                If endcounter < 0 Then Exit Do

                ' endcounter is 0 only for a colon at index 1, which has no earlier section to
                ' emit.
                If Not endcounter = 0 Then
                    subSDDL = SDDL.Substring(counter - 2, endcounter - counter + 2)

                    parsedData &= doParse(subSDDL, Seperator, Seperator2)
                End If

                ' Moves past the section letter and its colon.
                startcounter = endcounter + 2
            Loop
            'last permission entry
            subSDDL = SDDL.Substring(counter - 2)
            ' The last section runs to the end of the string, which is "D:(A;;FA;;;SY)" in the
            ' example above. An SDDL with no ':' leaves counter at 0, so Substring(-2) throws.
            parsedData &= doParse(subSDDL, Seperator, Seperator2)
            Return parsedData
        End Function
        '-----------------------------------------------------------------------------------------------------------
        Public Function DACParse(ByVal SDDL As String) As List(Of String)
            ' Collects one compact record per section from docustomparse. Any exception is logged,
            ' and the entries gathered so far are returned.
            Dim ACEtrusteeList As New List(Of String)
            Dim customACE As String = String.Empty
            Dim subSDDL As String
            Dim counter As Integer = 0
            Dim startcounter As Integer = 0
            Dim endcounter As Integer = 0
            ' ctrCount caps the walk at three passes. With owner and group present, the tail
            ' handed to the final docustomparse call therefore starts at the third section letter
            ' and runs to the end of the string.
            Dim ctrCount As Integer = 0

            If AceTypeNames Is Nothing Then InitializeTables()
            Try
                Do
                    endcounter = SDDL.IndexOf(":"c, startcounter) - 1
                    ctrCount += 1
                    counter = startcounter
                    If ctrCount > 3 OrElse endcounter < 0 Then Exit Do

                    If Not endcounter = 0 Then

                        subSDDL = SDDL.Substring(counter - 2, endcounter - counter + 2)
                        customACE = docustomparse(subSDDL)
                        ' Empty results, such as those for owner, group or SACL, are skipped here.
                        ' The final call after the loop is added even if it is empty.
                        If Not String.IsNullOrEmpty(customACE) Then
                            ACEtrusteeList.Add(customACE)
                        End If

                    End If

                    startcounter = endcounter + 2
                Loop

                subSDDL = SDDL.Substring(counter - 2)
                ACEtrusteeList.Add(docustomparse(subSDDL))
            Catch ex As Exception
                ' Err still holds the number and message of the caught exception, so those go to
                ' the log together with this object and method name.
                WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokeCAPWizard", "DACParse")
            End Try

            Return ACEtrusteeList
        End Function
        '-----------------------------------------------------------------------------------------------------------
        Public Sub WriteToLog(ByVal aErrorNumber As Integer, ByVal aErrorMessage As String, ByVal aObjectName As String, ByVal aFunctionName As String)
            ' Any failure jumps to WRITELOGERROR, which resumes at CLOSELOG. The file handle is
            ' still released, and nothing is thrown to the caller.
            On Error GoTo WRITELOGERROR
            ' InitLog runs first and closes its own handle, so the banner is in place before this
            ' entry is appended.
            InitLog()
            Dim tmpLog As Short
            ' FreeFile supplies an unused file number for the FileOpen, Print and FileClose calls.
            tmpLog = FreeFile()
            FileOpen(tmpLog, CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log"), OpenMode.Append)
            Dim validLength As Integer
            validLength = (100 - 10) - Len(aObjectName & "-" & aFunctionName)
            ' Print writes without a line end, so date, time and message form one line. The format
            ' is MM-DD-YYYY HH:MM:SS, three spaces, object-function, then number and message
            ' separated by tabs.
            Print(tmpLog, Month(Now).ToString("00") & "-" & Now.Day.ToString("00") & "-" & Year(Now).ToString("0000"))
            Print(tmpLog, " " & Hour(Now).ToString("00") & ":" & Minute(Now).ToString("00") & ":" & Second(Now).ToString("00"))
            PrintLine(tmpLog, Space(3) & aObjectName & "-" & aFunctionName & vbTab & aErrorNumber & vbTab & aErrorMessage)
CLOSELOG:
            ' tmpLog is still 0 if the error struck before FreeFile returned, and then there is no
            ' handle to close.
            If Not tmpLog = 0 Then
                FileClose(tmpLog)
            End If
            Exit Sub
WRITELOGERROR:
            Resume CLOSELOG
        End Sub
        '-----------------------------------------------------------------------------------------------------------
        Public Sub InitLog()
            ' Errors are ignored line by line, so a failure while writing the banner does not stop
            ' the later log entry.
            On Error Resume Next
            Dim blnExist As Boolean
            Dim tmpLog As Short
            tmpLog = FreeFile()
            blnExist = False
            ' Dir returns an empty string when the file is absent. blnExist is then True and means
            ' the banner still has to be written.
            If Len(Dir(CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log"), FileAttribute.Normal)) = 0 Then
                blnExist = True
            End If
            ' Append mode creates the file if it is missing.
            FileOpen(tmpLog, CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log"), OpenMode.Append)
            If blnExist Then
                PrintLine(tmpLog, Space(24) & "Pelvera NTFS Security Management Suite" & Space(1) & "v2.1")
                PrintLine(tmpLog, "-----------------------------------------------------------------------------------------------------------")
                PrintLine(tmpLog, "Copyright © 2014-2016 Pelvera Software Systems Private Limited. All Rights Reserved.")
                PrintLine(tmpLog, "-----------------------------------------------------------------------------------------------------------")
                ' Besides the title, the banner records the machine name and the operating system.
                PrintLine(tmpLog, "Current Computer   : " & Environ("COMPUTERNAME"))
                PrintLine(tmpLog, "Operating System : " & My.Computer.Info.OSFullName)
                PrintLine(tmpLog, "-----------------------------------------------------------------------------------------------------------")
            End If
            ' The handle is closed here so that WriteToLog can reopen the same file.
            FileClose(tmpLog)
        End Sub
        '-----------------------------------------------------------------------------------------------------------
        Public Function CurrentPath(ByRef strFileName As String) As String
            ' Adds a backslash only when _basePath lacks one, so "C:\Data" and "C:\Data\" both
            ' give "C:\Data\x.log" for "x.log".
            Return _basePath & IIf(Not Microsoft.VisualBasic.Right(_basePath, 1) = "\", "\", "") & strFileName
        End Function
        ''---------------------------------------------------------
        Public Function docustomparse(ByVal subSDDL As String) As String
            Dim tempcustomparse As String = ""
            ' Uses the same section test as doParse, but the output is one compact string and only
            ' DACL sections produce any.
            Dim firstchar = subSDDL.ToCharArray()(0)
            Dim selectedRights As New List(Of String)
            If firstchar = "D"c OrElse firstchar = "S"c Then
                If firstchar = "D"c Then
                    Dim dacls() As String : dacls = subSDDL.Split("(")
                    Dim i As Integer
                    For i = 1 To dacls.Length - 1

                        Dim subSDDLTextData() As String : subSDDLTextData = dacls(i).TrimEnd(")").Split(";")

                        ' A fragment with no ";" is skipped. An entry with fewer than six fields
                        ' throws at a later index, and DACParse catches that.
                        If subSDDLTextData.Length > 1 Then

                            ' ACEs are separated by "&&", and fields end with "#", as in "Type:
                            ' …#Inheritance: …#Permissions: …#" followed by the trustee.
                            If Not String.IsNullOrEmpty(tempcustomparse) Then tempcustomparse &= "&&"

                            If AceTypeNames.ContainsKey(subSDDLTextData(0)) Then
                                tempcustomparse &= "Type: " & AceTypeNames(subSDDLTextData(0)) & "#"
                            End If

                            If AceFlagNames.ContainsKey(subSDDLTextData(1)) Then
                                tempcustomparse &= "Inheritance: " & AceFlagNames(subSDDLTextData(1)) & "#"
                            End If

                            If subSDDLTextData(2).Length = 2 OrElse Not subSDDLTextData(2).StartsWith("0x", StringComparison.OrdinalIgnoreCase) Then
                                selectedRights.Clear()
                                Dim k As Integer
                                For k = 0 To subSDDLTextData(2).Length - 1 Step 2
                                    Dim permission As String = subSDDLTextData(2).Substring(k, 2)
                                    If GenericRightNames.ContainsKey(permission) Then
                                        If k = 0 Then
                                            tempcustomparse &= "Permissions: " & GenericRightNames(permission)
                                        Else
                                            tempcustomparse &= "|" & GenericRightNames(permission)
                                        End If
                                    End If
                                Next
                                ' The "#" closes the Permissions field even when no code matched.
                                tempcustomparse &= "#"
                            ElseIf subSDDLTextData(2).Length > 2 Then
                                ' The mask is decoded exactly as in doParse, so the same ordering
                                ' rule on AccessMasks applies.
                                selectedRights.Clear()
                                Dim permission As String = subSDDLTextData(2).Substring(0, subSDDLTextData(2).Length)
                                Dim currentint As Integer = Convert.ToInt32(permission, 16)
                                Dim finalrights As String = ""

                                For Each k As String In AccessMasks
                                    Dim actualint As Integer = Convert.ToInt32(k, 16)
                                    If (currentint And actualint) = actualint Then
                                        If AccessRightNames.ContainsKey(k) Then
                                            If selectedRights.Count <> 0 Then
                                                If checkselectedRightsexist(AccessRightNames(k), selectedRights) Then
                                                    selectedRights.Add(AccessRightNames(k))
                                                End If
                                            Else
                                                selectedRights.Add(AccessRightNames(k))
                                            End If
                                        End If
                                    End If
                                Next

                                For Each p As String In selectedRights

                                    If Not String.Equals(finalrights, String.Empty) Then
                                        finalrights = finalrights & ", " & p
                                    Else
                                        finalrights &= p
                                    End If
                                Next

                                tempcustomparse &= "Permissions:" & finalrights & "#"

                            End If
                            ' The trustee uses the same alias lookup, SID translation and raw-text
                            ' fallback as doParse.
                            If SidAliasNames.ContainsKey(subSDDLTextData(5)) Then
                                tempcustomparse &= "Trustee:" & SidAliasNames(subSDDLTextData(5)) & "#"
                            Else
                                Try
                                    Dim oSID As New SecurityIdentifier(subSDDLTextData(5))
                                    tempcustomparse &= "Trustee: " & oSID.Translate(GetType(NTAccount)).ToString
                                Catch ex As Exception
                                    tempcustomparse &= "Trustee: " & subSDDLTextData(5)
                                End Try
                            End If

                        End If
                    Next
                End If
            End If
            ' SACL and other sections return an empty string.
            Return tempcustomparse
        End Function
        '-----------------------------------------------------------------------------------------------------------
    End Class
End Class
End Namespace
