Imports System.Reflection
Imports System.Windows.Forms
Imports BatchPlotDWG

''' <summary>
''' Replace Text (preview, apply of the ticked rows, pairs from Excel) and Xref RePath on the
''' AutoCAD stand-in, joined as Form1's Start handler joins them, then the rules they rest on.
''' clsObjectDBXLateBind reads the Exit button of Form1's default instance, as in the program, so
''' the jobs run on that instance; its private fields are set as Form1_Load and Start set them.
''' </summary>
Public Class ReplaceTextXrefTests
    Implements IDisposable

    Private ReadOnly m_oSession As New AcadTestSession
    Private ReadOnly m_oForm As Form1
    Private ReadOnly m_oBatch As clsBatch
    Private ReadOnly m_oDBX As Object

    Public Sub New()
        Dim oForms As Object = GetType(Form1).Assembly.GetType("BatchPlotDWG.My.MyProject", True).GetProperty("Forms", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
        m_oForm = DirectCast(oForms.GetType().GetProperty("Form1").GetValue(oForms), Form1)
        m_oBatch = New clsBatch(m_oForm)
        GetType(Form1).GetProperty("m_cBatch", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(m_oForm, m_oBatch)
        ' As btnStartBatch_Click: a new hidden AutoCAD and its ObjectDBX document.
        m_oDBX = Activator.CreateInstance(GetType(Form1).Assembly.GetType("BatchPlotDWG.clsObjectDBXLateBind", True), New Object() {""})
        Assert.True(m_oDBX.CreateAutoCADRetry(2024, False, 5, 300))
        Assert.True(m_oDBX.GetObjectDBX(2024))
        GetType(Form1).GetField("m_oDBX", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(m_oForm, m_oDBX)
        C(Of Button)("btnExit").Text = "Cancel"
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_oDBX.CloseAutoCAD(True)
        m_oSession.Dispose()
    End Sub

    Private Function C(Of T As Control)(sName As String) As T
        Return DirectCast(m_oForm.Controls.Find(sName, True)(0), T)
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
    Private Function Drawing(sName As String, Optional sModelText As String = "door door", Optional sXref As String = "SITE", Optional sXrefPath As String = "/old/site.dwg") As String
        Dim sModel As String = T("TEXT", "A1", sModelText) & T("MTEXT", "A2", "Front Door") & T("ATTDEF", "A3", "door room", 3, "Room", 2, "ROOM", 70, 0) &
            E("INSERT", "A4", 66, 1, 2, "TAG", 10, 50.0, 20, 0.0, 30, 0.0) & T("ATTRIB", "A5", "door 7", 2, "NUM", 70, 0) & E("SEQEND", "A6") &
            E("INSERT", "A7", 2, sXref, 10, 0.0, 20, 0.0, 30, 0.0)
        Dim sPaper As String = T("TEXT", "B1", "paper door") & E("INSERT", "B2", 66, 1, 2, "TAG", 10, 50.0, 20, 0.0, 30, 0.0) & T("ATTRIB", "B3", "door 9", 2, "NUM", 70, 0) & E("SEQEND", "B4")
        Dim sBlocks As String = Block("TAG", "C1", 2, "", T("TEXT", "C2", "door in block") & T("ATTDEF", "C3", "door 0", 3, "Number", 2, "NUM", 70, 0)) & Block(sXref, "C5", 4, sXrefPath, "")
        Return m_oSession.Drawing(sName, sModel, sPaper, "", sBlocks)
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

    ' Sets the Replace Text tab and the list as the Start handler does, then runs the job's
    ' StartBatch_ReplaceText; gives the results grid's table.
    Private Function Run(asFiles() As String, asFind() As String, asReplace() As String, Optional bCase As Boolean = False, Optional bPairsFromExcel As Boolean = False, Optional bReplace As Boolean = False) As DataTable
        C(Of TabControl)("tabFileSelection").SelectedTab = C(Of TabControl)("tabFileSelection").TabPages.Cast(Of TabPage).First(Function(p) p.Text = "Search Folders")
        For Each sBox As String In {"chkWholeWord", "chkTextModelSpace", "chkTextPaperSpace", "chkTextBlockDefinitions", "chkAttributesModelSpace", "chkAttributesPaperSpace"}
            C(Of CheckBox)(sBox).Checked = True
        Next
        C(Of CheckBox)("chkCaseSensitive").Checked = bCase
        C(Of RadioButton)("radReplace_Text__1Pair").Checked = Not bPairsFromExcel
        C(Of RadioButton)("radReplace_Text__Multiple_Pairs").Checked = bPairsFromExcel
        C(Of RadioButton)(If(bReplace, "radReplace_Text__Replace", "radReplace_Text__Preview")).Checked = True
        m_oBatch.dtFiles = Files(asFiles)
        Assert.True(m_oForm.StartBatch_ReplaceText(asFind, asReplace))
        Return DirectCast(C(Of UserDGV)("UserDGV1_BatchResults").DataGridView1.DataSource, DataTable)
    End Function

    ' The file list as the Start handler gives it to the job.
    Private Shared Function Files(asFiles() As String) As DataTable
        Dim dt As New DataTable
        dt.Columns.Add("Path and File Name", GetType(String))
        dt.Columns.Add("Status", GetType(String))
        dt.Columns.Add("Date", GetType(Date))
        For Each sFile As String In asFiles
            dt.Rows.Add(sFile, "Pending.")
        Next
        Return dt
    End Function

    ' Results as "handle:old>new", in order.
    Private Shared Function Rows(dt As DataTable, Optional sFile As String = Nothing) As String()
        Return dt.Rows.Cast(Of DataRow).Where(Function(r) sFile Is Nothing OrElse CStr(r("Path and File Name")) = sFile).Select(Function(r) r("Handle").ToString & ":" & r("Old Text").ToString & ">" & r("New Text").ToString).ToArray()
    End Function

    <Fact>
    Public Sub Preview_ListsEachMatchInEveryArea_AndLeavesTheDrawings()
        Dim asFiles() As String = {Drawing("a.dwg"), Drawing("b.dwg")}
        Dim sBefore As String = File.ReadAllText(asFiles(1))

        ' Case sensitive ticked, as a user leaves it for both drawings.
        Dim dt As DataTable = Run(asFiles, {Nothing, "door"}, {Nothing, "DOOR"}, bCase:=True)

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
        Dim sFile As String = Drawing("a.dwg")
        Dim dt As DataTable = Run({sFile}, {Nothing, "door"}, {Nothing, "DOOR"})
        ' Select None, then tick the second step of the text and the model space attribute.
        GetType(Form1).GetMethod("btnReplace_Text__NoneSelect_Click", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(m_oForm, {Nothing, EventArgs.Empty})
        Dim aoTicked() As DataRow = {dt.Rows(1), dt.Select("Handle = 'A5'")(0)}
        For Each oRow As DataRow In aoTicked
            oRow("Sel.") = True
        Next
        C(Of RadioButton)("radReplace_Text__Replace").Checked = True

        Assert.True(GetType(Form1).GetMethod("StartBatch_ReplaceText_ProcessFilesFromGrid", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(m_oForm, Nothing))

        Assert.All(dt.Rows.Cast(Of DataRow), Sub(r) Assert.Equal(If(aoTicked.Contains(r), "Replaced", "No change"), r("Status")))
        Assert.Equal("DOOR DOOR", TextOf(sFile, "A1"))
        Assert.Equal("DOOR 7", TextOf(sFile, "A5"))
        Assert.Equal("door room", TextOf(sFile, "A3"))
        Assert.Equal("door 9", TextOf(sFile, "B3"))
    End Sub

    <Fact>
    Public Sub PairsFromExcel_StartingBelowTheTitles_ReplaceEachPairInTurn()
        Dim sBook As String = Path.Combine(m_oSession.Folder, "pairs.xlsx")
        Using oBook As New ClosedXML.Excel.XLWorkbook
            Dim oSheet = oBook.AddWorksheet("Pairs")
            oSheet.Cell(1, 1).Value = "Find" : oSheet.Cell(1, 2).Value = "Replace"
            oSheet.Cell(2, 1).Value = "door" : oSheet.Cell(2, 2).Value = "DOOR"
            oSheet.Cell(4, 1).Value = "Front" : oSheet.Cell(4, 2).Value = "Back"
            oBook.SaveAs(sBook)
        End Using
        Dim sFile As String = Drawing("a.dwg")
        ' As the Start handler reads them: both columns from 'Start at Row' 2 of sheet 1.
        Dim oExcel As New clsExcel
        Assert.Equal(1, oExcel.ConnectToExcel(True, True, True, True))
        Assert.True(oExcel.OpenWorkbook(sBook))
        Assert.True(oExcel.GetWorkbookAndActiveSheet("pairs.xlsx"))
        Assert.True(oExcel.GetSheet(1, ""))
        Dim asFind() As String = Nothing, asReplace() As String = Nothing
        oExcel.ReadColumn("A", asFind, 2, 0)
        oExcel.ReadColumn("B", asReplace, 2, 0)

        Run({sFile}, asFind, asReplace, bPairsFromExcel:=True, bReplace:=True)
        m_oDBX.Save()

        Assert.Equal("DOOR DOOR", TextOf(sFile, "A1"))
        Assert.Equal("Back DOOR", TextOf(sFile, "A2"))
        Assert.Equal("DOOR 9", TextOf(sFile, "B3"))
    End Sub

    <Fact>
    Public Sub XrefRePath_PointsEachXrefAtTheNewFolder_AndSavesIt()
        ' b.dwg's xref block is named apart from its file.
        Dim asFiles() As String = {Drawing("a.dwg", sXref:="BASE", sXrefPath:="/old/base.dwg"), Drawing("b.dwg", sXref:="SITEPLAN", sXrefPath:="/old/site-plan.dwg")}
        m_oSession.Start(m_oBatch)
        m_oBatch.dtFiles = Files(asFiles)
        C(Of TextBox)("txtXref_RePath__New_Path").Text = "/new"

        Assert.True(m_oBatch.StartBatch_Xref_RePath(2024))

        Dim dtResults As DataTable = DirectCast(C(Of UserDGV)("UserDGV1_BatchResults").DataGridView1.DataSource, DataTable)
        Assert.Equal({"Xref changed.:/old/base.dwg>/new/base.dwg", "Xref changed.:/old/site-plan.dwg>/new/site-plan.dwg"},
                     dtResults.Rows.Cast(Of DataRow).Select(Function(r) r("Status").ToString & ":" & r("Old Xref Path").ToString & ">" & r("New Xref Path").ToString))
        Assert.Equal("/new/base.dwg", TextOf(asFiles(0), "C5"))
        Assert.Equal("/new/site-plan.dwg", TextOf(asFiles(1), "C5"))
    End Sub

    ' The rules under the jobs, on the document the job opens.
    Private Function Search(sFile As String, sFind As String, sReplace As String, bCase As Boolean, bWholeWord As Boolean, Optional asFind() As String = Nothing, Optional asReplace() As String = Nothing, Optional bPairsFromExcel As Boolean = False) As String()
        Dim dt As DataTable = Files({})
        For Each sColumn As String In {"Sel.", "Old Text", "New Text", "Layer Name", "Handle"}
            dt.Columns.Add(sColumn)
        Next
        Assert.True(m_oDBX.OpenDoc(sFile))
        m_oDBX.SearchReplaceText(dt, 0, 0, If(asFind, {Nothing, sFind}), If(asReplace, {Nothing, sReplace}), bCase, bWholeWord, True, False, False, False, False, bPairsFromExcel, False)
        Return Rows(dt)
    End Function

    <Fact>
    Public Sub Match_CaseAndWholeWord()
        Dim sFile As String = m_oSession.Drawing("a.dwg", T("TEXT", "A1", "Door doors door"))

        Assert.Equal({"A1:Door doors door>Door doors X"}, Search(sFile, "door", "X", True, True))
        Assert.Equal("X doors X", Search(sFile, "door", "X", False, True).Last.Split(">"c)(1))
        Assert.Equal("X Xs X", Search(sFile, "door", "X", False, False).Last.Split(">"c)(1))
    End Sub
    <Fact>
    Public Sub Replace_GoesOnAfterEachReplacement()
        Dim sFile As String = m_oSession.Drawing("a.dwg", T("TEXT", "A1", "door door"))

        Assert.Equal({"A1:door door>DOOR door", "A1:door door>DOOR DOOR"}, Search(sFile, "door", "DOOR", False, True))
        Assert.Equal("big door big door", Search(sFile, "door", "big door", False, True).Last.Split(">"c)(1))
    End Sub

    <Fact>
    Public Sub PairLoop_ChainsThePairs_SkipsEmptyExcelCells_AndAnEmptySinglePairListsAllText()
        Dim sFile As String = m_oSession.Drawing("a.dwg", T("TEXT", "A1", "A 1") & T("MTEXT", "A2", "other"))

        ' Excel rows 2 to 4 read from 'Start at Row' 2: A>B, an empty row, B>C; row 1 stays Nothing.
        Assert.Equal({"A1:A 1>B 1", "A1:B 1>C 1"}, Search(sFile, Nothing, Nothing, False, True, {Nothing, Nothing, "A", "", "B"}, {Nothing, Nothing, "B", "", "C"}, True))
        Assert.Equal({"A1:A 1>A 1", "A2:other>other"}, Search(sFile, "", "", False, True))
    End Sub

    <Fact>
    Public Sub HandleLookup_ReachesDefinitionsAndPaperSpaceAttributes_NotUnknownHandles()
        Dim sFile As String = Drawing("a.dwg")
        Assert.True(m_oDBX.OpenDoc(sFile))

        Assert.True(m_oDBX.SearchReplaceByHandle("C2", "BLOCK TEXT"))
        Assert.True(m_oDBX.SearchReplaceByHandle("B3", "PAPER 9"))
        Assert.False(m_oDBX.SearchReplaceByHandle("FFFF", "none"))
        m_oDBX.Save()

        Assert.Equal("BLOCK TEXT", TextOf(sFile, "C2"))
        Assert.Equal("PAPER 9", TextOf(sFile, "B3"))
    End Sub
End Class
