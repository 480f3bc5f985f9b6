''' <summary>
''' Prints image files through PrintHelperEx and checks the printed job's page shapes and where the
''' ink lies. The constructor resets every print setting before each test. Each test then changes
''' only the settings it names under Section before it calls PrintFile.
''' </summary>
Public Class PrintHelperExTests
    Private Const Section As String = "PrintHelperEx"

    Public Sub New()
        ResetPrintSettings()
    End Sub

    <Fact>
    Public Sub WideImagePrintsOneLandscapePageFittedToTheMargins()
        Assert.Equal(0, PrintFile(Data("wide.png")))
        Assert.Equal("L", PrintedPages())
        ' InkBox measures in tenths of an inch, so a width of 90 to 100 means the fitted image
        ' spans 9 to 10 inches of the landscape page.
        Assert.InRange(InkBox().Width, 90, 100)
    End Sub

    <Fact>
    Public Sub TiffPrintsEveryPageByItsShape()
        Assert.Equal(0, PrintFile(Data("three.tif")))
        Assert.Equal("P,L,P", PrintedPages())
    End Sub

    <Fact>
    Public Sub ForcedPortraitOverridesTheShape()
        SaveSetting(Profile, Section, "UserForcedPageOrientation", "Portrait")
        Assert.Equal(0, PrintFile(Data("wide.png")))
        Assert.Equal("P", PrintedPages())
    End Sub

    <Fact>
    Public Sub WithoutFitTheImageKeepsItsSizeAtTheMarginOrCentred()
        SaveSetting(Profile, Section, "FitToResize", "False")
        SaveSetting(Profile, Section, "CenterPage", "False")
        Assert.Equal(0, PrintFile(Data("wide.png")))
        Dim ink As Rectangle = InkBox()
        ' With fitting off the image keeps its own width of about 2 inches, and its left edge sits
        ' about 1 inch in.
        Assert.InRange(ink.Width, 19, 23)
        Assert.InRange(ink.Left, 9, 11)
        SaveSetting(Profile, Section, "CenterPage", "True")
        Assert.Equal(0, PrintFile(Data("wide.png")))
        ' With centring on, the same image moves right so that its left edge sits 4.5 to 5 inches
        ' in.
        Assert.InRange(InkBox().Left, 45, 50)
    End Sub

    <Fact>
    Public Sub MissingFileShowsTheMessageAndExits1()
        ' PrintFile answers the one message box with this title. The short 3-second wait then
        ' confirms that no job appeared.
        Assert.Equal(1, PrintFile(Data("missing.png"), "PrintHelperEx.StartPrintingPDFs"))
        Assert.Equal("", PrintedPages(3))
    End Sub
End Class
