' Helpers for report-selection screens that cascade check marks through tree nodes, copy form
' choices into shared state, check user-typed names, prune report entries from lists and build a
' default schedule. The downward setters push one check state onto descendants and return how many
' nodes changed. The upward setters recompute a parent's check mark from its direct children.
' SetResourceProperties and SetDomain_Host read from or write to the shared GObj_DataHandler, and
' log errors instead of raising them. With Option Compare Binary, the string cases in Select Case
' and "=" comparisons are case-sensitive.
Option Compare Binary
Option Strict Off
Option Explicit On

Imports NTFSSecurityManagementSuiteCommon.mVariables
Imports System.Windows.Forms
Imports NTFSSecurityManagementSuiteCommon

Namespace NtfsSecurityReports
Partial Module ReportHelpers

    ''' <summary>
    ''' Touches only the direct children of ANode, not deeper levels. blnCheck is late-bound and
    ''' reduced to a Boolean by IIf. Returns the number of children whose state actually changed:
    ''' with three children, one already checked, and blnCheck True, the result is 2.
    ''' </summary>
    Public Function SetChildNodesCheckBox(ByRef ANode As Windows.Forms.TreeNode, ByRef blnCheck As Object) As Short

        Dim LNode_Loop As Windows.Forms.TreeNode
        Dim LInt_Selected As Short

        LNode_Loop = ANode.FirstNode

        Do While Not LNode_Loop Is Nothing

            ' Counting before assigning is what lets unchanged nodes be left out of the total.
            If LNode_Loop.Checked <> IIf(blnCheck, True, False) Then
                LInt_Selected = LInt_Selected + 1
            End If

            LNode_Loop.Checked = IIf(blnCheck, True, False)

            LNode_Loop = LNode_Loop.NextNode

        Loop

        SetChildNodesCheckBox = LInt_Selected

    End Function

    ''' <summary>
    ''' Cascades blnCheck through three levels below ANode (children, grandchildren,
    ''' great-grandchildren) and leaves deeper nodes alone. The return value counts each node whose
    ''' state flipped.
    ''' </summary>
    Public Function SetChildNodes(ByRef ANode As Windows.Forms.TreeNode, ByRef blnCheck As Boolean) As Short

        Dim LNode_SubSub, LNode_Loop, LNode_LoopSub As Windows.Forms.TreeNode
        Dim LInt_Selected As Short

        LNode_Loop = ANode.FirstNode

        Do While Not LNode_Loop Is Nothing

            If LNode_Loop.GetNodeCount(False) > 0 Then

                ' The test holds for either state, so every child with children of its own is set
                ' before its subtree is walked.
                If LNode_Loop.Checked Or LNode_Loop.Checked = False Then

                    If LNode_Loop.Checked <> IIf(blnCheck, True, False) Then

                        LInt_Selected = LInt_Selected + 1

                    End If

                    LNode_Loop.Checked = IIf(blnCheck, True, False)

                End If

                LNode_LoopSub = LNode_Loop.FirstNode

                Do While Not LNode_LoopSub Is Nothing

                    If LNode_LoopSub.Checked Or LNode_LoopSub.Checked = False Then

                        If LNode_LoopSub.Checked <> IIf(blnCheck, True, False) Then

                            LInt_Selected = LInt_Selected + 1

                        End If

                        LNode_LoopSub.Checked = IIf(blnCheck, True, False)

                    End If

                    ' A grandchild without children is handled again in the Else branch below. It
                    ' already holds the target state by then, so the counter is not raised twice.
                    If LNode_LoopSub.GetNodeCount(False) > 0 Then

                        LNode_SubSub = LNode_LoopSub.FirstNode

                        Do While Not LNode_SubSub Is Nothing

                            If LNode_SubSub.Checked Or LNode_SubSub.Checked = False Then

                                If LNode_SubSub.Checked <> IIf(blnCheck, True, False) Then

                                    LInt_Selected = LInt_Selected + 1

                                End If

                                LNode_SubSub.Checked = IIf(blnCheck, True, False)

                            End If

                            LNode_SubSub = LNode_SubSub.NextNode

                        Loop

                    Else

                        If LNode_LoopSub.Checked Or LNode_LoopSub.Checked = False Then

                            If LNode_LoopSub.Checked <> IIf(blnCheck, True, False) Then

                                LInt_Selected = LInt_Selected + 1

                            End If

                            LNode_LoopSub.Checked = IIf(blnCheck, True, False)

                        End If

                    End If

                    LNode_LoopSub = LNode_LoopSub.NextNode

                Loop

            Else

                If LNode_Loop.Checked Or LNode_Loop.Checked = False Then

                    If LNode_Loop.Checked <> IIf(blnCheck, True, False) Then

                        LInt_Selected = LInt_Selected + 1

                    End If

                    LNode_Loop.Checked = IIf(blnCheck, True, False)

                End If

            End If

            LNode_Loop = LNode_Loop.NextNode

        Loop

        SetChildNodes = LInt_Selected

    End Function

    ''' <summary>
    ''' Walks from ANode's parent up to the root, checking each ancestor only when all of its direct
    ''' children are checked. Because the loop goes upward, each level is recomputed from states
    ''' already updated below it.
    ''' </summary>
    Public Sub SetParentNode(ByRef ANode As Windows.Forms.TreeNode)

        Dim LNode_Loop As Windows.Forms.TreeNode
        If ANode.Parent Is Nothing Then Exit Sub
        If ANode.Checked And ANode.Checked = False Then Exit Sub

        LNode_Loop = ANode.Parent

        Do While Not LNode_Loop Is Nothing

            ' GetNodeCount(False) counts only direct children, so grandchildren affect an ancestor
            ' only through their parent's check mark.
            If LNode_Loop.GetNodeCount(False) = GetChildSelCount(LNode_Loop) Then
                LNode_Loop.Checked = True
            Else
                LNode_Loop.Checked = False
            End If

            LNode_Loop = LNode_Loop.Parent

        Loop

    End Sub

    ''' <summary>
    ''' Updates only the immediate parent, not further ancestors. The parent always has ANode as a
    ''' child, which meets GetChildSelCountForCheckedTree's need for at least one child.
    ''' </summary>
    Public Sub SetParentNodeCheckBox(ByRef ANode As Windows.Forms.TreeNode)

        Dim LInt_Count As Integer

        If ANode.Parent Is Nothing Then Exit Sub

        LInt_Count = ANode.Parent.GetNodeCount(False)

        If LInt_Count = GetChildSelCountForCheckedTree(ANode.Parent) Then
            ANode.Parent.Checked = True
        Else
            ANode.Parent.Checked = False
        End If

    End Sub

    ''' <summary>
    ''' Counts checked direct children. The post-tested loop reads FirstNode before testing it, so a
    ''' node with no children raises an error here.
    ''' </summary>
    Public Function GetChildSelCountForCheckedTree(ByRef ANode As Windows.Forms.TreeNode) As Short

        Dim LNode_Loop As Windows.Forms.TreeNode
        Dim LInt_Selected As Short

        LNode_Loop = ANode.FirstNode


        Do
            If LNode_Loop.Checked Then
                LInt_Selected = LInt_Selected + 1
            End If

            LNode_Loop = LNode_Loop.NextNode

        Loop While Not LNode_Loop Is Nothing

        GetChildSelCountForCheckedTree = LInt_Selected

    End Function

    ''' <summary>
    ''' Copies the form's scan options onto a late-bound collector, choosing them by resource kind.
    ''' Any other kind leaves the collector unchanged. A missing property or unset GFrm goes to the
    ''' error handler and is logged, not raised.
    ''' </summary>
    Public Sub SetResourceProperties(ByRef LObj_Collector As Object, ByRef AStr_Resource As String)

        On Error GoTo Err_Reset

        Select Case AStr_Resource
            Case "Resources"

                LObj_Collector.ListOfShares = GObj_DataHandler.GFrm.ListOfShares
                LObj_Collector.ListOption = GObj_DataHandler.GFrm.ListOption
                LObj_Collector.ListWhat = GObj_DataHandler.GFrm.ListWhat
                LObj_Collector.Enumerate = GObj_DataHandler.GFrm.Enumerate
                LObj_Collector.SubFolderLevel = GObj_DataHandler.GFrm.SubFolderLevel
                LObj_Collector.HideIdenticalPermissions = GObj_DataHandler.GFrm.HideIdenticalPermissions

            Case "Registrys"
                LObj_Collector.RegDisplayType = GObj_DataHandler.GFrm.DisplayType
        End Select

        Exit Sub

