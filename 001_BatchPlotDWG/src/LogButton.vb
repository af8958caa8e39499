' Shows a two-item context menu at the cursor when the log button is clicked, then opens either
' the current log file or its folder with the shell's default handler. Each click builds a fresh
' menu and attaches the item handler to it.
Imports System.Collections.Specialized
Imports System.Configuration
Imports System.IO

Public Class LogButton

    Private Sub btnLog_Click(sender As Object, e As EventArgs) Handles btnLog.Click
        Dim conMenu As New ContextMenuStrip
        ' The menu of the previous click is replaced, so it is disposed.
        If Me.ContextMenuStrip IsNot Nothing Then Me.ContextMenuStrip.Dispose()
        Me.ContextMenuStrip = conMenu
        conMenu.Items.Add("Open Log File")
        conMenu.Items.Add("Open Log File Location")
        AddHandler conMenu.ItemClicked, AddressOf ContextMenuStrip_Cell_ItemClicked
        ' The cursor position is in screen coordinates and is converted so the menu appears where
        ' the click happened on the button.
        Me.ContextMenuStrip.Show(btnLog, btnLog.PointToClient(Cursor.Position))
    End Sub
    Private Sub ContextMenuStrip_Cell_ItemClicked(ByVal sender As Object, ByVal e As ToolStripItemClickedEventArgs)
        Dim app_settings As NameValueCollection = DirectCast(ConfigurationManager.GetSection("appSettings"), NameValueCollection)

        LogDataNet.Logger.Info("StartProg")
        Dim sLogFileName As String = LogDataNet.Logger.GetLogPathAndFileName()

        ' Items are matched by their text, so these labels must stay identical to those added in
        ' btnLog_Click.
        Dim strLabel As String = e.ClickedItem.ToString()
        Select Case strLabel
            Case "Open Log File"
                ' If no log has been written yet, a message is shown instead of launching a
                ' missing file.
                If IO.File.Exists(sLogFileName) Then Process.Start(sLogFileName) Else MsgBox("No log file yet.")
            Case "Open Log File Location"
                sLogFileName = Path.GetDirectoryName(sLogFileName)
                Process.Start(sLogFileName)
        End Select

    End Sub
End Class
