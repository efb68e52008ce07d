' Lists the share names on a server through the Windows NetShareEnum call and filters them by a
' ShareFolderType. GetSharesInServer asks for level-1 entries and walks the unmanaged buffer one
' SHARE_INFO_1 record at a time. It copies the names that pass the filter into the caller's array.
' Whenever the API returned a buffer, NetApiBufferFree releases it.
Imports System.Runtime
Imports System.Runtime.InteropServices
Imports System

Public Class NetworkShare

    Public Enum ShareFolderType
        SHARES_ADMIN = 3
        SHARES_ALL = 0
        SHARES_HIDDEN = 2
        SHARES_SPECIAL = 4
        SHARES_VISIBLE = 1
        ''' <summary>
        ''' Values 5 to 7 are combinations that only GetSharesInServer interprets.
        ''' </summary>
        SHARES_VISIBLE_HIDDEN = 5  ' User Defined Constant
        SHARES_VISIBLE_HIDDEN_ADMIN = 6  'User Defined Constant
        SHARES_VISIBLE_HIDDEN_ADMIN_SPECIAL = 7 'User Defined Constant
    End Enum

    ' Declare for NetShareEnum and variables
    Public Const ERROR_MORE_DATA As Integer = 234
    Public Const ERROR_SUCCESS As Integer = 0

    ' NetApi Enumerating the shares
    Public Structure SHARE_INFO_1
        ''' <summary>
        ''' Field order and types must match the level-1 record so that PtrToStructure reads each
        ''' entry at the right offsets.
        ''' </summary>
        <MarshalAs(UnmanagedType.LPWStr)> Public netname As String
        Public FShareType As Integer
        <MarshalAs(UnmanagedType.LPWStr)> Public Remark As String
    End Structure

    <Runtime.InteropServices.DllImportAttribute("netapi32.dll", EntryPoint:="NetShareEnum", CharSet:=Runtime.InteropServices.CharSet.Auto, SetLastError:=True)>
    Public Shared Function NetShareEnum(
        <MarshalAs(UnmanagedType.VBByRefStr)> ByRef ServerName As String,
        ByVal level As Integer,
        ByRef BufPtr As IntPtr,
        ByVal prefmaxbufferlen As Integer,
        ByRef entriesread As Integer,
        ByRef totalentries As Integer,
        ByRef resume_handle As Integer) As Int32
    End Function

    <Runtime.InteropServices.DllImportAttribute("netapi32.dll", EntryPoint:="NetApiBufferFree", CharSet:=Runtime.InteropServices.CharSet.Auto, SetLastError:=True)>
    Public Shared Function NetApiBufferFree(ByVal buffer As IntPtr) As Long

    End Function

    ''' <summary>
    ''' Returns 0 on success, the NetShareEnum status on an API failure, or Err.Number on an
    ''' exception; ShareColl is replaced only on success.
    ''' </summary>
    Public Function GetSharesInServer(ByVal ServerName As String, ByVal SharedType As ShareFolderType, ByRef ShareColl() As String) As Integer
        Dim lLevel As Integer = 1
        Dim lRead As Integer
        Dim lTotal As Integer
        Dim lHandle As Integer = 0
        Dim lStatus As Integer
        Dim lResult As Integer
        Dim lPtr As IntPtr = IntPtr.Zero
        Dim Share1 As SHARE_INFO_1
        Dim ListOfShares As List(Of String)
        Dim K As Integer
        K = 0
        lResult = 0
        Try
            ' Passing -1 as the preferred length lets the API size the buffer. Only one call is
            ' made, so on ERROR_MORE_DATA the loop walks just the lRead entries returned.
            lStatus = NetShareEnum(ServerName, lLevel, lPtr, -1, lRead, lTotal, lHandle)
            If lStatus = ERROR_SUCCESS OrElse lStatus = ERROR_MORE_DATA Then
                Dim lItemType As Type = GetType(SHARE_INFO_1)
                Dim lItemSize As Integer = Marshal.SizeOf(lItemType)
                Dim lPtrToInspect As IntPtr
                ' The address is kept as a Long so that stepping by record size works with 64-bit
                ' pointers.
                Dim lItemPtr As Long = lPtr.ToInt64
                ListOfShares = New List(Of String)
                While K < lRead
                    lPtrToInspect = New IntPtr(lItemPtr)
                    Share1 = CType(Marshal.PtrToStructure(lPtrToInspect, lItemType), SHARE_INFO_1)
                    ' Both values accept every entry, whatever its type.
                    If SharedType = ShareFolderType.SHARES_ALL Or SharedType = ShareFolderType.SHARES_VISIBLE_HIDDEN_ADMIN_SPECIAL Then
                        ListOfShares.Add(Share1.netname)
                    ElseIf SharedType = ShareFolderType.SHARES_VISIBLE Or SharedType = ShareFolderType.SHARES_HIDDEN Or SharedType = ShareFolderType.SHARES_VISIBLE_HIDDEN Then
                        ' Visible, hidden and visible-hidden all keep only entries whose type
                        ' is exactly 0; a name ending in "$" marks a hidden share.
                        If Share1.FShareType = 0 AndAlso (SharedType = ShareFolderType.SHARES_VISIBLE_HIDDEN OrElse (SharedType = ShareFolderType.SHARES_HIDDEN) = Share1.netname.EndsWith("$")) Then
                            ' For example, "C$" with type 0 under SHARES_VISIBLE gives False =
                            ' True and is skipped; under SHARES_HIDDEN it gives True = True and is
                            ' kept.
                            ListOfShares.Add(Share1.netname)
                        End If
                    ElseIf (SharedType = ShareFolderType.SHARES_ADMIN) And (Share1.FShareType = -2147483648) Then
                        ListOfShares.Add(Share1.netname)
                    ElseIf (SharedType = ShareFolderType.SHARES_SPECIAL) And (Share1.FShareType = -2147483645) Then
                        ListOfShares.Add(Share1.netname)
                    ElseIf (SharedType = ShareFolderType.SHARES_VISIBLE_HIDDEN_ADMIN) And (Not Share1.FShareType = -2147483645) Then
                        ListOfShares.Add(Share1.netname)
                    End If
                    K += 1
                    ' The records are contiguous, so the marshaled size is the step to the next
                    ' one.
                    lItemPtr = lItemPtr + lItemSize
                End While
                ' When no share matched, the list count is zero and the result is an empty array.
                Array.Resize(ShareColl, ListOfShares.Count)
                ListOfShares.CopyTo(ShareColl)
            Else
                lResult = lStatus
            End If
        Catch ex As Exception
            lResult = Err.Number
        Finally
            ' This runs even after an exception, so the buffer is still freed; it is skipped when
            ' the call allocated nothing.
            If IntPtr.Zero <> lPtr Then
                NetApiBufferFree(lPtr)

            End If
        End Try
        Return lResult
    End Function

End Class
