' Handles the start button for one batch run. After an optional gate through t and tfr, it checks
' that AutoCAD is reachable when the chosen action needs it, then builds m_cBatch.dtFiles, a table
' of drawing paths, from whichever file-selection tab is open. It then validates the inputs of the
' selected action tab, copies shared settings onto m_cBatch, puts the form in its busy state, adds
' Status and Date columns to the file table and zeroes two AutoCAD variables. It then dispatches
' to the m_cBatch method that does the work, or for Replace Text to the ObjectDBX and Excel
' helpers. Afterwards it writes results back to the source workbook, moves the auto-read
' workbooks, optionally closes open drawings and restores the interface; both tab controls are
' told apart only by caption text, so renaming a tab page changes which branch runs.
Imports System.IO
Imports System.Windows.Forms
Imports System.Collections.Generic
Imports LogDataNet
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every validation failure below shows a message and returns before DisableInterface is
    ''' called, so the form is never left in its busy state by bad input.
    ''' </summary>
    Private Sub btnStartBatch_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnStartBatch.Click

        'check if app is registered
        If btnr.Visible Then
            ' When btnr is visible, t.InregClickuri runs on each click; if t.lZileramase is then
            ' below 1, a tfr dialog is shown modally and the batch does not start.
            t.InregClickuri()
            If t.lZileramase < 1 Then
                Dim freg As New tfr
                freg.ShowDialog()
                Exit Sub
            End If
        End If

        ' Activate brings this form back to the front; it is repeated after each step that may
        ' hand focus to AutoCAD or Excel.
        Activate()
        Dim iIsrunning As Integer
        ' AutoCAD is needed for every action except Zip on a file list: Zip with "Search Folders"
        ' skips this check, while Zip with "Active Drawing" still needs a running session to read
        ' the open drawings.
        If Not (tabAction.SelectedTab.Text = "Zip" And tabFileSelection.SelectedTab.Text <> "All Open Drawings" And tabFileSelection.SelectedTab.Text <> "Active Drawing") Then
            ' A positive count leads to a connection attempt and a count of 0 stops with a prompt
            ' to start AutoCAD; any negative count takes neither branch and the run continues.
            iIsrunning = m_cBatch.IsProcessRunning("acad")
            If iIsrunning > 0 Then
                If Not m_cBatch.GetAutoCAD(m_iYearVersion, True) Then
                    MsgBox("Cannot connect to AutoCAD " & m_iYearVersion.ToString & "!" & vbNewLine & "Please verify that the Batch Plot DWG version matches the AutoCAD version you use. If not, download the correct version of Batch Plot DWG from our website: www.cadtools.example")
                    ResetInterface()
                    Exit Sub
                End If
            ElseIf iIsrunning = 0 Then
                MsgBox("Please start AutoCAD " & m_iYearVersion.ToString & " then try again!")
                ResetInterface()
                Exit Sub
            End If
        End If

        ' Called here for every mode; the "Active Drawing" branch calls it again and is the only
        ' place its Boolean result is checked.
        m_cBatch.SetOrAddActiveDoc()

        ' A Replace Text run that isn't a preview keeps the rows the preview left in the results
        ' grid, since that run ends in StartBatch_ReplaceText_ProcessFilesFromGrid.
        If tabAction.SelectedTab.Text <> "Replace Text" OrElse radReplace_Text__Preview.Checked Then
            UserDGV1_BatchResults.DataGridView1.DataSource = Nothing
        End If

        ' Filled only in "Load List from Excel Auto" mode and only with workbooks that yielded a
        ' table; the loop near the end moves exactly these files, and it does nothing when the
        ' list is empty.
        Dim lstAutoWorkbooks As New List(Of String)
        If tabFileSelection.SelectedTab.Text = "Drag and Drop" Then

            If UserDGV_DragDrop.DataGridView1.RowCount = 0 Then
                MsgBox("The application is in drag and drop mode, but there are no files in the drag and drop file list.")
                Exit Sub
            End If

            ' The file table is built from the grid's current rows, so edits made in the grid
            ' before the click are included.
            m_cBatch.dtFiles = clsDataSetUtility.DgvToDt(UserDGV_DragDrop.DataGridView1)

        ElseIf tabFileSelection.SelectedTab.Text = "Load List from Excel" Then

            'check
            If txtReadDataFromExcelFile.Text = "" Then
                MsgBox("Please select Excel file to read drawing list from!")
                Exit Sub
            End If

            If Not IsNumeric(txtReadSheetNumber.Text) Then
                MsgBox("Please enter a numeric value for the 'Sheet Number' box!")
                txtReadSheetNumber.Focus()
                Exit Sub
            End If
            ' The comparison converts the text to a number implicitly, which the IsNumeric test
            ' above makes possible; "0" or "0.5" is rejected, "2" passes.
            If txtReadSheetNumber.Text < 1 Then
                MsgBox("Please enter a value greater than 0 for the sheet number!")
                txtReadSheetNumber.Focus()
                Exit Sub
            End If

            If txtReadLookUpColumn.Text = "" Then
                MsgBox("Please fill the 'From Column' box!")
                txtReadLookUpColumn.Focus()
                Exit Sub
            End If

            If Not IsNumeric(txtReadStartAtRow.Text) Then
                MsgBox("Please enter a numeric value in the 'Start at Row' box!")
                txtReadStartAtRow.Focus()
                Exit Sub
            End If
            If txtReadStartAtRow.Text < 1 Then
                MsgBox("Please enter a value greater than 0 in the 'Start at Row' box!")
                txtReadStartAtRow.Focus()
                Exit Sub
            End If

            ' One of the two location options must be chosen; with neither checked the run stops.
            If Not optFileLocationInExcelLoadList.Checked And Not optUseFolderLoadList.Checked Then
                MsgBox("Please select one of the two options for the drawing file locations!")
                Exit Sub
            End If

            ' Instead of just reporting, the folder picker is opened here, and the run still stops
            ' so the user clicks Start again with the folder filled in.
            If Len(txtLoadListfromExcel_UseFolder.Text) = 0 And optUseFolderLoadList.Checked Then
                MsgBox("Please select the folder where drawings are located!")
                btnLoadListfromExcel_SelectFolder_Click(Nothing, Nothing)
                Exit Sub
            End If

            Dim dtFiles As DataTable = Nothing
            'open excel file and read cell range
            dtFiles = ReadCellsFromExcelFile()
            Activate()

            If dtFiles Is Nothing Then Exit Sub

            m_cBatch.dtFiles = dtFiles

        ElseIf tabFileSelection.SelectedTab.Text = "Load List from Excel Auto" Then

            If txtLoad_List_from_Excel_Auto__Select_Folder.Text = "" Then
                txtLoad_List_from_Excel_Auto__Select_Folder.Focus()
                MsgBox("Please select a folder to read Excel files from!")
                Exit Sub
            End If

            If Not IsNumeric(txtLoad_List_from_Excel_Auto__ReadSheetNumber.Text) Then
                txtLoad_List_from_Excel_Auto__ReadSheetNumber.Focus()
                MsgBox("Please enter a numeric value for the 'Sheet Number' box!")
                Exit Sub
            End If
            If txtLoad_List_from_Excel_Auto__ReadSheetNumber.Text < 1 Then
                txtLoad_List_from_Excel_Auto__ReadSheetNumber.Focus()
                MsgBox("Please enter a value greater than 0 for the sheet number!")
                Exit Sub
            End If

            If txtLoad_List_from_Excel_Auto__ReadLookUpColumn.Text = "" Then
                txtLoad_List_from_Excel_Auto__ReadLookUpColumn.Focus()
                MsgBox("Please fill the 'From Column' box!")
                Exit Sub
            End If

            If Not IsNumeric(txtLoad_List_from_Excel_Auto__ReadStartAtRow.Text) Then
                txtLoad_List_from_Excel_Auto__ReadStartAtRow.Focus()
                MsgBox("Please enter a numeric value in the 'Start at Row' box!")
                Exit Sub
            End If
            If txtLoad_List_from_Excel_Auto__ReadStartAtRow.Text < 1 Then
                txtLoad_List_from_Excel_Auto__ReadStartAtRow.Focus()
                MsgBox("Please enter a value greater than 0 in the 'Start at Row' box!")
                Exit Sub
            End If

            If txtLoad_List_from_Excel_Auto__Move_Excel_After.Text = "" Then
                txtLoad_List_from_Excel_Auto__Move_Excel_After.Focus()
                MsgBox("Please select a folder to move the Excel files!")
                Exit Sub
            End If

            ' The paths are compared as plain strings, so only textually identical entries are
            ' caught here.
            If txtLoad_List_from_Excel_Auto__Move_Excel_After.Text = txtLoad_List_from_Excel_Auto__Select_Folder.Text Then
                txtLoad_List_from_Excel_Auto__Move_Excel_After.Focus()
                MsgBox("The two folder paths cannot be identical!")
                Exit Sub
            End If

            ' The drawings listed in every workbook of the folder, each read with the settings
            ' above; the workbooks read are moved to the second folder after the run.
            m_cBatch.dtFiles = New DataTable
            ' Merge matches columns by name, so lists that come back with this column name fill it
            ' directly, while a column of any other name is added alongside it.
            m_cBatch.dtFiles.Columns.Add("Path and File Name", GetType(String))
            ' The pattern matches .xls, .xlsx and .xlsm files in the top folder only, and every
            ' workbook is read with the same sheet, column and start row; CInt rounds a value such
            ' as "1.5" to 2.
            For Each sWorkbook As String In Directory.GetFiles(txtLoad_List_from_Excel_Auto__Select_Folder.Text, "*.xls*")
                Dim dtList As DataTable = clsExcel.ReadCellsFromExcelFile(sWorkbook, CInt(txtLoad_List_from_Excel_Auto__ReadSheetNumber.Text), txtLoad_List_from_Excel_Auto__ReadLookUpColumn.Text, CInt(txtLoad_List_from_Excel_Auto__ReadStartAtRow.Text))
                ' A workbook whose read returns Nothing is skipped: its drawings aren't added and
                ' it isn't added to the move list, so it stays in the source folder.
                If dtList IsNot Nothing Then
                    m_cBatch.dtFiles.Merge(dtList)
                    lstAutoWorkbooks.Add(sWorkbook)
                End If
            Next
            If Not radLoad_List_from_Excel_Auto__Duplicates.Checked Then
                ' ToTable with distinct = True keeps one row per path and only this column, so a
                ' drawing listed in two workbooks is processed once unless the duplicates option
                ' is checked.
                m_cBatch.dtFiles = m_cBatch.dtFiles.DefaultView.ToTable(True, "Path and File Name")
            End If
            Activate()

        ElseIf tabFileSelection.SelectedTab.Text = "Search Folders" Then

            If UserDGV1_SearchFolders.DataGridView1.RowCount = 0 Then
                MsgBox("The application is in Search Folders mode, but there are no files in the list.")
                Exit Sub
            End If

            m_cBatch.dtFiles = clsDataSetUtility.DgvToDt(UserDGV1_SearchFolders.DataGridView1)

        ElseIf tabFileSelection.SelectedTab.Text = "All Open Drawings" Then

            ' The open drawings come back as a table; an empty table stops the run before any
            ' action-specific checks.
            m_cBatch.dtFiles = m_cBatch.GetAllOpenDocumentFullNames
            If m_cBatch.dtFiles.Rows.Count = 0 Then
                MsgBox("There is no drawing to process!")
                Exit Sub
            End If
        ElseIf tabFileSelection.SelectedTab.Text = "Active Drawing" Then
            If Not m_cBatch.SetOrAddActiveDoc() Then
                MsgBox("There is no drawing to process!")
                Exit Sub
            End If
            Dim dtActive As New DataTable
            dtActive.Columns.Add("Path and File Name", GetType(String))

            ' The table holds one row with the active drawing's full name; a blank name ends the
            ' run silently, with no message.
            dtActive.Rows.Add(New Object() {m_cBatch.GetActiveDocFullName})
            If dtActive.Rows(0)(0).ToString.Trim = "" Then
                Exit Sub
            Else
                m_cBatch.dtFiles = dtActive
            End If
        End If

        If tabAction.SelectedTab.Text = "Plot / Export" Then


            ' With no device chosen, the plotter details are reloaded before returning so the list
            ' can be filled for the next attempt.
            If lstPlotDevices.SelectedIndex = -1 Then
                lstPlotDevices.Focus()
                MsgBox("Please select printer or plotter!")
                AddPlotterDetails()
                Exit Sub
            End If
            'check for media sizes
            If lstMediaSizes.SelectedIndex = -1 And lstMediaSizes.Items.Count > 0 Then
                lstMediaSizes.Focus()
                MsgBox("Please select media size!")
                Exit Sub
            End If
            ' Blank boxes get their defaults written into the controls themselves, so the numeric
            ' checks below see "1" or "0" and the defaults stay visible.
            If Len(txtNumberCopies.Text) < 1 Then txtNumberCopies.Text = "1"
            If Len(txtPlotOffset_X.Text) < 1 Then txtPlotOffset_X.Text = "0"
            If Len(txtPlotOffset_Y.Text) < 1 Then txtPlotOffset_Y.Text = "0"

            If Not IsNumeric(txtNumberCopies.Text) Then
                MsgBox("Please enter a numeric value in the 'Copies' box!")
                txtNumberCopies.Focus()
                Exit Sub
            End If
            If Not IsNumeric(txtPlotOffset_X.Text) Then
                MsgBox("Please enter a numeric value in the 'Plot Offset' box!")
                txtPlotOffset_X.Focus()
                Exit Sub
            End If
            If Not IsNumeric(txtPlotOffset_Y.Text) Then
                MsgBox("Please enter a numeric value in the 'Plot Offset' box!")
                txtPlotOffset_Y.Focus()
                Exit Sub
            End If
            ' CShort accepts -32768 to 32767 and rounds fractions, so "2.5" becomes 2 copies.
            m_cBatch.iNumberCopies = CShort(txtNumberCopies.Text)

            'export folder
            If chkExport.Checked Then
                ' The folder is validated only when a fixed export folder is chosen; its text is
                ' still copied to m_cBatch either way, and bUseInitialFileLocationExport below
                ' records which option applies.
                If radUseFolderForExport.Checked Then
                    If Len(txtExportedFileLocation.Text) < 1 Then
                        txtExportedFileLocation.Focus()
                        MsgBox("Please select Exported file location.")
                        btnSelectExportedFileLocation_Click(Nothing, Nothing)
                        Exit Sub
                    End If
                    If Not Directory.Exists(txtExportedFileLocation.Text) Then
                        txtExportedFileLocation.Focus()
                        MsgBox("Folder does not exist! Please re-select Exported file location.")
                        btnSelectExportedFileLocation_Click(Nothing, Nothing)
                        Exit Sub
                    End If
                End If
                m_cBatch.sExportedFileLocation = clsUtil.Path_FixTrailingSeparator(txtExportedFileLocation.Text, "")
            End If

        ElseIf tabAction.SelectedTab.Text = "Zip" Then

            If radUseThisName.Checked Then
                If Len(txtZipFileName.Text) = 0 Then
                    txtZipFileName.Focus()
                    MsgBox("Please enter the Zip file name.")
                    Exit Sub
                End If
            End If

            If Len(txtZipFileLocation.Text) < 1 Then
                txtZipFileLocation.Focus()
                MsgBox("Please select Zip file location.")
                btnSelectZipFileLocation_Click(Nothing, Nothing)
                Exit Sub
            End If

            ' A lone backslash is rejected explicitly because Directory.Exists treats it as the
            ' root of the current drive and would report it as existing.
            If txtZipFileLocation.Text.Trim = "\" OrElse Not Directory.Exists(txtZipFileLocation.Text) Then
                txtZipFileLocation.Focus()
                MsgBox("Folder does not exist! Please re-select Zip file location.")
                btnSelectZipFileLocation_Click(Nothing, Nothing)
                Exit Sub
            End If

            ' The name, the per-file flag and the folder are all passed on; the name was required
            ' above only when radUseThisName is checked.
            m_cBatch.sZipFileName = txtZipFileName.Text
            m_cBatch.bZipFilesIndividually = radZipFilesIndividually.Checked
            m_cBatch.sZipFileLocation = txtZipFileLocation.Text

        ElseIf tabAction.SelectedTab.Text = "Replace Text" Then

            ' Replace Text works on files listed by the other selection modes, not on drawings
            ' already open in AutoCAD.
            If tabFileSelection.SelectedTab.Text = "All Open Drawings" Then
                MsgBox("This tool doesn't work in 'All Open Drawings' mode! Please select a different source.")
                Exit Sub
            End If

            If tabFileSelection.SelectedTab.Text = "Active Drawing" Then
                MsgBox("This tool doesn't work in 'Active Drawing' mode! Please select a different source.")
                Exit Sub
            End If

            ' The Excel settings matter only for the list mode; in single-pair mode the find and
            ' replace boxes are read directly later.
            If Not radReplace_Text__1Pair.Checked Then

                If txtReplace_Text__Select_Source_ExcelFile.Text.Length = 0 Then
                    MsgBox("Please select Excel file to read source text from (Replace Text tab)!")
                    Exit Sub
                End If

                If Not IsNumeric(txtReplace_Text__SheetNumber.Text) Then
                    txtReplace_Text__SheetNumber.Focus()
                    MsgBox("Please enter a numeric value for the 'Sheet Number' box (Replace Text tab)!")
                    Exit Sub
                End If
                If txtReplace_Text__SheetNumber.Text < 1 Then
                    txtReplace_Text__SheetNumber.Focus()
                    MsgBox("Please enter a value greater than 0 for the sheet number (Replace Text tab)!")
                    Exit Sub
                End If

                If txtReplace_Text__FindTextColumn.Text = "" Then
                    txtReplace_Text__FindTextColumn.Focus()
                    MsgBox("Please fill the 'From what Column' box (Replace Text tab)!")
                    Exit Sub
                End If

                If txtReplace_Text__ReplaceTextColumn.Text = "" Then
                    txtReplace_Text__ReplaceTextColumn.Focus()
                    MsgBox("Please fill the 'Replace with Column' box (Replace Text tab)!")
                    Exit Sub
                End If

                If Not IsNumeric(txtReplace_Text__StartAtRow.Text) Then
                    txtReplace_Text__StartAtRow.Focus()
                    MsgBox("Please enter a numeric value in the 'Start at Row' box (Replace Text tab)!")
                    Exit Sub
                End If

                If txtReplace_Text__StartAtRow.Text < 1 Then
                    txtReplace_Text__StartAtRow.Focus()
                    MsgBox("Please enter a value greater than 0 in the 'Start at Row' box (Replace Text tab)!")
                    Exit Sub
                End If
            End If

        ElseIf tabAction.SelectedTab.Text = "System Variables" Then

            ' Only the file's presence is checked here; the dispatch below passes the same folder
            ' and name without the ".xml" extension.
            If Not File.Exists(clsUtil.GetApplicationDirectoryPath & "System Variables.xml") Then
                MsgBox("Missing file: " & clsUtil.GetApplicationDirectoryPath & "System Variables.xml")
                Exit Sub
            End If

        ElseIf tabAction.SelectedTab.Text = "Purge and Audit" Then
            ' At least one of the three steps must be chosen, otherwise the run would do nothing
            ' to each drawing.
            If Not chkPurgeAll.Checked AndAlso Not chkAuditAndFixErrors.Checked AndAlso Not chkPurgeAllAgain.Checked Then
                chkPurgeAll.Focus()
                MsgBox("Please select at least 1 of the checkboxes.")
                Exit Sub
            End If

        ElseIf tabAction.SelectedTab.Text = "List Block Definitions" Then


        ElseIf tabAction.SelectedTab.Text = "Rename Block Definitions" Then

            ' These block tools act on the active drawing alone, so the file table built above
            ' holds one row for them.
            If tabFileSelection.SelectedTab.Text <> "Active Drawing" Then
                MsgBox("This tool works on the active drawing only. Please select the Active Drawing tab.")
                Exit Sub
            End If

            'check
            If txtRenameBlockDefinitions_ExcelFile.Text = "" Then
                MsgBox("Please select Excel file to read new block definition names!")
                Exit Sub
            End If

            If Not IsNumeric(txtRenameBlockDefinitions_Sheet.Text) Then
                MsgBox("Please enter a numeric value for the 'Sheet Number' box!")
                txtRenameBlockDefinitions_Sheet.Focus()
                Exit Sub
            End If
            If txtRenameBlockDefinitions_Sheet.Text < 1 Then
                MsgBox("Please enter a value greater than 0 for the sheet number!")
                txtRenameBlockDefinitions_Sheet.Focus()
                Exit Sub
            End If

            If txtRenameBlockDefinitions_OldNameColumn.Text = "" Then
                MsgBox("Please fill the 'Old Name Column' box!")
                txtRenameBlockDefinitions_OldNameColumn.Focus()
                Exit Sub
            End If

            If txtRenameBlockDefinitions_NewNameColumn.Text = "" Then
                MsgBox("Please fill the 'New Name Column' box!")
                txtRenameBlockDefinitions_NewNameColumn.Focus()
                Exit Sub
            End If

        ElseIf tabAction.SelectedTab.Text = "List Block References" Then


        ElseIf tabAction.SelectedTab.Text = "Replace Blocks" Then

            If tabFileSelection.SelectedTab.Text <> "Active Drawing" Then
                MsgBox("This tool works on the active drawing only. Please select the Active Drawing tab.")
                Exit Sub
            End If

            If txtReplaceBlocks_SourceDrawing.Text = "" Then
                ' The message asks for the source drawing to be open already; the picker is shown
                ' and the run stops so it starts again once a drawing is chosen.
                MsgBox("Please select the source drawing. The source drawing must already be opened in AutoCAD!")
                btnReplaceBlocks_SourceDrawing_Click(Nothing, Nothing)
                Exit Sub
            End If

            If txtReplaceBlocks_Suffix.Text = "" Then
                txtReplaceBlocks_Suffix.Focus()
                MsgBox("Please enter a value for the suffix (any alphanumeric characters)!")
                Exit Sub
            End If

        ElseIf tabAction.SelectedTab.Text = "Arrange Blocks" Then

            If tabFileSelection.SelectedTab.Text <> "Active Drawing" Then
                MsgBox("This tool works on the active space of the active drawing only. Please select the Active Drawing tab.")
                Exit Sub
            End If

        ElseIf tabAction.SelectedTab.Text = "Insert All Blocks" Then

            If tabFileSelection.SelectedTab.Text <> "Active Drawing" Then
                MsgBox("This tool works on the active space of the active drawing only. Please select the Active Drawing tab.")
                Exit Sub
            End If

            ' Blank offsets default to "0" while the two text heights below default to "1", and
            ' the defaults are written back into the boxes.
            If txtInsertAllBlocks_OffsetBetweenBlocks.Text = "" Then
                txtInsertAllBlocks_OffsetBetweenBlocks.Text = "0"
            Else
                If Not IsNumeric(txtInsertAllBlocks_OffsetBetweenBlocks.Text) Then
                    MsgBox("Please a numeric value for the offset!")
                    txtInsertAllBlocks_OffsetBetweenBlocks.Focus()
                    Exit Sub
                End If
            End If

            If txtInsertAllBlocks_OffsetBetweenBlocksAndBlocksNames.Text = "" Then
                txtInsertAllBlocks_OffsetBetweenBlocksAndBlocksNames.Text = "0"
            Else
                If Not IsNumeric(txtInsertAllBlocks_OffsetBetweenBlocksAndBlocksNames.Text) Then
                    MsgBox("Please a numeric value for the offset!")
                    txtInsertAllBlocks_OffsetBetweenBlocksAndBlocksNames.Focus()
                    Exit Sub
                End If
            End If

            If txtInsertAllBlocks_OffsetBetweenDynamicBlocksStates.Text = "" Then
                txtInsertAllBlocks_OffsetBetweenDynamicBlocksStates.Text = "0"
            Else
                If Not IsNumeric(txtInsertAllBlocks_OffsetBetweenDynamicBlocksStates.Text) Then
                    MsgBox("Please a numeric value for the offset!")
                    txtInsertAllBlocks_OffsetBetweenDynamicBlocksStates.Focus()
                    Exit Sub
                End If
            End If

            If txtInsertAllBlocks_Height_BlockName.Text = "" Then
                txtInsertAllBlocks_Height_BlockName.Text = "1"
            Else
                ' OrElse matters here: the numeric comparison runs only on text that passed
                ' IsNumeric, whereas Or would also evaluate it on text such as "abc" and fail to
                ' convert.
                If Not IsNumeric(txtInsertAllBlocks_Height_BlockName.Text) OrElse txtInsertAllBlocks_Height_BlockName.Text <= 0 Then
                    MsgBox("Please a numeric value greater than 0 for the offset!")
                    txtInsertAllBlocks_Height_BlockName.Focus()
                    Exit Sub
                End If
            End If

            If txtInsertAllBlocks_Height_BlockState.Text = "" Then
                txtInsertAllBlocks_Height_BlockState.Text = "1"
            Else
                If Not IsNumeric(txtInsertAllBlocks_Height_BlockState.Text) OrElse txtInsertAllBlocks_Height_BlockState.Text <= 0 Then
                    MsgBox("Please a numeric value and greater than 0 for the offset!")
                    txtInsertAllBlocks_Height_BlockState.Focus()
                    Exit Sub
                End If
            End If

        ElseIf tabAction.SelectedTab.Text = "List XData" Then

        ElseIf tabAction.SelectedTab.Text = "Import Page Setup" Then

            If tabFileSelection.SelectedTab.Text = "Active Drawing" Then
                MsgBox("This tool cannot use 'Active Drawing' file selection mode!")
                Exit Sub
            End If

            ' The grid lists the page setups found in the active drawing; the selected rows are
            ' handed to the import step below.
            If UserDGV1_ImportPageSetup.DataGridView1.RowCount = 0 Then
                MsgBox("No Page Setup found in the active drawing!")
                Exit Sub
            End If

            If UserDGV1_ImportPageSetup.DataGridView1.SelectedRows.Count = 0 Then
                MsgBox("Please select one or more Page Setups!")
                Exit Sub
            End If

        ElseIf tabAction.SelectedTab.Text = "Xref RePath" Then

            ' Xref RePath uses the same restriction as Replace Text, only listed files.
            If tabFileSelection.SelectedTab.Text = "All Open Drawings" Then
                MsgBox("This tool doesn't work in 'All Open Drawings' or 'Active Drawing' mode! Please select a different source.")
                Exit Sub
            End If

            If tabFileSelection.SelectedTab.Text = "Active Drawing" Then
                MsgBox("This tool doesn't work in 'All Open Drawings' or 'Active Drawing' mode! Please select a different source.")
                Exit Sub
            End If

        End If

        ' Set for every action, not only Plot / Export, so the batch object always carries the
        ' current state of these two options.
        m_cBatch.bExport = chkExport.Checked
        m_cBatch.bUseInitialFileLocationExport = radUseInitialFileForExport.Checked

        'Log
        clsLogToFile.WriteToErrorLog(clsLogToFile.Title.Info, tabFileSelection.SelectedTab.Text & ", File count = " & m_cBatch.dtFiles.Rows.Count.ToString & ", " & tabAction.SelectedTab.Text, "")

        ' Writes this form's ToString to the LogDataNet logger.
        Logger.Info(ToString, "", 0)

        ' From here on the form is busy; the exit button stays enabled and reads "Cancel", and
        ' that caption is what the ObjectDBX helper receives when it is created below.
        DisableInterface()

        btnExit.Enabled = True
        btnExit.Text = "Cancel"

        ' Switches the left tab control to its second page, where the results grid is shown.
        tabFilesSelection_BatchResults.SelectTab(1)

        'check Printer Name
        'check Media Name
        m_cBatch.sPrinterName = lstPlotDevices.Text
        If lstMediaSizes.SelectedIndex > -1 And lstMediaSizes.Items.Count > 0 Then
            Dim foundRows() As DataRow = Nothing
            ' DataTable.Select needs a single quote doubled inside a string literal, so a display
            ' name like 8'5 is searched as 8''5; the matching row maps the name shown in the list
            ' to the MediaName passed to the plotter.
            foundRows = m_dtMediaName.Select("User_MediaName = '" & lstMediaSizes.Text.Replace("'", "''") & "'")
            m_cBatch.sPaperName = foundRows(0)("MediaName").ToString
        End If
        ' The whole control collection of the paper options group is handed over, so the batch
        ' object reads the option controls at run time rather than copies of their values.
        m_cBatch.m_cntrPrintSheetOptions = grpModalPaperOptions.Controls

        'Start loop, go through each file
        ToolStripStatusLabel1.Text = "Please wait. Processing..."
        ToolStripStatusLabel1.ForeColor = Color.White
        ToolStripStatusLabel1.BackColor = Color.Red
        Me.Cursor = Cursors.WaitCursor
        ' DoEvents lets the red status label and wait cursor repaint before the long, blocking run
        ' starts.
        Application.DoEvents()

        Activate()
        ' Tables built from a grid may already carry these columns, and Columns.Add would throw on
        ' a duplicate name, hence the Contains checks; every row, including old ones, is reset to
        ' "Pending.".
        If Not m_cBatch.dtFiles.Columns.Contains("Status") Then
            m_cBatch.dtFiles.Columns.Add("Status", GetType(String))
        End If
        For Each rfile As DataRow In m_cBatch.dtFiles.Rows
            rfile("Status") = "Pending."
        Next

        'add "Date" to the data table - date file is processed
        If Not m_cBatch.dtFiles.Columns.Contains("Date") Then
            m_cBatch.dtFiles.Columns.Add("Date", GetType(Date))
        End If

        ' Both variables are saved before being set to 0; exits above this point return before
        ' anything changes, while every exit from here on calls ReSetAutoCADVars.
        m_iInitialFileDiaVar = m_cBatch.AcadFileDiaVar
        m_cBatch.AcadFileDiaVar = 0

        'set background plot system variable to 0 and then back to original value
        m_iBackgroundPlotVar = m_cBatch.BackgroundPlotVar
        m_cBatch.BackgroundPlotVar = 0

        ' Plot / Export splits on the export checkbox alone: unchecked prints every file, checked
        ' exports it.
        If tabAction.SelectedTab.Text = "Plot / Export" And chkExport.Checked = False Then
            m_cBatch.StartBatchPrint()
        ElseIf tabAction.SelectedTab.Text = "Plot / Export" And chkExport.Checked Then
            m_cBatch.StartBatchExport()
        ElseIf tabAction.SelectedTab.Text = "Zip" Then
            m_cBatch.StartBatchZip()
        ElseIf tabAction.SelectedTab.Text = "Replace Text" Then

            ' A new helper is created when none exists or when IsAutoCADVisible returns anything
            ' other than "No"; otherwise the existing instance and its connection are reused.
            If m_oDBX Is Nothing OrElse m_oDBX.IsAutoCADVisible() <> "No" Then
                m_oDBX = New clsObjectDBXLateBind(btnExit.Text)
                ' A process count above 2 stops the run with the multiple-sessions message before
                ' any connection is made.
                If m_oDBX.IsProcessRunning("acad") > 2 Then
                    MsgBox("You have multiple AutoCad sessions open!" & vbNewLine & "Please close them and try again!")
                    ResetInterface()
                    EnableInterface()
                    ReSetAutoCADVars()
                    Exit Sub
                End If
                ToolStripStatusLabel1.Text = "Please wait. Initializing!"
                ToolStripStatusLabel1.ForeColor = Color.White
                ToolStripStatusLabel1.BackColor = Color.Red
                Application.DoEvents()

                ' The connection is retried according to the given arguments; on failure the
                ' interface, buttons and AutoCAD variables are all restored before returning.
                If Not m_oDBX.CreateAutoCADRetry(m_iYearVersion, False, 5, 300) Then
                    MsgBox("Cannot connect to AutoCAD " & m_iYearVersion.ToString & "!" & vbNewLine & "Please verify that the Batch Plot DWG version matches the AutoCAD version you use. If not, download the correct version of Batch Plot DWG from our website: www.cadtools.example")
                    ResetInterface()
                    EnableInterface()
                    ReSetAutoCADVars()
                    Exit Sub
                End If
                If Not m_oDBX.GetObjectDBX(m_iYearVersion) Then
                    ToolStripStatusLabel1.Text = ""
                    MsgBox("Cannot connect to AutoCAD " & m_iYearVersion.ToString & "! Please re-start program!")
                    ResetInterface()
                    EnableInterface()
                    ReSetAutoCADVars()
                    Exit Sub
                End If
            End If
            ' A reused helper may have lost its ObjectDBX document, so it is fetched again before
            ' any text is replaced.
            If m_oDBX.Document Is Nothing Then
                If Not m_oDBX.GetObjectDBX(m_iYearVersion) Then
                    ToolStripStatusLabel1.Text = ""
                    MsgBox("Cannot connect to AutoCAD " & m_iYearVersion.ToString & "! Please re-start program!")
                    ResetInterface()
                    EnableInterface()
                    ReSetAutoCADVars()
                    Exit Sub
                End If
            End If

            ' Both arrays start with one element; in single-pair mode ReDim without Preserve gives
            ' two empty elements and only index 1 is filled, so the pair sits at index 1, not 0.
            Dim m_FindText(0) As String
            Dim m_ReplaceText(0) As String
            If radReplace_Text__1Pair.Checked Then
                ReDim m_FindText(1)
                ReDim m_ReplaceText(1)

                m_FindText(1) = txtFindText.Text
                m_ReplaceText(1) = txtReplaceText.Text
            Else
                Dim sExcelFileName As String = txtReplace_Text__Select_Source_ExcelFile.Text
                ' Keeps only the part after the last backslash: "C:\Data\list.xlsx" becomes
                ' "list.xlsx"; with no backslash InStrRev gives 0 and the whole text is kept.
                sExcelFileName = Mid(sExcelFileName, InStrRev(sExcelFileName, "\", Len(sExcelFileName)) + 1)

                ' Any result other than 1 from ConnectToExcel stops the run; the workbook is then
                ' looked up by its bare file name, which is why the messages ask for it to be open
                ' in Excel.
                If m_cExcel.ConnectToExcel(True, True, True, True) <> 1 Then
                    MsgBox("Excel is not running! Open an Excel file and try again.")
                    ResetInterface()
                    EnableInterface()
                    ReSetAutoCADVars()
                    Exit Sub
                End If

                If Not m_cExcel.GetWorkbookAndActiveSheet(sExcelFileName) Then
                    MsgBox("Excel file not found! Open the Excel file and try again.")
                    ResetInterface()
                    EnableInterface()
                    ReSetAutoCADVars()
                    Exit Sub
                End If

                If Not m_cExcel.GetSheet(CShort(txtReplace_Text__SheetNumber.Text), "") Then
                    MsgBox("Specified sheet number not found! Check the Excel file and try again.")
                    ResetInterface()
                    EnableInterface()
                    ReSetAutoCADVars()
                    Exit Sub
                End If

                Dim sColumn As String

                sColumn = txtReplace_Text__FindTextColumn.Text()
                ' Both columns are read from the same start row, so each find text lines up with
                ' the replacement on the same sheet row.
                m_cExcel.ReadColumn(sColumn, m_FindText, CShort(txtReplace_Text__StartAtRow.Text), 0)

                sColumn = txtReplace_Text__ReplaceTextColumn.Text
                m_cExcel.ReadColumn(sColumn, m_ReplaceText, CShort(txtReplace_Text__StartAtRow.Text), 0)

                Activate()
            End If

            ' A preview runs the find-and-replace with the arrays; an applied run first tries the
            ' rows kept in the grid and falls back to the arrays only when that returns False.
            If radReplace_Text__Preview.Checked Then
                StartBatch_ReplaceText(m_FindText, m_ReplaceText)
            Else
                If Not StartBatch_ReplaceText_ProcessFilesFromGrid() Then
                    StartBatch_ReplaceText(m_FindText, m_ReplaceText)
                End If
                ' Resetting to Preview means the next click previews again rather than applying
                ' the changes twice.
                radReplace_Text__Preview.Checked = True
            End If


        ElseIf tabAction.SelectedTab.Text = "System Variables" Then

            ' The path has no extension here, unlike the existence check above, which adds ".xml".
            m_cBatch.StartBatch_System_Variables(clsUtil.GetApplicationDirectoryPath() & "System Variables")

        ElseIf tabAction.SelectedTab.Text = "Purge and Audit" Then

            m_cBatch.StartBatch_Purge_And_Audit()

        ElseIf tabAction.SelectedTab.Text = "List Block Definitions" Then
            m_cBatch.StartBatch_List_Block_Definitions()

        ElseIf tabAction.SelectedTab.Text = "Rename Block Definitions" Then
            m_cBatch.StartBatch_Rename_Block_Definitions()

        ElseIf tabAction.SelectedTab.Text = "List Block References" Then
            m_cBatch.StartBatch_List_Block_References()

        ElseIf tabAction.SelectedTab.Text = "Replace Blocks" Then
            m_cBatch.StartBatch_Replace_Blocks()

        ElseIf tabAction.SelectedTab.Text = "Arrange Blocks" Then
            m_cBatch.StartBatch_Arrange_Blocks()

        ElseIf tabAction.SelectedTab.Text = "Insert All Blocks" Then
            m_cBatch.StartBatch_Insert_All_Blocks()

        ElseIf tabAction.SelectedTab.Text = "List XData" Then
            m_cBatch.StartBatch_List_XData()
        ElseIf tabAction.SelectedTab.Text = "Import Page Setup" Then
            ' The grid is passed as is, so the rows selected in it decide which page setups are
            ' imported.
            m_cBatch.StartBatch_Import_Page_Setup(UserDGV1_ImportPageSetup.DataGridView1)
        ElseIf tabAction.SelectedTab.Text = "Xref RePath" Then
            m_cBatch.StartBatch_Xref_RePath(m_iYearVersion)

        End If

        ' Only the single-workbook mode writes back to Excel, using dtFiles, which by now carries
        ' the Status and Date values set during processing.
        If tabFileSelection.SelectedTab.Text = "Load List from Excel" Then
            MarkCellsInExcelFile(m_cBatch.dtFiles)
        End If
        For Each sWorkbook As String In lstAutoWorkbooks
            ' Each workbook is moved under its own file name; File.Move raises an exception when
            ' the target folder already holds a file with that name.
            File.Move(sWorkbook, Path.Combine(txtLoad_List_from_Excel_Auto__Move_Excel_After.Text, Path.GetFileName(sWorkbook)))
        Next

        'if 'All Open Drawings' is selected and 'Close drawings after processing' is checked then close all documents.

        If tabFileSelection.SelectedTab.Text = "All Open Drawings" And chkCloseAllFiles.Checked Then
            ' Closing happens only after every drawing has been processed, and only in "All Open
            ' Drawings" mode with the checkbox set.
            m_cBatch.CloseAllDocuments(False)
        End If

        Activate()

        ResetInterface()
        EnableInterface()

        ' Restores the AutoCAD variables changed before processing, as the Replace Text exits above
        ' do.
        ReSetAutoCADVars()
        ' Called with no sender so the action tab's dependent controls are refreshed after the
        ' run, as if the user had just switched to it.
        tabAction_Changed(Nothing, Nothing)
    End Sub

End Class
