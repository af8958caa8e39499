' Measures the active drawing's extents through late-bound AutoCAD calls and uses them to tell
' portrait from landscape. It wraps save-as, purge and audit so that failures come back as message
' strings instead of exceptions. Arrange_Blocks_Alphabetical_Order gathers block references from
' the current space into a DataTable, sorts them by effective name and passes them to MoveBlocks.
' MoveBlocks stacks each block vertically, evens out its scale factors and calls DrawRectangle to
' outline it.
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic.FileIO
Imports ToolTipCustom
Imports System.Timers
Imports System.Math
Imports LogDataNet


Partial Public Class ClsAcadLateBind

    '--------DRAWING ORIENTATION-----------
    Public Sub GetDrawingExtentsDimention(ByRef dX As Double, ByRef dY As Double, ByRef dZ As Double)
        Dim vExtMIN, vExtMAX As Object
        ' Tries up to 10 times, one second apart. If every try fails, no
        ' error is raised.
        For i As Integer = 1 To 10
            Try
                ' Regenerating first lets the extents variables read below reflect the current
                ' geometry; the loop stops at the first success.
                m_oActiveDoc.Regen(acAllViewports)
                Exit For
            Catch ex As Exception
                ' A failed call, for example while AutoCAD is busy, waits a second before the next
                ' try.
                clsUtil.ResponsiveSleep(1000)
            End Try
        Next
        ' If all ten reads fail, dX, dY and dZ are never assigned and keep whatever values the
        ' caller passed in.
        For i As Integer = 1 To 10
            Try
                vExtMIN = m_oActiveDoc.GetVariable("EXTMIN")  'EXTMIN
                vExtMAX = m_oActiveDoc.GetVariable("EXTMAX")  'EXTMAX
                ' EXTMIN and EXTMAX are three-element points, and Abs makes the size independent
                ' of corner order. EXTMIN (0,0,0) and EXTMAX (420,297,0) give dX=420, dY=297 and
                ' dZ=0.
                dX = Math.Abs(vExtMIN(0) - vExtMAX(0))
                dY = Math.Abs(vExtMIN(1) - vExtMAX(1))
                dZ = Math.Abs(vExtMIN(2) - vExtMAX(2))
                Exit For
            Catch ex As Exception
                clsUtil.ResponsiveSleep(1000)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Retries the regeneration only once, after a message box; a second failure, or any failure
    ''' reading the variables, goes to the caller.
    ''' </summary>
    Public Sub GetDrawingExtentsDimentionOLD(ByRef dX As Double, ByRef dY As Double, ByRef dZ As Double)
        Dim vExtMIN, vExtMAX As Object
        Try
            m_oActiveDoc.Regen(acAllViewports)
        Catch ex As Exception
            MessageBox.Show("AutoCAD is not responding!" + Chr(13) + Chr(10) + "Please verify if AutoCAD is waiting for a user input, and then click the OK button to try again.", "Attention! Error 06", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            m_oActiveDoc.Regen(acAllViewports)
        End Try
        vExtMIN = m_oActiveDoc.GetVariable("EXTMIN")  'EXTMIN
        vExtMAX = m_oActiveDoc.GetVariable("EXTMAX")  'EXTMAX

        dX = Math.Abs(vExtMIN(0) - vExtMAX(0))
        dY = Math.Abs(vExtMIN(1) - vExtMAX(1))
        dZ = Math.Abs(vExtMIN(2) - vExtMAX(2))
    End Sub

    Public Function IsLayoutPortrait() As Boolean
        Dim dX, dY, dZ As Double
        GetDrawingExtentsDimention(dX, dY, dZ)

        ' Equal sides count as landscape, so 297 by 297 returns False, while 297 wide and 420 tall
        ' returns True.
        If dX < dY Then
            IsLayoutPortrait = True
        Else
            IsLayoutPortrait = False
        End If
    End Function

    '---------DWG SAVE AS-----------

    Public Sub DwgSaveAs(ByVal sFullDwgName As String, ByVal AcSaveAsType As Integer, ByRef sResultMessage As String)
        Try
            ' Saves through the application's active document rather than m_oActiveDoc.
            ' sResultMessage is written only on failure, so on success it keeps the caller's
            ' value.
            m_oAcadApp.Application.ActiveDocument.SaveAs(sFullDwgName, AcSaveAsType)
        Catch ex As Exception
            sResultMessage = ex.ToString
        End Try
    End Sub


    Public Function PurgeAll() As String
        Try
            m_oActiveDoc.PurgeAll()
            ' An empty string means success; otherwise the exception message is returned.
            PurgeAll = ""
        Catch ex As Exception
            PurgeAll = ex.Message
        End Try

    End Function

    Public Function AuditInfo(ByVal bFixErr As Boolean) As String
        Try
            ' bFixErr is passed straight to AutoCAD's audit, and an empty string means success.
            m_oActiveDoc.AuditInfo(bFixErr)
            AuditInfo = ""
        Catch ex As Exception
            AuditInfo = ex.Message
        End Try
    End Function

    Public Function Arrange_Blocks_Alphabetical_Order(ByRef iBlocksFoundCount As Integer, ByRef s_btnExit_Text As String) As String
        Dim oSset As Object
        Dim iCount As Integer
        Dim dtBlockNames As New DataTable
        Try
            dtBlockNames.Columns.Add("Block Reference Names", GetType(String))
            dtBlockNames.Columns.Add("oEntity", GetType(Object))
            '----------------Get Block References--------------
            With m_oActiveDoc
                ' The filter pairs DXF group codes with values: 67 with 0 selects model space, 67
                ' with 1 selects paper space, and 0 with INSERT selects block inserts. MSpace True
                ' means a floating viewport is active, so model space is used.
                If .ActiveSpace = acModelSpace Then
                    oSset = CreateSSet(False, "oSset", acSelectionSetAll, iCount, New Object() {67, 0, 0, "INSERT"})
                ElseIf .MSpace = True Then
                    oSset = CreateSSet(False, "oSset", acSelectionSetAll, iCount, New Object() {67, 0, 0, "INSERT"})
                Else
                    oSset = CreateSSet(False, "oSset", acSelectionSetAll, iCount, New Object() {67, 1, 0, "INSERT"})
                End If

                For Each oBlockTable As Object In oSset
                    ' Collecting stops once the text equals "Exit", but the blocks gathered so far
                    ' are still sorted and moved.
                    If s_btnExit_Text = "Exit" Then
                        Exit For
                    End If
                    If oBlockTable.ObjectName = "AcDbBlockReference" Then
                        dtBlockNames.Rows.Add(New Object() {oBlockTable.EffectiveName.ToString, oBlockTable})
                    End If
                Next

                ' ToTable copies the rows in ascending name order, so MoveBlocks receives them
                ' alphabetically.
                dtBlockNames.DefaultView.Sort = "Block Reference Names"
                dtBlockNames = dtBlockNames.DefaultView.ToTable
                iBlocksFoundCount = dtBlockNames.Rows.Count
                MoveBlocks(dtBlockNames)
            End With

            Arrange_Blocks_Alphabetical_Order = ""
        Catch ex As Exception
            Arrange_Blocks_Alphabetical_Order = ex.Message
        End Try
    End Function


    Private Sub MoveBlocks(ByVal dtBlockNames As DataTable)


        Dim Point1(2) As Double
        Dim Point2(2) As Double
        Dim MinExtPoint, MaxExtPoint As Object
        Dim VertexHeight As Double
        Dim VerticalSpacing As Double = 1

        ' Each row has its own Try, so a failing block is skipped and the rest are still
        ' processed.
        For Each oTable_Row As DataRow In dtBlockNames.Rows
            Try
                MinExtPoint = Nothing
                MaxExtPoint = Nothing

                ' Resetting rotation before measuring makes the bounding box match the upright
                ' block.
                oTable_Row("oEntity").Rotation = 0
                oTable_Row("oEntity").GetBoundingBox(MinExtPoint, MaxExtPoint)
                Point1(0) = MinExtPoint(0)
                Point1(1) = MinExtPoint(1)
                Point1(2) = MinExtPoint(2)

                VertexHeight = MaxExtPoint(1) - MinExtPoint(1)

                ' This always yields 0, and so does the Z term, so every block's lower-left corner
                ' lands at X=0 and Z=0.
                Point2(0) = Point1(0) - MinExtPoint(0)
                ' Point2 keeps its value between rows, so the target Y is a running total
                ' (Point1(1) and MinExtPoint(1) cancel), grown by each placed block's height and a
                ' 2-unit gap. Heights 3 then 5 put the lower-left corners at Y=0 and then Y=5.
                Point2(1) = (Point2(1) + Point1(1)) - MinExtPoint(1)
                Point2(2) = Point1(2) - MinExtPoint(2)

                oTable_Row("oEntity").Move(Point1, Point2)
                Point2(1) = Point2(1) + VertexHeight + 2

                ' Y and Z scales are copied from X after the move, which can change the block's
                ' size; this is why the box is measured again.
                oTable_Row("oEntity").YScaleFactor = oTable_Row("oEntity").XScaleFactor
                oTable_Row("oEntity").ZScaleFactor = oTable_Row("oEntity").XScaleFactor

                'to use to Draw rectangle, measured again where the block now stands
                oTable_Row("oEntity").GetBoundingBox(MinExtPoint, MaxExtPoint)
                MinExtPoint(0) = MinExtPoint(0) * VerticalSpacing
                MinExtPoint(1) = MinExtPoint(1) * VerticalSpacing
                MinExtPoint(2) = MinExtPoint(2) * VerticalSpacing

                MaxExtPoint(0) = MaxExtPoint(0) * VerticalSpacing
                MaxExtPoint(1) = MaxExtPoint(1) * VerticalSpacing
                MaxExtPoint(2) = MaxExtPoint(2) * VerticalSpacing

                DrawRectangle(MinExtPoint, MaxExtPoint)

            Catch ex As Exception
            End Try
        Next
        ' Zooms once, after all rows have been handled, so that every stacked block is in view.
        m_oAcadApp.Application.ZoomAll()
    End Sub

    ''' <summary>
    ''' Vertices holds X,Y pairs for the four corners. Point1 (0,0) and Point2 (10,5) give (0,0),
    ''' (10,0), (10,5), (0,5); Z is dropped.
    ''' </summary>
    Public Function DrawRectangle(ByVal Point1() As Double, ByVal Point2() As Double) As Object
        Dim Vertices(7) As Double
        Vertices(0) = Point1(0)
        Vertices(1) = Point1(1)
        Vertices(2) = Point2(0)
        Vertices(3) = Point1(1)
        Vertices(4) = Point2(0)
        Vertices(5) = Point2(1)
        Vertices(6) = Point1(0)
        Vertices(7) = Point2(1)
        ' The outline goes to the space Arrange_Blocks_Alphabetical_Order takes the blocks from.
        Dim oRetangle As Object = If(ThisDrawing.ActiveSpace = acModelSpace Or ThisDrawing.MSpace = True, ThisDrawing.ModelSpace, ThisDrawing.PaperSpace).AddLightWeightPolyline(Vertices)
        ' Closing the polyline adds the fourth side from the last corner back to the first.
        oRetangle.Closed = True
        Return oRetangle
    End Function

End Class
