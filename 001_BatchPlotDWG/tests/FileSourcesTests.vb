Imports BatchPlotDWG
Imports System.Reflection
Imports System.Windows.Forms
Imports ClosedXML.Excel

''' <summary>
''' The file sources (Drag and Drop with Paste and the numeric sort, Search Folders, Load List from
''' Excel and its Auto mode, All Open Drawings, Active Drawing), Zip, the Excel export with links
''' and BarCodes, through Form1's own handlers on the AutoCAD and Excel stand-ins; then the rules
''' they rest on.
''' </summary>
Public Class FileSourcesTests
    Inherits AcadTestSession

    Public Sub New()
        MyBase.New(Function() New Form1)
    End Sub

    Private Shared Function Rows(dgv As DataGridView) As String()
        Return dgv.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells(0).Value)).ToArray()
    End Function

    ' A workbook as a person makes it: a title in A1, the values down one column from a row.
    Private Function Workbook(sFile As String, sColumn As String, iRow As Integer, ParamArray asValues() As String) As String
        Using oBook As New XLWorkbook()
            Dim oSheet As IXLWorksheet = oBook.AddWorksheet("Drawings")
            oSheet.Cell("A1").Value = "List"
            For i As Integer = 0 To asValues.Length - 1
                oSheet.Cell(iRow + i, sColumn).Value = asValues(i)
            Next
            oBook.SaveAs(sFile)
        End Using
        Return sFile
    End Function

    ' What the running Excel stand-in holds for the workbook (ClosedXML underneath).
    Private Shared Function Book(sName As String) As XLWorkbook
        Dim oBook As Object = RunningObjectTable.GetObject(, "Excel.Application").Workbooks(sName)
        Return DirectCast(oBook.GetType().GetField("Book", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(oBook), XLWorkbook)
    End Function

    Private Shared ReadOnly Lime As Integer = System.Drawing.Color.Lime.ToArgb()

    Private Shared Function Fill(oSheet As IXLWorksheet, sCell As String) As Integer
        Return oSheet.Cell(sCell).Style.Fill.BackgroundColor.Color.ToArgb()
    End Function

    ' Start Batch with the Zip action, one archive named set.zip; gives its entries.
    Private Function StartZip(sSource As String) As String
        Start()
        C(Of RadioButton)("radUseThisName").Checked = True
        C(Of TextBox)("txtZipFileName").Text = "set"
        C(Of TextBox)("txtZipFileLocation").Text = Folder & "/"
        Run(sSource, "Zip")
        Return Entries("set.zip")
    End Function

    Private Function Entries(sZip As String) As String
        Using oZip As New Ionic.Zip.ZipFile(Path.Combine(Folder, sZip))
            Return String.Join(" ", oZip.EntryFileNames.OrderBy(Function(s) s))
        End Using
    End Function

#Region "Jobs"

    <Fact>
    Public Sub DragAndDrop_ListsDroppedAndPastedFiles_AndDoubleClickRemovesOne()
        Dim dgv As DataGridView = C(Of UserDGV)("UserDGV_DragDrop").DataGridView1
        Raise(dgv, "OnDragDrop", New DragEventArgs(New DataObject(DataFormats.FileDrop, {"/d/10.dwg", "/d/9.dxf"}), 0, 0, 0, DragDropEffects.All, DragDropEffects.All))
        Clipboard.SetText("/d/a.dwt" & vbCrLf & vbCrLf & " /d/b.dwg " & vbCrLf)
        Invoke("btnPaste_Click", Nothing, EventArgs.Empty)
        Raise(dgv, "OnCellDoubleClick", New DataGridViewCellEventArgs(0, 1))

        Assert.Equal({"/d/10.dwg", "/d/a.dwt", "/d/b.dwg"}, Rows(dgv))
    End Sub

    ''' <summary>A row pressed on and dragged onto the first row of the list moves there; the rows between move down.</summary>
    <Fact>
    Public Sub DragAndDrop_ARowDraggedOntoAnother_MovesThere()
        Dim dgv As DataGridView = C(Of UserDGV)("UserDGV_DragDrop").DataGridView1
        Raise(dgv, "OnDragDrop", New DragEventArgs(New DataObject(DataFormats.FileDrop, {"/d/a.dwg", "/d/b.dwg", "/d/c.dwg"}), 0, 0, 0, DragDropEffects.All, DragDropEffects.All))
        Dim oSrc As System.Drawing.Rectangle = dgv.GetCellDisplayRectangle(0, 2, False), oTar As System.Drawing.Rectangle = dgv.GetCellDisplayRectangle(0, 0, False)

        Raise(dgv, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, oSrc.X + 5, oSrc.Y + 5, 0))
        Dim pDrop As System.Drawing.Point = dgv.PointToScreen(New System.Drawing.Point(oTar.X + 5, oTar.Y + 5))
        Dim e As New DragEventArgs(New DataObject(dgv.Rows(2)), 1, pDrop.X, pDrop.Y, DragDropEffects.Move, DragDropEffects.None)
        Raise(dgv, "OnDragOver", e)
        Raise(dgv, "OnDragDrop", e)

        Assert.Equal({"/d/c.dwg", "/d/a.dwg", "/d/b.dwg"}, Rows(dgv))
    End Sub

    <Fact>
    Public Sub SearchFolders_ListsTheDrawingsOfTheFolderAndItsSubFolders()
        For Each sFile As String In {"b.dwg", "a.dxf", "t.dwt", "notes.txt", "sub/c.dwg"}
            Directory.CreateDirectory(Path.GetDirectoryName(Path.Combine(Folder, sFile)))
            File.WriteAllText(Path.Combine(Folder, sFile), "")
        Next
        C(Of TextBox)("txtSelectFolderSearchFoldersTab").Text = Folder
        C(Of CheckBox)("chkUseSubFolders").Checked = True
        ' OK in the folder picker, which keeps the folder typed in the box.
        Using oOk As Timer = Closer("OK")
            Invoke("btnSearchFolders_SelectFolder_Click", Nothing, EventArgs.Empty)
        End Using

        Dim s As String = Folder
        Assert.Equal({s & "/sub\c.dwg", s & "\a.dxf", s & "\b.dwg", s & "\t.dwt"}, Rows(C(Of UserDGV)("UserDGV1_SearchFolders").DataGridView1).OrderBy(Function(x) x, StringComparer.Ordinal))
    End Sub

    <Fact>
    Public Sub LoadListFromExcel_ProcessesTheListedDrawings_AndColoursTheirCells()
        Dim sA As String = Drawing("a.dwg", ""), sB As String = Drawing("b.dwg", "")
        C(Of TextBox)("txtReadDataFromExcelFile").Text = Workbook(Path.Combine(Folder, "sources-list.xlsx"), "C", 3, sA, sB, sA)
        C(Of TextBox)("txtReadSheetNumber").Text = "1"
        C(Of TextBox)("txtReadLookUpColumn").Text = "C"
        C(Of TextBox)("txtReadStartAtRow").Text = "3"
        C(Of RadioButton)("optFileLocationInExcelLoadList").Checked = True
        C(Of RadioButton)("optDuplicatesExcelNo").Checked = True

        Assert.Equal("a.dwg b.dwg", StartZip("Load List from Excel"))
        Dim oSheet As IXLWorksheet = Book("sources-list.xlsx").Worksheet(1)
        Assert.Equal({Lime, Lime}, {"C3", "C4"}.Select(Function(c) Fill(oSheet, c)))
        Assert.Equal(XLFillPatternValues.None, oSheet.Cell("C5").Style.Fill.PatternType)
    End Sub

    <Fact>
    Public Sub LoadListFromExcelAuto_ProcessesTheDrawingsOfEachWorkbook_AndMovesTheWorkbooks()
        Dim sIn As String = Path.Combine(Folder, "in"), sDone As String = Path.Combine(Folder, "done")
        Directory.CreateDirectory(sIn)
        Directory.CreateDirectory(sDone)
        Dim sA As String = Drawing("a.dwg", ""), sB As String = Drawing("b.dxf", ""), sC As String = Drawing("c.dwg", "")
        Workbook(Path.Combine(sIn, "one.xlsx"), "B", 2, sA, sB)
        Workbook(Path.Combine(sIn, "two.xlsx"), "B", 2, sC, sA)
        C(Of TextBox)("txtLoad_List_from_Excel_Auto__Select_Folder").Text = sIn & "/"
        C(Of TextBox)("txtLoad_List_from_Excel_Auto__Move_Excel_After").Text = sDone & "/"
        C(Of TextBox)("txtLoad_List_from_Excel_Auto__ReadSheetNumber").Text = "1"
        C(Of TextBox)("txtLoad_List_from_Excel_Auto__ReadLookUpColumn").Text = "B"
        C(Of TextBox)("txtLoad_List_from_Excel_Auto__ReadStartAtRow").Text = "2"
        C(Of RadioButton)("radLoad_List_from_Excel_Auto__Duplicates").Checked = False

        Assert.Equal("a.dwg b.dxf c.dwg", StartZip("Load List from Excel Auto"))
        Assert.Equal(3, Batch.dtFiles.Rows.Count)
        Assert.Empty(Directory.GetFiles(sIn))
        Assert.Equal({"one.xlsx", "two.xlsx"}, Directory.GetFiles(sDone).Select(Function(s) Path.GetFileName(s)).OrderBy(Function(s) s))
    End Sub

    <Fact>
    Public Sub ZipIndividually_WritesOneArchivePerDrawing_NamedAfterIt()
        Dim sA As String = Drawing("a.dwg", ""), sB As String = Drawing("b.dxf", "")
        Start()
        C(Of RadioButton)("radZipFilesIndividually").Checked = True
        C(Of TextBox)("txtZipFileLocation").Text = Folder & "/"

        Dim dt As DataTable = Run("Drag and Drop", "Zip", sA, sB)

        Assert.Equal({"Zipped OK.", "Zipped OK."}, dt.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Status"))))
        Assert.Equal({"a.dwg", "b.dxf"}, {Entries("a.zip"), Entries("b.zip")})
    End Sub

    <Fact>
    Public Sub AllOpenDrawings_ListsEachOpenDrawing_AndClosesThemAfter()
        Dim sA As String = Drawing("a.dwg", ""), sB As String = Drawing("b.dwg", "")
        Start(sA, sB)

        Dim s As String = Folder
        Assert.Equal({s & "\a.dwg", s & "\b.dwg"}, Batch.GetAllOpenDocumentFullNames.Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))))
        Batch.CloseAllDocuments(False)
        Assert.Equal(0, App.Documents.Count)
    End Sub

    <Fact>
    Public Sub AllOpenDrawings_ClosedWithSaving_EachIsSavedUnderItsOwnName()
        Dim sA As String = Drawing("a.dwg", Text("TEXT OF A", 0, 0)), sB As String = Drawing("b.dwg", Text("TEXT OF B", 0, 0))
        Start(sA, sB)
        App.Documents.Item(1).Activate()

        Batch.CloseAllDocuments(True)

        Assert.Equal(0, App.Documents.Count)
        Assert.Equal({True, False}, {File.ReadAllText(sA).Contains("TEXT OF A"), File.ReadAllText(sA).Contains("TEXT OF B")})
        Assert.Equal({True, False}, {File.ReadAllText(sB).Contains("TEXT OF B"), File.ReadAllText(sB).Contains("TEXT OF A")})
    End Sub

    <Fact>
    Public Sub ActiveDrawing_IsTheActiveDocumentOfTheSession()
        Dim sA As String = Drawing("a.dwg", ""), sB As String = Drawing("b.dwg", "")
        Start(sA, sB)

        Assert.True(Batch.SetOrAddActiveDoc())
        Assert.Equal(sA, Batch.GetActiveDocFullName)
    End Sub

    <Fact>
    Public Sub ExportToExcel_LeftClick_WritesEveryColumn_WithALinkOnTheFirst()
        Dim dgv As New DataGridView With {.AllowUserToAddRows = False}
        dgv.Columns.Add("Path and File Name", "Path and File Name")
        dgv.Columns.Add("Status", "Status")
        dgv.Columns.Add("Date", "Date")
        dgv.Rows.Add("/d/A101.dwg", "Printed OK.", "2024-05-06")
        dgv.Rows.Add("/d/B202.dwg", "File not found.", "2024-05-07")
        Using oCloser As Timer = Closer("OK")
            Call New clsDGV_to_XLS(New Button).WriteDataGridViewToXLS_COM(dgv, 0, 0)
        End Using

        Dim oSheet As IXLWorksheet = Book(RunningObjectTable.GetObject(, "Excel.Application").ActiveWorkbook.Name).Worksheet("1")
        Assert.Equal({"/d/B202.dwg", "File not found.", "2024-05-07"}, {oSheet.Cell("A3").GetText(), oSheet.Cell("B3").GetText(), oSheet.Cell("C3").GetText()})
        Assert.Equal("/d/B202.dwg", oSheet.Cell("A3").GetHyperlink().ExternalAddress.OriginalString)
        Assert.False(oSheet.Cell("B3").HasHyperlink)
    End Sub

    ''' <summary>Cancel clicked once the Drag and Drop list's export has started stops it before its rows.</summary>
    <Fact>
    Public Sub ExportToExcel_CancelClickedDuringTheExport_StopsIt()
        Raise(C(Of UserDGV)("UserDGV_DragDrop").DataGridView1, "OnDragDrop", New DragEventArgs(New DataObject(DataFormats.FileDrop, {"/d/a.dwg", "/d/b.dwg"}), 0, 0, 0, DragDropEffects.All, DragDropEffects.All))
        Dim btnExit As Button = C(Of Button)("btnExit")
        Using oCancel As New Timer With {.Interval = 1}, oCloser As Timer = Closer("OK")
            AddHandler oCancel.Tick, Sub()
                                         If btnExit.Text = "Cancel" Then oCancel.Stop() : Invoke("btnExit_Click", btnExit, EventArgs.Empty)
                                     End Sub
            oCancel.Start()
            Invoke("btnDragDrop_ExportToExcel_MouseUp", Nothing, New MouseEventArgs(MouseButtons.Right, 1, 0, 0, 0))
        End Using

        Dim oSheet As IXLWorksheet = Book(RunningObjectTable.GetObject(, "Excel.Application").ActiveWorkbook.Name).Worksheet("1")
        Assert.Equal({"Path and File Name", ""}, {oSheet.Cell("A1").GetFormattedString(), oSheet.Cell("A2").GetFormattedString()})
    End Sub

    <Fact>
    Public Sub BarCodes_DrawsThePicture_ShowsTheWritersMessage_AndCopiesThePicture()
        SelectTab("tabAction", "BarCodes")
        ' What the tab change runs (Mono's TabControl raises no SelectedIndexChanged before its window exists).
        Invoke("tabAction_Changed", Nothing, EventArgs.Empty)
        Dim oType As ComboBox = C(Of ComboBox)("cboBarCodes_Type")
        oType.SelectedIndex = 3
        C(Of TextBox)("txtBarCodes_Text_to_encode").Text = "Sheet A101"
        Assert.Equal({"", "QR code"}, {C(Of Label)("lblBarCodes_Error").Text, oType.Text})
        Assert.NotNull(C(Of PictureBox)("picBarCodes").Image)
        Invoke("BarCodes_CopyToClipboard_Click", Nothing, EventArgs.Empty)
        Assert.True(Clipboard.ContainsImage())

        oType.SelectedIndex = 1
        C(Of TextBox)("txtBarCodes_Text_to_encode").Text = "café"
        Assert.Equal("Bad character in input: ASCII value=233", C(Of Label)("lblBarCodes_Error").Text)
        Assert.Null(C(Of PictureBox)("picBarCodes").Image)
    End Sub

