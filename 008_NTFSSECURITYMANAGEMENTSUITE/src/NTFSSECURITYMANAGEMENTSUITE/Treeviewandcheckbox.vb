Namespace NTFSSECURITYMANAGEMENTSUITE
''' <summary>
''' The folder and permission trees of the permission wizards: a tree view whose nodes carry check
''' boxes. The designers create it with their components container, which disposes it.
''' </summary>
Public Class Treeviewandcheckbox
    Inherits System.Windows.Forms.TreeView

    Public Sub New()
        CheckBoxes = True
    End Sub

    Public Sub New(ByVal container As System.ComponentModel.IContainer)
        Me.New()
        If container IsNot Nothing Then container.Add(Me)
    End Sub

End Class
End Namespace
