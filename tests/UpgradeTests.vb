''' <summary>Upgrade checks through Tutis against the upgrade server stand-in on 127.0.0.1.</summary>
Public Class UpgradeTests
    Inherits TutisTestBase
    ''' <summary>
    ''' Sent after a command digit: a first triple for the product, then the A and B triples, each
    ''' as id, name and version.
    ''' </summary>
    Private Const Modules As String = "ElnetoSoftware; Outlook Tools; 5.1.0; A; Module A; 1.0; B; Module B; 1.0"
    Private ReadOnly m_server As Process
    ''' <summary>
    ''' Deleted by the constructor, so if the file exists later, the download happened in the
    ''' current test.
    ''' </summary>
    Private ReadOnly m_downloaded As String = IO.Path.Combine(IO.Path.GetTempPath(), "Setup.exe")
    Private ReadOnly m_setupLog As String = IO.Path.Combine(IO.Path.GetTempPath(), "ElnetoSetup.log")

    Public Sub New()
        ' The server script gets port 8765, which matches the UpgradeServer setting. The sleep at
        ' the end of the constructor gives it time to start.
        m_server = Process.Start("bash", """" & IO.Path.Combine(Bin, "..", "stubs", "upgrade-server", "serve.sh") & """ 8765")
        SaveSetting(Profile, "ElnetoSoftware", "UpgradeServer", "http://127.0.0.1:8765")
        For Each section As String In {"A", "B"}
            ' Marks A and B as checked and starts both trials today, so neither trial is over
            ' during the upgrade tests.
            SaveSetting(Profile, "ElnetoSoftware", section, "True")
            SaveSetting(Profile, section, "TrialStart", Today.ToString("yyyy-MM-dd"))
        Next
        IO.File.Delete(m_downloaded)
        IO.File.Delete(m_setupLog)
        Threading.Thread.Sleep(1000)
    End Sub

    Public Overrides Sub Dispose()
        ' The server is stopped and awaited before the base class kills Tutis, which frees the
        ' port for the next test's server.
        m_server.Kill()
        m_server.WaitForExit()
        MyBase.Dispose()
    End Sub

    <Fact>
    Public Sub YesDownloadsAndRunsTheInstaller()
        ' Command 1 with the module list asks for an upgrade check. The question must name Module
        ' A as the newer one.
        Start("outlook.exe", "1" & Modules, "2")
        Assert.NotNull(FindWindow("A newer version of Module A is available.  Would you like to upgrade it now?"))
        Click("Yes")
        Click("Continue...")
        Threading.Thread.Sleep(2000)
        ' The setup log must name the file downloaded to the temp folder.
        Assert.Contains(m_downloaded, IO.File.ReadAllText(m_setupLog))
    End Sub

    <Fact>
    Public Sub NoDownloadsNothing()
        Start("outlook.exe", "1" & Modules, "2")
        Click("No")
        Threading.Thread.Sleep(2000)
        Assert.False(IO.File.Exists(m_downloaded))
    End Sub

    <Fact>
    Public Sub NothingNewerShowsTheCompletionWindow()
        ' Command 2 with only Module B finds nothing newer, so the check ends at the completion
        ' window.
        Start("outlook.exe", "2ElnetoSoftware; Outlook Tools; 5.1.0; B; Module B; 1.0", "2")
        Assert.NotNull(FindWindow("Upgrade Check Complete"))
        Assert.NotNull(FindWindow("All of your modules are up to date.  There is nothing to upgrade."))
    End Sub

    <Fact>
    Public Sub ServerDownShowsTheErrorAndOffersNothing()
        ' Port 8766 has no server, so each check fails with an error box. Three boxes are
        ' answered, one for each listed triple, before the completion window appears.
        SaveSetting(Profile, "ElnetoSoftware", "UpgradeServer", "http://127.0.0.1:8766")
        Start("outlook.exe", "2" & Modules, "2")
        For i As Integer = 1 To 3
            Assert.NotNull(FindWindow("CUpgrade.IsUpgradeAvailable"))
            Click("OK")
        Next
        Assert.NotNull(FindWindow("Upgrade Check Complete"))
        ' Waits only one second, for a window that must not appear.
        Assert.Null(FindWindow("Upgrade Available", 1))
    End Sub

    <Fact>
    Public Sub SecurityThenUpgrade()
        SaveSetting(Profile, "B", "AddInId", "6")
        ' A start date far in the past puts B's trial over, so command 4 must show the trial-over
        ' window first.
        SaveSetting(Profile, "B", "TrialStart", "2000-01-01")
        ' outlook.exe waits 12 seconds here, which is long enough for the dialog and the No click
        ' before its output is read to the end.
        Dim outlook As Process = Start("outlook.exe", "4" & Modules, "12")
        Assert.NotNull(FindWindow("Module B - Trial Over"))
        Click("No")
        Assert.Contains("6B", outlook.StandardOutput.ReadToEnd())
    End Sub
End Class
