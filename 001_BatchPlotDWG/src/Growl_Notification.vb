Namespace Global.Growl_Notification

    Public Enum typeOfNotification_enum
        Information
    End Enum

    ''' <summary>
    ''' Shows a message in a small window at the bottom right of the screen that closes itself
    ''' after a few seconds. Unless bWaitForUser is set, the caller goes on at once.
    ''' </summary>
    Public Class clsGrowl_Notification
        Private Const conShowMilliseconds As Integer = 5000

        Public Sub ShowMessageBox(ByVal eType As typeOfNotification_enum, ByVal sMessage As String, ByVal oOwner As Form, ByVal bWaitForUser As Boolean, ByVal oImage As Image, ByVal sTitle As String)
            Dim frm As New Form With {.FormBorderStyle = FormBorderStyle.FixedToolWindow, .ShowInTaskbar = False, .TopMost = True,
                                      .StartPosition = FormStartPosition.Manual, .Size = New Size(360, 120),
                                      .Text = IIf(sTitle = "", eType.ToString, sTitle).ToString}
            Dim pic As New PictureBox With {.Dock = DockStyle.Left, .Width = 48, .SizeMode = PictureBoxSizeMode.CenterImage,
                                            .Image = If(oImage, SystemIcons.Information.ToBitmap)}
            Dim lbl As New Label With {.Dock = DockStyle.Fill, .Text = sMessage, .TextAlign = ContentAlignment.MiddleLeft}
            frm.Controls.Add(lbl)
            frm.Controls.Add(pic)
            Dim rWork As Rectangle = Screen.PrimaryScreen.WorkingArea
            frm.Location = New Point(rWork.Right - frm.Width - 8, rWork.Bottom - frm.Height - 8)

            Dim tmr As New System.Windows.Forms.Timer With {.Interval = conShowMilliseconds}
            AddHandler tmr.Tick, Sub()
                                     tmr.Dispose()
                                     frm.Close()
                                 End Sub
            tmr.Start()
            If bWaitForUser Then
                frm.ShowDialog(oOwner)
            Else
                frm.Show(oOwner)
            End If
        End Sub
    End Class

End Namespace
