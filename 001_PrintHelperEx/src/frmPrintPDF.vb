' Prints a PDF file from a form that keeps itself hidden, choosing a rendering engine from
' m_printStyle and a stored registry setting. Callers are expected to call InitializePrintingPDFs,
' then StartPrintingPDFs, then FinishPrintingPDFs. The engine picked during initialization is kept
' in m_PDFBuiltInMethod and read by the later two calls. The Gnostice route loads m_pdfPrinter
' during initialization and prints it during start, while the Atalasoft route rasterizes and
' prints everything inside initialization and its EndPrint handler releases the viewer and
' document. Page event handlers set portrait or landscape per page by comparing width to height,
' and a failed Gnostice start saves "Basic" so later BuiltIn initializations take the Atalasoft
' route.
Imports System.IO

Partial Friend Class frmPrintPDF

    'VARIABLES SPECIFIC TO ADOBE AND GNOSTICE PDF SOFTWARE
    '///////////////////////////////////////////
    Private m_PDFBuiltInMethod As String

    '///////////////////////////////////////////

    'VARIABLES SPECIFIC TO GNOSTICE SOFTWARE
    '///////////////////////////////////////////
    Private WithEvents m_pdfPrinter As Gnostice.PDFOne.PDFPrinter.PDFPrinter
    '///////////////////////////////////////////

    'VARIABLES SPECIFIC TO ATALASOFT IMAGE PRINTER
    '///////////////////////////////////////////
    Private m_workspaceViewer As Atalasoft.Imaging.WinControls.WorkspaceViewer
    ''' <summary>
    ''' Created anew by each AtalasoftPrintPDF call over the viewer's images; declared WithEvents so
    ''' QueryPageSettings can orient each page and EndPrint can dispose it and the viewer once the
    ''' job ends.
    ''' </summary>
    Private WithEvents m_imagePrintDocument As Atalasoft.Imaging.WinControls.ImagePrintDocument
    ''' <summary>
    ''' Zero-based index of the next viewer image whose shape decides page orientation;
    ''' AtalasoftPrintPDF resets it to 0 right before Print, and QueryPageSettings advances it once
    ''' per page.
    ''' </summary>
    Private m_currentPage As Integer
    '///////////////////////////////////////////

    'VARIABLES SPECIFIC TO ADOBE PDF SOFTWARE
    '///////////////////////////////////////////
    Private m_acroPath As String
    ''' <summary>
    ''' Filled in AdobeInitializePrintingPDFs from the fetched page settings; AdobeStartPrintingPDFs
    ''' wraps it in double quotes after m_printOptions, so a printer named Office gives the text  /s
    ''' /h /o /t "Office".
    ''' </summary>
    Private m_printerName As String
    Private m_printOptions As String
    ''' <summary>
    ''' Set True by AdobeInitializePrintingPDFs once the program associated with the PDF has been
    ''' found.
    ''' </summary>
    Private m_closeAcrobat As Boolean
    ''' <summary>
    ''' Standard Windows close-window message number, in the form SendMessage takes.
    ''' </summary>
    Private Const WM_CLOSE As Integer = &H10
    'On Error Constants
    '//////////////////
    ' File Not Found.
    Const SE_ERR_FNF As Short = 2
    ' Path Not Found.
    Const SE_ERR_PNF As Short = 3
    ' Access Denied.
    Const SE_ERR_ACCESSDENIED As Short = 5
    ' Out Of Memory.
    Const SE_ERR_OOM As Short = 8
    ' DLL Not Found.
    Const SE_ERR_DLLNOTFOUND As Short = 32
    ' Sharing Violation.
    Const SE_ERR_SHARE As Short = 26
    ' Name Association.
    Const SE_ERR_ASSOCINCOMPLETE As Short = 27
    ' DDE Time Out.
    Const SE_ERR_DDETIMEOUT As Short = 28
    ' DDE Fail.
    Const SE_ERR_DDEFAIL As Short = 29
    ' DDE Busy.
    Const SE_ERR_DDEBUSY As Short = 30
    ' File Association Not Available.
    Const SE_ERR_NOASSOC As Short = 31
    ' PE image error.
    Const ERROR_BAD_FORMAT As Short = 11
    ''' <summary>
    ''' These imports use the ANSI "A" entry points, so String arguments are marshalled as ANSI
    ''' text; Sleep blocks the calling thread, which is why PauseFor pumps messages between sleeps.
    ''' </summary>
    Private Declare Sub Sleep Lib "kernel32" (ByVal dwMilliseconds As Integer)
    ''' <summary>
    ''' FindExecutable writes the path of the program associated with lpFile into lpResult, so the
    ''' caller must pass a pre-filled buffer; a return value above 32 means success.
    ''' </summary>
    Private Declare Function FindExecutable Lib "shell32.dll" Alias "FindExecutableA" (ByVal lpFile As String, ByVal lpDirectory As String, ByVal lpResult As String) As Integer
    ''' <summary>
    ''' ShellExecute returns a value above 32 on success; values of 32 or less are error codes that
    ''' GetFileError turns into text.
    ''' </summary>
    Private Declare Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" (ByVal hWnd As Integer, ByVal lpOperation As String, ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Integer) As Integer
    Private Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByRef lParam As Integer) As Integer
    Private Declare Function FindWindow Lib "user32" Alias "FindWindowA" (ByVal lpClassName As String, ByVal lpWindowName As String) As Integer
    '///////////////////////////////////////////



    Public Function InitializePrintingPDFs(ByRef pdfPathName As String) As Boolean
        On Error GoTo InitializePrintingPDFsError
        ' The BuiltIn style chooses between engines by the stored PDFBuiltInMethod value, which
        ' defaults to "Gnostice" when unset; any other stored value, including the "Basic" written
        ' after a Gnostice failure, selects Atalasoft. Every other style goes straight to
        ' Atalasoft.
        If m_printStyle = "BuiltIn" Then
            m_PDFBuiltInMethod = GetSetting("ElnetoSoftware", "ElnetoSoftware", "PDFBuiltInMethod", "Gnostice")
            If m_PDFBuiltInMethod = "Gnostice" Then
                InitializePrintingPDFs = GnosticeInitializePrintingPDFs(pdfPathName)
            Else
                InitializePrintingPDFs = AtalasoftPrintPDF(pdfPathName)
            End If
        Else
            ' Atalasoft prints the whole file during this call, so StartPrintingPDFs has nothing
            ' left to do for it.
            InitializePrintingPDFs = AtalasoftPrintPDF(pdfPathName)
        End If
        Exit Function

