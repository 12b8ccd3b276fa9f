' Accessor of About's Resources.resx (the two logos, kept as PNG bytes), as the designer uses it.
Namespace My.Resources

    Friend Module Resources

        Friend ReadOnly ResourceManager As New Global.System.Resources.ResourceManager("About.Resources", GetType(Resources).Assembly)

        Private Function Immagine(ByVal Nome As String) As Global.System.Drawing.Bitmap
            Return New Global.System.Drawing.Bitmap(New Global.System.IO.MemoryStream(CType(ResourceManager.GetObject(Nome), Byte())))
        End Function

        Friend ReadOnly Property obnodex4clean As Global.System.Drawing.Bitmap
            Get
                Return Immagine("obnodex4clean")
            End Get
        End Property

        Friend ReadOnly Property obnodex4work As Global.System.Drawing.Bitmap
            Get
                Return Immagine("obnodex4work")
            End Get
        End Property

    End Module

End Namespace
