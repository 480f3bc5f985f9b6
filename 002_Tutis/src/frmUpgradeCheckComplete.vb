''' <summary>
''' A window whose OK button only closes it.
''' </summary>
Public Class frmUpgradeCheckComplete
    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        Me.Close()
    End Sub
End Class
