' Stand-in for AutoCAD's document (AcadDocument) and, through AxDbDocument, the ObjectDBX document:
' one drawing read from a DXF text file into its sections, blocks, layouts, layers and page setups,
' and written back on Save, SaveAs and Close(True).
Friend Interface INamed
    ReadOnly Property Key As String
End Interface

Public Class AcadCollection
    Implements IEnumerable
    Friend ReadOnly List As New List(Of Object)

    Public ReadOnly Property Count As Integer
        Get
            Return List.Count
        End Get
    End Property

    ' A zero-based index or a name (any case); an absent one throws, as in AutoCAD.
    Default Public ReadOnly Property Item(Index As Object) As Object
        Get
            If TypeOf Index Is String Then
                For Each o As Object In List
                    Dim oNamed As INamed = TryCast(o, INamed)
                    If oNamed IsNot Nothing AndAlso String.Equals(oNamed.Key, CStr(Index), StringComparison.OrdinalIgnoreCase) Then Return o
                Next
                Throw New ArgumentException("Key not found: " & CStr(Index))
            End If
            Return List(CInt(Index))
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return List.ToArray().GetEnumerator()
    End Function
End Class

Public Class AcadDocument
    Friend App As AcadApplication
    Friend Sections As List(Of KeyValuePair(Of String, List(Of DxfItem)))
    Friend Header As DxfItem
    Friend m_sFullName As String = ""
    Private m_sName As String
    Private m_lHandle As Long
    Private m_oActiveLayout As AcadLayout
    Private ReadOnly m_oBlocks As New AcadBlocks
    Private ReadOnly m_oLayouts As New AcadCollection
    Private ReadOnly m_oLayers As New AcadCollection
    Private ReadOnly m_oSelectionSets As New AcadSelectionSets
    Private m_oPlot As AcadPlot

    Friend Sub New(oApp As AcadApplication)
        App = oApp
        m_oBlocks.Doc = Me
        m_oPlot = New AcadPlot With {.Doc = Me}
    End Sub