' After the message the function returns its default of False.
InitializePrintingPDFsError:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxStyle.OkOnly, m_section & ".InitializePrintingPDFs")
        Exit Function
    End Function

    Public Function StartPrintingPDFs() As Boolean
        On Error GoTo StartPrintingPDFsError
        ' Only the Gnostice engine has deferred work here; for a non-BuiltIn style nothing runs
        ' and the result stays False.
        If m_printStyle = "BuiltIn" Then
            If m_PDFBuiltInMethod = "Gnostice" Then
                StartPrintingPDFs = GnosticeStartPrintingPDFs()
            Else 'Use Atalasoft.  Already handled
                StartPrintingPDFs = True
            End If
        Else
        End If
        Exit Function


StartPrintingPDFsError:
        YSUtil_MsgBox("Error " & Err.Number & " occurred.  Reason: " & Err.Description, MsgBoxStyle.OkOnly, m_section & ".StartPrintingPDFs")
        Exit Function
    End Function

    Public Function FinishPrintingPDFs() As Boolean
        ' There is no error handler here; only the Gnostice branch assigns a result, so other
        ' branches return False, and the form is closed in every branch.
        If m_printStyle = "BuiltIn" Then
            If m_PDFBuiltInMethod = "Gnostice" Then
                FinishPrintingPDFs = GnosticeFinishPrintingPDFs()
            Else 'Use Atalasoft.  Already handled
            End If
        Else 'Not supported.  Already handled
        End If
        Me.Close() 'Shut down the form
    End Function

    Private Sub Form_Initialize_Renamed()
        ' The form only hosts printing and its event handlers, so Initialize, Load, Activated and
        ' Shown all force it invisible, and Load and Activated also keep it out of the taskbar.
        Me.Visible = False
    End Sub

    'MODULES SPECIFIC TO ATALASOFT PDF SOFTWARE
    '///////////////////////////////////////////    
    Private Sub frmPrintPDF_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        ShowInTaskbar = False
        Me.Visible = False
    End Sub

    Private Sub frmPrintPDF_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        Me.Visible = False
    End Sub

    Private Sub frmPrintPDF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ShowInTaskbar = False
        Me.Visible = False
    End Sub

    ''' <summary>
    ''' Rasterizes and prints the PDF in one call: a PDF decoder at 200 DPI is registered, the file
    ''' is opened in an off-screen WorkspaceViewer, and its images are handed to an
    ''' ImagePrintDocument. iLocation records the last step reached so the error message can name
    ''' it. Returns True only once Print returns without error.
    ''' </summary>
    Public Function AtalasoftPrintPDF(ByVal strPath As String) As Boolean
        On Error GoTo AtalasoftPrintError
        Dim strMessage As String
        Dim iLocation As Integer
        Dim ps As System.Drawing.Printing.PageSettings
        Dim printerSettings As System.Drawing.Printing.PrinterSettings
        Dim atalaDecoder As Atalasoft.Imaging.Codec.Pdf.PdfDecoder
        iLocation = 2
        AtalasoftPrintPDF = False
        iLocation = 3
        ps = FetchPageSettings()
        printerSettings = FetchPrinterSettings()

        iLocation = 4
        atalaDecoder = New Atalasoft.Imaging.Codec.Pdf.PdfDecoder()
        WriteToLog("AtalasoftPrintPDF", "Default resolution: " & atalaDecoder.Resolution.ToString)
        ' The resolution is set before the decoder is registered and the file opened, so pages are
        ' rasterized at 200 DPI; the values before and after are both logged.
        atalaDecoder.Resolution = 200
        WriteToLog("AtalasoftPrintPDF", "New Default resolution: " & atalaDecoder.Resolution.ToString)
        ' The decoder is registered before Open so the viewer can decode PDF files.
        Atalasoft.Imaging.Codec.RegisteredDecoders.Decoders.Add(atalaDecoder)

        m_workspaceViewer = New Atalasoft.Imaging.WinControls.WorkspaceViewer
        m_workspaceViewer.Open(strPath)
        iLocation = 6
        ' The document is built over the viewer's image collection; SetImagesFromImageCollection
        ' below assigns the same collection explicitly.
        m_imagePrintDocument = New Atalasoft.Imaging.WinControls.ImagePrintDocument(m_workspaceViewer.Images)
        ' StandardPrintController prints without the progress dialog that the default controller
        ' shows, so the hidden form stays out of sight.
        m_imagePrintDocument.PrintController = New System.Drawing.Printing.StandardPrintController
        m_imagePrintDocument.Center = True
        m_imagePrintDocument.DocumentName = m_section & ": " & System.IO.Path.GetFileName(strPath)
        m_imagePrintDocument.OriginAtMargins = True
        ' Scaling comes from the profile's ReduceToFit setting via FetchAtalasoftPageScaleType;
        ' page and printer settings come from FetchPageSettings and FetchPrinterSettings.
        m_imagePrintDocument.ScaleMode = FetchAtalasoftPageScaleType()
        m_imagePrintDocument.DefaultPageSettings = ps
        m_imagePrintDocument.PrinterSettings = printerSettings

        iLocation = 7
        m_imagePrintDocument.SetImagesFromImageCollection(m_workspaceViewer.Images)
        iLocation = 8
        ' Reset before Print because QueryPageSettings reads Images(m_currentPage) and then
        ' increments it for each page. Print runs synchronously, raising QueryPageSettings per
        ' page and then EndPrint, which disposes both objects before Print returns.
        m_currentPage = 0
        m_imagePrintDocument.Print()
        WriteToLog("AtalasoftPrintPDF", "Successfully completed submission of PDF print job")
        AtalasoftPrintPDF = True


        Exit Function

