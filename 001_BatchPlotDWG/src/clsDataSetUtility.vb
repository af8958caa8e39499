' Helpers for ADO.NET DataTable, DataView and WinForms DataGridView objects: merging and
' de-duplicating tables, converting arrays, row arrays and grids to tables, finding and sorting
' rows, dumping contents to the debug output, and joining two tables in memory. Most methods act
' only on their arguments, though several change the passed table's DefaultView sort,
' CaseSensitive flag or row order. JoinTables is the one stateful path. It fills the module fields
' ds and ColumnList, then calls BuildTempTable, GetTableColumns and TabColName, which read those
' fields, so those helpers give meaningful results only after JoinTables has set them in the same
' call.
Imports System.Data.OleDb
Imports System.Data.Odbc
Imports System.Data.SqlClient
Imports LogDataNet


Public Module clsDataSetUtility


    ''' <summary>
    ''' Entries are "TableName.ColumnName" strings, with the left table's columns first and then the
    ''' right table's; JoinTables rebuilds the list on each call, and BuildTempTable and
    ''' GetTableColumns split the entries back apart at the dots.
    ''' </summary>
    Dim ColumnList As ArrayList
    ''' <summary>
    ''' JoinTables replaces this DataSet at its start and again before adding the relation;
    ''' BuildTempTable looks tables up in it by the names stored in ColumnList, so those tables must
    ''' be present under those names when it runs.
    ''' </summary>
    Dim ds As DataSet = New DataSet()


    ''' <summary>
    ''' Rows of both tables are appended by position through ItemArray, so Second must have First's
    ''' column count and order, with values convertible to First's column types. The new table has
    ''' no primary key, so LoadDataRow adds every row and duplicates are kept; passing True marks
    ''' the loaded rows Unchanged.
    ''' </summary>
    Function UnionTables(ByVal First As DataTable, ByVal Second As DataTable) As System.Data.DataTable
        ' Create the New table with the same design as the first table.

        Dim ReturnTable As DataTable = New DataTable("Union")
        ' VB array bounds are inclusive, so this holds one slot more than there are columns; the
        ' last slot stays Nothing and AddRange skips null entries.
        Dim newColumns(First.Columns.Count) As DataColumn
        Dim i As Int32
        For i = 0 To First.Columns.Count - 1
            newColumns(i) = New DataColumn(First.Columns(i).ColumnName, First.Columns(i).DataType)
        Next
        ReturnTable.Columns.AddRange(newColumns)

        ' Move the rows from both tables to the new one.
        ReturnTable.BeginLoadData()
        Dim Row As DataRow
        For Each Row In First.Rows
            ReturnTable.LoadDataRow(Row.ItemArray, True)
        Next
        For Each Row In Second.Rows
            ReturnTable.LoadDataRow(Row.ItemArray, True)
        Next
        ReturnTable.EndLoadData()

        Return ReturnTable
    End Function
    ''' <summary>
    ''' Sorting by all requested fields puts equal value combinations next to each other, so
    ''' comparing each row with the last kept one is enough to drop duplicates. Example: rows (A,1),
    ''' (B,2), (A,1) sort to (A,1), (A,1), (B,2); the second (A,1) matches lastValues and is
    ''' skipped, giving (A,1), (B,2). Only the named columns are copied, in the order given.
    ''' </summary>
    Public Function SelectDistinct(SourceTable As DataTable, ParamArray FieldNames() As String) As DataTable
        ' Create a New DataTable.
        If FieldNames Is Nothing OrElse FieldNames.Length = 0 Then Throw New ArgumentNullException("FieldNames")

        ' Starts all Nothing, which fieldValuesAreEqual treats as a mismatch, so the first sorted
        ' row is always kept.
        Dim lastValues() As Object = New Object(FieldNames.Length - 1) {}
        Dim dt As DataTable = New DataTable()

        ' Add the New columns to the DataTable.
        For Each fieldName As String In FieldNames
            ' Columns(fieldName) returns Nothing for a name absent from SourceTable, so such a
            ' name throws here before any rows are read.
            dt.Columns.Add(fieldName, SourceTable.Columns(fieldName).DataType)
        Next

        ' Populate the table With distinct values.
        For Each dr As DataRow In SourceTable.Select("", String.Join(", ", FieldNames))
            If Not fieldValuesAreEqual(lastValues, dr, FieldNames) Then
                dt.Rows.Add(createRowClone(dr, dt.NewRow(), FieldNames))
                setLastValues(lastValues, dr, FieldNames)
            End If
        Next

        Return dt
    End Function


    ''' <summary>
    ''' Returns True only when every field equals its stored value. DBNull equals DBNull, so null
    ''' cells count as the same value. A Nothing slot exists only before the first row is stored,
    ''' and it always counts as different.
    ''' </summary>
    Private Function fieldValuesAreEqual(lastValues() As Object, currentRow As DataRow, fieldNames() As String) As Boolean
        Dim areEqual As Boolean = True

        For i As Integer = 0 To fieldNames.Length - 1
            If lastValues(i) Is Nothing OrElse Not lastValues(i).Equals(currentRow(fieldNames(i))) Then
                areEqual = False
                Exit For
            End If
        Next

        Return areEqual
    End Function

    ''' <summary>
    ''' Copies the listed fields by name into newRow, which must have columns with those names, and
    ''' returns that same row so it can go straight to Rows.Add.
    ''' </summary>
    Private Function createRowClone(ByVal sourceRow As DataRow, newRow As DataRow, fieldNames() As String) As DataRow
        For Each field As String In fieldNames
            newRow(field) = sourceRow(field)
        Next
        Return newRow
    End Function

    ' Store the current row values so we can compare when we check the currentRow values to the lastValues values
    Private Sub setLastValues(lastValues() As Object, sourceRow As DataRow, fieldNames() As String)
        ' Values are stored by position in fieldNames, the same order fieldValuesAreEqual reads
        ' them back.
        For i As Integer = 0 To fieldNames.Length - 1
            lastValues(i) = sourceRow(fieldNames(i))
        Next
    End Sub
    ''' <summary>
    ''' Columns.Add with no arguments creates one String column with a default name, so items are
    ''' set by index 0. Each element becomes one row in array order; duplicates are kept, and an
    ''' empty array gives a table with the column but no rows.
    ''' </summary>
    Function ArrayToDatatable(ByVal sList() As String) As DataTable
        Dim dt As DataTable = New DataTable

        dt.Columns.Add()
        For Each item As String In sList
            Dim row As DataRow = dt.NewRow()
            row(0) = item
            dt.Rows.Add(row)

        Next

        Return dt

    End Function

    ''' <summary>
    ''' When the grid is bound directly to a DataTable, that same instance is returned, so edits to
    ''' it reach the grid's data. Otherwise a new table gets one column per grid column, named by
    ''' header text, and two equal header texts make Columns.Add throw. Rows.Count includes the
    ''' new-row placeholder when the grid allows adding rows, so that row is copied as well.
    ''' </summary>
    Function DgvToDt(ByVal dgv As DataGridView) As DataTable
        Dim datTab As New DataTable
        datTab = TryCast(dgv.DataSource, DataTable)
        If datTab Is Nothing Then
            datTab = New DataTable
            For i As Integer = 0 To dgv.Columns.Count - 1
                Dim datCol As New DataColumn(dgv.Columns(i).HeaderText)
                datTab.Columns.Add(datCol)
            Next
            For dgvRow As Integer = 0 To dgv.Rows.Count - 1
                Dim datRow As DataRow = datTab.NewRow
                For dgvCol As Integer = 0 To dgv.Columns.Count - 1
                    datRow(dgvCol) = dgv.Rows(dgvRow).Cells(dgvCol).Value
                Next
                datTab.Rows.Add(datRow)
            Next
        End If
        Return datTab

    End Function
    ''' <summary>
    ''' For each table, builds a comma-joined header and then one line per row. Each value gets a
    ''' leading comma that Mid(sBuf, 2) drops, and the buffer is reset after each line. Exceptions
    ''' go to Logger.Error.
    ''' </summary>
    Sub DebugPrintDataSet(ByRef ds As DataSet)
        Try
            Dim iCol As Integer
            Dim sBuf As String = ""
            For Each oTable As DataTable In ds.Tables
                For Each oColumn As DataColumn In oTable.Columns
                    sBuf = sBuf + "," & oColumn.ColumnName
                Next
                sBuf = Mid(sBuf, 2)
                sBuf = ""
                For Each oRow As DataRow In oTable.Rows
                    iCol = 0
                    For Each oColumn As DataColumn In oTable.Columns
                        sBuf = sBuf + "," & oRow(iCol).ToString
                        iCol = iCol + 1
                    Next
                    sBuf = Mid(sBuf, 2)
                    sBuf = ""
                Next
            Next
        Catch ex As Exception
            Logger.Error(ex, "", 0)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the column names, then one line per row, to the debug output; Debug.Print only writes
    ''' in builds where DEBUG is defined. Columns A and B build ",A,B", and Mid(sBuf, 2) prints it
    ''' as "A,B". Values containing commas are not quoted. Exceptions go to Logger.Error instead of
    ''' being raised.
    ''' </summary>
    Sub DebugPrintDataTable(ByRef dt As DataTable)
        Try
            Dim iCol As Integer
            Dim sBuf As String = ""
            For Each oColumn As DataColumn In dt.Columns
                sBuf = sBuf + "," & oColumn.ColumnName
            Next
            sBuf = Mid(sBuf, 2)
            Debug.Print(sBuf)
            sBuf = ""
            For Each oRow As DataRow In dt.Rows
                iCol = 0
                For Each oColumn As DataColumn In dt.Columns
                    sBuf = sBuf + "," & oRow(iCol).ToString
                    iCol = iCol + 1
                Next
                sBuf = Mid(sBuf, 2)
                Debug.Print(sBuf)
                sBuf = ""
            Next
        Catch ex As Exception
            Logger.Error(ex, "", 0)
        End Try
    End Sub

    Sub DebugPrintDataGridView(ByRef dgv As DataGridView)
        Try
            Dim iCol As Integer
            Dim sBuf As String = ""
            For Each oColumn As DataGridViewColumn In dgv.Columns
                ' The header uses each grid column's Name rather than its HeaderText.
                sBuf = sBuf + "," & oColumn.Name
            Next
            sBuf = Mid(sBuf, 2)
            Debug.Print(sBuf)
            sBuf = ""
            For Each oRow As DataGridViewRow In dgv.Rows
                iCol = 0
                For Each oColumn As DataGridViewColumn In dgv.Columns
                    Try
                        iCol = iCol + 1
                    Catch ex As Exception
                        Debugger.Break()
                    End Try
                Next
                sBuf = Mid(sBuf, 2)
                Debug.Print(sBuf)
                sBuf = ""
            Next
        Catch ex As Exception
            Logger.Error(ex, "", 0)
        End Try
    End Sub
    ''' <summary>
    ''' Rows are enumerated through the view, so they appear in its current sort order and only
    ''' those its RowFilter and RowStateFilter let through; values are read by column ordinal of the
    ''' underlying table.
    ''' </summary>
    Sub DebugPrintDataView(ByRef dv As DataView)
        Try
            Dim iCol As Integer
            Dim sBuf As String = ""

            'DataViews have columns, and DataViewRows have items which correspond
            'to those columns

            For Each oColumn As DataColumn In dv.Table.Columns
                sBuf = sBuf + ","
            Next
            sBuf = Mid(sBuf, 2)
            Debug.Print(sBuf)
            sBuf = ""
            For Each oRow As DataRowView In dv
                iCol = 0
                For Each oColumn As DataColumn In dv.Table.Columns
                    sBuf = sBuf + "," & oRow.Item(iCol).ToString
                    iCol = iCol + 1
                Next
                sBuf = Mid(sBuf, 2)
                Debug.Print(sBuf)
                sBuf = ""
            Next
        Catch ex As Exception
            Logger.Error(ex, "", 0)
        End Try

    End Sub
    Sub DebugPrintColumns(ByRef dt As DataTable)
        Try
            Dim iCol As Integer
            iCol = 0
            For Each oColumn As DataColumn In dt.Columns
                iCol = iCol + 1
            Next
        Catch ex As Exception
            Logger.Error(ex, "", 0)
        End Try
    End Sub
    ''' <summary>
    ''' Joins the names with commas and splits them again, keeping column order. With no columns
    ''' sCols stays empty and Substring(1) throws ArgumentOutOfRangeException, and a column name
    ''' that itself contains a comma comes back as two entries.
    ''' </summary>
    Function ColumnsToArray(dt As DataTable) As String()
        Dim sCols As String = ""
        For Each oColumn As DataColumn In dt.Columns
            sCols = sCols + "," & oColumn.ColumnName
        Next
        sCols = sCols.Substring(1)
        Return sCols.Split(",")
    End Function

    ''' <summary>
    ''' Trims leading and trailing whitespace from every value of every String column. DBNull cells
    ''' become empty strings because DBNull.ToString returns an empty string. Any exception is
    ''' swallowed and ends the loop, leaving the remaining columns untrimmed.
    ''' </summary>
    Sub TrimForDB4(ByRef dt As DataTable)
        Try
            For Each oColumn As DataColumn In dt.Columns
                If oColumn.DataType Is Type.GetType("System.String") Then
                    For Each oRow As DataRow In dt.Rows
                        oRow(oColumn) = oRow(oColumn).ToString.Trim
                    Next
                End If
            Next
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' An empty array returns Nothing rather than an empty table. The schema is cloned from the
    ''' first row's table, so all rows are expected to share it; ImportRow keeps each row's values
    ''' and RowState.
    ''' </summary>
    Function DataRowToDataTable(ByRef drs As DataRow()) As DataTable
        Dim dt As DataTable = Nothing
        If drs.Length > 0 Then
            dt = drs(0).Table.Clone()
            For Each dr As DataRow In drs
                dt.ImportRow(dr)
            Next
        End If
        Return dt
    End Function

    ''' <summary>
    ''' Sets CaseSensitive on dt itself, so the setting stays on the table and affects its later
    ''' Select and view comparisons. A new view sorted on sSortField is searched with Find, which
    ''' matches the sort key exactly. The result is a DataRowView of that temporary view, or Nothing
    ''' when no row matches.
    ''' </summary>
    Function FindFirstMatchingRowSort(ByRef dt As DataTable, ByVal sSortField As String, ByVal sSearchValue As String, Optional bCaseSensitive As Boolean = False) As System.Data.DataRowView
        dt.CaseSensitive = bCaseSensitive
        Dim dv As DataView = New DataView(dt, "", sSortField, DataViewRowState.CurrentRows)
        Dim itemIndex As Integer = dv.Find(sSearchValue)
        If itemIndex > -1 Then
            Return dv(itemIndex)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Scans dt.Rows in stored order and returns the position of the first row whose trimmed cell
    ''' text equals Value; only the cell side is trimmed. Convert.ToString turns DBNull into an
    ''' empty string, and VB string comparison treats Nothing as equal to an empty string, so a
    ''' Nothing or empty Value matches a blank or null cell.
    ''' </summary>
    Function FindTbRowByCellValueNoSort(dt As DataTable, ColumnName As String, Value As Object) As Integer

        Dim Index As Integer = -1
        Dim vlu As String = CType(Value, String)
        For Each dr As DataRow In dt.Rows
            Index = Index + 1
            If Trim(Convert.ToString(dr(ColumnName))) = vlu Then
                Return Index
            End If
        Next
        Return -1
    End Function


    ''' <summary>
    ''' Same view setup as FindFirstMatchingRowSort, including the lasting change to
    ''' dt.CaseSensitive, but FindRows returns every row with the key, or an empty array when none
    ''' match.
    ''' </summary>
    Function FindAllMatchingRowsSort(ByRef dt As DataTable, ByVal sSortField As String, ByVal sSearchValue As String, Optional bCaseSensitive As Boolean = False) As System.Data.DataRowView()
        dt.CaseSensitive = bCaseSensitive
        Dim dv As DataView = New DataView(dt, "", sSortField, DataViewRowState.CurrentRows)
        Dim itemIndexes As DataRowView() = dv.FindRows(sSearchValue)
        Return itemIndexes
    End Function

    ''' <summary>
    ''' Sorting DefaultView changes the table's default view for everything that uses it. The index
    ''' is a position in that sorted view, not in dtTable.Rows, and is -1 when no row matches.
    ''' </summary>
    Function FindRowIndexAndSort(dtTable As DataTable, sColumnName As String, sValue As String) As Integer
        dtTable.DefaultView.Sort = sColumnName
        Dim index As Integer = dtTable.DefaultView.Find(sValue)
        Return index
    End Function

    ''' <summary>
    ''' After sorting the view, SortTable rewrites Table's rows in order of the same column, so
    ''' Table.Rows follows that sort as well; the returned index is still the view position from
    ''' Find, or -1.
    ''' </summary>
    Function FindRowIndexAndSortTable(ByRef Table As DataTable, ColumnName As String, Value As String) As Integer
        Dim dv As DataView = Table.DefaultView
        dv.Sort = ColumnName
        SortTable(Table, ColumnName)
        Dim Index As Integer = dv.Find(Value)
        Return Index

    End Function

    ''' <summary>
    ''' Copies the table, empties it, then re-imports the copy's rows ordered by column. Select with
    ''' no row-state argument returns current rows only, so rows marked Deleted are dropped;
    ''' ImportRow keeps each row's RowState, so Added and Modified rows keep their state.
    ''' </summary>
    Sub SortTable(ByRef mytable As DataTable, column As String)
        Dim dt As DataTable = New DataTable()
        dt = mytable.Copy()
        mytable.Clear()
        Dim dr As DataRow
        For Each dr In dt.Select("", column)
            mytable.ImportRow(dr)
        Next
        dt.Clear()
    End Sub

    ''' <summary>
    ''' Like FindRowIndexAndSort: sorts the table's DefaultView in place and returns the view
    ''' position of the match, or -1.
    ''' </summary>
    Function LocateValueInColumn(Table As DataTable, ColumnName As String, Value As String) As Integer
        Dim dv As DataView = Table.DefaultView
        dv.Sort = ColumnName
        Dim Index As Integer = dv.Find(Value)
        Return Index
    End Function

    ''' <summary>
    ''' Leaves out the new-row placeholder that the grid shows while AllowUserToAddRows is True.
    ''' Example: five data rows plus the placeholder give RowCount 6 and a result of 5.
    ''' </summary>
    Function GetRowCount(Grid As DataGridView) As Integer
        Dim counter As Integer
        If Grid.AllowUserToAddRows = True Then
            counter = Grid.RowCount - 1
        Else
            counter = Grid.RowCount
        End If
        Return counter
    End Function

    ''' <summary>
    ''' When user-added rows are allowed, the last row is the placeholder, and it is subtracted from
    ''' the selected-state count if it is selected; otherwise SelectedRows.Count is used as it is.
    ''' </summary>
    Function GetSelectedRowsCount(Grid As DataGridView) As Integer
        Dim counter As Integer
        If Grid.AllowUserToAddRows = True Then
            If Grid.Rows(Grid.Rows.Count - 1).Selected = True Then
                counter = Grid.Rows.GetRowCount(DataGridViewElementStates.Selected) - 1
            Else
                counter = Grid.Rows.GetRowCount(DataGridViewElementStates.Selected)
            End If
        Else
            counter = Grid.SelectedRows.Count
        End If
        Return counter
    End Function

    ''' <summary>
    ''' Returns the Index of the first grid row whose three trimmed cell texts equal the three
    ''' values, or -1. And, not AndAlso, evaluates all three comparisons on every row. Null cells
    ''' read as empty strings and match Nothing values, and the new-row placeholder is scanned too.
    ''' </summary>
    Function FindGridRowByCellValue(Grid As DataGridView, ColumnName1 As String, ColumnName2 As String, ColumnName3 As String, Value1 As Object, Value2 As Object, Value3 As Object) As Integer
        Dim vlu1 As String = CType(Value1, String)
        Dim vlu2 As String = CType(Value2, String)
        Dim vlu3 As String = CType(Value3, String)
        For Each dr As DataGridViewRow In Grid.Rows

            If Trim(Convert.ToString(dr.Cells(ColumnName1).Value)) = vlu1 And Trim(Convert.ToString(dr.Cells(ColumnName2).Value)) = vlu2 And Trim(Convert.ToString(dr.Cells(ColumnName3).Value)) = vlu3 Then

                Return dr.Index
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Single-column form of the search above: first row whose trimmed cell text equals Value, or
    ''' -1; a column name not in the grid makes Cells throw.
    ''' </summary>
    Function FindGridRowByCellValue(Grid As DataGridView, ColumnName As String, Value As Object) As Integer
        Dim vlu As String = CType(Value, String)
        For Each dr As DataGridViewRow In Grid.Rows
            If Trim(Convert.ToString(dr.Cells(ColumnName).Value)) = vlu Then
                Return dr.Index
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Joins two tables in memory on LeftColumn = RightColumn for JoinType INNER, LEFT, RIGHT or
    ''' FULL; other values throw ApplicationException. The result has the left table's columns and
    ''' then the right table's, each named Table_Column, e.g. Orders.Id becomes Orders_Id. A table
    ''' passed with an empty TableName is renamed __LEFTTABLE__ or __RIGHTTABLE__ in place and keeps
    ''' that name after the call.
    ''' </summary>
    Function JoinTables(LeftTable As DataTable, RightTable As DataTable, LeftColumn As String, RightColumn As String,
                         JoinType As String) As System.Data.DataTable


        ds = New DataSet()
        Dim dr, currentRow, SecondRow, SavedRow As DataRow
        Dim Rows() As DataRow
        Dim Table As DataTable
        ' The copies are registered in ds so BuildTempTable can read column types by table name;
        ' two inputs with the same non-empty name clash here, since a DataSet holds each name
        ' once.
        Dim LeftTbl As DataTable = LeftTable.Copy()
        Dim RightTbl As DataTable = RightTable.Copy()
        ds.Tables.Add(LeftTbl)
        ds.Tables.Add(RightTbl)

        'Inject our tables into the chain
        If RightTable.TableName = "" Then
            ' An unnamed table can't be found by name, so the caller's table is named and added
            ' itself; a table already owned by another DataSet can't be added and throws.
            RightTable.TableName = "__RIGHTTABLE__"
            ds.Tables.Add(RightTable)
        End If

        If LeftTable.TableName = "" Then
            LeftTable.TableName = "__LEFTTABLE__"
            ds.Tables.Add(LeftTable)
        End If


        '    Build the column list of both tables.

        ColumnList = New ArrayList()
        Dim dc As DataColumn
        ' Left entries come first, which sets the left-then-right column order of the result
        ' table.
        For Each dc In LeftTable.Columns
            ColumnList.Add(LeftTable.TableName & "." & dc.ColumnName)
        Next
        For Each dc In RightTable.Columns
            ColumnList.Add(RightTable.TableName & "." & dc.ColumnName)
        Next

        Dim JoinParentTable, JoinChildTable As DataTable
        Dim JoinTbl As DataTable
        '      Start with a temp table from which we'll copy
        JoinTbl = BuildTempTable()
        JoinParentTable = LeftTable
        JoinChildTable = RightTable
        Dim RelationColumn, TableColumn As String

        RelationColumn = LeftColumn
        TableColumn = RightColumn

        ' RIGHT runs as a LEFT join with the tables and key columns swapped, so the right table
        ' drives the rows; JoinTbl was already built from ColumnList, so its columns stay left
        ' then right.
        Select Case JoinType
            Case "INNER", "LEFT"
            Case "RIGHT"
                '            Swap the logic around for the 'RIGHT' case
                JoinParentTable = RightTable
                JoinChildTable = LeftTable
                RelationColumn = RightColumn
                TableColumn = LeftColumn
                JoinType = "LEFT"
            Case "FULL"
                '            This is an outer join, so we'll need 2 left joins.
                '            We'll start off with one left join, then append the rows
                '            of the reversed left join that have no left match.
                '            Make the first Left Join

                Table = JoinTables(RightTable, LeftTable, RightColumn, LeftColumn, "LEFT")
                ' FULL runs two LEFT joins: Table is driven by the right table and JoinTbl by the
                ' left. Each recursive call rebuilds ds and ColumnList, and this case returns at
                ' once rather than running the code below on that replaced state.
                JoinTbl = JoinTables(LeftTable, RightTable, LeftColumn, RightColumn, "LEFT")
                ' Rows of the reversed join whose left key column is null are right rows with no
                ' left match. ImportRow copies them into JoinTbl by column name, since both
                ' results use the same Table_Column names in a different order. Example: right
                ' keys 1 and 2 with left key 1 append only the row for key 2.
                Rows = Table.Select(TabColName(LeftTable.TableName, LeftColumn) & " is null")
                For Each SecondRow In Rows
                    JoinTbl.ImportRow(SecondRow)
                Next
                Return JoinTbl
            Case Else
                Throw New ApplicationException("SQL syntax error: Unknown Join type '" & JoinType & "'")
        End Select

        '    Insert copies of the 2 tables.
        ds = New DataSet()
        ' Index 0 is the driving table and index 1 the table matched against it; the relation and
        ' the row loop below depend on this order.
        ds.Tables.Add(JoinParentTable.Copy())
        ds.Tables.Add(JoinChildTable.Copy())

        '    Add the relationship between our 2 tables
        Try
            ' In this relation ds.Tables(1) is the parent side and ds.Tables(0) the child, so each
            ' driving row's GetParentRows returns its matches. Passing False creates no
            ' constraints, so the matched key need not be unique and one-to-many matches are
            ' allowed. Failures are logged.
            ds.Relations.Add(New DataRelation("__RELATIONSHIP__",
                                ds.Tables(1).Columns(TableColumn),
                                ds.Tables(0).Columns(RelationColumn), False))
        Catch ex As Exception
            Logger.Error(ex, "", 0)
        End Try
        '    Loop through and add all the rows.

        SavedRow = JoinTbl.NewRow()

        ' ChildColumnList holds the driving table's column names and ParentColumnList the matched
        ' table's, both read back from ColumnList.
        Dim ChildColumnList As ArrayList = GetTableColumns(JoinParentTable.TableName)
        Dim ParentColumnList As ArrayList = GetTableColumns(JoinChildTable.TableName)
        Dim ColumnNumber As Integer
        For Each dr In ds.Tables(0).Rows
            ' Empty when the row has no match, which gives UBound -1 below.
            Rows = dr.GetParentRows("__RELATIONSHIP__")

            '        If the operation is an INNER JOIN and there are no rows, then don't add a row

            If UBound(Rows) >= 0 Or JoinType <> "INNER" Then
                currentRow = JoinTbl.NewRow()
                ' For the renamed left table, whose columns come first in JoinTbl, values go in by
                ' position through ItemArray, which fills the leading columns; any other driving
                ' table is mapped by name through TabColName.
                If JoinParentTable.TableName = "__LEFTTABLE__" Then
                    currentRow.ItemArray = dr.ItemArray
                Else
                    For Each ColumnName As String In ChildColumnList
                        currentRow(TabColName(JoinParentTable.TableName, ColumnName)) = dr(ColumnName)
                    Next
                End If

                Select Case UBound(Rows)
                    Case -1
                        JoinTbl.Rows.Add(currentRow)
                    Case 0
                        '                Get the second row
                        SecondRow = Rows(0)
                        If JoinChildTable.TableName = "__RIGHTTABLE__" Then
                            For ColumnNumber = 0 To JoinChildTable.Columns.Count - 1
                                ' Copies by ordinal into the right table's columns, which follow the
                                ' left table's, and fills only cells that are still DBNull.
                                If IsDBNull(currentRow(LeftTable.Columns.Count + ColumnNumber)) Then
                                    currentRow(LeftTable.Columns.Count + ColumnNumber) = SecondRow(ColumnNumber)
                                End If
                            Next
                        Else
                            For Each ColumnName As String In ParentColumnList

                                currentRow(TabColName(JoinChildTable.TableName, ColumnName)) = SecondRow(ColumnName)

                            Next
                        End If
                        JoinTbl.Rows.Add(currentRow)
                    Case Else
                        '                This was a one-to-many join.  Duplicate the parent row for every child row.
                        SavedRow.ItemArray = currentRow.ItemArray
                        ' Example: a left row with Id 1 and two right rows with key 1 add two
                        ' output rows that are identical in the left columns.
                        For Each SecondRow In Rows

                            '                    Start from a copy of the parent row
                            currentRow = JoinTbl.NewRow()
                            currentRow.ItemArray = SavedRow.ItemArray
                            If JoinChildTable.TableName = "__RIGHTTABLE__" Then
                                For ColumnNumber = 0 To JoinChildTable.Columns.Count - 1
                                    If IsDBNull(currentRow(LeftTable.Columns.Count + ColumnNumber)) Then
                                        currentRow(LeftTable.Columns.Count + ColumnNumber) = SecondRow(ColumnNumber)
                                    End If
                                Next
                            Else
                                For Each ColumnName As String In ParentColumnList
                                    currentRow(TabColName(JoinChildTable.TableName, ColumnName)) = SecondRow(ColumnName)
                                Next
                            End If
                            JoinTbl.Rows.Add(currentRow)
                        Next
                End Select
            End If
        Next
        '    Remove the relationship.
        ds.Relations.Remove("__RELATIONSHIP__")

        '    Conditionally remove our temp tables
        If LeftTable.TableName = "__LEFTTABLE__" Then
            ' Only tables carrying the placeholder names are detached from the DataSet they were
            ' added to; they keep those names afterwards.
            LeftTable.DataSet?.Tables.Remove(LeftTable)
        End If
        If RightTable.TableName = "__RIGHTTABLE__" Then
            RightTable.DataSet?.Tables.Remove(RightTable)
        End If
        Return JoinTbl

    End Function
    Private Function BuildTempTable() As DataTable
        'Build a temp table with the structure of the left and right table, but with it's own name
        Dim tableName, ColumnName As String
        Dim col, leftCol As DataColumn
        Dim JoinTemp As DataTable
        JoinTemp = New DataTable()

        ' Entries without a table part get an Integer column. Others are named Table_Column and
        ' copy DataType and MaxLength from the named table in ds.
        For Each buf As String In ColumnList
            tableName = ParseNextToLastDot(buf)
            ColumnName = ParseLastDot(buf)
            If tableName = "" Then
                col = New DataColumn(ColumnName)
                col.DataType = GetType(Integer)
            Else
                ' The table part must name a table added to ds by JoinTables; otherwise Tables
                ' returns Nothing and this line throws.
                leftCol = ds.Tables(tableName).Columns(ColumnName)
                col = New DataColumn(TabColName(tableName, ColumnName))
                col.DataType = leftCol.DataType
                col.MaxLength = leftCol.MaxLength
            End If
            JoinTemp.Columns.Add(col)
        Next

        '    Return the table
        Return JoinTemp
    End Function

    ' Return the NextToLast from a dot seperated string
    Public Function ParseNextToLastDot(buf As String) As String
        '    First, get the Table.ColumnName string put together
        ParseNextToLastDot = ""
        Dim bufArray As String()
        ' IndexOf must be above 0, so a string with no dot, or only a leading dot, returns empty.
        ' Example: "Orders.Id" gives "Orders"; "a.b.c" splits into three parts and gives "b".
        If buf.IndexOf(".") > 0 Then
            bufArray = buf.Split(".")
            ParseNextToLastDot = bufArray(UBound(bufArray) - 1)
        End If
    End Function
    ' Return the ColumnName from a dot seperated string
    Public Function ParseLastDot(buf As String) As String
        '    First, get the Table.ColumnName string put together
        Dim bufArray As String()
        ' Same dot test as ParseNextToLastDot: "Orders.Id" gives "Id", while "Id" or ".Id" comes
        ' back unchanged.
        If buf.IndexOf(".") > 0 Then
            bufArray = buf.Split(".")
            ParseLastDot = bufArray(UBound(bufArray))
        Else
            ParseLastDot = buf
        End If
    End Function

    ''' <summary>
    ''' Returns, in ColumnList order, the column parts of entries whose table part equals Table
    ''' exactly; a table absent from ColumnList yields an empty list.
    ''' </summary>
    Private Function GetTableColumns(Table As String) As ArrayList
        'Given a table name, return the column list

        Dim ReturnList As New ArrayList()
        Dim tempTable, tempCol As String
        For Each buf As String In ColumnList
            tempTable = ParseNextToLastDot(buf)
            tempCol = ParseLastDot(buf)
            If tempTable = Table Then
                ReturnList.Add(tempCol)
            End If
        Next
        Return ReturnList
    End Function

    ''' <summary>
    ''' Spaces in each part become underscores and leading or trailing square brackets are stripped,
    ''' then the parts are joined with an underscore: "[Order Lines]" and "Line No" give
    ''' "Order_Lines_Line_No". BuildTempTable and JoinTables both name columns through this, so
    ''' their names agree.
    ''' </summary>
    Private Function TabColName(TableName As String, ColumnName As String) As String
        Return TableName.Replace(" ", "_").Trim("[]".ToCharArray) & "_" & ColumnName.Replace(" ", "_").Trim("[]".ToCharArray)
    End Function

    ''' <summary>
    ''' Adds a row holding sNewValue in sFieldName only when no row has that value yet, and reports
    ''' whether it added one. The filter doubles single quotes, so O'Brien becomes 'O''Brien', and
    ''' treats Nothing as an empty string. Matching follows dt.CaseSensitive, False by default, so
    ''' "abc" counts as present when "ABC" exists.
    ''' </summary>
    Function AddValueToDtIfDistinct(dt As DataTable, sFieldName As String, sNewValue As String) As Boolean
        If Not dt.Select(sFieldName & "='" & If(sNewValue, "").Replace("'", "''") & "'").Length > 0 Then
            Dim dataRow As DataRow
            ' Rows.Add with no values adds a row of column defaults; only sFieldName is then set.
            dataRow = dt.Rows.Add()
            dataRow(sFieldName) = sNewValue
            Return True
        End If
        Return False
    End Function
End Module
