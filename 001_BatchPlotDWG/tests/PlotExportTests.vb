Imports BatchPlotDWG
Imports System.Text.RegularExpressions
Imports System.Windows.Forms

''' <summary>
''' Plot / Export started through Form1's Start Batch on the AutoCAD stand-in, the device and media
''' chosen in their lists as a user chooses them. Plots to a device go to the stand-in's spool file
''' of that device ($BATCHPLOT_SPOOL).
''' </summary>
Public Class PlotExportTests
    Inherits AcadTestSession

    Private ReadOnly m_sSpool As String = Path.Combine(Folder, "spool")

    Public Sub New()
        MyBase.New(Function() New Form1)
        Environment.SetEnvironmentVariable("BATCHPLOT_SPOOL", m_sSpool)
    End Sub

    ' Text in model space (two lines far apart: up for a tall drawing, else across) and on both layouts.
    Private Overloads Function Drawing(sName As String, Optional bTall As Boolean = False) As String
        Dim sModel As String = Text("MODEL " & sName, 0, 0) & Text("FAR", If(bTall, 0, 300), If(bTall, 400, 0))
        Return Drawing(sName, sModel, Text("SHEET ONE", 10, 10), Text("SHEET TWO", 10, 10))
    End Function

    ' Picks the device and its media size (by the name the list shows), then Start Batch.
    Private Function Plot(sSource As String, sDevice As String, sMedia As String, ParamArray asFiles() As String) As DataTable
        C(Of ListBox)("lstPlotDevices").SelectedItem = sDevice
        If sMedia <> "" Then C(Of ListBox)("lstMediaSizes").SelectedItem = sMedia
        Return Run(sSource, "Plot / Export", asFiles)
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
        Dim sNotDrawing As String = Path.Combine(Folder, "notes.dwg")
        File.WriteAllText(sNotDrawing, "not a drawing")
        Start()
        Settings("Option21", "rad90Degrees", "2")

        Dim dt As DataTable = Plot("Drag and Drop", "Office_Laser_Printer", "Legal (8.50 x 14.00 Inches)", {sA, Path.Combine(Folder, "missing.dwg"), sNotDrawing, sB})

        Assert.Equal({"Printed OK.", "File not found.", "Cannot open file.", "Printed OK."}, Statuses(dt))
        Assert.All(dt.Rows.Cast(Of DataRow), Sub(r) Assert.IsType(Of Date)(r("Date")))
        Dim sPlot As String = Spool("Office_Laser_Printer")
        Assert.Equal({"PLOT " & sA, "PLOT " & sA, "PLOT " & sB, "PLOT " & sB}, sPlot.Split(CChar(vbLf)).Where(Function(s) s.StartsWith("PLOT ")))
        Assert.Contains("Layout: Model" & vbLf & "Device: Office_Laser_Printer" & vbLf & "Media: Legal_(8.50_x_14.00_Inches) (Legal (8.50 x 14.00 Inches))", sPlot)
        Assert.Contains("Rotation: 90 degrees" & vbLf & "Plot area: Extents", sPlot)
        Assert.Contains("Scale: scaled to fit" & vbLf & "Centered: no" & vbLf & "Offset: 5,7 mm" & vbLf & "Copies: 2", sPlot)
        Assert.Contains("AcDbText [0] MODEL b.dwg", sPlot)
        ' Only the drawing the session had stays open.
        Assert.Equal(1, App.Documents.Count)
    End Sub

    ''' <summary>Words in the Copies box: a box asks for a number, and nothing is plotted.</summary>
    <Fact>
    Public Sub Print_WithWordsInTheCopiesBox_AsksForANumber_AndPlotsNothing()
        Dim sA As String = Drawing("a.dwg")
        Start()
        Settings("Option21", "rad0Degrees", "two")

        Using oCloser As Timer = Closer("OK")
            Plot("Drag and Drop", "Office_Laser_Printer", "Letter (8.50 x 11.00 Inches)", sA)
            Assert.Equal({"OK"}, oCloser.Tag)
        End Using

        Assert.False(File.Exists(Path.Combine(m_sSpool, "Office_Laser_Printer.spool")))
        Assert.Equal("Exit", C(Of Button)("btnExit").Text)
    End Sub

    <Fact>
    Public Sub PrintWithThePageSizeSavedInTheDrawing_PlotsOnItsOwnPrinterAndMedia()
        Dim sA As String = Drawing("a.dwg")
        ' The page size saved in the drawing: its printer and legal paper.
        File.WriteAllText(sA, File.ReadAllText(sA).Replace(AcadTestSession.Dxf(2, "None", 4, ""), AcadTestSession.Dxf(2, "Office_Laser_Printer", 4, "Legal_(8.50_x_14.00_Inches)")))
        Start()
        Settings("Option21", "rad0Degrees")
        Batch.bUseSizeSavedInDoc = True

        Dim dt As DataTable = Plot("Drag and Drop", "Large Format Plotter.pc3", "ISO A1 (594.00 x 841.00 MM)", {sA})

        Assert.Equal({"Printed OK."}, Statuses(dt))
        Assert.Equal({"Office_Laser_Printer"}, Values(Spool("Office_Laser_Printer"), "Device"))
        Assert.Equal({"Legal_(8.50_x_14.00_Inches) (Legal (8.50 x 14.00 Inches))"}, Values(Spool("Office_Laser_Printer"), "Media"))
    End Sub

    <Fact>
    Public Sub Cancel_ClickedDuringARun_StopsAtTheNextDrawing_TheLaterOnesStayPending()
        Dim sA As String = Drawing("a.dwg"), sB As String = Drawing("b.dwg"), sC As String = Drawing("c.dwg")
        Start()
        Settings("Option21", "rad0Degrees")
        ' The button reads Cancel while the job runs; it is clicked once the first drawing is printed.
        WhenTheRunStarts(Sub(dtRun) AddHandler dtRun.ColumnChanged, Sub(o, e)
                                                                  If CStr(e.ProposedValue) = "Printed OK." AndAlso C(Of Button)("btnExit").Text = "Cancel" Then Invoke("btnExit_Click", Nothing, EventArgs.Empty)
                                                              End Sub)

        Dim dt As DataTable = Plot("Drag and Drop", "Office_Laser_Printer", "Letter (8.50 x 11.00 Inches)", sA, sB, sC)

        Assert.Equal({"Printed OK.", "Pending.", "Pending."}, Statuses(dt))
        Assert.Equal({"PLOT " & sA}, Spool("Office_Laser_Printer").Split(CChar(vbLf)).Where(Function(s) s.StartsWith("PLOT ")))
    End Sub

    <Fact>
    Public Sub PrintThroughTheSpooler_SplicesEachCopysPlot_AndSendsThemToThePrinterOnce()
        Dim sA As String = Drawing("a.dwg"), sB As String = Drawing("b.dwg")
        Start()
        Settings("Option21", "rad0Degrees", "2", bSpooler:=True)
        Directory.CreateDirectory(clsPrint.m_sSpoolPath)
        Array.ForEach(Directory.GetFiles(clsPrint.m_sSpoolPath, "*.plt"), Sub(s) File.Delete(s))

        Dim dt As DataTable = Plot("Drag and Drop", "Office_Laser_Printer", "Letter (8.50 x 11.00 Inches)", {sA, sB})

        Assert.Equal({"Printed OK.", "Printed OK."}, Statuses(dt))
        Dim sPlot As String = Spool("Office_Laser_Printer")
        Assert.Equal({"PLOT " & sA, "PLOT " & sA, "PLOT " & sB, "PLOT " & sB}, sPlot.Split(CChar(vbLf)).Where(Function(s) s.StartsWith("PLOT ")).OrderBy(Function(s) s))
        Assert.Empty(Directory.GetFiles(clsPrint.m_sSpoolPath, "*.plt"))
    End Sub

    ' The printer takes nothing (its spool file cannot be written): the .PLT file and the drawing
    ' are marked failed, and the spliced plot of the drawing stays in the spool folder.
    <Fact>
    Public Sub PrintToAPrinterThatTakesNothing_MarksEachRowFailed_AndKeepsTheSplicedPlots()
        Dim sA As String = Drawing("a.dwg"), sPlt As String = Path.Combine(Folder, "x.plt")
        File.WriteAllBytes(sPlt, {27, 69, 10})
        Directory.CreateDirectory(Path.Combine(m_sSpool, "Office_Laser_Printer.spool"))
        Start()
        Settings("Option21", "rad0Degrees", bSpooler:=True)

        Dim dt As DataTable = Plot("Drag and Drop", "Office_Laser_Printer", "Letter (8.50 x 11.00 Inches)", {sPlt, sA})

        Assert.Equal({"Printing failed.", "Printing failed."}, Statuses(dt))
        Dim asSpliced() As String = Directory.GetFiles(clsPrint.m_sSpoolPath, "$__TEMP__oo*.plt")
        Assert.Equal({"PLOT " & sA}, asSpliced.SelectMany(Function(s) File.ReadAllLines(s)).Where(Function(s) s.StartsWith("PLOT ")))
        Array.ForEach(asSpliced, Sub(s) File.Delete(s))
    End Sub

    <Fact>
    Public Sub PrintAPltFile_SendsItsBytesToThePrinter_OncePerCopy()
        Dim sPlt As String = Path.Combine(Folder, "x.plt")
        File.WriteAllBytes(sPlt, {27, 69, 1, 2, 255, 10})
        Start()
        Settings("Option21", "rad0Degrees", "3")

        Dim dt As DataTable = Plot("Drag and Drop", "Office_Laser_Printer", "Letter (8.50 x 11.00 Inches)", {sPlt})

        Assert.Equal({"Printed OK."}, Statuses(dt))
        Assert.Equal(Enumerable.Repeat(File.ReadAllBytes(sPlt), 3).SelectMany(Function(a) a), File.ReadAllBytes(Path.Combine(m_sSpool, "Office_Laser_Printer.spool")))
    End Sub

    <Fact>
    Public Sub ExportByPlottingToFile_WritesAFileNextToEachDrawing_WithTheChosenArea()
        Dim sA As String = Drawing("a.dwg")
        Start()
        Settings("Option21", "rad90Degrees")
        C(Of RadioButton)("radUseInitialFileForExport").Checked = True
        C(Of CheckBox)("chkExport_Include_layout_name").Checked = True

        Dim dt As DataTable = Plot("Drag and Drop", "DWG To PDF.pc3", "ISO A3 (297.00 x 420.00 MM)", {sA, Path.Combine(Folder, "missing.dwg")})

        Assert.Equal({"Exported OK.", "File not found."}, Statuses(dt))
        Dim sPlot As String = File.ReadAllText(Path.Combine(Folder, "a-Model.pdf"))
        Assert.Contains("PLOT " & sA & vbLf & "Layout: Model" & vbLf & "Device: DWG To PDF.pc3" & vbLf & "Media: ISO_A3_(297.00_x_420.00_MM)", sPlot)
        Assert.Contains("Rotation: 90 degrees" & vbLf & "Plot area: Extents", sPlot)
        Assert.Contains("Offset: 5,7 mm" & vbLf & "Copies: 1", sPlot)
    End Sub

    ' The plot file cannot be written (a folder of its name is in the way).
    <Fact>
    Public Sub ExportByPlottingToFile_APlotThatFails_MarksTheRowAnError()
        Dim sA As String = Drawing("a.dwg"), sB As String = Drawing("b.dwg")
        Directory.CreateDirectory(Path.Combine(Folder, "a.pdf"))
        Start()
        Settings("Option21", "rad0Degrees")
        C(Of RadioButton)("radUseInitialFileForExport").Checked = True
        C(Of CheckBox)("chkExport_Include_layout_name").Checked = False

        Dim dt As DataTable = Plot("Drag and Drop", "DWG To PDF.pc3", "ISO A3 (297.00 x 420.00 MM)", {sA, sB})

        Assert.Equal({"Error Exporting.", "Exported OK."}, Statuses(dt))
        Assert.True(File.Exists(Path.Combine(Folder, "b.pdf")))
    End Sub

    <Fact>
    Public Sub ExportDwgToBmp_WritesTheDrawingsEntities_IntoTheChosenFolder_AndAnEmptyDrawingFails()
        Dim sA As String = Drawing("a.dwg"), sEmpty As String = Drawing("empty.dwg", "")
        Dim sOut As String = Path.Combine(Folder, "out")
        Directory.CreateDirectory(sOut)
        Start()
        Settings("Option21", "radAutoSelectOrientation")
        C(Of RadioButton)("radUseFolderForExport").Checked = True
        C(Of TextBox)("txtExportedFileLocation").Text = sOut

        Dim dt As DataTable = Plot("Drag and Drop", "DWG To BMP", "", {sA, sEmpty})

        Assert.Equal({"Exported OK.", "Error Exporting. Layout is empty and cannot be processed!"}, Statuses(dt))
        Assert.Equal({"a,Model.bmp"}, Directory.GetFiles(sOut).Select(Function(s) Path.GetFileName(s)))
        Assert.Equal("EXPORT BMP of a.dwg" & vbLf & "AcDbText [0] MODEL a.dwg" & vbLf & "AcDbText [0] FAR" & vbLf & "AcDbText [0] SHEET ONE" & vbLf & "AcDbText [0] SHEET TWO" & vbLf,
                     File.ReadAllText(Path.Combine(sOut, "a,Model.bmp")))
    End Sub