' Reached from any failed step; the result stays False and iLocation in the message shows how far
' the job got, e.g. 6 means the viewer opened the file but setting up the print document failed.
AtalasoftPrintError:
        strMessage = "Error occurred at line " & iLocation & ". Reason: " & Err.Description

        YSUtil_MsgBox(strMessage, MsgBoxStyle.OkCancel, m_section & ".AtalasoftPrintPDF")

        ' Release both so a later call starts with new objects.
        If Not m_imagePrintDocument Is Nothing Then m_imagePrintDocument.Dispose()
        m_imagePrintDocument = Nothing
        If Not m_workspaceViewer Is Nothing Then m_workspaceViewer.Dispose()
        m_workspaceViewer = Nothing

        Exit Function
    End Function

    ''' <summary>
    ''' Maps the profile's ReduceToFit value to a PrintScaleMode: 0 gives None, 1 ReduceToFit, 2
    ''' StretchToFit. Any other number, for example 5, keeps the ReduceToFit default assigned first,
    ''' and a non-numeric value makes CInt raise an error that is reported while the function still
    ''' returns ReduceToFit.
    ''' </summary>
    Private Function FetchAtalasoftPageScaleType() As Atalasoft.Imaging.WinControls.PrintScaleMode
        On Error GoTo FetchPageScaleTypeError
        Dim strMessage As String
        Dim strProfileName As String
        Dim iScale As Integer
        FetchAtalasoftPageScaleType = Atalasoft.Imaging.WinControls.PrintScaleMode.ReduceToFit
        ' The profile name is itself read from settings; the ReduceToFit value is then looked up
        ' under that profile name with m_section as the section.
        strProfileName = GetSetting("ElnetoSoftware", "ElnetoSoftware", "CurrentProfile", "ElnetoSoftware - Outlook")
        iScale = CInt(GetSetting(strProfileName, m_section, "ReduceToFit", CStr(1)))
        If iScale = 0 Then
            FetchAtalasoftPageScaleType = Atalasoft.Imaging.WinControls.PrintScaleMode.None
        ElseIf iScale = 1 Then
            FetchAtalasoftPageScaleType = Atalasoft.Imaging.WinControls.PrintScaleMode.ReduceToFit
        ElseIf iScale = 2 Then 'No longer supporting stretch
            FetchAtalasoftPageScaleType = Atalasoft.Imaging.WinControls.PrintScaleMode.StretchToFit
        End If
        WriteToLog("FetchAtalasoftPageScaleType", "Page scale type: " & FetchAtalasoftPageScaleType.ToString)
        Exit Function

