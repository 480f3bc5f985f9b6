' Prints the pages of an image file from a form that keeps itself hidden, using a WorkspaceViewer
' to load the pages and an ImagePrintDocument to print them. StartPrintingImages reads page and
' printer settings and two stored options for the current profile, configures the document, resets
' the page counter and calls Print. During printing, QueryPageSettings takes the next image by the
' shared m_currentPage counter and chooses its orientation. EndPrint logs the job and disposes
' both the document and the viewer, so each call to StartPrintingImages creates new ones.
Imports System.Collections.ObjectModel

Imports Atalasoft.Imaging
Imports Atalasoft.Imaging.WinControls


Friend Class frmPrintIMAGE
    Inherits System.Windows.Forms.Form

    Dim m_workspaceViewer As WorkspaceViewer
    Private WithEvents m_imagePrintDocument As ImagePrintDocument

    ''' <summary>
    ''' Zero-based index of the next image whose page settings are queried; it is reset before Print
    ''' and advanced once per QueryPageSettings call.
    ''' </summary>
    Dim m_currentPage As Integer

    Public Function StartPrintingImages(ByVal imagefileName As String) As Boolean
        On Error GoTo StartPrintingImages_EH
        Dim sErrText As String

        Dim profileName As String

        ' The result stays False unless every step through Print succeeds; any error jumps to the
        ' handler, which leaves it False.
        StartPrintingImages = False

        Dim pageSettings As System.Drawing.Printing.PageSettings = FetchPageSettings()

        Dim printerSettings As System.Drawing.Printing.PrinterSettings = FetchPrinterSettings()

        ' The profile name read here is the application name for the option lookups that follow.
        profileName = GetSetting("ElnetoSoftware", "ElnetoSoftware", "CurrentProfile", "ElnetoSoftware - Outlook")

        ' Stored values are strings converted by CBool, and a missing key falls back to "True", so
        ' fitting and centering are on by default.
        Dim fitToResize As Boolean = CBool(GetSetting(profileName, m_section, "FitToResize", CStr(True)))
        Dim centerPage As Boolean = CBool(GetSetting(profileName, m_section, "CenterPage", CStr(True)))

        m_workspaceViewer = New WorkspaceViewer()

        m_workspaceViewer.Open(imagefileName)

        ' Create a new printing document with a collection of images

        m_imagePrintDocument = New ImagePrintDocument(m_workspaceViewer.Images)

        ' StandardPrintController prints without showing the usual progress dialog.
        m_imagePrintDocument.PrintController = New System.Drawing.Printing.StandardPrintController()


        ' Now set the print options and print

        m_imagePrintDocument.Center = centerPage

        If fitToResize Then
            m_imagePrintDocument.ScaleMode = PrintScaleMode.FitToMargins
        Else
            m_imagePrintDocument.ScaleMode = PrintScaleMode.None
        End If

        m_imagePrintDocument.DefaultPageSettings = pageSettings

        m_imagePrintDocument.PrinterSettings = printerSettings

        ' Iterates through the collection of images inside the ImagePrintDocument class.

        m_imagePrintDocument.SetImagesFromImageCollection(m_workspaceViewer.Images)

        ' QueryPageSettings indexes images from this counter, so it must be zero before Print
        ' starts.
        m_currentPage = 0

        ' Print runs synchronously, so QueryPageSettings and EndPrint fire inside this call, and
        ' the document and viewer are already disposed when the log line below runs.
        m_imagePrintDocument.Print()

        WriteToLog("PrintImage", "Successfully printed " & imagefileName)

        StartPrintingImages = True

        Exit Function

