Imports BatchPlotDWG
Imports System.Reflection
Imports System.Text.RegularExpressions
Imports System.Windows.Forms

''' <summary>
''' Plot / Export through clsBatch, set up as Form1's Start handler sets it up, on the AutoCAD
''' stand-in. Plots to a device go to the stand-in's spool file of that device ($BATCHPLOT_SPOOL).
''' </summary>
Public Class PlotExportTests
    Implements IDisposable

    Private ReadOnly m_oSession As New AcadTestSession
    Private ReadOnly m_oForm As New Form1
    Private ReadOnly m_oBatch As New clsBatch(m_oForm)
    Private ReadOnly m_sSpool As String = Path.Combine(m_oSession.Folder, "spool")

    Public Sub New()
        Environment.SetEnvironmentVariable("BATCHPLOT_SPOOL", m_sSpool)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_oForm.Dispose()
        m_oSession.Dispose()
    End Sub

    Private Function C(Of T As Control)(sName As String) As T
        Return DirectCast(m_oForm.Controls.Find(sName, True)(0), T)
    End Function

    ' Text in model space (two lines far apart: up for a tall drawing, else across) and on both layouts.
    Private Function Drawing(sName As String, Optional bTall As Boolean = False) As String
        Dim sModel As String = AcadTestSession.Text("MODEL " & sName, 0, 0) & AcadTestSession.Text("FAR", If(bTall, 0, 300), If(bTall, 400, 0))
        Return m_oSession.Drawing(sName, sModel, AcadTestSession.Text("SHEET ONE", 10, 10), AcadTestSession.Text("SHEET TWO", 10, 10))
    End Function

    ' Sets the job as Form1's Start handler does, then starts it; gives the rows.
    Private Function Run(sSource As String, sDevice As String, sMedia As String, asFiles() As String, Optional iArea As Integer = 1, Optional bExport As Boolean = False) As DataTable
        C(Of TabControl)("tabFileSelection").SelectedTab = C(Of TabControl)("tabFileSelection").TabPages.Cast(Of TabPage).First(Function(p) p.Text = sSource)
        Dim dt As New DataTable
        dt.Columns.Add("Path and File Name", GetType(String))
        dt.Columns.Add("Status", GetType(String))
        dt.Columns.Add("Date", GetType(Date))
        For Each sFile As String In asFiles
            dt.Rows.Add(sFile, "Pending.")
        Next
        m_oBatch.dtFiles = dt
        m_oBatch.sPrinterName = sDevice
        m_oBatch.sPaperName = sMedia
        m_oBatch.iPlotArea = iArea
        m_oBatch.iNumberCopies = CShort(C(Of TextBox)("txtNumberCopies").Text)
        m_oBatch.bExport = bExport
        m_oBatch.bUseInitialFileLocationExport = C(Of RadioButton)("radUseInitialFileForExport").Checked
        m_oBatch.sExportedFileLocation = clsUtil.Path_FixTrailingSeparator(C(Of TextBox)("txtExportedFileLocation").Text, "")
        m_oBatch.m_cntrPrintSheetOptions = C(Of GroupBox)("grpModalPaperOptions").Controls
        C(Of Button)("btnExit").Text = "Cancel"
        C(Of TabControl)("tabFilesSelection_BatchResults").SelectTab(1)
        If bExport Then m_oBatch.StartBatchExport() Else m_oBatch.StartBatchPrint()
        Return dt
    End Function

    Private Sub Settings(sOption As String, sOrientation As String, Optional sCopies As String = "1", Optional bSpooler As Boolean = False)
        C(Of RadioButton)(sOption).Checked = True
        C(Of RadioButton)(sOrientation).Checked = True
        C(Of TextBox)("txtNumberCopies").Text = sCopies
        C(Of CheckBox)("chkUse_Spooler").Checked = bSpooler
        C(Of CheckBox)("chkCenterPlot").Checked = False
        C(Of TextBox)("txtPlotOffset_X").Text = "5"
        C(Of TextBox)("txtPlotOffset_Y").Text = "7"
    End Sub

    Private Function Statuses(dt As DataTable) As IEnumerable(Of String)
        Return dt.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Status")))
    End Function

    Private Function Values(sPlot As String, sField As String) As String()
        Return Regex.Matches(sPlot, "^" & sField & ": (.*)$", RegexOptions.Multiline).Cast(Of Match).Select(Function(m) m.Groups(1).Value).ToArray()
    End Function

    Private Function Spool(sDevice As String) As String
        Return File.ReadAllText(Path.Combine(m_sSpool, sDevice & ".spool"))
    End Function