FetchPageScaleTypeError:
        strMessage = "Error " & Err.Number & " occurred.  Reason: " & Err.Description
        YSUtil_MsgBox(strMessage, MsgBoxStyle.OkOnly, m_section & ".FetchAtalasoftPageScaleType")
        Exit Function
    End Function
    '///////////////////////////////////////////

    'MODULES SPECIFIC TO GNOSTICE PDF SOFTWARE
    '//////////////////////////////////////////

    Private Function GnosticeInitializePrintingPDFs(ByRef pdfPathName As String) As Boolean
        ' Loads the PDF into m_pdfPrinter for the later GnosticeStartPrintingPDFs call. A document
        ' with form fields is flattened and saved to a memory stream that the printer loads from;
        ' one without fields is handed to the printer as a document object. Returns True only when
        ' the printer reports PDFLoaded.
        Dim iLocation As Integer
        On Error GoTo ExtractPagesError

        GnosticeInitializePrintingPDFs = False
        Dim pdfDoc As Gnostice.PDFOne.PDFDocument

        Dim memStream As System.IO.MemoryStream
        memStream = Nothing

        iLocation = 4
        pdfDoc = New Gnostice.PDFOne.PDFDocument("YOUR-PDFONE-LICENSE-KEY")
        iLocation = 18
        m_pdfPrinter = New Gnostice.PDFOne.PDFPrinter.PDFPrinter("YOUR-PDFONE-LICENSE-KEY")

        iLocation = 6
        pdfDoc.Load(pdfPathName)

        Dim formFieldsCount As Integer
        iLocation = 8
        formFieldsCount = FetchFormFieldsCount(pdfDoc)
        If formFieldsCount > 0 Then
            iLocation = 10
            pdfDoc.FlattenFormFields("-")
            memStream = New System.IO.MemoryStream
            iLocation = 12
            pdfDoc.Save(memStream)
            ' Saving leaves the stream positioned at its end, so it is rewound to 0 before the
            ' printer reads it.
            memStream.Position = 0
            iLocation = 20
            m_pdfPrinter.LoadDocument(memStream)
        Else
            iLocation = 22
            m_pdfPrinter.LoadDocument(pdfDoc)
        End If
        If m_pdfPrinter.PDFLoaded Then
            GnosticeInitializePrintingPDFs = True
        End If

        iLocation = 24
        ' This cleanup runs after a successful load call whether or not PDFLoaded became true.
        If Not memStream Is Nothing Then
            memStream.Close()
            memStream.Dispose()
            memStream = Nothing
        End If
        pdfDoc.Close()
        pdfDoc.Dispose()
        pdfDoc = Nothing
        Exit Function

