Namespace My.Resources

    ''' <summary>
    ''' Reads the images in My/Resources.resx.
    ''' </summary>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("FAT_Reader.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property btn_donate_small() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("btn_donate_small"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property btn_donate_small_dark() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("btn_donate_small_dark"), Global.System.Drawing.Bitmap)
            End Get
        End Property

    End Module

End Namespace
