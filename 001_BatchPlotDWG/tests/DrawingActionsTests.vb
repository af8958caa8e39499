Imports BatchPlotDWG
Imports System.Windows.Forms

''' <summary>
''' The drawing actions started through Form1's Start Batch on the AutoCAD stand-in: one test per
''' action, then the rules they rest on. Changed drawings are read back from their files (saved by
''' the action, or by the session as a user would save them).
''' </summary>
Public Class DrawingActionsTests
    Inherits AcadTestSession

    Public Sub New()
        MyBase.New(Function() New Form1)
    End Sub

#Region "Drawings"
    Private Shared Function D(ParamArray aoPairs() As Object) As String
        Return AcadTestSession.Dxf(aoPairs)
    End Function

    ' A closed w x h rectangle with its lower left corner at the origin.
    Private Shared Function Rect(dW As Double, dH As Double) As String
        Return D(0, "LWPOLYLINE", 100, "AcDbEntity", 8, "0", 100, "AcDbPolyline", 90, 4, 70, 1, 10, 0.0, 20, 0.0, 10, dW, 20, 0.0, 10, dW, 20, dH, 10, 0.0, 20, dH)
    End Function

    Private Shared Function Block(sName As String, sEntities As String) As String
        Return D(0, "BLOCK", 100, "AcDbEntity", 8, "0", 100, "AcDbBlockBegin", 2, sName, 70, 0, 10, 0.0, 20, 0.0, 30, 0.0, 3, sName) & sEntities &
               D(0, "ENDBLK", 100, "AcDbEntity", 8, "0", 100, "AcDbBlockEnd")
    End Function

    Private Shared Function AttDef(sTag As String, sDefault As String, Optional bConstant As Boolean = False) As String
        Return D(0, "ATTDEF", 100, "AcDbEntity", 8, "0", 100, "AcDbText", 10, 0.0, 20, -3.0, 30, 0.0, 40, 1.0, 1, sDefault, 100, "AcDbAttributeDefinition", 3, sTag, 2, sTag, 70, If(bConstant, 2, 0))
    End Function

    ' A reference with its attributes (tag, text pairs).
    Private Shared Function Insert(sName As String, dX As Double, dY As Double, Optional dRotation As Double = 0, Optional dScale As Double = 1, Optional sLayer As String = "0", Optional asAttributes() As String = Nothing) As String
        asAttributes = If(asAttributes, {})
        Dim sText As String = D(0, "INSERT", 100, "AcDbEntity", 8, sLayer, 100, "AcDbBlockReference", 66, If(asAttributes.Length > 0, 1, 0), 2, sName,
                                10, dX, 20, dY, 30, 0.0, 41, dScale, 42, dScale, 43, dScale, 50, dRotation)
        For i As Integer = 0 To asAttributes.Length - 2 Step 2
            sText &= D(0, "ATTRIB", 100, "AcDbEntity", 8, sLayer, 100, "AcDbText", 10, dX, 20, dY - 3, 30, 0.0, 40, 1.0, 1, asAttributes(i + 1), 100, "AcDbAttribute", 2, asAttributes(i), 70, 0)
        Next
        Return sText & If(asAttributes.Length > 0, D(0, "SEQEND", 100, "AcDbEntity", 8, sLayer), "")
    End Function

    ' A drawing with a door (an attribute and a constant one), a window, a frame holding a window,
    ' an unused block, a layer nothing is on, and extended data under two applications.
    Private Function Plan(sName As String) As String
        Dim sBlocks As String = Block("DOOR", Rect(10, 20) & AttDef("NUMBER", "D?") & AttDef("MAKER", "ACME", True)) & Block("WINDOW", Rect(30, 5)) &
                                Block("FRAME", Rect(40, 40) & Insert("WINDOW", 5, 5)) & Block("SPARE", Rect(1, 1))
        Dim sModel As String = Insert("DOOR", 100, 0, sLayer:="DOORS", asAttributes:={"NUMBER", "D1"}) &
                               Insert("DOOR", 200, 0, 90, 2, "DOORS", {"NUMBER", "D2"}) & Insert("FRAME", 0, 100) &
                               D(0, "LINE", 100, "AcDbEntity", 8, "WALLS", 100, "AcDbLine", 10, 0.0, 20, 0.0, 30, 0.0, 11, 500.0, 21, 0.0, 31, 0.0, 1001, "APP_ONE", 1000, "wall A", 1040, 3.5) &
                               D(0, "CIRCLE", 100, "AcDbEntity", 8, "0", 100, "AcDbCircle", 10, 50.0, 20, 50.0, 30, 0.0, 40, 10.0, 1001, "APP_ONE", 1000, "both", 1001, "APP_TWO", 1070, 7)
        Dim sFile As String = Drawing(sName, sModel, Insert("WINDOW", 10, 10), "", sBlocks)
        ' The layer table entry of a layer no entity is on.
        File.WriteAllText(sFile, File.ReadAllText(sFile).Replace(D(0, "ENDTAB", 0, "TABLE", 2, "BLOCK_RECORD"),
                          D(0, "LAYER", 100, "AcDbSymbolTableRecord", 100, "AcDbLayerTableRecord", 2, "UNUSED", 70, 0, 62, 1, 6, "Continuous") & D(0, "ENDTAB", 0, "TABLE", 2, "BLOCK_RECORD")))
        Return sFile
    End Function

    ' The drawing, its named page setups added.
    Private Function WithPageSetups(sFile As String, ParamArray asNames() As String) As String
        Dim sSetups As String = String.Concat(asNames.Select(Function(s) D(0, "PLOTSETTINGS", 100, "AcDbPlotSettings", 1, s, 2, "DWG To PDF.pc3", 4, "ISO_A3_(297.00_x_420.00_MM)", 6, "", 70, 688, 72, 1, 73, 1, 74, 1, 7, "monochrome.ctb", 75, 0)))
        File.WriteAllText(sFile, File.ReadAllText(sFile).Replace(D(0, "ENDSEC", 0, "EOF"), sSetups & D(0, "ENDSEC", 0, "EOF")))
        Return sFile
    End Function

    ' The drawing as saved: closed with its changes when still open (as a user would save it),
    ' then read again from its file.
    Private Function Saved(sFile As String) As Object
        For Each oDoc As Object In App.Documents
            If oDoc.FullName = sFile Then oDoc.Close(True)
        Next
        Return App.Documents.Open(sFile, False)
    End Function
#End Region

#Region "Running"
    Private Sub Check(sName As String, bChecked As Boolean)
        C(Of CheckBox)(sName).Checked = bChecked
    End Sub

    Private Shared Function Column(dt As DataTable, sColumn As String) As String()
        Return dt.Rows.Cast(Of DataRow).Where(Function(r) Not IsDBNull(r(sColumn))).Select(Function(r) CStr(r(sColumn))).ToArray()
    End Function

    ' The members of a collection of the stand-in (late bound, so For Each rather than Cast).
    Private Shared Function Items(oCollection As Object) As Object()
        Dim oList As New List(Of Object)
        For Each o As Object In oCollection
            oList.Add(o)
        Next
        Return oList.ToArray()
    End Function

    ' The box of an entity, as "xmin,ymin xmax,ymax".
    Private Shared Function Box(oEntity As Object) As String
        Dim oMin As Object = Nothing, oMax As Object = Nothing
        oEntity.GetBoundingBox(oMin, oMax)
        Return oMin(0) & "," & oMin(1) & " " & oMax(0) & "," & oMax(1)
    End Function
#End Region

#Region "One test per action"
    <Fact>
    Public Sub SystemVariables_ListsTheVariablesOfTheXmlFile_AndTheCountsOfEachDrawing()
        Dim sA As String = Plan("a.dwg"), sB As String = Plan("b.dwg")
        Start(sA, sB)

        Dim dtFiles As DataTable = Run("All Open Drawings", "System Variables")

        Assert.Equal({"Read OK.", "Read OK."}, Column(dtFiles, "Status"))
        Dim oA = Results.Rows.Cast(Of DataRow).Where(Function(r) r("Path and File Name").ToString.EndsWith("a.dwg")).ToDictionary(Function(r) CStr(r("Variable Name")), Function(r) r)
        Assert.Equal("AC1032", oA("ACADVER")("Value 1"))
        Assert.Equal({"500", "140", "0"}, {oA("EXTMAX")("Value 1"), oA("EXTMAX")("Value 2"), oA("EXTMAX")("Value 3")})
        Assert.Equal({"7", "4"}, {oA("Block definitions count")("Value 1"), oA("Layers count")("Value 1")})
        Assert.Equal(2, Column(Results, "Variable Name").Count(Function(s) s = "ACADVER"))
    End Sub

    <Fact>
    Public Sub PurgeAndAudit_SavesEachOpenedDrawingPurged()
        Dim sA As String = Plan("a.dwg")
        Start()
        Check("chkPurgeAll", True) : Check("chkAuditAndFixErrors", True) : Check("chkPurgeAllAgain", True)

        Dim dtFiles As DataTable = Run("Drag and Drop", "Purge and Audit", sA, Path.Combine(Folder, "missing.dwg"))

        Assert.Equal({"Processed OK.", "File not found."}, Column(dtFiles, "Status"))
        Dim oA = App.Documents.Open(sA, False)
        Assert.Throws(Of ArgumentException)(Function() oA.Blocks.Item("SPARE"))
        Assert.Throws(Of ArgumentException)(Function() oA.Layers.Item("UNUSED"))
        Assert.Equal("WINDOW", oA.Blocks.Item("WINDOW").Name)
    End Sub

    <Fact>
    Public Sub ListBlockDefinitions_ListsEachDefinition_WithTheEntitiesOfNestedBlocks()
        Start(Plan("a.dwg"))
        Check("chkListBlockDefinitions_IncludeXref", False)
        Check("chkListBlockDefinitions_ListEntitiesPropertiesInsideBlocks", True)
        Check("chkListBlockDefinitions_DetectEmptyBlockDefinition", False)

        Dim dtFiles As DataTable = Run("Active Drawing", "List Block Definitions")

        Assert.Equal("Read OK.", dtFiles.Rows(0)("Status"))
        Assert.Equal({"*Model_Space", "*Paper_Space", "*Paper_Space0", "DOOR", "WINDOW", "FRAME", "SPARE"}, Column(Results, "Block definition name"))
        Dim oFrame As DataRow = Results.Rows.Cast(Of DataRow).First(Function(r) r("Block definition name").ToString = "FRAME")
        Assert.Equal("2", oFrame("Number of entities in block"))
        Dim iFrame As Integer = Results.Rows.IndexOf(oFrame)
        Assert.Equal({"|AcDbPolyline", "|AcDbBlockReference", "WINDOW|AcDbPolyline"},
                     Enumerable.Range(iFrame + 1, 3).Select(Function(i) Results.Rows(i)("Nested block name") & "|" & Results.Rows(i)("Object name")))
    End Sub

    <Fact>
    Public Sub ListBlockReferences_ListsEachReference_FollowedByItsAttributes()
        Start(Plan("a.dwg"))
        Check("chkListBlockReferences_ListAttributes", True)
        Check("chkListBlockReferences_DetectEmptyBlockReferences", False)

        Run("Active Drawing", "List Block References")

        Assert.Equal({"DOOR|*Model_Space", "DOOR|*Model_Space", "FRAME|*Model_Space", "WINDOW|*Paper_Space"},
                     Results.Rows.Cast(Of DataRow).Where(Function(r) Not IsDBNull(r("Block reference name"))).Select(Function(r) r("Block reference name") & "|" & r("Model or Paper Space")))
        Dim iDoor2 As Integer = Results.Rows.IndexOf(Results.Rows.Cast(Of DataRow).Where(Function(r) r("Block reference name").ToString = "DOOR").Last())
        Assert.Equal({"90", "2", "DOORS"}, {Results.Rows(iDoor2)("Rotation"), Results.Rows(iDoor2)("X Scale factor"), Results.Rows(iDoor2)("Layer")})
        Assert.Equal("NUMBER=D2", Results.Rows(iDoor2 + 1)("Attribute tag") & "=" & Results.Rows(iDoor2 + 1)("Attribute text"))
        Assert.Equal("MAKER=ACME", Results.Rows(iDoor2 + 2)("Constant attribute tag") & "=" & Results.Rows(iDoor2 + 2)("Constant attribute text"))
    End Sub

    ' The attribute table the list fills and the update reads back.
    Private Shared Function AttributeTable() As DataTable
        Dim dt As New DataTable
        For Each sColumn As String In {"Path and File Name", "Status", "Date", "Space", "Block Name", "Attribute Tag", "Attribute Text", "New Attribute Text"}
            dt.Columns.Add(sColumn)
        Next
        Return dt
    End Function

    <Fact>
    Public Sub AttributesByBlockName_ListedThenUpdated_EachReportsItsSuccess()
        Dim sA As String = Plan("a.dwg"), sExit As String = "Cancel", sMessage As String = "", iMatches, iFound, iNotFound As Integer
        Start(sA)
        Assert.True(Batch.SetOrAddActiveDoc())
        Dim dt As DataTable = AttributeTable()

        Assert.True(Batch.ListAttributesByBlockName(sA, "DOOR", iMatches, dt, True, True, sExit, sMessage))
        Assert.Equal({"M DOOR NUMBER=D1", "M DOOR MAKER=ACME", "M DOOR NUMBER=D2", "M DOOR MAKER=ACME"},
                     dt.Rows.Cast(Of DataRow).Select(Function(r) r("Space") & " " & r("Block Name") & " " & r("Attribute Tag") & "=" & r("Attribute Text")))

        dt.Rows(0)("New Attribute Text") = "D9"
        Assert.True(Batch.UpdateAttributesByBlockNameAndTag(sA, "DOOR", iFound, iNotFound, dt, True, True, sExit, sMessage))
        Assert.Equal({2, 2}, {iFound, iNotFound})
        Assert.Equal({"D9", "D9"}, Items(App.ActiveDocument.ModelSpace).Where(Function(o) o.ObjectName = "AcDbBlockReference" AndAlso o.HasAttributes).Select(Function(o) CStr(o.GetAttributes()(0).TextString)))
    End Sub

    <Fact>
    Public Sub UpdateAttributesByBlockNameAndTagOLD_WritesTheConstantAttributes_InEachSpace()
        Dim sBlocks As String = Block("DOOR", Rect(10, 20) & AttDef("NUMBER", "D?") & AttDef("MAKER", "ACME", True))
        Dim sA As String = Drawing("a.dwg", Insert("DOOR", 100, 0, asAttributes:={"NUMBER", "D1"}), Insert("DOOR", 10, 10, asAttributes:={"NUMBER", "D3"}), "", sBlocks)
        Dim sExit As String = "Cancel", iFound, iNotFound As Integer
        Start(sA)
        Assert.True(Batch.SetOrAddActiveDoc())
        Dim dt As DataTable = AttributeTable()
        dt.Rows.Add(sA, "Pending.", Now, "M", "DOOR", "MAKER", "ACME", "BOLT")

        ' Model space: the door's attribute has no row, its constant one is written.
        Batch.UpdateAttributesByBlockNameAndTagOLD(sA, "DOOR", iFound, iNotFound, dt, True, False, sExit)
        Assert.Equal({1, 1}, {iFound, iNotFound})
        Assert.Equal("Value changed.", dt.Rows(0)("Status"))
        Dim oDoor As Object = Items(App.ActiveDocument.ModelSpace).First(Function(o) o.ObjectName = "AcDbBlockReference")
        Assert.Equal("MAKER=BOLT", oDoor.GetConstantAttributes()(0).TagString & "=" & oDoor.GetConstantAttributes()(0).TextString)

        ' Paper space alike.
        iFound = 0 : iNotFound = 0
        Batch.UpdateAttributesByBlockNameAndTagOLD(sA, "DOOR", iFound, iNotFound, dt, False, True, sExit)
        Assert.Equal({1, 1}, {iFound, iNotFound})
    End Sub

    <Fact>
    Public Sub SearchAttributeByTag_MarksEachMatchInPaperSpace_AndFindsNoneWithoutADrawing()
        Dim sBlocks As String = Block("DOOR", Rect(10, 20) & AttDef("NUMBER", "D?") & AttDef("MAKER", "ACME", True))
        Dim sA As String = Drawing("a.dwg", "", Insert("DOOR", 10, 10, asAttributes:={"NUMBER", "D3"}), "", sBlocks)
        Dim sExit As String = "Cancel", iMatches As Integer
        Dim dtTags As New DataTable, dtResults As New DataTable
        dtTags.Columns.Add("Tag") : dtTags.Columns.Add("SearchValue")
        For Each sColumn As String In {"Path and File Name", "Tag", "Text"}
            dtResults.Columns.Add(sColumn)
        Next
        dtResults.Columns.Add("Equal", GetType(Boolean))

        ' No drawing is active yet: no selection set can be built, so nothing matches.
        dtTags.Rows.Add("NUMBER", "D3")
        Assert.False(Batch.SearchAttributeByTag(sA, iMatches, dtTags, True, True, dtResults, sExit))
        Assert.Equal(0, dtResults.Rows.Count)

        Start(sA)
        Assert.True(Batch.SetOrAddActiveDoc())
        dtTags.Rows.Add("MAKER", "ACME")
        Assert.True(Batch.SearchAttributeByTag(sA, iMatches, dtTags, True, True, dtResults, sExit))
        Assert.Equal({"NUMBER=D3 True", "MAKER=ACME True"}, dtResults.Rows.Cast(Of DataRow).Select(Function(r) r("Tag") & "=" & r("Text") & " " & r("Equal").ToString))
    End Sub

    <Fact>
    Public Sub ListXData_ListsTheExtendedDataOfEveryApplication_OrOfTheOneNamed()
        Start(Plan("a.dwg"))

        Run("Active Drawing", "List XData")
        Assert.Equal({"1001|APP_ONE", "1000|wall A", "1040|3.5", "1001|APP_ONE", "1000|both", "1001|APP_TWO", "1070|7"},
                     Results.Rows.Cast(Of DataRow).Skip(1).Select(Function(r) r("Data Type") & "|" & r("Data Value")))

        C(Of TextBox)("txtListXData_ApplicationName").Text = "APP_TWO"
        Run("Active Drawing", "List XData")
        Assert.Equal({"AcDbCircle|1001|APP_TWO", "AcDbCircle|1070|7"},
                     Results.Rows.Cast(Of DataRow).Skip(1).Select(Function(r) r("Object Name") & "|" & r("Data Type") & "|" & r("Data Value")))
    End Sub

    <Fact>
    Public Sub RenameBlockDefinitions_RenamesThePairsOfTheSheetNumberGiven()
        Dim sA As String = Plan("a.dwg")
        Dim sList As String = Path.Combine(Folder, "names.xlsx")
        Using oBook As New ClosedXML.Excel.XLWorkbook
            oBook.AddWorksheet("Other").Cell(1, 1).Value = "SPARE"
            oBook.Worksheet("Other").Cell(1, 2).Value = "WRONG"
            Dim asPairs() As String = {"DOOR", "ENTRY", "WINDOW", "FRAME", "GHOST", "GONE"}
            Dim oSheet = oBook.AddWorksheet("Names")
            For i As Integer = 0 To asPairs.Length - 1
                oSheet.Cell(i \ 2 + 1, i Mod 2 + 1).Value = asPairs(i)
            Next
            oBook.SaveAs(sList)
        End Using
        ' The running Excel, with the list open in it (as the form's workbook picker needs).
        OpenInExcel(sList)
        Assert.Equal(1, Process.GetProcessesByName("EXCEL").Length)
        Start(sA)
        C(Of TextBox)("txtRenameBlockDefinitions_ExcelFile").Text = sList
        C(Of TextBox)("txtRenameBlockDefinitions_Sheet").Text = "2"
        C(Of TextBox)("txtRenameBlockDefinitions_OldNameColumn").Text = "A"
        C(Of TextBox)("txtRenameBlockDefinitions_NewNameColumn").Text = "B"

        Run("Active Drawing", "Rename Block Definitions")

        Assert.Equal({"DOOR>ENTRY: Renamed OK.", "WINDOW>FRAME: The new name already exists!", "GHOST>GONE: Block definition not found!"},
                     Results.Rows.Cast(Of DataRow).Select(Function(r) r("Old block definition name") & ">" & r("New block definition name") & ": " & r("Status")))
        Dim oA = Saved(sA)
        Assert.Equal(3, oA.Blocks.Item("ENTRY").Count)
        Assert.Equal({"ENTRY", "ENTRY", "FRAME"}, Items(oA.ModelSpace).Where(Function(o) o.ObjectName = "AcDbBlockReference").Select(Function(o) CStr(o.Name)))
        Assert.Equal("SPARE", oA.Blocks.Item("SPARE").Name)
    End Sub

    <Fact>
    Public Sub ReplaceBlocks_PutsTheSourceDefinitionsInPlace_KeepingEachReferencesPlaceAndValues()
        Dim sA As String = Plan("a.dwg")
        Dim sSource As String = Drawing("src.dwg", "", "", "", Block("DOOR", Rect(6, 6) & AttDef("NUMBER", "NEW")) & Block("WINDOW", Rect(60, 10)))
        Start(sA, sSource)
        C(Of TextBox)("txtReplaceBlocks_SourceDrawing").Text = Folder & "\src.dwg"
        C(Of TextBox)("txtReplaceBlocks_Suffix").Text = "_OLD"
        Check("chkReplaceBlocks_ModelSpace", True) : Check("chkReplaceBlocks_AllPaperSpaces", True)
        C(Of RadioButton)("radReplaceBlocks_PreserveExistingAttValues").Checked = True
        Check("chkReplaceBlocks_DeleteMatchedReferences", True) : Check("chkReplaceBlocks_DeleteMatchedDefinitions", True)

        Dim dtFiles As DataTable = Run("Active Drawing", "Replace Blocks")

        Assert.Equal("Read OK.", dtFiles.Rows(0)("Status"))
        Assert.Equal({"DOOR: Read OK.", "DOOR_OLD: Read OK.", "FRAME: Source drawing does not have this block.", "WINDOW: Read OK."},
                     Results.Rows.Cast(Of DataRow).Select(Function(r) r("Block reference name") & ": " & r("Status")))
        Dim oA = Saved(sA)
        Dim aoDoors() As Object = Items(oA.ModelSpace).Where(Function(o) o.ObjectName = "AcDbBlockReference" AndAlso o.Name = "DOOR").ToArray()
        Assert.Equal({"100,0,0|D1", "200,0,90|D2"}, aoDoors.Select(Function(o) o.InsertionPoint(0) & "," & o.InsertionPoint(1) & "," & Math.Round(o.Rotation * 180 / Math.PI) & "|" & o.GetAttributes()(0).TextString))
        Assert.Equal(2.0, aoDoors(1).XScaleFactor)
        Assert.Equal(2, oA.Blocks.Item("DOOR").Count)
        Assert.Throws(Of ArgumentException)(Function() oA.Blocks.Item("DOOR_OLD"))
        Assert.Equal("WINDOW", Items(oA.PaperSpace).Single().Name)
        ' The frame still holds the old window, so that definition stays, under its new name.
        Assert.Equal("WINDOW_OLD", Items(oA.Blocks.Item("FRAME")).Last().Name)
    End Sub

    <Fact>
    Public Sub ArrangeBlocks_StacksTheReferencesByName_EachInItsOutline()
        Dim sBlocks As String = Block("TALL", Rect(5, 20)) & Block("SHORT", Rect(15, 2)) & Block("MID", Rect(10, 8))
        Dim sFile As String = Drawing("arr.dwg", Insert("TALL", 100, 100) & Insert("SHORT", -50, 40, 45) & Insert("MID", 300, -70), "", "", sBlocks)
        Start(sFile)

        Dim dtFiles As DataTable = Run("Active Drawing", "Arrange Blocks")

        Assert.Equal("3 blocks found.", dtFiles.Rows(0)("Status"))
        Dim oDoc = Saved(sFile)
        Dim asBoxes() As String = Items(oDoc.ModelSpace).Select(Function(o) Box(o)).ToArray()
        ' MID, SHORT and TALL from the Y axis up, 2 apart; then an outline round each.
        Assert.Equal({"0,14 5,34", "0,10 15,12", "0,0 10,8"}, asBoxes.Take(3))
        Assert.Equal({"0,0 10,8", "0,10 15,12", "0,14 5,34"}, asBoxes.Skip(3))
        Assert.Equal(0.0, Items(oDoc.ModelSpace).First(Function(o) o.Name = "SHORT").Rotation)
    End Sub

    <Fact>
    Public Sub ArrangeBlocks_OnALayout_DrawsTheOutlinesOnThatLayout()
        Dim sBlocks As String = Block("TALL", Rect(5, 20)) & Block("SHORT", Rect(15, 2))
        Dim sFile As String = Drawing("arr.dwg", "", Insert("TALL", 100, 100) & Insert("SHORT", -50, 40), "", sBlocks)
        Start(sFile)
        ' The user has the layout's tab open.
        App.ActiveDocument.ActiveSpace = 0

        Dim dtFiles As DataTable = Run("Active Drawing", "Arrange Blocks")

        Assert.Equal("2 blocks found.", dtFiles.Rows(0)("Status"))
        Dim oDoc = Saved(sFile)
        Assert.Empty(Items(oDoc.ModelSpace))
        Assert.Equal({"0,0 15,2", "0,4 5,24"}, Items(oDoc.Layouts.Item("Layout1").Block).Skip(2).Select(Function(o) Box(o)))
    End Sub

    <Fact>
    Public Sub InsertAllBlocks_InsertsEachNamedDefinitionWithItsName_AndCountsThem()
        Dim sA As String = Plan("a.dwg")
        Start(sA)
        C(Of TextBox)("txtInsertAllBlocks_OffsetBetweenBlocks").Text = "5"
        C(Of TextBox)("txtInsertAllBlocks_OffsetBetweenBlocksAndBlocksNames").Text = "2"
        C(Of TextBox)("txtInsertAllBlocks_OffsetBetweenDynamicBlocksStates").Text = "0"
        C(Of TextBox)("txtInsertAllBlocks_Height_BlockName").Text = "2.5"
        C(Of TextBox)("txtInsertAllBlocks_Height_BlockState").Text = "1"
        Check("chkInsertAllBlocks_SkipStarBlocks", True) : Check("chkInsertAllBlocks_InsertTextWithBlockNames", True)
        Check("chkInsertAllBlocks_InsertDynamicBlocksInAllTheirStates", False)

        Dim dtFiles As DataTable = Run("Active Drawing", "Insert All Blocks")

        Assert.Equal("Total blocks inserted: 4, xRefs skipped: 0, Blocks in xRefs skipped: 0, Anonymous blocks skipped: 0, Empty blocks skipped: 0", dtFiles.Rows(0)("Status"))
        Dim aoAdded() As Object = Items(Saved(sA).ModelSpace).Skip(5).ToArray()
        Assert.Equal({"DOOR", "DOOR", "WINDOW", "WINDOW", "FRAME", "FRAME", "SPARE", "SPARE"}, aoAdded.Select(Function(o) If(o.ObjectName = "AcDbText", o.TextString, o.Name)))
        ' A column down from the origin, each block 5 below the one before.
        Dim asBoxes() As String = aoAdded.Where(Function(o) o.ObjectName <> "AcDbText").Select(Function(o) Box(o)).ToArray()
        Assert.Equal({"0,-28 10,-5", "0,-38 30,-33", "0,-83 40,-43", "0,-89 1,-88"}, asBoxes)
    End Sub

    ' The session on sFile, with Insert All Blocks set to offsets 5, 2 and 0, star blocks skipped, no names, no dynamic states.
    Private Sub StartInsertAllBlocks(sFile As String)
        Start(sFile)
        C(Of TextBox)("txtInsertAllBlocks_OffsetBetweenBlocks").Text = "5"
        C(Of TextBox)("txtInsertAllBlocks_OffsetBetweenBlocksAndBlocksNames").Text = "2"
        C(Of TextBox)("txtInsertAllBlocks_OffsetBetweenDynamicBlocksStates").Text = "0"
        Check("chkInsertAllBlocks_SkipStarBlocks", True) : Check("chkInsertAllBlocks_InsertTextWithBlockNames", False)
        Check("chkInsertAllBlocks_InsertDynamicBlocksInAllTheirStates", False)
    End Sub

    <Fact>
    Public Sub InsertAllBlocks_DeletesAnEmptyDefinitionOnYes_AndInsertsTheRest()
        Dim sFile As String = Drawing("ins.dwg", "", "", "", Block("BLANK", "") & Block("WINDOW", Rect(30, 5)))
        StartInsertAllBlocks(sFile)

        Dim dtFiles As DataTable
        Using oYes As Timer = Closer("Yes")
            dtFiles = Run("Active Drawing", "Insert All Blocks")
            Assert.Equal({"Yes"}, oYes.Tag)
        End Using

        Assert.Equal("Total blocks inserted: 1, xRefs skipped: 0, Blocks in xRefs skipped: 0, Anonymous blocks skipped: 0, Empty blocks skipped: 1", dtFiles.Rows(0)("Status"))
        Dim oDoc = Saved(sFile)
        Assert.Throws(Of ArgumentException)(Function() oDoc.Blocks.Item("BLANK"))
        Assert.Equal({"WINDOW"}, Items(oDoc.ModelSpace).Select(Function(o) CStr(o.Name)))
    End Sub

    <Fact>
    Public Sub InsertAllBlocks_AsksAboutEachEmptyDefinition_AfterACancel()
        Dim sFile As String = Drawing("ins.dwg", "", "", "", Block("BLANK1", "") & Block("BLANK2", ""))
        StartInsertAllBlocks(sFile)

        Using oCancel As Timer = Closer("Cancel")
            Run("Active Drawing", "Insert All Blocks")
            ' The second empty definition is asked about too, not passed over for the first's answer.
            Assert.Equal({"Cancel", "Cancel"}, oCancel.Tag)
        End Using
    End Sub

    <Fact>
    Public Sub ImportPageSetup_CopiesTheChosenPageSetupsOfTheActiveDrawing_IntoTheOthers()
        Dim sSource As String = WithPageSetups(Plan("setups.dwg"), "A3 PDF", "A4 Laser")
        Dim sA As String = Plan("a.dwg")
        Start(sSource)
        ' List Page Setups, then the second one chosen.
        Invoke("btnImport_Page_Setup__List_Page_Setups_Click", Nothing, EventArgs.Empty)
        Dim oSetups As DataGridView = C(Of UserDGV)("UserDGV1_ImportPageSetup").DataGridView1
        oSetups.ClearSelection()
        oSetups.Rows(1).Selected = True

        Dim dtFiles As DataTable = Run("Drag and Drop", "Import Page Setup", sA, sSource)

        Assert.Equal({"Processed OK.", "Source file."}, Column(dtFiles, "Status"))
        Assert.Equal(sSource, App.ActiveDocument.FullName)
        Assert.Equal({"A4 Laser"}, Items(Saved(sA).PlotConfigurations).Select(Function(o) CStr(o.Name)))
    End Sub
#End Region

#Region "Rules the actions rest on"
    <Fact>
    Public Sub PurgeAndAudit_ReportsEachDrawingsOwnResult_AfterOneFails()
        Start(Plan("a.dwg"), Plan("b.dwg"))
        Check("chkPurgeAll", False) : Check("chkAuditAndFixErrors", True) : Check("chkPurgeAllAgain", False)

        ' a.dwg is closed in AutoCAD once the run has started, so nothing is active on its turn.
        WhenTheRunStarts(Sub(dt) Batch.CloseActiveDocument(False, ""))
        Dim dtFiles As DataTable = Run("All Open Drawings", "Purge and Audit")

        Assert.Equal({"Error!", "Processed OK."}, Column(dtFiles, "Status"))
    End Sub

    <Fact>
    Public Sub ReplaceBlocks_KeepsTheTargetsOwnDefinitionUnderTheSuffix_WithItsReferences()
        Dim sA As String = Plan("a.dwg")
        Dim sSource As String = Drawing("src.dwg", "", "", "", Block("DOOR", Rect(6, 6) & AttDef("NUMBER", "NEW")))
        Start(sA, sSource)
        C(Of TextBox)("txtReplaceBlocks_SourceDrawing").Text = Folder & "\src.dwg"
        C(Of TextBox)("txtReplaceBlocks_Suffix").Text = "-was"
        Check("chkReplaceBlocks_ModelSpace", True) : Check("chkReplaceBlocks_AllPaperSpaces", False)
        C(Of RadioButton)("radReplaceBlocks_PreserveExistingAttValues").Checked = False
        Check("chkReplaceBlocks_DeleteMatchedReferences", False) : Check("chkReplaceBlocks_DeleteMatchedDefinitions", False)

        Run("Active Drawing", "Replace Blocks")

        Dim oA = Saved(sA)
        Assert.Equal(3, oA.Blocks.Item("DOOR-was").Count)
        Assert.Equal(2, oA.Blocks.Item("DOOR").Count)
        Assert.Equal({"DOOR-was|D1", "DOOR-was|D2", "DOOR|NEW", "DOOR|NEW"},
                     Items(oA.ModelSpace).Where(Function(o) o.ObjectName = "AcDbBlockReference" AndAlso CStr(o.Name).StartsWith("DOOR")).Select(Function(o) o.Name & "|" & o.GetAttributes()(0).TextString))
    End Sub
#End Region

End Class