#Region "Reading and writing"
    ' sFile Nothing: a new drawing from the template acad.dwt, named sName.
    Friend Sub Load(sFile As String, Optional sName As String = Nothing)
        If sFile Is Nothing Then
            Using oTemplate As New IO.StreamReader(GetType(AcadDocument).Assembly.GetManifestResourceStream("acad.dwt"))
                Sections = Dxf.Read(oTemplate.ReadToEnd().Replace(vbCr, "").Split({vbLf}, StringSplitOptions.None), "acad.dwt")
            End Using
            m_sFullName = ""
            m_sName = sName
        Else
            Sections = Dxf.Read(IO.File.ReadAllLines(sFile), sFile)
            m_sFullName = sFile
            m_sName = IO.Path.GetFileName(sFile)
        End If
        For Each oList As AcadCollection In {m_oBlocks, m_oLayouts, m_oLayers, m_oSelectionSets}
            oList.List.Clear()
        Next
        For Each sSection As String In {"HEADER", "TABLES", "BLOCKS", "ENTITIES", "OBJECTS"}
            Section(sSection)
        Next
        If Section("HEADER").Count = 0 Then Section("HEADER").Add(New DxfItem)
        Header = Section("HEADER")(0)
        ' Next free handle: past $HANDSEED and every handle in the file.
        m_lHandle = 1
        For Each oSection In Sections
            For Each oItem As DxfItem In oSection.Value
                For i As Integer = 0 To oItem.Codes.Count - 1
                    If oItem.Codes(i) = 5 OrElse oItem.Codes(i) = 105 OrElse (oItem.Codes(i) = 9 AndAlso oItem.Values(i).Trim() = "$HANDSEED") Then
                        Dim j As Integer = If(oItem.Codes(i) = 9, i + 1, i)
                        Dim lValue As Long
                        If j < oItem.Codes.Count AndAlso Long.TryParse(oItem.Values(j).Trim(), Globalization.NumberStyles.HexNumber, Nothing, lValue) Then m_lHandle = Math.Max(m_lHandle, lValue + 1)
                    End If
                Next
            Next
        Next
        ' Blocks: BLOCK, its entities, ENDBLK. Entities are wrapped once every block is known.
        Dim oBodies As New List(Of List(Of DxfItem))
        For Each oItem As DxfItem In Section("BLOCKS")
            If oItem.Type = "BLOCK" Then
                m_oBlocks.List.Add(New AcadBlock(Me, oItem, Record(oItem.GetS(2).Trim())))
                oBodies.Add(New List(Of DxfItem))
            ElseIf oItem.Type = "ENDBLK" AndAlso oBodies.Count > 0 Then
                DirectCast(m_oBlocks.List(oBodies.Count - 1), AcadBlock).EndItem = oItem
            ElseIf oBodies.Count > 0 Then
                oBodies(oBodies.Count - 1).Add(oItem)
            End If
        Next
        For Each sLayout As String In {"*Model_Space", "*Paper_Space"}
            If FindBlock(sLayout) Is Nothing Then AcadBlock.Create(Me, sLayout) : oBodies.Add(New List(Of DxfItem))
        Next
        For i As Integer = 0 To oBodies.Count - 1
            Dim oBlock As AcadBlock = DirectCast(m_oBlocks.List(i), AcadBlock)
            oBlock.Entities.AddRange(Wrap(oBodies(i), oBlock))
        Next
        ' The entity section: model space, and (group 67 = 1) the paper space of *Paper_Space.
        Dim oModel As AcadBlock = FindBlock("*Model_Space"), oPaper As AcadBlock = FindBlock("*Paper_Space")
        For Each oEntity As AcadEntity In Wrap(Section("ENTITIES"), oModel)
            If oEntity.Item.GetI(67, 0) = 1 Then oEntity.Owner = oPaper : oPaper.Entities.Add(oEntity) Else oModel.Entities.Add(oEntity)
        Next
        Section("BLOCKS").Clear()
        Section("ENTITIES").Clear()
        ' Layers: the table's, and any layer an entity names without an entry (as AutoCAD does).
        For Each oItem As DxfItem In Section("TABLES")
            If oItem.Type = "LAYER" Then m_oLayers.List.Add(New AcadLayer With {.Item = oItem})
        Next
        AddLayer("0")
        For Each oBlock As AcadBlock In m_oBlocks.List
            For Each oEntity As AcadEntity In oBlock.Entities
                AddLayer(oEntity.Layer)
            Next
        Next
        ' Layouts: the LAYOUT objects, each tied to its block by the block record's handle.
        Dim oPaperBlocks As List(Of AcadBlock) = (From o As AcadBlock In m_oBlocks.List Where o.IsLayout AndAlso o.Name.ToUpperInvariant() <> "*MODEL_SPACE").ToList()
        For Each oItem As DxfItem In Section("OBJECTS")
            If oItem.Type = "LAYOUT" Then
                Dim oLayout As New AcadLayout With {.Doc = Me, .Item = oItem}
                Dim sRecord As String = oItem.GetS(330, "", "AcDbLayout").Trim()
                oLayout.m_oBlock = (From o As AcadBlock In m_oBlocks.List Where o.Handle = sRecord).FirstOrDefault()
                If oLayout.m_oBlock Is Nothing Then oLayout.m_oBlock = If(oLayout.Name.ToUpperInvariant() = "MODEL", oModel, oPaperBlocks.FirstOrDefault())
                If oLayout.m_oBlock Is Nothing Then Continue For
                oPaperBlocks.Remove(oLayout.m_oBlock)
                m_oLayouts.List.Add(oLayout)
            End If
        Next
        If Not m_oLayouts.List.Cast(Of AcadLayout).Any(Function(o) o.m_oBlock Is oModel) Then m_oLayouts.List.Add(AcadLayout.Create(Me, "Model", oModel, 0))
        For Each oBlock As AcadBlock In oPaperBlocks
            m_oLayouts.List.Add(AcadLayout.Create(Me, "Layout" & m_oLayouts.Count, oBlock, m_oLayouts.Count))
        Next
        Dim oSorted = m_oLayouts.List.Cast(Of AcadLayout).OrderBy(Function(o) o.Item.GetI(71, 0, "AcDbLayout")).ToList()
        m_oLayouts.List.Clear()
        m_oLayouts.List.AddRange(oSorted)
        m_oActiveLayout = If(HeaderInt("TILEMODE", 1) = 0, PaperLayout(), oModel.Layout)
    End Sub

    Private Function Record(sName As String) As DxfItem
        For Each oItem As DxfItem In Section("TABLES")
            If oItem.Type = "BLOCK_RECORD" AndAlso String.Equals(oItem.GetS(2).Trim(), sName, StringComparison.OrdinalIgnoreCase) Then Return oItem
        Next
        Return Nothing
    End Function

    Friend Sub Save(sFile As String)
        Dim oBlocks As List(Of DxfItem) = Section("BLOCKS"), oEntities As List(Of DxfItem) = Section("ENTITIES")
        oBlocks.Clear()
        oEntities.Clear()
        For Each oBlock As AcadBlock In m_oBlocks.List
            If oBlock.EndItem Is Nothing Then oBlock.EndItem = New DxfItem(0, "ENDBLK", 5, NewHandle(), 100, "AcDbEntity", 8, "0", 100, "AcDbBlockEnd")
            oBlocks.Add(oBlock.Begin)
            Dim sName As String = oBlock.Name.ToUpperInvariant()
            For Each oEntity As AcadEntity In oBlock.Entities
                oEntity.WriteTo(If(sName = "*MODEL_SPACE" OrElse sName = "*PAPER_SPACE", oEntities, oBlocks))
            Next
            oBlocks.Add(oBlock.EndItem)
        Next
        If HeaderIndex("TILEMODE") >= 0 Then SetVariable("TILEMODE", If(ActiveSpace = 1, 1, 0))
        If HeaderIndex("HANDSEED") >= 0 Then Header.Values(HeaderIndex("HANDSEED") + 1) = m_lHandle.ToString("X")
        Dxf.Write(sFile, Sections)
        oBlocks.Clear()
        oEntities.Clear()
    End Sub

    ' The section of that name, added in its place when the file has none.
    Friend Function Section(sName As String) As List(Of DxfItem)
        Dim asOrder() As String = {"HEADER", "CLASSES", "TABLES", "BLOCKS", "ENTITIES", "OBJECTS"}
        Dim iAt As Integer = Sections.Count
        For i As Integer = Sections.Count - 1 To 0 Step -1
            If Sections(i).Key = sName Then Return Sections(i).Value
            If Array.IndexOf(asOrder, Sections(i).Key) > Array.IndexOf(asOrder, sName) Then iAt = i
        Next
        Sections.Insert(iAt, New KeyValuePair(Of String, List(Of DxfItem))(sName, New List(Of DxfItem)))
        Return Sections(iAt).Value
    End Function

    Friend Function NewHandle() As String
        m_lHandle += 1
        Return (m_lHandle - 1).ToString("X")
    End Function

    ' Entities of a block or section: ATTRIB, VERTEX and SEQEND belong to the entity before them.
    Friend Function Wrap(oItems As IEnumerable(Of DxfItem), oOwner As AcadBlock) As List(Of AcadEntity)
        Dim oList As New List(Of AcadEntity)
        Dim oLast As AcadEntity = Nothing
        For Each oItem As DxfItem In oItems
            If oLast IsNot Nothing AndAlso (oItem.Type = "ATTRIB" OrElse oItem.Type = "VERTEX" OrElse oItem.Type = "SEQEND") Then
                oLast.Subs.Add(New AcadEntity(Me, oLast, oItem))
            Else
                oLast = NewEntity(oItem, oOwner)
                oList.Add(oLast)
            End If
        Next
        Return oList
    End Function

    Friend Function NewEntity(oItem As DxfItem, oOwner As Object) As AcadEntity
        If oItem.Type = "INSERT" Then
            Dim oBlock As AcadBlock = FindBlock(oItem.GetS(2).Trim())
            If oBlock IsNot Nothing AndAlso oBlock.IsXRef Then Return New IAcadExternalReference(Me, oOwner, oItem)
            Return New AcadBlockReference(Me, oOwner, oItem)
        End If
        Return New AcadEntity(Me, oOwner, oItem)
    End Function

    Friend Function FindBlock(sName As String) As AcadBlock
        Return m_oBlocks.List.Cast(Of AcadBlock).FirstOrDefault(Function(o) String.Equals(o.Name, sName, StringComparison.OrdinalIgnoreCase))
    End Function

    ' The layer table entry, added (with the table when the file has none) for a layer not listed.
    Friend Sub AddLayer(sName As String)
        If m_oLayers.List.Cast(Of AcadLayer).Any(Function(o) String.Equals(o.Name, sName, StringComparison.OrdinalIgnoreCase)) Then Return
        Dim oTables As List(Of DxfItem) = Section("TABLES")
        Dim iAt As Integer = oTables.FindIndex(Function(o) o.Type = "TABLE" AndAlso o.GetS(2).Trim() = "LAYER")
        If iAt < 0 Then
            oTables.Add(New DxfItem(0, "TABLE", 2, "LAYER", 5, NewHandle(), 100, "AcDbSymbolTable", 70, 0))
            oTables.Add(New DxfItem(0, "ENDTAB"))
            iAt = oTables.Count - 2
        End If
        Dim iEnd As Integer = oTables.FindIndex(iAt, Function(o) o.Type = "ENDTAB")
        Dim oLayer As New DxfItem(0, "LAYER", 5, NewHandle(), 330, oTables(iAt).GetS(5), 100, "AcDbSymbolTableRecord", 100, "AcDbLayerTableRecord", 2, sName, 70, 0, 62, 7, 6, "Continuous")
        oTables.Insert(iEnd, oLayer)
        m_oLayers.List.Add(New AcadLayer With {.Item = oLayer})
    End Sub

    Friend Function PaperLayout() As AcadLayout
        Return If(m_oLayouts.List.Cast(Of AcadLayout).FirstOrDefault(Function(o) o.Block Is FindBlock("*Paper_Space")),
                  m_oLayouts.List.Cast(Of AcadLayout).FirstOrDefault(Function(o) Not o.Block.Name.Equals("*Model_Space", StringComparison.OrdinalIgnoreCase)))
    End Function

    Friend Iterator Function AllEntities() As IEnumerable(Of AcadEntity)
        For Each oBlock As AcadBlock In m_oBlocks.List
            For Each oEntity As AcadEntity In oBlock.Entities
                Yield oEntity
                For Each oSub As AcadEntity In oEntity.Subs
                    Yield oSub
                Next
            Next
        Next
    End Function
