Namespace My.Resources

    ''' <summary>
    ''' The ribbon buttons' images. The image files are not part of the add-in's sources, so each is a blank
    ''' placeholder of ribbon size.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()> _
    Friend Module Resources

        Friend ReadOnly Property evappdn() As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(32, 32)
            End Get
        End Property

        Friend ReadOnly Property wf1() As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(32, 32)
            End Get
        End Property

        Friend ReadOnly Property gtk_refresh() As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(32, 32)
            End Get
        End Property

    End Module

End Namespace
