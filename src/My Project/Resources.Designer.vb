Namespace My.Resources

    ''' <summary>
    ''' The project's own resources (Resources.resx beside this file).
    ''' </summary>
    Friend Module Resources
        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("ImagePrint.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property ip48x48() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ip48x48"), Global.System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
