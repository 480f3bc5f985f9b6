' The one PDF rasteriser behind the Atalasoft and Gnostice stand-ins: it hands the work to
' Debian's pdftoppm (poppler-utils) and loads the rendered pages.
Imports System.IO

Friend Module PdfRasterizer
    ''' <summary>Renders every page of the PDF at the resolution given (dots an inch), in page order.</summary>
    Public Function RenderPages(ByVal pdfPath As String, ByVal resolution As Integer) As List(Of Bitmap)
        Dim folder As String = Path.Combine(Path.GetTempPath(), "pdftoppm-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Try
            Dim info As New ProcessStartInfo("pdftoppm", "-r " & resolution & " -png """ & pdfPath & """ """ & Path.Combine(folder, "page") & """") With {
                .UseShellExecute = False, .RedirectStandardError = True}
            Dim run As Process = Process.Start(info)
            Dim errors As String = run.StandardError.ReadToEnd()
            run.WaitForExit()
            If run.ExitCode <> 0 Then Throw New IOException("Cannot read the PDF " & pdfPath & ": " & errors.Trim())
            Dim files() As String = Directory.GetFiles(folder, "page-*.png")
            ' pdftoppm pads page numbers to one width, so name order is page order.
            Array.Sort(files, StringComparer.Ordinal)
            Dim pages As New List(Of Bitmap)
            For Each file As String In files
                Using stream As New FileStream(file, FileMode.Open, FileAccess.Read), rendered As New Bitmap(stream)
                    Dim page As New Bitmap(rendered)
                    page.SetResolution(resolution, resolution)
                    pages.Add(page)
                End Using
            Next
            Return pages
        Finally
            Directory.Delete(folder, True)
        End Try
    End Function

    ''' <summary>
    ''' Where the image goes inside the area (hundredths of an inch): at its own size when neither
    ''' fit flag is set, reduced to fit when larger (reduce), scaled up or down to fit (fit), keeping
    ''' its shape; centred in the area or at its top left.
    ''' </summary>
    Public Function Placement(ByVal image As Image, ByVal area As Rectangle, ByVal reduce As Boolean, ByVal fit As Boolean, ByVal center As Boolean) As RectangleF
        Dim width As Single = image.Width * 100.0F / image.HorizontalResolution
        Dim height As Single = image.Height * 100.0F / image.VerticalResolution
        Dim scale As Single = Math.Min(area.Width / width, area.Height / height)
        If fit OrElse (reduce AndAlso scale < 1) Then
            width *= scale
            height *= scale
        End If
        If center Then
            Return New RectangleF(area.Left + (area.Width - width) / 2, area.Top + (area.Height - height) / 2, width, height)
        End If
        Return New RectangleF(area.Left, area.Top, width, height)
    End Function
End Module