#Region "The jobs"

    <Fact>
    Public Sub Print_PlotsEachDrawingToTheDevice_WithItsSettings_AndMarksEachRow()
        Dim sA As String = Drawing("a.dwg"), sB As String = Drawing("b.dwg")
        Dim sNotDrawing As String = Path.Combine(m_oSession.Folder, "notes.dwg")
        File.WriteAllText(sNotDrawing, "not a drawing")
        m_oSession.Start(m_oBatch)
        Settings("Option21", "rad90Degrees", "2")

        Dim dt As DataTable = Run("Drag and Drop", "Office_Laser_Printer", "Legal_(8.50_x_14.00_Inches)", {sA, Path.Combine(m_oSession.Folder, "missing.dwg"), sNotDrawing, sB})

        Assert.Equal({"Printed OK.", "File not found.", "Cannot open file.", "Printed OK."}, Statuses(dt))
        Assert.All(dt.Rows.Cast(Of DataRow), Sub(r) Assert.IsType(Of Date)(r("Date")))
        Dim sPlot As String = Spool("Office_Laser_Printer")
        Assert.Equal({"PLOT " & sA, "PLOT " & sA, "PLOT " & sB, "PLOT " & sB}, sPlot.Split(CChar(vbLf)).Where(Function(s) s.StartsWith("PLOT ")))
        Assert.Contains("Layout: Model" & vbLf & "Device: Office_Laser_Printer" & vbLf & "Media: Legal_(8.50_x_14.00_Inches) (Legal (8.50 x 14.00 Inches))", sPlot)
        Assert.Contains("Rotation: 90 degrees" & vbLf & "Plot area: Extents", sPlot)
        Assert.Contains("Scale: scaled to fit" & vbLf & "Centered: no" & vbLf & "Offset: 5,7 mm" & vbLf & "Copies: 2", sPlot)
        Assert.Contains("AcDbText [0] MODEL b.dwg", sPlot)
        ' Only the drawing the session had stays open.
        Assert.Equal(1, m_oSession.App.Documents.Count)
    End Sub

    <Fact>
    Public Sub PrintThroughTheSpooler_SplicesEachCopysPlot_AndSendsThemToThePrinterOnce()
        Dim sA As String = Drawing("a.dwg"), sB As String = Drawing("b.dwg")
        m_oSession.Start(m_oBatch)
        Settings("Option21", "rad0Degrees", "2", bSpooler:=True)
        Directory.CreateDirectory(clsPrint.m_sSpoolPath)
        Array.ForEach(Directory.GetFiles(clsPrint.m_sSpoolPath, "*.plt"), Sub(s) File.Delete(s))

        Dim dt As DataTable = Run("Drag and Drop", "Office_Laser_Printer", "Letter_(8.50_x_11.00_Inches)", {sA, sB})

        Assert.Equal({"Printed OK.", "Printed OK."}, Statuses(dt))
        Dim sPlot As String = Spool("Office_Laser_Printer")
        Assert.Equal({"PLOT " & sA, "PLOT " & sA, "PLOT " & sB, "PLOT " & sB}, sPlot.Split(CChar(vbLf)).Where(Function(s) s.StartsWith("PLOT ")).OrderBy(Function(s) s))
        Assert.Empty(Directory.GetFiles(clsPrint.m_sSpoolPath, "*.plt"))
    End Sub

    <Fact>
    Public Sub PrintAPltFile_SendsItsBytesToThePrinter_OncePerCopy()
        Dim sPlt As String = Path.Combine(m_oSession.Folder, "x.plt")
        File.WriteAllBytes(sPlt, {27, 69, 1, 2, 255, 10})
        m_oSession.Start(m_oBatch)
        Settings("Option21", "rad0Degrees", "3")

        Dim dt As DataTable = Run("Drag and Drop", "Office_Laser_Printer", "Letter_(8.50_x_11.00_Inches)", {sPlt})

        Assert.Equal({"Printed OK."}, Statuses(dt))
        Assert.Equal(Enumerable.Repeat(File.ReadAllBytes(sPlt), 3).SelectMany(Function(a) a), File.ReadAllBytes(Path.Combine(m_sSpool, "Office_Laser_Printer.spool")))
    End Sub

    <Fact>
    Public Sub ExportByPlottingToFile_WritesAFileNextToEachDrawing_WithTheChosenArea()
        Dim sA As String = Drawing("a.dwg")
        m_oSession.Start(m_oBatch)
        Settings("Option21", "rad90Degrees")
        C(Of RadioButton)("radUseInitialFileForExport").Checked = True
        C(Of CheckBox)("chkExport_Include_layout_name").Checked = True

        Dim dt As DataTable = Run("Drag and Drop", "DWG To PDF.pc3", "ISO_A3_(297.00_x_420.00_MM)", {sA, Path.Combine(m_oSession.Folder, "missing.dwg")}, bExport:=True)

        Assert.Equal({"Exported OK.", "File not found."}, Statuses(dt))
        Dim sPlot As String = File.ReadAllText(Path.Combine(m_oSession.Folder, "a-Model.pdf"))
        Assert.Contains("PLOT " & sA & vbLf & "Layout: Model" & vbLf & "Device: DWG To PDF.pc3" & vbLf & "Media: ISO_A3_(297.00_x_420.00_MM)", sPlot)
        Assert.Contains("Rotation: 90 degrees" & vbLf & "Plot area: Extents", sPlot)
        Assert.Contains("Offset: 5,7 mm" & vbLf & "Copies: 1", sPlot)
    End Sub

    <Fact>
    Public Sub ExportDwgToBmp_WritesTheDrawingsEntities_IntoTheChosenFolder_AndAnEmptyDrawingFails()
        Dim sA As String = Drawing("a.dwg"), sEmpty As String = m_oSession.Drawing("empty.dwg", "")
        Dim sOut As String = Path.Combine(m_oSession.Folder, "out")
        Directory.CreateDirectory(sOut)
        m_oSession.Start(m_oBatch)
        Settings("Option21", "radAutoSelectOrientation")
        C(Of RadioButton)("radUseFolderForExport").Checked = True
        C(Of TextBox)("txtExportedFileLocation").Text = sOut

        Dim dt As DataTable = Run("Drag and Drop", "DWG To BMP", "", {sA, sEmpty}, bExport:=True)

        Assert.Equal({"Exported OK.", "Error Exporting. Layout is empty and cannot be processed!"}, Statuses(dt))
        Assert.Equal({"a,Model.bmp"}, Directory.GetFiles(sOut).Select(Function(s) Path.GetFileName(s)))
        Assert.Equal("EXPORT BMP of a.dwg" & vbLf & "AcDbText [0] MODEL a.dwg" & vbLf & "AcDbText [0] FAR" & vbLf & "AcDbText [0] SHEET ONE" & vbLf & "AcDbText [0] SHEET TWO" & vbLf,
                     File.ReadAllText(Path.Combine(sOut, "a,Model.bmp")))
    End Sub

