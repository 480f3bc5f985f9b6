''' <summary>
''' Checks Tutis's answer to a message starting with 3 that lists modules as triples of id, name and
''' version. Each module's settings are prepared by SetModule beforehand. The expected reply is 6
''' followed by the one id whose trial has run out, and a window titled with that module's name and
''' trial state must appear. TrialTests calls CActivation directly: a trial lasts 30 days from the
''' TrialStart setting, and that setting is written at the first check when it is empty.
''' </summary>
Public Class SecurityTests
    Inherits TutisTestBase

    ''' <summary>
    ''' Writes the module's add-in id and trial start date under its own section. Under the shared
    ''' section it records whether the security form already checked the module; passing False leads
    ''' to the trial window path.
    ''' </summary>
    Private Shared Sub SetModule(ByVal section As String, ByVal addInId As Integer, ByVal trialStart As Date, Optional ByVal checkedBySecurityForm As Boolean = True)
        SaveSetting(Profile, section, "AddInId", CStr(addInId))
        SaveSetting(Profile, section, "TrialStart", trialStart.ToString("yyyy-MM-dd"))
        SaveSetting(Profile, "ElnetoSoftware", section, CStr(checkedBySecurityForm))
    End Sub

    <Fact>
    Public Sub ModuleWhoseTrialIsOverIsDisabledAndSkippedIdsAreNot()
        SetModule("A", 5, Today)
        SetModule("B", 6, Today.AddDays(-100))
        ' C, with id 40, and I, with id -1, are both 100 days into their trial, yet neither may
        ' appear in the answer.
        SetModule("C", 40, Today.AddDays(-100))
        SetModule("I", -1, Today.AddDays(-100))
        Dim answers As String = Send("3A; Module A; 1.0; B; Module B; 1.0; C; Module C; 1.0; I; Module I; 1.0")
        Assert.Equal("6B", answers.Trim())
        Assert.NotNull(FindWindow("Module B - Trial Over"))
    End Sub

    <Fact>
    Public Sub ActivationPathShowsTheTrialWindow()
        SetModule("B", 6, Today.AddDays(-100), False)
        Assert.Equal("6B", Send("3B; Module B; 1.0").Trim())
        Assert.NotNull(FindWindow("Module B - Trial Mode"))
    End Sub

    <Fact>
    Public Sub DuplicateEliminatorsAreCheckedByTheirLicenceFiles()
        SetModule("D", 32, Today)
        ' Both eliminators start with id 0. After the check their ids must have been rewritten to
        ' 9 and 13.
        SetModule("DuplicateContacts", 0, Today)
        SetModule("DuplicateNotes", 0, Today.AddDays(-100))
        IO.File.WriteAllText(IO.Path.Combine(Bin, "DuplicateContacts.lic"), "Duplicate Contacts Eliminator")
        ' Only Notes, whose trial started 100 days ago, should be reported. The trailing line
        ' break in its licence file must not change that.
        IO.File.WriteAllText(IO.Path.Combine(Bin, "DuplicateNotes.lic"), "Duplicate Notes Eliminator" & vbCrLf)
        Try
            Assert.Equal("6DuplicateNotes", Send("3D; Duplicate Eliminators; 1.0").Trim())
        Finally
            IO.File.Delete(IO.Path.Combine(Bin, "DuplicateContacts.lic"))
            IO.File.Delete(IO.Path.Combine(Bin, "DuplicateNotes.lic"))
        End Try
        Assert.Equal("9", GetSetting(Profile, "DuplicateContacts", "AddInId"))
        Assert.Equal("13", GetSetting(Profile, "DuplicateNotes", "AddInId"))
    End Sub
End Class

''' <summary>
''' With a 30-day trial, 29 days ago leaves 1 day. Both 30 and 400 days ago leave 0, yet
''' IsInTrialMode must hold in every case.
''' </summary>
Public Class TrialTests
    <Theory>
    <InlineData(0, 30)>
    <InlineData(29, 1)>
    <InlineData(30, 0)>
    <InlineData(400, 0)>
    Public Sub TrialDaysLeft(ByVal daysAgo As Integer, ByVal daysLeft As Integer)
        ElnetoShared.CYSUtil.YSUtil_Initialize(Profile, "ElnetoSoftware")
        SaveSetting(Profile, "Edge", "TrialStart", Today.AddDays(-daysAgo).ToString("yyyy-MM-dd"))
        Dim activation As New ElnetoRegistration.CActivation("Edge", 6)
        Assert.True(activation.IsInTrialMode())
        Assert.Equal(daysLeft, activation.DaysLeftInTrial())
    End Sub

    <Fact>
    Public Sub TrialStartsAtTheFirstCheck()
        ElnetoShared.CYSUtil.YSUtil_Initialize(Profile, "ElnetoSoftware")
        ' An empty start date makes the first DaysLeftInTrial call record today, which gives the
        ' full 30 days.
        SaveSetting(Profile, "Fresh", "TrialStart", "")
        Assert.Equal(30, New ElnetoRegistration.CActivation("Fresh", 6).DaysLeftInTrial())
        Assert.Equal(Today.ToString("yyyy-MM-dd"), GetSetting(Profile, "Fresh", "TrialStart"))
    End Sub
End Class
