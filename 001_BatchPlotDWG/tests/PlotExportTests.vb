Imports BatchPlotDWG
Imports System.Windows.Forms

''' <summary>
''' Plot / Export through clsBatch, set up as Form1's Start handler sets it up, on the AutoCAD
''' stand-in. Plots go to the stand-in's spool file per device ($BATCHPLOT_SPOOL) or to plot files.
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

    ' A drawing taller than wide (model text stacked) or wider, with text on both layouts.
    Private Function Drawing(sName As String, Optional bTall As Boolean = False) As String
        Dim sModel As String = AcadTestSession.Text("MODEL " & sName, 0, 0) & AcadTestSession.Text("TOP", 0, If(bTall, 400, 10))
        Return m_oSession.Drawing(sName, sModel, AcadTestSession.Text("SHEET ONE", 10, 10), AcadTestSession.Text("SHEET TWO", 10, 10))
    End Function

    ' Sets the job as Form1's Start handler does, then starts it; gives the rows.
    Private Function Run(sSource As String, sDevice As String, sMedia As String, asFiles() As String, Optional sOption As String = "Option21", Optional iArea As Integer = 1, Optional bExport As Boolean = False, Optional bSpooler As Boolean = False) As DataTable
        DirectCast(C(Of TabControl)("tabFileSelection"), TabControl).SelectedTab = C(Of TabControl)("tabFileSelection").TabPages.Cast(Of TabPage).First(Function(p) p.Text = sSource)
        C(Of RadioButton)(sOption).Checked = True
        C(Of CheckBox)("chkUse_Spooler").Checked = bSpooler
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

    Private Function Spool(sDevice As String) As String
        Return File.ReadAllText(Path.Combine(m_sSpool, sDevice & ".spool"))
    End Function

    <Fact>
    Public Sub Print_PlotsEachDrawingToTheDevice_WithItsSettings_AndMarksEachRow()
        Dim sA As String = Drawing("a.dwg"), sB As String = Drawing("b.dwg")
        Dim sNotDrawing As String = Path.Combine(m_oSession.Folder, "notes.dwg")
        File.WriteAllText(sNotDrawing, "not a drawing")
        m_oSession.Start(m_oBatch)
        C(Of TextBox)("txtNumberCopies").Text = "2"
        C(Of TextBox)("txtPlotOffset_X").Text = "5"
        C(Of TextBox)("txtPlotOffset_Y").Text = "7"
        C(Of RadioButton)("rad90Degrees").Checked = True

        Dim dt As DataTable = Run("Drag and Drop", "Office Laser Printer", "Legal_(8.50_x_14.00_Inches)", {sA, Path.Combine(m_oSession.Folder, "missing.dwg"), sNotDrawing, sB})

        Assert.Equal({"Printed OK.", "File not found.", "Cannot open file.", "Printed OK."}, dt.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Status"))))
        Assert.All(dt.Rows.Cast(Of DataRow), Sub(r) Assert.IsType(Of Date)(r("Date")))
        Dim sPlot As String = Spool("Office Laser Printer")
        Assert.Equal(4, Split(sPlot, "PLOT ").Length - 1)
        Assert.Contains("PLOT " & sB & vbLf & "Layout: Model" & vbLf & "Device: Office Laser Printer" & vbLf & "Media: Legal_(8.50_x_14.00_Inches) (Legal (8.50 x 14.00 Inches))", sPlot)
        Assert.Contains("Rotation: 90 degrees" & vbLf & "Plot area: Extents", sPlot)
        Assert.Contains("Scale: scaled to fit", sPlot)
        Assert.Contains("Offset: 5,7 mm" & vbLf & "Copies: 2", sPlot)
        Assert.Contains("AcDbText [0] MODEL a.dwg", sPlot)
        Assert.Equal(1, m_oSession.App.Documents.Count)
    End Sub

End Class
