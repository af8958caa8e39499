Imports BatchPlotDWG

''' <summary>
''' The data-set helpers of clsDataSetUtility: JoinTables (INNER, LEFT, RIGHT, FULL) and the
''' search of a table column.
''' </summary>
Public Class DataSetUtilityTests

    ' A table of String columns (an "Qty" column is Integer), with its rows.
    Private Shared Function Table(sName As String, asColumns() As String, ParamArray aaoRows()() As Object) As DataTable
        Dim dt As New DataTable(sName)
        For Each sColumn As String In asColumns
            dt.Columns.Add(sColumn, If(sColumn = "Qty", GetType(Integer), GetType(String)))
        Next
        For Each aoRow() As Object In aaoRows
            dt.Rows.Add(aoRow)
        Next
        Return dt
    End Function

    ' Each row as its values joined by "|" (DBNull as "").
    Private Shared Function Rows(dt As DataTable) As String()
        Return dt.Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)).ToArray()
    End Function

    <Fact>
    Public Sub JoinTables_NamedTables_MatchRowsInEachJoinType()
        Dim dtParts As DataTable = Table("Parts", {"PartNo", "Name"}, {"P1", "Bolt"}, {"P2", "Nut"})
        Dim dtStock As DataTable = Table("Stock", {"PartNo", "Qty"}, {"P1", 5}, {"P3", 7})

        ' The key column has the same name in both tables.
        Dim dtInner As DataTable = JoinTables(dtParts, dtStock, "PartNo", "PartNo", "INNER")
        Assert.Equal({"Parts_PartNo", "Parts_Name", "Stock_PartNo", "Stock_Qty"}, dtInner.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName))
        Assert.Equal({"P1|Bolt|P1|5"}, Rows(dtInner))

        Assert.Equal({"P1|Bolt|P1|5", "P2|Nut||", "||P3|7"}, Rows(JoinTables(dtParts, dtStock, "PartNo", "PartNo", "FULL")))

        ' Key columns of different names.
        Dim dtOrders As DataTable = Table("Orders", {"Part", "Qty"}, {"P1", 5}, {"P3", 7})
        Assert.Equal({"P1|Bolt|P1|5", "||P3|7"}, Rows(JoinTables(dtParts, dtOrders, "PartNo", "Part", "RIGHT")))
    End Sub

    <Fact>
    Public Sub JoinTables_UnnamedTables_LeftJoinFillsTheRightColumns()
        Dim dtParts As DataTable = Table("", {"PartNo", "Name"}, {"P1", "Bolt"}, {"P2", "Nut"})
        Dim dtStock As DataTable = Table("", {"PartNo", "Qty"}, {"P1", 5}, {"P3", 7})

        Assert.Equal({"P1|Bolt|P1|5", "P2|Nut||"}, Rows(JoinTables(dtParts, dtStock, "PartNo", "PartNo", "LEFT")))
        ' The caller's tables are let go again.
        Assert.Null(dtParts.DataSet)
        Assert.Null(dtStock.DataSet)
    End Sub

    <Fact>
    Public Sub FindTbRowByCellValueNoSort_PassesEmptyCells()
        Dim dt As DataTable = Table("Files", {"Name"}, {DBNull.Value}, {" B202 "})
        Assert.Equal(1, FindTbRowByCellValueNoSort(dt, "Name", "B202"))
    End Sub

End Class
