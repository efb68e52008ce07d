' Searches every cell of a DataGridView for text, ignoring case and allowing "*" wildcards, and
' colours each matching cell yellow. FindDataInReport checks the input, builds the pattern into
' msFindWhat, keeps the grid in mobjGrid, and shows a cancellable progress dialog that is given
' this object and the name of SearchGrid. SearchGrid scans the grid, counts matches into
' mnOccurences and closes the dialog. After ShowDialog returns, FindDataInReport shows that count,
' and FullInStr does the match for each cell.
Option Explicit On
Namespace NTFSSECURITYMANAGEMENTSUITE
Public Class FindData

    ''' <summary>
    ''' Win32 call that reports whether mouse or keyboard input is waiting, so DoEvents runs only
    ''' when there is input to handle, such as a click on Cancel.
    ''' </summary>
    Public Declare Function GetInputState Lib "user32" () As Integer


    ''' <summary>
    ''' Must stay equal to the name of the public SearchGrid method, because the progress dialog is
    ''' given this name as the procedure to run.
    ''' </summary>
    Private Const msSearchGridFunction As String = "SearchGrid"

    Private mnOccurences As Integer
    Private mnFirstOccurence As Integer
    Private mobjGrid As DataGridView
    Private msFindWhat As String
    Private msOrgFindWhat As String
    Private mbStillSearching As Boolean
    Private WithEvents objProgressDlg As NTFSManagerDataCom.StatusDialogManager

    'User wants to cancel search.
    Private Sub objProgressDlg_onReportCollectionCanceled() Handles objProgressDlg.onReportCollectionCanceled
        mbStillSearching = False
    End Sub

    Public Sub FindDataInReport(ByRef objDataGrid As DataGridView, ByRef strFindWhat As String)
        'Nothing to search
        If objDataGrid Is Nothing Then Exit Sub

        'No text to search for
        If Len(Trim(strFindWhat)) = 0 Then Exit Sub

        If objDataGrid.RowCount = 0 Then Exit Sub

        msOrgFindWhat = strFindWhat

        Dim strTempFindWhat As String
        Dim objProcessingDialog As NTFSManagerDataCom.frmStatusDialogManager

        strTempFindWhat = strFindWhat

        'User hasn't specified any wildcards for find text.  This must be done for substring find.
        If InStr(strFindWhat, "*") = 0 Then
            ' Without a star the text may appear anywhere in a cell, so "abc" becomes "*abc*";
            ' text that already has a star is used as typed, so "abc*" matches only cells that
            ' start with abc.
            strTempFindWhat = "*" & strTempFindWhat & "*"
        End If

        ' Cells are also lowercased in SearchGrid, which makes the match case-insensitive.
        msFindWhat = LCase(strTempFindWhat)
        mobjGrid = objDataGrid

        'Set up the progress bar
        objProgressDlg = New NTFSManagerDataCom.StatusDialogManager
        objProcessingDialog = New NTFSManagerDataCom.frmStatusDialogManager
        objProgressDlg.ProgressDialog = objProcessingDialog

        'Specify the function that will be called for the actual processing.
        objProgressDlg.CallBackProcedureName = msSearchGridFunction
        objProgressDlg.DialogWidth = 228
        objProgressDlg.DialogHeight = 118
        objProgressDlg.CancelButtonEnabled = True
        objProgressDlg.DataCollectorObject = Me

        'Show search progress dialog box.
        objProgressDlg.ShowDialog()

        'Release reference to object
        objProgressDlg.DataCollectorObject = Nothing
        objProgressDlg = Nothing

        'Show search result.
        Dim strMsg As String
        ' For example, 3 matches of abc give the text 3 occurrence(s) of "abc" found., and the
        ' scroll hint is added only when the count is above 1.
        strMsg = CType(mnOccurences, String) & " occurrence(s) of " & Chr(34) & msOrgFindWhat & Chr(34) & " found."
        If mnOccurences > 1 Then
            strMsg = strMsg & Space(1) & "Scroll down to view other occurrence(s), if any."
        End If
        MsgBox(strMsg, MsgBoxStyle.Information, "Find")
        Exit Sub

    End Sub

    Public Sub SearchGrid()
        On Error Resume Next
        Dim nColumn As Integer
        Dim nRow As Integer
        Dim strCellData As String

        objProgressDlg.SetReportDescription("Searching the report...")
        mbStillSearching = True

        nRow = 0
        mnOccurences = 0
        mnFirstOccurence = -1

        ' Both loops also test mbStillSearching, which the cancel handler clears during DoEvents,
        ' so Cancel stops the scan after the current cell.
        Do While nRow < mobjGrid.RowCount And mbStillSearching = True
            If GetInputState() Then Application.DoEvents()
            nColumn = 0
            Do While nColumn < mobjGrid.ColumnCount And mbStillSearching = True
                ' Reset before each read: if the read fails, for example on a cell whose Value is
                ' Nothing, Resume Next skips the assignment and the cell is tested as an empty
                ' string, not with the previous cell's text.
                strCellData = ""
                strCellData = LCase(mobjGrid.Rows(nRow).Cells(nColumn).Value.ToString())
                If GetInputState() Then Application.DoEvents()
                If FullInStr(strCellData, msFindWhat) = True Then
                    mobjGrid.Rows(nRow).Cells(nColumn).Style.BackColor = Color.Yellow
                    mnOccurences = mnOccurences + 1
                    If mnFirstOccurence = -1 Then mnFirstOccurence = nRow
                End If
                nColumn = nColumn + 1
            Loop
            nRow = nRow + 1
        Loop

        objProgressDlg.CloseDialog()

        ' Scrolls so the row of the first match becomes the first row shown.
        If mnFirstOccurence <> -1 Then mobjGrid.FirstDisplayedCell = mobjGrid.Rows(mnFirstOccurence).Cells(0)

    End Sub

    ''' <summary>
    ''' Splits the pattern into literal pieces and star tokens, then looks for each piece from where
    ''' the previous one ended, storing its position in IPOff. A first piece must be at the start of
    ''' the string and a last piece at the end, or it gets -1. Example: "ab*cd" on "abxcd" gives 1,
    ''' *, 4 and matches; on "xabcd", ab is not at the start.
    ''' </summary>
    Private Function FullInStr(ByVal SrchStg As String, ByVal MSrch As String) As Boolean
        Dim InPtr As Object, IPOff As Object, ctr As Int16, JustPassed As Boolean, ctr2 As Int16
        Dim nStart As Integer = 1
        ' Wrapping each star in a null character lets Split keep the stars as their own tokens.
        MSrch = Replace(MSrch, "*", vbNullChar & "*" & vbNullChar)
        If Left(MSrch, 1) = vbNullChar Then
            MSrch = Mid(MSrch, 2)
        End If
        If Right(MSrch, 1) = vbNullChar Then
            MSrch = Left(MSrch, Len(MSrch) - 1)
        End If
        InPtr = Split(MSrch, vbNullChar)
        ReDim IPOff(UBound(InPtr))
        For ctr = 0 To UBound(InPtr)
            IPOff(ctr) = "*"
        Next
        For ctr = 0 To UBound(InPtr)
            If InPtr(ctr) <> "*" And Not IsNothing(InPtr(ctr)) Then
                IPOff(ctr) = InStr(nStart, SrchStg, CStr(InPtr(ctr)))
                If IPOff(ctr) > 0 Then nStart = IPOff(ctr) + Len(CStr(InPtr(ctr)))
                If ctr = 0 Then
                    If Left(SrchStg, Len(InPtr(ctr))) <> InPtr(ctr) Then
                        IPOff(ctr) = -1 'The search phase must be at the beginning and isn't : Doesn't qualify as a match
                    End If
                End If
                If IPOff(ctr) <> 0 Then
                    If ctr = UBound(InPtr) Then
                        If IPOff(UBound(IPOff)).ToString <> "*" Then
                            If Right(SrchStg, Len(InPtr(ctr))) <> InPtr(ctr) Then
                                IPOff(ctr) = -1 'The search phase must be at the end and is not : Doesn't qualify as a match
                            End If
                        End If
                    End If
                End If
            End If
        Next
        ' Fails if two pieces share an offset, which includes two pieces that both got 0 or both
        ' got -1.
        JustPassed = True
        For ctr = 0 To UBound(IPOff)
            For ctr2 = 0 To UBound(IPOff)
                If CStr(IPOff(ctr2)) <> "*" AndAlso ctr2 <> ctr Then
                    If CStr(IPOff(ctr)) = CStr(IPOff(ctr2)) Then
                        JustPassed = False
                        Exit For
                    End If
                End If
            Next
        Next
        ' Then fails on any piece that got 0 (not found) or -1 (not where required); star tokens
        ' are skipped.
        If JustPassed = True Then
            For ctr = 0 To UBound(IPOff)
                If CStr(IPOff(ctr)) <> "*" Then
                    If IPOff(ctr) <= 0 Then
                        JustPassed = False
                        Exit For
                    End If
                End If
            Next
        End If
        FullInStr = JustPassed
    End Function

End Class


End Namespace
