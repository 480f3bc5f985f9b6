''' <summary>
''' Asks the upgrade server, whose address is the UpgradeServer setting (section ElnetoSoftware),
''' for the newest versions, and fetches and starts an upgrade. The server keeps one
''' "name=version" line a product in versions.txt, and the installer as Setup.exe.
''' </summary>
Public Class CUpgrade
    Private Function ServerAddress() As String
        Return GetSetting(YSUtil_GetAppTitle(), "ElnetoSoftware", "UpgradeServer", "").TrimEnd("/"c)
    End Function

    ''' <summary>"Yes" when the server's newest version for the name is newer, "No" when not, else the error.</summary>
    Public Function IsUpgradeAvailable(ByVal name As String, ByVal version As String, ByVal showProgress As Boolean) As String
        Try
            Dim versions As String
            Using client As New Net.WebClient()
                versions = client.DownloadString(ServerAddress() & "/versions.txt")
            End Using
            For Each line As String In versions.Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries)
                If line.StartsWith(name & "=") AndAlso New Version(line.Substring(name.Length + 1)) > New Version(version) Then
                    Return "Yes"
                End If
            Next
            Return "No"
        Catch ex As Exception
            Dim message As String = "Could not check for upgrades of " & name & ".  Reason: " & ex.Message
            If showProgress Then
                YSUtil_MsgBox(message, MsgBoxStyle.OkOnly, "CUpgrade.IsUpgradeAvailable")
            Else
                SharedGlobals.WriteToLog("IsUpgradeAvailable", message)
            End If
            Return message
        End Try
    End Function

    ''' <summary>The installer's address on the server for that section and version.</summary>
    Public Function UpgradeLocation(ByVal section As String, ByVal version As String) As String
        Return ServerAddress() & "/Setup.exe?product=" & Uri.EscapeDataString(section) & "&version=" & Uri.EscapeDataString(version)
    End Function

    ''' <summary>Downloads the installer to the temp folder and starts UpgradeInstaller with its path.</summary>
    Public Sub InstallUpdate(ByVal broadcaster As XDMessaging.IXDBroadcaster, ByVal url As String, ByVal showProgress As Boolean)
        Dim installer As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetFileName(New Uri(url).AbsolutePath))
        Using client As New Net.WebClient()
            client.DownloadFile(url, installer)
        End Using
        SharedGlobals.WriteToLog("InstallUpdate", "Downloaded " & installer)
        Process.Start(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "UpgradeInstaller.exe"), """" & installer & """")
    End Sub
End Class
