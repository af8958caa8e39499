' Stand-in for AutoCAD's layouts and page setups (AcadLayout, AcadPlotConfiguration: a LAYOUT or
' PLOTSETTINGS object of the drawing), its plot (AcadPlot) and its own short list of plot devices,
' media and plot style tables.
Public Class AcadLayout
    Implements INamed
    Friend Doc As AcadDocument
    Friend Item As DxfItem
    Friend m_oBlock As AcadBlock
    Private Const PS As String = "AcDbPlotSettings"

    Friend Shared Function Create(oDoc As AcadDocument, sName As String, oBlock As AcadBlock, iTab As Integer) As AcadLayout
        Dim bModel As Boolean = oBlock Is oDoc.ModelSpace
        Dim oItem As New DxfItem(0, "LAYOUT", 5, oDoc.NewHandle(), 100, PS, 1, "", 2, "None", 4, "", 6, "", 40, 0.0, 41, 0.0, 42, 0.0, 43, 0.0, 44, 0.0, 45, 0.0,
                                 46, 0.0, 47, 0.0, 48, 0.0, 49, 0.0, 140, 0.0, 141, 0.0, 142, 1.0, 143, 1.0, 70, If(bModel, 1040, 16), 72, 1, 73, 0, 74, If(bModel, 0, 5), 7, "",
                                 75, If(bModel, 0, 16), 147, 1.0, 148, 0.0, 149, 0.0, 100, "AcDbLayout", 1, sName, 70, 1, 71, iTab, 330, oBlock.Handle)
        oDoc.Section("OBJECTS").Add(oItem)
        Return New AcadLayout With {.Doc = oDoc, .Item = oItem, .m_oBlock = oBlock}
    End Function

    Public ReadOnly Property Name As String Implements INamed.Key
        Get
            Return Item.GetS(1, "", "AcDbLayout")
        End Get
    End Property

    Public ReadOnly Property Block As AcadBlock
        Get
            Return m_oBlock
        End Get
    End Property

    ' One of the plot devices; a device without the current media gets its first one.
    Public Property ConfigName As String
        Get
            Return Item.GetS(2, "None", PS).Trim()
        End Get
        Set(value As String)
            If Not Plotters.Devices().Contains(value) Then Throw New ArgumentException("Invalid input: " & value)
            Item.SetV(2, value, PS)
            If Not Plotters.Media(value).Contains(CanonicalMediaName) Then Item.SetV(4, Plotters.Media(value)(0), PS)
        End Set
    End Property

    Public Sub RefreshPlotDeviceInfo()
    End Sub

    Public Function GetPlotDeviceNames() As Object
        Return Plotters.Devices().Cast(Of Object).ToArray()
    End Function

    Public Function GetCanonicalMediaNames() As Object
        Return Plotters.Media(ConfigName).Cast(Of Object).ToArray()
    End Function

    Public Function GetPlotStyleTableNames() As Object
        Return Plotters.StyleTables.Cast(Of Object).ToArray()
    End Function

    Public Function GetLocaleMediaName(Name As String) As String
        Return Plotters.Locale(Name)
    End Function

    Public Property CanonicalMediaName As String
        Get
            Return Item.GetS(4, "", PS).Trim()
        End Get
        Set(value As String)
            If Not Plotters.Media(ConfigName).Contains(value) Then Throw New ArgumentException("Invalid input: " & value)
            Item.SetV(4, value, PS)
        End Set
    End Property

    ' 0 inches, 1 millimeters, 2 pixels.
    Public Property PaperUnits As Integer
        Get
            Return Item.GetI(72, 1, PS)
        End Get
        Set(value As Integer)
            Item.SetV(72, value, PS)
        End Set
    End Property

    ' 0 to 3: 0, 90, 180 and 270 degrees.
    Public Property PlotRotation As Integer
        Get
            Return Item.GetI(73, 0, PS)
        End Get
        Set(value As Integer)
            Item.SetV(73, value, PS)
        End Set
    End Property

    ' 0 display, 1 extents, 2 limits, 3 view, 4 window, 5 layout.
    Public Property PlotType As Integer
        Get
            Return Item.GetI(74, 0, PS)
        End Get
        Set(value As Integer)
            Item.SetV(74, value, PS)
        End Set
    End Property

    ' 0 scaled to fit, 16 1:1, the other numbers of AutoCAD's standard scales.
    Public Property StandardScale As Integer
        Get
            Return Item.GetI(75, 0, PS)
        End Get
        Set(value As Integer)
            Item.SetV(75, value, PS)
        End Set
    End Property

    Public Property StyleSheet As String
        Get
            Return Item.GetS(7, "", PS).Trim()
        End Get
        Set(value As String)
            If value <> "" AndAlso Not Plotters.StyleTables.Contains(value) Then Throw New ArgumentException("Invalid input: " & value)
            Item.SetV(7, value, PS)
        End Set
    End Property

    Private Property Flag(iBit As Integer) As Boolean
        Get
            Return (Item.GetI(70, 0, PS) And iBit) <> 0
        End Get
        Set(value As Boolean)
            Item.SetV(70, (Item.GetI(70, 0, PS) And Not iBit) Or If(value, iBit, 0), PS)
        End Set
    End Property

    Public Property CenterPlot As Boolean
        Get
            Return Flag(4)
        End Get
        Set(value As Boolean)
            Flag(4) = value
        End Set
    End Property

    Public Property UseStandardScale As Boolean
        Get
            Return Flag(16)
        End Get
        Set(value As Boolean)
            Flag(16) = value
        End Set
    End Property

    Public Property PlotWithPlotStyles As Boolean
        Get
            Return Flag(32)
        End Get
        Set(value As Boolean)
            Flag(32) = value
        End Set
    End Property

    ' In millimeters.
    Public Property PlotOrigin As Object
        Get
            Return New Double() {Item.GetD(46, 0, PS), Item.GetD(47, 0, PS)}
        End Get
        Set(value As Object)
            Dim adOrigin() As Double = Geo.Point(value)
            Item.SetV(46, adOrigin(0), PS)
            Item.SetV(47, adOrigin(1), PS)
        End Set
    End Property

    Public Sub GetWindowToPlot(ByRef LowerLeft As Object, ByRef UpperRight As Object)
        LowerLeft = New Double() {Item.GetD(48, 0, PS), Item.GetD(49, 0, PS)}
        UpperRight = New Double() {Item.GetD(140, 0, PS), Item.GetD(141, 0, PS)}
    End Sub

    ' The plain-text plot of this layout with its settings.
    Friend Function PlotText(iCopies As Integer) As String
        If Not Plotters.Devices().Contains(ConfigName) Then Throw New InvalidOperationException("No plot device configured: " & ConfigName)
        Dim asArea() As String = {"Display", "Extents", "Limits", "View", "Window", "Layout"}
        Dim sArea As String = If(PlotType >= 0 AndAlso PlotType <= 5, asArea(PlotType), CStr(PlotType))
        Dim adBox() As Double = Nothing
        Select Case PlotType
            Case 0, 1 : adBox = m_oBlock.Extents(False)
            Case 2 : adBox = {Item.GetD(10, 0, "AcDbLayout"), Item.GetD(20, 0, "AcDbLayout"), 0, Item.GetD(11, 0, "AcDbLayout"), Item.GetD(21, 0, "AcDbLayout"), 0}
            Case 3 : sArea &= " " & Item.GetS(6, "", PS)
            Case 4 : adBox = {Item.GetD(48, 0, PS), Item.GetD(49, 0, PS), 0, Item.GetD(140, 0, PS), Item.GetD(141, 0, PS), 0}
        End Select
        If adBox IsNot Nothing Then sArea &= String.Format(" ({0},{1})-({2},{3})", Dxf.Str(adBox(0)), Dxf.Str(adBox(1)), Dxf.Str(adBox(3)), Dxf.Str(adBox(4)))
        Dim oText As New Text.StringBuilder
        oText.Append("PLOT " & If(Doc.FullName = "", Doc.Name, Doc.FullName) & vbLf)
        oText.Append("Layout: " & Name & vbLf)
        oText.Append("Device: " & ConfigName & vbLf)
        oText.Append("Media: " & CanonicalMediaName & If(Plotters.Media(ConfigName).Contains(CanonicalMediaName), " (" & Plotters.Locale(CanonicalMediaName) & ")", "") & vbLf)
        oText.Append("Paper units: " & {"Inches", "Millimeters", "Pixels"}(Math.Max(0, Math.Min(2, PaperUnits))) & vbLf)
        oText.Append("Rotation: " & PlotRotation * 90 & " degrees" & vbLf)
        oText.Append("Plot area: " & sArea & vbLf)
        oText.Append("Scale: " & If(UseStandardScale, If(StandardScale = 0, "scaled to fit", "standard scale " & StandardScale), Dxf.Str(Item.GetD(142, 1, PS)) & ":" & Dxf.Str(Item.GetD(143, 1, PS))) & vbLf)
        oText.Append("Centered: " & If(CenterPlot, "yes", "no") & vbLf)
        oText.Append("Offset: " & Dxf.Str(Item.GetD(46, 0, PS)) & "," & Dxf.Str(Item.GetD(47, 0, PS)) & " mm" & vbLf)
        oText.Append("Copies: " & iCopies & vbLf)
        oText.Append("Plot style table: " & If(PlotWithPlotStyles AndAlso StyleSheet <> "", StyleSheet, "(none)") & vbLf)
        oText.Append("Drawn:" & vbLf)
        For Each oEntity As AcadEntity In m_oBlock.Entities
            oText.Append(oEntity.Describe())
        Next
        Return oText.ToString()
    End Function
End Class

Public Class AcadPlot
    Friend Doc As AcadDocument

    Public Property NumberOfCopies As Integer = 1

    ' Appends the plot of the active layout, once per copy, to the spool file of its device, in
    ' the folder $BATCHPLOT_SPOOL or else /tmp/acad-spool.
    Public Function PlotToDevice(Optional plotConfig As Object = Nothing) As Boolean
        Dim oLayout As AcadLayout = Doc.ActiveLayout
        Dim sText As String = oLayout.PlotText(NumberOfCopies)
        Dim sFolder As String = Environment.GetEnvironmentVariable("BATCHPLOT_SPOOL")
        If String.IsNullOrEmpty(sFolder) Then sFolder = "/tmp/acad-spool"
        IO.Directory.CreateDirectory(sFolder)
        Dim sFile As String = IO.Path.Combine(sFolder, String.Join("_", oLayout.ConfigName.Split(IO.Path.GetInvalidFileNameChars())) & ".spool")
        For i As Integer = 1 To NumberOfCopies
            IO.File.AppendAllText(sFile, sText)
        Next
        Return True
    End Function

    ' Writes the plot of the active layout to that file.
    Public Function PlotToFile(plotFile As String, Optional plotConfig As Object = Nothing) As Boolean
        IO.File.WriteAllText(Dxf.LocalPath(plotFile), Doc.ActiveLayout.PlotText(NumberOfCopies))
        Return True
    End Function
End Class

Friend Module Plotters
    ' Device | paper | width | height | units. Office_Laser_Printer is a system printer, named as a
    ' CUPS queue can be (stubs/printer adds it). A canonical media name is like
    ' "ISO_A4_(210.00_x_297.00_MM)", its locale name "ISO A4 (210.00 x 297.00 MM)".
    Private ReadOnly s_asMedia() As String = {
        "Office_Laser_Printer|Letter|8.5|11|Inches", "Office_Laser_Printer|Legal|8.5|14|Inches", "Office_Laser_Printer|ISO A4|210|297|MM",
        "Large Format Plotter.pc3|ISO A1|594|841|MM", "Large Format Plotter.pc3|ISO A0|841|1189|MM", "Large Format Plotter.pc3|ANSI D|22|34|Inches",
        "DWG To PDF.pc3|ISO A4|210|297|MM", "DWG To PDF.pc3|ISO A3|297|420|MM", "DWG To PDF.pc3|ANSI A|8.5|11|Inches"}

    Public ReadOnly StyleTables() As String = {"monochrome.ctb", "grayscale.ctb", "monochrome.stb", "grayscale.stb"}

    Public Function Devices() As String()
        Return s_asMedia.Select(Function(s) s.Split("|"c)(0)).Distinct().ToArray()
    End Function

    Private Function MediaName(sLine As String, sSpace As String) As String
        Dim asField() As String = sLine.Split("|"c)
        Dim sSize As String = Dxf.Num(asField(2)).ToString("0.00", Globalization.CultureInfo.InvariantCulture) & sSpace & "x" & sSpace & Dxf.Num(asField(3)).ToString("0.00", Globalization.CultureInfo.InvariantCulture)
        Return asField(1).Replace(" ", sSpace) & sSpace & "(" & sSize & sSpace & asField(4) & ")"
    End Function

    Public Function Media(sDevice As String) As String()
        Return s_asMedia.Where(Function(s) s.StartsWith(sDevice & "|")).Select(Function(s) MediaName(s, "_")).ToArray()
    End Function

    Public Function Locale(sCanonical As String) As String
        For Each sLine As String In s_asMedia
            If MediaName(sLine, "_") = sCanonical Then Return MediaName(sLine, " ")
        Next
        Throw New ArgumentException("Invalid input: " & sCanonical)
    End Function
End Module