#End Region

#Region "Document"
    Public ReadOnly Property Name As String
        Get
            Return m_sName
        End Get
    End Property

    ' The folder of the drawing; a drawing never saved is in the session's current folder.
    Public ReadOnly Property Path As String
        Get
            Return If(m_sFullName = "", Environment.CurrentDirectory, IO.Path.GetDirectoryName(m_sFullName))
        End Get
    End Property

    ' Empty for a drawing never saved, as in AutoCAD.
    Public ReadOnly Property FullName As String
        Get
            Return m_sFullName
        End Get
    End Property

    Public Sub Activate()
        App.m_oActiveDocument = Me
    End Sub

    ' Closes the drawing, first writing it to FileName (a name without folder: in its own folder)
    ' or to its own file when SaveChanges.
    Public Sub Close(Optional SaveChanges As Boolean = True, Optional FileName As String = "")
        If SaveChanges Then
            If FileName = "" Then FileName = If(m_sFullName = "", IO.Path.Combine(Path, m_sName), m_sFullName)
            If IO.Path.GetFileName(FileName) = FileName Then FileName = IO.Path.Combine(Path, FileName)
            SaveAs(FileName)
        End If
        App.Documents.List.Remove(Me)
        If App.m_oActiveDocument Is Me Then App.m_oActiveDocument = TryCast(App.Documents.List.LastOrDefault(), AcadDocument)
    End Sub

    Public Sub SaveAs(FullFileName As String, Optional SaveAsType As Object = Nothing)
        Dim sFile As String = Dxf.LocalPath(FullFileName)
        Save(sFile)
        m_sFullName = sFile
        m_sName = IO.Path.GetFileName(sFile)
    End Sub

    Public Sub Regen(WhichViewports As Integer)
    End Sub

    ' 1 model space (the Model layout is active), 0 paper space.
    Public Property ActiveSpace As Integer
        Get
            Return If(m_oActiveLayout Is ModelSpace.Layout, 1, 0)
        End Get
        Set(value As Integer)
            If value = 1 Then m_oActiveLayout = ModelSpace.Layout Else If ActiveSpace = 1 Then m_oActiveLayout = PaperLayout()
        End Set
    End Property

    ' True only while a paper space viewport is entered, which never happens without a user.
    Public ReadOnly Property MSpace As Boolean
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property ActiveLayout As AcadLayout
        Get
            Return m_oActiveLayout
        End Get
    End Property

    Public ReadOnly Property Layouts As AcadCollection
        Get
            Return m_oLayouts
        End Get
    End Property

    Public ReadOnly Property Blocks As AcadBlocks
        Get
            Return m_oBlocks
        End Get
    End Property

    Public ReadOnly Property Layers As AcadCollection
        Get
            Return m_oLayers
        End Get
    End Property

    Public ReadOnly Property Groups As AcadCollection
        Get
            Dim oGroups As New AcadCollection
            oGroups.List.AddRange(Section("OBJECTS").Where(Function(o) o.Type = "GROUP"))
            Return oGroups
        End Get
    End Property

    Public ReadOnly Property ModelSpace As AcadBlock
        Get
            Return FindBlock("*Model_Space")
        End Get
    End Property

    ' The block of the active paper space layout (of the last one, *Paper_Space, in model space).
    Public ReadOnly Property PaperSpace As AcadBlock
        Get
            Return If(ActiveSpace = 0, m_oActiveLayout.Block, FindBlock("*Paper_Space"))
        End Get
    End Property

    Public ReadOnly Property Plot As AcadPlot
        Get
            Return m_oPlot
        End Get
    End Property

    ' The named page setups (PLOTSETTINGS objects).
    Public ReadOnly Property PlotConfigurations As AcadCollection
        Get
            Dim oConfigs As New AcadCollection
            For Each oItem As DxfItem In Section("OBJECTS")
                If oItem.Type = "PLOTSETTINGS" Then oConfigs.List.Add(New AcadLayout With {.Doc = Me, .Item = oItem})
            Next
            Return oConfigs
        End Get
    End Property

    Public ReadOnly Property SelectionSets As AcadSelectionSets
        Get
            m_oSelectionSets.Doc = Me
            Return m_oSelectionSets
        End Get
    End Property

    Public Function ObjectIdToObject(ObjectID As Long) As Object
        For Each oBlock As AcadBlock In m_oBlocks.List
            If oBlock.ObjectID = ObjectID Then Return oBlock
        Next
        For Each oEntity As AcadEntity In AllEntities()
            If oEntity.ObjectID = ObjectID Then Return oEntity
        Next
        Throw New ArgumentException("Invalid object id")
    End Function

    ' Copies block definitions (with the blocks and layers they use) into the blocks of a drawing.
    Public Function CopyObjects(Objects As Object, Optional Owner As Object = Nothing, Optional ByRef IdPairs As Object = Nothing) As Object
        Dim oTarget As AcadDocument = DirectCast(Owner, AcadBlocks).Doc
        Dim oCopies As New List(Of Object)
        For Each oBlock As AcadBlock In DirectCast(Objects, Object())
            oCopies.Add(oBlock.CopyTo(oTarget))
        Next
        Return oCopies.ToArray()
    End Function
