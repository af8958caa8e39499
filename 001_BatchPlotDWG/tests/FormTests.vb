Imports BatchPlotDWG
Imports System.Windows.Forms

''' <summary>
''' The main window as InitializeComponent builds it, looked up the way the program looks it up
''' (tab pages by Text or key, option buttons by Name, direct children for DisableInterface), and
''' the Excel file dialog's answer.
''' </summary>
Public Class FormTests

    ' Stands for a workbook of clsExcel.GetAllWorkbooks: the dialog reads FullName late bound.
    Public Class Workbook
        Public Property Name As String
        Public Property FullName As String
    End Class

    Private Shared Function C(Of T As Control)(oForm As Form, sName As String) As T
        Return DirectCast(oForm.Controls.Find(sName, True)(0), T)
    End Function

    Private Shared Function Texts(oTab As TabControl) As String()
        Return oTab.TabPages.Cast(Of TabPage).Select(Function(p) p.Text).ToArray()
    End Function

    <Fact>
    Public Sub MainForm_HasThePagesAndLayoutOptionsTheCodeLooksUp()
        Using oForm As New Form1
            Assert.Equal({"Drag and Drop", "Load List from Excel", "Load List from Excel Auto", "Search Folders", "All Open Drawings", "Active Drawing"},
                         Texts(C(Of TabControl)(oForm, "tabFileSelection")))
            Assert.Equal({"Plot / Export", "Zip", "Replace Text", "System Variables", "Purge and Audit", "List Block Definitions",
                          "Rename Block Definitions", "List Block References", "Replace Blocks", "Arrange Blocks", "Insert All Blocks",
                          "List XData", "Import Page Setup", "Xref RePath", "BarCodes"}, Texts(C(Of TabControl)(oForm, "tabAction")))

            Dim oResults As TabControl = C(Of TabControl)(oForm, "tabFilesSelection_BatchResults")
            Assert.Equal(1, oResults.TabPages.IndexOfKey("TabPage8"))
            Assert.Equal("Batch Results", oResults.TabPages("TabPage8").Text)
            Assert.Same(C(Of TabControl)(oForm, "tabFileSelection").Parent, oResults.TabPages(0))

            Dim oPaper As GroupBox = C(Of GroupBox)(oForm, "grpModalPaperOptions")
            Assert.Equal({"Option21", "Option22", "Option23", "Option24", "Option25"},
                         oPaper.Controls.OfType(Of RadioButton).Select(Function(r) r.Name).OrderBy(Function(s) s).ToArray())

            For Each sName As String In {"tabAction", "tabFilesSelection_BatchResults", "btnStartBatch", "btnExit", "grpModalPaperOptions", "GroupBox2"}
                Assert.Same(oForm, oForm.Controls.Find(sName, True)(0).Parent)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub ExcelFileSelection_HandsBackTheChosenWorkbooksFullPath_OrNothingOnCancel()
        Dim aBooks() As Object = {New Workbook With {.Name = "a.xlsx", .FullName = "/tmp/lists/a.xlsx"},
                                  New Workbook With {.Name = "b.xlsx", .FullName = "/tmp/lists/b.xlsx"}}
        Using oDialog As New frmExcelFileSelection(aBooks)
            oDialog.Show()
            C(Of ListBox)(oDialog, "ListBox1").SelectedIndex = 1
            Assert.Equal("/tmp/lists/b.xlsx", oDialog.Tag)
            Assert.False(oDialog.Visible)

            oDialog.Show()
            C(Of Button)(oDialog, "btnCancel").PerformClick()
            Assert.Null(oDialog.Tag)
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
        Assert.Contains("|The program could not check", HelpAfterCheck(""))
    End Sub

    ' Register with a made-up key: it is refused and nothing is stored, so t.ein still reads no key.
    <Fact>
    Public Sub Registration_RefusesAMadeUpKey_AndStoresNothing()
        Dim oT As Type = GetType(tfr).Assembly.GetType("BatchPlotDWG.t")
        Using oDialog As New tfr, oCloser As New Timer With {.Interval = 200}
            AddHandler oCloser.Tick, Sub() Application.OpenForms.Cast(Of Form).Where(Function(f) f.Modal).ToList().ForEach(Sub(f) f.Close())
            oDialog.Show()
            C(Of TextBox)(oDialog, "txtKey").Text = "FAKE-KEY-12345-ABCDE"
            oCloser.Start()
            C(Of Button)(oDialog, "btnRegister").PerformClick()
            Assert.True(oDialog.Visible)
        End Using
        Assert.False(CBool(oT.GetMethod("ein").Invoke(Nothing, Nothing)))
    End Sub

End Class
