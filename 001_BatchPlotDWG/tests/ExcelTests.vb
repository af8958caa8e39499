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
            Call New clsDGV_to_XLS(New Button).WriteDataGridViewToXLS_COM(dgv, Nothing, "")
        End Using

        Dim oExcel As New clsExcel
        Assert.Equal(1, oExcel.ConnectToExcel(True, True, False, False))
        oExcel.MySheet = "1"
        Dim sStatus() As String = Nothing
        oExcel.ReadColumn("B", sStatus, 1, 0)
        Assert.Equal({"Status", "Printed OK.", "File not found."}, sStatus.Skip(1))
        Assert.True(oExcel.MySheet.Cells(1, 2).Font.Bold)
    End Sub

    ''' <summary>
    ''' Both exports (right click, and left click with links) write every cell: of a column whose
    ''' header is not its name, and after an empty cell of a row.
    ''' </summary>
    <Fact>
    Public Sub ExportToExcel_WritesEveryCell_UnderHeadersOtherThanTheColumnNames_AndAfterAnEmptyCell()
        Environment.SetEnvironmentVariable("BATCHPLOT_EXCEL_OUT", Path.Combine(Path.GetTempPath(), "ExcelTests_out"))
        Dim dgv As New DataGridView With {.AllowUserToAddRows = False}
        dgv.Columns.Add("File", "Path and File Name")
        dgv.Columns.Add("Status", "Result")
        dgv.Rows.Add(Nothing, "Printed OK.")
        dgv.Rows.Add("/tmp/d/B202.dwg", "File not found.")
        For Each bLinks As Boolean In {False, True}
            Using oCloser As Timer = Closer("OK")
                If bLinks Then
                    Call New clsDGV_to_XLS(New Button).WriteDataGridViewToXLS_COM(dgv, 0, 0)
                Else
                    Call New clsDGV_to_XLS(New Button).WriteDataGridViewToXLS_COM(dgv, Nothing, "")
                End If
            End Using

            Dim oExcel As New clsExcel
            Assert.Equal(1, oExcel.ConnectToExcel(True, True, False, False))
            oExcel.MySheet = "1"
            Dim sFiles() As String = Nothing, sStatus() As String = Nothing
            oExcel.ReadColumn("A", sFiles, 1, 0)
            oExcel.ReadColumn("B", sStatus, 1, 0)
            Assert.Equal({"Path and File Name", "", "/tmp/d/B202.dwg"}, sFiles.Skip(1))
            Assert.Equal({"Result", "Printed OK.", "File not found."}, sStatus.Skip(1))
        Next
    End Sub

    ''' <summary>A sheet number beyond the workbook's sheets gives Nothing, and Excel shows and takes input again.</summary>
    <Fact>
    Public Sub ImportSheetData_ASheetTheWorkbookLacks_GivesNothing_AndExcelIsShownAgain()
        Dim sBook As String = Path.Combine(Folder, "one-sheet.xlsx")
        Using oBook As New ClosedXML.Excel.XLWorkbook
            oBook.AddWorksheet("Sheet1").Cell(1, 1).Value = "A101.dwg"
            oBook.SaveAs(sBook)
        End Using
        Dim oExcel As New clsExcel
        Assert.Equal(1, oExcel.ConnectToExcel(True, True, False, True))

        Assert.Null(oExcel.ImportSheetData(sBook, 2))
        Assert.True(oExcel.ExcelApp.Visible)
        Assert.True(oExcel.ExcelApp.Interactive)
    End Sub

    ''' <summary>A user's Excel session (stubs/excel, started outside this process) and any other are ended.</summary>
    <Fact>
    Public Sub CloseAllExcelSessions_EndsEachRunningExcel()
        Dim sStub As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../../stubs/excel"))
        Dim oShell As Process = Process.Start(New ProcessStartInfo("/bin/sh", "-c '""$0"" >/dev/null & echo $!' " & sStub) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Dim iPid As Integer = CInt(oShell.StandardOutput.ReadLine())
        Dim Running = Function() Process.GetProcessesByName("EXCEL").Any(Function(p) p.Id = iPid)
        Try
            Dim dtUntil As Date = Date.Now.AddSeconds(10)
            Do Until Running() OrElse Date.Now > dtUntil
                Threading.Thread.Sleep(20)
            Loop
            Dim iSessions As Integer = Process.GetProcessesByName("EXCEL").Length
            Assert.True(Running())

            Assert.Equal(iSessions, CInt(New clsExcel().CloseAllExcelSessions()))
            dtUntil = Date.Now.AddSeconds(5)
            Do While Running() AndAlso Date.Now < dtUntil
                Threading.Thread.Sleep(20)
            Loop
            Assert.False(Running())
        Finally
            If Running() Then Process.GetProcessById(iPid).Kill()
            ' No Excel runs now: the next session is a new one.
            AppDomain.CurrentDomain.SetData("ROT:excel.application", Nothing)
        End Try
    End Sub

End Class