#End Region

#Region "Rules"

    ' One archive per drawing, where the first one can't be written (a folder has its name).
    <Fact>
    Public Sub ZipIndividually_AfterAnArchiveThatFailed_TheNextHoldsOnlyItsDrawing()
        Dim sA As String = Drawing("a.dwg", ""), sB As String = Drawing("b.dwg", "")
        Directory.CreateDirectory(Path.Combine(Folder, "a.zip"))
        Start()
        C(Of RadioButton)("radZipFilesIndividually").Checked = True
        C(Of TextBox)("txtZipFileLocation").Text = Folder & "/"

        Dim dt As DataTable = Run("Drag and Drop", "Zip", sA, sB)

        Assert.NotEqual("Zipped OK.", dt.Rows(0)("Status"))
        Assert.Equal("Zipped OK.", dt.Rows(1)("Status"))
        Assert.Equal("b.dwg", Entries("b.zip"))
    End Sub

    ''' <summary>
    ''' In one folder, file names with a leading number sort by that number, a date-time stamp too;
    ''' in other folders, or without a number, by text. The same in the Search Folders list.
    ''' </summary>
    <Fact>
    Public Sub NumericSort_ByTheLeadingNumberInOneFolder_ElseByText()
        Dim oColumn As New DataGridViewTextBoxColumn
        For Each sHandler As String In {"dgvDragDrop_SortCompare", "UserDGV_SearchFolders_DataGridView1_SortCompare"}
            Dim asFiles() As String = {"/d/10.dwg", "/d/b.dwg", "/d/20240101120000 plan.dwg", "/d/9.dwg", "/c/20.dwg", "/d/a.dwg", "/d/20231231235959 plan.dwg", "/d/1.dwg"}
            Array.Sort(asFiles, New Comparison(Of String)(Function(x, y)
                                                               Dim e As New DataGridViewSortCompareEventArgs(oColumn, x, y, 0, 0)
                                                               Invoke(sHandler, Nothing, e)
                                                               Return e.SortResult
                                                           End Function))
            Assert.Equal({"/c/20.dwg", "/d/1.dwg", "/d/9.dwg", "/d/10.dwg", "/d/20231231235959 plan.dwg", "/d/20240101120000 plan.dwg", "/d/a.dwg", "/d/b.dwg"}, asFiles)
        Next
    End Sub

    ''' <summary>Cells copied from a spreadsheet come as RTF rows; every non-blank cell is one file.</summary>
    <Fact>
    Public Sub Paste_RtfCells_EachNonBlankCellIsOneRow()
        Dim sRtf As String = "{\rtf1\ansi{\fonttbl{\f0 Calibri;}}" & vbCrLf &
            "\trowd\trgaph30\cellx2000\cellx4000\pard\intbl\f0 C:\\d\\a.dwg\cell C:\\d\\b.dwg\cell \row" & vbCrLf &
            "\trowd\trgaph30\cellx2000\cellx4000\pard\intbl\f0 C:\\d\\c.dxf\cell \cell \row}"
        Dim dt As DataTable = Invoke("GetTableFromRtfString", sRtf)
        Assert.Equal({"C:\d\a.dwg", "C:\d\b.dwg", "C:\d\c.dxf", ""}, dt.Rows.Cast(Of DataRow).SelectMany(Function(r) r.ItemArray).Select(Function(o) CStr(o)))
    End Sub

    ''' <summary>Load List from Excel's picker lists the open workbooks: the one clicked fills the box, Cancel leaves it.</summary>
    <Fact>
    Public Sub LoadListFromExcel_Picker_TheClickedWorkbookFillsTheBox_CancelLeavesIt()
        Dim sBook As String = Workbook(Path.Combine(Folder, "picked.xlsx"), "A", 1, "a.dwg")
        OpenInExcel(sBook)
        Using oPick As New Timer With {.Interval = 200}
            AddHandler oPick.Tick, Sub() Application.OpenForms.OfType(Of frmExcelFileSelection).ToList().ForEach(Sub(f) C(Of ListBox)(f, "ListBox1").SelectedItem = sBook)
            oPick.Start()
            Invoke("btnLoadListfromExcel_SelectExcelFile_Click", Nothing, EventArgs.Empty)
        End Using
        Assert.Equal(sBook, C(Of TextBox)("txtReadDataFromExcelFile").Text)

        Using oCancel As Timer = Closer("Cancel")
            Invoke("btnLoadListfromExcel_SelectExcelFile_Click", Nothing, EventArgs.Empty)
        End Using
        Assert.Equal(sBook, C(Of TextBox)("txtReadDataFromExcelFile").Text)
    End Sub

    ''' <summary>Without sub folders only the chosen folder is searched, for .dwg, .dxf and .dwt.</summary>
    <Fact>
    Public Sub SearchFolders_WithoutSubFolders_OnlyTheFolder()
        For Each sFile As String In {"b.dwg", "notes.txt", "sub/c.dwg"}
            Directory.CreateDirectory(Path.GetDirectoryName(Path.Combine(Folder, sFile)))
            File.WriteAllText(Path.Combine(Folder, sFile), "")
        Next
        C(Of CheckBox)("chkUseSubFolders").Checked = False
        C(Of Button)("btnExit").Text = "Cancel"
        Dim aoArgs() As Object = {Folder, New String() {"*.dwg", "*.dxf", "*.dwt"}, New String() {Nothing}}
        Invoke("RecursiveSearch", aoArgs)
        Assert.Equal({Nothing, Folder & "\b.dwg"}, DirectCast(aoArgs(2), String()))
    End Sub

    ''' <summary>File names in the cells get the chosen folder in front; duplicates kept when chosen.</summary>
    <Fact>
    Public Sub LoadListFromExcel_FolderInFront_DuplicatesKept()
        C(Of TextBox)("txtReadDataFromExcelFile").Text = Workbook(Path.Combine(Folder, "sources-names.xlsx"), "A", 2, "a.dwg", "b.dwg", "a.dwg")
        C(Of TextBox)("txtReadSheetNumber").Text = "1"
        C(Of TextBox)("txtReadLookUpColumn").Text = "1"
        C(Of TextBox)("txtReadStartAtRow").Text = "2"
        C(Of RadioButton)("optUseFolderLoadList").Checked = True
        C(Of TextBox)("txtLoadListfromExcel_UseFolder").Text = "/d/"
        C(Of RadioButton)("optDuplicatesExcelYes").Checked = True
        Assert.Equal({"/d/a.dwg", "/d/b.dwg", "/d/a.dwg"}, DirectCast(Invoke("ReadCellsFromExcelFile"), DataTable).Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))))
    End Sub

    ''' <summary>After the run a cell is green when its drawing was processed, magenta when it could
    ''' not be opened, red when not found; other results leave it as it was.</summary>
    <Fact>
    Public Sub LoadListFromExcel_CellColourFollowsTheResult()
        C(Of TextBox)("txtReadDataFromExcelFile").Text = Workbook(Path.Combine(Folder, "sources-marks.xlsx"), "B", 2, "a", "b", "c", "d")
        C(Of TextBox)("txtReadSheetNumber").Text = "1"
        C(Of TextBox)("txtReadLookUpColumn").Text = "B"
        C(Of TextBox)("txtReadStartAtRow").Text = "2"
        Invoke("ReadCellsFromExcelFile")
        Dim dt As New DataTable
        dt.Columns.Add("Status")
        For Each sStatus As String In {"Exported OK.", "Cannot open file.", "File not found.", "File Not Found"}
            dt.Rows.Add(sStatus)
        Next
        Assert.True(Invoke("MarkCellsInExcelFile", dt))

        Dim oSheet As IXLWorksheet = Book("sources-marks.xlsx").Worksheet(1)
        Assert.Equal({Lime, System.Drawing.Color.Magenta.ToArgb(), System.Drawing.Color.Red.ToArgb()}, {"B2", "B3", "B4"}.Select(Function(c) Fill(oSheet, c)))
        Assert.Equal(XLFillPatternValues.None, oSheet.Cell("B5").Style.Fill.PatternType)
    End Sub

    <Fact>
    Public Sub BarCodes_WithoutAType_AsksForOne()
        C(Of ComboBox)("cboBarCodes_Type").Text = ""
        C(Of TextBox)("txtBarCodes_Text_to_encode").Text = "A101"
        Assert.Equal("Please select a barcode type.", C(Of Label)("lblBarCodes_Error").Text)
    End Sub

#End Region

End Class
