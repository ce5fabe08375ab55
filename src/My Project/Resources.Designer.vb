Namespace My.Resources

    ''' <summary>
    ''' The project's images, read from the embedded UCCNC_QuickView.Resources.
    ''' </summary>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("UCCNC_QuickView.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property ucico() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ucico"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property errorico() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("errorico"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property warningico() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("warningico"), Global.System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
