<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Runs the built programs as a user does, under the X display, and works their windows.</summary>
Module Helpers
    Public ReadOnly Bin As String = IO.Path.GetFullPath(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, ".."))
    Public Const Profile As String = "ElnetoSoftware - Tests"

    Sub New()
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
