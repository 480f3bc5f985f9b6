''' <summary>
''' Prints PDF files through PrintHelperEx using the method named by the global PDFBuiltInMethod
''' setting, which ResetPrintSettings sets to Gnostice before each test. The tests check page
''' shapes, log lines and exit codes, with each expected message box answered. One test checks that
''' a failure rewrites the method setting for later jobs. The last test calls the form's private
''' scale-type methods through reflection, on an object whose constructor never ran.
''' </summary>
Public Class PrintPdfTests
    Public Sub New()
        ResetPrintSettings()
    End Sub

    <Fact>
    Public Sub GnosticePrintsEachPageByItsShape()
        Assert.Equal(0, PrintFile(Data("two-pages.pdf")))
        Assert.Equal("P,L", PrintedPages())
        ' PrintFile deletes the log before starting the program, so this line can only come from
        ' this run.
        Assert.Contains("Printing page 2 in Landscape mode", LogOf("PrintHelperEx"))
    End Sub

    <Fact>
    Public Sub FormIsFlattenedThenPrinted()
        Assert.Equal(0, PrintFile(Data("form.pdf")))
        Assert.Equal("P", PrintedPages())
    End Sub

    <Fact>
    Public Sub BasicMethodPrintsThroughAtalasoft()
        ' This setting is global rather than under the test profile, so the constructor's reset is
        ' what puts it back for the next test.
        SaveSetting("ElnetoSoftware", "ElnetoSoftware", "PDFBuiltInMethod", "Basic")
        Assert.Equal(0, PrintFile(Data("two-pages.pdf")))
        Assert.Equal("P,L", PrintedPages())
        Assert.Contains("AtalasoftPrintPDF: Successfully printed PDF print job", LogOf("PrintHelperEx"))
    End Sub

    <Fact>
    Public Sub GnosticeFailureSwitchesLaterJobsToBasic()
        SaveSetting(Profile, "PrintHelperEx", "PrinterName", "NoSuchPrinter")
        ' Both message boxes with this title are answered before the exit code 1 is read. The
        ' failure must also leave the global method set to Basic.
        Assert.Equal(1, PrintFile(Data("two-pages.pdf"), "PrintHelperEx.GnosticeStartPrintingPDFs", "PrintHelperEx.GnosticeStartPrintingPDFs"))
        Assert.Equal("Basic", GetSetting("ElnetoSoftware", "ElnetoSoftware", "PDFBuiltInMethod"))
    End Sub

    <Fact>
    Public Sub DamagedPdfStopsAtLoad()
        Assert.Equal(1, PrintFile(Data("damaged.pdf"), "PrintHelperEx.GnosticeInitializePrintingPDFs"))
        Assert.Equal("", PrintedPages(3))
    End Sub

    <Theory>
    <InlineData("0", "None", "None")>
    <InlineData("1", "ReduceToFit", "ReduceToFit")>
    <InlineData("2", "FitOnePage", "StretchToFit")>
    <InlineData("7", "ReduceToFit", "ReduceToFit")>
    Public Sub ReduceToFitSettingMapsToTheScaleTypes(ByVal setting As String, ByVal gnostice As String, ByVal atalasoft As String)
        ' Setting 7 is not one of the listed values and maps like 1, to ReduceToFit. Setting 2
        ' maps to different names for the two libraries.
        SaveSetting(Profile, "PrintHelperEx", "ReduceToFit", setting)
        ' The scale type methods read only the settings, so the form is not built (nor shown).
        Dim form As Object = Runtime.Serialization.FormatterServices.GetUninitializedObject(Type.GetType("PrintHelperEx.frmPrintPDF, PrintHelperEx"))
        Dim flags As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        ' ToString turns each returned value into its name, which is compared with the InlineData
        ' strings.
        Assert.Equal(gnostice, form.GetType().GetMethod("FetchPageScaleType", flags).Invoke(form, Nothing).ToString())
        Assert.Equal(atalasoft, form.GetType().GetMethod("FetchAtalasoftPageScaleType", flags).Invoke(form, Nothing).ToString())
    End Sub
End Class