#End Region

#Region "The rules the jobs rest on"

    ' A chosen orientation is the Print test's; Auto turns only a drawing wider than tall.
    <Fact>
    Public Sub Orientation_Auto_FollowsTheDrawingsShape()
        Dim sTallDrawing As String = Drawing("tall.dwg", True), sWideDrawing As String = Drawing("wide.dwg")
        Start()
        Settings("Option21", "radAutoSelectOrientation")

        Plot("Drag and Drop", "Office_Laser_Printer", "Letter (8.50 x 11.00 Inches)", {sTallDrawing, sWideDrawing})

        Assert.Equal({"0 degrees", "90 degrees"}, Values(Spool("Office_Laser_Printer"), "Rotation"))
    End Sub

    ' Limits and layout are each only in one space; a window never set plots the display.
    <Theory>
    <InlineData(ClsAcadLateBind.acModelSpace, ClsAcadLateBind.acLayout, ClsAcadLateBind.acLimits)>
    <InlineData(ClsAcadLateBind.acPaperSpace, ClsAcadLateBind.acLimits, ClsAcadLateBind.acLayout)>
    <InlineData(ClsAcadLateBind.acModelSpace, ClsAcadLateBind.acWindow, ClsAcadLateBind.acDisplay)>
    <InlineData(ClsAcadLateBind.acPaperSpace, ClsAcadLateBind.acExtents, ClsAcadLateBind.acExtents)>
    Public Sub PlotArea_IsMappedToOneTheActiveSpaceHas(iSpace As Integer, iArea As Integer, iSet As Integer)
        Start(Drawing("a.dwg"))
        Batch.SetActiveSpace(iSpace)

        Batch.PlotArea = iArea

        Assert.Equal(iSet, App.ActiveDocument.ActiveLayout.PlotType)
    End Sub

    <Theory>
    <InlineData("Option22", "Layout2", "Model")>
    <InlineData("Option23", "Model", "Layout1")>
    <InlineData("Option24", "Model", "Layout1,Layout2")>
    <InlineData("Option25", "Layout2", "Model,Layout1,Layout2")>
    Public Sub LayoutsToPlot_EachOptionPlotsItsLayouts(sOption As String, sActive As String, sPlotted As String)
        Start(Drawing("a.dwg"))
        Batch.SetActiveLayoutByName(sActive)
        Settings(sOption, "rad0Degrees")

        Dim dt As DataTable = Plot("Active Drawing", "Office_Laser_Printer", "Letter (8.50 x 11.00 Inches)")

        Assert.Equal({"Printed OK."}, Statuses(dt))
        Assert.Equal(sPlotted.Split(","c), Values(Spool("Office_Laser_Printer"), "Layout"))
    End Sub

#End Region

End Class
