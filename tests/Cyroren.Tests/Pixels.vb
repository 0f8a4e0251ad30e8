''' <summary>Draws a shape on a black bitmap and reads its pixels back.</summary>
Module Pixels
    ''' <summary>
    ''' The shape draws onto a black square bitmap, 40 by 40 by default. Any test that finds all
    ''' 1600 pixels black therefore knows that nothing was drawn.
    ''' </summary>
    Function Render(ByVal shape As BaseShape, Optional ByVal zoom As Single = 1, Optional ByVal size As Integer = 40) As Bitmap
        Dim bmp As New Bitmap(size, size)
        Using g = Graphics.FromImage(bmp)
            g.Clear(Color.Black)
            shape.Draw(g, zoom)
        End Using
        Return bmp
    End Function

    ''' <summary>
    ''' Pixels are matched by their ARGB integer, so alpha has to match as well. The count is 0 when
    ''' the colour never appears.
    ''' </summary>
    Function Count(ByVal bmp As Bitmap, ByVal c As Color) As Integer
        Dim n As Integer = 0
        For x = 0 To bmp.Width - 1
            For y = 0 To bmp.Height - 1
                If bmp.GetPixel(x, y).ToArgb = c.ToArgb Then n += 1
            Next
        Next
        Return n
    End Function

    ''' <summary>
    ''' Colours are compared by ARGB value rather than with Color equality. Named colours such as
    ''' Color.Lime are not equal to the unnamed colours that GetPixel returns, even when their
    ''' values match.
    ''' </summary>
    Function Same(ByVal a As Color, ByVal b As Color) As Boolean
        Return a.ToArgb = b.ToArgb
    End Function
End Module
