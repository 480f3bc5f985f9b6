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
End Module
