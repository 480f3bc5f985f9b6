' Stand-in for Gnostice PDFOne: a PDF document (form fields read with PdfPig, flattened by
' Debian's pdftocairo) and a printer that prints its pages through the shared rasteriser. The
' licence key is taken and ignored.
Imports System.Drawing.Printing
Imports System.IO

Namespace Gnostice.PDFOne
    Public Class PDFDocument
        Implements IDisposable
        Friend Data As Byte()
        Friend FileName As String = ""

        Public Sub New(ByVal licenseKey As String)
        End Sub

        ''' <summary>Loads the file; anything PdfPig cannot open as a PDF raises an error.</summary>
        Public Sub Load(ByVal fileName As String)
            Dim bytes() As Byte = File.ReadAllBytes(fileName)
            UglyToad.PdfPig.PdfDocument.Open(bytes).Dispose()
            Data = bytes
            Me.FileName = fileName
        End Sub

        ''' <summary>The names of the document's form fields.</summary>
        Public Function GetFormFieldNames() As List(Of String)
            Dim names As New List(Of String)
            Using document As UglyToad.PdfPig.PdfDocument = UglyToad.PdfPig.PdfDocument.Open(Data)
                Dim form As UglyToad.PdfPig.AcroForms.AcroForm = Nothing
                If document.TryGetForm(form) Then
                    For Each field As UglyToad.PdfPig.AcroForms.Fields.AcroFieldBase In form.Fields
                        names.Add(field.Information.PartialName)
                    Next
                End If
            End Using
            Return names
        End Function

        ''' <summary>Draws the fields' values into the page content and drops the fields.</summary>
        Public Sub FlattenFormFields(ByVal pageRange As String)
            Dim input As String = Path.GetTempFileName()
            Dim output As String = input & ".pdf"
            Try
                File.WriteAllBytes(input, Data)
                Dim run As Process = Process.Start(New ProcessStartInfo("pdftocairo", "-pdf """ & input & """ """ & output & """") With {.UseShellExecute = False})
                run.WaitForExit()
                If run.ExitCode <> 0 Then Throw New IOException("pdftocairo could not flatten the form fields.")
                Data = File.ReadAllBytes(output)
            Finally
                File.Delete(input)
                File.Delete(output)
            End Try
        End Sub

        Public Sub Save(ByVal stream As Stream)
            stream.Write(Data, 0, Data.Length)
        End Sub

        Public Sub Close()
            Data = Nothing
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub
    End Class
End Namespace

Namespace Gnostice.PDFOne.PDFPrinter
    Public Enum PrintScaleType
        None
        ReduceToFit
        FitOnePage
    End Enum

    Public Enum PrintSubRange
        AllPages
    End Enum

    ''' <summary>
    ''' Prints a loaded PDF a page at a time. BeforePrintPage is raised before each page with that
    ''' page's own bounds, and the orientation its handler sets is the one the page prints in.
    ''' </summary>
    Public Class PDFPrinter
        Private m_pages As List(Of Bitmap)
        Private m_next As Integer
        Private Const Resolution As Integer = 150
        Public Property InputFileName As String = ""
        Public Property PrintOptions As New PrinterSettings()
        Public Property PageScaleType As PrintScaleType = PrintScaleType.ReduceToFit
        Public Property PageSubRange As PrintSubRange = PrintSubRange.AllPages
        Public Property AutoRotate As Boolean = True
        ''' <summary>
        ''' OffsetHardMargins and ShowPrintStatus are never read in this stub, so setting them
        ''' changes nothing here, whereas in PDFOne ShowPrintStatus shows a print status window.
        ''' </summary>
        Public Property OffsetHardMargins As Boolean
        Public Property ReversePageOrder As Boolean
        Public Property ShowPrintStatus As Boolean = True
        Public Event BeforePrintPage(ByVal sender As Object, ByVal pageNumber As Integer, ByVal e As PrintPageEventArgs)
        Public Event AfterPrintPage(ByVal sender As Object, ByVal pageNumber As Integer, ByVal e As PrintPageEventArgs)

        Public Sub New(ByVal licenseKey As String)
        End Sub

        Public ReadOnly Property PDFLoaded As Boolean
            Get
                Return m_pages IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property TotalPageCount As Integer
            Get
                Return If(m_pages Is Nothing, 0, m_pages.Count)
            End Get
        End Property

        Public Sub LoadDocument(ByVal document As PDFDocument)
            Dim file As String = Path.GetTempFileName()
            Try
                IO.File.WriteAllBytes(file, document.Data)
                m_pages = PdfRasterizer.RenderPages(file, Resolution)
            Finally
                IO.File.Delete(file)
            End Try
            InputFileName = document.FileName
        End Sub

        Public Sub LoadDocument(ByVal stream As Stream)
            Dim document As New PDFDocument("")
            Using copy As New MemoryStream()
                stream.CopyTo(copy)
                document.Data = copy.ToArray()
            End Using
            LoadDocument(document)
        End Sub

        Public Sub Print(ByVal jobName As String)
            Using document As New PrintDocument()
                document.DocumentName = jobName
                document.PrinterSettings = PrintOptions
                document.DefaultPageSettings = PrintOptions.DefaultPageSettings
                document.PrintController = New PageSpooler()
                m_next = If(ReversePageOrder, m_pages.Count - 1, 0)
                AddHandler document.QueryPageSettings, AddressOf OnQueryPageSettings
                AddHandler document.PrintPage, AddressOf OnPrintPage
                document.Print()
            End Using
        End Sub

        Private Sub OnQueryPageSettings(ByVal sender As Object, ByVal e As QueryPageSettingsEventArgs)
            Dim page As Bitmap = m_pages(m_next)
            Dim bounds As New Rectangle(0, 0, page.Width * 100 \ Resolution, page.Height * 100 \ Resolution)
            If AutoRotate Then e.PageSettings.Landscape = bounds.Width > bounds.Height
            RaiseEvent BeforePrintPage(Me, m_next + 1, New PrintPageEventArgs(Nothing, bounds, bounds, e.PageSettings))
        End Sub

        Private Sub OnPrintPage(ByVal sender As Object, ByVal e As PrintPageEventArgs)
            Dim page As Bitmap = m_pages(m_next)
            e.Graphics.DrawImage(page, PageSpooler.Placement(page, e.MarginBounds, PageScaleType = PrintScaleType.ReduceToFit, PageScaleType = PrintScaleType.FitOnePage, True))
            RaiseEvent AfterPrintPage(Me, m_next + 1, e)
            m_next += If(ReversePageOrder, -1, 1)
            e.HasMorePages = m_next >= 0 AndAlso m_next < m_pages.Count
        End Sub
    End Class
End Namespace
