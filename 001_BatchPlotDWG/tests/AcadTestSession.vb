Imports System.Globalization
Imports System.Text

''' <summary>
''' Shared by the job tests: writes small drawings (DXF text, as the AutoCAD stand-in reads them)
''' into a temp folder, and gets a stand-in session the way the program does, through GetObject(,
''' "AutoCAD.Application.25.0"): the session made here by CreateObject is the one registered.
''' </summary>
Public Class AcadTestSession
    Implements IDisposable

    Private Const sProgId As String = "AutoCAD.Application.25.0"
    Private Shared s_iHandle As Integer = &H1000

    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "acadtest-" & Guid.NewGuid().ToString("N"))
    Public App As Object

    Public Sub New()
        Directory.CreateDirectory(Folder)
    End Sub

    ''' <summary>The code and value lines of the pairs (code, value, code, value ...).</summary>
    Public Shared Function Dxf(ParamArray aoPairs() As Object) As String
        Dim oText As New StringBuilder
        For i As Integer = 0 To aoPairs.Length - 2 Step 2
            oText.Append(aoPairs(i)).Append(vbLf).Append(Convert.ToString(aoPairs(i + 1), CultureInfo.InvariantCulture)).Append(vbLf)
        Next
        Return oText.ToString()
    End Function

    Private Shared Function NewHandle() As String
        s_iHandle += 1
        Return s_iHandle.ToString("X")
    End Function

    ''' <summary>A TEXT entity at (dX, dY).</summary>
    Public Shared Function Text(sText As String, dX As Double, dY As Double, Optional dHeight As Double = 2.5, Optional sLayer As String = "0") As String
        Return Dxf(0, "TEXT", 5, NewHandle(), 100, "AcDbEntity", 8, sLayer, 100, "AcDbText", 10, dX, 20, dY, 30, 0.0, 40, dHeight, 1, sText, 100, "AcDbText")
    End Function

    ''' <summary>
    ''' Writes the drawing sName into Folder and gives its full path: sModel (entities) in model
    ''' space, sLayout1 and sLayout2 on the paper space layouts "Layout1" and "Layout2", and sBlocks
    ''' (BLOCK ... ENDBLK items) as further block definitions. Limits are 0,0 to 420,297.
    ''' </summary>
    Public Function Drawing(sName As String, sModel As String, Optional sLayout1 As String = "", Optional sLayout2 As String = "", Optional sBlocks As String = "") As String
        Dim asRecord() As String = {"1F", "1B", "2B"}, asSpace() As String = {"*Model_Space", "*Paper_Space", "*Paper_Space0"}
        Dim oText As New StringBuilder
        oText.Append(Dxf(0, "SECTION", 2, "HEADER", 9, "$ACADVER", 1, "AC1032", 9, "$HANDSEED", 5, "FFFFF", 9, "$INSUNITS", 70, 4, 9, "$CLAYER", 8, "0",
                         9, "$LIMMIN", 10, 0.0, 20, 0.0, 9, "$LIMMAX", 10, 420.0, 20, 297.0, 9, "$TILEMODE", 70, 1, 9, "$PSTYLEMODE", 290, 1, 0, "ENDSEC"))
        oText.Append(Dxf(0, "SECTION", 2, "TABLES", 0, "TABLE", 2, "LAYER", 5, "2", 100, "AcDbSymbolTable", 70, 1,
                         0, "LAYER", 5, "10", 330, "2", 100, "AcDbSymbolTableRecord", 100, "AcDbLayerTableRecord", 2, "0", 70, 0, 62, 7, 6, "Continuous", 0, "ENDTAB",
                         0, "TABLE", 2, "BLOCK_RECORD", 5, "1", 100, "AcDbSymbolTable", 70, 3))
        For i As Integer = 0 To 2
            oText.Append(Dxf(0, "BLOCK_RECORD", 5, asRecord(i), 330, "1", 100, "AcDbSymbolTableRecord", 100, "AcDbBlockTableRecord", 2, asSpace(i), 70, 0))
        Next
        oText.Append(Dxf(0, "ENDTAB", 0, "ENDSEC", 0, "SECTION", 2, "BLOCKS"))
        For i As Integer = 0 To 2
            oText.Append(Dxf(0, "BLOCK", 5, NewHandle(), 330, asRecord(i), 100, "AcDbEntity", 8, "0", 100, "AcDbBlockBegin", 2, asSpace(i), 70, 0, 10, 0.0, 20, 0.0, 30, 0.0, 3, asSpace(i)))
            If i = 2 Then oText.Append(Paper(sLayout2))
            oText.Append(Dxf(0, "ENDBLK", 5, NewHandle(), 330, asRecord(i), 100, "AcDbEntity", 8, "0", 100, "AcDbBlockEnd"))
        Next
        oText.Append(sBlocks).Append(Dxf(0, "ENDSEC", 0, "SECTION", 2, "ENTITIES")).Append(sModel).Append(Paper(sLayout1))
        oText.Append(Dxf(0, "ENDSEC", 0, "SECTION", 2, "OBJECTS"))
        For i As Integer = 0 To 2
            oText.Append(Dxf(0, "LAYOUT", 5, NewHandle(), 100, "AcDbPlotSettings", 1, "", 2, "None", 4, "", 6, "", 46, 0.0, 47, 0.0, 48, 0.0, 49, 0.0, 140, 0.0, 141, 0.0, 142, 1.0, 143, 1.0,
                             70, If(i = 0, 1040, 16), 72, 1, 73, 0, 74, If(i = 0, 0, 5), 7, "", 75, If(i = 0, 0, 16),
                             100, "AcDbLayout", 1, If(i = 0, "Model", "Layout" & i), 70, 1, 71, i, 10, 0.0, 20, 0.0, 11, 420.0, 21, 297.0, 330, asRecord(i)))
        Next
        oText.Append(Dxf(0, "ENDSEC", 0, "EOF"))
        Dim sFile As String = Path.Combine(Folder, sName)
        File.WriteAllText(sFile, oText.ToString())
        Return sFile
    End Function

    ' The entities marked as paper space (group 67 = 1).
    Private Shared Function Paper(sEntities As String) As String
        Return sEntities.Replace(vbLf & "100" & vbLf & "AcDbEntity" & vbLf, vbLf & "100" & vbLf & "AcDbEntity" & vbLf & "67" & vbLf & "1" & vbLf)
    End Function

    ''' <summary>
    ''' Starts a session with the drawings open (the first active), registered as the running one,
    ''' and gives it to oAcad as GetAutoCAD does: through the program's GetObject.
    ''' </summary>
    Public Sub Start(oAcad As ClsAcadLateBind, ParamArray asDrawings() As String)
        AppDomain.CurrentDomain.SetData("ROT:" & sProgId.ToLowerInvariant(), Nothing)
        Dim oNew As Object = CreateObject(sProgId)
        For Each sDrawing As String In asDrawings
            oNew.Documents.Open(sDrawing, False)
        Next
        If asDrawings.Length > 0 Then oNew.Documents.Item(0).Close(False) : oNew.Documents.Item(0).Activate()
        App = RunningObjectTable.GetObject(, sProgId)
        App.Visible = True
        oAcad.oAcadApp = App
        oAcad.SetOrAddActiveDoc()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If App IsNot Nothing Then App.Quit()
        Directory.Delete(Folder, True)
    End Sub
End Class
