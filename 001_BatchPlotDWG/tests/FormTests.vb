Imports BatchPlotDWG
Imports System.Windows.Forms

''' <summary>
''' The main window's own jobs: Start (Form1_Load behind the trial dialog, attached to AutoCAD), the
''' trial count, settings kept between runs, and the Help button's version check.
''' </summary>
Public Class FormTests
    Inherits AcadTestSession

    ' Shows the window (Form1_Load runs), then waits as a user does until the splash has gone.
    Private Shared Sub ShowAndWait(oForm As Form1)
        oForm.Show()
        Dim dEnd As Date = Now.AddSeconds(10)
        Do While Application.OpenForms.OfType(Of frmSplashScreen).Any() AndAlso Now < dEnd
            Application.DoEvents()
            Threading.Thread.Sleep(50)
        Loop
    End Sub

    <Fact>
    Public Sub Start_AttachesToTheRunningAutoCAD_AndFillsTheLists_WithoutOne_StartBatchStaysDisabled()
        Using oSession As New AcadTestSession
            oSession.Launch(oSession.Drawing("a.dwg", ""))
            ' The trial dialog closed as a trial user closes it, with Continue.
            Using oForm As New Form1, oCloser As Timer = Closer("Continue")
                ShowAndWait(oForm)
                Assert.Equal({"Continue"}, oCloser.Tag)
                Assert.True(C(Of Button)(oForm, "btnStartBatch").Enabled)
                Dim lstDevices As ListBox = C(Of ListBox)(oForm, "lstPlotDevices")
                Assert.Equal({"DWG To BMP", "DWG To DXF", "DWG To EPS", "DWG To PDF.pc3", "DWG To SAT", "DWG To WMF", "Large Format Plotter.pc3", "Office_Laser_Printer"}, lstDevices.Items.Cast(Of String))
                lstDevices.SelectedItem = "DWG To PDF.pc3"
                Assert.Equal({"ANSI A (8.50 x 11.00 Inches)", "ISO A3 (297.00 x 420.00 MM)", "ISO A4 (210.00 x 297.00 MM)"}, C(Of ListBox)(oForm, "lstMediaSizes").Items.Cast(Of String))
                Assert.Equal({"grayscale.ctb", "monochrome.ctb"}, C(Of ListBox)(oForm, "lstCTB_PlotStyleTable").Items.Cast(Of String))
                Assert.Equal({"grayscale.stb", "monochrome.stb"}, C(Of ListBox)(oForm, "lstSTB_PlotStyleTable").Items.Cast(Of String))
            End Using
        End Using
        ' No AutoCAD running: its prompt cancelled.
        Using oForm As New Form1, oCloser As Timer = Closer("Continue", "Cancel")
            ShowAndWait(oForm)
            Assert.Equal({"Continue", "Cancel"}, oCloser.Tag)
            Assert.True(oForm.Enabled)
            Assert.False(C(Of Button)(oForm, "btnStartBatch").Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub Trial_WithNothingStored_IsUnregistered_RefusesAMadeUpKey_AndCountsTheDaysLeftFromTheInstallDate()
        Dim oTrial As Type = GetType(Form1).Assembly.GetType("BatchPlotDWG.t", True)
        Dim oName As Reflection.AssemblyName = GetType(Form1).Assembly.GetName()
        ' The settings t keeps, under the name it gives them; what this user had stored is put back after.
        Dim sApp As String = oTrial.GetField("SymmCrypto").GetValue(Nothing).e(oName.Name & oName.Version.Major, oTrial.GetField("chi").GetValue(Nothing))
        Dim asStored() As String = {GetSetting(sApp, "position", "01"), GetSetting(sApp, "position", "02")}
        Try
            If asStored.Any(Function(s) s <> "") Then DeleteSetting(sApp, "position")
            Assert.False(oTrial.GetMethod("ein").Invoke(Nothing, Nothing))
            ' A made-up key is refused, and nothing is stored for t.ein to read.
            Using oDialog As New tfr, oCloser As Timer = Closer("OK")
                oDialog.Show()
                C(Of TextBox)(oDialog, "txtKey").Text = "FAKE-KEY-12345-ABCDE"
                C(Of Button)(oDialog, "btnRegister").PerformClick()
                Assert.Equal({"OK"}, oCloser.Tag)
                Assert.True(oDialog.Visible)
            End Using
            Assert.False(oTrial.GetMethod("ein").Invoke(Nothing, Nothing))
            Dim DaysLeft = Function() CLng(oTrial.GetMethod("preatirziu").Invoke(Nothing, {Nothing}))
            Assert.Equal(30, DaysLeft())
            SaveSetting(sApp, "position", "02", Today.AddDays(-12).ToString("yyyy-MM-dd"))
            Assert.Equal(18, DaysLeft())
            SaveSetting(sApp, "position", "02", Today.AddDays(-45).ToString("yyyy-MM-dd"))
            Assert.Equal(0, DaysLeft())
        Finally
            If GetSetting(sApp, "position", "02") <> "" Then DeleteSetting(sApp, "position")
            If asStored(0) <> "" Then SaveSetting(sApp, "position", "01", asStored(0))
            If asStored(1) <> "" Then SaveSetting(sApp, "position", "02", asStored(1))
        End Try
    End Sub

    ' The main window's Register button with an empty key: Register, OK in the box, Continue.
    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Private Shared Sub RegisterWithAnEmptyKey()
        Using oForm As New Form1, oUser As New Timer With {.Interval = 200}
            AddHandler oUser.Tick, Sub()
                                       Dim oDialog As tfr = Application.OpenForms.OfType(Of tfr).FirstOrDefault()
                                       If oDialog Is Nothing Then Exit Sub
                                       oUser.Stop()
                                       C(Of Button)(oDialog, "btnRegister").PerformClick()
                                       C(Of Button)(oDialog, "btnClose").PerformClick()
                                   End Sub
            oUser.Start()
            GetType(Form1).GetMethod("btnr_Click", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(oForm, {Nothing, EventArgs.Empty})
        End Using
    End Sub

    <Fact>
    Public Sub Register_LeavesNoBoxOfTheTrialDialogForTheFinalizer_ThatExitWouldWaitOn()
        GC.Collect()
        GC.WaitForPendingFinalizers()
        Using oCloser As Timer = Closer("OK")
            RegisterWithAnEmptyKey()
            Assert.Equal({"OK"}, oCloser.Tag)
        End Using
        ' Application.Exit holds Mono's list of open forms while Form1_FormClosing waits for the
        ' finalizers; a form's finalizer waits for that list.
        Dim oForms As Object = GetType(Application).GetField("forms", Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic).GetValue(Nothing)
        Dim oFinalizers As New Threading.Thread(Sub()
                                                    GC.Collect()
                                                    GC.WaitForPendingFinalizers()
                                                End Sub)
        SyncLock oForms
            oFinalizers.Start()
            Assert.True(oFinalizers.Join(5000))
        End SyncLock
    End Sub

    <Fact>
    Public Sub Settings_SavedOnClose_AreTheOnesTheNextMainWindowOpensWith()
        ' Each changed from what the window opens with (what an earlier run kept).
        Dim iTab As Integer, sText As String = "sheets " & Guid.NewGuid().ToString("N"), bChecked As Boolean
        Using oForm As New Form1
            Dim oActions As TabControl = C(Of TabControl)(oForm, "tabAction")
            iTab = (oActions.SelectedIndex + 1) Mod oActions.TabCount
            oActions.SelectedIndex = iTab
            C(Of TextBox)(oForm, "txtZipFileName").Text = sText
            bChecked = Not C(Of CheckBox)(oForm, "chkCloseAllFiles").Checked
            C(Of CheckBox)(oForm, "chkCloseAllFiles").Checked = bChecked
            GetType(Form1).GetMethod("Form1_FormClosing", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).
                Invoke(oForm, {oForm, New FormClosingEventArgs(CloseReason.UserClosing, False)})
        End Using
        Using oForm As New Form1
            Assert.Equal(iTab, C(Of TabControl)(oForm, "tabAction").SelectedIndex)
            Assert.Equal(sText, C(Of TextBox)(oForm, "txtZipFileName").Text)
            Assert.Equal(bChecked, C(Of CheckBox)(oForm, "chkCloseAllFiles").Checked)
        End Using
    End Sub

    ' The Help button's text and tooltip after a version check of an update file naming sVersion.
    Private Shared Function HelpAfterCheck(sVersion As String) As String
        Dim sFile As String = Path.Combine(Path.GetTempPath(), "FormTests_Setup_" & sVersion)
        If sVersion <> "" Then File.WriteAllText(sFile & ".xml", "<XML_DIZ_INFO><Program_Info><Program_Version>" & sVersion &
                                                 "</Program_Version><Program_Change_Info>Faster plots.</Program_Change_Info></Program_Info></XML_DIZ_INFO>")
        Using oHelp As New HelpAndVersion
            oHelp.Check(sFile)
            Dim oTip As ToolTip = DirectCast(GetType(HelpAndVersion).GetProperty("ToolTip1", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(oHelp), ToolTip)
            Dim oButton As Control = oHelp.Controls.Find("btnHelp", True)(0)
            Return oButton.Text & "|" & oTip.GetToolTip(oButton)
        End Using
    End Function

    <Fact>
    Public Sub HelpButton_TellsOfANewerVersion_ElseOfTheLatest_ElseThatItCouldNotCheck()
        Dim oVersion As Version = GetType(HelpAndVersion).Assembly.GetName().Version
        Assert.StartsWith("New version available|A new version is available: 99.0", HelpAfterCheck("99.0"))
        Assert.Contains("|This is the latest version available: ", HelpAfterCheck(oVersion.Major & "." & oVersion.Minor))
        ' The same version written with a two-digit minor number is no newer one.
        Assert.Contains("|This is the latest version available: ", HelpAfterCheck(oVersion.Major & "." & oVersion.Minor.ToString("00")))
        Assert.Contains("|The program could not check", HelpAfterCheck(""))
    End Sub

End Class
