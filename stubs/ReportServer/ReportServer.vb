' Stand-in for the report server: it listens on http://localhost:<port>/ (the port is the first
' argument) and answers every report request with a blank PNG placeholder of the burndown chart's
' size (4.5in by 3.2in at 96 dpi).
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Net

Module ReportServer

    Sub Main(ByVal args As String())
        Dim listener As New HttpListener()
        listener.Prefixes.Add("http://localhost:" & args(0) & "/")
        listener.Start()
        Console.WriteLine("Report server stand-in listening on http://localhost:" & args(0) & "/")
        Do
            Dim context As HttpListenerContext = listener.GetContext()
            ' PNG is written to a seekable stream first, as GDI+ needs one.
            Using placeholder As New Bitmap(432, 307), g As Graphics = Graphics.FromImage(placeholder), png As New MemoryStream()
                g.Clear(Color.White)
                placeholder.Save(png, ImageFormat.Png)
                context.Response.ContentType = "image/png"
                png.WriteTo(context.Response.OutputStream)
            End Using
            context.Response.Close()
        Loop
    End Sub

End Module
