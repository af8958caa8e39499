' A user control that wraps a DataGridView with a clear button and a count label, and re-raises
' the grid's events so host forms can handle them. Files dropped from the shell become new rows.
' Rows can be dragged onto another row to move them there. Custom row painting draws a gradient
' behind selected rows and one focus rectangle around the whole current row. MouseDown records the
' source row, MouseMove starts the drag, DragOver limits where it may land, and DragDrop moves the
' cell values through MoveRow.
Imports System.Drawing.Drawing2D

Public Class UserDGV
#Region "Events Declaration"

    ''' <summary>
    ''' Host code subscribes to these events instead of the inner grid. Each one carries the inner
    ''' grid's own arguments unchanged.
    ''' </summary>
    Event DataGridView_CellClick(sender As Object, e As DataGridViewCellEventArgs)
    Event DataGridView_CellContentClick(sender As Object, e As DataGridViewCellEventArgs)
    Event DataGridView_CellContentDoubleClick(sender As Object, e As DataGridViewCellEventArgs)
    Event DataGridView_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs)
    Event DataGridView_CellMouseEnter(sender As Object, e As DataGridViewCellEventArgs)
    Event DataGridView_ColumnHeaderMouseDoubleClick(sender As Object, e As DataGridViewCellMouseEventArgs)
    Event DataGridView_MouseUp(sender As Object, e As MouseEventArgs)
    Event DataGridView_CellToolTipTextNeeded(sender As Object, e As DataGridViewCellToolTipTextNeededEventArgs)
    Event DataGridView_DragDrop(sender As Object, e As DragEventArgs)
    Event DataGridView_DragEnter(sender As Object, e As DragEventArgs)
    Event DataGridView_DoubleClick(sender As Object, e As EventArgs)
    Event RowHeaderMouseDoubleClick(sender As Object, e As DataGridViewCellMouseEventArgs)
    Event DataGridView_SelectionChanged(sender As Object, e As EventArgs)
    Event DataGridView_SortCompare(sender As Object, e As DataGridViewSortCompareEventArgs)
    Event DataGridView_RowsAdded(sender As Object, e As DataGridViewRowsAddedEventArgs)
    Event DataGridView_RowsRemoved(sender As Object, e As DataGridViewRowsRemovedEventArgs)

#End Region

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ToolTip1.SetToolTip(btnClearList, "Clears selected items from the list or clears them all if no item is selected.")
        ' With StandardTab on, Tab moves focus to the next control on the form instead of to the
        ' next cell.
        DataGridView1.StandardTab = True
    End Sub

