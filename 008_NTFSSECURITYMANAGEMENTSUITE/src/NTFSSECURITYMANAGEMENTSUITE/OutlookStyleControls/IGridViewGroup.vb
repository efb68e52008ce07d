' Describes a collapsible group of DataGridView rows tied to one column and value; groups can be
' ordered and cloned.
Namespace NTFSSECURITYMANAGEMENTSUITE.OutlookStyleControls
Public Interface IGridViewGroup
    Inherits IComparable, ICloneable

    Property Text() As String
    Property Value() As Object
    Property Collapsed() As Boolean
    Property Column() As DataGridViewColumn
    Property ItemCount() As Integer
    Property Height() As Integer
End Interface
End Namespace
