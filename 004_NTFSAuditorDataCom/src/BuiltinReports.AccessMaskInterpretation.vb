' Turns NTFS access masks into lists of permission labels for the built-in reports, with each
' label ended by "#". It also answers group and administrator membership questions through
' directory services. Each interpreter tests a FileSystemRights value bit by bit in a fixed order.
' The search variants add special cases for masks that match no label, either by exact value or by
' expanding bits 28 to 31 through MapGenericRightsToFileSystemRights and passing the result to
' TranslateAccessmask. IsEmptyList and ISFULLCONTROL read the split label arrays and skip the
' empty piece left by the trailing "#". Every method except MapGenericRightsToFileSystemRights
' catches its own exceptions and logs them through WriteToLog instead of rethrowing.
Imports System
Imports System.Text
Imports System.IO
Imports System.Security.Principal
Imports System.Security.AccessControl
Imports System.Windows.Forms
Imports System.ComponentModel
Imports NTFSAuditorDataCom.NTFSAuditor
Imports Microsoft.VisualBasic.DateAndTime
Imports System.Runtime.InteropServices
Imports System.Collections.Generic
Imports System.DirectoryServices
Imports Microsoft.Win32
Imports System.Security.Cryptography
Imports System.Text.RegularExpressions
Imports Pelvera.NTFSSecurityManagementSuite.Common
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Office2010.Word
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Wordprocessing