StartPrintingImages_EH:
        sErrText = "Error " & Err.Number & " occurred.  Reason: " & Err.Description
        YSUtil_MsgBox(sErrText, MsgBoxStyle.ApplicationModal + MsgBoxStyle.OkOnly, m_section & ".StartPrintingPDFs")
        ' EndPrint did not run, so the document and viewer are released here.
        If Not m_imagePrintDocument Is Nothing Then m_imagePrintDocument.Dispose()
        If Not m_workspaceViewer Is Nothing Then m_workspaceViewer.Dispose()


    End Function
    Private Sub Form_Initialize_Renamed()
        Me.Visible = False

    End Sub

    ''' <summary>
    ''' The form hides itself and stays out of the taskbar on load, activation and first show, so it
    ''' only hosts the printing.
    ''' </summary>
    Private Sub frmPrintIMAGE_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        Me.ShowInTaskbar = False
        Me.Visible = False
    End Sub


    Private Sub frmPrintIMAGE_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        Me.Visible = False
    End Sub

    Private Sub frmPrintIMAGE_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Me.ShowInTaskbar = False
        Me.Visible = False

    End Sub

    Private Sub m_imagePrintDocument_EndPrint(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintEventArgs) Handles m_imagePrintDocument.EndPrint
        On Error GoTo m_imagePrintDocument_EndPrint_EH
        Dim sErrText As String

        WriteToLog("AtalasoftPrintImage", "Successfully printed image print job")
        ' Setting the fields to Nothing after disposing keeps the Is Nothing checks in
        ' StartPrintingImages' handler from disposing them a second time.
        m_imagePrintDocument.Dispose()
        m_imagePrintDocument = Nothing
        m_workspaceViewer.Dispose()
        m_workspaceViewer = Nothing

        Exit Sub

m_imagePrintDocument_EndPrint_EH:
        sErrText = "Error occurred.  Reason: " & Err.Description
        ' The error is only reported and the sub returns normally, so Print and
        ' StartPrintingImages can still finish as successful.
        YSUtil_MsgBox(sErrText, MsgBoxStyle.OkCancel + MsgBoxStyle.ApplicationModal, m_section & ".ImagePrintDocument.EndPrint")

    End Sub

    Private Sub m_imagePrintDocument_QueryPageSettings(ByVal sender As Object, ByVal e As System.Drawing.Printing.QueryPageSettingsEventArgs) Handles m_imagePrintDocument.QueryPageSettings

        On Error GoTo m_imagePrintDocument_QueryPageSettings_EH
        Dim sErrText As String

        ' If the page we are printing is wider than it is tall, print it as a landscape page.
        ' Otherwise, it's portrait.

        Dim theImage As AtalaImage

        ' The image is read before the increment, so the first call gets image 0 while logs count
        ' from one: on the third page the counter goes from 2 to 3 and the log says image 3.
        theImage = m_workspaceViewer.Images(m_currentPage)
        m_currentPage += 1


        Dim profileName As String

        profileName = GetSetting("ElnetoSoftware", "ElnetoSoftware", "CurrentProfile", "ElnetoSoftware - Outlook")
        Dim pageOrientation As String
        ' "Landscape" or "Portrait" forces that orientation for every page; any other value,
        ' including the default "Auto", goes by shape, so a 1700x1100 image prints landscape and a
        ' square one portrait, because its width is not greater.
        pageOrientation = GetSetting(profileName, m_section, "UserForcedPageOrientation", "Auto")

        If pageOrientation = "Landscape" Then
            e.PageSettings.Landscape = True
            WriteToLog("AtalasoftPrintImage", "Printing image " & CStr(m_currentPage) & " in Landscape mode")
        ElseIf pageOrientation = "Portrait" Then
            e.PageSettings.Landscape = False
            WriteToLog("AtalasoftPrintImage", "Printing image " & CStr(m_currentPage) & " in Portrait mode")
        Else
            If theImage.Size.Width > theImage.Size.Height Then
                e.PageSettings.Landscape = True
                WriteToLog("AtalasoftPrintImage", "Printing image " & CStr(m_currentPage) & " in Landscape mode")
            Else
                e.PageSettings.Landscape = False
                WriteToLog("AtalasoftPrintImage", "Printing image " & CStr(m_currentPage) & " in Portrait mode")
            End If
        End If
        Exit Sub

m_imagePrintDocument_QueryPageSettings_EH:
        sErrText = "Error occurred.  Reason: " & Err.Description
        ' The error is only shown; the event returns normally and printing goes on.
        YSUtil_MsgBox(sErrText, MsgBoxStyle.OkCancel + MsgBoxStyle.ApplicationModal, m_section & ".ImagePrintDocument.QueryPageSettings")


    End Sub
End Class
