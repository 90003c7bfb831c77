Namespace My.Resources

    ''' <summary>
    ''' The images the screens show: the logo and the variable type icons (0 numeric, 1 alpha,
    ''' 2 date). Plain placeholders drawn here, as no image files came with the screens.
    ''' </summary>
    Friend Module Resources

        Friend ReadOnly Property obrenex As Bitmap
            Get
                Return Placeholder(120, 36, "ObreNex", Color.SteelBlue)
            End Get
        End Property

        Friend ReadOnly Property TypeIcons As Image()
            Get
                Return New Image() {Placeholder(16, 16, "#", Color.SteelBlue), Placeholder(16, 16, "A", Color.DarkGreen), Placeholder(16, 16, "D", Color.DarkOrange)}
            End Get
        End Property

        Private Function Placeholder(width As Integer, height As Integer, text As String, color As Color) As Bitmap
            Dim image As New Bitmap(width, height)
            Using g = Graphics.FromImage(image), font As New Font(FontFamily.GenericSansSerif, height * 0.45F, FontStyle.Bold, GraphicsUnit.Pixel), brush As New SolidBrush(color)
                g.Clear(Color.White)
                Dim size = g.MeasureString(text, font)
                g.DrawString(text, font, brush, (width - size.Width) / 2, (height - size.Height) / 2)
            End Using
            Return image
        End Function
    End Module
End Namespace
