' Stand-in for AutoCAD's block definitions (AcadBlock, also model and paper space) and entities
' (AcadEntity, AcadBlockReference, IAcadExternalReference), each over its DXF groups.
Public Class AcadBlock
    Implements IEnumerable, INamed
    Friend Doc As AcadDocument
    Friend Begin As DxfItem
    Friend EndItem As DxfItem
    Friend Record As DxfItem
    Friend ReadOnly Entities As New List(Of AcadEntity)

    Friend Sub New(oDoc As AcadDocument, oBegin As DxfItem, oRecord As DxfItem)
        Doc = oDoc
        Begin = oBegin
        Record = oRecord
        If Begin.Find(5) < 0 Then Begin.Codes.Insert(1, 5) : Begin.Values.Insert(1, Doc.NewHandle())
    End Sub

    ' A new empty block, with its entry in the block record table when the drawing has that table.
    Friend Shared Function Create(oDoc As AcadDocument, sName As String) As AcadBlock
        Dim oTables As List(Of DxfItem) = oDoc.Section("TABLES")
        Dim iAt As Integer = oTables.FindIndex(Function(o) o.Type = "TABLE" AndAlso o.GetS(2).Trim() = "BLOCK_RECORD")
        Dim sRecord As String = oDoc.NewHandle()
        Dim oRecord As DxfItem = Nothing
        If iAt >= 0 Then
            oRecord = New DxfItem(0, "BLOCK_RECORD", 5, sRecord, 330, oTables(iAt).GetS(5), 100, "AcDbSymbolTableRecord", 100, "AcDbBlockTableRecord", 2, sName, 70, 0, 280, 1, 281, 0)
            oTables.Insert(oTables.FindIndex(iAt, Function(o) o.Type = "ENDTAB"), oRecord)
        End If
        Dim oBlock As New AcadBlock(oDoc, New DxfItem(0, "BLOCK", 5, oDoc.NewHandle(), 330, sRecord, 100, "AcDbEntity", 8, "0", 100, "AcDbBlockBegin", 2, sName, 70, 0, 10, 0.0, 20, 0.0, 30, 0.0, 3, sName, 1, ""), oRecord)
        oBlock.EndItem = New DxfItem(0, "ENDBLK", 5, oDoc.NewHandle(), 330, sRecord, 100, "AcDbEntity", 8, "0", 100, "AcDbBlockEnd")
        oDoc.Blocks.List.Add(oBlock)
        Return oBlock
    End Function

    Private ReadOnly Property Key As String Implements INamed.Key
        Get
            Return Name
        End Get
    End Property

    ' Renaming renames the references too, as they point at the definition.
    Public Property Name As String
        Get
            Return Begin.GetS(2).Trim()
        End Get
        Set(value As String)
            Dim sOld As String = Name
            If Not String.Equals(sOld, value, StringComparison.OrdinalIgnoreCase) AndAlso Doc.FindBlock(value) IsNot Nothing Then Throw New ArgumentException("Duplicate record name")
            Begin.SetV(2, value)
            If Begin.Find(3) >= 0 Then Begin.SetV(3, value)
            If Record IsNot Nothing Then Record.SetV(2, value)
            For Each oEntity As AcadEntity In Doc.AllEntities()
                If oEntity.Item.Type = "INSERT" AndAlso oEntity.Item.GetS(2).Trim() = sOld Then oEntity.Item.SetV(2, value)
            Next
        End Set
    End Property

    Public ReadOnly Property Count As Integer
        Get
            Return Entities.Count
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return Entities.ToArray().GetEnumerator()
    End Function

    Public ReadOnly Property IsXRef As Boolean
        Get
            Return (Begin.GetI(70, 0) And 4) <> 0
        End Get
    End Property

    Public ReadOnly Property IsLayout As Boolean
        Get
            Return Name.ToUpperInvariant().StartsWith("*MODEL_SPACE") OrElse Name.ToUpperInvariant().StartsWith("*PAPER_SPACE")
        End Get
    End Property

    Public ReadOnly Property Units As Integer
        Get
            Return If(Record Is Nothing, 0, Record.GetI(70, 0))
        End Get
    End Property

    Public ReadOnly Property Explodable As Boolean
        Get
            Return Record Is Nothing OrElse Record.GetI(280, 1) <> 0
        End Get
    End Property

    ' The file of an external reference.
    Public Property Path As String
        Get
            Return Begin.GetS(1)
        End Get
        Set(value As String)
            Begin.SetV(1, value)
        End Set
    End Property

    Public ReadOnly Property Handle As String
        Get
            Return If(Record, Begin).GetS(5).Trim()
        End Get
    End Property

    Public ReadOnly Property ObjectID As Long
        Get
            Return Convert.ToInt64(Handle, 16)
        End Get
    End Property

    Public ReadOnly Property Layout As AcadLayout
        Get
            Return Doc.Layouts.List.Cast(Of AcadLayout).FirstOrDefault(Function(o) o.Block Is Me)
        End Get
    End Property

    ' Throws for a layout's block and for a block that is inserted.
    Public Sub Delete()
        If IsLayout OrElse Doc.AllEntities().Any(Function(o) o.Item.Type = "INSERT" AndAlso String.Equals(o.Item.GetS(2).Trim(), Name, StringComparison.OrdinalIgnoreCase)) Then
            Throw New InvalidOperationException("Object is referenced")
        End If
        Doc.Blocks.List.Remove(Me)
        If Record IsNot Nothing Then Doc.Section("TABLES").Remove(Record)
    End Sub

    ' Union of the entities' boxes (attribute definitions left out for a block that is inserted).
    Friend Function Extents(bInserted As Boolean, Optional iDepth As Integer = 0) As Double()
        Dim adBox() As Double = Nothing
        For Each oEntity As AcadEntity In Entities
            If bInserted AndAlso oEntity.Item.Type = "ATTDEF" AndAlso (oEntity.Item.GetI(70, 0) And 2) = 0 Then Continue For
            adBox = Geo.Union(adBox, oEntity.Extents(iDepth))
        Next
        Return adBox
    End Function

    Friend Function NewItem(sType As String, sSubclass As String, ParamArray aoPairs() As Object) As DxfItem
        Dim oItem As New DxfItem(0, sType, 5, Doc.NewHandle(), 330, Handle, 100, "AcDbEntity")
        If IsLayout AndAlso Me IsNot Doc.ModelSpace Then oItem.Add(67, 1)
        oItem.Add(8, Doc.CurrentLayer())
        oItem.Add(100, sSubclass)
        For i As Integer = 0 To aoPairs.Length - 2 Step 2
            oItem.Add(CInt(aoPairs(i)), aoPairs(i + 1))
        Next
        Return oItem
    End Function

    ' Inserts a block, with an attribute for each attribute definition that is not constant.
    Public Function InsertBlock(InsertionPoint As Object, Name As String, Xscale As Double, Yscale As Double, ZScale As Double, Rotation As Double, Optional Password As Object = Nothing) As AcadBlockReference
        Dim oDef As AcadBlock = DirectCast(Doc.Blocks(Name), AcadBlock)
        Dim adAt() As Double = Geo.Point(InsertionPoint)
        Dim oItem As DxfItem = NewItem("INSERT", "AcDbBlockReference", 2, oDef.Name, 10, adAt(0), 20, adAt(1), 30, adAt(2), 41, Xscale, 42, Yscale, 43, ZScale, 50, Rotation * 180 / Math.PI)
        Dim oRef As AcadBlockReference = DirectCast(Doc.NewEntity(oItem, Me), AcadBlockReference)
        For Each oDefinition As AcadEntity In oDef.Entities
            If oDefinition.Item.Type <> "ATTDEF" OrElse (oDefinition.Item.GetI(70, 0) And 2) <> 0 Then Continue For
            Dim adPoint() As Double = oRef.Transform(oDefinition.Item.Point(10))
            Dim oAttribute As DxfItem = NewItem("ATTRIB", "AcDbText", 10, adPoint(0), 20, adPoint(1), 30, adPoint(2), 40, oDefinition.Item.GetD(40, 1) * Yscale, 1, oDefinition.Item.GetS(1),
                                                  50, oDefinition.Item.GetD(50, 0) + Rotation * 180 / Math.PI, 100, "AcDbAttribute", 2, oDefinition.Item.GetS(2), 70, oDefinition.Item.GetI(70, 0))
            oAttribute.SetV(330, oRef.Handle)
            oAttribute.SetV(8, oDefinition.Layer)
            oRef.Subs.Add(New AcadEntity(Doc, oRef, oAttribute))
        Next
        If oRef.Subs.Count > 0 Then
            oItem.SetV(66, 1, "AcDbBlockReference")
            Dim oEnd As DxfItem = NewItem("SEQEND", "AcDbEntity")
            oEnd.SetV(330, oRef.Handle)
            oRef.Subs.Add(New AcadEntity(Doc, oRef, oEnd))
        End If
        Entities.Add(oRef)
        Return oRef
    End Function

    Public Function AddText(TextString As String, InsertionPoint As Object, Height As Double) As AcadEntity
        Dim adAt() As Double = Geo.Point(InsertionPoint)
        Dim oText As AcadEntity = Doc.NewEntity(NewItem("TEXT", "AcDbText", 10, adAt(0), 20, adAt(1), 30, adAt(2), 40, Height, 1, TextString, 100, "AcDbText"), Me)
        Entities.Add(oText)
        Return oText
    End Function

    Public Function AddLightWeightPolyline(VerticesList As Object) As AcadEntity
        Dim adXY() As Double = DirectCast(VerticesList, Array).Cast(Of Object).Select(Function(o) CDbl(o)).ToArray()
        Dim aoPairs As New List(Of Object) From {90, adXY.Length \ 2, 70, 0}
        For i As Integer = 0 To adXY.Length - 2 Step 2
            aoPairs.AddRange({10, adXY(i), 20, adXY(i + 1)})
        Next
        Dim oLine As AcadEntity = Doc.NewEntity(NewItem("LWPOLYLINE", "AcDbPolyline", aoPairs.ToArray()), Me)
        Entities.Add(oLine)
        Return oLine
    End Function

    ' A copy of this definition in another drawing, with the blocks it inserts and its layers;
    ' a block of the same name there is kept instead.
    Friend Function CopyTo(oTarget As AcadDocument) As AcadBlock
        Dim oCopy As AcadBlock = oTarget.FindBlock(Name)
        If oCopy IsNot Nothing Then Return oCopy
        oCopy = Create(oTarget, Name)
        Dim sRecord As String = oCopy.Begin.GetS(330)
        oCopy.Begin = Begin.Clone()
        oCopy.Begin.SetV(5, oTarget.NewHandle())
        oCopy.Begin.SetV(330, sRecord)
        If oCopy.Record IsNot Nothing AndAlso Record IsNot Nothing Then
            oCopy.Record.SetV(70, Units)
            oCopy.Record.SetV(280, If(Explodable, 1, 0))
        End If
        For Each oEntity As AcadEntity In Entities
            If oEntity.Item.Type = "INSERT" Then Doc.FindBlock(oEntity.Item.GetS(2).Trim())?.CopyTo(oTarget)
            Dim oItems As New List(Of DxfItem)
            oEntity.WriteTo(oItems)
            Dim oClones As List(Of DxfItem) = oItems.Select(Function(o) o.Clone()).ToList()
            Dim sOwner As String = oTarget.NewHandle()
            For Each oClone As DxfItem In oClones
                oClone.SetV(5, If(oClone Is oClones(0), sOwner, oTarget.NewHandle()))
                oClone.SetV(330, If(oClone Is oClones(0), oCopy.Handle, sOwner))
                oTarget.AddLayer(oClone.GetS(8, "0").Trim())
            Next
            oCopy.Entities.AddRange(oTarget.Wrap(oClones, oCopy))
        Next
        Return oCopy
    End Function
