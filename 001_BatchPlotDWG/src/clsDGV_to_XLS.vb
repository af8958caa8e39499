' Exports the rows of a DataGridView to an Excel workbook in one of two ways. The ODBC path
' creates and saves a workbook through clsExcel, then fills its sheets with SQL INSERTs over the
' Excel ODBC driver. The COM path writes every cell directly into clsExcel's open workbook. Both
' paths write a header row on each numbered sheet first, then walk dgv.Rows, moving on to the next
' sheet after a fixed number of rows. Between rows they run Application.DoEvents, raise
' clsDGV_to_XLS_Event with a progress string, and stop early when the button passed to the
' constructor reads "Exit".
Imports System.Data.ODBC
Imports System.IO

Public Class clsDGV_to_XLS
    ''' <summary>
    ''' Raised once per exported row with text such as "Row: 3 of 120", and once with an empty
    ''' string when the row loop ends, so a listener can show and then clear progress.
    ''' </summary>
    Public Event clsDGV_to_XLS_Event(ByVal Text As String)
    ' The Exit/Cancel button itself: its text is read at each check, so a Cancel click during the
    ' export is seen.
    Private m_btnExit As Control

    ''' <summary>
    ''' The control is stored, not copied; every export method compares its Text with "Exit" between
    ''' rows, so the caller must keep that text different from "Exit" while an export should go on.
    ''' </summary>
    Public Sub New(ByVal btnExit As Control)
        m_btnExit = btnExit
    End Sub

    'export to XLS file using ODBC
    Public Sub WriteDataGridViewToXLS_ODBC(ByRef dgv As DataGridView, Optional ByVal sColumnTitles() As String = Nothing)
        Dim sTableName As String
        Dim i As Integer

        Dim UID, PWD, DRIVER, DBQ, DriverId, [ReadOnly] As String
        Dim cnExcel As OdbcConnection
        Dim m_Cmd As ODbcCommand
        Dim ReturnTableList As String

        Dim dia As New SaveFileDialog
        dia.Filter = "xls files (*.xls)|*.xls|All files (*.*)|*.*"
        ' Index 2 preselects "All files"; a name typed without the .xls extension gets one
        ' appended below.
        dia.FilterIndex = 2
        dia.RestoreDirectory = True

        If dia.ShowDialog = DialogResult.OK Then
            If Len(dia.FileName) >= 1 Then
                If Path.GetExtension(dia.FileName).ToLower <> ".xls" Then
                    dia.FileName = dia.FileName & ".xls"
                End If

                'Create excel file
                Dim objExcel As New clsExcel
                Dim lResult As Integer
                ' As the checks treat it, a result of 1 means an existing Excel instance was
                ' attached; any other value falls back to starting a new instance.
                lResult = objExcel.ConnectToExcel(True, True, False, True)
                If lResult <> 1 Then
                    If Not objExcel.StartExcel(True, True, False) Then
                        MsgBox("Cannot start Excel!")
                        Exit Sub
                    End If
                End If

                If Not objExcel.AddWorkbook() Then
                    MsgBox("Cannot create new Excel file!")
                    Exit Sub
                End If


                'initialize variables
                Dim iTotalNumberOfSheets As Integer = CInt(Int(dgv.Rows.Count - 1) / 50000) + 1 'Xls format supports up to 65536 rows
                If iTotalNumberOfSheets < 1 Then iTotalNumberOfSheets = 1
                ' Each given title is later used as the key in row.Cells, which looks cells up by
                ' column Name; titles taken from the headers use the columns' names as keys.
                Dim sCellKeys() As String = sColumnTitles
                ' With no titles given, the display titles come from HeaderText while the cell
                ' keys come from the column names, so the two arrays line up index by index.
                If sColumnTitles Is Nothing Then
                    ReDim Preserve sColumnTitles(0)
                    Dim k As Integer = 0
                    For Each dgvc As DataGridViewColumn In dgv.Columns()
                        k += 1
                        If k > 1 Then
                            ReDim Preserve sColumnTitles(UBound(sColumnTitles) + 1)
                        End If
                        sColumnTitles(UBound(sColumnTitles)) = dgvc.HeaderText
                    Next
                    sCellKeys = dgv.Columns.Cast(Of DataGridViewColumn).Select(Function(c) c.Name).ToArray()
                End If

                Dim s As String = ""
                ' Builds the bracketed column list for the INSERT, e.g. titles "Name" and "Size"
                ' give "[Name],[Size]"; the brackets allow spaces in titles, and the trailing
                ' comma is removed by Mid$ below.
                For i = 0 To UBound(sColumnTitles)
                    s = s & "[" & sColumnTitles(i) & "],"
                Next
                s = Mid$(s, 1, Len(s) - 1)


                'Create new sheets
                Dim j As Integer
                ' Each sheet is named by its number, which is the table name "[n$]" the INSERTs
                ' below address, and its row 1 gets the same titles used in the column list s,
                ' since the driver takes row 1 as the column names.
                For j = iTotalNumberOfSheets To 1 Step -1
                    Call objExcel.AddSheet(j, True)

                    If sColumnTitles Is Nothing Then
                        Dim k As Integer = 0
                        For Each dgvc As DataGridViewColumn In dgv.Columns()
                            k += 1

                            'Create Header
                            objExcel.MyWorkBook.Sheets(CStr(j)).Cells(1, k) = dgvc.HeaderText
                        Next
                    Else
                        For iColumnTitles As Integer = 0 To UBound(sColumnTitles)
                            ' Create Header
                            objExcel.MyWorkBook.Sheets(CStr(j)).Cells(1, iColumnTitles + 1) = sColumnTitles(iColumnTitles)
                        Next
                    End If
                Next

                ' The workbook is closed and every COM reference released and finalized before the
                ' ODBC driver opens the saved file; if saving fails, nothing more is done.
                If objExcel.SaveAs(dia.FileName) Then
                    objExcel.CloseWorkbook(False)
                    objExcel = Nothing
                    Call GC.Collect()
                    Call GC.WaitForPendingFinalizers()

                    ' Use ODBC to write data to sheets
                    Dim sPassword As String = ""
                    DBQ = dia.FileName
                    UID = "UID=;"
                    PWD = "PWD=;"
                    DRIVER = "DRIVER={Microsoft Excel Driver (*.xls)};"
                    DriverId = "DriverId=790;"
                    [ReadOnly] = "ReadOnly=FALSE;"
                    DBQ = "DBQ=" & DBQ

                    ' Excel 97-2003
                    cnExcel = New OdbcConnection
                    ' An empty password is inserted between PWD and DRIVER, and ReadOnly=FALSE is
                    ' what lets the INSERT statements write to the file.
                    cnExcel.ConnectionString = "Provider=MSDASQL.1;" & UID & PWD & sPassword & DRIVER & DriverId & [ReadOnly] & DBQ

                    Dim sColumnNames As String = ""
                    Dim iPageCounter As Integer = 1
                    Try
                        Dim dtrecord As Integer
                        m_Cmd = New ODbcCommand
                        cnExcel.Open()
                        ' dtrecord counts rows from 1 for the progress text; iPageCounter starts
                        ' at 1 and is raised before use, so the first row computes page
                        ' Ceiling(2/50000) = 1.
                        For Each row As DataGridViewRow In dgv.Rows
                            dtrecord = dtrecord + 1
                            iPageCounter += 1
                            Application.DoEvents()
                            ' Exit Sub here still runs the outer Finally, so the ODBC connection
                            ' is closed on cancel, but no header formatting or finish message
                            ' follows.
                            If m_btnExit.Text = "Exit" Then
                                Exit Sub
                            End If

                            RaiseEvent clsDGV_to_XLS_Event("Row: " & dtrecord.ToString & " of " & dgv.Rows.Count.ToString)
                            ' With the counter one ahead of the row number, rows 1 to 49999 land
                            ' on sheet "1" and row 50000 (counter 50001) opens sheet "2".
                            Dim iPageID As Integer = CInt(Math.Ceiling(iPageCounter / 50000))

                            sTableName = iPageID.ToString
                            ReturnTableList = String.Empty
                            Try
                                If row Is Nothing Then
                                    Debugger.Break()
                                End If

                                'Create insert into statement

                                For j = 0 To UBound(sColumnTitles)
                                    ' An empty cell becomes '' so the value count always equals
                                    ' the column count.
                                    If row.Cells(sCellKeys(j)).Value Is Nothing Then
                                        ReturnTableList = ReturnTableList & "'" & String.Empty & "',"
                                    Else
                                        ' Single quotes inside a value are doubled so the literal
                                        ' stays closed, e.g. O'Brien is sent as 'O''Brien'.
                                        ReturnTableList = ReturnTableList & "'" & Replace(row.Cells(sCellKeys(j)).Value.ToString, "'", "''") & "',"
                                    End If
                                Next

                                ReturnTableList = Mid$(ReturnTableList, 1, Len(ReturnTableList) - 1)

                                ' The statement is built from a template whose placeholders are
                                ' filled next, e.g. INSERT INTO [1$] ([Name],[Size]) VALUES
                                ' ('a','b').
                                Dim sSql As String = "INSERT INTO [" & "TABLE_NAME$" & "] (COLUMNS)" & " VALUES (" & ReturnTableList & ")"

                                sSql = Replace(sSql, "TABLE_NAME", sTableName)
                                sSql = Replace(sSql, "COLUMNS", s)

                                'Execute SQL
                                m_Cmd.CommandText = sSql
                                m_Cmd.Connection = cnExcel
                                ' A failing INSERT lands in the inner Catch and only that row is
                                ' skipped; the loop goes on with the next row.
                                m_Cmd.ExecuteNonQuery()

                            Catch ex As Exception
                                'Prevent corrupt rows from killing the export process
                            End Try


                        Next

                        cnExcel.Close()

                        RaiseEvent clsDGV_to_XLS_Event("")

                        ' Opens the finished file with the program associated with .xls before the
                        ' headers are formatted.
                        Process.Start(dia.FileName)

                        'Add font and color to the new sheets
                        objExcel = New clsExcel
                        lResult = objExcel.ConnectToExcel(True, True, False, True)
                        If lResult <> 1 Then
                            If Not objExcel.StartExcel(True, True, False) Then
                                MsgBox("Cannot start Excel!")
                                Exit Sub
                            End If
                        End If

                        ' Formatting goes over the same sheet numbers created earlier and the same
                        ' column count as the titles.
                        For j = iTotalNumberOfSheets To 1 Step -1
                            'Add color to the header cells
                            For iColumnTitles As Integer = 0 To UBound(sColumnTitles)
                                objExcel.MyWorkBook.Sheets(CStr(j)).Cells(1, iColumnTitles + 1).Font.Bold = True
                                objExcel.ColorInterior(1, CStr(iColumnTitles + 1), 15)
                            Next
                        Next
                        MsgBox("Finished exporting to Excel.")

                    Catch ex As Exception
                        clsError.FormatErrorText(ex, "")
                    Finally
                        ' Runs on success, on error and on the cancel exit above, so the
                        ' connection is always closed when the method leaves the Try.
                        cnExcel.Close()
                    End Try
                End If
            End If
        End If
    End Sub

    'export to XLS file using COM
    Public Sub WriteDataGridViewToXLS_COM(ByRef dgv As DataGridView, _
                                Optional ByVal sColumnTitles() As String = Nothing, _
                                Optional ByVal sMsgBoxTitle As String = "")

        Dim objExcel As New clsExcel
        ' The branches treat the result as a count of running Excel processes: above 0 attaches
        ' and adds a new workbook, 0 starts Excel, and any other value does neither.
        Dim lr As Integer = objExcel.IsProcessRunning("excel")

        If lr > 0 Then
            If objExcel.ConnectToExcel(True, True, False, True) < 1 Then
                MsgBox("Cannot connect to Excel!")
                Exit Sub
            End If
            objExcel.AddWorkbook()
        ElseIf lr = 0 Then
            Application.DoEvents()
            If Not objExcel.StartExcel(True, True, False) Then
                MsgBox("Cannot connect to Excel!")
                Exit Sub
            End If
        End If

        'initialize variables
        Dim iTotalNumberOfSheets As Integer = CInt(Int(dgv.Rows.Count / 65000)) + 1 'Xls format supports up to 65536 rows
        If iTotalNumberOfSheets < 1 Then iTotalNumberOfSheets = 1
        If sColumnTitles Is Nothing Then
            For i As Integer = iTotalNumberOfSheets To 1 Step -1
                Call objExcel.AddSheet(CStr(i), True)

                ' Resizing to one element clears the array on every sheet pass, so the final list
                ' holds each column's name once.
                ReDim Preserve sColumnTitles(0)
                Dim iCol As Integer = 0
                For Each dgvc As DataGridViewColumn In dgv.Columns()
                    iCol += 1

                    ' Create Header
                    objExcel.MyWorkBook.Sheets(CStr(i)).Cells(1, iCol) = dgvc.HeaderText
                    objExcel.MyWorkBook.Sheets(CStr(i)).Cells(1, iCol).Font.Bold = True
                    objExcel.ColorInterior(1, CStr(iCol), 15)

                    If iCol > 1 Then
                        ReDim Preserve sColumnTitles(UBound(sColumnTitles) + 1)
                    End If
                    ' Column names, not header text, are kept, because the row loop uses these
                    ' entries as keys into row.Cells; titles passed in by the caller are used as
                    ' keys too, so they must be column names.
                    sColumnTitles(UBound(sColumnTitles)) = dgvc.Name
                Next
            Next
        Else
            For i As Integer = iTotalNumberOfSheets To 1 Step -1
                Call objExcel.AddSheet(CStr(i), True)

                For iColumnTitles As Integer = 0 To UBound(sColumnTitles)
                    objExcel.MyWorkBook.Sheets(CStr(i)).Cells(1, iColumnTitles + 1) = sColumnTitles(iColumnTitles)
                    objExcel.MyWorkBook.Sheets(CStr(i)).Cells(1, iColumnTitles + 1).Font.Bold = True
                    objExcel.ColorInterior(1, CStr(iColumnTitles + 1), 15)
                Next
            Next
        End If

        'Do this in batches of 65000 records
        Dim iRow As Integer = 1
        Dim iSheetNumber As Integer = 1
        Dim k As Integer = 1
        For Each row As DataGridViewRow In dgv.Rows
            ' When iRow reaches 65000 the next row goes to row 2 of the next sheet, so each sheet
            ' holds 64999 data rows in rows 2 to 65000; a grid with exactly 64999 rows still fits
            ' on sheet 1.
            If iRow Mod 65000 = 0 Then
                iRow = 1
                iSheetNumber += 1
            End If
            k += 1
            iRow += 1
            Application.DoEvents()
            ' Exit For, rather than Exit Sub, so a cancelled export still makes Excel visible,
            ' disposes the wrapper and shows the finish message.
            If m_btnExit.Text = "Exit" Then
                Exit For
            End If
            ' k starts at 1 and is raised before use, so k - 1 is the 1-based row number.
            RaiseEvent clsDGV_to_XLS_Event("Row: " & CStr(k - 1) & " of " & dgv.Rows.Count.ToString)
            ' The Try wraps the whole column loop, so an error on one cell skips the remaining
            ' cells of that row only.
            Try
                For iColumnTitles As Integer = 0 To UBound(sColumnTitles)
                    ' A cell whose Value is Nothing is written as an empty string.
                    objExcel.MyWorkBook.Sheets(CStr(iSheetNumber)).Cells(iRow, iColumnTitles + 1) = Convert.ToString(row.Cells(sColumnTitles(iColumnTitles)).Value)
                Next
            Catch ex As Exception
                'Prevent corrupt rows from killing the export process
            End Try
        Next
        RaiseEvent clsDGV_to_XLS_Event("")
        ' Excel is shown before the wrapper is disposed, so the user sees the filled workbook.
        objExcel.ExcelApp.Visible = True
        objExcel.Dispose()
        objExcel = Nothing
        MsgBox("Finished exporting to Excel.", vbInformation, sMsgBoxTitle)
    End Sub

    'export to XLS file using COM
    Public Sub WriteDataGridViewToXLS_COM(ByRef dgv As DataGridView, _
                                    ByVal iLinkOnColumn1 As Integer, _
                                    ByVal iLinkOnColumn2 As Integer, _
                                    Optional ByVal sColumnTitles() As String = Nothing, _
                                    Optional ByVal sMsgBoxTitle As String = "")
        Dim objExcel As New clsExcel
        Dim lr As Integer = objExcel.IsProcessRunning("excel")

        ' Unlike the overload above, this one refuses to run while more than one Excel process is
        ' counted.
        If lr > 1 Then
            MsgBox("You have multiple Excel sessions open!" & vbCrLf & "Please close the extra Excel sessions and try again!")
            Exit Sub
        ElseIf lr = 1 Then
            ' Here only a result of exactly 1 counts as connected.
            If objExcel.ConnectToExcel(True, True, False, True) <> 1 Then
                MsgBox("Cannot connect to Excel!")
                Exit Sub
            End If
            objExcel.AddWorkbook()
        ElseIf lr = 0 Then
            Application.DoEvents()
            If Not objExcel.StartExcel(True, True, False) Then
                MsgBox("Cannot connect to Excel!")
                Exit Sub
            End If
        End If

        'initialize variables
        Dim iTotalNumberOfSheets As Integer = CInt(Int(dgv.Rows.Count / 65000)) + 1 'Xls format supports up to 65536 rows
        If iTotalNumberOfSheets < 1 Then iTotalNumberOfSheets = 1
        If sColumnTitles Is Nothing Then
            For i As Integer = iTotalNumberOfSheets To 1 Step -1
                Call objExcel.AddSheet(CStr(i), True)

                ReDim Preserve sColumnTitles(0)
                Dim iCol As Integer = 0
                For Each dgvc As DataGridViewColumn In dgv.Columns()
                    iCol += 1

                    ' Create Header
                    objExcel.MyWorkBook.Sheets(CStr(i)).Cells(1, iCol) = dgvc.HeaderText
                    objExcel.MyWorkBook.Sheets(CStr(i)).Cells(1, iCol).Font.Bold = True
                    objExcel.ColorInterior(1, CStr(iCol), 15)

                    If iCol > 1 Then
                        ReDim Preserve sColumnTitles(UBound(sColumnTitles) + 1)
                    End If
                    sColumnTitles(UBound(sColumnTitles)) = dgvc.Name
                Next
            Next
        Else
            For i As Integer = iTotalNumberOfSheets To 1 Step -1
                Call objExcel.AddSheet(CStr(i), True)

                For iColumnTitles As Integer = 0 To UBound(sColumnTitles)
                    objExcel.MyWorkBook.Sheets(CStr(i)).Cells(1, iColumnTitles + 1) = sColumnTitles(iColumnTitles)
                    objExcel.MyWorkBook.Sheets(CStr(i)).Cells(1, iColumnTitles + 1).Font.Bold = True
                    objExcel.ColorInterior(1, CStr(iColumnTitles + 1), 15)
                Next
            Next
        End If

        'Do this in batches of 65000 records
        Dim iRow As Integer = 1
        Dim iSheetNumber As Integer = 1
        Dim k As Integer = 1
        For Each row As DataGridViewRow In dgv.Rows
            ' Same batching as the overload above: 64999 data rows per sheet, starting at Excel
            ' row 2.
            If iRow Mod 65000 = 0 Then
                iRow = 1
                iSheetNumber += 1
            End If
            k += 1
            iRow += 1
            Application.DoEvents()
            ' Exit For keeps the shutdown steps below running after a cancel.
            If m_btnExit.Text = "Exit" Then
                Exit For
            End If
            RaiseEvent clsDGV_to_XLS_Event("Row: " & CStr(k - 1) & " of " & dgv.Rows.Count.ToString)
            Try
                For iColumnTitles As Integer = 0 To UBound(sColumnTitles)
                    objExcel.MyWorkBook.Sheets(CStr(iSheetNumber)).Cells(iRow, iColumnTitles + 1) = Convert.ToString(row.Cells(sColumnTitles(iColumnTitles)).Value)
                    ' The cell's own text serves as both the link address and the displayed text,
                    ' e.g. a value "C:\out\a.pdf" links to that path.
                    If iLinkOnColumn1 = iColumnTitles Then
                        objExcel.MyWorkBook.Sheets(CStr(iSheetNumber)).Hyperlinks.Add( _
                            Anchor:=objExcel.MyWorkBook.Sheets(CStr(iSheetNumber)).Cells(iRow, iColumnTitles + 1), _
                            Address:=Convert.ToString(row.Cells(sColumnTitles(iColumnTitles)).Value), _
                            TextToDisplay:=Convert.ToString(row.Cells(sColumnTitles(iColumnTitles)).Value))
                    End If

                    ' The address joins the previous column's value and this one, e.g. "docs" and
                    ' "a.pdf" give "docs/a.pdf"; column 0 has no previous column and gets no second
                    ' link.
                    If iLinkOnColumn2 = iColumnTitles AndAlso iColumnTitles > 0 Then
                        objExcel.MyWorkBook.Sheets(CStr(iSheetNumber)).Hyperlinks.Add( _
                            Anchor:=objExcel.MyWorkBook.Sheets(CStr(iSheetNumber)).Cells(iRow, iColumnTitles + 1), _
                            Address:=Convert.ToString(row.Cells(sColumnTitles(iColumnTitles - 1)).Value) & "/" & Convert.ToString(row.Cells(sColumnTitles(iColumnTitles)).Value), _
                            TextToDisplay:=Convert.ToString(row.Cells(sColumnTitles(iColumnTitles)).Value))
                    End If
                Next
            Catch ex As Exception
                'Prevent corrupt rows from killing the export process
            End Try
        Next
        ' Progress is cleared and Excel shown after the loop, whether it finished or was
        ' cancelled.
        RaiseEvent clsDGV_to_XLS_Event("")
        objExcel.ExcelApp.Visible = True
        objExcel.Dispose()
        objExcel = Nothing
        MsgBox("Finished exporting to Excel.", vbInformation, sMsgBoxTitle)
    End Sub
End Class
