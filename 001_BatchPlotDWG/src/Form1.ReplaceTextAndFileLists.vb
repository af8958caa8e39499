' Drives text search and replace across drawings and builds the lists of drawing files those
' batches work on, from Excel, a folder search or a file dialog. StartBatch_ReplaceText walks
' m_cBatch.dtFiles, opens each file through m_oDBX and fills a results table with the matches and
' any failures. StartBatch_ReplaceText_ProcessFilesFromGrid then reads the ticked rows of that
' results grid and rewrites each text item by its handle. Every long loop calls
' Application.DoEvents and stops once btnExit reads "Exit", which ResetInterface sets, so the
' Cancel caption is the shared stop signal. Other handlers read file names from Excel, colour
' Excel cells by status, search folders and change which option groups are enabled as tabs change.
Imports System.IO
Imports System.Collections.Concurrent
Imports System.IO.Compression
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports QuariRo.Publish

Partial Public Class Form1
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Returns True both when every file has been processed and when the batch is cancelled part
    ''' way, so the return value does not tell a finished batch from a stopped one.
    ''' </summary>
    Public Function StartBatch_ReplaceText(ByRef sLookupDataFromExcel() As String, sReplaceDataFromExcel() As String) As Boolean
        '======================
        'This function reads options from the GUI and takes the files to be processed from the file list.  
        'Then the function loops through all the files and searches or replaces text in each one of them.
        '======================

        If m_cBatch.dtFiles.Columns.Contains("Sel.") = False Then
            ' The five columns are added only on the first run, because dtFiles keeps its columns
            ' between batches. They are added after the existing columns, which the positional
            ' Rows.Add further down relies on.
            m_cBatch.dtFiles.Columns.Add("Sel.", GetType(Boolean))
            m_cBatch.dtFiles.Columns.Add("Old Text", GetType(String))
            m_cBatch.dtFiles.Columns.Add("New Text", GetType(String))
            m_cBatch.dtFiles.Columns.Add("Layer Name", GetType(String))
            m_cBatch.dtFiles.Columns.Add("Handle", GetType(String))
        End If

        'reset status
        For Each row As DataRow In m_cBatch.dtFiles.Rows
            ' Every row restarts as "Pending." so that the status checks before the search see
            ' only this run's open failures.
            row("Status") = "Pending."
        Next

        'Create results error grid
        Dim dtResultsByFile As DataTable = m_cBatch.dtFiles.Clone
        Application.DoEvents()

        m_cBatch.SetUserDGV1_BatchResults(UserDGV1_BatchResults.DataGridView1)
        UserDGV1_BatchResults.DataGridView1.DataSource = dtResultsByFile

        ' This line needs the "Sel." column added above; without it, Columns.Item would fail.
        UserDGV1_BatchResults.DataGridView1.Columns.Item("Sel.").Width = 25

        '=======================================================
        'loop through the files
        '=======================================================
        For iRow As Integer = 0 To m_cBatch.dtFiles.Rows.Count - 1
            Application.DoEvents()

            'abort requested
            If btnExit.Text = "Exit" Then
                Return True
            End If

            'if not the active drawing or all open drawings
            If tabFileSelection.SelectedTab.Text <> "Active Drawing" And tabFileSelection.SelectedTab.Text <> "All Open Drawings" Then
                If IO.File.Exists(m_cBatch.dtFiles.Rows(iRow)("Path and File Name").ToString) = True Then

                    'try to open and if failure record it
                    m_cBatch.dtFiles.Rows(iRow)("Status") = "Opening..."
                    Application.DoEvents()

                    ' A failed open writes the same text to the results row and the file list row.
                    ' The status check below reads that text, so the two strings must stay
                    ' identical.
                    If m_oDBX.OpenDoc(m_cBatch.dtFiles.Rows(iRow)("Path and File Name").ToString) = False Then
                        Dim drNewRow As DataRow = dtResultsByFile.Rows.Add()
                        drNewRow("Path and File Name") = m_cBatch.dtFiles.Rows(iRow)("Path and File Name").ToString
                        drNewRow("Status") = "Cannot open file."
                        m_cBatch.dtFiles.Rows(iRow)("Status") = "Cannot open file."
                        drNewRow("Date") = Now
                    End If
                Else
                    Dim drNewRow As DataRow = dtResultsByFile.Rows.Add()
                    drNewRow("Path and File Name") = m_cBatch.dtFiles.Rows(iRow)("Path and File Name").ToString
                    drNewRow("Status") = "File not found."
                    m_cBatch.dtFiles.Rows(iRow)("Status") = "File not found."
                    drNewRow("Date") = Now
                End If
            End If
            Dim iLayoutTotal As Long
            Dim iLayoutCount As Long

            ' Only the two failure texts written above skip the search, so any other status,
            ' including "Pending.", goes on to SearchReplaceText.
            If CStr(m_cBatch.dtFiles.Rows(iRow)("Status")) <> "File not found." AndAlso CStr(m_cBatch.dtFiles.Rows(iRow)("Status")) <> "Cannot open file." Then
                ' The last two arguments choose the mode: the first is True when the Excel list of
                ' pairs is used instead of one pair, and the second is True in Replace mode as
                ' opposed to Preview. SearchReplaceText gets the results table and adds the
                ' matches to it itself.
                If m_oDBX.SearchReplaceText(dtResultsByFile, iLayoutTotal, iLayoutCount, sLookupDataFromExcel, sReplaceDataFromExcel, chkCaseSensitive.Checked, chkWholeWord.Checked, chkTextModelSpace.Checked, chkTextPaperSpace.Checked, chkTextBlockDefinitions.Checked, chkAttributesModelSpace.Checked, chkAttributesPaperSpace.Checked, Not radReplace_Text__1Pair.Checked, radReplace_Text__Replace.Checked) = True Then
                    ' In Preview mode nothing is saved, so the file on disk stays unchanged and
                    ' only the results grid is filled.
                    If radReplace_Text__Replace.Checked = True Then
                        ' A save that fails is reported, as a file that cannot be opened is.
                        If Not m_oDBX.Save() Then
                            Dim drNewRow As DataRow = dtResultsByFile.Rows.Add()
                            drNewRow("Path and File Name") = m_cBatch.dtFiles.Rows(iRow)("Path and File Name").ToString
                            drNewRow("Status") = "Cannot save file."
                            m_cBatch.dtFiles.Rows(iRow)("Status") = "Cannot save file."
                            drNewRow("Date") = Now
                        End If
                    End If
                Else
                    'No text match in this file
                    dtResultsByFile.Rows.Add(m_cBatch.dtFiles.Rows(iRow)("Path and File Name").ToString, "No text match", Now, False, "", "", "", 0)
                End If
            End If
        Next

        'Open fake drawing without a locked paper space vp.
        m_oDBX.OpenDoc(My.Application.Info.DirectoryPath & "\wa.dwg")
        ' The cancel return above leaves before this point, so wa.dwg is reopened only when the
        ' loop runs to its end.
        Return True
    End Function

    ''' <summary>
    ''' Returns False when the results grid lacks a "Sel." column, which means
    ''' StartBatch_ReplaceText has not yet filled it in this session, and True otherwise, including
    ''' on cancel.
    ''' </summary>
    Private Function StartBatch_ReplaceText_ProcessFilesFromGrid() As Boolean
        'Select files to be processed from the grid.
        If UserDGV1_BatchResults.DataGridView1.Columns.Contains("Sel.") = True Then


            ' Holds the file now open in m_oDBX, so that consecutive rows from one drawing share a
            ' single open. Rows of one file that are not next to each other cause the file to be
            ' opened again.
            Dim sLast_Selected_File_Name As String = ""
            ToolStripStatusLabel1.Text = "Please wait. Searching!"
            ToolStripStatusLabel1.ForeColor = Color.White
            ToolStripStatusLabel1.BackColor = Color.Red

            Me.Activate()

            Me.DisableInterface()
            btnExit.Enabled = True
            ' Setting the caption to "Cancel" arms the stop check inside the loop; ResetInterface
            ' turns it back to "Exit".
            btnExit.Text = "Cancel"

            For Each row As DataGridViewRow In UserDGV1_BatchResults.DataGridView1.Rows

                ' Rows with no handle, such as the "No text match" and open-failure rows, get "No
                ' change" and are never opened. And evaluates both sides, but neither side can
                ' throw here.
                If row.Cells("Sel.").Value IsNot DBNull.Value And row.Cells("Handle").Value IsNot DBNull.Value Then

                    If CBool(row.Cells("Sel.").Value) Then
                        Application.DoEvents()

                        'abort requested
                        If btnExit.Text = "Exit" Then
                            Return True
                        End If

                        ' Example: rows A, A, B open A once, replace two handles in it, then open
                        ' B.
                        If sLast_Selected_File_Name <> CStr(row.Cells("Path and File Name").Value) Then
                            sLast_Selected_File_Name = CStr(row.Cells("Path and File Name").Value)
                            If m_oDBX.OpenDoc(CStr(row.Cells("Path and File Name").Value)) = True Then
                                If m_oDBX.SearchReplaceByHandle(CStr(row.Cells("Handle").Value), CStr(row.Cells("New Text").Value)) = True Then
                                    ' The replacement text comes from the row's "New Text" cell,
                                    ' so edits the user makes in the grid before starting are the
                                    ' text that gets written.
                                    row.Cells("Status").Value = "Replaced"
                                Else
                                    row.Cells("Status").Value = "Text not found"
                                End If
                            Else
                                row.Cells("Status").Value = "Cannot open file"
                                ' The next row of this file tries to open it again, not the drawing still open.
                                sLast_Selected_File_Name = ""
                            End If
                        Else
                            If m_oDBX.SearchReplaceByHandle(CStr(row.Cells("Handle").Value), CStr(row.Cells("New Text").Value)) = True Then
                                row.Cells("Status").Value = "Replaced"
                            Else
                                row.Cells("Status").Value = "Text not found"
                            End If
                        End If
                        ' Save runs after every selected row, whatever the replace result; a save that
                        ' fails is the row's status.
                        If Not m_oDBX.Save() Then row.Cells("Status").Value = "Cannot save file"
                    Else
                        ' A row whose box is unticked is never opened or saved, and its status is
                        ' overwritten with "No change".
                        row.Cells("Status").Value = "No change"
                    End If
                Else
                    row.Cells("Status").Value = "No change"
                End If
            Next
            ' Refresh repaints the grid so the final statuses show before the drawing is switched.
            Me.Refresh()

            'Open fake drawing without a locked paper space vp.
            m_oDBX.OpenDoc(My.Application.Info.DirectoryPath & "\wa.dwg")
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Puts the status strip back to its idle look and sets the caption to "Exit", which is also
    ''' the stop signal that every running loop in this form checks.
    ''' </summary>
    Private Sub ResetInterface()
        ToolStripStatusLabel1.ForeColor = Color.FromName(Control.DefaultForeColor.Name)
        ToolStripStatusLabel1.BackColor = Color.FromKnownColor(KnownColor.Control)
        Me.Cursor = Cursors.Default
        ToolStripStatusLabel1.Text = "Ready"
        Application.DoEvents()
        btnExit.Text = "Exit"
    End Sub

    ''' <summary>
    ''' Raised by m_cBatch to report progress. It paints the status strip red and shows the wait
    ''' cursor, and ResetInterface clears both.
    ''' </summary>
    Private Sub clsAcadLateBind_ClassMessage(sMessage As String) Handles m_cBatch.clsAcadLateBind_ClassMessage
        ToolStripStatusLabel1.Text = sMessage
        ToolStripStatusLabel1.ForeColor = Color.FromName(Control.DefaultBackColor.Name)
        ToolStripStatusLabel1.BackColor = Color.Red
        Me.Cursor = Cursors.WaitCursor
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Writes the stored starting values back to the batch object's AutoCAD variable properties.
    ''' </summary>
    Private Sub ReSetAutoCADVars()
        m_cBatch.AcadFileDiaVar = m_iInitialFileDiaVar
        m_cBatch.BackgroundPlotVar = m_iBackgroundPlotVar
    End Sub

    ''' <summary>
    ''' Handles the selection change of both tab controls, so sender tells whether the action tab or
    ''' the file/results tab was switched.
    ''' </summary>
    Private Sub tabAction_Changed(sender As Object, e As EventArgs) Handles tabFilesSelection_BatchResults.SelectedIndexChanged, tabAction.SelectedIndexChanged
        If tabAction.SelectedTab.Text = "Plot / Export" Then

            grpPlotArea.Enabled = True
            grpDrawing_Orientation.Enabled = True
            grpModalPaperOptions.Enabled = True
            grpNumberCopies.Enabled = True
            grpeTransmit.Enabled = True
            grpPlotStamp.Enabled = True
            chkUse_Spooler.Enabled = True
            grpPlotOffset.Enabled = True
        ElseIf tabAction.SelectedTab.Text = "Replace Blocks" Then


            ' Fills in the target drawing each time the tab is shown, replacing any text typed
            ' there before.
            txtReplaceBlocks_TargetDrawing.Text = m_cBatch.GetActiveDocFullName
        ElseIf tabAction.SelectedTab.Text = "Import Page Setup" AndAlso sender IsNot tabFilesSelection_BatchResults Then
            ' Not on showing the results: Start does that, and listing again would drop the chosen
            ' page setups and reset Cancel to Exit, which ends the batch.
            btnImport_Page_Setup__List_Page_Setups_Click(Nothing, Nothing)
        ElseIf tabAction.SelectedTab.Text = "BarCodes" Then
            ' The barcode list is built only once, on the first visit while the combo box is still
            ' empty. Its value is the ZXing format enum cast to Integer.
            If cboBarCodes_Type.Items.Count = 0 Then
                Dim dtBar_Code_Types As New DataTable
                dtBar_Code_Types.Columns.Add("User_Code")
                dtBar_Code_Types.Columns.Add("Internal_Code")
                dtBar_Code_Types.Rows.Add("Code 39", CInt(ZXing.BarcodeFormat.CODE_39))
                dtBar_Code_Types.Rows.Add("Code 128", CInt(ZXing.BarcodeFormat.CODE_128))
                dtBar_Code_Types.Rows.Add("PDF 417", CInt(ZXing.BarcodeFormat.PDF_417))
                dtBar_Code_Types.Rows.Add("QR code", CInt(ZXing.BarcodeFormat.QR_CODE))
                cboBarCodes_Type.DisplayMember = "User_Code"
                cboBarCodes_Type.ValueMember = "Internal_Code"
                ' Setting DataSource changes the selected item, so the text shown before the
                ' binding is saved here and put back after it.
                Dim sFormat As String = cboBarCodes_Type.Text
                cboBarCodes_Type.DataSource = dtBar_Code_Types
                cboBarCodes_Type.Text = sFormat
                ' The handler is called directly so that the barcode preview is updated for the
                ' format just put back.
                txtBarCodes_Text_to_encode_TextChanged(Nothing, Nothing)
            End If
        ElseIf tabAction.SelectedTab.Text = "Convert" OrElse tabAction.SelectedTab.Text = "Replace Text" Then
            ' Convert and Replace Text share this help text and, like the last branch, turn off
            ' all the plot option groups.
            txtReplace_Text__Note.Text = "There are two modes available for providing find and replace text information." & vbCrLf & "- You can enter one pair of find and replace text in the two fields on the left." & vbCrLf & "(Leave the Find Text field empty to search for all text.)" & vbCrLf & "- The second method is to provide a list of multiple pairs of find and replace text in an Excel file." & vbCrLf & "Change the sheet options or text options if necessary." & vbCrLf & "Select the Preview button to see how the text will be modified or to simply search for text." & vbCrLf & "In the Batch Results tab you can see all the text items found and what changes will be made to them." & vbCrLf & "Finally, select the Replace button then Start Batch button to execute the replacement of text." & vbCrLf & vbCrLf & "Changes made to the files cannot be undone!" & vbCrLf & "Make sure your files are backed up."
            grpPlotArea.Enabled = False
            grpDrawing_Orientation.Enabled = False
            grpModalPaperOptions.Enabled = False
            grpNumberCopies.Enabled = False
            grpeTransmit.Enabled = False
            grpPlotStamp.Enabled = False
            chkUse_Spooler.Enabled = False
            grpPlotOffset.Enabled = False

        Else
            grpPlotArea.Enabled = False
            grpDrawing_Orientation.Enabled = False
            grpModalPaperOptions.Enabled = False
            grpNumberCopies.Enabled = False
            grpeTransmit.Enabled = False
            grpPlotStamp.Enabled = False
            chkUse_Spooler.Enabled = False
            grpPlotOffset.Enabled = False
        End If
        ' The select-all and select-none buttons appear only when the action tab is Replace Text
        ' and the results tab is Batch Results together.
        If tabAction.SelectedTab.Text = "Replace Text" AndAlso tabFilesSelection_BatchResults.SelectedTab.Text = "Batch Results" Then
            btnReplace_Text__Select.Visible = True
            btnReplace_Text__NoneSelect.Visible = True
        Else
            btnReplace_Text__Select.Visible = False
            btnReplace_Text__NoneSelect.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' MouseUp is handled so the pressed button can pick the export: a left click and a right click
    ''' call two different overloads of WriteDataGridViewToXLS_COM. Any other button still disables
    ''' and re-enables the interface but exports nothing.
    ''' </summary>
    Private Sub btnDragDrop_ExportToExcel_MouseUp(sender As Object, e As MouseEventArgs) Handles btnDragDrop_ExportToExcel.MouseUp

        ToolStripStatusLabel1.Text = "Please wait!"
        ToolStripStatusLabel1.ForeColor = Color.White
        ToolStripStatusLabel1.BackColor = Color.Red
        Application.DoEvents()
        If UserDGV_DragDrop.DataGridView1.RowCount > 0 Then
            DisableInterface()
            btnExit.Enabled = True
            btnExit.Text = "Cancel"
            ' A new exporter is made for each export and given btnExit, so the exporter can read
            ' the same Cancel and Exit caption.
            m_cDGV_to_XLS = New clsDGV_to_XLS(btnExit)
            If e.Button = MouseButtons.Left Then
                m_cDGV_to_XLS.WriteDataGridViewToXLS_COM(UserDGV_DragDrop.DataGridView1, 0, 0, Nothing, "")
            ElseIf e.Button = MouseButtons.Right Then
                m_cDGV_to_XLS.WriteDataGridViewToXLS_COM(UserDGV_DragDrop.DataGridView1, Nothing, "")
            End If
            EnableInterface()
        Else
            MsgBox("There is nothing to export!")
        End If
        ' Runs on every path, including the empty-grid message, so the caption always ends as
        ' "Exit".
        ResetInterface()
    End Sub

    Private Sub btnLoadListfromExcel_SelectExcelFile_Click(sender As Object, e As EventArgs) Handles btnLoadListfromExcel_SelectExcelFile.Click
        ' ConnectToExcel is treated as successful only when it returns 1; any other value stops
        ' the handler before the workbook list is read.
        If m_cExcel.ConnectToExcel(True, True, True, True) <> 1 Then
            MsgBox("Excel is not running! Open an Excel file and try again.")
            Exit Sub
        End If

        Dim aFiles() As Object = m_cExcel.GetAllWorkbooks()

        Dim m_frmExcelFileSelection As New frmExcelFileSelection(aFiles)

        m_frmExcelFileSelection.ShowDialog()
        ' The selection form hands back the chosen workbook through its Tag; a Nothing Tag leaves
        ' the current text unchanged.
        If m_frmExcelFileSelection.Tag IsNot Nothing Then
            txtReadDataFromExcelFile.Text = m_frmExcelFileSelection.Tag.ToString
        End If
        m_frmExcelFileSelection.Dispose()

        Me.Activate()


    End Sub

    Private Sub optUseFolderLoadList_CheckedChanged(sender As Object, e As EventArgs) Handles optUseFolderLoadList.CheckedChanged
        If optUseFolderLoadList.Checked = True Then
            txtLoadListfromExcel_UseFolder.Enabled = True
        Else
            txtLoadListfromExcel_UseFolder.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' The dialog starts at the active drawing's folder when the field is empty, and otherwise at
    ''' the folder already typed in.
    ''' </summary>
    Private Sub btnLoadListfromExcel_SelectFolder_Click(sender As Object, e As EventArgs) Handles btnLoadListfromExcel_SelectFolder.Click
        FolderBrowserDialog1.ShowNewFolderButton = False
        If Len(txtLoadListfromExcel_UseFolder.Text) = 0 Then
            FolderBrowserDialog1.SelectedPath = clsUtil.Path_FixTrailingSeparator(m_cBatch.GetActiveDocPath, "")
        Else
            FolderBrowserDialog1.SelectedPath = txtLoadListfromExcel_UseFolder.Text
        End If
        FolderBrowserDialog1.Description = "Select a Folder"
        If FolderBrowserDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            txtLoadListfromExcel_UseFolder.Text = clsUtil.Path_FixTrailingSeparator(FolderBrowserDialog1.SelectedPath, "")
        End If
    End Sub

    ''' <summary>
    ''' Returns a one-column table named "Path and File Name" from the chosen sheet column, or
    ''' Nothing after showing a message when Excel, the workbook or the sheet cannot be reached.
    ''' </summary>
    Private Function ReadCellsFromExcelFile() As DataTable
        '=================================================
        '=================================================

        Dim sFiles As String = txtReadDataFromExcelFile.Text
        ' Keeps only the file name after the last backslash, so an open workbook can be matched by
        ' name. Example: "C:\Lists\plots.xlsx" becomes "plots.xlsx"; with no backslash InStrRev
        ' returns 0 and Mid keeps the whole string.
        sFiles = Mid(sFiles, InStrRev(sFiles, "\", Len(sFiles)) + 1)


        If m_cExcel.ConnectToExcel(True, True, True, True) <> 1 Then
            MsgBox("Excel is not running! Open an Excel file and try again.")
            ReadCellsFromExcelFile = Nothing
            Return Nothing
        End If


        ' An already open workbook with that name is used first; only when there is none is the
        ' full path in the text box opened.
        If m_cExcel.GetWorkbookAndActiveSheet(sFiles) = False Then
            If m_cExcel.OpenWorkbook(txtReadDataFromExcelFile.Text, False, False, "", "", "", True) = False Then
                MsgBox("Cannot open Excel file: " & txtReadDataFromExcelFile.Text)
                ReadCellsFromExcelFile = Nothing
                Return Nothing
            End If
        End If

        ' The sheet number, and below that the start row, must be whole numbers that fit a Short,
        ' because CShort throws on anything else.
        If m_cExcel.GetSheet(CShort(txtReadSheetNumber.Text), "") = False Then
            MsgBox("The specified sheet does not exits: " & txtReadSheetNumber.Text)
            ReadCellsFromExcelFile = Nothing
            Return Nothing
        End If


        Dim dtColumnData As DataTable = Nothing


        ' dtColumnData is passed as Nothing, so ReadColumn has to create the table; the rename on
        ' the next line depends on that.
        m_cExcel.ReadColumn(CStr(txtReadLookUpColumn.Text), dtColumnData, CShort(txtReadStartAtRow.Text), 0)
        dtColumnData.Columns.Item(0).ColumnName = "Path and File Name"
        'Check for duplicates in the path and file name columns
        If optDuplicatesExcelYes.Checked = False Then
            ' ToTable(True, …) keeps one row for each distinct value. Example: A.dwg, B.dwg, A.dwg
            ' becomes A.dwg, B.dwg, which shifts later rows away from their sheet rows.
            dtColumnData = dtColumnData.DefaultView.ToTable(True, (dtColumnData.Columns(0).ColumnName))
        End If

        If optUseFolderLoadList.Checked = True Then
            For Each row As DataRow In dtColumnData.Rows
                ' The folder is joined with no separator added. Example: "D:\Dwg\" and "A.dwg"
                ' give "D:\Dwg\A.dwg", so the folder text must end with a backslash for the path
                ' to be correct.
                row("Path and File Name") = txtLoadListfromExcel_UseFolder.Text & row("Path and File Name").ToString
            Next
        End If

        Return dtColumnData


    End Function

    ''' <summary>
    ''' Colours the lookup column cells by each file's batch status. It returns True without
    ''' touching Excel when no workbook is named, and False after a message when Excel, the workbook
    ''' or the sheet is unavailable.
    ''' </summary>
    Private Function MarkCellsInExcelFile(ByVal dtFiles As DataTable) As Boolean
        '=================================================
        '=================================================
        Dim sFiles As String = txtReadDataFromExcelFile.Text
        If sFiles <> "" Then
            sFiles = Mid(sFiles, InStrRev(sFiles, "\", Len(sFiles)) + 1)


            If m_cExcel.ConnectToExcel(True, True, True, True) <> 1 Then
                MsgBox("Excel is not running! Open an Excel file and try again.")
                Return False
            End If


            ' Unlike ReadCellsFromExcelFile, this does not open the workbook from disk, so the
            ' list workbook must still be open in Excel.
            If m_cExcel.GetWorkbookAndActiveSheet(sFiles) = False Then
                MsgBox("The specified Excel file is not open: " & sFiles)
                Return False
            End If
            If m_cExcel.GetSheet(CShort(txtReadSheetNumber.Text), "") = False Then
                MsgBox("The specified sheet does not exits: " & txtReadSheetNumber.Text)
                Return False
            End If

            Dim dtColumnData As DataTable = Nothing
            ' Row n of dtFiles (counting from 0) is matched to sheet row start + n. The marks land
            ' on the right cells only while dtFiles keeps the sheet's order and row count.
            Dim iTargetRow As Int32 = CShort(txtReadStartAtRow.Text)
            For Each row As DataRow In dtFiles.Rows
                ' Each success status gets one colour index and each failure status its own. Any
                ' other status leaves the cell unchanged, but the row counter still moves on.
                If row("Status").ToString = "Printed OK." Or row("Status").ToString = "Exported OK." Or row("Status").ToString = "Zipped OK." Then
                    m_cExcel.ColorInterior(iTargetRow, CStr(txtReadLookUpColumn.Text), 4)
                ElseIf row("Status").ToString = "Cannot open file." Then
                    m_cExcel.ColorInterior(iTargetRow, CStr(txtReadLookUpColumn.Text), 7)
                ElseIf row("Status").ToString = "File not found." Then
                    m_cExcel.ColorInterior(iTargetRow, CStr(txtReadLookUpColumn.Text), 3)
                End If
                iTargetRow += 1
            Next

            m_cExcel.ReadColumn(CStr(txtReadLookUpColumn.Text), dtColumnData, CShort(txtReadStartAtRow.Text), 0)
            dtColumnData.Columns.Item(0).ColumnName = "Path and File Name"

            'Check for duplicates in the path and file name columns
            If optDuplicatesExcelYes.Checked = False Then
                dtColumnData = dtColumnData.DefaultView.ToTable(True, (dtColumnData.Columns(0).ColumnName))
            End If
        End If
        Return True
    End Function


    ''' <summary>
    ''' Clears the list of found files, lets the user pick a folder, searches it for drawing files
    ''' and adds the results to the folder grid.
    ''' </summary>
    Private Sub btnSearchFolders_SelectFolder_Click(sender As Object, e As EventArgs) Handles btnSearchFolders_SelectFolder.Click
        '==========================================================================
        'Browse for a folder to search
        '   Calls RecursiveSearch to find the drawing files
        'Access: GUI
        'Inputs: none
        'Returns: nothing
        '==========================================================================

        DisableInterface()
        btnExit.Enabled = True
        btnExit.Text = "Cancel"
        ' ReDim (0) leaves one empty slot at index 0; RecursiveSearch adds after it, so real names
        ' start at index 1.
        ReDim m_sAllFileNames(0)
        FolderBrowserDialog1.ShowNewFolderButton = False
        If Len(txtSelectFolderSearchFoldersTab.Text) = 0 Then
            ' The backslash is added to the active drawing's folder only for this default; a
            ' folder typed by the user is used as it is.
            FolderBrowserDialog1.SelectedPath = clsUtil.Path_FixTrailingSeparator(m_cBatch.GetActiveDocPath, "") & "\"
        Else
            FolderBrowserDialog1.SelectedPath = txtSelectFolderSearchFoldersTab.Text
        End If
        FolderBrowserDialog1.Description = "Select a Folder"
        ' Any result other than Cancel starts the search; with ShowDialog on a FolderBrowserDialog
        ' this is in practice OK.
        If FolderBrowserDialog1.ShowDialog <> Windows.Forms.DialogResult.Cancel Then
            ToolStripStatusLabel1.Text = "Please wait!"
            txtSelectFolderSearchFoldersTab.Text = clsUtil.Path_FixTrailingSeparator(FolderBrowserDialog1.SelectedPath, "")
            Dim sPatternArray() As String
            Dim i As Int32
            ' The patterns are run one after another in every folder, so results are grouped by
            ' extension within each folder until the sort below.
            sPatternArray = "*.dwg;*.dxf;*.dwt".Split(";"c)
            RecursiveSearch(txtSelectFolderSearchFoldersTab.Text, sPatternArray, m_sAllFileNames)
            ' A length of 1 with an empty slot 0 means nothing was added. Example: two files found
            ' give length 3, and the loop adds indices 1 and 2.
            If m_sAllFileNames.Length = 1 And m_sAllFileNames(0) = Nothing Then
                MsgBox("No dwg, dxf or dwt files found in the specified folder.")
            Else
                For i = 1 To m_sAllFileNames.Length - 1
                    UserDGV1_SearchFolders.DataGridView1.Rows.Add(m_sAllFileNames(i))
                Next i
            End If
        End If
        ResetInterface()
        EnableInterface()
        ' The sort runs even when the dialog was cancelled, and it orders every row, including
        ' rows added earlier by SelectFiles.
        UserDGV1_SearchFolders.DataGridView1.Sort(UserDGV1_SearchFolders.DataGridView1.Columns(0), System.ComponentModel.ListSortDirection.Ascending)
        UserDGV1_SearchFolders.DataGridView1.ClearSelection()

    End Sub

    Private Sub btnSearchFolders_SelectFiles_Click(sender As Object, e As EventArgs) Handles btnSearchFolders_SelectFiles.Click
        OpenFileDialog1.Title = "Select one or more files. Use Ctrl or Shift keys for multiple selections."
        ' The filter string alternates label and pattern, which gives three choices: dwg, dxf and
        ' all files.
        OpenFileDialog1.Filter = "*.dwg|*.dwg|*.dxf|*.dxf|*.*|*.*"
        OpenFileDialog1.FileName = ""
        OpenFileDialog1.Multiselect = True
        If OpenFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            Dim i As Int32
            Dim saFileNames() As String = OpenFileDialog1.FileNames
            ' The chosen files are appended after the rows already in the grid.
            For i = 0 To saFileNames.Length - 1
                UserDGV1_SearchFolders.DataGridView1.Rows.Add(saFileNames(i))
            Next
        End If
        UserDGV1_SearchFolders.DataGridView1.ClearSelection()
    End Sub

    Private Sub UserDGV_SearchFolders_DataGridView1_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles UserDGV1_SearchFolders.DataGridView_CellDoubleClick
        '=================================
        'double click removes the row
        '===================================
        If e.RowIndex >= 0 And e.ColumnIndex >= 0 Then
            UserDGV1_SearchFolders.DataGridView1.Rows.Remove(UserDGV1_SearchFolders.DataGridView1.Rows(e.RowIndex))
        End If
    End Sub

    Private Sub dgvSearchFolders_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles UserDGV1_SearchFolders.DataGridView_CellContentClick
        '=================================
        'clicking the cell content opens the file
        '===================================
        If e.RowIndex >= 0 And e.ColumnIndex >= 0 Then
            Try
                ' Process.Start opens the path in column 0 with the application Windows links to
                ' its type. Any error, such as a missing file, is ignored.
                System.Diagnostics.Process.Start(UserDGV1_SearchFolders.DataGridView1.Rows(e.RowIndex).Cells(0).Value.ToString)
            Catch ex As System.Exception

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Each file found adds one slot at the end of sAllFileNames, so slot 0, left empty by the
    ''' caller, stays empty.
    ''' </summary>
    Private Sub RecursiveSearch(sPath As String, sPatternArray() As String, ByRef sAllFileNames() As String)
        '=====================================================================
        'recursive search through a folder and its subfolders (if desired) to find all files matching the search patterns
        'Access: called by btnSearchFolders_SelectFolder_Click and by itself
        'Inputs: sPath - the starting directory, where to start searching from.
        '        sPatternArray - the patterns of the files to search for, for example "*.dwg"
        '        sAllFileNames() - the resulting list of files searched.
        'Returns: fills sAllFileNames()

        Application.DoEvents()

        ' Checked at every call, so a cancel stops the search before the next folder is entered.
        If btnExit.Text <> "Exit" Then
            Try
                ' The subfolder list is read before any files, so a folder that cannot be listed
                ' throws at once and the Catch skips that whole folder and everything under it.
                Dim asFoldersArray() As String = Directory.GetDirectories(sPath)
                Dim sFile As String
                For Each sFile In sPatternArray
                    Dim asFilesArray As String() = Directory.GetFiles(sPath, sFile)
                    For Each rFile As String In asFilesArray

                        Dim oFileInfo As FileInfo = (New FileInfoEx(rFile)).FileInfo
                        ' ReDim Preserve grows the array by one for each file. Example: length 2
                        ' becomes 3, and the name goes into index 2.
                        ReDim Preserve sAllFileNames(sAllFileNames.Length)
                        ' A root folder's DirectoryName already ends with a backslash, as in
                        ' "C:\", so a second one is added only when it is missing.
                        If (Mid(oFileInfo.DirectoryName, Len(oFileInfo.DirectoryName), 1) <> "\") Then
                            sAllFileNames(sAllFileNames.Length - 1) = oFileInfo.DirectoryName & "\" & oFileInfo.Name
                        Else
                            sAllFileNames(sAllFileNames.Length - 1) = oFileInfo.DirectoryName & oFileInfo.Name
                        End If

                    Next
                Next
                ' With the box unticked, only the first folder is searched.
                If chkUseSubFolders.CheckState = CheckState.Checked Then

                    For Each sFolder As String In asFoldersArray
                        ' A failure inside a subfolder is caught in that nested call, so the
                        ' search carries on with the folders after it.
                        RecursiveSearch(sFolder, sPatternArray, sAllFileNames)

                    Next
                End If
            Catch
            End Try
        End If
    End Sub

End Class
