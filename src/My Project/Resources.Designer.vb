Namespace My.Resources

    'A strongly-typed resource module, for looking up the images in Resources.resx.
    <Global.Microsoft.VisualBasic.HideModuleName()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        'Returns the cached ResourceManager instance used by this module.
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("outlook_contact_extractor.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property _1290358183_media_playlist_clear1() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("_1290358183_media_playlist_clear1"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property _1308144913_tick_circle_frame() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("_1308144913_tick_circle_frame"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property _1335336825_emptytrash() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("_1335336825_emptytrash"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property filter_16x16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("filter_16x16"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property LoaderIcon() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("LoaderIcon"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property outlook() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("outlook"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property page_save_16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("page_save_16"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property user_business_boss() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("user_business_boss"), System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
