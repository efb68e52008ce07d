Namespace NTFSSECURITYMANAGEMENTSUITE
''' <summary>
''' The grid of the revoke wizard that lists the selected entries by group; CollapseIcon and
''' ExpandIcon are the images of a collapsed and an expanded group.
''' </summary>
Public Class GroupView
    Inherits System.Windows.Forms.DataGridView

    Public Property CollapseIcon As System.Drawing.Image
    Public Property ExpandIcon As System.Drawing.Image

End Class
End Namespace
