' Stand-in for the ADO Recordset library (ADOR), which Mono does not have: the interfaces of its
' Recordset, Fields and Field as the program reads them. A recordset object of the ADODB
' replacement implements ADOR.Recordset, as the ADO recordset does.
Namespace ADOR
    Public Interface Field
        ReadOnly Property Name As String
        Property Value As Object
    End Interface

    Public Interface Fields
        Inherits IEnumerable
        ReadOnly Property Count As Integer
        Default ReadOnly Property Item(ByVal Index As Object) As Field
    End Interface

    Public Interface Recordset
        ReadOnly Property EOF As Boolean
        ReadOnly Property Fields As Fields
        Sub MoveNext()
    End Interface
End Namespace
