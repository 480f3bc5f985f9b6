' Stand-in for the Atalasoft imaging library: images loaded with System.Drawing (every page of a
' multi-page TIFF), PDF pages decoded through the shared rasteriser, and a print document that
' prints one image a page.
Imports System.Drawing.Printing
Imports System.IO

Namespace Atalasoft.Imaging
    Public Class AtalaImage
        Implements IDisposable
        Friend ReadOnly Bitmap As Bitmap

        Friend Sub New(ByVal bitmap As Bitmap)
            Me.Bitmap = bitmap
        End Sub

        Public ReadOnly Property Size As Size
            Get
                Return Bitmap.Size
            End Get
        End Property

        Public Sub Dispose() Implements IDisposable.Dispose
            Bitmap.Dispose()
        End Sub
    End Class

    Public Class ImageCollection
        Inherits ObjectModel.Collection(Of AtalaImage)
    End Class
End Namespace

Namespace Atalasoft.Imaging.Codec
    Public MustInherit Class ImageDecoder
    End Class

    Public Class RegisteredDecoders
        Public Shared ReadOnly Property Decoders As New List(Of ImageDecoder)
    End Class
End Namespace

Namespace Atalasoft.Imaging.Codec.Pdf
    Public Class PdfDecoder
        Inherits ImageDecoder
        ''' <summary>Dots an inch at which PDF pages are decoded.</summary>
        Public Property Resolution As Integer = 96
    End Class
End Namespace

Namespace Atalasoft.Imaging.WinControls
    Public Class WorkspaceViewer
        Implements IDisposable
        Public ReadOnly Property Images As New ImageCollection()

        ''' <summary>Loads every page of the file: a PDF through the registered PDF decoder, else an image.</summary>
        Public Sub Open(ByVal fileName As String)
            Using stream As New FileStream(fileName, FileMode.Open, FileAccess.Read)
                Dim header(3) As Byte
                stream.Read(header, 0, 4)
                If Text.Encoding.ASCII.GetString(header) = "%PDF" Then
                    Dim decoder As Codec.Pdf.PdfDecoder = Codec.RegisteredDecoders.Decoders.OfType(Of Codec.Pdf.PdfDecoder)().LastOrDefault()
                    If decoder Is Nothing Then Throw New NotSupportedException("No decoder is registered for PDF files.")
                    For Each page As Bitmap In PdfRasterizer.RenderPages(fileName, decoder.Resolution)
                        Images.Add(New AtalaImage(page))
                    Next
                    Return
                End If
                stream.Position = 0
                Using picture As Image = Image.FromStream(stream)
                    Dim pages As Integer = picture.GetFrameCount(System.Drawing.Imaging.FrameDimension.Page)
                    For page As Integer = 0 To pages - 1
                        picture.SelectActiveFrame(System.Drawing.Imaging.FrameDimension.Page, page)
                        Dim copy As New Bitmap(picture)
                        ' An image that names no resolution is taken at 96 dots an inch.
                        copy.SetResolution(If(picture.HorizontalResolution > 0, picture.HorizontalResolution, 96), If(picture.VerticalResolution > 0, picture.VerticalResolution, 96))
                        Images.Add(New AtalaImage(copy))
                    Next
                End Using
            End Using
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            For Each image As AtalaImage In Images
                image.Dispose()
            Next
            Images.Clear()
        End Sub
    End Class

    Public Enum PrintScaleMode
        None
        ReduceToFit
        StretchToFit
        FitToMargins
    End Enum

    ''' <summary>Prints one image a page, inside the margins, scaled by ScaleMode.</summary>
    Public Class ImagePrintDocument
        Inherits PrintDocument
        Private m_images As New List(Of AtalaImage)
        Private m_next As Integer
        Public Property Center As Boolean
        Public Property ScaleMode As PrintScaleMode

        Public Sub New(ByVal images As ImageCollection)
            SetImagesFromImageCollection(images)
        End Sub

        Public Sub SetImagesFromImageCollection(ByVal images As ImageCollection)
            m_images = New List(Of AtalaImage)(images)
        End Sub

        ''' <summary>Prints through the stand-in printer's spooler, which keeps each page's own orientation.</summary>
        Public Shadows Sub Print()
            ' This Print always swaps in PageSpooler and discards any PrintController set before
            ' it. The PrintDocument.Print it shadows keeps the controller that was set, and a call
            ' made through a PrintDocument reference still reaches that one.
            PrintController = New PageSpooler()
            MyBase.Print()
        End Sub

        Protected Overrides Sub OnBeginPrint(ByVal e As PrintEventArgs)
            m_next = 0
            MyBase.OnBeginPrint(e)
        End Sub

        Protected Overrides Sub OnPrintPage(ByVal e As PrintPageEventArgs)
            MyBase.OnPrintPage(e)
            Dim area As Rectangle = e.MarginBounds
            If OriginAtMargins Then area.Location = Point.Empty
            Dim image As Bitmap = m_images(m_next).Bitmap
            If ScaleMode = PrintScaleMode.StretchToFit Then
                e.Graphics.DrawImage(image, area)
            Else
                e.Graphics.DrawImage(image, PageSpooler.Placement(image, area, ScaleMode = PrintScaleMode.ReduceToFit, ScaleMode = PrintScaleMode.FitToMargins, Center))
            End If
            m_next += 1
            e.HasMorePages = m_next < m_images.Count
        End Sub
    End Class
End Namespace
