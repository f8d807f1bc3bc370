Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO

''' <summary>
''' Draws text onto images.
''' </summary>
Public Class DrawTextHelper

    ''' <summary>
    ''' Draws the text in the top left corner of the image in the file and saves the result as PNG
    ''' to a new temporary file, whose path it returns. Neither file stays open.
    ''' </summary>
    Public Shared Function DrawText(ByVal path As String, ByVal text As String) As String
        Dim newPath As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName() + ".png")
        ' A copy in 32-bit colour can be drawn on even when the file holds an indexed image.
        Using original As New Bitmap(path), image As New Bitmap(original)
            Using g As Graphics = Graphics.FromImage(image), font As New Font(FontFamily.GenericSansSerif, 8)
                g.DrawString(text, font, Brushes.Black, 2, 2)
            End Using
            image.Save(newPath, ImageFormat.Png)
        End Using
        Return newPath
    End Function

End Class
