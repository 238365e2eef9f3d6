Namespace My.Resources

    ''' <summary>
    ''' The add-in's own resources (My Project\Resources.resx).
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("RenbeRio.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        ''' <summary>
        ''' A blank placeholder image.
        ''' </summary>
        Friend ReadOnly Property Symbol_Help() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Symbol_Help"), Global.System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
