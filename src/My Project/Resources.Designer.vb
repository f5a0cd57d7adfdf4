Namespace My.Resources

    ''' <summary>
    ''' Typed access to the resources in My Project\Resources.resx, as the form designer calls them.
    ''' </summary>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("OBLEMEX.PreValidado.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property back() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("back"), System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
