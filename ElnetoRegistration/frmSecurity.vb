Public Class frmSecurity
    Public Property AddInId As Integer

    ''' <summary>
    ''' True while the module's trial has days left. When it is over, this window tells so, with the
    ''' module's friendly name in its caption, and the answer is False.
    ''' </summary>
    Public Function ModuleCanRun(ByVal broadcaster As XDMessaging.IXDBroadcaster, ByVal friendlyName As String, ByVal section As String) As Boolean
        If New CActivation(section, AddInId).DaysLeftInTrial() > 0 Then Return True
        Me.Text = friendlyName & " - Trial Over"
        lblInstructions.Text = "The trial period of " & friendlyName & " has ended."
        SharedGlobals.WriteToLog("ModuleCanRun", "Trial over for " & section)
        Me.Show()
        Return False
    End Function

    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub
End Class
