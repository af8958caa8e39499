' Drives a running AutoCAD instance through late-bound Object calls on m_oAcadApp and
' m_oActiveDoc. It closes the application, collects block references, reads and writes extended
' entity data, adds text styles and text, measures bounding boxes and plots a window to a file.
' The two block collectors use the same grow-then-trim array pattern. Every member except
' CloseAutoCAD works on the active document, so that document must be set before they are called.
Option Explicit On
Imports System.Data
Partial Public Class ClsAcadLateBind

    Public Sub CloseAutoCAD(Optional ByVal VisibleOrNot As Boolean = True)
        If Not m_oAcadApp Is Nothing Then
            ' Quits only when VisibleOrNot is True or the application reports "No" for visibility;
            ' a visible instance is left running when False is passed.
            If VisibleOrNot OrElse (Me.IsAutoCADVisible = "No") Then
                m_oAcadApp.Quit()
                m_oAcadApp = Nothing
            End If
        Else
            ' With no application object, any process named "acad" is killed by name instead.
            clsUtil.ProcessKillByName("acad")
        End If
    End Sub
    Public Function GetBlockReferences() As Object

        ' The array always keeps one spare slot at the end: each match fills the last slot and
        ' then grows by one. The final ReDim removes it, so two matches end with UBound 1 and no
        ' matches end with an empty array.
        Dim aBlockReferences(0) As Object
        Dim oItem As Object


        For Each oItem In m_oActiveDoc.ModelSpace
            If (oItem.ObjectName = "AcDbBlockReference") Then
                aBlockReferences(UBound(aBlockReferences)) = oItem
                ReDim Preserve aBlockReferences(UBound(aBlockReferences) + 1)
            End If
        Next

        ReDim Preserve aBlockReferences(UBound(aBlockReferences) - 1)
        GetBlockReferences = aBlockReferences

    End Function
    Public Function GetNestedBlocks(ByVal oBlockReference As Object) As Object

        Dim aNestedBlocks(0) As Object
        Dim oItem As Object


        ' Walks the block definition named by EffectiveName rather than the reference itself, so
        ' only references one level deep are returned.
        For Each oItem In m_oActiveDoc.Blocks(oBlockReference.EffectiveName)
            If (oItem.ObjectName = "AcDbBlockReference") Then
                aNestedBlocks(UBound(aNestedBlocks)) = oItem
                ReDim Preserve aNestedBlocks(UBound(aNestedBlocks) + 1)
            End If
        Next
        ReDim Preserve aNestedBlocks(UBound(aNestedBlocks) - 1)
        GetNestedBlocks = aNestedBlocks

    End Function
    Public Function GetXData(ByRef oEntity As Object, ByRef xtypeOut As Object, ByRef xdataOut As Object, _
                                Optional ByRef sAppName As String = "") As Boolean

        oEntity.GetXData(sAppName, xtypeOut, xdataOut)

        ' When the entity has no matching extended data, the output arguments do not come back as
        ' arrays; IsArray detects this.
        If IsArray(xtypeOut) Then
            GetXData = True
        Else
            GetXData = False
        End If


    End Function
    Public Function GetXData(ByRef oEntity As Object, ByRef dtXdata As DataTable, Optional ByRef sAppName As String = "") As Boolean

        Dim xtypeOut As Object = Nothing
        Dim xdataOut As Object = Nothing

        oEntity.GetXData(sAppName, xtypeOut, xdataOut)

        If IsArray(xtypeOut) Then
            ' Columns are added on every successful call, so dtXdata should arrive without
            ' DataType and DataValue columns.
            dtXdata.Columns.Add("DataType", Type.GetType("System.String"))
            dtXdata.Columns.Add("DataValue", Type.GetType("System.String"))

            For i As Integer = LBound(xdataOut) To UBound(xdataOut)
                dtXdata.Rows.Add(xtypeOut(i), xdataOut(i))
            Next

            GetXData = True
        Else
            GetXData = False
        End If


    End Function
    Public Sub SetXData(ByVal oEntity As Object)

        ' Group code 1001 carries the registered application name and 1000 carries a string value,
        ' so the pair tags the entity under "LineData".
        Dim aXtypes(1) As Integer
        Dim aXdataValues(1) As Object

        aXtypes(0) = 1001
        aXtypes(1) = 1000

        aXdataValues(0) = "LineData"
        aXdataValues(1) = "Data"

        oEntity.SetXData(aXtypes, aXdataValues)

    End Sub
    Public Function GetBlockBoundingBox(ByRef oBlockRef As Object, ByRef vMinPoint As Object, ByRef vMaxPoint As Object) As Boolean

        On Error GoTo HandleError

        GetBlockBoundingBox = False

        oBlockRef.GetBoundingBox(vMinPoint, vMaxPoint)

        GetBlockBoundingBox = True

        Exit Function

