<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Runs the built programs as a user does, under the X display, and works their windows.</summary>
Module Helpers
    Public ReadOnly Bin As String = IO.Path.GetFullPath(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, ".."))
    Public Const Profile As String = "ElnetoSoftware - Tests"

    ''' <summary>The programs read their settings under this profile.</summary>
    Public Sub UseTestProfile()
        SaveSetting("ElnetoSoftware", "ElnetoSoftware", "CurrentProfile", Profile)
    End Sub

    Public Function Start(ByVal program As String, ByVal ParamArray args() As String) As Process
        Dim line As String = String.Join(" ", {IO.Path.Combine(Bin, program)}.Concat(args).Select(Function(a) """" & a & """"))
        Return Process.Start(New ProcessStartInfo("mono", line) With {.UseShellExecute = False, .RedirectStandardOutput = True})
    End Function

    Public Function Shell(ByVal command As String, ByVal args As String) As String
        Dim p As Process = Process.Start(New ProcessStartInfo(command, args) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Dim output As String = p.StandardOutput.ReadToEnd()
        p.WaitForExit()
        Return output
    End Function

    ''' <summary>The id of the first window with exactly that name, waiting up to the given seconds; Nothing if none.</summary>
    Public Function FindWindow(ByVal name As String, Optional ByVal seconds As Integer = 20) As String
        Dim until As Date = Now.AddSeconds(seconds)
        Do
            Dim ids As String = Shell("xdotool", "search --onlyvisible --name ""^" & Text.RegularExpressions.Regex.Escape(name) & "$""").Trim()
            If ids <> "" Then Return ids.Split(CChar(vbLf))(0)
            Threading.Thread.Sleep(250)
        Loop While Now < until
        Return Nothing
    End Function

    ''' <summary>Clicks the window (a button) with that name.</summary>
    Public Sub Click(ByVal name As String)
        Dim id As String = FindWindow(name)
        Assert.True(id IsNot Nothing, "no window " & name)
        Threading.Thread.Sleep(1000)
        Shell("xdotool", "mousemove --window " & id & " 5 5 click 1")
        Threading.Thread.Sleep(500)
    End Sub

    Public Function LogOf(ByVal program As String) As String
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), program & ".log")
        Return If(IO.File.Exists(path), IO.File.ReadAllText(path), "")
    End Function
End Module

''' <summary>Runs PrintHelperEx as its callers do and reads what the printer stand-in (cups-pdf) printed.</summary>
Module Printing
    Public Const Jobs As String = "/var/spool/cups-pdf/jobs"

    Public Sub ResetPrintSettings()
        UseTestProfile()
        SaveSetting(Profile, "PrintHelperEx", "PrintStyle", "BuiltIn")
        SaveSetting(Profile, "PrintHelperEx", "PrinterName", "")
        SaveSetting(Profile, "PrintHelperEx", "UserForcedPageOrientation", "Auto")
        SaveSetting(Profile, "PrintHelperEx", "FitToResize", "True")
        SaveSetting(Profile, "PrintHelperEx", "CenterPage", "True")
        SaveSetting(Profile, "PrintHelperEx", "ReduceToFit", "1")
        SaveSetting("ElnetoSoftware", "ElnetoSoftware", "PDFBuiltInMethod", "Gnostice")
    End Sub

    Public Function Data(ByVal name As String) As String
        Return IO.Path.Combine(Bin, "..", "tests", "data", name)
    End Function

    ''' <summary>Prints the file, answering with OK a message box of each title given, in order; returns the exit code.</summary>
    Public Function PrintFile(ByVal file As String, ByVal ParamArray messageTitles() As String) As Integer
        For Each job As String In IO.Directory.GetFiles(Jobs)
            IO.File.Delete(job)
        Next
        IO.File.Delete(IO.Path.Combine(IO.Path.GetTempPath(), "PrintHelperEx.log"))
        Dim program As Process = Start("PrintHelperEx.exe", file)
        For Each title As String In messageTitles
            Assert.True(FindWindow(title) IsNot Nothing, "no message " & title)
            Click("OK")
        Next
        Assert.True(program.WaitForExit(60000))
        Return program.ExitCode
    End Function

    ''' <summary>The printed job: each page's orientation, "P" or "L", comma separated; "" when nothing was printed.</summary>
    Public Function PrintedPages(Optional ByVal seconds As Integer = 20) As String
        Dim until As Date = Now.AddSeconds(seconds)
        Do
            For Each job As String In IO.Directory.GetFiles(Jobs, "*.pdf")
                Dim sizes = Text.RegularExpressions.Regex.Matches(Shell("pdfinfo", "-l 999 """ & job & """"), "Page +\d+ size: +([\d.]+) x ([\d.]+)")
                If sizes.Count > 0 Then Return String.Join(",", sizes.Cast(Of Text.RegularExpressions.Match)().Select(Function(m) If(CDbl(m.Groups(1).Value) > CDbl(m.Groups(2).Value), "L", "P")))
            Next
            Threading.Thread.Sleep(500)
        Loop While Now < until
        Return ""
    End Function

    ''' <summary>Where the ink lies on the printed first page, in tenths of an inch.</summary>
    Public Function InkBox() As Rectangle
        Assert.NotEqual("", PrintedPages())
        Dim pgm As String = IO.Path.Combine(IO.Path.GetTempPath(), "ink")
        Shell("pdftoppm", "-r 10 -gray -singlefile """ & IO.Directory.GetFiles(Jobs, "*.pdf")(0) & """ """ & pgm & """")
        Dim bytes() As Byte = IO.File.ReadAllBytes(pgm & ".pgm")
        Dim header() As String = Text.Encoding.ASCII.GetString(bytes, 0, 20).Split({" "c, CChar(vbLf)}, 4)
        Dim width As Integer = CInt(header(1)), height As Integer = CInt(header(2))
        Dim start As Integer = bytes.Length - width * height
        Dim ink As Rectangle = Rectangle.Empty
        For y As Integer = 0 To height - 1
            For x As Integer = 0 To width - 1
                If bytes(start + y * width + x) < 128 Then
                    ink = If(ink.IsEmpty, New Rectangle(x, y, 1, 1), Rectangle.Union(ink, New Rectangle(x, y, 1, 1)))
                End If
            Next
        Next
        Return ink
    End Function
End Module