#End Region

#Region "Variables"
    Private Function HeaderIndex(sName As String) As Integer
        For i As Integer = 0 To Header.Codes.Count - 1
            If Header.Codes(i) = 9 AndAlso Header.Values(i).Trim().Equals("$" & sName, StringComparison.OrdinalIgnoreCase) Then Return i
        Next
        Return -1
    End Function

    ' Session variables from the application, EXTMIN/EXTMAX from the entities of the active space,
    ' any other from the drawing's header (a point as an array of its coordinates).
    Public Function GetVariable(Name As String) As Object
        If App IsNot Nothing AndAlso App.Variables.ContainsKey(Name) Then Return App.Variables(Name)
        If Name.ToUpperInvariant() = "EXTMIN" OrElse Name.ToUpperInvariant() = "EXTMAX" Then
            Dim adBox() As Double = If(ActiveSpace = 1, ModelSpace, PaperSpace).Extents(False)
            If adBox Is Nothing Then adBox = {1.0E+20, 1.0E+20, 1.0E+20, -1.0E+20, -1.0E+20, -1.0E+20}
            Dim i As Integer = If(Name.ToUpperInvariant() = "EXTMIN", 0, 3)
            Return New Double() {adBox(i), adBox(i + 1), adBox(i + 2)}
        End If
        Dim iAt As Integer = HeaderIndex(Name)
        If iAt < 0 Then Throw New ArgumentException("Error getting system variable: " & Name)
        Dim iCode As Integer = Header.Codes(iAt + 1)
        Dim sValue As String = Header.Values(iAt + 1)
        If iCode >= 10 AndAlso iCode < 40 Then
            Dim oPoint As New List(Of Double)
            For i As Integer = iAt + 1 To Header.Codes.Count - 1
                If Header.Codes(i) = 9 Then Exit For
                oPoint.Add(Dxf.Num(Header.Values(i)))
            Next
            Return oPoint.ToArray()
        ElseIf (iCode >= 40 AndAlso iCode < 60) OrElse (iCode >= 140 AndAlso iCode < 150) Then
            Return Dxf.Num(sValue)
        ElseIf (iCode >= 60 AndAlso iCode < 80) OrElse (iCode >= 170 AndAlso iCode < 180) OrElse (iCode >= 270 AndAlso iCode < 290) OrElse (iCode >= 370 AndAlso iCode < 390) Then
            Return CShort(Dxf.Num(sValue))
        ElseIf (iCode >= 90 AndAlso iCode < 100) OrElse iCode = 290 Then
            Return CInt(Dxf.Num(sValue))
        End If
        Return sValue
    End Function

    Private Function HeaderInt(sName As String, iDefault As Integer) As Integer
        Return CInt(Dxf.Num(HeaderValue(sName, CStr(iDefault))))
    End Function

    Friend Function HeaderValue(sName As String, sDefault As String) As String
        Dim iAt As Integer = HeaderIndex(sName)
        Return If(iAt < 0, sDefault, Header.Values(iAt + 1).Trim())
    End Function

    Friend Function CurrentLayer() As String
        Return HeaderValue("CLAYER", "0")
    End Function

    Public Sub SetVariable(Name As String, Value As Object)
        If App IsNot Nothing AndAlso App.Variables.ContainsKey(Name) Then
            App.Variables(Name) = Value
            Return
        End If
        Dim iAt As Integer = HeaderIndex(Name)
        If iAt < 0 Then Throw New ArgumentException("Error setting system variable: " & Name)
        If TypeOf Value Is Array Then
            For Each oCoordinate As Object In DirectCast(Value, Array)
                iAt += 1
                Header.Values(iAt) = Dxf.Str(CDbl(oCoordinate))
            Next
        Else
            Header.Values(iAt + 1) = Dxf.Str(Value)
        End If
    End Sub
