Namespace My.Resources

    ''' <summary>
    ''' The program's resources (My\Resources.resx): ntfs_audit_021 is the product logo shown by the
    ''' splash and the About dialog.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property ntfs_audit_021() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ntfs_audit_021"), System.Drawing.Bitmap)
            End Get
        End Property
        Friend ReadOnly Property refreshNew_1() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("refreshNew_1"), System.Drawing.Bitmap)
            End Get
        End Property
        Friend ReadOnly Property export_report() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("export_report"), System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
