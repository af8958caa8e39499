''' <summary>
''' Trial and registration dialog. It shows the days left and the request code, and stores the key
''' the user received where t.ein reads it, only when t.ein's own rule accepts it; it makes no key.
''' </summary>
Public Class tfr
    Private Sub tfr_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If t.lZileramase > 0 Then
            lblDaysLeft.Text = "Trial days left: " & t.lZileramase.ToString
        Else
            lblDaysLeft.Text = "The trial period has ended. Please register to go on using the program."
        End If
        ' The same code Form1_FormClosing sends with the usage record.
        txtRequestCode.Text = t.SymmCrypto.e(t.hs, t.chi)
    End Sub

    Private Sub btnRegister_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRegister.Click
        If txtKey.Text.Trim = "" Then
            MsgBox("Please enter the key you received.")
            txtKey.Focus()
            Exit Sub
        End If
        ' The key must decrypt to t.hs, as t.ein checks it. SymmCrypto.d throws on foreign text.
        Dim bValid As Boolean = False
        Try
            bValid = t.hs <> "" AndAlso t.SymmCrypto.d(txtKey.Text.Trim, t.chd) = t.hs
        Catch ex As Exception
        End Try
        If Not bValid Then
            MsgBox("The key is not valid.")
            txtKey.Focus()
            Exit Sub
        End If
        ' Setting "01" under the key name t.vb builds, the one t.ein reads.
        SaveSetting(t.SymmCrypto.e(My.Application.Info.AssemblyName & My.Application.Info.Version.Major.ToString, t.chi), "position", "01", txtKey.Text.Trim)
        MsgBox("The key is saved. It is checked the next time the program starts.")
        Me.Close()
    End Sub

    Private Sub tfr_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        ' Callers never dispose this dialog, nor Mono the message boxes it owns. Under Mono their
        ' finalizers would wait for the list of open forms, which Application.Exit holds while
        ' Form1_FormClosing waits for the finalizers.
        GC.SuppressFinalize(Me)
        For Each oBox As Form In Me.OwnedForms
            GC.SuppressFinalize(oBox)
        Next
    End Sub

    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub
End Class