#Region "Events"

    ''' <summary>
    ''' Every forwarding handler passes the original sender, so a host receives DataGridView1 as
    ''' sender, not this control.
    ''' </summary>
    Private Sub DataGridView1_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView1.CellClick
        RaiseEvent DataGridView_CellClick(sender, e)
    End Sub
    Private Sub DataGridView1_CellMouseEnter(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView1.CellMouseEnter
        RaiseEvent DataGridView_CellMouseEnter(sender, e)
    End Sub
    Private Sub DataGridView1_ColumnHeaderMouseDoubleClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles DataGridView1.ColumnHeaderMouseDoubleClick
        RaiseEvent DataGridView_ColumnHeaderMouseDoubleClick(sender, e)
    End Sub
    Public Sub DataGridView1_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView1.CellContentClick
        RaiseEvent DataGridView_CellContentClick(sender, e)
    End Sub
    Public Sub DataGridView1_CellContentDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView1.CellContentDoubleClick
        RaiseEvent DataGridView_CellContentDoubleClick(sender, e)
    End Sub
    Public Sub DataGridView1_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView1.CellDoubleClick
        RaiseEvent DataGridView_CellDoubleClick(sender, e)
    End Sub
    Private Sub DataGridView1_CellToolTipTextNeeded(sender As Object, e As DataGridViewCellToolTipTextNeededEventArgs) Handles DataGridView1.CellToolTipTextNeeded
        RaiseEvent DataGridView_CellToolTipTextNeeded(sender, e)

    End Sub
    Private Sub DataGridView1_MouseUp(sender As Object, e As MouseEventArgs) Handles DataGridView1.MouseUp
        RaiseEvent DataGridView_MouseUp(sender, e)
    End Sub
    Private Sub DataGridView1_DoubleClick(sender As Object, e As EventArgs) Handles DataGridView1.DoubleClick
        RaiseEvent DataGridView_DoubleClick(sender, e)
    End Sub
    Private Sub DataGridView1_RowsAdded(sender As Object, e As DataGridViewRowsAddedEventArgs) Handles DataGridView1.RowsAdded
        ' The label is refreshed before the event is raised, so a host handler already sees the
        ' updated counts.
        Label1.Text = "Total: " & clsDataSetUtility.GetRowCount(DataGridView1).ToString & ", Selected: " & clsDataSetUtility.GetSelectedRowsCount(DataGridView1).ToString
        RaiseEvent DataGridView_RowsAdded(sender, e)
    End Sub
    Private Sub DataGridView1_RowHeaderMouseDoubleClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles DataGridView1.RowHeaderMouseDoubleClick
        RaiseEvent RowHeaderMouseDoubleClick(sender, e)
    End Sub
    Private Sub DataGridView1_RowsRemoved(sender As Object, e As DataGridViewRowsRemovedEventArgs) Handles DataGridView1.RowsRemoved
        Label1.Text = "Total: " & clsDataSetUtility.GetRowCount(DataGridView1).ToString & ", Selected: " & DataGridView1.SelectedRows.Count.ToString
        RaiseEvent DataGridView_RowsRemoved(sender, e)
    End Sub
    Private Sub DataGridView1_SelectionChanged(sender As Object, e As EventArgs) Handles DataGridView1.SelectionChanged
        Label1.Text = "Total: " & clsDataSetUtility.GetRowCount(DataGridView1).ToString & ", Selected: " & clsDataSetUtility.GetSelectedRowsCount(DataGridView1).ToString
        RaiseEvent DataGridView_SelectionChanged(sender, e)
    End Sub
    Private Sub DataGridView1_SortCompare(sender As Object, e As DataGridViewSortCompareEventArgs) Handles DataGridView1.SortCompare
        RaiseEvent DataGridView_SortCompare(sender, e)
    End Sub
#End Region

#Region "Clear"

    ''' <summary>
    ''' With a selection, only the selected rows are removed, and the uncommitted new row is
    ''' skipped. Without one, every row is removed and the selection is cleared.
    ''' </summary>
    Private Sub btnClearList_Click(sender As Object, e As EventArgs) Handles btnClearList.Click
        If DataGridView1.SelectedRows.Count > 0 Then
            For Each row As DataGridViewRow In DataGridView1.SelectedRows
                If row.IsNewRow = False Then
                    DataGridView1.Rows.Remove(row)
                End If
            Next
        Else
            ' Counting down from the last index keeps the indices of the rows not yet removed
            ' valid. Removing row h never shifts the rows below h.
            For h = clsDataSetUtility.GetRowCount(DataGridView1) - 1 To 0 Step -1
                DataGridView1.Rows.RemoveAt(DataGridView1.Rows(h).Index)
            Next
        End If
        DataGridView1.ClearSelection()

    End Sub

#End Region

#Region "moving Up/Down"

    ''' <summary>
    ''' dragBoxSrc is the drag threshold box set at mouse-down, or Empty when the press missed every
    ''' row. rowIndexSrc is the pressed row (-1 if none). rowIndexTar is the row under the drop
    ''' point.
    ''' </summary>
    Dim dragBoxSrc As Rectangle
    Dim rowIndexSrc, rowIndexTar As Integer

    ''' <summary>
    ''' Column headers and empty grid area return False, so a drop over them is refused and a drag
    ''' leaving the rows starts with no allowed effect.
    ''' </summary>
    Private Function IsCellOrRowHeader(ByVal x As Integer, ByVal y As Integer) As Boolean
        Dim info = DataGridView1.HitTest(x, y)
        Return (info.Type = DataGridViewHitTestType.Cell OrElse info.Type = DataGridViewHitTestType.RowHeader)
    End Function

    Private Sub dataGridView1_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles DataGridView1.MouseMove
        ' Only a grid that takes drops can get the row back, so the others keep their drag to select.
        If (e.Button And MouseButtons.Left) = MouseButtons.Left AndAlso DataGridView1.AllowDrop Then
            ' Once the pointer is outside the cells and row headers while a row is held, a drag
            ' starts that allows no effect, so nothing can be moved by it.
            If Not IsCellOrRowHeader(e.X, e.Y) AndAlso rowIndexSrc >= 0 Then
                DataGridView1.DoDragDrop(DataGridView1.Rows(rowIndexSrc), DragDropEffects.None)
            Else
                ' A move drag starts only after the pointer leaves the system drag-size box
                ' recorded at mouse-down, so a plain click or a small jitter still selects
                ' normally.
                If dragBoxSrc <> Rectangle.Empty AndAlso Not dragBoxSrc.Contains(e.X, e.Y) Then
                    DataGridView1.DoDragDrop(DataGridView1.Rows(rowIndexSrc), DragDropEffects.Move)
                End If
            End If
        End If
    End Sub

    Private Sub dataGridView1_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles DataGridView1.MouseDown
        If DataGridView1 IsNot Nothing Then
            ' HitTest returns RowIndex -1 for column headers and blank area. An Empty box then
            ' keeps MouseMove from starting a move drag.
            rowIndexSrc = DataGridView1.HitTest(e.X, e.Y).RowIndex
            If rowIndexSrc <> -1 Then
                Dim dragSize As Size = SystemInformation.DragSize
                ' The box's top-left corner is the press point and it extends by
                ' SystemInformation.DragSize to the right and downward.
                dragBoxSrc = New Rectangle(New Point(e.X, e.Y), dragSize)
            Else
                dragBoxSrc = Rectangle.Empty
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only the target cell is written here. tmp0 returns the value displaced from the target, and
    ''' ShiftRows passes it on down the rows.
    ''' </summary>
    Private Sub SwapCell(c As Integer, srcRow As Integer, tarRow As Integer, ByRef tmp0 As Object, ByRef tmp1 As Object)

        Dim srcCell As DataGridViewCell = DataGridView1.Rows(srcRow).Cells(c)
        Dim tarCell As DataGridViewCell = DataGridView1.Rows(tarRow).Cells(c)

        tmp0 = tarCell.Value
        tmp1 = srcCell.Value
        tarCell.Value = tmp1

    End Sub

    ''' <summary>
    ''' The move runs one column at a time. Each call rotates that column's values between the two
    ''' rows.
    ''' </summary>
    Private Sub MoveRow(srcRow As Integer, tarRow As Integer)
        For c As Integer = 0 To DataGridView1.Rows(srcRow).Cells.Count - 1

            ShiftRows(srcRow, tarRow, c)

        Next
    End Sub

    ''' <summary>
    ''' The values in column c from tarRow to srcRow are rotated. Example with src 3 and tar 1
    ''' (direction 1): row 1 gets old row 3, then row 2 gets old row 1, then row 3 gets old row 2.
    ''' With src 1 and tar 3 (direction -1), rows 1 to 3 end up holding old 2, old 3, old 1. When
    ''' the two rows are equal, the loop runs zero times.
    ''' </summary>
    Private Sub ShiftRows(srcRow As Integer, tarRow As Integer, c As Integer)
        Dim tmp0 As Object = Nothing
        Dim tmp1 As Object = Nothing

        SwapCell(c, srcRow, tarRow, tmp0, tmp1)

        Dim direction As Integer = If(tarRow < srcRow, 1, -1)

        For r = tarRow + direction To srcRow Step direction
            tmp1 = DataGridView1.Rows(r).Cells(c).Value
            DataGridView1.Rows(r).Cells(c).Value = tmp0
            tmp0 = tmp1
        Next
        ' Selecting the target row and making its first cell current runs once per column, so the
        ' moved row ends up selected and focused.
        DataGridView1.Rows(tarRow).Selected = True
        DataGridView1.CurrentCell = DataGridView1.Rows(tarRow).Cells(0)


    End Sub
    Private Sub dataGridView1_DragOver(ByVal sender As Object, ByVal e As DragEventArgs) Handles DataGridView1.DragOver
        ' Only a drag started with Move, the in-grid row drag, is checked here. The effect is
        ' allowed only over a cell or row header, so the drop always lands on a row.
        If e.AllowedEffect = DragDropEffects.Move Then
            Dim clientPoint = DataGridView1.PointToClient(New Point(e.X, e.Y))
            Dim hit = DataGridView1.HitTest(clientPoint.X, clientPoint.Y).Type
            If IsCellOrRowHeader(clientPoint.X, clientPoint.Y) Then
                e.Effect = DragDropEffects.Move
            Else
                e.Effect = DragDropEffects.None
            End If
        ElseIf e.AllowedEffect = DragDropEffects.Copy Then

        End If

    End Sub
#End Region

#Region "DragDrop"

    ''' <summary>
    ''' Shell file drops are accepted with every effect. The event is raised afterwards, so a host
    ''' handler can still change e.Effect.
    ''' </summary>
    Private Sub lstDragDrop_DragEnter(sender As Object, e As DragEventArgs) Handles DataGridView1.DragEnter
        If e.Data.GetDataPresent(DataFormats.FileDrop) = True Then
            e.Effect = DragDropEffects.All
        End If
        RaiseEvent DataGridView_DragEnter(sender, e)

    End Sub

    Private Sub dgvDragDrop_DragDrop(sender As Object, e As DragEventArgs) Handles DataGridView1.DragDrop
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            ' Each dropped path becomes a new row. Rows.Add with one value fills only the first
            ' column.
            Dim filenames() As String = e.Data.GetData(DataFormats.FileDrop)
            For i = 0 To filenames.Length - 1
                Me.DataGridView1.Rows.Add(filenames(i))
            Next

            Me.DataGridView1.ClearSelection()

        End If
        ' start moving up / down
        Dim clientPoint As Point = DataGridView1.PointToClient(New Point(e.X, e.Y))
        ' The drop point arrives in screen coordinates and must be converted to client coordinates
        ' before HitTest.
        rowIndexTar = DataGridView1.HitTest(clientPoint.X, clientPoint.Y).RowIndex
        ' Only the in-grid row drag reaches the Move effect here, and it uses rowIndexSrc, which
        ' was recorded at mouse-down.
        If e.Effect = DragDropEffects.Move Then
            e.Data.GetData(GetType(DataGridViewRow))
            Me.MoveRow(rowIndexSrc, rowIndexTar)
        End If
        RaiseEvent DataGridView_DragDrop(sender, e)
    End Sub
#End Region

#Region "Paint Row Style"
    '************************************************************
    'Hien thi Selected_Background_Color
    'Optional: Hien thi focus border
    'Optional: change Row height
    '2018-01-03
    '************************************************************
    Public Sub dataGridView1_ColumnWidthChanged(ByVal sender As Object, ByVal e As DataGridViewColumnEventArgs) Handles DataGridView1.ColumnWidthChanged
        ' The selection gradient and the focus rectangle span the total width of the visible
        ' columns, so a width change must repaint every row.
        DataGridView1.Invalidate()
    End Sub

    ''' <summary>
    ''' oldRowIndex is the row that held the current cell last time. It is -1 when there was no
    ''' current cell.
    ''' </summary>
    Dim oldRowIndex As Integer = 0

    Public Sub dataGridView1_CurrentCellChanged(ByVal sender As Object, ByVal e As EventArgs) Handles DataGridView1.CurrentCellChanged
        ' The old row may be gone already (removed, or the list cleared).
        If oldRowIndex <> -1 AndAlso oldRowIndex < DataGridView1.RowCount Then
            ' Repainting the previous row erases the full-row focus rectangle that RowPostPaint
            ' drew there.
            DataGridView1.InvalidateRow(oldRowIndex)
        End If
        oldRowIndex = DataGridView1.CurrentCellAddress.Y
    End Sub

    Public Sub dataGridView1_RowPrePaint(ByVal sender As Object, ByVal e As DataGridViewRowPrePaintEventArgs) Handles DataGridView1.RowPrePaint
        ' Removing the Focus part stops the default per-cell focus outline, so RowPostPaint can
        ' draw one rectangle around the whole row.
        e.PaintParts = e.PaintParts And Not DataGridViewPaintParts.Focus
        If (e.State And DataGridViewElementStates.Selected) = DataGridViewElementStates.Selected Then
            ' The rectangle starts after the row headers and is as wide as the visible columns
            ' minus the horizontal scroll. Example: headers 40, columns 300, scrolled 50 gives x
            ' 40 and width 251.
            Dim r As New Rectangle(DataGridView1.RowHeadersWidth, e.RowBounds.Top, DataGridView1.Columns.GetColumnsWidth(DataGridViewElementStates.Visible) - DataGridView1.HorizontalScrollingOffset + 1, e.RowBounds.Height)

            ' The gradient runs horizontally from the grid's selection back color on the left to
            ' the row's fore color on the right.
            Using b As New LinearGradientBrush(r, DataGridView1.DefaultCellStyle.SelectionBackColor, e.InheritedRowStyle.ForeColor, LinearGradientMode.Horizontal)
                e.Graphics.FillRectangle(b, r)
            End Using
        End If
    End Sub

    Public Sub dataGridView1_RowPostPaint(ByVal sender As Object, ByVal e As DataGridViewRowPostPaintEventArgs) Handles DataGridView1.RowPostPaint
        ' The same row-wide rectangle as in RowPrePaint, so the focus outline matches the
        ' highlighted area.
        Dim r As Rectangle = New Rectangle(DataGridView1.RowHeadersWidth, e.RowBounds.Top, DataGridView1.Columns.GetColumnsWidth(DataGridViewElementStates.Visible) - DataGridView1.HorizontalScrollingOffset + 1, e.RowBounds.Height)
        Using b As New SolidBrush(If((e.State And DataGridViewElementStates.Selected) = DataGridViewElementStates.Selected, e.InheritedRowStyle.SelectionForeColor, e.InheritedRowStyle.ForeColor))

        End Using
        'the Drawing.SolidBrush get disposed here 2024-12-06
        If DataGridView1.CurrentCellAddress.Y = e.RowIndex Then
            ' Only the row that holds the current cell gets the focus rectangle.
            ' CurrentCellChanged invalidates the previous row so its rectangle goes away.
            e.DrawFocus(r, True)
        End If
    End Sub

    Public Sub dataGridView1_RowHeightChanged(ByVal sender As Object, ByVal e As DataGridViewRowEventArgs) Handles DataGridView1.RowHeightChanged
        ' margin is the content height without the current bottom padding, since the preferred
        ' height already includes that padding.
        Dim margin As Integer = e.Row.GetPreferredHeight(e.Row.Index, DataGridViewAutoSizeRowMode.AllCellsExceptHeader, True) - e.Row.DefaultCellStyle.Padding.Bottom
        Dim margins As Padding = e.Row.DefaultCellStyle.Padding
        ' Any height beyond the content goes into bottom padding, which keeps text at the top.
        ' Example: content 22 and a row resized to 30 gives bottom padding 8. Resizing later to 26
        ' recomputes margin as 30-8=22 and gives padding 4.
        margins.Bottom = e.Row.Height - margin
        e.Row.DefaultCellStyle.Padding = margins
    End Sub

#End Region

End Class