HandleError:

        ' This one error number is passed over silently and other errors are formatted. The result
        ' stays False in both cases.
        If Err.Number <> -2145386308 Then
            clsError.FormatErrorText(Err.GetException(), "clsAcad, GetBlocksBoundingBox")
        End If

    End Function
    Public Function AddTextStyle(ByVal sTextStyleName As String) As Object

        AddTextStyle = m_oActiveDoc.TextStyles.Add(sTextStyleName)

        With AddTextStyle
            .height = 10
        End With

    End Function
    Public Sub AddText(ByRef sText As String, ByRef dXpos As Double, ByRef dYpos As Double, Optional ByRef dHeight As Double = 0.125, _
                        Optional ByVal iRotation As Short = 0, Optional ByRef iSpace As Integer = acPaperSpace, Optional ByRef sTextStyleName As String = "Standard")

        Dim oText As Object = Nothing
        Dim a2dInsertionPnt(2) As Double
        Dim a2dRotationPnt(2) As Double
        Dim dRotation As Double

        a2dInsertionPnt(0) = dXpos
        a2dInsertionPnt(1) = dYpos
        a2dInsertionPnt(2) = 0

        ' A zero height falls back to the 0.125 default.
        If dHeight = 0.0# Then dHeight = 0.125

        Select Case iSpace
            Case acModelSpace
                oText = m_oActiveDoc.ModelSpace.AddText(sText, a2dInsertionPnt, dHeight)
            Case acPaperSpace
                oText = m_oActiveDoc.PaperSpace.AddText(sText, a2dInsertionPnt, dHeight)
        End Select

        With oText
            ' Degrees become radians, for example 90 gives conPi / 2. The rotation point is left
            ' at zeros, so the text turns about the origin.
            .Rotate(a2dRotationPnt, conPi / 180 * iRotation)
            ' Errors from here on are ignored, so an unknown style name leaves the text in its
            ' current style.
            On Error Resume Next
            .StyleName = sTextStyleName
            .Update()
        End With

    End Sub
    Public Function PlotToFile(ByVal sFileName As String, ByVal d2dPoint1() As Double, ByVal d2dPoint2() As Double, _
                               ByVal sPlotterName As String) As Boolean

        Dim a2dPoints(1) As Double

        a2dPoints(0) = 0.0#
        a2dPoints(1) = 0.0#

        With m_oActiveDoc.ActiveLayout
            .SetWindowToPlot(d2dPoint1, d2dPoint2)
        End With

        ' These settings go through ModelSpace.Layout, while the window, scale and device go
        ' through ActiveLayout.
        m_oActiveDoc.ModelSpace.Layout.PlotType = acWindow
        m_oActiveDoc.ActiveLayout.UseStandardScale = True
        m_oActiveDoc.ActiveLayout.StandardScale = acScaleToFit
        m_oActiveDoc.ModelSpace.Layout.PlotOrigin = a2dPoints
        m_oActiveDoc.ModelSpace.Layout.PlotRotation = 0
        m_oActiveDoc.Regen(acAllViewports)

        With m_oActiveDoc.ActiveLayout
            .SetWindowToPlot(d2dPoint1, d2dPoint2)
        End With

        m_oActiveDoc.ActiveLayout.ConfigName = sPlotterName
        ' The media name is fixed, so the chosen plotter configuration must offer that size.
        m_oActiveDoc.ActiveLayout.CanonicalMediaName = "VGA_(640.00_x_480.00_Pixels)"
        m_oActiveDoc.ActiveLayout.CenterPlot = True

        m_oActiveDoc.Plot.PlotToFile(sFileName)

        ' Returns True whenever the plot call does not raise an error.
        PlotToFile = True

    End Function
    Public Function GetPaperSize(ByRef dPaperWidth As Double, ByRef dPaperHeight As Double) As Boolean

        ' Width and height come back through the ByRef arguments, and the result is always True.
        m_oActiveDoc.ActiveLayout.GetPaperSize(dPaperWidth, dPaperHeight)

        GetPaperSize = True

    End Function

End Class