End Class

Public Class AcadEntity
    Friend Doc As AcadDocument
    Friend Owner As Object
    Friend Item As DxfItem
    Friend ReadOnly Subs As New List(Of AcadEntity)

    Friend Sub New(oDoc As AcadDocument, oOwner As Object, oItem As DxfItem)
        Doc = oDoc
        Owner = oOwner
        Item = oItem
        If Item.Find(5) < 0 Then Item.Codes.Insert(1, 5) : Item.Values.Insert(1, Doc.NewHandle())
    End Sub

    Friend Sub WriteTo(oList As List(Of DxfItem))
        oList.Add(Item)
        For Each oSub As AcadEntity In Subs
            oList.Add(oSub.Item)
        Next
    End Sub

    ' The class of the entity: its last subclass marker, or one named after its type.
    Public ReadOnly Property ObjectName As String
        Get
            Dim sName As String = Nothing
            For i As Integer = 0 To Item.Codes.Count - 1
                If Item.Codes(i) = 1001 Then Exit For
                If Item.Codes(i) = 100 AndAlso Item.Values(i).Trim() <> "AcDbEntity" Then sName = Item.Values(i).Trim()
            Next
            If sName IsNot Nothing Then Return sName
            Select Case Item.Type
                Case "INSERT" : Return "AcDbBlockReference"
                Case "ATTRIB" : Return "AcDbAttribute"
                Case "ATTDEF" : Return "AcDbAttributeDefinition"
                Case "MTEXT" : Return "AcDbMText"
                Case "LWPOLYLINE" : Return "AcDbPolyline"
            End Select
            Return "AcDb" & Item.Type.Substring(0, 1) & Item.Type.Substring(1).ToLowerInvariant()
        End Get
    End Property

    Public ReadOnly Property Handle As String
        Get
            Return Item.GetS(5).Trim()
        End Get
    End Property

    Public ReadOnly Property ObjectID As Long
        Get
            Return Convert.ToInt64(Handle, 16)
        End Get
    End Property

    Public ReadOnly Property OwnerID As Long
        Get
            Return If(TypeOf Owner Is AcadBlock, DirectCast(Owner, AcadBlock).ObjectID, DirectCast(Owner, AcadEntity).ObjectID)
        End Get
    End Property

    Public Property Layer As String
        Get
            Return Item.GetS(8, "0").Trim()
        End Get
        Set(value As String)
            Item.SetV(8, value, "AcDbEntity")
        End Set
    End Property

    Public Property Linetype As String
        Get
            Return Item.GetS(6, "ByLayer").Trim()
        End Get
        Set(value As String)
            Item.SetV(6, value, "AcDbEntity")
        End Set
    End Property

    Public Property LinetypeScale As Double
        Get
            Return Item.GetD(48, 1.0)
        End Get
        Set(value As Double)
            Item.SetV(48, value, "AcDbEntity")
        End Set
    End Property

    Public Property Lineweight As Integer
        Get
            Return Item.GetI(370, -1)
        End Get
        Set(value As Integer)
            Item.SetV(370, value, "AcDbEntity")
        End Set
    End Property

    ' ByColor in a drawing of color-dependent plot styles; else by group 380, or the name the
    ' plot style dictionary gives the handle in group 390.
    Public ReadOnly Property PlotStyleName As String
        Get
            If CInt(Dxf.Num(Doc.HeaderValue("PSTYLEMODE", "1"))) = 1 Then Return "ByColor"
            Select Case Item.GetI(380, 0)
                Case 1 : Return "ByBlock"
                Case 2 : Return "Normal"
                Case 3
                    Dim sHandle As String = Item.GetS(390).Trim()
                    For Each oDictionary As DxfItem In Doc.Section("OBJECTS").Where(Function(o) o.Type = "DICTIONARY")
                        For i As Integer = 1 To oDictionary.Codes.Count - 1
                            If oDictionary.Codes(i) = 350 AndAlso oDictionary.Values(i).Trim() = sHandle AndAlso oDictionary.Codes(i - 1) = 3 Then Return oDictionary.Values(i - 1)
                        Next
                    Next
            End Select
            Return "ByLayer"
        End Get
    End Property

    Public ReadOnly Property Visible As Boolean
        Get
            Return Item.GetI(60, 0) = 0
        End Get
    End Property

    Public ReadOnly Property color As Integer
        Get
            Return Item.GetI(62, 256)
        End Get
    End Property

    ' Group 1; for MTEXT the groups 3 before it too.
    Public Property TextString As String
        Get
            If Item.Type <> "MTEXT" Then Return Item.GetS(1)
            Dim sText As String = ""
            For i As Integer = 0 To Item.Codes.Count - 1
                If Item.Codes(i) = 1001 Then Exit For
                If Item.Codes(i) = 3 Then sText &= Item.Values(i)
            Next
            Return sText & Item.GetS(1)
        End Get
        Set(value As String)
            If Item.Type = "MTEXT" Then
                Dim i As Integer = Item.Find(3)
                Do While i >= 0
                    Item.Codes.RemoveAt(i) : Item.Values.RemoveAt(i)
                    i = Item.Find(3)
                Loop
            End If
            Item.SetV(1, value)
        End Set
    End Property

    ' Redraws the entity in AutoCAD; here its changes are in the drawing already.
    Public Sub Update()
    End Sub

    Public ReadOnly Property TagString As String
        Get
            Return Item.GetS(2).Trim()
        End Get
    End Property

    Public Overridable Property Rotation As Double
        Get
            Return Item.GetD(50, 0) * Math.PI / 180
        End Get
        Set(value As Double)
            Item.SetV(50, value * 180 / Math.PI)
        End Set
    End Property

    Public Property Closed As Boolean
        Get
            Return (Item.GetI(70, 0) And 1) <> 0
        End Get
        Set(value As Boolean)
            Item.SetV(70, (Item.GetI(70, 0) And Not 1) Or If(value, 1, 0))
        End Set
    End Property

    Public Sub GetBoundingBox(ByRef MinPoint As Object, ByRef MaxPoint As Object)
        Dim adBox() As Double = Extents(0)
        If adBox Is Nothing Then Throw New InvalidOperationException("The object has no extents")
        MinPoint = New Double() {adBox(0), adBox(1), adBox(2)}
        MaxPoint = New Double() {adBox(3), adBox(4), adBox(5)}
    End Sub

    Public Sub Move(FromPoint As Object, ToPoint As Object)
        Dim adFrom() As Double = Geo.Point(FromPoint), adTo() As Double = Geo.Point(ToPoint)
        For Each oEntity As AcadEntity In {Me}.Concat(Subs)
            For Each aiAt() As Integer In oEntity.PointGroups()
                For k As Integer = 0 To 2
                    If aiAt(k) >= 0 Then oEntity.Item.Values(aiAt(k)) = Dxf.Str(Dxf.Num(oEntity.Item.Values(aiAt(k))) + adTo(k) - adFrom(k))
                Next
            Next
        Next
    End Sub

    Public Sub Delete()
        If TypeOf Owner Is AcadBlock Then DirectCast(Owner, AcadBlock).Entities.Remove(Me) Else DirectCast(Owner, AcadEntity).Subs.Remove(Me)
    End Sub

    ' The extended data of one application (all of it for ""): XDataType gets the group codes, XDataValue
    ' the values, a point (1010 to 1013) as one array. Both are left as they are when there is none.
    Public Sub GetXData(AppName As String, ByRef XDataType As Object, ByRef XDataValue As Object)
        Dim aiTypes As New List(Of Short), aoValues As New List(Of Object)
        Dim bApp As Boolean = False
        For i As Integer = Item.Codes.IndexOf(1001) To Item.Codes.Count - 1
            If i < 0 Then Exit For
            Dim iCode As Integer = Item.Codes(i), sValue As String = Item.Values(i)
            If iCode = 1001 Then bApp = AppName = "" OrElse String.Equals(sValue.Trim(), AppName, StringComparison.OrdinalIgnoreCase)
            If Not bApp OrElse (iCode >= 1020 AndAlso iCode <= 1033) Then Continue For
            aiTypes.Add(CShort(iCode))
            If iCode >= 1010 AndAlso iCode <= 1013 Then
                aoValues.Add(New Double() {Dxf.Num(sValue), Item.GetD(iCode + 10, 0), 0.0})
                If i + 1 < Item.Codes.Count AndAlso Item.Codes(i + 1) = iCode + 10 Then DirectCast(aoValues.Last(), Double())(1) = Dxf.Num(Item.Values(i + 1))
                If i + 2 < Item.Codes.Count AndAlso Item.Codes(i + 2) = iCode + 20 Then DirectCast(aoValues.Last(), Double())(2) = Dxf.Num(Item.Values(i + 2))
            ElseIf iCode >= 1040 AndAlso iCode <= 1042 Then
                aoValues.Add(Dxf.Num(sValue))
            ElseIf iCode = 1070 Then
                aoValues.Add(CShort(Dxf.Num(sValue)))
            ElseIf iCode = 1071 Then
                aoValues.Add(CInt(Dxf.Num(sValue)))
            Else
                aoValues.Add(sValue)
            End If
        Next
        If aiTypes.Count = 0 Then Return
        XDataType = aiTypes.ToArray()
        XDataValue = aoValues.ToArray()
    End Sub

    ' Indexes of the x, y and z groups of each point (z -1 when absent); MTEXT's and ELLIPSE's
    ' group 11 is a direction, not a point.
    Friend Iterator Function PointGroups() As IEnumerable(Of Integer())
        For i As Integer = 0 To Item.Codes.Count - 2
            Dim iCode As Integer = Item.Codes(i)
            If iCode = 1001 Then Exit For
            If iCode < 10 OrElse iCode > 18 OrElse Item.Codes(i + 1) <> iCode + 10 Then Continue For
            If iCode = 11 AndAlso (Item.Type = "MTEXT" OrElse Item.Type = "ELLIPSE") Then Continue For
            Yield New Integer() {i, i + 1, If(i + 2 < Item.Codes.Count AndAlso Item.Codes(i + 2) = iCode + 20, i + 2, -1)}
        Next
    End Function

    ' The box around what is drawn: text as a row of square characters of its height, circles and
    ' arcs as their circle, anything else through its points. Nothing when it has no points.
    Friend Overridable Function Extents(iDepth As Integer) As Double()
        Dim adBox() As Double = Nothing
        Dim adAt() As Double = Item.Point(10)
        Dim dHeight As Double = Item.GetD(40, 1)
        Select Case Item.Type
            Case "TEXT", "ATTRIB", "ATTDEF"
                Dim dWidth As Double = TextString.Length * dHeight * Item.GetD(41, 1)
                For Each adCorner() As Double In New Double()() {New Double() {0, 0}, New Double() {dWidth, 0}, New Double() {dWidth, dHeight}, New Double() {0, dHeight}}
                    adBox = Geo.Union(adBox, Geo.Rotate(New Double() {adAt(0) + adCorner(0), adAt(1) + adCorner(1), adAt(2)}, adAt, Rotation))
                Next
            Case "MTEXT"
                Dim asLines() As String = TextString.Split({"\P"}, StringSplitOptions.None)
                Dim dWidth As Double = Math.Max(Item.GetD(41, 0), asLines.Max(Function(s) s.Length) * dHeight), dTall As Double = asLines.Length * dHeight
                Dim iAttach As Integer = Item.GetI(71, 1) - 1
                Dim dLeft As Double = adAt(0) - (iAttach Mod 3) * dWidth / 2, dBottom As Double = adAt(1) - dTall + (iAttach \ 3) * dTall / 2
                adBox = Geo.Union(Geo.Union(Nothing, {dLeft, dBottom, adAt(2)}), {dLeft + dWidth, dBottom + dTall, adAt(2)})
            Case "CIRCLE", "ARC"
                Dim dRadius As Double = Item.GetD(40, 0)
                adBox = Geo.Union(Geo.Union(Nothing, {adAt(0) - dRadius, adAt(1) - dRadius, adAt(2)}), {adAt(0) + dRadius, adAt(1) + dRadius, adAt(2)})
            Case Else
                For Each aiAt() As Integer In PointGroups()
                    adBox = Geo.Union(adBox, {Dxf.Num(Item.Values(aiAt(0))), Dxf.Num(Item.Values(aiAt(1))), If(aiAt(2) < 0, Item.GetD(38, 0), Dxf.Num(Item.Values(aiAt(2))))})
                Next
        End Select
        Return adBox
    End Function

    ' One line of plot or export text for the entity, and one for each of its attributes.
    Friend Function Describe() As String
        Dim sLine As String = ObjectName & " [" & Layer & "]"
        If Item.Type = "INSERT" Then sLine &= " " & Item.GetS(2).Trim() & " at " & String.Join(",", Item.Point(10).Select(Function(d) Dxf.Str(d)))
        If Item.Type = "TEXT" OrElse Item.Type = "MTEXT" OrElse Item.Type = "ATTDEF" Then sLine &= " " & TextString
        For Each oSub As AcadEntity In Subs.Where(Function(o) o.Item.Type = "ATTRIB")
            sLine &= vbLf & "  " & oSub.TagString & "=" & oSub.TextString
        Next
        Return sLine & vbLf
    End Function