#End Region

#Region "Commands"
    ' Only the commands the program sends: LAYOUT SET <name>, FILEDIA <0|1>, and -PSETUPIN <drawing>
    ' <page setup> [Yes] (copies a named page setup from the drawing's file, replacing one of that
    ' name). Each vbCr ends one input, as Enter would.
    Public Sub SendCommand(Command As String)
        Dim asInput As New Queue(Of String)(Command.Split(ControlChars.Cr))
        Do While asInput.Count > 0
            Select Case asInput.Dequeue().Trim().ToUpperInvariant()
                Case "LAYOUT"
                    If asInput.Count > 1 AndAlso asInput.Dequeue().Trim().ToUpperInvariant().StartsWith("S") Then
                        Dim sLayout As String = asInput.Dequeue()
                        For Each oLayout As AcadLayout In m_oLayouts.List
                            If String.Equals(oLayout.Name, sLayout, StringComparison.OrdinalIgnoreCase) Then m_oActiveLayout = oLayout
                        Next
                    End If
                Case "FILEDIA"
                    If asInput.Count > 0 Then SetVariable("FILEDIA", CInt(asInput.Dequeue()))
                Case "-PSETUPIN"
                    If asInput.Count > 1 Then ImportPageSetup(asInput.Dequeue(), asInput.Dequeue())
                    If asInput.Count > 0 AndAlso asInput.Peek().Trim().ToUpperInvariant().StartsWith("Y") Then asInput.Dequeue()
            End Select
        Loop
    End Sub

    Private Sub ImportPageSetup(sDrawing As String, sName As String)
        Dim oSource As New AcadDocument(Nothing)
        oSource.Load(Dxf.LocalPath(sDrawing))
        Dim oFound As DxfItem = oSource.Section("OBJECTS").FirstOrDefault(Function(o) o.Type = "PLOTSETTINGS" AndAlso String.Equals(o.GetS(1, "", "AcDbPlotSettings"), sName, StringComparison.OrdinalIgnoreCase))
        If oFound Is Nothing Then Return
        Dim oObjects As List(Of DxfItem) = Section("OBJECTS")
        oObjects.RemoveAll(Function(o) o.Type = "PLOTSETTINGS" AndAlso String.Equals(o.GetS(1, "", "AcDbPlotSettings"), sName, StringComparison.OrdinalIgnoreCase))
        Dim oCopy As DxfItem = oFound.Clone()
        oCopy.SetV(5, NewHandle())
        ' Listed in the ACAD_PLOTSETTINGS dictionary when the drawing has one.
        Dim oRoot As DxfItem = oObjects.FirstOrDefault(Function(o) o.Type = "DICTIONARY")
        Dim iEntry As Integer = If(oRoot Is Nothing, -1, oRoot.Values.IndexOf("ACAD_PLOTSETTINGS"))
        If iEntry >= 0 Then
            Dim sDictionary As String = oRoot.Values(iEntry + 1).Trim()
            Dim oDictionary As DxfItem = oObjects.FirstOrDefault(Function(o) o.Type = "DICTIONARY" AndAlso o.GetS(5).Trim() = sDictionary)
            If oDictionary IsNot Nothing Then
                Dim iOld As Integer = oDictionary.Values.IndexOf(sName)
                If iOld > 0 AndAlso oDictionary.Codes(iOld) = 3 Then oDictionary.Codes.RemoveRange(iOld, 2) : oDictionary.Values.RemoveRange(iOld, 2)
                oDictionary.Add(3, sName)
                oDictionary.Add(350, oCopy.GetS(5))
                oCopy.SetV(330, sDictionary)
            End If
        End If
        oObjects.Add(oCopy)
    End Sub

    ' Removes block definitions no entity inserts and layers no entity is on (not 0, Defpoints or
    ' the current layer), until none is left to remove.
    Public Sub PurgeAll()
        Do
            Dim oUsed As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            For Each oEntity As AcadEntity In AllEntities()
                If oEntity.Item.Type = "INSERT" OrElse oEntity.Item.Type = "DIMENSION" Then oUsed.Add(oEntity.Item.GetS(2).Trim())
            Next
            Dim oUnused = m_oBlocks.List.Cast(Of AcadBlock).Where(Function(o) Not o.IsLayout AndAlso Not o.IsXRef AndAlso Not o.Name.StartsWith("*") AndAlso Not oUsed.Contains(o.Name)).ToList()
            If oUnused.Count = 0 Then Exit Do
            oUnused.ForEach(Sub(o) o.Delete())
        Loop
        Dim oOnLayer As New HashSet(Of String)(AllEntities().Select(Function(o) o.Layer), StringComparer.OrdinalIgnoreCase)
        oOnLayer.UnionWith({"0", "Defpoints", CurrentLayer()})
        For Each oLayer As AcadLayer In m_oLayers.List.ToArray()
            If Not oOnLayer.Contains(oLayer.Name) Then
                m_oLayers.List.Remove(oLayer)
                Section("TABLES").Remove(oLayer.Item)
            End If
        Next
    End Sub

    ' Audit: gives a new handle to every entity whose handle another object already has, and a
    ' layer table entry to every layer an entity is on (when FixErr).
    Public Sub AuditInfo(FixErr As Boolean)
        If Not FixErr Then Return
        Dim oSeen As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        For Each oBlock As AcadBlock In m_oBlocks.List
            oSeen.Add(oBlock.Handle)
        Next
        For Each oEntity As AcadEntity In AllEntities()
            If Not oSeen.Add(oEntity.Handle) Then oEntity.Item.SetV(5, NewHandle())
            AddLayer(oEntity.Layer)
        Next
    End Sub

    ' Writes FileName.Extension: for "dxf" the whole drawing, else the selected entities as text.
    Public Sub Export(FileName As String, Extension As String, SelectionSet As Object)
        Dim sFile As String = Dxf.LocalPath(FileName & "." & Extension)
        If Extension.ToLowerInvariant() = "dxf" Then
            Save(sFile)
            Return
        End If
        Dim oText As New Text.StringBuilder("EXPORT " & Extension.ToUpperInvariant() & " of " & m_sName & vbLf)
        For Each oEntity As AcadEntity In DirectCast(SelectionSet, AcadSelectionSet).Entities
            oText.Append(oEntity.Describe())
        Next
        IO.File.WriteAllText(sFile, oText.ToString())
    End Sub