' iLocation names the last step started, e.g. 20 means loading the flattened stream into the
' printer failed; the result stays False.
ExtractPagesError:
        YSUtil_MsgBox("Error occurred at line " & iLocation & ".  Reason: " & Err.Description, MsgBoxStyle.OkOnly, m_section & ".GnosticeInitializePrintingPDFs")
        If Not memStream Is Nothing Then memStream.Dispose()
        If Not pdfDoc Is Nothing Then pdfDoc.Dispose()
        Exit Function
    End Function

    ''' <summary>
    ''' Applies print settings to the document loaded by GnosticeInitializePrintingPDFs and submits
    ''' the job; if nothing is loaded it returns False without printing. Any error is reported and
    ''' then the stored PDFBuiltInMethod is switched to "Basic", so the next InitializePrintingPDFs
    ''' under the BuiltIn style uses Atalasoft.
    ''' </summary>
    Private Function GnosticeStartPrintingPDFs() As Boolean
        Dim pageSettings As Drawing.Printing.PageSettings
        Dim iLocation As Integer
        Dim strMessage As String
        On Error GoTo ExtractPagesError

        iLocation = 2
        GnosticeStartPrintingPDFs = False

        If m_pdfPrinter.PDFLoaded Then
            iLocation = 4
            pageSettings = FetchPageSettings()
            iLocation = 6
            m_pdfPrinter.OffsetHardMargins = True
            iLocation = 8
            m_pdfPrinter.PageScaleType = FetchPageScaleType()
            m_pdfPrinter.PageSubRange = Gnostice.PDFOne.PDFPrinter.PrintSubRange.AllPages
            m_pdfPrinter.ReversePageOrder = False
            m_pdfPrinter.ShowPrintStatus = False
            WriteToLog("GnosticeStartPrintingPDFs", "AutoRotate: " & m_pdfPrinter.AutoRotate)
            iLocation = 10
            m_pdfPrinter.AutoRotate = False
            ' Printer options are replaced only when the page settings and their PrinterSettings
            ' both exist; otherwise the printer's own PrintOptions remain.
            If Not pageSettings Is Nothing Then
                If Not pageSettings.PrinterSettings Is Nothing Then
                    WriteToLog("GnosticeStartPrintingPDFs", "Using print settings to print to " & pageSettings.PrinterSettings.PrinterName)
                    m_pdfPrinter.PrintOptions = pageSettings.PrinterSettings
                End If
            End If
            iLocation = 12
            ' Any scaling other than None is forced to FitOnePage after each margin still at 100
            ' hundredths of an inch, the Margins default, is zeroed one side at a time. Margins of
            ' 100, 50, 100 and 25 become 0, 50, 0 and 25.
            If Not m_pdfPrinter.PageScaleType = Gnostice.PDFOne.PDFPrinter.PrintScaleType.None Then
                With m_pdfPrinter.PrintOptions.DefaultPageSettings.Margins
                    WriteToLog("GnosticeStartPrintingPDFs", "Margins (L,R,T,B): " & .Left & ", " & .Right & ", " & .Top & ", " & CStr(.Bottom))
                    'set each margin to 0 if they are 100
                    If .Left = 100 Then
                        .Left = 0
                    End If
                    If .Right = 100 Then
                        .Right = 0
                    End If
                    If .Top = 100 Then
                        .Top = 0
                    End If
                    If .Bottom = 100 Then
                        .Bottom = 0
                    End If

                    m_pdfPrinter.PageScaleType = Gnostice.PDFOne.PDFPrinter.PrintScaleType.FitOnePage
                End With
            End If

            iLocation = 20
            WriteToLog("GnosticeStartPrintingPDFs", "PDF loaded: " & m_pdfPrinter.PDFLoaded)
            WriteToLog("GnosticeStartPrintingPDFs", "PDF name: " & m_pdfPrinter.InputFileName)
            ' The job name is m_section, a colon and the loaded file name, the same pattern the
            ' Atalasoft route uses.
            m_pdfPrinter.Print(m_section & ": " & m_pdfPrinter.InputFileName)
            WriteToLog("GnosticeStartPrintingPDFs", "Submitting print job")
            GnosticeStartPrintingPDFs = True
        End If

        Exit Function

