Imports BatchPlotDWG
Imports System.Windows.Forms

Public Class ExcelTests
    Inherits AcadTestSession

    <Fact>
    Public Sub ExportToExcel_WritesTheGridUnderBoldTitles_AndEndsWithoutException()
        Environment.SetEnvironmentVariable("BATCHPLOT_EXCEL_OUT", Path.Combine(Path.GetTempPath(), "ExcelTests_out"))
        Dim dgv As New DataGridView With {.AllowUserToAddRows = False}
        dgv.Columns.Add("Path and File Name", "Path and File Name")
        dgv.Columns.Add("Status", "Status")
        dgv.Rows.Add("/tmp/d/A101.dwg", "Printed OK.")
        dgv.Rows.Add("/tmp/d/B202.dwg", "File not found.")
        ' OK to the "Finished exporting" message.
        Using oCloser As Timer = Closer("OK")
            Call New clsDGV_to_XLS("").WriteDataGridViewToXLS_COM(dgv, Nothing, "")
        End Using

        Dim oExcel As New clsExcel
        Assert.Equal(1, oExcel.ConnectToExcel(True, True, False, False))
        oExcel.MySheet = "1"
        Dim sStatus() As String = Nothing
        oExcel.ReadColumn("B", sStatus, 1, 0)
        Assert.Equal({"Status", "Printed OK.", "File not found."}, sStatus.Skip(1))
        Assert.True(oExcel.MySheet.Cells(1, 2).Font.Bold)
    End Sub

End Class
