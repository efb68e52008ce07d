' Turns a FileSystemRights mask into readable right names, turns two numeric flags into an "apply
' to" label, resolves a SID to an account name and type, and empties two report tables.
' GetAllRights puts every label it finds into the shared AclRights list. SeperateAllRights then
' reads that list and adds a name to NTFSRights only when no broader right already covers it, so
' GetAllRights must run first for the same mask. collectAllpermissions builds the same labels as
' one '#'-terminated string, and SeperateBasicRights matches that string against fixed sequences
' to name a basic right. Every method except GetAllRights and GetApplyTo catches its own failures,
' sets IsErrorFreeStatus to False, adds the message to ErrorDescription once and logs it, so
' callers get empty or partial results instead of exceptions.
Imports Pelvera.NTFSManager.DynamicAccessControl
Imports NTFSSecurityManagementSuiteCommon
Imports System.DirectoryServices
Imports System.Security.Principal
Imports system.IO
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Security.AccessControl
Imports System.Management.Automation
Imports System.Text.RegularExpressions
Imports VB = Microsoft.VisualBasic


Partial Public Class PermissionManager

#Region "Variables"

    ''' <summary>
    ''' Filtered right names. SeperateAllRights adds a name here only when AclRights holds no
    ''' broader right that already implies it.
    ''' </summary>
    Private NTFSRights As List(Of String)
    ''' <summary>
    ''' Every label GetAllRights found in a mask, composite labels included. SeperateAllRights reads
    ''' it to decide which names are redundant. Nothing in this file clears it, so labels from an
    ''' earlier mask remain unless the list is reset elsewhere.
    ''' </summary>
    Private AclRights As List(Of String)

#End Region

    ''' <summary>
    ''' Adds one right name to NTFSRights unless a broader name in AclRights covers it. For a Modify
    ''' mask, GetAllRights lists Modify, Read, ReadAndExecute, Write and ten granular names. Calling
    ''' this for each of them keeps only "Modify", because every other name among them is blocked by
    ''' the Modify check. A name that matches no case is ignored.
    ''' </summary>
    Private Sub SeperateAllRights(ByVal oneRight As String)

        Dim seperateRights As String = String.Empty

        Try
            Select Case oneRight
                ' "Full Control" is the top right, so it is added with no check.
                Case "Full Control"
                    NTFSRights.Add("Full Control")
                    seperateRights = "Full Control"

                Case "Modify"
                    If AclRights.Contains("Full Control") = False Then
                        NTFSRights.Add("Modify")
                        seperateRights = "Modify"
                    End If

                ' ReadAndExecute is hidden by Full Control or Modify, because both masks contain
                ' all of its bits.
                Case "ReadAndExecute"
                    If AclRights.Contains("Full Control") = False And AclRights.Contains("Modify") = False Then
                        NTFSRights.Add("ReadAndExecute")
                        seperateRights = "ReadAndExecute"
                    End If


                ' Read is also hidden by ReadAndExecute, whose mask is Read plus Traverse Folder /
                ' Execute File.
                Case "Read"
                    If AclRights.Contains("Full Control") = False And AclRights.Contains("Modify") = False And AclRights.Contains("ReadAndExecute") = False Then
                        NTFSRights.Add("Read")
                        seperateRights = "Read"
                    End If

                ' Write is part of Modify and Full Control but not of ReadAndExecute, so only
                ' those two hide it.
                Case "Write"
                    If AclRights.Contains("Full Control") = False And AclRights.Contains("Modify") = False Then
                        NTFSRights.Add("Write")
                        seperateRights = "Write"
                    End If


                Case "Traverse Folder / Execute File"
                    If AclRights.Contains("Full Control") = False And AclRights.Contains("Modify") = False And AclRights.Contains("ReadAndExecute") = False Then
                        NTFSRights.Add("Traverse Folder / Execute File")
                        seperateRights = "Traverse Folder / Execute File"
                    End If

                ' Granular read rights are hidden by any of the composite rights that include the
                ' Read bits.
                Case "List Folder / Read Data"
                    If AclRights.Contains("Full Control") = False And AclRights.Contains("Modify") = False And AclRights.Contains("ReadAndExecute") = False And AclRights.Contains("Read") = False Then
                        NTFSRights.Add("List Folder / Read Data")
                        seperateRights = "List Folder / Read Data"
                    End If

                Case "Read Attributes"
                    If AclRights.Contains("Full Control") = False And AclRights.Contains("Modify") = False And AclRights.Contains("ReadAndExecute") = False And AclRights.Contains("Read") = False Then
                        NTFSRights.Add("Read Attributes")
                        seperateRights = "Read Attributes"
                    End If

                Case "Read Extended Attributes"
                    If AclRights.Contains("Full Control") = False And AclRights.Contains("Modify") = False And AclRights.Contains("ReadandExecute") = False And AclRights.Contains("Read") = False Then
                        NTFSRights.Add("Read Extended Attributes")
                        seperateRights = "Read Extended Attributes"
                    End If

                ' Granular write rights belong to Write, Modify and Full Control, so any of these
                ' hides them.
                Case "Create Files / Write Data"
                    If AclRights.Contains("Full Control") = False And AclRights.Contains("Modify") = False And AclRights.Contains("Write") = False Then
                        NTFSRights.Add("Create Files / Write Data")
                        seperateRights = "Create Files / Write Data"
                    End If

                Case "Create Folders / Append Data"
                    If AclRights.Contains("Full Control") = False And AclRights.Contains("Modify") = False And AclRights.Contains("Write") = False Then
                        NTFSRights.Add("Create Folders / Append Data")
                        seperateRights = "Create Folders / Append Data"
                    End If

                Case "Write Attributes"
                    If AclRights.Contains("Full Control") = False And AclRights.Contains("Modify") = False And AclRights.Contains("Write") = False Then
                        NTFSRights.Add("Write Attributes")
                        seperateRights = "Write Attributes"
                    End If

                Case "Write Extended Attributes"
                    If AclRights.Contains("Full Control") = False And AclRights.Contains("Modify") = False And AclRights.Contains("Write") = False Then
                        NTFSRights.Add("Write Extended Attributes")
                        seperateRights = "Write Extended Attributes"
                    End If

                ' Delete Subfolders and Files, Change Permissions and Take Ownership are in Full
                ' Control but not in Modify, so only Full Control hides them.
                Case "Delete Subfolders and Files"
                    If AclRights.Contains("Full Control") = False Then
                        NTFSRights.Add("Delete Subfolders and Files")
                        seperateRights = "Delete Subfolders and Files"
                    End If


                ' Delete is one of the bits that Modify adds on top of ReadAndExecute and Write.
                Case "Delete"
                    If AclRights.Contains("Full Control") = False And AclRights.Contains("Modify") = False Then
                        NTFSRights.Add("Delete")
                        seperateRights = "Delete"
                    End If

                Case "Read Permissions"
                    If AclRights.Contains("Full Control") = False And AclRights.Contains("Modify") = False And AclRights.Contains("ReadandExecute") = False And AclRights.Contains("Read") = False Then
                        NTFSRights.Add("Read Permissions")
                        seperateRights = "Read Permissions"
                    End If

                Case "Change Permissions"
                    If AclRights.Contains("Full Control") = False Then
                        NTFSRights.Add("Change Permissions")
                        seperateRights = "Change Permissions"
                    End If

                Case "Take Ownership"
                    If AclRights.Contains("Full Control") = False Then
                        NTFSRights.Add("Take Ownership")
                        seperateRights = "Take Ownership"
                    End If

            End Select

        Catch ex As Exception
            ' Each message is recorded once, and the method ends with NTFSRights holding whatever
            ' was already added.
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "SeperateallRights")
        End Try

    End Sub


    ''' <summary>
    ''' Appends a label to AclRights for each right found in eRight and returns that same list, not
    ''' a copy. It uses the same tests and the same order as collectAllpermissions, so both methods
    ''' give matching names for one mask.
    ''' </summary>
    Private Function GetAllRights(ByVal eRight As FileSystemRights) As List(Of String)
        ' Composite rights match only when all of their bits are set. Modify (ReadAndExecute plus
        ' Write plus Delete) therefore also adds Read, ReadAndExecute and Write, but not Full
        ' Control.
        If (eRight And FileSystemRights.FullControl) = FileSystemRights.FullControl Then
            AclRights.Add("Full Control")
        End If

        If (eRight And FileSystemRights.Modify) = FileSystemRights.Modify Then
            AclRights.Add("Modify")
        End If

        If (eRight And FileSystemRights.Read) = FileSystemRights.Read Then
            AclRights.Add("Read")
        End If

        If (eRight And FileSystemRights.ReadAndExecute) = FileSystemRights.ReadAndExecute Then
            AclRights.Add("ReadAndExecute")
        End If

        If (eRight And FileSystemRights.Write) = FileSystemRights.Write Then
            AclRights.Add("Write")
        End If

        If (eRight And FileSystemRights.ExecuteFile) = FileSystemRights.ExecuteFile Then
            If (eRight And FileSystemRights.ExecuteFile) = FileSystemRights.ExecuteFile Then
                AclRights.Add("Traverse Folder / Execute File")
            End If
        End If

        If (eRight And FileSystemRights.ReadData) = FileSystemRights.ReadData Then
            If (eRight And FileSystemRights.ReadData) = FileSystemRights.ReadData Then
                AclRights.Add("List Folder / Read Data")
            End If
        End If

        If (eRight And FileSystemRights.ReadAttributes) = FileSystemRights.ReadAttributes Then
            AclRights.Add("Read Attributes")
        End If

        If (eRight And FileSystemRights.ReadExtendedAttributes) = FileSystemRights.ReadExtendedAttributes Then
            AclRights.Add("Read Extended Attributes")
        End If

        If (eRight And FileSystemRights.WriteData) = FileSystemRights.WriteData Then
            If (eRight And FileSystemRights.WriteData) = FileSystemRights.WriteData Then
                AclRights.Add("Create Files / Write Data")
            End If
        End If

        If (eRight And FileSystemRights.AppendData) = FileSystemRights.AppendData Then
            If (eRight And FileSystemRights.AppendData) = FileSystemRights.AppendData Then
                AclRights.Add("Create Folders / Append Data")
            End If
        End If

        If (eRight And FileSystemRights.WriteAttributes) = FileSystemRights.WriteAttributes Then
            AclRights.Add("Write Attributes")
        End If

        If (eRight And FileSystemRights.WriteExtendedAttributes) = FileSystemRights.WriteExtendedAttributes Then
            AclRights.Add("Write Extended Attributes")
        End If

        If (eRight And FileSystemRights.DeleteSubdirectoriesAndFiles) = FileSystemRights.DeleteSubdirectoriesAndFiles Then
            AclRights.Add("Delete Subfolders and Files")
        End If

        If (eRight And FileSystemRights.Delete) = FileSystemRights.Delete Then
            AclRights.Add("Delete")
        End If

        If (eRight And FileSystemRights.ReadPermissions) = FileSystemRights.ReadPermissions Then
            AclRights.Add("Read Permissions")
        End If

        If (eRight And FileSystemRights.ChangePermissions) = FileSystemRights.ChangePermissions Then
            AclRights.Add("Change Permissions")
        End If

        If (eRight And FileSystemRights.TakeOwnership) = FileSystemRights.TakeOwnership Then
            AclRights.Add("Take Ownership")
        End If

        ' These three checks need eRight to equal the raw value exactly, so a mask that has other
        ' bits set as well adds none of these labels.
        If eRight = CType(&H10000000, FileSystemRights) Then
            AclRights.Add("Full Control")
        End If

        If eRight = CType(&HE0010000, FileSystemRights) Then
            AclRights.Add("Modify")
        End If

        If eRight = CType(&HA0000000, FileSystemRights) Then
            AclRights.Add("ReadAndExecute")
        End If

        Return AclRights

    End Function

    ''' <summary>
    ''' Returns the detailed '#'-terminated label string from collectAllpermissions for eRight. If
    ''' that call fails, it returns an empty string.
    ''' </summary>
    Private Function CollectRights(ByVal eRight As FileSystemRights) As String
        Dim Rights As String = String.Empty
        Dim basicRights As String = String.Empty
        Dim temprights As String = String.Empty
        Try
            ' An empty string here means either no recognised bits or a failure inside
            ' collectAllpermissions, which logs its own error.
            Rights = collectAllpermissions(eRight)
            basicRights = SeperateBasicRights(Rights)
            temprights = collectAllpermissions(eRight)

        Catch Ex As Exception
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "GetAllRights")

        End Try
        Return Rights
    End Function

    ''' <summary>
    ''' Turns a full '#'-terminated label string into a basic right name followed by '#'. It only
    ''' recognises exact whole-string matches.
    ''' </summary>
    Private Function SeperateBasicRights(ByVal SeperatedRights As String) As String

        Dim basicRights As String = String.Empty
        Dim seperatedBasicRights As String
        Dim appensedrights As New System.Text.StringBuilder
        Dim delimit As String = "#"

        Try
            ' Each sequence lists granular labels in the order collectAllpermissions appends them,
            ' including the trailing '#'. A missing, extra or reordered label means no match. The
            ' sequences are all different, so at most one of them matches.
            If (String.Equals(SeperatedRights, "List Folder / Read Data#Read Attributes#Read Extended Attributes#Read Permissions#", StringComparison.InvariantCultureIgnoreCase)) Then
                basicRights = "Read"
                appensedrights.Append(basicRights).Append(delimit)
            End If

            If (String.Equals(SeperatedRights, "Create Files / Write Data#Create Folders / Append Data#Write Attributes#Write Extended Attributes#", StringComparison.InvariantCultureIgnoreCase)) Then
                basicRights = "Write"
                appensedrights.Append(basicRights).Append(delimit)
            End If

            ' This comparison and the Full Control one use the default ordinal, case-sensitive
            ' String.Equals. The others ignore case.
            If (String.Equals(SeperatedRights, "List Folder / Read Data#Read Attributes#Read Extended Attributes#Create Files / Write Data#Create Folders / Append Data#Write Attributes#Write Extended Attributes#Read Permissions#")) Then
                basicRights = "Read and Write"
                ' A match here produces "Read#Write#", two names, not the "Read and Write" label
                ' held in basicRights.
                appensedrights.Append("Read").Append(delimit).Append("Write").Append(delimit)
            End If

            If (String.Equals(SeperatedRights, "Traverse Folder / Execute File#List Folder / Read Data#Read Attributes#Read Extended Attributes#Create Files / Write Data#Create Folders / Append Data#Write Attributes#Write Extended Attributes#Read Permissions#", StringComparison.InvariantCultureIgnoreCase)) Then
                basicRights = "Read,Write and Execute"
                appensedrights.Append(basicRights).Append(delimit)
            End If

            If (String.Equals(SeperatedRights, "Traverse Folder / Execute File#List Folder / Read Data#Read Attributes#Read Extended Attributes#Read Permissions#", StringComparison.InvariantCultureIgnoreCase)) Then
                basicRights = "Read and Execute (List Folder Contents)"
                appensedrights.Append(basicRights).Append(delimit)
            End If

            If (String.Equals(SeperatedRights, "Traverse Folder / Execute File#List Folder / Read Data#Read Attributes#Read Extended Attributes#Create Files / Write Data#Create Folders / Append Data#Write Attributes#Write Extended Attributes#Delete#Read Permissions#", StringComparison.InvariantCultureIgnoreCase)) Then
                basicRights = "Modify"
                appensedrights.Append(basicRights).Append(delimit)
            End If

            If (String.Equals(SeperatedRights, "Traverse Folder / Execute File#List Folder / Read Data#Read Attributes#Read Extended Attributes#Create Files / Write Data#Create Folders / Append Data#Write Attributes#Write Extended Attributes#Delete Subfolders and Files#Delete#Read Permissions#Change Permissions#Take Ownership#")) Then
                basicRights = "Full Control"
                appensedrights.Append(basicRights).Append(delimit)
            End If
        Catch Ex As Exception
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "SeperateBasicrights")
        End Try

        ' If nothing matches, or an exception is caught, the builder is empty and the method
        ' returns an empty string.
        seperatedBasicRights = appensedrights.ToString

        Return seperatedBasicRights

    End Function

    ''' <summary>
    ''' Builds a string of right labels for Item, each followed by '#'. Composite labels come first,
    ''' then granular ones in a fixed order. For FileSystemRights.Modify the result starts
    ''' "Modify#Read#ReadAndExecute#Write#Traverse Folder / Execute File#" and ends "Delete#Read
    ''' Permissions#". A mask with no recognised bits gives an empty string.
    ''' </summary>
    Private Function collectAllpermissions(ByVal Item As FileSystemRights) As String

        Dim Permissions As String = String.Empty
        Dim collectpermission As New System.Text.StringBuilder
        Dim delimit As String = "#"

        Try
            ' The Full Control check needs every Full Control bit, so a mask missing any one of
            ' them skips this label and only lists the parts that are present.
            If (Item And FileSystemRights.FullControl) = FileSystemRights.FullControl Then
                collectpermission.Append("Full Control").Append(delimit)
            End If

            If (Item And FileSystemRights.Modify) = FileSystemRights.Modify Then
                collectpermission.Append("Modify").Append(delimit)
            End If

            If (Item And FileSystemRights.Read) = FileSystemRights.Read Then
                collectpermission.Append("Read").Append(delimit)
            End If

            If (Item And FileSystemRights.ReadAndExecute) = FileSystemRights.ReadAndExecute Then
                collectpermission.Append("ReadAndExecute").Append(delimit)
            End If

            If (Item And FileSystemRights.Write) = FileSystemRights.Write Then
                collectpermission.Append("Write").Append(delimit)
            End If

            If (Item And FileSystemRights.ExecuteFile) = FileSystemRights.ExecuteFile Then
                If (Item And FileSystemRights.ExecuteFile) = FileSystemRights.ExecuteFile Then
                    collectpermission.Append("Traverse Folder / Execute File").Append(delimit)
                End If
            End If

            If (Item And FileSystemRights.ReadData) = FileSystemRights.ReadData Then
                If (Item And FileSystemRights.ReadData) = FileSystemRights.ReadData Then
                    collectpermission.Append("List Folder / Read Data").Append(delimit)
                End If
            End If

            If (Item And FileSystemRights.ReadAttributes) = FileSystemRights.ReadAttributes Then
                collectpermission.Append("Read Attributes").Append(delimit)
            End If

            If (Item And FileSystemRights.ReadExtendedAttributes) = FileSystemRights.ReadExtendedAttributes Then
                collectpermission.Append("Read Extended Attributes").Append(delimit)
            End If

            If (Item And FileSystemRights.WriteData) = FileSystemRights.WriteData Then
                If (Item And FileSystemRights.WriteData) = FileSystemRights.WriteData Then
                    collectpermission.Append("Create Files / Write Data").Append(delimit)
                End If
            End If

            If (Item And FileSystemRights.AppendData) = FileSystemRights.AppendData Then
                If (Item And FileSystemRights.AppendData) = FileSystemRights.AppendData Then
                    collectpermission.Append("Create Folders / Append Data").Append(delimit)
                End If
            End If

            If (Item And FileSystemRights.WriteAttributes) = FileSystemRights.WriteAttributes Then
                collectpermission.Append("Write Attributes").Append(delimit)
            End If

            If (Item And FileSystemRights.WriteExtendedAttributes) = FileSystemRights.WriteExtendedAttributes Then
                collectpermission.Append("Write Extended Attributes").Append(delimit)
            End If

            If (Item And FileSystemRights.DeleteSubdirectoriesAndFiles) = FileSystemRights.DeleteSubdirectoriesAndFiles Then
                collectpermission.Append("Delete Subfolders and Files").Append(delimit)
            End If

            If (Item And FileSystemRights.Delete) = FileSystemRights.Delete Then
                collectpermission.Append("Delete").Append(delimit)
            End If

            If (Item And FileSystemRights.ReadPermissions) = FileSystemRights.ReadPermissions Then
                collectpermission.Append("Read Permissions").Append(delimit)
            End If

            If (Item And FileSystemRights.ChangePermissions) = FileSystemRights.ChangePermissions Then
                collectpermission.Append("Change Permissions").Append(delimit)
            End If

            If (Item And FileSystemRights.TakeOwnership) = FileSystemRights.TakeOwnership Then
                collectpermission.Append("Take Ownership").Append(delimit)
            End If

            ' These three checks need exact equality with the raw value, so they add a label only
            ' when Item is exactly that value and nothing else.
            If Item = CType(&H10000000, FileSystemRights) Then
                collectpermission.Append("Full Control").Append(delimit)
            End If

            If Item = CType(&HE0010000, FileSystemRights) Then
                collectpermission.Append("Modify").Append(delimit)
            End If

            If Item = CType(&HA0000000, FileSystemRights) Then
                collectpermission.Append("ReadAndExecute").Append(delimit)
            End If

            Permissions = collectpermission.ToString
        Catch ex As Exception
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "collectallpermissions")
        End Try

        ' Permissions is assigned only at the end of the Try block, so any caught exception
        ' returns an empty string, not a partial list.
        Return Permissions

    End Function

    ''' <summary>
    ''' Maps iFlag and PFlag to an "apply to" description. In the iFlag values, 1 covers subfolders,
    ''' 2 covers files and 3 covers both. PFlag 0 or 1 includes the object itself; PFlag 2 or 3
    ''' leaves it out. For example, iFlag 3 with PFlag 2 gives "Subfolders and files only".
    ''' </summary>
    Public Function GetApplyTo(ByVal iFlag As Short, ByVal PFlag As Short, ByVal path As String) As String

        Dim ApplyTo As String = String.Empty

        ' Select Case True runs the first case whose condition is True, so the order of the cases
        ' decides the result.
        Select Case True
            Case (iFlag = 0 And PFlag = 0)
                ' Whether the object is a folder is decided by checking the file system at call
                ' time. A path that does not exist, or cannot be checked, is reported as "This
                ' file only".
                If System.IO.Directory.Exists(path) Then
                    ApplyTo = "This folder only"
                Else
                    ApplyTo = "This file only"
                End If

            Case (iFlag = 3 And PFlag = 0) Or (iFlag = 3 And PFlag = 1)
                ApplyTo = "This folder, subfolders and files"

            Case (iFlag = 1 And PFlag = 0) Or (iFlag = 1 And PFlag = 1)
                ApplyTo = "This folder and subfolders"

            Case (iFlag = 2 And PFlag = 0) Or (iFlag = 2 And PFlag = 1)
                ApplyTo = "This folder and files"

            ' In VB, And binds tighter than Or, so this condition is the same as the fully
            ' bracketed ones above it.
            Case iFlag = 3 And PFlag = 2 Or (iFlag = 3 And PFlag = 3)
                ApplyTo = "Subfolders and files only"

            Case iFlag = 1 And PFlag = 2 Or (iFlag = 1 And PFlag = 3)
                ApplyTo = "Subfolders only"

            Case iFlag = 2 And PFlag = 2 Or (iFlag = 2 And PFlag = 3)
                ApplyTo = "Files only"

        End Select

        ' Combinations not listed above, such as iFlag 0 with PFlag 1 or any value above 3, return
        ' an empty string.
        Return ApplyTo

    End Function

    ''' <summary>
    ''' Resolves pSid to a "domain\name" string through LookupAccountSid on ServerName. The name
    ''' goes to sAcctName and the type label (from GetSidUsage) goes to sSIDType. If a failure
    ''' happens before the name is assigned, sAcctName stays empty and sSIDType is not changed.
    ''' </summary>
    Private Function TranslateAccountSid(ByVal pSid As SecurityIdentifier, ByVal ServerName As String, _
                                         ByRef sAcctName As String, ByRef sSIDType As String) As Boolean

        Dim peUse As Long
        ' The array has 101 bytes, enough for the binary form of any SID. GetBinaryForm writes it
        ' starting at index 0.
        Dim SID(100) As Byte
        Dim cchDomainName As Integer
        Dim AccountName As Long
        Dim sAcct As String = ""
        Dim sDomainName As String = String.Empty
        Dim sName As String = String.Empty
        AccountName = 0

        Dim cchNme As Integer = 0
        Try
            sAcctName = ""
            pSid.GetBinaryForm(SID, 0)

            'Invoke the function to get the account name. 
            AccountName = LookupAccountSid(ServerName, SID, sName, cchNme, sDomainName, cchDomainName, peUse)
            ' The first call, made with zero lengths, only reports the sizes needed. The buffers
            ' are then filled with spaces to those sizes plus one, and the second call fills them
            ' with the real names.
            sName = StrDup(cchNme + 1, " ")
            sDomainName = StrDup(cchDomainName + 1, " ")
            AccountName = LookupAccountSid(ServerName, SID, sName, cchNme, sDomainName, cchDomainName, peUse)
            ' The lengths returned by the second call cut off the unused padding. The domain and
            ' name are then joined with a backslash.
            sAcct = sDomainName.Substring(0, cchDomainName) & "\" & sName.Substring(0, cchNme)

            ' An empty domain gives "\name". In that case every backslash is removed and the
            ' result trimmed, which leaves just the name.
            If sAcct.StartsWith("\") Then
                sAcct = Trim(sAcct.Replace("\", ""))
            End If

            ' If both parts come back empty, the account is shown as "UnKnown Account" instead of
            ' an empty string.
            If String.IsNullOrEmpty(sAcct) Then
                sAcctName = "UnKnown Account"
            Else
                sAcctName = sAcct
            End If

            'Invoke the function to get SID type
            GetSidUsage(peUse, sSIDType)
        Catch ex As Exception
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "TranslateAccountSid")
            sAcct = ""
        Finally
            sName = Nothing
            sDomainName = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Maps the account-type number from LookupAccountSid to a label. SidType is cleared first, and
    ''' any number outside 1 to 9 leaves it empty.
    ''' </summary>
    Public Sub GetSidUsage(ByVal iType As Long, ByRef SidType As String)
        'Routine takes an integer and matches it the the corresponding SID type.
        Try
            SidType = ""
            Select Case iType
                Case 1
                    SidType = "User"
                Case 2
                    SidType = "Group"
                Case 3
                    SidType = "Domain Sid"
                Case 4
                    SidType = "Alias"
                Case 5
                    SidType = "Well Known Sid"
                Case 6
                    SidType = "Deleted Account"
                Case 7
                    SidType = "Invalid"
                Case 8
                    SidType = "Unknown"
                Case 9
                    SidType = "Computer"
                Case Else
                    SidType = ""
            End Select
        Catch ex As Exception
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "GetSidUsage")
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every row from tblManagerCAPReports in whichever backend is configured.
    ''' </summary>
    Private Sub ZapCAPDataTable()
        Dim ConnectionOpened As Boolean = Nothing
        Dim oDatabase As Object = Nothing
        Dim sSQLString As String = String.Empty

        Try
            sSQLString = "Delete from " + "[tblManagerCAPReports]"

            ' An Access backend is opened from the PermissionManager.dat file found through
            ' CurrentPath. Any other backend is opened by a connection name made from
            ' "NTFSSecurityManager-" and this computer's name. Each branch closes its connection
            ' with the matching close call.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                Dim sFileName As String = "PermissionManager.dat"

                ConnectionOpened = mGlob.OpenConnection(oDatabase, CurrentPath(sFileName, True))

                ' oDatabase is typed as Object, so Execute is bound at run time to whatever
                ' connection object the open call returned.
                oDatabase.Execute(sSQLString)

                mGlob.CloseConnection(oDatabase)
            Else
                ConnectionOpened = mGlob.OpenDBConnectionEx(oDatabase, "NTFSSecurityManager-" & My.Computer.Name)

                oDatabase.Execute(sSQLString)

                mGlob.CloseDBConnectionEx(oDatabase)
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "ZapCAPDataTable")
        End Try
    End Sub

    ''' <summary>
    ''' Same as ZapCAPDataTable, but it deletes every row from tblManagerReports. Its two backend
    ''' branches work the same way.
    ''' </summary>
    Private Sub ZapReplaceDataTable()
        Dim ConnectionOpened As Boolean = Nothing
        Dim oDatabase As Object = Nothing
        Dim sSQLString As String = String.Empty

        Try
            sSQLString = "Delete from " + "[tblManagerReports]"

            ' The backend choice here must match the one ZapCAPDataTable makes, so that both
            ' tables are emptied in the same database.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                Dim sFileName As String = "PermissionManager.dat"

                ConnectionOpened = mGlob.OpenConnection(oDatabase, CurrentPath(sFileName, True))

                oDatabase.Execute(sSQLString)

                mGlob.CloseConnection(oDatabase)
            Else
                ConnectionOpened = mGlob.OpenDBConnectionEx(oDatabase, "NTFSSecurityManager-" & My.Computer.Name)

                oDatabase.Execute(sSQLString)

                mGlob.CloseDBConnectionEx(oDatabase)
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "ZapReplaceDataTable")
        End Try
    End Sub

End Class
