Namespace My.Resources

    ''' <summary>The tool window's button images, embedded from Resources\*.png.</summary>
    Friend Module Resources

        ''' <summary>
        ''' Looks up the manifest resource by the bare name plus ".png" and decodes it; the stream
        ''' stays open because GDI+ may read from it for as long as the bitmap lives.
        ''' </summary>
        Private Function Png(ByVal name As String) As Bitmap
            Return New Bitmap(GetType(Resources).Assembly.GetManifestResourceStream(name & ".png"))
        End Function

        ''' <summary>
        ''' Each read of these properties decodes a new Bitmap, so every caller gets its own image.
        ''' </summary>
        Friend ReadOnly Property chamf As Bitmap
            Get
                Return Png("chamf")
            End Get
        End Property

        Friend ReadOnly Property chamf_on As Bitmap
            Get
                Return Png("chamf_on")
            End Get
        End Property

        Friend ReadOnly Property radius As Bitmap
            Get
                Return Png("radius")
            End Get
        End Property

        Friend ReadOnly Property radius_on As Bitmap
            Get
                Return Png("radius_on")
            End Get
        End Property
    End Module
End Namespace