#End Region
End Class

' The ObjectDBX document (ObjectDBX.AxDbDocument): a drawing opened without a window, named by
' its full path.
Public Class AxDbDocument
    Inherits AcadDocument

    Friend Sub New(oApp As AcadApplication)
        MyBase.New(Nothing)
        Load(Nothing, "Drawing.dwg")
    End Sub

    Public Shadows ReadOnly Property Name As String
        Get
            Return m_sFullName
        End Get
    End Property

    Public Sub Open(FileName As String, Optional Password As Object = Nothing)
        Load(Dxf.LocalPath(FileName))
    End Sub
End Class

Public Class AcadBlocks
    Inherits AcadCollection
    Friend Doc As AcadDocument
End Class

Public Class AcadLayer
    Implements INamed
    Friend Item As DxfItem

    Public ReadOnly Property Name As String Implements INamed.Key
        Get
            Return Item.GetS(2).Trim()
        End Get
    End Property

    Public Property Lock As Boolean
        Get
            Return (Item.GetI(70, 0) And 4) <> 0
        End Get
        Set(value As Boolean)
            Item.SetV(70, (Item.GetI(70, 0) And Not 4) Or If(value, 4, 0))
        End Set
    End Property
End Class

Public Class AcadSelectionSets
    Inherits AcadCollection
    Friend Doc As AcadDocument

    Public Function Add(Name As String) As AcadSelectionSet
        If List.Cast(Of AcadSelectionSet).Any(Function(o) o.Name = Name) Then Throw New ArgumentException("Duplicate record name")
        Dim oSet As New AcadSelectionSet With {.Doc = Doc, .m_sName = Name, .m_oSets = Me}
        List.Add(oSet)
        Return oSet
    End Function