Partial Public Class BuiltinReports


    ''' <summary>
    ''' Writes a label for a numeric account type into SidType. Values 1 through 9 map to the fixed
    ''' names below, and any other value, including 0 or a negative number, leaves SidType empty.
    ''' SidType is cleared first, so the caller never gets back the value it passed in, even if
    ''' logging follows.
    ''' </summary>
    Public Sub GetSidUsage(ByVal iType As Long, ByRef SidType As String)
        Try
            SidType = ""

            Select Case iType

                Case 1
                    SidType = "User"
                    Exit Select
                Case 2
                    SidType = "Group"
                    Exit Select
                Case 3
                    SidType = "Domain Sid"
                    Exit Select
                Case 4
                    SidType = "Alias"
                    Exit Select
                Case 5
                    SidType = "Well Known Sid"
                    Exit Select
                Case 6
                    SidType = "Deleted Account"
                    Exit Select
                Case 7
                    SidType = "Invalid"
                    Exit Select
                Case 8
                    SidType = "Unknown"
                    Exit Select
                Case 9
                    SidType = "Computer"
                    Exit Select
                Case Else

                    SidType = ""
                    Exit Select
            End Select
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetSidUsage")
        End Try

    End Sub
    ''' <summary>
    ''' Builds the label list for one access mask, with each label followed by "#". For example,
    ''' ReadAndExecute (131241) gives "Traverse Folder / Execute File#List Folder / Read Data#Read
    ''' Attributes#Read Extended Attributes#Read Permissions#". A mask with none of the tested bits
    ''' gives an empty string. An exception also gives an empty string, because sAccessMask is set
    ''' only after the builder is complete.
    ''' </summary>
    Private Function InterpretAccesMaskEffectiveRights(ByVal vAccessMask As FileSystemRights) As String
        Dim sAccessMask As String = String.Empty
        Dim dAccessMasks As New StringBuilder
        Dim delim As String = "#"


        Try

            ' FullControl is a combination of bits, so this test holds only when all of them are
            ' set. In that case the single label "Full Control" stands in for the thirteen
            ' individual ones, and no other bit is examined.
            If ((vAccessMask And FileSystemRights.FullControl) = FileSystemRights.FullControl) Then
                dAccessMasks.Append("Full Control").Append(delim)
            Else
                ' One bit serves both traverse and execute, so one combined label covers both; the
                ' read, write and append pairs below work the same way. Bits that have no label
                ' here, such as Synchronize, never appear in the output.
                If ((vAccessMask And FileSystemRights.ExecuteFile) = FileSystemRights.ExecuteFile AndAlso (vAccessMask And FileSystemRights.ExecuteFile) = FileSystemRights.ExecuteFile) Then
                    dAccessMasks.Append("Traverse Folder / Execute File").Append(delim)
                End If
                If ((vAccessMask And FileSystemRights.ReadData) = FileSystemRights.ReadData AndAlso (vAccessMask And FileSystemRights.ReadData) = FileSystemRights.ReadData) Then
                    dAccessMasks.Append("List Folder / Read Data").Append(delim)
                End If
                If ((vAccessMask And FileSystemRights.ReadAttributes) = FileSystemRights.ReadAttributes) Then
                    dAccessMasks.Append("Read Attributes").Append(delim)
                End If
                If ((vAccessMask And FileSystemRights.ReadExtendedAttributes) = FileSystemRights.ReadExtendedAttributes) Then
                    dAccessMasks.Append("Read Extended Attributes").Append(delim)
                End If
                If ((vAccessMask And FileSystemRights.WriteData) = FileSystemRights.WriteData AndAlso (vAccessMask And FileSystemRights.WriteData) = FileSystemRights.WriteData) Then
                    dAccessMasks.Append("Create Files / Write Data").Append(delim)
                End If
                If ((vAccessMask And FileSystemRights.AppendData) = FileSystemRights.AppendData AndAlso (vAccessMask And FileSystemRights.AppendData) = FileSystemRights.AppendData) Then
                    dAccessMasks.Append("Create Folders / Append Data").Append(delim)
                End If
                If ((vAccessMask And FileSystemRights.WriteAttributes) = FileSystemRights.WriteAttributes) Then
                    dAccessMasks.Append("Write Attributes").Append(delim)
                End If
                If ((vAccessMask And FileSystemRights.WriteExtendedAttributes) = FileSystemRights.WriteExtendedAttributes) Then
                    dAccessMasks.Append("Write Extended Attributes").Append(delim)
                End If
                If ((vAccessMask And FileSystemRights.DeleteSubdirectoriesAndFiles) = FileSystemRights.DeleteSubdirectoriesAndFiles) Then
                    dAccessMasks.Append("Delete Subfolders and Files").Append(delim)
                End If
                If ((vAccessMask And FileSystemRights.Delete) = FileSystemRights.Delete) Then
                    dAccessMasks.Append("Delete").Append(delim)
                End If
                If ((vAccessMask And FileSystemRights.ReadPermissions) = FileSystemRights.ReadPermissions) Then
                    dAccessMasks.Append("Read Permissions").Append(delim)
                End If
                If ((vAccessMask And FileSystemRights.ChangePermissions) = FileSystemRights.ChangePermissions) Then
                    dAccessMasks.Append("Change Permissions").Append(delim)
                End If
                If ((vAccessMask And FileSystemRights.TakeOwnership) = FileSystemRights.TakeOwnership) Then
                    dAccessMasks.Append("Take Ownership").Append(delim)
                End If

            End If

            sAccessMask = dAccessMasks.ToString()

        Catch ex As System.Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "InterpretAccesMaskEffectiveRights")
        End Try


        Return sAccessMask
    End Function

    ''' <summary>
    ''' Runs the same bit walk as InterpretAccesMaskEffectiveRights, then applies corrections for
    ''' specific raw mask values.
    ''' </summary>
    Private Function InterpretAccesMaskEffectiveRightsSearch(ByVal vAccessMask As System.Security.AccessControl.FileSystemRights) As String
        Dim sAccessMask As String = String.Empty
        Dim dAccessMasks As New StringBuilder
        Dim delim As String = "#"
        Try

            If ((vAccessMask And FileSystemRights.FullControl) = FileSystemRights.FullControl) Then
                dAccessMasks.Append("Full Control").Append(delim)
            Else
                If ((vAccessMask And FileSystemRights.ExecuteFile) = FileSystemRights.ExecuteFile _
                    AndAlso (vAccessMask And FileSystemRights.ExecuteFile) = FileSystemRights.ExecuteFile) Then
                    dAccessMasks.Append("Traverse Folder / Execute File").Append(delim)
                End If
                If ((vAccessMask And FileSystemRights.ReadData) = FileSystemRights.ReadData _
                    AndAlso (vAccessMask And FileSystemRights.ReadData) = FileSystemRights.ReadData) Then
                    dAccessMasks.Append("List Folder / Read Data").Append(delim)
                End If
                If ((vAccessMask And FileSystemRights.ReadAttributes) = FileSystemRights.ReadAttributes) Then
                    dAccessMasks.Append("Read Attributes").Append(delim)
                End If
                If ((vAccessMask And FileSystemRights.ReadExtendedAttributes) = FileSystemRights.ReadExtendedAttributes) Then
                    dAccessMasks.Append("Read Extended Attributes").Append(delim)
                End If
                If ((vAccessMask And FileSystemRights.WriteData) = FileSystemRights.WriteData _
                    AndAlso (vAccessMask And FileSystemRights.WriteData) = FileSystemRights.WriteData) Then
                    dAccessMasks.Append("Create Files / Write Data").Append(delim)
                End If
                If ((vAccessMask And FileSystemRights.AppendData) = FileSystemRights.AppendData _
                    AndAlso (vAccessMask And FileSystemRights.AppendData) = FileSystemRights.AppendData) Then
                    dAccessMasks.Append("Create Folders / Append Data").Append(delim)
                End If
                If ((vAccessMask And FileSystemRights.WriteAttributes) = FileSystemRights.WriteAttributes) Then
                    dAccessMasks.Append("Write Attributes").Append(delim)
                End If
                If ((vAccessMask And FileSystemRights.WriteExtendedAttributes) = FileSystemRights.WriteExtendedAttributes) Then
                    dAccessMasks.Append("Write Extended Attributes").Append(delim)
                End If
                If ((vAccessMask And FileSystemRights.DeleteSubdirectoriesAndFiles) = FileSystemRights.DeleteSubdirectoriesAndFiles) Then
                    dAccessMasks.Append("Delete Subfolders and Files").Append(delim)
                End If
                If ((vAccessMask And FileSystemRights.Delete) = FileSystemRights.Delete) Then
                    dAccessMasks.Append("Delete").Append(delim)
                End If
                If ((vAccessMask And FileSystemRights.ReadPermissions) = FileSystemRights.ReadPermissions) Then
                    dAccessMasks.Append("Read Permissions").Append(delim)
                End If
                If ((vAccessMask And FileSystemRights.ChangePermissions) = FileSystemRights.ChangePermissions) Then
                    dAccessMasks.Append("Change Permissions").Append(delim)
                End If
                If ((vAccessMask And FileSystemRights.TakeOwnership) = FileSystemRights.TakeOwnership) Then
                    dAccessMasks.Append("Take Ownership").Append(delim)
                End If

            End If

            ' This branch is reached only when no labelled bit matched. A mask equal to 268435456,
            ' which is bit 28 alone, is then reported as "Full Control". Any other unmatched value
            ' stays empty at this point.
            If String.IsNullOrEmpty(dAccessMasks.ToString()) Then
                If CLng(vAccessMask) = 268435456 Then
                    dAccessMasks.Append("Full Control").Append(delim)
                End If
            End If

            If vAccessMask = -1610612736 Or -536805376 Then
                ' For exactly these two values, the text built so far is discarded (Length = 0)
                ' and replaced by a single label ending in "M". Every other value keeps the text
                ' from the steps above.
                Select Case CLng(vAccessMask)
                    Case -1610612736
                        dAccessMasks.Length = 0
                        dAccessMasks.Append("Read and ExecuteM").Append(delim)
                        Exit Select
                    Case -536805376
                        dAccessMasks.Length = 0
                        dAccessMasks.Append("ModifyM").Append(delim)
                        Exit Select
                End Select
            End If
            sAccessMask = dAccessMasks.ToString()

        Catch ex As System.Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "InterpretAccesMaskEffectiveRightsSearch")
        End Try


        Return sAccessMask
    End Function

    ''' <summary>
    ''' Works like InterpretAccesMaskEffectiveRights, except that a mask producing no label gets a
    ''' second pass. In that pass its high bits are expanded into specific rights and translated
    ''' again.
    ''' </summary>
    Private Function InterpretDocSearchAccesMaskEffectiveRights(ByVal vAccessMask As System.Security.AccessControl.FileSystemRights) As String
        Dim sAccessMask As String = String.Empty
        Dim dAccessMasks As New StringBuilder

        Dim delim As String = "#"
        Try

            If ((vAccessMask And FileSystemRights.FullControl) = FileSystemRights.FullControl) Then
                dAccessMasks.Append("Full Control").Append(delim)
            Else
                If ((vAccessMask And FileSystemRights.ExecuteFile) = FileSystemRights.ExecuteFile _
                    AndAlso (vAccessMask And FileSystemRights.ExecuteFile) = FileSystemRights.ExecuteFile) Then
                    dAccessMasks.Append("Traverse Folder / Execute File").Append(delim)
                End If
                If ((vAccessMask And FileSystemRights.ReadData) = FileSystemRights.ReadData _
                    AndAlso (vAccessMask And FileSystemRights.ReadData) = FileSystemRights.ReadData) Then
                    dAccessMasks.Append("List Folder / Read Data").Append(delim)
                End If
                If ((vAccessMask And FileSystemRights.ReadAttributes) = FileSystemRights.ReadAttributes) Then
                    dAccessMasks.Append("Read Attributes").Append(delim)
                End If
                If ((vAccessMask And FileSystemRights.ReadExtendedAttributes) = FileSystemRights.ReadExtendedAttributes) Then
                    dAccessMasks.Append("Read Extended Attributes").Append(delim)
                End If
                If ((vAccessMask And FileSystemRights.WriteData) = FileSystemRights.WriteData _
                    AndAlso (vAccessMask And FileSystemRights.WriteData) = FileSystemRights.WriteData) Then
                    dAccessMasks.Append("Create Files / Write Data").Append(delim)
                End If
                If ((vAccessMask And FileSystemRights.AppendData) = FileSystemRights.AppendData _
                    AndAlso (vAccessMask And FileSystemRights.AppendData) = FileSystemRights.AppendData) Then
                    dAccessMasks.Append("Create Folders / Append Data").Append(delim)
                End If
                If ((vAccessMask And FileSystemRights.WriteAttributes) = FileSystemRights.WriteAttributes) Then
                    dAccessMasks.Append("Write Attributes").Append(delim)
                End If
                If ((vAccessMask And FileSystemRights.WriteExtendedAttributes) = FileSystemRights.WriteExtendedAttributes) Then
                    dAccessMasks.Append("Write Extended Attributes").Append(delim)
                End If
                If ((vAccessMask And FileSystemRights.DeleteSubdirectoriesAndFiles) = FileSystemRights.DeleteSubdirectoriesAndFiles) Then
                    dAccessMasks.Append("Delete Subfolders and Files").Append(delim)
                End If
                If ((vAccessMask And FileSystemRights.Delete) = FileSystemRights.Delete) Then
                    dAccessMasks.Append("Delete").Append(delim)
                End If
                If ((vAccessMask And FileSystemRights.ReadPermissions) = FileSystemRights.ReadPermissions) Then
                    dAccessMasks.Append("Read Permissions").Append(delim)
                End If
                If ((vAccessMask And FileSystemRights.ChangePermissions) = FileSystemRights.ChangePermissions) Then
                    dAccessMasks.Append("Change Permissions").Append(delim)
                End If
                If ((vAccessMask And FileSystemRights.TakeOwnership) = FileSystemRights.TakeOwnership) Then
                    dAccessMasks.Append("Take Ownership").Append(delim)
                End If

            End If

            ' Example: a mask of &H80000000 alone matches nothing in the first pass. It maps to
            ' ReadData, ReadAttributes, ReadExtendedAttributes, ReadPermissions and Synchronize,
            ' and comes out as "List Folder / Read Data#Read Attributes#Read Extended
            ' Attributes#Read Permissions#". If the first pass found any label, the high bits of
            ' the mask are never looked at.
            If String.IsNullOrEmpty(dAccessMasks.ToString()) Then
                Dim fileSysRights As System.Security.AccessControl.FileSystemRights = MapGenericRightsToFileSystemRights(vAccessMask)
                dAccessMasks.Append(TranslateAccessmask(fileSysRights))
            End If
            sAccessMask = dAccessMasks.ToString()

        Catch ex As System.Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "InterpretAccesMaskEffectiveRightsSearch")
        End Try


        Return sAccessMask
    End Function

    ''' <summary>
    ''' Translates bits to labels in the same order, with the same "#" terminator, as the other
    ''' interpreters. InterpretDocSearchAccesMaskEffectiveRights uses it for the mapped mask.
    ''' </summary>
    Private Function TranslateAccessmask(ByVal vAccessMask As System.Security.AccessControl.FileSystemRights) As String
        Dim dAccessMasks As New StringBuilder
        Dim delim As String = "#"
        Dim sAccessMask As String
        Try

            If ((vAccessMask And FileSystemRights.FullControl) = FileSystemRights.FullControl) Then
                dAccessMasks.Append("Full Control").Append(delim)
            Else
                If ((vAccessMask And FileSystemRights.ExecuteFile) = FileSystemRights.ExecuteFile _
                    AndAlso (vAccessMask And FileSystemRights.ExecuteFile) = FileSystemRights.ExecuteFile) Then
                    dAccessMasks.Append("Traverse Folder / Execute File").Append(delim)
                End If
                If ((vAccessMask And FileSystemRights.ReadData) = FileSystemRights.ReadData _
                    AndAlso (vAccessMask And FileSystemRights.ReadData) = FileSystemRights.ReadData) Then
                    dAccessMasks.Append("List Folder / Read Data").Append(delim)
                End If
                If ((vAccessMask And FileSystemRights.ReadAttributes) = FileSystemRights.ReadAttributes) Then
                    dAccessMasks.Append("Read Attributes").Append(delim)
                End If
                If ((vAccessMask And FileSystemRights.ReadExtendedAttributes) = FileSystemRights.ReadExtendedAttributes) Then
                    dAccessMasks.Append("Read Extended Attributes").Append(delim)
                End If
                If ((vAccessMask And FileSystemRights.WriteData) = FileSystemRights.WriteData _
                    AndAlso (vAccessMask And FileSystemRights.WriteData) = FileSystemRights.WriteData) Then
                    dAccessMasks.Append("Create Files / Write Data").Append(delim)
                End If
                If ((vAccessMask And FileSystemRights.AppendData) = FileSystemRights.AppendData _
                    AndAlso (vAccessMask And FileSystemRights.AppendData) = FileSystemRights.AppendData) Then
                    dAccessMasks.Append("Create Folders / Append Data").Append(delim)
                End If
                If ((vAccessMask And FileSystemRights.WriteAttributes) = FileSystemRights.WriteAttributes) Then
                    dAccessMasks.Append("Write Attributes").Append(delim)
                End If
                If ((vAccessMask And FileSystemRights.WriteExtendedAttributes) = FileSystemRights.WriteExtendedAttributes) Then
                    dAccessMasks.Append("Write Extended Attributes").Append(delim)
                End If
                If ((vAccessMask And FileSystemRights.DeleteSubdirectoriesAndFiles) = FileSystemRights.DeleteSubdirectoriesAndFiles) Then
                    dAccessMasks.Append("Delete Subfolders and Files").Append(delim)
                End If
                If ((vAccessMask And FileSystemRights.Delete) = FileSystemRights.Delete) Then
                    dAccessMasks.Append("Delete").Append(delim)
                End If
                If ((vAccessMask And FileSystemRights.ReadPermissions) = FileSystemRights.ReadPermissions) Then
                    dAccessMasks.Append("Read Permissions").Append(delim)
                End If
                If ((vAccessMask And FileSystemRights.ChangePermissions) = FileSystemRights.ChangePermissions) Then
                    dAccessMasks.Append("Change Permissions").Append(delim)
                End If
                If ((vAccessMask And FileSystemRights.TakeOwnership) = FileSystemRights.TakeOwnership) Then
                    dAccessMasks.Append("Take Ownership").Append(delim)
                End If

            End If

        Catch ex As System.Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "TranslateAccessmask")
        End Try

        ' This read happens after the Try. If an exception occurs midway, the labels appended
        ' before it are still returned rather than an empty string.
        sAccessMask = dAccessMasks.ToString()
        Return sAccessMask
    End Function

    ''' <summary>
    ''' Shared, so it uses no instance state. It starts from zero and ORs in a fixed set of specific
    ''' rights for each of bits 29, 31, 30 and 28 that is present. All other bits of OriginalRights
    ''' are dropped, including any specific rights already set. Example: &amp;HA0000000 (bits 31 and
    ''' 29) yields ReadData, ReadAttributes, ReadExtendedAttributes, ReadPermissions, ExecuteFile
    ''' and Synchronize.
    ''' </summary>
    Public Shared Function MapGenericRightsToFileSystemRights(ByVal OriginalRights As [FileSystemRights]) As [FileSystemRights]
        ' New FileSystemRights() is the enum's zero value, so a mask with none of the four tested
        ' bits returns 0. TranslateAccessmask then turns that 0 into an empty string.
        Dim Rights As [FileSystemRights] = New [FileSystemRights]()

        If ((OriginalRights And CType(536870912, [FileSystemRights])) <> 0) Then
            Rights = Rights Or ([FileSystemRights].ReadAttributes Or ([FileSystemRights].ReadPermissions Or ([FileSystemRights].ExecuteFile Or [FileSystemRights].Synchronize)))
        End If

        If ((OriginalRights And CType(&H80000000, [FileSystemRights])) <> 0) Then
            Rights = Rights Or ([FileSystemRights].ReadAttributes Or ([FileSystemRights].ReadPermissions Or ([FileSystemRights].ReadExtendedAttributes Or ([FileSystemRights].ReadData Or [FileSystemRights].Synchronize))))
        End If

        If ((OriginalRights And CType(1073741824, [FileSystemRights])) <> 0) Then
            Rights = Rights Or ([FileSystemRights].AppendData Or ([FileSystemRights].WriteAttributes Or ([FileSystemRights].ReadPermissions Or ([FileSystemRights].WriteData Or ([FileSystemRights].WriteExtendedAttributes Or [FileSystemRights].Synchronize)))))
        End If

        ' Bit 28 maps straight to FullControl, so TranslateAccessmask prints only the single "Full
        ' Control" label, whatever other bits are set.
        If ((OriginalRights And CType(268435456, [FileSystemRights])) <> 0) Then
            Rights = Rights Or [FileSystemRights].FullControl
        End If

        Return Rights
    End Function

    ''' <summary>
    ''' Resolves both names to paths and appends the member's path to strtraversedpath. It then
    ''' chooses a lookup by where the query runs. Off the domain controller, local groups go through
    ''' GetMembershipForLocalGroups and non-local accounts through GetUserMembershipFromDCgroups. On
    ''' the domain controller, only the domain lookup is used. Returns False when a stop has been
    ''' requested or when no branch applies.
    ''' </summary>
    Private Function CheckNestedGroupMemberShip(ByVal containter As String, ByVal groupmem As String, ByRef strtraversedpath As String) As Boolean
        Dim IsNestedGrp As Boolean = False
        Dim GroupMemberspath As String = String.Empty
        Dim GroupMembers As String = String.Empty
        Try
            ' The path resolved from containter goes into GroupMembers, and the path resolved from
            ' groupmem goes into GroupMemberspath. GroupMemberspath is the one tested as a local
            ' group and passed first to the lookups.
            CheckForresultPath(containter, AssignedServerName, GroupMembers)
            CheckForresultPath(groupmem, AssignedServerName, GroupMemberspath)
            ' strtraversedpath is ByRef and only grows here. Repeated calls from nested lookups
            ' therefore build up the whole chain of visited paths in the caller's string.
            strtraversedpath = strtraversedpath & GroupMemberspath
            If mblnStopRequested = False Then
                If IsGuestAccount(containter) = False Then
                    If AssignedServerName <> AssignedDomainController Then
                        If Me.IsLocalGroup(GroupMemberspath) Then
                            GroupMemberspath = GroupMemberspath.Replace("\", "/")
                            GroupMembers = GroupMembers.Replace("\", "/")
                            IsNestedGrp = GetMembershipForLocalGroups(GroupMemberspath, GroupMembers, strtraversedpath)
                        ElseIf IslocalMachineuser(GroupMembers) = False Then
                            IsNestedGrp = GetUserMembershipFromDCgroups(GroupMemberspath, GroupMembers, strtraversedpath)
                        End If
                    Else
                        IsNestedGrp = GetUserMembershipFromDCgroups(GroupMemberspath, GroupMembers, strtraversedpath)
                    End If
                ElseIf AssignedServerName <> AssignedDomainController Then
                    If IslocalMachineuser(GroupMemberspath) Then
                        GroupMemberspath = GroupMemberspath.Replace("\", "/")
                        GroupMembers = GroupMembers.Replace("\", "/")
                        IsNestedGrp = GetMembershipForLocalGroups(GroupMemberspath, GroupMembers, strtraversedpath)
                    End If
                End If
            End If

        Catch ex As System.Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "CheckNestedGroupMemberShip")

        Finally

        End Try
        Return IsNestedGrp
    End Function
    ''' <summary>
    ''' Returns True when every entry is an empty string. That covers a zero-length array and the
    ''' result of splitting an empty label list, which is {""}. A Nothing array raises an exception
    ''' inside the Try, which is logged, and the result stays False.
    ''' </summary>
    Private Function IsEmptyList(ByVal rights As String()) As Boolean
        Dim boolval As Boolean
        Dim lstRights = New List(Of String)()
        Try
            For ii As Integer = 0 To (rights.Length) - 1

                If (rights(ii) <> "") Then
                    lstRights.Add(rights(ii))
                End If
            Next
            If lstRights.Count > 0 Then
                boolval = False
            Else
                boolval = True
            End If
        Catch ex As System.Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "IsEmptyList")

        End Try
        Return boolval
    End Function
    ''' <summary>
    ''' Returns True only when all thirteen individual labels appear among the non-empty entries. A
    ''' split list that reached full rights bit by bit therefore counts, but a list holding only
    ''' "Full Control" does not. An empty or Nothing array gives False; the array is read but never
    ''' changed despite ByRef.
    ''' </summary>
    Private Function ISFULLCONTROL(ByRef rights As String()) As Boolean
        Dim boolval As Boolean
        Dim FUllcontrollist = New List(Of String)()
        Dim lststr = New List(Of String)()

        Try

            FUllcontrollist.Add("Traverse Folder / Execute File")
            FUllcontrollist.Add("List Folder / Read Data")
            FUllcontrollist.Add("Read Attributes")
            FUllcontrollist.Add("Read Extended Attributes")
            FUllcontrollist.Add("Create Files / Write Data")
            FUllcontrollist.Add("Create Folders / Append Data")
            FUllcontrollist.Add("Write Attributes")
            FUllcontrollist.Add("Write Extended Attributes")
            FUllcontrollist.Add("Delete Subfolders and Files")
            FUllcontrollist.Add("Delete")
            FUllcontrollist.Add("Read Permissions")
            FUllcontrollist.Add("Change Permissions")
            FUllcontrollist.Add("Take Ownership")
            For Each r As String In rights
                If r <> "" Then
                    lststr.Add(r)
                End If
            Next

            ' Stops at the first missing label. boolval is left True only if the loop finishes
            ' with every label found.
            For Each r As String In FUllcontrollist
                If lststr.Contains(r) Then
                    boolval = True
                Else
                    boolval = False
                    Exit For
                End If
            Next
        Catch ex As System.Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "ISFULLCONTROL")


        Finally
            FUllcontrollist = Nothing

        End Try

        Return boolval

    End Function
    ''' <summary>
    ''' Does its work only when the assigned server is the domain controller; elsewhere it returns
    ''' False without any lookup. A user counts as an administrator when its token matches the
    ''' administrators group's token. Failing that, the user counts when the group answers an
    ''' ismember query for the user's path with True.
    ''' </summary>
    Public Function IsMemberOfAdminstrator(ByVal userpath As String) As Boolean
        Dim IsAdmin = False
        Dim result As Object
        Dim AdminsgroupPath As String = String.Empty
        Dim sUserPath As String = String.Empty
        Dim TokenValueGroupPath As String = String.Empty
        Dim GroupType As System.Int32
        Dim token1 As Integer = 0, token2 As Integer = 0
        Dim ds As DirectoryEntry
        Try
            If AssignedServerName = AssignedDomainController Then
                ' Both the group lookup and the user lookup must produce a non-empty path. If
                ' either is empty, the method ends with False.
                CheckForresultPath("BUILTIN/ADMINISTRATORS", AdminsgroupPath)
                If AdminsgroupPath <> "" Then
                    GetUserADsPath(userpath, sUserPath)
                    If sUserPath <> "" Then
                        GetGroupTokenFrompath(AdminsgroupPath, token1)
                        GetUserTokenFormPath(sUserPath, token2)
                        ' Tokens are compared only when at least one is non-zero, so two failed
                        ' lookups that both leave 0 are not taken as a match.
                        If Not (token1 = 0 And token2 = 0) Then
                            If token1 = token2 Then
                                IsAdmin = True
                                Exit Try
                            End If
                        End If
                        ' When GetGroupTypeFromPath reports 2, the ismember query is skipped and
                        ' the result stays False.
                        GetGroupTypeFromPath(AdminsgroupPath, GroupType)
                        If GroupType <> 2 Then
                            ' With mblnHasRights True the entry binds under the current security context.
                            ' Otherwise mstrDomainUserName and mstrDomainPassword are passed as user name and password.
                            If mblnHasRights Then
                                ds = New DirectoryEntry(AdminsgroupPath)
                            Else
                                ds = New DirectoryEntry(AdminsgroupPath, mstrDomainUserName, mstrDomainPassword)
                            End If
                            ' Invoke calls the directory object's own ismember method late-bound.
                            ' The answer comes back as Object and is compared to True without a
                            ' typed cast.
                            result = ds.Invoke("ismember", sUserPath)
                            If result = True Then
                                IsAdmin = True
                                Exit Try
                            End If
                        End If
                    End If
                End If
            End If

        Catch ex As System.Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "IsMemberofAdministratorsGroup")


        Finally
            result = Nothing
            sUserPath = Nothing
            AdminsgroupPath = Nothing
            TokenValueGroupPath = Nothing
            ' ds stays Nothing whenever the ismember branch was not reached. This check lets
            ' Finally run on every exit, including Exit Try.
            If ds IsNot Nothing Then ds.Dispose()
            ds = Nothing
        End Try

        Return IsAdmin
    End Function

    Public Function GetMembershipForLocalGroupstestcode(ByRef GroupPath As String, ByVal userpath As String, ByRef strtraversedpath As String) As Boolean
        Dim result As Object
        Dim namspace = "WinNT://"
        Dim isGroupval = False
        Dim groupEntry As System.DirectoryServices.DirectoryEntry

        Dim grpName As String = String.Empty

        Dim childvar As String = Nothing
        Try
            ' A GroupPath that does not mention the assigned server is reduced to its group name
            ' and rebound under that server. Otherwise the whole path is used as given after the
            ' prefix.
            If Not ContainsText(GroupPath, AssignedServerName) Then
                GetGroupName(GroupPath, grpName)
                groupEntry = New System.DirectoryServices.DirectoryEntry(namspace & AssignedServerName & "/" & grpName)

            Else
                groupEntry = New System.DirectoryServices.DirectoryEntry(namspace & GroupPath)
            End If
            If groupEntry.SchemaClassName = "Group" Then
                childvar = namspace & userpath

                result = groupEntry.Invoke("ismember", childvar)
                If result = True Then
                    isGroupval = True


                    ' Exit Function inside the Try still runs Finally, so the entry is disposed on
                    ' the direct-hit exit as well.
                    GetMembershipForLocalGroupstestcode = isGroupval
                    Exit Function
                Else

                    ' Only a negative direct answer reaches the nested check. An exception in the
                    ' direct query skips it and returns False.
                    If CheckNestedGroupMemberShip(GroupPath, userpath, strtraversedpath) = True Then
                        isGroupval = True
                    End If
                End If
            End If
        Catch ex As System.Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetMembershipForLocalGroups")
        Finally
            ' groupEntry is still Nothing if an exception was thrown before it was assigned, which
            ' is why this check is needed.
            If groupEntry IsNot Nothing Then groupEntry.Dispose()
        End Try
        GetMembershipForLocalGroupstestcode = isGroupval
    End Function

End Class
