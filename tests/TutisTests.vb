''' <summary>Tutis started as the Outlook add-in starts it, driven through the Outlook stand-in.</summary>
Public MustInherit Class TutisTestBase
    Implements IDisposable
    ''' <summary>
    ''' Started once for each test by the constructor, and killed in Dispose if it is still running.
    ''' </summary>
    Protected ReadOnly m_tutis As Process
    ''' <summary>
    ''' Holds every line outlook.exe printed while Tutis started, up to and including the first line
    ''' that begins with 0. The last entry is Nothing if the output ended first.
    ''' </summary>
    Protected ReadOnly m_started As New List(Of String)

    Public Sub New()
        UseTestProfile()
        IO.File.Delete(IO.Path.Combine(IO.Path.GetTempPath(), "Tutis.log"))
        ' outlook.exe starts first with an empty message and 30 seconds, so it is already running
        ' when Tutis starts two seconds later.
        Dim outlook As Process = Start("outlook.exe", "", "30")
        Threading.Thread.Sleep(2000)
        m_tutis = Start("Tutis.exe")
        Dim line As String
        Do
            line = outlook.StandardOutput.ReadLine()
            m_started.Add(line)
        Loop Until line Is Nothing OrElse line.StartsWith("0")
        ' Killed as soon as the ready line arrives, so the test does not wait out its 30 seconds.
        outlook.Kill()
    End Sub

    ''' <summary>Sends the message as the add-in does and returns what came back on OutlookCommand.</summary>
    Public Shared Function Send(ByVal message As String, Optional ByVal seconds As Integer = 6) As String
        ' Each call starts a new outlook.exe and reads its output until that output closes, so the
        ' seconds argument bounds the wait.
        Return Start("outlook.exe", message, CStr(seconds)).StandardOutput.ReadToEnd()
    End Function

    Public Overridable Sub Dispose() Implements IDisposable.Dispose
        If Not m_tutis.HasExited Then m_tutis.Kill()
    End Sub
End Class

Public Class TutisTests
    Inherits TutisTestBase

    <Fact>
    Public Sub StartSendsFocusBackThenReady()
        ' Tutis first sends 7, then 0 followed by digits. The next test compares that line with
        ' the reply to 0.
        Assert.Equal("7", m_started(0))
        Assert.Matches("^0\d+$", m_started(1))
    End Sub

    <Fact>
    Public Sub ReadyIsAnsweredWithTheWindowHandle()
        Assert.Equal(m_started(1), Send("0").Trim())
    End Sub

    <Fact>
    Public Sub UnknownCommandIsLoggedAndExitEnds()
        Send("Z", 2)
        Assert.Contains("MessageReceived: Unknown command", LogOf("Tutis"))
        ' After the unknown command Tutis still answers 0 as before, and then 5 must make it exit
        ' within 10 seconds.
        Assert.Equal(m_started(1), Send("0").Trim())
        Send("5", 1)
        Assert.True(m_tutis.WaitForExit(10000))
    End Sub
End Class
