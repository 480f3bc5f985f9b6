' The stand-ins' print path to the printer (CUPS): Mono's own print controllers give every page of
' a job the first page's orientation, so this one draws each page on its own sheet, in the
' orientation its QueryPageSettings chose, writes the job as a PDF (PdfPig), then as PostScript (pdftops) and hands it to lp.
Imports System.Drawing.Printing
Imports System.IO

Friend Class PageSpooler
    Inherits PrintController
    Private Const Resolution As Integer = 150
    Private ReadOnly m_pages As New List(Of KeyValuePair(Of Size, Bitmap))
    Private m_graphics As Graphics

    Public Overrides Sub OnStartPrint(ByVal document As PrintDocument, ByVal e As PrintEventArgs)
        If Not document.PrinterSettings.IsValid Then Throw New InvalidPrinterException(document.PrinterSettings)
    End Sub

    Public Overrides Function OnStartPage(ByVal document As PrintDocument, ByVal e As PrintPageEventArgs) As Graphics
        Dim paper As PaperSize = e.PageSettings.PaperSize
        Dim sheet As Size = If(e.PageSettings.Landscape, New Size(paper.Height, paper.Width), New Size(paper.Width, paper.Height))
        Dim page As New Bitmap(sheet.Width * Resolution \ 100, sheet.Height * Resolution \ 100)
        m_pages.Add(New KeyValuePair(Of Size, Bitmap)(sheet, page))
        m_graphics = Graphics.FromImage(page)
        m_graphics.Clear(Color.White)
        m_graphics.ScaleTransform(Resolution / 100.0F, Resolution / 100.0F)
        If document.OriginAtMargins Then m_graphics.TranslateTransform(e.MarginBounds.Left, e.MarginBounds.Top)
        Return m_graphics
    End Function

    Public Overrides Sub OnEndPage(ByVal document As PrintDocument, ByVal e As PrintPageEventArgs)
        m_graphics.Dispose()
    End Sub

    Public Overrides Sub OnEndPrint(ByVal document As PrintDocument, ByVal e As PrintEventArgs)
        Dim builder As New UglyToad.PdfPig.Writer.PdfDocumentBuilder()
        For Each page As KeyValuePair(Of Size, Bitmap) In m_pages
            Dim width As Double = page.Key.Width * 0.72, height As Double = page.Key.Height * 0.72
            Using png As New MemoryStream()
                page.Value.Save(png, Imaging.ImageFormat.Png)
                builder.AddPage(width, height).AddPng(png.ToArray(), New UglyToad.PdfPig.Core.PdfRectangle(0, 0, width, height))
            End Using
            page.Value.Dispose()
        Next
        Dim job As String = Path.GetTempFileName()
        Try
            File.WriteAllBytes(job, builder.Build())
            ' As PostScript with each page's own size, CUPS keeps every page's orientation.
            Run("pdftops", "-origpagesizes """ & job & """ """ & job & ".ps""", document)
            Run("lp", "-d """ & document.PrinterSettings.PrinterName & """ -t """ & document.DocumentName & """ """ & job & ".ps""", document)
        Finally
            File.Delete(job)
            File.Delete(job & ".ps")
        End Try
    End Sub

    ''' <summary>
    ''' Where the image goes inside the area (hundredths of an inch): at its own size when neither
    ''' fit flag is set, reduced to fit when larger (reduce), scaled up or down to fit (fit), keeping
    ''' its shape; centred in the area or at its top left.
    ''' </summary>
    Public Shared Function Placement(ByVal image As Image, ByVal area As Rectangle, ByVal reduce As Boolean, ByVal fit As Boolean, ByVal center As Boolean) As RectangleF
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

    Private Shared Sub Run(ByVal command As String, ByVal arguments As String, ByVal document As PrintDocument)
        Dim tool As Process = Process.Start(New ProcessStartInfo(command, arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        tool.StandardOutput.ReadToEnd()
        tool.WaitForExit()
        If tool.ExitCode <> 0 Then Throw New InvalidPrinterException(document.PrinterSettings)
    End Sub
End Class