End Class

Public Class AcadSelectionSet
    Implements IEnumerable, INamed
    Friend Doc As AcadDocument
    Friend m_sName As String
    Friend m_oSets As AcadSelectionSets
    Friend ReadOnly Entities As New List(Of AcadEntity)

    Public ReadOnly Property Name As String Implements INamed.Key
        Get
            Return m_sName
        End Get
    End Property

    Public ReadOnly Property Count As Integer
        Get
            Return Entities.Count
        End Get
    End Property

    Default Public ReadOnly Property Item(Index As Integer) As Object
        Get
            Return Entities(Index)
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return Entities.ToArray().GetEnumerator()
    End Function

    Public Sub Delete()
        m_oSets.List.Remove(Me)
    End Sub

    ' Mode 5 (all): every entity of model space and the paper space layouts that passes the filter,
    ' group codes 0 (entity type), 2 (block name), 8 (layer) with AutoCAD's wildcards, and 67 (0
    ' model space, 1 paper space). Other modes need a user picking on screen.
    Public Sub [Select](Mode As Integer, Optional Point1 As Object = Nothing, Optional Point2 As Object = Nothing, Optional FilterType As Object = Nothing, Optional FilterData As Object = Nothing)
        If Mode <> 5 Then Throw New ArgumentException("Selection mode needs a user: " & Mode)
        For Each oBlock As AcadBlock In Doc.Blocks.List
            If Not oBlock.IsLayout Then Continue For
            Dim iSpace As Integer = If(oBlock Is Doc.ModelSpace, 0, 1)
            For Each oEntity As AcadEntity In oBlock.Entities
                Dim bPass As Boolean = True
                If FilterType IsNot Nothing Then
                    Dim aoData() As Object = DirectCast(FilterData, Array).Cast(Of Object).ToArray()
                    Dim i As Integer = 0
                    For Each oCode As Object In DirectCast(FilterType, Array)
                        Select Case CInt(oCode)
                            Case 0 : bPass = bPass AndAlso Matches(oEntity.Item.Type, CStr(aoData(i)))
                            Case 2 : bPass = bPass AndAlso Matches(oEntity.Item.GetS(2).Trim(), CStr(aoData(i)))
                            Case 8 : bPass = bPass AndAlso Matches(oEntity.Layer, CStr(aoData(i)))
                            Case 67 : bPass = bPass AndAlso iSpace = CInt(aoData(i))
                        End Select
                        i += 1
                    Next
                End If
                If bPass Then Entities.Add(oEntity)
            Next
        Next
    End Sub

    ' AutoCAD wildcards: "," between patterns, "~" first negates, "#" digit, "@" letter, "." other,
    ' "*" and "?", "[...]" and "[~...]", "`" escapes.
    Private Shared Function Matches(sValue As String, sPatterns As String) As Boolean
        For Each sPattern As String In sPatterns.Split(","c)
            Dim bNot As Boolean = sPattern.StartsWith("~")
            If bNot Then sPattern = sPattern.Substring(1)
            Dim oLike As New Text.StringBuilder
            For i As Integer = 0 To sPattern.Length - 1
                Dim c As Char = sPattern(i)
                Select Case c
                    Case "`"c : If i < sPattern.Length - 1 Then i += 1 : oLike.Append("[" & sPattern(i) & "]")
                    Case "@"c : oLike.Append("[A-Z]")
                    Case "."c : oLike.Append("[!0-9A-Z]")
                    Case "["c : If i < sPattern.Length - 1 AndAlso sPattern(i + 1) = "~"c Then oLike.Append("[!") : i += 1 Else oLike.Append("[")
                    Case Else : oLike.Append(Char.ToUpperInvariant(c))
                End Select
            Next
            If (sValue.ToUpperInvariant() Like oLike.ToString()) Xor bNot Then Return True
        Next
        Return False
    End Function
End Class
