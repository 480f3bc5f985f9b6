''' <summary>
''' A module's trial. Nothing activates a module, so every module runs as a trial, which starts
''' the first time its section is checked and lasts TrialDays days.
''' </summary>
Public Class CActivation
    Public Const TrialDays As Integer = 30
    Private ReadOnly m_trialStart As Date

    Public Sub New(ByVal section As String, ByVal addInId As Integer)
        Dim started As String = GetSetting(YSUtil_GetAppTitle(), section, "TrialStart", "")
        If started = "" Then
            started = Today.ToString("yyyy-MM-dd")
            SaveSetting(YSUtil_GetAppTitle(), section, "TrialStart", started)
        End If
        m_trialStart = Date.ParseExact(started, "yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture)
    End Sub

    Public Function IsInTrialMode() As Boolean
        Return True
    End Function

    ''' <summary>TrialDays on the day the trial starts, then one less each day, never below 0.</summary>
    Public Function DaysLeftInTrial() As Integer
        Return Math.Min(TrialDays, Math.Max(0, TrialDays - CInt(DateDiff(DateInterval.Day, m_trialStart, Today))))
    End Function
End Class
