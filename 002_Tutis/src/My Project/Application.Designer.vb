Namespace My
    Partial Friend Class MyApplication
        <Global.System.Diagnostics.DebuggerStepThroughAttribute()> _
        Public Sub New()
            MyBase.New(Global.Microsoft.VisualBasic.ApplicationServices.AuthenticationMode.Windows)
            Me.IsSingleInstance = False
            Me.EnableVisualStyles = True
            Me.ShutDownStyle = Global.Microsoft.VisualBasic.ApplicationServices.ShutdownMode.AfterMainFormCloses
        End Sub

        <Global.System.Diagnostics.DebuggerStepThroughAttribute()> _
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.Tutis.frmMain
            ' Tutis runs hidden. Its Load hides the form, but Load runs before the form is first
            ' shown, so it is hidden again once shown.
            AddHandler Me.MainForm.Shown, Sub(sender, e) Me.MainForm.Visible = False
        End Sub
    End Class
End Namespace
