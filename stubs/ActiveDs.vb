Imports System.Runtime.InteropServices

' Stand-in for the three ADSI value interfaces of the Active DS type library (activeds.tlb) that
' ActiveDirectoryObjectParser casts directory values to; the interop assembly is not to be had.
Namespace Global.ActiveDs

    <ComImport(), Guid("9068270B-0939-11D1-8BE1-00C04FD8D503"), InterfaceType(ComInterfaceType.InterfaceIsDual)>
    Public Interface IADsLargeInteger
        Property HighPart As Integer
        Property LowPart As Integer
    End Interface

    <ComImport(), Guid("370DF02E-F934-11D2-BA96-00C04FB6D0D1"), InterfaceType(ComInterfaceType.InterfaceIsDual)>
    Public Interface IADsDNWithString
        Property StringValue As String
        Property DNString As String
    End Interface

    <ComImport(), Guid("7E99C0A2-F935-11D2-BA96-00C04FB6D0D1"), InterfaceType(ComInterfaceType.InterfaceIsDual)>
    Public Interface IADsDNWithBinary
        Property BinaryValue As Object
        Property DNString As String
    End Interface

End Namespace
