''' <summary>Image helpers (GestionParlamento's ucPersona.GuardarEliminar, ucPersonaDatosTarjeta: photos shrunk to 600x600).</summary>
Public Class Imagen

    ''' <summary>A copy of img drawn at Tamaño; with MantenerProporcion the whole image fits inside Tamaño unstretched.</summary>
    Public Shared Function ResizeImage(ByVal img As System.Drawing.Image, ByVal Tamaño As System.Drawing.Size, ByVal MantenerProporcion As Boolean) As System.Drawing.Image
        Dim w = Tamaño.Width, h = Tamaño.Height
        If MantenerProporcion Then
            Dim f = Math.Min(Tamaño.Width / img.Width, Tamaño.Height / img.Height)
            w = CInt(img.Width * f) : h = CInt(img.Height * f)
        End If
        Dim b As New System.Drawing.Bitmap(w, h)
        Using g = System.Drawing.Graphics.FromImage(b)
            g.DrawImage(img, 0, 0, w, h)
        End Using
        Return b
    End Function

End Class
