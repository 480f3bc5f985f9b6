''' <summary>
''' Prints the file named by the first argument and returns 0 when printing succeeded, else 1.
''' Before creating a form, Main stores the profile's print style and the file name in public
''' fields. It then sends a ".pdf" file, in any letter case, through frmPrintPDF and any other file
''' through frmPrintIMAGE. Settings are read under the application name stored as CurrentProfile.
''' </summary>
Module modPrintHelper
    Public m_section As String = "PrintHelperEx"
    Public m_printStyle As String
    Public m_fileName As String

    Private Function ProfileName() As String
        ' The stored profile name becomes the application name under which every other setting in
        ' this module is read.
        Return GetSetting("ElnetoSoftware", "ElnetoSoftware", "CurrentProfile", "ElnetoSoftware - Outlook")
    End Function

    ''' <summary>The profile's PrinterName, or the system's default printer when it is empty.</summary>
    Public Function FetchPrinterSettings() As System.Drawing.Printing.PrinterSettings
        FetchPrinterSettings = New System.Drawing.Printing.PrinterSettings()
        Dim printerName As String = GetSetting(ProfileName(), m_section, "PrinterName", "")
        If printerName <> "" Then
            FetchPrinterSettings.PrinterName = printerName
        End If
    End Function

    Public Function FetchPageSettings() As System.Drawing.Printing.PageSettings
        Return New System.Drawing.Printing.PageSettings(FetchPrinterSettings())
    End Function

    Public Function FetchFormFieldsCount(ByVal pdfDoc As Gnostice.PDFOne.PDFDocument) As Integer
        Return pdfDoc.GetFormFieldNames().Count
    End Function

    ''' <summary>PrintHelperEx.exe file: prints the file; exit code 0 when printing returned True, else 1.</summary>
    Public Function Main(ByVal args() As String) As Integer
        Dim printed As Boolean
        m_printStyle = GetSetting(ProfileName(), m_section, "PrintStyle", "BuiltIn")
        m_fileName = args(0)
        If IO.Path.GetExtension(m_fileName).ToLower() = ".pdf" Then
            Dim pdfForm As New frmPrintPDF()
            ' StartPrintingPDFs runs only when InitializePrintingPDFs returned True.
            printed = pdfForm.InitializePrintingPDFs(m_fileName) AndAlso pdfForm.StartPrintingPDFs()
            pdfForm.FinishPrintingPDFs()
        Else
            printed = New frmPrintIMAGE().StartPrintingImages(m_fileName)
        End If
        Return If(printed, 0, 1)
    End Function
End Module