#End Region

#Region "The rules the jobs rest on"

    <Theory>
    <InlineData("radAutoSelectOrientation", "0 degrees", "90 degrees")>
    <InlineData("rad0Degrees", "0 degrees", "0 degrees")>
    <InlineData("rad90Degrees", "90 degrees", "90 degrees")>
    Public Sub Orientation_AutoFollowsTheDrawingsShape_ElseTheChosenOne(sOrientation As String, sTall As String, sWide As String)
        Dim sTallDrawing As String = Drawing("tall.dwg", True), sWideDrawing As String = Drawing("wide.dwg")
        m_oSession.Start(m_oBatch)
        Settings("Option21", sOrientation)

        Run("Drag and Drop", "Office_Laser_Printer", "Letter_(8.50_x_11.00_Inches)", {sTallDrawing, sWideDrawing})

        Assert.Equal({sTall, sWide}, Values(Spool("Office_Laser_Printer"), "Rotation"))
    End Sub

    ' Limits and layout are each only in one space; a window never set plots the display.
    <Theory>
    <InlineData(ClsAcadLateBind.acModelSpace, ClsAcadLateBind.acLayout, ClsAcadLateBind.acLimits)>
    <InlineData(ClsAcadLateBind.acPaperSpace, ClsAcadLateBind.acLimits, ClsAcadLateBind.acLayout)>
    <InlineData(ClsAcadLateBind.acModelSpace, ClsAcadLateBind.acWindow, ClsAcadLateBind.acDisplay)>
    <InlineData(ClsAcadLateBind.acPaperSpace, ClsAcadLateBind.acExtents, ClsAcadLateBind.acExtents)>
    Public Sub PlotArea_IsMappedToOneTheActiveSpaceHas(iSpace As Integer, iArea As Integer, iSet As Integer)
        m_oSession.Start(m_oBatch, Drawing("a.dwg"))
        m_oBatch.SetActiveSpace(iSpace)

        m_oBatch.PlotArea = iArea

        Assert.Equal(iSet, m_oSession.App.ActiveDocument.ActiveLayout.PlotType)
    End Sub

    <Fact>
    Public Sub MediaSize_TheShownNameLeadsBackToTheDevicesCanonicalName()
        m_oSession.Start(m_oBatch, Drawing("a.dwg"))
        GetType(Form1).GetProperty("m_cBatch", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(m_oForm, m_oBatch)
        Dim lstDevices As ListBox = C(Of ListBox)("lstPlotDevices")
        lstDevices.Items.Add("DWG To PDF.pc3")

        lstDevices.SelectedIndex = lstDevices.Items.IndexOf("DWG To PDF.pc3")

        Dim lstMedia As ListBox = C(Of ListBox)("lstMediaSizes")
        Assert.Equal({"ANSI A (8.50 x 11.00 Inches)", "ISO A3 (297.00 x 420.00 MM)", "ISO A4 (210.00 x 297.00 MM)"}, lstMedia.Items.Cast(Of String))
        Dim dtMedia As DataTable = DirectCast(GetType(Form1).GetField("m_dtMediaName", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(m_oForm), DataTable)
        Assert.Equal("ISO_A3_(297.00_x_420.00_MM)", dtMedia.Select("User_MediaName = '" & lstMedia.Items(1).ToString.Replace("'", "''") & "'")(0)("MediaName"))
        Assert.True(C(Of CheckBox)("chkExport").Checked)
    End Sub

    <Theory>
    <InlineData("Option21", "Layout2", "Layout2")>
    <InlineData("Option22", "Layout2", "Model")>
    <InlineData("Option23", "Model", "Layout1")>
    <InlineData("Option24", "Model", "Layout1,Layout2")>
    <InlineData("Option25", "Layout2", "Model,Layout1,Layout2")>
    Public Sub LayoutsToPlot_EachOptionPlotsItsLayouts(sOption As String, sActive As String, sPlotted As String)
        m_oSession.Start(m_oBatch, Drawing("a.dwg"))
        m_oBatch.SetActiveLayoutByName(sActive)
        Settings(sOption, "rad0Degrees")

        Dim dt As DataTable = Run("Active Drawing", "Office_Laser_Printer", "Letter_(8.50_x_11.00_Inches)", {m_oBatch.GetActiveDocFullName})

        Assert.Equal({"Printed OK."}, Statuses(dt))
        Assert.Equal(sPlotted.Split(","c), Values(Spool("Office_Laser_Printer"), "Layout"))
    End Sub

#End Region

End Class