ExtractPagesError:
        strMessage = "Error occurred at line " & iLocation & ".  Reason: " & Err.Description
        YSUtil_MsgBox(strMessage, MsgBoxStyle.OkOnly, m_section & ".GnosticeStartPrintingPDFs")
        strMessage = "Switching to 'Basic' method"
        YSUtil_MsgBox(strMessage, MsgBoxStyle.OkOnly, m_section & ".GnosticeStartPrintingPDFs")
        ' Written after both messages so later initializations stop choosing Gnostice;
        ' m_PDFBuiltInMethod in this instance is left as it was.
        SaveSetting("ElnetoSoftware", "ElnetoSoftware", "PDFBuiltInMethod", "Basic")
        Exit Function
    End Function

    ''' <summary>
    ''' There is nothing to release for Gnostice, so finishing just reports success.
    ''' </summary>
    Private Function GnosticeFinishPrintingPDFs() As Boolean
        GnosticeFinishPrintingPDFs = True
    End Function
    ''' <summary>
    ''' Same profile lookup as FetchAtalasoftPageScaleType, but value 2 maps to FitOnePage; other
    ''' numbers keep ReduceToFit, and a non-numeric value is reported while still returning
    ''' ReduceToFit.
    ''' </summary>
    Private Function FetchPageScaleType() As Gnostice.PDFOne.PDFPrinter.PrintScaleType
        On Error GoTo FetchPageScaleTypeError
        Dim strMessage As String
        Dim strProfileName As String
        Dim iScale As Integer
        FetchPageScaleType = Gnostice.PDFOne.PDFPrinter.PrintScaleType.ReduceToFit
        strProfileName = GetSetting("ElnetoSoftware", "ElnetoSoftware", "CurrentProfile", "ElnetoSoftware - Outlook")
        iScale = CInt(GetSetting(strProfileName, m_section, "ReduceToFit", CStr(1)))
        If iScale = 0 Then
            FetchPageScaleType = Gnostice.PDFOne.PDFPrinter.PrintScaleType.None
        ElseIf iScale = 1 Then
            FetchPageScaleType = Gnostice.PDFOne.PDFPrinter.PrintScaleType.ReduceToFit
        ElseIf iScale = 2 Then ' No longer supporting stretch.
            FetchPageScaleType = Gnostice.PDFOne.PDFPrinter.PrintScaleType.FitOnePage
        End If
        WriteToLog("FetchPageScaleType", "Page scale type: " & FetchPageScaleType.ToString)
        Exit Function

