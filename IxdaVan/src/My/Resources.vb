Namespace My.Resources
    ''' <summary>The program's images, embedded beside the code (My/Resources/*.png).</summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources
        Friend ReadOnly Property Logo_Pequeño() As Global.System.Drawing.Bitmap
            Get
                ' Each read builds a new Bitmap from the embedded stream. If the resource name
                ' does not match exactly, the stream is Nothing and the constructor throws.
                Return New Global.System.Drawing.Bitmap(GetType(Resources).Assembly.GetManifestResourceStream("IxdaVan.Logo_Pequeño.png"))
            End Get
        End Property
    End Module
End Namespace
