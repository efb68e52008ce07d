Imports System.Security.Principal
Imports System.Text

Public Class DataUtilities
    Const strClass As String = "EVRENO.Support.DataUtilities"

    ''' <summary>
    ''' Converts a generic <see cref="System.Collections.Generic.List(Of String)"/>  into comma delimited string.
    ''' </summary>
    ''' <param name="List"><see cref="System.Collections.Generic.List(Of String)"/> to convert to comma delimited string</param>
    ''' <param name="IsWordToBound">Determines if each word is surrounded by bound signs([]) when serializes</param>
    ''' <returns>Comma delimited string</returns>
    Public Shared Function ConvertToCSV(ByVal List As System.Collections.Generic.List(Of String), Optional ByVal IsWordToBound As Boolean = False) As String
        ' Items are joined with comma and space: {"a","b"} gives "a, b", or "[a], [b]" when
        ' bounded. A null or empty list gives an empty string. Bounded empty items become empty,
        ' leaving ", , ".
        Try

            Dim i As Int32
            Dim SBuilder As New StringBuilder

            If List IsNot Nothing AndAlso List.Count > 0 Then
                For i = 0 To (List.Count - 1)
                    ' The last item gets no separator.
                    If i = (List.Count - 1) Then
                        SBuilder.Append(If(IsWordToBound, GetBoundedWord(List(i)), List(i)))
                    Else
                        SBuilder.Append(If(IsWordToBound, GetBoundedWord(List(i)), List(i)))
                        SBuilder.Append(", ")
                    End If
                Next

                Return SBuilder.ToString()
            Else
                Return String.Empty
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, strClass, "ConvertToCSV")
            Return String.Empty
        End Try

    End Function

    ''' <summary>
    ''' Serializes comma delimited string into generic <see cref="System.Collections.Generic.List(Of String)"/>
    ''' </summary>
    ''' <param name="CSV">Comma delimited string to serialize</param>
    ''' <param name="arrBoundedRemovalChars">If not empty then will remove first instance of supplied chars.Used for bound words ([word] - to clear [] from word)</param>
    ''' <returns>Generic List of String</returns>
    Public Shared Function ConvertCSVToList(ByVal CSV As String, Optional ByVal arrBoundedRemovalChars As Char() = Nothing) As System.Collections.Generic.List(Of String)
        Dim arrOFValues As String() = Nothing
        ' CSV must not be Nothing, since Length is read first. An empty string gives Nothing, not
        ' an empty list.
        If CSV.Length < 1 Then
            Return Nothing
        End If
        If CSV.Contains(",") Then
            ' Empty pieces are dropped, so "a,,b" gives two items and "," gives an empty list.
            ' Whitespace after each comma is kept, so "a, b" yields "a" and " b".
            arrOFValues = CSV.Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries)
        Else
            ' Without a comma the whole string is one item, even if it is only spaces.
            ReDim arrOFValues(0)
            arrOFValues(0) = CSV
        End If

        Dim i As Int32
        If arrBoundedRemovalChars IsNot Nothing Then
            Dim listArr As New List(Of String)(arrOFValues)
            ReDim arrOFValues(0 To (arrOFValues.Length - 1))
            ' Each item is replaced by its first non-empty piece between the removal characters:
            ' "[abc]" gives "abc", "x[y]" gives "x".
            For i = 0 To (listArr.Count - 1)
                If listArr(i).Trim().Length > 0 Then listArr(i) = listArr(i).TrimStart()
                arrOFValues(i) = RemoveNonAlphaCharacters(listArr(i), arrBoundedRemovalChars)
            Next

        End If
        If arrOFValues IsNot Nothing Then
            Return New List(Of String)(arrOFValues)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Throws IndexOutOfRangeException when the string is empty or holds only removal characters,
    ''' as no piece remains. The caller does not catch it.
    ''' </summary>
    Private Shared Function RemoveNonAlphaCharacters(ByVal str As String, ByVal arrBoundtoRemove As Char()) As String
        Dim arr = str.Split(arrBoundtoRemove, StringSplitOptions.RemoveEmptyEntries)
        Return arr(0)
    End Function

    ''' <summary>
    ''' Converts first letter of the word to Capital
    ''' </summary>
    ''' <param name="strWord">String to capitalize</param>
    Public Shared Sub ConvertFirstLetterToCapital(ByRef strWord As String)
        Dim tmpString As String = strWord
        ' Nothing or empty input is left unchanged.
        If String.IsNullOrEmpty(tmpString) = False Then
            If tmpString.Trim().Length > 0 Then tmpString = tmpString.Trim()
            ' The rest is lowered, so "hELLO" becomes "Hello".
            tmpString = tmpString.ToLower()
            Dim chFirstLetter As Char = tmpString.Chars(0)
            chFirstLetter = [Char].ToUpper(chFirstLetter)
            'Delete First letter
            tmpString = tmpString.Remove(0, 1)

            'Set post modification
            strWord = chFirstLetter + tmpString
        End If
    End Sub

    ''' <summary>
    ''' Surounds supplied string with supplied bound symbol
    ''' </summary>
    ''' <param name="strWordToBound">String to bound</param>
    ''' <param name="arrBounds">Bound symbols, 0-Start, 1-End</param>
    ''' <returns>Bounded string</returns>
    Public Shared Function GetBoundedWord(ByVal strWordToBound As String, Optional ByVal arrBounds As String() = Nothing) As String
        ' Empty or Nothing words give an empty string, not "[]". Custom bounds need at least two
        ' elements.
        If String.IsNullOrEmpty(strWordToBound) = False Then
            If arrBounds Is Nothing Then
                Return "[" & strWordToBound & "]"
            Else
                Return arrBounds(0) & strWordToBound & arrBounds(1)
            End If
        Else
            Return String.Empty
        End If
    End Function


    ''' <summary>
    ''' Sets username to "domain\name" and Type to the account type label. On any failure the error
    ''' is logged, username stays "" and Type is not set.
    ''' </summary>
    Public Function TranslateAccountSid(ByVal sid As SecurityIdentifier, _
                                          ByVal systemname As String, _
                                          ByRef username As String, ByRef Type As String) As Boolean

        ' 101 bytes exceed the largest possible SID, so GetBinaryForm always fits.
        Dim sidB(0 To 100) As Byte
        Dim lenSID As Integer
        Dim sidType As Long
        Dim AcctB As Long
        Dim userName1 As String = ""
        Dim lenUserName As Integer = 0
        Dim DomainName, Account As String

        DomainName = String.Empty
        Account = String.Empty

        lenUserName = 0
        lenSID = 0


        Try
            username = ""
            sid.GetBinaryForm(sidB, 0)

            'Call the API  first time to get the  size of user name, domain name and the Account Type
            AcctB = LookupAccountSid(systemname, sidB, DomainName, lenUserName, Account, lenSID, sidType)

            ' The first call has empty buffers and reports the needed lengths. One extra space is
            ' added to each.
            DomainName = StrDup(lenUserName + 1, " ")
            Account = StrDup(lenSID + 1, " ")

            'Called with all parameters with proper size setting API to get securty IDentfier name and type 
            'User(Account or Group) and domainName using SID 
            AcctB = LookupAccountSid(systemname, sidB, DomainName, lenUserName, Account, lenSID, sidType)

            ' DomainName receives the account name and Account the domain. After the second call
            ' the lengths exclude the terminator, so this builds "domain\name".
            userName1 = Account.Substring(0, lenSID) + "\" + DomainName.Substring(0, lenUserName)

            ' With no domain part the result starts with "\". All backslashes are removed and the
            ' name trimmed, e.g. "\Everyone" becomes "Everyone".
            If userName1.StartsWith("\") Then _
                userName1 = Trim(userName1.Replace("\", ""))

            If String.IsNullOrEmpty(userName1) Then
                username = "Unknown Account"
            Else
                username = userName1
            End If

            'Get Type
            GetSidUsage(sidType, Type)
            Return AcctB <> 0

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, strClass, "TranslateAccountSid")
            userName1 = ""
        Finally
            DomainName = Nothing
            Account = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Values not listed give an empty string, as does any exception.
    ''' </summary>
    Public Sub GetSidUsage(ByVal iType As Long, ByRef SidType As String)
        Try
            SidType = ""
            Select Case iType
                Case SID_NAME_USAGE.SidTypeUser
                    SidType = "User"
                Case SID_NAME_USAGE.SidTypeGroup
                    SidType = "Group"
                Case SID_NAME_USAGE.SidTypeDomain
                    SidType = "Domain Sid"
                Case SID_NAME_USAGE.SidTypeAlias
                    SidType = "Alias"
                Case SID_NAME_USAGE.SidTypeWellKnownGroup
                    SidType = "Well Known Sid"
                Case SID_NAME_USAGE.SidTypeDeletedAccount
                    SidType = "Deleted Account"
                Case SID_NAME_USAGE.SidTypeUnknown
                    SidType = "Unknown"
                Case SID_NAME_USAGE.SidTypeComputer
                    SidType = "Computer"
                Case Else
                    SidType = ""
            End Select
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, strClass, "GetSidUsage")
        End Try

    End Sub

End Class