FetchPageScaleTypeError:
        strMessage = "Error " & Err.Number & " occurred.  Reason: " & Err.Description
        YSUtil_MsgBox(strMessage, MsgBoxStyle.OkOnly, m_section & ".FetchPageScaleType")
        Exit Function
    End Function

    ''' <summary>
    ''' Sets each page's orientation from its bounds before it prints: a page 1100 wide and 850 high
    ''' goes landscape, while a square page stays portrait because the test is strictly greater.
    ''' </summary>
    Private Sub m_pdfPrinter_BeforePrintPage(ByVal sender As Object, ByVal pageNumber As Integer, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles m_pdfPrinter.BeforePrintPage
        Dim rect As Drawing.Rectangle
        rect = e.PageBounds
        If rect.Width > rect.Height Then
            e.PageSettings.Landscape = True
            WriteToLog("GnosticePrintPDF", "Printing page " & pageNumber & " in Landscape mode")
        Else
            e.PageSettings.Landscape = False
            WriteToLog("GnosticePrintPDF", "Printing page " & pageNumber & " in Portrait mode")
        End If
    End Sub

    ''' <summary>
    ''' Closing the form once the reported page number equals TotalPageCount ends the hidden host
    ''' after the last page.
    ''' </summary>
    Private Sub m_pdfPrinter_AfterPrintPage(ByVal sender As Object, ByVal pageNumber As Integer, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles m_pdfPrinter.AfterPrintPage
        If pageNumber = m_pdfPrinter.TotalPageCount Then
            Me.Close() 'Shut down the form
        End If
    End Sub
    '///////////////////////////////////////////

    'MODULES SPECIFIC TO ADOBE PDF SOFTWARE
    '///////////////////////////////////////////    
    Private Function AdobeInitializePrintingPDFs(ByRef pdfPathName As String) As Boolean
        ' Locates the program associated with the PDF and prepares the printer name and switches
        ' for AdobeStartPrintingPDFs, storing the path in m_fileName for the start step. Returns
        ' False if no association is found.
        Dim result As Integer
        Dim pageSettings As System.Drawing.Printing.PageSettings
        Dim iLoc As Integer
        On Error GoTo InitPDFsError

        AdobeInitializePrintingPDFs = False


        iLoc = 2
        m_fileName = pdfPathName

        iLoc = 6
        ' FindExecutable fills lpResult in place, so a 128-character buffer of spaces is allocated
        ' first.
        m_acroPath = New String(" "c, 128)
        result = FindExecutable(pdfPathName, vbNullString, m_acroPath)
        ' Results of 32 or less are errors such as SE_ERR_NOASSOC (31), so the function stops and
        ' returns False.
        If result <= 32 Then
            YSUtil_MsgBox("Error occurred: Acrobat could not be found on this computer.  Printing with the default mechanism", MsgBoxStyle.OkOnly, m_section & ".AdobeStartPrintingPDFs")
            Exit Function
        End If
        pageSettings = FetchPageSettings()
        'print using default printer
        m_printerName = pageSettings.PrinterSettings.PrinterName
        m_printOptions = " /s /h /o /t "
        m_closeAcrobat = True
        AdobeInitializePrintingPDFs = True
        Exit Function

InitPDFsError:
        YSUtil_MsgBox("Error occurred at line " & iLoc & ".  Reason: " & Err.Description, MsgBoxStyle.OkOnly, m_section & ".AdobeInitializePrintingPDFs")
        Exit Function

    End Function

    ''' <summary>
    ''' Asks the shell to print m_fileName with the program associated with it, using the print verb
    ''' and show command 0 so no window is shown; the logged command text combines m_printOptions
    ''' with the quoted printer name.
    ''' </summary>
    Private Function AdobeStartPrintingPDFs() As Boolean
        Dim cmdPrt As String
        Dim result As Integer
        Dim iLoc As Integer
        On Error GoTo StartPrintPDFError

        AdobeStartPrintingPDFs = False
        iLoc = 2

        'Acrobat version
        cmdPrt = m_printOptions & Chr(34) & m_printerName & Chr(34)

        WriteToLog("AdobeStartPrintingPDFs", "Cmd: " & cmdPrt)
        result = ShellExecute(0, "print", m_fileName, "", "", 0)
        ' A shell error is reported with the GetFileError text and the function still goes on to
        ' return True; only a runtime error leaves it False.
        If result <= 32 Then
            YSUtil_MsgBox("Error occurred.  Reason: " & GetFileError(result) & vbCrLf & "Operating on file: " & m_fileName, MsgBoxStyle.OkOnly, m_section & ".PrintAttachments")
        End If

        AdobeStartPrintingPDFs = True
        Exit Function


StartPrintPDFError:
        YSUtil_MsgBox("Error " & Err.Number & " occurred at line " & iLoc & ".  Reason: " & Err.Description, MsgBoxStyle.OkOnly, m_section & ".AdobeStartPrintingPDFs")
        Exit Function

    End Function

    ''' <summary>
    ''' Waits roughly iSeconds using Timer, which counts seconds since midnight; each pass sleeps
    ''' 500 ms and then pumps messages so the UI keeps responding. For 3 seconds the loop runs about
    ''' six times.
    ''' </summary>
    Private Sub PauseFor(ByRef iSeconds As Short)
        Dim fStart As Single
        fStart = Microsoft.VisualBasic.DateAndTime.Timer
        Do While Microsoft.VisualBasic.DateAndTime.Timer - fStart < iSeconds
            Sleep(500)
            ' Yield to other processes.
            System.Windows.Forms.Application.DoEvents()
        Loop
    End Sub

    ''' <summary>
    ''' Translates a ShellExecute or FindExecutable error code into text; codes not listed, such as
    ''' 0, give "Unknown error".
    ''' </summary>
    Private Function GetFileError(ByRef intResult As Short) As String
        Select Case intResult
            Case SE_ERR_FNF : GetFileError = "File not found"
            Case SE_ERR_PNF : GetFileError = "Path not found"
            Case SE_ERR_ACCESSDENIED : GetFileError = "Access Denied"
            Case SE_ERR_OOM : GetFileError = "Out of memory"
            Case SE_ERR_DLLNOTFOUND : GetFileError = "DLL not found"
            Case SE_ERR_SHARE : GetFileError = "A sharing violation occurred"
            Case SE_ERR_ASSOCINCOMPLETE : GetFileError = "Incomplete or invalid file association"
            Case SE_ERR_DDETIMEOUT : GetFileError = "DDE Time out"
            Case SE_ERR_DDEFAIL : GetFileError = "DDE transaction failed"
            Case SE_ERR_DDEBUSY : GetFileError = "DDE busy"
            Case SE_ERR_NOASSOC : GetFileError = "No association for file extension"
            Case ERROR_BAD_FORMAT : GetFileError = "Invalid EXE file or error in EXE image"
            Case Else : GetFileError = "Unknown error"
        End Select

    End Function

    ''' <summary>
    ''' Kills every running process whose name matches processExeName, and the loop is skipped when
    ''' none match. There is no error handler, so a failing Kill raises to the caller; otherwise the
    ''' result is True.
    ''' </summary>
    Public Function ForceProcessTermination(ByRef processExeName As String) As Boolean
        Dim proc As System.Diagnostics.Process
        Dim ctr As Integer
        Dim arrProcess() As System.Diagnostics.Process
        ForceProcessTermination = False
        arrProcess = System.Diagnostics.Process.GetProcessesByName(processExeName)


        If arrProcess.GetLength(0) > 0 Then
            For ctr = arrProcess.GetLowerBound(0) To arrProcess.GetUpperBound(0)
                proc = arrProcess(ctr)
                proc.Kill()
                proc = Nothing
            Next
        End If
        ForceProcessTermination = True
    End Function
    '///////////////////////////////////////////

    Private Sub m_imagePrintDocument_EndPrint(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintEventArgs) Handles m_imagePrintDocument.EndPrint
        ' Runs when the Atalasoft job finishes and releases the print document and viewer,
        ' clearing both fields so the next AtalasoftPrintPDF starts with new objects.
        On Error GoTo EndPrintError


        WriteToLog("AtalasoftPrintPDF", "Successfully printed PDF print job")
        m_imagePrintDocument.Dispose()
        m_imagePrintDocument = Nothing

        m_workspaceViewer.Dispose()
        m_workspaceViewer = Nothing

        Exit Sub

EndPrintError:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxStyle.OkCancel, m_section & ".imagePrintDocument.EndPrint")
        Exit Sub
    End Sub

    ''' <summary>
    ''' Raised before each page: it reads the image at m_currentPage, advances the counter, and sets
    ''' landscape when that image is wider than tall. The first page reads Images(0) and is logged
    ''' as page 1, and an image 2200 wide and 1700 high prints landscape.
    ''' </summary>
    Private Sub m_imagePrintDocument_QueryPageSettings(ByVal sender As Object, ByVal e As System.Drawing.Printing.QueryPageSettingsEventArgs) Handles m_imagePrintDocument.QueryPageSettings
        On Error GoTo QueryPageSettingsError
        Dim image As Atalasoft.Imaging.AtalaImage
        image = m_workspaceViewer.Images(m_currentPage)
        m_currentPage += 1
        With image.Size
            If .Width > .Height Then
                e.PageSettings.Landscape = True
                WriteToLog("AtalasoftPrintPDF", "Printing page " & m_currentPage & " in Landscape mode")
            Else
                e.PageSettings.Landscape = False
                WriteToLog("AtalasoftPrintPDF", "Printing page " & m_currentPage & " in Portrait mode")
            End If
        End With
        Exit Sub

QueryPageSettingsError:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxStyle.OkCancel, m_section & ".imagePrintDocument.QueryPageSettings")
        Exit Sub

    End Sub
End Class