End Class

Public Class AcadBlockReference
    Inherits AcadEntity

    Friend Sub New(oDoc As AcadDocument, oOwner As Object, oItem As DxfItem)
        MyBase.New(oDoc, oOwner, oItem)
    End Sub

    Private ReadOnly Property Definition As AcadBlock
        Get
            Return Doc.FindBlock(Name)
        End Get
    End Property

    Public ReadOnly Property Name As String
        Get
            Return Item.GetS(2).Trim()
        End Get
    End Property

    ' No dynamic blocks: the name of the definition is the reference's own.
    Public ReadOnly Property EffectiveName As String
        Get
            Return Name
        End Get
    End Property

    Public ReadOnly Property InsertionPoint As Object
        Get
            Return Item.Point(10)
        End Get
    End Property

    Private Shared ReadOnly s_asUnits() As String = {"Unitless", "Inches", "Feet", "Miles", "Millimeters", "Centimeters", "Meters", "Kilometers", "Microinches", "Mils", "Yards", "Angstroms", "Nanometers", "Microns", "Decimeters", "Decameters", "Hectometers", "Gigameters", "Astronomical Units", "Light Years", "Parsecs"}
    Private Shared ReadOnly s_adMeters() As Double = {1, 0.0254, 0.3048, 1609.344, 0.001, 0.01, 1, 1000, 0.0000000254, 0.0000254, 0.9144, 0.0000000001, 0.000000001, 0.000001, 0.1, 10, 100, 1000000000.0, 149597870700.0, 9460730472580800.0, 3.0856775814913672E+16}

    Public ReadOnly Property InsUnits As String
        Get
            Return s_asUnits(If(Definition Is Nothing, 0, Definition.Units))
        End Get
    End Property

    ' Block units to drawing units ($INSUNITS); 1 when either is unitless.
    Public ReadOnly Property InsUnitsFactor As Double
        Get
            Dim iBlock As Integer = If(Definition Is Nothing, 0, Definition.Units), iDrawing As Integer = CInt(Dxf.Num(Doc.HeaderValue("INSUNITS", "0")))
            Return If(iBlock = 0 OrElse iDrawing = 0, 1.0, s_adMeters(iBlock) / s_adMeters(iDrawing))
        End Get
    End Property

    Public Property XScaleFactor As Double
        Get
            Return Item.GetD(41, 1)
        End Get
        Set(value As Double)
            Item.SetV(41, value, "AcDbBlockReference")
        End Set
    End Property

    Public Property YScaleFactor As Double
        Get
            Return Item.GetD(42, 1)
        End Get
        Set(value As Double)
            Item.SetV(42, value, "AcDbBlockReference")
        End Set
    End Property

    Public Property ZScaleFactor As Double
        Get
            Return Item.GetD(43, 1)
        End Get
        Set(value As Double)
            Item.SetV(43, value, "AcDbBlockReference")
        End Set
    End Property

    Public ReadOnly Property XEffectiveScaleFactor As Double
        Get
            Return XScaleFactor
        End Get
    End Property

    Public ReadOnly Property YEffectiveScaleFactor As Double
        Get
            Return YScaleFactor
        End Get
    End Property

    Public ReadOnly Property ZEffectiveScaleFactor As Double
        Get
            Return ZScaleFactor
        End Get
    End Property

    ' Turning the reference turns its attributes about the insertion point.
    Public Overrides Property Rotation As Double
        Get
            Return MyBase.Rotation
        End Get
        Set(value As Double)
            Dim dTurn As Double = value - MyBase.Rotation
            MyBase.Rotation = value
            For Each oAttribute As AcadEntity In Subs.Where(Function(o) o.Item.Type = "ATTRIB")
                For Each aiAt() As Integer In oAttribute.PointGroups()
                    Dim adPoint() As Double = Geo.Rotate({Dxf.Num(oAttribute.Item.Values(aiAt(0))), Dxf.Num(oAttribute.Item.Values(aiAt(1))), 0}, Item.Point(10), dTurn)
                    oAttribute.Item.Values(aiAt(0)) = Dxf.Str(adPoint(0))
                    oAttribute.Item.Values(aiAt(1)) = Dxf.Str(adPoint(1))
                Next
                oAttribute.Rotation += dTurn
            Next
        End Set
    End Property

    Public ReadOnly Property HasAttributes As Boolean
        Get
            Return Subs.Any(Function(o) o.Item.Type = "ATTRIB") OrElse (Definition IsNot Nothing AndAlso Definition.Entities.Any(Function(o) o.Item.Type = "ATTDEF"))
        End Get
    End Property

    Public Function GetAttributes() As Object
        Return Subs.Where(Function(o) o.Item.Type = "ATTRIB").Cast(Of Object).ToArray()
    End Function

    ' The constant attribute definitions of the definition.
    Public Function GetConstantAttributes() As Object
        If Definition Is Nothing Then Return New Object() {}
        Return Definition.Entities.Where(Function(o) o.Item.Type = "ATTDEF" AndAlso (o.Item.GetI(70, 0) And 2) <> 0).Cast(Of Object).ToArray()
    End Function

    Public Function GetDynamicBlockProperties() As Object
        Return New Object() {}
    End Function

    ' A point of the definition where this reference draws it.
    Friend Function Transform(adPoint() As Double) As Double()
        Dim adBase() As Double = If(Definition Is Nothing, {0.0, 0.0, 0.0}, Definition.Begin.Point(10))
        Dim adAt() As Double = Item.Point(10)
        Dim adScaled() As Double = {adAt(0) + (adPoint(0) - adBase(0)) * XScaleFactor, adAt(1) + (adPoint(1) - adBase(1)) * YScaleFactor, adAt(2) + (adPoint(2) - adBase(2)) * ZScaleFactor}
        Return Geo.Rotate(adScaled, adAt, Rotation)
    End Function

    Friend Overrides Function Extents(iDepth As Integer) As Double()
        Dim adBox() As Double = Nothing
        Dim adDefinition() As Double = If(Definition Is Nothing OrElse iDepth > 16, Nothing, Definition.Extents(True, iDepth + 1))
        If adDefinition IsNot Nothing Then
            For i As Integer = 0 To 7
                adBox = Geo.Union(adBox, Transform({adDefinition(If((i And 1) = 0, 0, 3)), adDefinition(If((i And 2) = 0, 1, 4)), adDefinition(If((i And 4) = 0, 2, 5))}))
            Next
        End If
        For Each oAttribute As AcadEntity In Subs.Where(Function(o) o.Item.Type = "ATTRIB")
            adBox = Geo.Union(adBox, oAttribute.Extents(iDepth))
        Next
        Return adBox
    End Function
