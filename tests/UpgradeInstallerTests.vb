''' <summary>
''' Runs UpgradeInstaller.exe with the installer path as its argument and works its window with
''' clicks. Continue... must start the installer, which writes ElnetoSetup.log in the temp folder,
''' and then the program must exit. A running process named outlook makes the program ask first: No
''' keeps it open and Yes goes on. With no argument an ExecuteInstaller error box appears, and then
''' the window comes back.
''' </summary>
Public Class UpgradeInstallerTests
    Private ReadOnly m_setupLog As String = IO.Path.Combine(IO.Path.GetTempPath(), "ElnetoSetup.log")

    <Fact>
    Public Sub ContinueStartsTheInstallerAndCloses()
        IO.File.Delete(m_setupLog)
        Dim program As Process = Start("UpgradeInstaller.exe", IO.Path.Combine(Bin, "Setup.exe"))
        Click("Continue...")
        Assert.True(program.WaitForExit(20000))
        ' Waits so that the installer the program started has time to write its log.
        Threading.Thread.Sleep(2000)
        Assert.Contains("Setup.exe", IO.File.ReadAllText(m_setupLog))
    End Sub

    <Fact>
    Public Sub RunningOutlookAsksAndNoStops()
        IO.File.Delete(m_setupLog)
        ' Any process named outlook stands for a running Outlook.
        IO.File.Copy("/bin/sleep", IO.Path.Combine(IO.Path.GetTempPath(), "outlook"), True)
        ' Runs for 60 seconds, which outlasts the clicks. It is killed and awaited before the log
        ' is checked.
        Dim outlook As Process = Process.Start(IO.Path.Combine(IO.Path.GetTempPath(), "outlook"), "60")
        Dim program As Process = Start("UpgradeInstaller.exe", IO.Path.Combine(Bin, "Setup.exe"))
        Click("Continue...")
        Click("No")
        ' No must leave the program running with its window, ready for Continue... again.
        Assert.False(program.HasExited)
        Click("Continue...")
        Click("Yes")
        Assert.True(program.WaitForExit(20000))
        outlook.Kill()
        outlook.WaitForExit()
        Threading.Thread.Sleep(2000)
        Assert.True(IO.File.Exists(m_setupLog))
    End Sub

    <Fact>
    Public Sub NoArgumentShowsTheErrorAndTheWindowAgain()
        Dim program As Process = Start("UpgradeInstaller.exe")
        Click("Continue...")
        Assert.NotNull(FindWindow("ExecuteInstaller"))
        Click("OK")
        ' False means the program is still running two seconds after the error box is dismissed.
        Assert.False(program.WaitForExit(2000))
        Assert.NotNull(FindWindow("Upgrade"))
        program.Kill()
    End Sub
End Class
