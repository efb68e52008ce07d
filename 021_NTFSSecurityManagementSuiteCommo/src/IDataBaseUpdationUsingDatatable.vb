''' <summary>
''' Declares getting a DataTable and sending changes to SQL, each optionally tagged with a caller
''' name.
''' </summary>
Public Interface IDataBaseUpdationUsingDatatable
    Function GetDataTable(Optional CallingFunction As String = "") As DataTable
    Function SendChangesToSQL(Optional CallingFunction As String = "") As Boolean
End Interface
