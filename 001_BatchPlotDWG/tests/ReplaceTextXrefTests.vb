Imports System.Reflection
Imports System.Windows.Forms
Imports BatchPlotDWG

''' <summary>
''' Replace Text (preview, apply of the ticked rows, pairs from Excel) and Xref RePath started
''' through Form1's Start Batch on the AutoCAD stand-in, then the rules they rest on.
''' clsObjectDBXLateBind reads the Exit button of Form1's default instance, as in the program, so
''' the jobs run on that instance.
''' </summary>
Public Class ReplaceTextXrefTests
    Inherits AcadTestSession

    Public Sub New()
        MyBase.New(AddressOf DefaultForm1)
    End Sub

    Private Shared Function DefaultForm1() As Form1
        Dim oForms As Object = GetType(Form1).Assembly.GetType("BatchPlotDWG.My.MyProject", True).GetProperty("Forms", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
        Return DirectCast(oForms.GetType().GetProperty("Form1").GetValue(oForms), Form1)
    End Function

    Private Shared Function E(sType As String, sHandle As String, ParamArray aoMore() As Object) As String
        Return AcadTestSession.Dxf(New Object() {0, sType, 5, sHandle, 100, "AcDbEntity", 8, "0"}.Concat(aoMore).ToArray())
    End Function

    ' TEXT, MTEXT, ATTDEF or ATTRIB at 0,0 with its text in group 1.
    Private Shared Function T(sType As String, sHandle As String, sText As String, ParamArray aoMore() As Object) As String
        Return E(sType, sHandle, New Object() {10, 0.0, 20, 0.0, 30, 0.0, 40, 2.5, 1, sText}.Concat(aoMore).ToArray())
    End Function

    Private Shared Function Block(sName As String, sHandle As String, iFlags As Integer, sPath As String, sEntities As String) As String
        Return AcadTestSession.Dxf(0, "BLOCK", 5, sHandle, 100, "AcDbEntity", 8, "0", 100, "AcDbBlockBegin", 2, sName, 70, iFlags, 10, 0.0, 20, 0.0, 30, 0.0, 3, sName, 1, sPath) &
               sEntities & AcadTestSession.Dxf(0, "ENDBLK", 5, sHandle & "E", 100, "AcDbEntity", 8, "0", 100, "AcDbBlockEnd")
    End Function

    ' Model space: text, mtext, an attribute definition, an insert of TAG with its attribute and
    ' an insert of the xref. Layout1: text and an insert with its attribute. TAG holds a text and
    ' an attribute definition; the xref block sXref points at sXrefPath.
    Private Function TextDrawing(sName As String, Optional sModelText As String = "door door", Optional sXref As String = "SITE", Optional sXrefPath As String = "/old/site.dwg") As String
        Dim sModel As String = T("TEXT", "A1", sModelText) & T("MTEXT", "A2", "Front Door") & T("ATTDEF", "A3", "door room", 3, "Room", 2, "ROOM", 70, 0) &
            E("INSERT", "A4", 66, 1, 2, "TAG", 10, 50.0, 20, 0.0, 30, 0.0) & T("ATTRIB", "A5", "door 7", 2, "NUM", 70, 0) & E("SEQEND", "A6") &
            E("INSERT", "A7", 2, sXref, 10, 0.0, 20, 0.0, 30, 0.0)
        Dim sPaper As String = T("TEXT", "B1", "paper door") & E("INSERT", "B2", 66, 1, 2, "TAG", 10, 50.0, 20, 0.0, 30, 0.0) & T("ATTRIB", "B3", "door 9", 2, "NUM", 70, 0) & E("SEQEND", "B4")
        Dim sBlocks As String = Block("TAG", "C1", 2, "", T("TEXT", "C2", "door in block") & T("ATTDEF", "C3", "door 0", 3, "Number", 2, "NUM", 70, 0)) & Block(sXref, "C5", 4, sXrefPath, "")
        Return Drawing(sName, sModel, sPaper, "", sBlocks)
    End Function

    ' The text (group 1) of the entity with that handle, as written in the file.
    Private Shared Function TextOf(sFile As String, sHandle As String) As String
        Dim asLines() As String = File.ReadAllLines(sFile)
        For i As Integer = 0 To asLines.Length - 2 Step 2
            If asLines(i).Trim() = "5" AndAlso asLines(i + 1).Trim() = sHandle Then
                For j As Integer = i + 2 To asLines.Length - 2 Step 2
                    If asLines(j).Trim() = "0" Then Exit For
                    If asLines(j).Trim() = "1" Then Return asLines(j + 1)
                Next
            End If
        Next
        Return Nothing
    End Function

    ' Every area and whole words ticked, the options picked, then Start Batch on the files; gives
    ' the Batch Results rows.
    Private Function ReplaceText(asFiles() As String, sFind As String, sReplace As String, Optional bCase As Boolean = False, Optional bPairsFromExcel As Boolean = False, Optional bReplace As Boolean = False) As DataTable
        If App Is Nothing Then Start()
        For Each sBox As String In {"chkWholeWord", "chkTextModelSpace", "chkTextPaperSpace", "chkTextBlockDefinitions", "chkAttributesModelSpace", "chkAttributesPaperSpace"}
            C(Of CheckBox)(sBox).Checked = True
        Next
        C(Of CheckBox)("chkCaseSensitive").Checked = bCase
        C(Of TextBox)("txtFindText").Text = sFind
        C(Of TextBox)("txtReplaceText").Text = sReplace
        C(Of RadioButton)("radReplace_Text__1Pair").Checked = Not bPairsFromExcel
        C(Of RadioButton)("radReplace_Text__Multiple_Pairs").Checked = bPairsFromExcel
        C(Of RadioButton)(If(bReplace, "radReplace_Text__Replace", "radReplace_Text__Preview")).Checked = True
        Run("Drag and Drop", "Replace Text", asFiles)
        Return Results()
    End Function

    ' Results as "handle:old>new", in order.
    Private Shared Function Rows(dt As DataTable, Optional sFile As String = Nothing) As String()
        Return dt.Rows.Cast(Of DataRow).Where(Function(r) sFile Is Nothing OrElse CStr(r("Path and File Name")) = sFile).Select(Function(r) r("Handle").ToString & ":" & r("Old Text").ToString & ">" & r("New Text").ToString).ToArray()
    End Function

    <Fact>
    Public Sub Preview_ListsEachMatchInEveryArea_AndLeavesTheDrawings()
        Dim asFiles() As String = {TextDrawing("a.dwg"), TextDrawing("b.dwg")}
        Dim sBefore As String = File.ReadAllText(asFiles(1))

        ' Case sensitive ticked, as a user leaves it for both drawings.
        Dim dt As DataTable = ReplaceText(asFiles, "door", "DOOR", bCase:=True)

        Dim asExpected() As String = {"A1:door door>DOOR door", "A1:door door>DOOR DOOR", "A3:door room>DOOR room", "B1:paper door>paper DOOR",
                                      "C2:door in block>DOOR in block", "A5:door 7>DOOR 7", "B3:door 9>DOOR 9"}
        Assert.Equal(asExpected, Rows(dt, asFiles(0)))
        Assert.Equal(asExpected, Rows(dt, asFiles(1)))
        Assert.All(dt.Rows.Cast(Of DataRow), Sub(r) Assert.Equal("Opened OK", r("Status")))
        Assert.Equal(CheckState.Checked, C(Of CheckBox)("chkCaseSensitive").CheckState)
        Assert.Equal(sBefore, File.ReadAllText(asFiles(1)))
    End Sub

    <Fact>
    Public Sub Apply_WritesOnlyTheTickedRows_AttributesToo()
        Dim sFile As String = TextDrawing("a.dwg")
        Dim dt As DataTable = ReplaceText({sFile}, "door", "DOOR")
        ' Select None, tick the second step of the text and the model space attribute, Replace.
        Invoke("btnReplace_Text__NoneSelect_Click", Nothing, EventArgs.Empty)
        Dim aoTicked() As DataRow = {dt.Rows(1), dt.Select("Handle = 'A5'")(0)}
        For Each oRow As DataRow In aoTicked
            oRow("Sel.") = True
        Next

        ReplaceText({}, "door", "DOOR", bReplace:=True)

        Assert.All(dt.Rows.Cast(Of DataRow), Sub(r) Assert.Equal(If(aoTicked.Contains(r), "Replaced", "No change"), r("Status")))
        Assert.Equal("DOOR DOOR", TextOf(sFile, "A1"))
        Assert.Equal("DOOR 7", TextOf(sFile, "A5"))
        Assert.Equal("door room", TextOf(sFile, "A3"))
        Assert.Equal("door 9", TextOf(sFile, "B3"))
    End Sub

    ''' <summary>
    ''' Two ticked rows of a drawing that no longer opens after the preview: each says so, and the
    ''' drawing opened before it (a.dwg) gets only its own ticked row.
    ''' </summary>
    <Fact>
    Public Sub Apply_ADrawingThatNoLongerOpens_EachOfItsRowsSaysSo_AndTheDrawingBeforeKeepsItsText()
        Dim sA As String = TextDrawing("a.dwg"), sB As String = TextDrawing("b.dwg")
        Dim dt As DataTable = ReplaceText({sA, sB}, "door", "DOOR")
        Invoke("btnReplace_Text__NoneSelect_Click", Nothing, EventArgs.Empty)
        Dim aoTicked() As DataRow = {dt.Rows(0), dt.Select("Handle = 'A3' AND [Path and File Name] = '" & sB & "'")(0), dt.Select("Handle = 'B3' AND [Path and File Name] = '" & sB & "'")(0)}
        For Each oRow As DataRow In aoTicked
            oRow("Sel.") = True
        Next
        File.WriteAllText(sB, "not a drawing")

        ReplaceText({}, "door", "DOOR", bReplace:=True)

        Assert.Equal({"Replaced", "Cannot open file", "Cannot open file"}, aoTicked.Select(Function(r) CStr(r("Status"))))
        Assert.Equal("DOOR door", TextOf(sA, "A1"))
        Assert.Equal("door room", TextOf(sA, "A3"))
        Assert.Equal("door 9", TextOf(sA, "B3"))
    End Sub

    <Fact>
    Public Sub PairsFromExcel_StartingBelowTheTitles_ReplaceEachPairInTurn()
        Dim sBook As String = Path.Combine(Folder, "pairs.xlsx")
        Using oBook As New ClosedXML.Excel.XLWorkbook
            Dim oSheet = oBook.AddWorksheet("Pairs")
            oSheet.Cell(1, 1).Value = "Find" : oSheet.Cell(1, 2).Value = "Replace"
            oSheet.Cell(2, 1).Value = "door" : oSheet.Cell(2, 2).Value = "DOOR"
            oSheet.Cell(4, 1).Value = "Front" : oSheet.Cell(4, 2).Value = "Back"
            oBook.SaveAs(sBook)
        End Using
        Dim sFile As String = TextDrawing("a.dwg")
        ' The workbook open in Excel, found there by its name; both columns from 'Start at Row' 2 of sheet 1.
        OpenInExcel(sBook)
        C(Of TextBox)("txtReplace_Text__Select_Source_ExcelFile").Text = Folder & "\pairs.xlsx"
        C(Of TextBox)("txtReplace_Text__SheetNumber").Text = "1"
        C(Of TextBox)("txtReplace_Text__FindTextColumn").Text = "A"
        C(Of TextBox)("txtReplace_Text__ReplaceTextColumn").Text = "B"
        C(Of TextBox)("txtReplace_Text__StartAtRow").Text = "2"

        Dim dt As DataTable = ReplaceText({sFile}, "", "", bPairsFromExcel:=True, bReplace:=True)

        ' Each pair in turn on what the one before made; the empty row is no pair.
        Assert.Equal({"A1:door door>DOOR door", "A1:door door>DOOR DOOR", "A2:Front Door>Front DOOR", "A2:Front DOOR>Back DOOR"}, Rows(dt).Where(Function(r) r.StartsWith("A1:") OrElse r.StartsWith("A2:")))

        Assert.Equal("DOOR DOOR", TextOf(sFile, "A1"))
        Assert.Equal("Back DOOR", TextOf(sFile, "A2"))
        Assert.Equal("DOOR 9", TextOf(sFile, "B3"))
    End Sub

    ''' <summary>
    ''' Replace Text stopped by its box, with three AutoCAD sessions running, then with the pairs'
    ''' sheet missing from the workbook: each time the window is usable again, with Exit, and
    ''' AutoCAD's FILEDIA and BACKGROUNDPLOT are as they were (1 and 2).
    ''' </summary>
    <Fact>
    Public Sub StoppedByABox_ThreeSessions_OrThePairsSheetMissing_GivesBackTheWindowAndAutoCADsVariables()
        Dim sBook As String = Path.Combine(Folder, "pairs.xlsx")
        Using oBook As New ClosedXML.Excel.XLWorkbook
            oBook.AddWorksheet("Pairs").Cell(1, 1).Value = "door"
            oBook.SaveAs(sBook)
        End Using
        Dim sFile As String = TextDrawing("a.dwg")
        Start()
        Dim sStub As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../../stubs/acad"))
        Dim aoMore() As Process = {Process.Start(New ProcessStartInfo(sStub) With {.UseShellExecute = False}), Process.Start(New ProcessStartInfo(sStub) With {.UseShellExecute = False})}
        Do Until Process.GetProcessesByName("acad").Length >= 3
            Threading.Thread.Sleep(20)
        Loop
        Dim asBoxes As New List(Of String)
        Try
            Using oCloser As Timer = Closer("OK")
                ReplaceText({sFile}, "door", "DOOR")
                asBoxes.AddRange(oCloser.Tag)
            End Using
        Finally
            Array.ForEach(aoMore, Sub(p)
                                      p.Kill()
                                      p.WaitForExit()
                                  End Sub)
        End Try
        Dim asState As New List(Of String) From {StateAfterStop()}

        OpenInExcel(sBook)
        C(Of TextBox)("txtReplace_Text__Select_Source_ExcelFile").Text = Folder & "\pairs.xlsx"
        C(Of TextBox)("txtReplace_Text__SheetNumber").Text = "2"
        C(Of TextBox)("txtReplace_Text__FindTextColumn").Text = "A"
        C(Of TextBox)("txtReplace_Text__ReplaceTextColumn").Text = "B"
        C(Of TextBox)("txtReplace_Text__StartAtRow").Text = "1"
        Using oCloser As Timer = Closer("OK")
            ReplaceText({sFile}, "", "", bPairsFromExcel:=True)
            asBoxes.AddRange(oCloser.Tag)
        End Using
        asState.Add(StateAfterStop())

        Assert.Equal({"OK", "OK"}, asBoxes)
        Assert.Equal({"True|Exit|Default|1|2", "True|Exit|Default|1|2"}, asState)
        Assert.Equal("door door", TextOf(sFile, "A1"))
    End Sub

    ' Start Batch enabled, the Exit button's text, the cursor, FILEDIA and BACKGROUNDPLOT.
    Private Function StateAfterStop() As String
        Return C(Of Button)("btnStartBatch").Enabled & "|" & C(Of Button)("btnExit").Text & "|" & If(Form.Cursor = Cursors.Default, "Default", "Wait") & "|" & Batch.AcadFileDiaVar & "|" & Batch.BackgroundPlotVar
    End Function

    <Fact>
    Public Sub XrefRePath_PointsEachXrefAtTheNewFolder_AndSavesIt()
        ' b.dwg's xref block is named apart from its file.
        Dim asFiles() As String = {TextDrawing("a.dwg", sXref:="BASE", sXrefPath:="/old/base.dwg"), TextDrawing("b.dwg", sXref:="SITEPLAN", sXrefPath:="/old/site-plan.dwg")}
        Start()
        C(Of TextBox)("txtXref_RePath__New_Path").Text = "/new"

        Run("Drag and Drop", "Xref RePath", asFiles)

        Assert.Equal({"Xref changed.:/old/base.dwg>/new/base.dwg", "Xref changed.:/old/site-plan.dwg>/new/site-plan.dwg"},
                     Results.Rows.Cast(Of DataRow).Select(Function(r) r("Status").ToString & ":" & r("Old Xref Path").ToString & ">" & r("New Xref Path").ToString))
        Assert.Equal("/new/base.dwg", TextOf(asFiles(0), "C5"))
        Assert.Equal("/new/site-plan.dwg", TextOf(asFiles(1), "C5"))
    End Sub

    ' The rules under the jobs, on an ObjectDBX document of a hidden AutoCAD, as the job works on it.
    Private m_oDBX As Object

    Private Function DBX() As Object
        If m_oDBX IsNot Nothing Then Return m_oDBX
        C(Of Button)("btnExit").Text = "Cancel"
        m_oDBX = Activator.CreateInstance(GetType(Form1).Assembly.GetType("BatchPlotDWG.clsObjectDBXLateBind", True), New Object() {""})
        Assert.True(m_oDBX.CreateAutoCADRetry(2024, False, 5, 300))
        Assert.True(m_oDBX.GetObjectDBX(2024))
        Return m_oDBX
    End Function

    Private Function Search(sFile As String, sFind As String, sReplace As String, bCase As Boolean, bWholeWord As Boolean) As String()
        Dim dt As New DataTable
        For Each sColumn As String In {"Path and File Name", "Status", "Date", "Sel.", "Old Text", "New Text", "Layer Name", "Handle"}
            dt.Columns.Add(sColumn)
        Next
        Assert.True(DBX.OpenDoc(sFile))
        DBX.SearchReplaceText(dt, 0, 0, {Nothing, sFind}, {Nothing, sReplace}, bCase, bWholeWord, True, False, False, False, False, False, False)
        Return Rows(dt)
    End Function

    <Fact>
    Public Sub Match_CaseAndWholeWord()
        Dim sFile As String = Drawing("a.dwg", T("TEXT", "A1", "Door doors door"))

        Assert.Equal({"A1:Door doors door>Door doors X"}, Search(sFile, "door", "X", True, True))
        Assert.Equal("X doors X", Search(sFile, "door", "X", False, True).Last.Split(">"c)(1))
        Assert.Equal("X Xs X", Search(sFile, "door", "X", False, False).Last.Split(">"c)(1))
    End Sub
    <Fact>
    Public Sub Replace_HoldingTheFindText_GoesOnAfterEachReplacement()
        Dim sFile As String = Drawing("a.dwg", T("TEXT", "A1", "door door"))

        Assert.Equal("big door big door", Search(sFile, "door", "big door", False, True).Last.Split(">"c)(1))
    End Sub

    <Fact>
    Public Sub Replace_WithDollarSigns_WritesThemAsTyped()
        Dim sFile As String = Drawing("a.dwg", T("TEXT", "A1", "price each"))

        Assert.Equal("$0.50 each", Search(sFile, "price", "$0.50", False, True).Last.Split(">"c)(1))
    End Sub

    <Fact>
    Public Sub EmptyFindText_ListsAllText()
        Dim sFile As String = Drawing("a.dwg", T("TEXT", "A1", "A 1") & T("MTEXT", "A2", "other"))

        Assert.Equal({"A1:A 1>A 1", "A2:other>other"}, Search(sFile, "", "", False, True))
    End Sub

    <Fact>
    Public Sub HandleLookup_ReachesDefinitionsAndPaperSpaceAttributes_NotUnknownHandles()
        Dim sFile As String = TextDrawing("a.dwg")
        Assert.True(DBX.OpenDoc(sFile))

        Assert.True(DBX.SearchReplaceByHandle("C2", "BLOCK TEXT"))
        Assert.True(DBX.SearchReplaceByHandle("B3", "PAPER 9"))
        Assert.False(DBX.SearchReplaceByHandle("FFFF", "none"))
        DBX.Save()

        Assert.Equal("BLOCK TEXT", TextOf(sFile, "C2"))
        Assert.Equal("PAPER 9", TextOf(sFile, "B3"))
    End Sub

    <Fact>
    Public Sub Save_WhenTheDrawingsFolderIsGone_SaysSo()
        Directory.CreateDirectory(Path.Combine(Folder, "share"))
        Dim sFile As String = TextDrawing(Path.Combine("share", "a.dwg"))
        Assert.True(DBX.OpenDoc(sFile))
        Assert.True(DBX.SearchReplaceByHandle("A1", "window"))
        Assert.Equal(True, DBX.Save())

        ' The share drops before the next save.
        Directory.Delete(Path.Combine(Folder, "share"), True)

        Assert.Equal(False, DBX.Save())
    End Sub
End Class