Err_Reset:

        WriteToLog(Err.Number, Err.Description, "mGlob", "SetResourceProperties")

    End Sub

    ''' <summary>
    ''' Derives the domain and host for the selected tree node and stores them in GObj_DataHandler
    ''' for later steps. If ATree has no SelectedNode, or a Mid length goes negative, the error is
    ''' logged and the values set so far stay in place.
    ''' </summary>
    Public Sub SetDomain_Host(ByRef ATree As Windows.Forms.TreeView, ByRef AStr_Resource As String)

        On Error GoTo Err_Reset

        If ATree Is Nothing Then Exit Sub

        With ATree

            Select Case AStr_Resource
                Case "Registrys"
                    ' These defaults stay in force unless one of the image-key cases below
                    ' overrides them.
                    GObj_DataHandler.GStr_Domain = .SelectedNode.Text
                    GObj_DataHandler.GStr_Host = ""

                    If .SelectedNode.Name = "" And .SelectedNode.ImageKey = "computers" Then
                        GObj_DataHandler.GStr_Domain = .SelectedNode.Text
                        GObj_DataHandler.GStr_Host = ""
                    ElseIf .SelectedNode.ImageKey = "greencomputer" Then
                        ' The host is the text after the first backslash, or the whole text when
                        ' there is none.
                        GObj_DataHandler.GStr_Host = IIf(InStr(.SelectedNode.Text, "\") = 0, .SelectedNode.Text, Mid(.SelectedNode.Text, InStr(.SelectedNode.Text, "\") + 1))
                        ' Takes the node's Name from its second character up to the first
                        ' backslash. For Name "cDOM\PC", InStr gives 5, so Mid(Name, 2, 3) yields
                        ' "DOM".
                        GObj_DataHandler.GStr_Domain = Mid(.SelectedNode.Name, 2, InStr(.SelectedNode.Name, "\") - 2)
                    End If
                Case "Domains", "EnvironmentInfos"
                    GObj_DataHandler.GStr_Domain = .SelectedNode.Text
                    GObj_DataHandler.GStr_Host = ""
                Case "Policies"
                    ' Policy nodes sit under their domain node, so the parent's text is taken as
                    ' the domain.
                    GObj_DataHandler.GStr_Domain = .SelectedNode.Parent.Text
                    GObj_DataHandler.GStr_Host = .SelectedNode.Text
                Case "Users"

                    If .SelectedNode.Parent Is Nothing = False Then
                        GObj_DataHandler.GStr_Domain = .SelectedNode.Parent.Text
                        GObj_DataHandler.GStr_Host = .SelectedNode.Text
                    End If
                Case Else
                    GObj_DataHandler.GStr_Host = IIf(InStr(.SelectedNode.Text, "\") = 0, .SelectedNode.Text, Mid(.SelectedNode.Text, InStr(.SelectedNode.Text, "\") + 1))
                    GObj_DataHandler.GStr_Domain = ""
            End Select

        End With

        Exit Sub

Err_Reset:

        WriteToLog(Err.Number, Err.Description, "mGlob", "SetDomain_Host")

    End Sub

    ''' <summary>
    ''' Counts matches by restarting each search one character past the previous match start, so
    ''' overlapping matches count. For "\\srv" and "\", InStr returns 1, then 2, then 0. The counter
    ''' reaches 3, and the function returns 2.
    ''' </summary>
    Public Function Occurs(ByVal AStr_Source As String, ByVal AStr_Search As String) As Short

        Dim LInt_Counter, LInt_Start As Short

        LInt_Start = 0

        Do
            LInt_Start = InStr(LInt_Start + 1, AStr_Source, AStr_Search)
            LInt_Counter = LInt_Counter + 1
        Loop While LInt_Start

        Occurs = LInt_Counter - 1

    End Function

    ''' <summary>
    ''' Returns True only for a non-empty name containing none of the nine characters tested below.
    ''' It checks characters only.
    ''' </summary>
    Public Function IsValidFileName(ByRef strFileName As String) As Boolean

        IsValidFileName = False
        If Len(strFileName) = 0 Then Exit Function

        If InStr(strFileName, "\") Then Exit Function
        If InStr(strFileName, "/") Then Exit Function
        If InStr(strFileName, ":") Then Exit Function
        If InStr(strFileName, "*") Then Exit Function
        If InStr(strFileName, "?") Then Exit Function
        If InStr(strFileName, Chr(34)) Then Exit Function
        If InStr(strFileName, "<") Then Exit Function
        If InStr(strFileName, ">") Then Exit Function
        If InStr(strFileName, "|") Then Exit Function


        IsValidFileName = True

    End Function

    ''' <summary>
    ''' After trimming, a name fails if it is empty, has more than two backslashes, or has any
    ''' forward slash. It also fails when its first backslash is the last character. "\\srv" passes
    ''' (first backslash at 1, length 5), "srv\" fails (4 = 4), and "srv" passes because InStr
    ''' returns 0.
    ''' </summary>
    Public Function IsValidServerName(ByVal AStr_ServerName As String) As Boolean

        Dim LInt_SlashPos, LIntPos, LIntBackSlatch As Short

        IsValidServerName = False

        AStr_ServerName = Trim(AStr_ServerName)

        If Len(AStr_ServerName) = 0 Then
            Exit Function
        End If

        LIntBackSlatch = Occurs(AStr_ServerName, "\")

        LInt_SlashPos = Occurs(AStr_ServerName, "/")

        If LIntBackSlatch > 2 Or LInt_SlashPos > 0 Then
            Exit Function
        Else
            LIntPos = InStr(AStr_ServerName, "\")

            If LIntPos <> Len(AStr_ServerName) Then

                IsValidServerName = True
            End If
        End If

    End Function

    ''' <summary>
    ''' Only Enter and Space return False, so those are the only keys treated as a selection.
    ''' </summary>
    Public Function IgnoreKeyboardInputForNodeSelection(ByRef KeyCode As Short) As Boolean

        Select Case KeyCode

            Case Keys.Return, Keys.Space
                IgnoreKeyboardInputForNodeSelection = False
            Case Else
                IgnoreKeyboardInputForNodeSelection = True
        End Select

    End Function

    ''' <summary>
    ''' Removes every top-level node whose text equals strReportName exactly. After each removal the
    ''' scan restarts from index 0, because indexes shift once a node is removed. Child nodes are
    ''' not examined.
    ''' </summary>
    Public Sub RemoveReportFromTree(ByRef TreeView As Object, ByRef strReportName As String)

        Dim LSh_Loop As Short
        Dim LStr_Report As String

        With TreeView
            LSh_Loop = 0

            Do While LSh_Loop <= (.Nodes.Count - 1)

                LStr_Report = .Nodes(LSh_Loop).Text
                If LStr_Report = strReportName Then
                    .Nodes.Remove(LSh_Loop)
                    LSh_Loop = 0
                Else
                    LSh_Loop = LSh_Loop + 1
                End If

            Loop
        End With

    End Sub

    ''' <summary>
    ''' Starts at row 1, so row 0 is never compared or removed. After each removal the scan restarts
    ''' at row 1, which removes every row whose first column matches.
    ''' </summary>
    Public Sub RemoveReportFromGrid(ByRef Grd As Object, ByRef strReportName As String)

        Dim LSh_Loop As Short

        With Grd

            LSh_Loop = 1

            Do While LSh_Loop < .Rows

                If .TextMatrix(LSh_Loop, 0) = strReportName Then
                    Call .RemoveItem(LSh_Loop)
                    LSh_Loop = 1
                Else
                    LSh_Loop = LSh_Loop + 1
                End If

            Loop

        End With

    End Sub

    ''' <summary>
    ''' Late-bound, so ListBox must expose Items and SetItemChecked. Every item is set to the same
    ''' state.
    ''' </summary>
    Public Sub SetSelected(ByRef ListBox As Object, ByRef blnSelect As Boolean)

        Dim LSh_Loop As Short

        For LSh_Loop = 0 To ListBox.Items.Count - 1

            ListBox.SetItemChecked(LSh_Loop, blnSelect)

        Next

    End Sub

    ''' <summary>
    ''' The match ignores case because both sides are upper-cased. varIndex is filled only when the
    ''' caller passes a non-Nothing value, and it is left untouched when nothing matches.
    ''' </summary>
    Public Function IsItemPresentInList(ByRef SourceControl As Object, ByVal strItem As String, Optional ByRef varIndex As Object = Nothing) As Boolean

        Dim LSh_Loop As Short

        IsItemPresentInList = True

        For LSh_Loop = 0 To SourceControl.Items.Count - 1

            If UCase(SourceControl.Items(LSh_Loop).ToString) = UCase(strItem) Then
                If IsNothing(varIndex) Then
                    Exit Function
                Else
                    varIndex = LSh_Loop
                    Exit Function
                End If
            End If

        Next

        IsItemPresentInList = False

    End Function

    ''' <summary>
    ''' Fills ATaskInfo with default schedule values, then checks that the scheduling COM component
    ''' can be created. Returns False when ATaskInfo is Nothing or creation fails, and True
    ''' otherwise.
    ''' </summary>
    Public Function GetDefaultSchedule(ByRef ATaskInfo As ReportSettings) As Boolean

        ' Set up and return the default schedule
        On Error Resume Next

        If ATaskInfo Is Nothing Then Exit Function

        Dim objSchedule As Object
        Dim varMonthsLB As Object
        Dim sh_Loop, ShIndex As Short

        With ATaskInfo
            .m_strRunAs = Environ$("USERDOMAIN") & "\" & Environ$("USERNAME")
            ' Sets the start time to 300 seconds (five minutes) after the current time.
            .m_strStartTime = DateAdd(DateInterval.Second, 300, Now)
            .m_strStartDate = FormatDateTime(Today, DateFormat.GeneralDate)
            .m_blnEndDate = False
            .m_blnRepeat = False
            .m_varMonthsSel = ""
            .m_lScheduleType = 0
            ' The month names are joined upper-case with " | " between them. If GetMonthNames
            ' returned {"Jan", "Feb"}, the result would be "JAN | FEB".
            varMonthsLB = GetMonthNames()

            If Not IsNothing(varMonthsLB) Then
                ShIndex = UBound(varMonthsLB)

                For sh_Loop = 0 To ShIndex
                    .m_varMonthsSel = .m_varMonthsSel & UCase(varMonthsLB(sh_Loop))

                    If sh_Loop < ShIndex Then

                        .m_varMonthsSel = .m_varMonthsSel & " | "

                    End If
                Next

            End If

            .m_strPassword = "."

        End With

        ' On Error Resume Next may have left an error from the lines above, so it is cleared here.
        ' Otherwise the check after CreateObject would report a failure that did not come from it.
        Err.Clear()

        objSchedule = CreateObject("NTFSSecSuiteScheduleMgr.JobScheduler")

        ' When creation fails, the user sees a message, the error is logged, and the caller gets
        ' False.
        If Err.Number <> 0 Then
            MsgBox("Unable to create schedule component.", MsgBoxStyle.Critical, GStr_MsgCap)
            WriteToLog(Err.Number, Err.Description, "ModGlob", "GetDefaultSchedule")
            Err.Clear()
            GetDefaultSchedule = False
            Exit Function
        End If

        ' Set handle of DLL
        objSchedule.ScheduleHandle = "NTFSSecSuiteScheduleMgrLIB_1286"

        Err.Clear()

        ' The component is only created and configured as a check, then released before returning
        ' True.
        objSchedule = Nothing
        GetDefaultSchedule = True

    End Function

End Module
End Namespace
