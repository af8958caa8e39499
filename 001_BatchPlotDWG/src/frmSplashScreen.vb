Public Class frmSplashScreen
    Private Sub frmSplashScreen_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lblTitle.Text = My.Application.Info.AssemblyName
        lblVersion.Text = "Version " & My.Application.Info.Version.Major.ToString & "." & My.Application.Info.Version.Minor.ToString
        ' The splash runs on its own thread (Form1_Load), so it ends itself when the timer ticks.
        Timer1.Start()
    End Sub

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Timer1.Stop()
        ' Setting DialogResult ends ShowDialog; under Mono, Close from this second thread does not
        ' while the main thread shows a message box.
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub frmSplashScreen_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        ' Form1 never disposes the splash. Under Mono its finalizer would wait for the list of open
        ' forms, which Application.Exit holds while Form1_FormClosing waits for the finalizers.
        GC.SuppressFinalize(Me)
    End Sub
End Class
