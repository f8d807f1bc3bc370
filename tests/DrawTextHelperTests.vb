Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Imports Xunit

Public Class DrawTextHelperTests

    <Fact>
    Public Sub DrawsTheTextOntoANewFile()
        Dim input As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() + ".png")
        ' A white 120 by 40 image gives a known start, so any pixel that is not white afterwards
        ' must come from the drawn text.
        Using blank As New Bitmap(120, 40), g As Graphics = Graphics.FromImage(blank)
            g.Clear(Color.White)
            blank.Save(input, ImageFormat.Png)
        End Using

        Dim output As String = DrawTextHelper.DrawText(input, "As of now")
        ' Deleting the input right away fails if DrawText still holds it open.
        File.Delete(input)

        Assert.NotEqual(input, output)
        Using result As New Bitmap(output)
            Assert.Equal(New Size(120, 40), result.Size)
            Dim changed As Boolean = False
            ' Every pixel is scanned, and one pixel that is not white is enough, since the text's
            ' exact pixels are not fixed.
            For x As Integer = 0 To result.Width - 1
                For y As Integer = 0 To result.Height - 1
                    If result.GetPixel(x, y).ToArgb <> Color.White.ToArgb Then changed = True
                Next
            Next
            Assert.True(changed)
        End Using
        File.Delete(output)
    End Sub

End Class
