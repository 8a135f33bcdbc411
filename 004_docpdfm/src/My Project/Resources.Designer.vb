Namespace My.Resources

    ''' <summary>
    ''' Las imágenes de los botones de la ventana (My Project/Resources.resx).
    ''' </summary>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("docpdfm.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property help() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("help"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property salir2() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("salir2"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property presupuesto() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("presupuesto"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property pedido() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("pedido"), System.Drawing.Bitmap)
            End Get
        End Property

    End Module

End Namespace