End Class

' A reference to an external drawing (its definition is an xref block); the program tells it from
' a plain reference by this class name.
Public Class IAcadExternalReference
    Inherits AcadBlockReference

    Friend Sub New(oDoc As AcadDocument, oOwner As Object, oItem As DxfItem)
        MyBase.New(oDoc, oOwner, oItem)
    End Sub

    Public Property Path As String
        Get
            Return Doc.FindBlock(Name).Path
        End Get
        Set(value As String)
            Doc.FindBlock(Name).Path = value
        End Set
    End Property
End Class

Friend Module Geo
    Public Function Point(oPoint As Object) As Double()
        Dim aoPoint() As Object = DirectCast(oPoint, Array).Cast(Of Object).ToArray()
        Return {CDbl(aoPoint(0)), CDbl(aoPoint(1)), If(aoPoint.Length > 2, CDbl(aoPoint(2)), 0.0)}
    End Function

    ' A box (min x, y, z, max x, y, z) grown by a point or another box.
    Public Function Union(adBox() As Double, adMore() As Double) As Double()
        If adMore Is Nothing Then Return adBox
        If adMore.Length = 3 Then adMore = {adMore(0), adMore(1), adMore(2), adMore(0), adMore(1), adMore(2)}
        If adBox Is Nothing Then Return DirectCast(adMore.Clone(), Double())
        Return {Math.Min(adBox(0), adMore(0)), Math.Min(adBox(1), adMore(1)), Math.Min(adBox(2), adMore(2)), Math.Max(adBox(3), adMore(3)), Math.Max(adBox(4), adMore(4)), Math.Max(adBox(5), adMore(5))}
    End Function

    Public Function Rotate(adPoint() As Double, adAbout() As Double, dAngle As Double) As Double()
        Dim dX As Double = adPoint(0) - adAbout(0), dY As Double = adPoint(1) - adAbout(1)
        Return {adAbout(0) + dX * Math.Cos(dAngle) - dY * Math.Sin(dAngle), adAbout(1) + dX * Math.Sin(dAngle) + dY * Math.Cos(dAngle), adPoint(2)}
    End Function
End Module
