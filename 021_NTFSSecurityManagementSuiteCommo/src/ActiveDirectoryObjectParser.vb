' Converts raw values read from Active Directory into .NET values, choosing the conversion from
' the attribute's ActiveDirectorySyntax and, for some cases, from its LDAP name and whether it is
' known. Parse dispatches on the syntax and hands SID and GUID byte arrays to the two helper
' functions. Invalid casts propagate to the caller, while other failures are logged through
' WriteToLog with the strClass tag and yield Nothing. The class also declares advapi32 lookup
' entry points; DataUtilities.TranslateAccountSid calls LookupAccountSid twice, first to learn
' buffer sizes and then to fill them.
Imports System.DirectoryServices
Imports System.DirectoryServices.ActiveDirectory
Imports System.Runtime.InteropServices
Imports System.Security
Imports ActiveDs
Imports System.Security.Principal

Public Class ActiveDirectoryObjectParser
    ''' <summary>
    ''' Class tag passed to WriteToLog so log entries show where they came from.
    ''' </summary>
    Const strClass As String = "ActiveDirectoryObjectParser-Suport"

#Region "API Declarations"
    ''' <summary>
    ''' Ansi variant, so the name buffers are marshalled as single-byte strings sized by the two
    ''' ByRef counts.
    ''' </summary>
    Public Declare Ansi Function LookupAccountSid Lib "advapi32.dll" Alias "LookupAccountSidA" (
        ByVal systemName As String,
        ByVal psid As Byte(),
        ByVal accountName As String,
        ByRef cbAccount As Integer,
        ByVal domainName As String,
        ByRef cbDomainName As Integer,
        ByRef use As Integer) As Boolean

    Friend Declare Auto Function LookupAccountName Lib "advapi32.dll" (
    ByVal systemName As String,
    ByVal accountName As String,
    ByVal sid As IntPtr,
    ByRef cbsid As Integer,
    ByVal domainName As String,
    ByRef cbdomainName As Integer,
    ByRef peUse As Integer
) As Boolean

    Public Declare Auto Function ConvertSidToStringSid Lib "advapi32.dll" (
    ByVal pSID As IntPtr,
    ByRef ptrSid As IntPtr
) As Boolean

#End Region
    ''' <summary>
    ''' Translates supplied ActiveDirectory object value and its known type into proper VB.NET object.
    ''' </summary>
    Public Shared Function Parse(ByVal ActiveDirectoryResultObject As Object, ByVal Syntax As ActiveDirectorySyntax, ByVal IsAttributeKnown As Boolean, Optional ByVal strAttributeLDAPName As String = Nothing) As Object


        Try

            Select Case Syntax
                Case ActiveDirectorySyntax.UtcTime
                    Return ActiveDirectoryResultObject
                Case ActiveDirectorySyntax.GeneralizedTime
                    'Convert to local time for log and file purposes.
                    Return CDate(ActiveDirectoryResultObject).ToLocalTime()
                Case Is = ActiveDirectorySyntax.Sid
                    ' A SecurityIdentifier parsed from offset 0, returned as its string form.
                    Return GetSIDForByteArray(CType(ActiveDirectoryResultObject, Byte())).ToString()

                Case ActiveDirectorySyntax.OctetString
                    'Different attributes here
                    If String.Compare("Object-Guid", strAttributeLDAPName, True) = 0 Then
                        'Handle GUID attribute
                        Return GetGUIDForByteArray(CType(ActiveDirectoryResultObject, Byte()))
                    Else
                        'Currently translating OctetString object to byte array to string 
                        Dim btArray As Byte() = CType(ActiveDirectoryResultObject, Byte())
                        ' Hex pairs joined by dashes, e.g. bytes {1, 255} give "01-FF".
                        Return BitConverter.ToString(btArray)
                    End If
                Case Is = ActiveDirectorySyntax.Int64
                    'Translate value to DateTime
                    Dim LargeInt As ActiveDs.IADsLargeInteger

                    ' The 64-bit value arrives as two signed 32-bit halves that are rebuilt below.
                    LargeInt = CType(ActiveDirectoryResultObject, ActiveDs.IADsLargeInteger)

                    Dim nano100 As Double
                    Dim dtRes As DateTime
                    Try


                        Dim high, low As Integer

                        low = LargeInt.LowPart
                        high = LargeInt.HighPart

                        'Let's see about nulls first
                        If high = 0 And low = 0 Then
                            If IsAttributeKnown = True Then
                                'Assume pwdLastSet
                                nano100 = 0
                                ' FromFileTime(0) is the file-time epoch converted to local time.
                                dtRes = DateTime.FromFileTime(CType(nano100, Long))
                                Return dtRes
                            Else
                                'Assume accountExpires
                                Return 0
                            End If
                        Else
                            ' A negative low half means its top bit is set, so the true unsigned
                            ' low is low + 2^32; adding 1 to high supplies that 2^32. Example:
                            ' high 0, low -1 gives (0+1)*2^32 - 1 = 4294967295.
                            If high < Integer.MaxValue Then
                                'To get proper time in edge cases
                                If low < 0 Then
                                    'Compensate sign change in low bits of integer
                                    high += 1
                                End If
                            Else
                                'Overflow of II bit with possible sign change
                                If high = Integer.MaxValue Then
                                    'handling 9223372036854775807
                                    If IsAttributeKnown = True Then
                                        'Return value to avoid conversion overflow
                                        Return Long.MaxValue
                                    Else
                                        ' High can only be Integer.MaxValue here, so any high half
                                        ' at that value ends in one of these two returns.
                                        Return 0
                                    End If
                                End If
                            End If
                            ' Math.Abs turns any negative rebuilt value into a positive count.
                            nano100 = Math.Abs(CType(high, Double) * (2 ^ 32) + CType(low, Double))
                            ' Only counts above this threshold are turned into a DateTime; smaller
                            ' ones come back as the raw Double.
                            If nano100 > 120000000000000000 Then
                                dtRes = DateTime.FromFileTime(CType(nano100, Long))
                                Return dtRes
                            Else
                                'Error handling of specific values for attributes
                                'Return Actual value
                                Return nano100
                            End If
                        End If
                    Catch ex As OverflowException
                        ' Raised when the Double does not fit a Long.
                        Return Nothing
                    End Try

                Case ActiveDirectorySyntax.SecurityDescriptor
                    ' Security descriptors are not translated; callers always get Nothing.
                    Return Nothing

                Case ActiveDirectorySyntax.DNWithString
                    Dim dnString As IADsDNWithString
                    dnString = CType(ActiveDirectoryResultObject, IADsDNWithString)
                    'Length of the string value
                    Dim LDAPPath As Short = CShort(dnString.StringValue.Length)
                    ' Result layout is S:length:text:DN, e.g. text "abc" with DN "CN=x" gives
                    ' "S:3:abc:CN=x".
                    Return "S:" + LDAPPath.ToString() + ":" + dnString.StringValue + ":" + dnString.DNString

                Case ActiveDirectorySyntax.DNWithBinary
                    Dim dnBinary As IADsDNWithBinary
                    Dim strBinHex As String = String.Empty

                    dnBinary = CType(ActiveDirectoryResultObject, IADsDNWithBinary)
                    ' A value that is not a byte array leaves strBinHex empty. Any byte length is
                    ' written out as hex digits.
                    Dim btArray As Byte() = TryCast(dnBinary.BinaryValue, Byte())
                    If btArray IsNot Nothing Then
                        ' Dashes are removed, so the hex text is twice the byte count, e.g. {10,
                        ' 255} gives "0AFF" and "B:4:0AFF:..." below.
                        strBinHex = BitConverter.ToString(btArray).Replace("-", "")
                    End If

                    '   length of Binary data   in hex:dnString of the distinguished name
                    Return "B:" + strBinHex.Length.ToString() + ":" + strBinHex + ":" + dnBinary.DNString

                Case Else
                    ' Every other syntax is assumed to convert to a String; a failing cast reaches
                    ' the rethrow below.
                    Return CType(ActiveDirectoryResultObject, String)
            End Select
        Catch ex As InvalidCastException
            ' Invalid casts are rethrown unlogged so the caller sees a type mismatch.
            Throw
        Catch ex As Exception

            WriteToLog(Err.Number, ex.Message, strClass, "Parse")

        End Try
        ' Reached only after a logged exception.
        Return Nothing
    End Function
    Public Shared Function GetSIDForByteArray(ByVal btArray As Byte()) As SecurityIdentifier
        Try
            ' Reads the binary SID starting at offset 0.
            Return New SecurityIdentifier(btArray, 0)
        Catch ex As ArgumentException
            ' Both catches hide a malformed array and return Nothing instead.
            Return Nothing
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Shared Function GetGUIDForByteArray(ByVal btArray As Byte()) As String
        Try

            Dim guidNew As Guid
            ' The Guid constructor needs exactly 16 bytes; other lengths raise ArgumentException.
            guidNew = New Guid(btArray)

            Return guidNew.ToString


        Catch ex As ArgumentException
            WriteToLog(Err.Number, " ArgumentException - " + ex.Message, strClass, "GetGUIDForByteArray")
            ' The failure is logged and an empty string is returned instead of a GUID.
            Return String.Empty
        End Try
    End Function

End Class
