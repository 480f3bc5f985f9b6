''' <summary>
''' A window that shows the module's friendly name in its caption and instructions when it loads.
''' </summary>
Public Class frmTrialMode
    Public Property AddInId As Integer
    Public Property friendlyName As String
    Public Property AppTitle As String
    Public Property Section As String
    Public Property Engine As XDMessaging.IXDBroadcaster
    Public Property Activation As CActivation

    ''' <summary>
    ''' friendlyName must be set before the window loads. When it is Nothing, both texts start with
    ''' the separator, for example " - Trial Mode".
    ''' </summary>
    Private Sub frmTrialMode_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Me.Text = friendlyName & " - Trial Mode"
        lblInstructions.Text = "The trial period of " & friendlyName & " has ended."
    End Sub

    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub
End Class
