Partial Public Class BuiltinReports

    ''' <summary>
    ''' Permission lists are names each ended by PERM_SEPERATOR ("Read#Write#"). Returns the list
    ''' with each name once (first occurrence kept, compared ignoring case), each again ended by
    ''' "#". Nothing gives an empty string.
    ''' </summary>
    Private Function RemoveDuplicatePermissions(ByVal strPermissions As String) As String
        Dim lstNames As New List(Of String)
        If String.IsNullOrEmpty(strPermissions) Then Return String.Empty
        For Each strName As String In strPermissions.Split(New String() {PERM_SEPERATOR}, StringSplitOptions.RemoveEmptyEntries)
            strName = strName.Trim()
            If strName <> "" AndAlso Not lstNames.Exists(Function(x) String.Equals(x, strName, StringComparison.OrdinalIgnoreCase)) Then
                lstNames.Add(strName)
            End If
        Next
        If lstNames.Count = 0 Then Return String.Empty
        Return String.Join(PERM_SEPERATOR, lstNames) & PERM_SEPERATOR
    End Function

    ''' <summary>
    ''' Effective permissions of one pass: every allowed name that no deny takes away, as a
    ''' "#"-ended list in strResult. A denied "Full control" takes away everything; an allowed
    ''' "Full control" with other denies stands for each advanced permission except those denied.
    ''' </summary>
    Private Sub ComputeEffectivePermissions(ByVal strAllow As String, ByVal strDeny As String, ByRef strResult As String)
        Dim lstAllow As New List(Of String)
        Dim lstDeny As New List(Of String)
        Dim strFullControl As String = mstrAdvancedPermissionNames(0)

        strResult = String.Empty
        If Not String.IsNullOrEmpty(strAllow) Then lstAllow.AddRange(RemoveDuplicatePermissions(strAllow).Split(New String() {PERM_SEPERATOR}, StringSplitOptions.RemoveEmptyEntries))
        If Not String.IsNullOrEmpty(strDeny) Then lstDeny.AddRange(RemoveDuplicatePermissions(strDeny).Split(New String() {PERM_SEPERATOR}, StringSplitOptions.RemoveEmptyEntries))
        If lstAllow.Count = 0 Then Exit Sub

        Dim isDenied As Func(Of String, Boolean) = Function(strName As String) lstDeny.Exists(Function(x) String.Equals(x, strName, StringComparison.OrdinalIgnoreCase))
        If isDenied(strFullControl) Then Exit Sub

        Dim sbResult As New System.Text.StringBuilder
        For Each strName As String In lstAllow
            If String.Equals(strName, strFullControl, StringComparison.OrdinalIgnoreCase) AndAlso lstDeny.Count > 0 Then
                For index As Integer = 1 To mstrAdvancedPermissionNames.Length - 1
                    If Not isDenied(mstrAdvancedPermissionNames(index)) Then sbResult.Append(mstrAdvancedPermissionNames(index)).Append(PERM_SEPERATOR)
                Next
            ElseIf Not isDenied(strName) Then
                sbResult.Append(strName).Append(PERM_SEPERATOR)
            End If
        Next
        strResult = RemoveDuplicatePermissions(sbResult.ToString())
    End Sub

    ''' <summary>True for Nothing, a zero-length array, or one whose entries are all empty.</summary>
    Private Function IsArrayEmpty(ByVal arrValues As Array) As Boolean
        If arrValues Is Nothing OrElse arrValues.Length = 0 Then Return True
        For Each objValue As Object In arrValues
            If objValue IsNot Nothing AndAlso CStr(objValue) <> "" Then Return False
        Next
        Return True
    End Function

End Class
