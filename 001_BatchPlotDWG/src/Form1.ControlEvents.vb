' Handles the main form's control events. Grid exports to Excel, folder and file pickers, barcode
' preview, collapsible side panels, grid sorting and row removal all run from here. Long-running
' handlers share one pattern: a red "Please wait" status, DoEvents so it repaints,
' DisableInterface, the work, then EnableInterface and ResetInterface. btnExit's Text doubles as
' the cancel switch while work runs, and its click either cancels or quits. FolderBrowserDialog1
' is shared by every folder picker, so each one sets ShowNewFolderButton, SelectedPath and
' Description afresh before showing it. Closing the form publishes a one-row record and saves the
' form settings.
Option Explicit On

Imports System.ComponentModel
Imports System.IO

Imports ZXing

Imports QuariRo.Publish


Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer

    Private Sub btnSearchFolders_ExportToExcel_MouseUp(sender As Object, e As MouseEventArgs) Handles btnSearchFolders_ExportToExcel.MouseUp

        ToolStripStatusLabel1.Text = "Please wait!"
        ToolStripStatusLabel1.ForeColor = Color.White
        ToolStripStatusLabel1.BackColor = Color.Red
        ' DoEvents lets the status strip repaint before the export blocks the UI thread.
        System.Windows.Forms.Application.DoEvents()

        ' With an empty grid the interface is never disabled, but ResetInterface still runs below.
        If Me.UserDGV1_SearchFolders.DataGridView1.RowCount > 0 Then
            ' DisableInterface also disables btnExit as a Button, so it is re-enabled straight
            ' after to serve as the Cancel button.
            DisableInterface()
            btnExit.Enabled = True
            btnExit.Text = "Cancel"

            ' The exporter reads the button's text at each row, so a click on Cancel stops it.
            m_cDGV_to_XLS = New clsDGV_to_XLS(btnExit)

            ' A left release passes 0, 0 to the exporter and a right release uses its shorter
            ' call. Any other mouse button exports nothing but still disables and re-enables the
            ' interface.
            If e.Button = Windows.Forms.MouseButtons.Left Then
                m_cDGV_to_XLS.WriteDataGridViewToXLS_COM(Me.UserDGV1_SearchFolders.DataGridView1, 0, 0)
            ElseIf e.Button = Windows.Forms.MouseButtons.Right Then
                m_cDGV_to_XLS.WriteDataGridViewToXLS_COM(Me.UserDGV1_SearchFolders.DataGridView1)
            End If

            EnableInterface()
        Else
            MsgBox("There is nothing to export!")
        End If

        ResetInterface()

    End Sub

    ''' <summary>
    ''' Same flow as the Search Folders export, applied to the Batch Results grid.
    ''' </summary>
    Private Sub btnBatchResults_ExportToExcel_MouseUp(sender As Object, e As MouseEventArgs) Handles btnBatchResults_ExportToExcel.MouseUp

        ToolStripStatusLabel1.Text = "Please wait!"
        ToolStripStatusLabel1.ForeColor = Color.White
        ToolStripStatusLabel1.BackColor = Color.Red
        System.Windows.Forms.Application.DoEvents()

        If Me.UserDGV1_BatchResults.DataGridView1.RowCount > 0 Then
            DisableInterface()
            btnExit.Enabled = True
            btnExit.Text = "Cancel"

            m_cDGV_to_XLS = New clsDGV_to_XLS(btnExit)

            If e.Button = Windows.Forms.MouseButtons.Left Then
                m_cDGV_to_XLS.WriteDataGridViewToXLS_COM(Me.UserDGV1_BatchResults.DataGridView1, 0, 0)
            ElseIf e.Button = Windows.Forms.MouseButtons.Right Then
                m_cDGV_to_XLS.WriteDataGridViewToXLS_COM(Me.UserDGV1_BatchResults.DataGridView1)
            End If

            EnableInterface()
        Else
            MsgBox("There is nothing to export!")
        End If

        ResetInterface()

    End Sub

    Private Sub btnExit_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles btnExit.Click
        ' The choice rests on the button's Text, which the export handlers set to "Cancel", not on
        ' the Tag that DisableInterface and EnableInterface set.
        If Me.btnExit.Text = "Cancel" Then
            ResetInterface()
            EnableInterface()
        Else
            GC.Collect()

            ' AutoCAD is asked to close only when a link object exists, so quitting before one was
            ' created goes straight to Application.Exit.
            If m_oDBX IsNot Nothing Then
                m_oDBX.CloseAutoCAD(True)
            End If

            Application.Exit()
        End If

    End Sub


    Private Sub Form1_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

        ' Copy gives a separate table, so rows are added to the copy and not to the table
        ' New_dtQuariRo returns.
        Dim m_dtIot = QuariRo.Publish.GeneralFunctions.New_dtQuariRo().Copy
        ' The fields below are all written into row 0, and the whole table is handed to
        ' StartPublish afterwards.
        m_dtIot.Rows.Add()
        m_dtIot.Rows(0)("DataTypeId") = "MainForm_FormClosing"
        m_dtIot.Rows(0)("DeviceId") = My.Application.Info.AssemblyName
        m_dtIot.Rows(0)("DeviceVer") = My.Application.Info.Version.Major.ToString & "." & My.Application.Info.Version.Minor.ToString
        m_dtIot.Rows(0)("s1") = clsUtil.GetUserName
        m_dtIot.Rows(0)("s2") = clsUtil.GetMachineName
        m_dtIot.Rows(0)("s3") = fp.m_CpuID
        m_dtIot.Rows(0)("s4") = fp.m_BiosID
        m_dtIot.Rows(0)("s5") = fp.m_DiskID

        t.Get_IPAddress(m_dtIot)

        ' s8 is filled before the table is passed to t.preatirziu, and s9 is filled only after
        ' that call; the publish follows both.
        m_dtIot.Rows(0)("s8") = TimeZoneInfo.Local.DisplayName
        t.preatirziu(m_dtIot)
        m_dtIot.Rows(0)("s9") = t.SymmCrypto.e(t.hs, t.chi)
        GeneralFunctions.StartPublish(m_dtIot)

        ' Settings are saved after the record is handed off, so a failure in the publish steps
        ' above would skip this save.
        m_cMainFormSettings.SaveFormSettings(Me)

        GC.Collect()
        GC.WaitForPendingFinalizers()
        clsLogToFile.WriteToErrorLog(clsLogToFile.Title.EndProg, "", "")
        LogDataNet.Logger.Info(ToString, "", 0)
    End Sub

    ''' <summary>
    ''' Disables only the form's direct children of the listed types; nested controls are greyed out
    ''' through their disabled parent. The tab control is matched by name, so other tab controls
    ''' stay usable.
    ''' </summary>
    Private Sub DisableInterface()
        btnExit.Tag = "Cancel"

        Dim ctrl As Control

        For Each ctrl In Me.Controls
            If TypeOf ctrl Is GroupBox Or TypeOf ctrl Is Button Or
                TypeOf ctrl Is TextBox Or TypeOf ctrl Is CheckBox Or
                (TypeOf ctrl Is TabControl AndAlso ctrl.Name = "tabAction") Then
                ctrl.Enabled = False
            End If
        Next
    End Sub

    ''' <summary>
    ''' Re-enables every direct child whatever its type, so a top-level control disabled elsewhere
    ''' is also switched back on here.
    ''' </summary>
    Private Sub EnableInterface()
        btnExit.Tag = "Exit"
        Dim ctrl As Control

        For Each ctrl In Me.Controls
            ctrl.Enabled = True
        Next
    End Sub

    Private Sub UserDGV_DragDrop_DataGridView_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles UserDGV_DragDrop.DataGridView_CellContentClick
        ' Row index -1 is the header row and is skipped. The cell text is handed to the shell,
        ' which opens it with its associated program.
        If e.RowIndex > -1 Then
            Process.Start(Me.UserDGV_DragDrop.DataGridView1.Rows(e.RowIndex).Cells(e.ColumnIndex).Value.ToString)
        End If

    End Sub

#Region "UserDGV_DragDrop to remove rows"

    Private Sub dgvDragDrop_CellDoubleClick(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles UserDGV_DragDrop.DataGridView_CellDoubleClick
        ' Header cells report -1 for row or column, so double-clicking a header removes nothing.
        If e.RowIndex >= 0 And e.ColumnIndex >= 0 Then
            Me.UserDGV_DragDrop.DataGridView1.Rows.Remove(Me.UserDGV_DragDrop.DataGridView1.Rows(e.RowIndex))
        End If
    End Sub
#End Region


    Private Sub Image1_Click(sender As Object, e As EventArgs) Handles Image1.Click
        ' Opens the address with the system's default handler for web links.
        Process.Start("http://www.vendor-site.example")
    End Sub


#Region "UserDGV_DragDrop Sort Methods"
    ''' <summary>
    ''' Within the same folder, file names with a leading number sort numerically, e.g. "9.dwg" (9)
    ''' before "10.dwg" (10), where a plain string compare would put "10" first. Val reads only the
    ''' leading numeric part. A file name without one gives 0, which sends the pair to the string
    ''' compare. A long leading number, such as a date-time stamp, is compared as a Double.
    ''' </summary>
    Private Sub dgvDragDrop_SortCompare(sender As Object, e As DataGridViewSortCompareEventArgs) Handles UserDGV_DragDrop.DataGridView_SortCompare
        ' Rows in different folders fall to a plain compare of the whole path text, so the folder
        ' order wins first.
        If String.Compare(System.IO.Path.GetDirectoryName(e.CellValue1.ToString), System.IO.Path.GetDirectoryName(e.CellValue2.ToString)) = 0 Then
            Dim m As Double = Val(System.IO.Path.GetFileName(e.CellValue1.ToString))
            Dim n As Double = Val(System.IO.Path.GetFileName(e.CellValue2.ToString))
            ' Equal leading numbers, such as "10a.dwg" and "10b.dwg" (both 10), reach the string
            ' compare. So does a mixed pair such as m = 5, n = 0, because each numeric branch
            ' needs the other value to be non-zero.
            If m > n AndAlso n <> 0 Then
                e.SortResult = 1
            ElseIf n > m AndAlso m <> 0 Then
                e.SortResult = -1
            ElseIf m = 0 And n = 0 Then
                e.SortResult = String.Compare(e.CellValue1.ToString, e.CellValue2.ToString)
            Else
                e.SortResult = String.Compare(e.CellValue1.ToString, e.CellValue2.ToString)
            End If
        Else
            e.SortResult = String.Compare(e.CellValue1.ToString, e.CellValue2.ToString)
        End If

        ' Handled tells the grid to use SortResult instead of its own comparison.
        e.Handled = True

    End Sub
#End Region

    ''' <summary>
    ''' Applies the same numeric-then-text ordering as the drag-and-drop grid to the Search Folders
    ''' grid.
    ''' </summary>
    Private Sub UserDGV_SearchFolders_DataGridView1_SortCompare(sender As Object, e As DataGridViewSortCompareEventArgs) Handles UserDGV1_SearchFolders.DataGridView_SortCompare
        If String.Compare(System.IO.Path.GetDirectoryName(e.CellValue1.ToString), System.IO.Path.GetDirectoryName(e.CellValue2.ToString)) = 0 Then
            Dim m As Double = Val(System.IO.Path.GetFileName(e.CellValue1.ToString))
            Dim n As Double = Val(System.IO.Path.GetFileName(e.CellValue2.ToString))
            If m > n AndAlso n <> 0 Then
                e.SortResult = 1
            ElseIf n > m AndAlso m <> 0 Then
                e.SortResult = -1
            ElseIf m = 0 And n = 0 Then
                e.SortResult = String.Compare(e.CellValue1.ToString, e.CellValue2.ToString)
            Else
                e.SortResult = String.Compare(e.CellValue1.ToString, e.CellValue2.ToString)
            End If
        Else
            e.SortResult = String.Compare(e.CellValue1.ToString, e.CellValue2.ToString)
        End If

        e.Handled = True

    End Sub

    Private Sub TableLayoutPanel1_Click(sender As Object, e As EventArgs) Handles TableLayoutPanel1.Click, PictureBox1.Click
        ' Clicking the panel or its picture widens it to 465 only when it is narrower, so a wider
        ' panel keeps its width; the label below collapses it to a 22-pixel strip.
        If TableLayoutPanel1.Width < 465 Then
            TableLayoutPanel1.Width = 465
        End If
    End Sub

    Private Sub lblHide1_Click(sender As Object, e As EventArgs) Handles lblHide1.Click
        TableLayoutPanel1.Width = 22
    End Sub

    ''' <summary>
    ''' Second collapsible panel, same 465 and 22 widths as the first.
    ''' </summary>
    Private Sub TableLayoutPanel2_Click(sender As Object, e As EventArgs) Handles TableLayoutPanel2.Click, PictureBox2.Click
        If TableLayoutPanel2.Width < 465 Then
            TableLayoutPanel2.Width = 465
        End If
    End Sub

    Private Sub lblHide2_Click(sender As Object, e As EventArgs) Handles lblHide2.Click
        TableLayoutPanel2.Width = 22
    End Sub

    ''' <summary>
    ''' Third collapsible panel, same widths.
    ''' </summary>
    Private Sub TableLayoutPanel3_Click(sender As Object, e As EventArgs) Handles TableLayoutPanel3.Click, PictureBox3.Click
        If TableLayoutPanel3.Width < 465 Then
            TableLayoutPanel3.Width = 465
        End If
    End Sub

    Private Sub lblHide3_Click(sender As Object, e As EventArgs) Handles lblHide3.Click
        TableLayoutPanel3.Width = 22
    End Sub

    ''' <summary>
    ''' Fourth collapsible panel, same widths.
    ''' </summary>
    Private Sub TableLayoutPanel4_Click(sender As Object, e As EventArgs) Handles PictureBox4.Click, TableLayoutPanel4.Click
        If TableLayoutPanel4.Width < 465 Then
            TableLayoutPanel4.Width = 465
        End If
    End Sub

    Private Sub lblHide4_Click(sender As Object, e As EventArgs) Handles lblHide4.Click
        TableLayoutPanel4.Width = 22
    End Sub


#Region "Export to Excel"
    Private Sub radUseInitialFileLocation_CheckedChanged(sender As Object, e As EventArgs) Handles radUseInitialFileForExport.CheckedChanged
        ' While the initial-file option is checked, the export folder box and its browse button
        ' cannot be used.
        If Me.radUseInitialFileForExport.Checked Then
            Me.txtExportedFileLocation.Enabled = False
            Me.btnSelectExportedFileLocation.Enabled = False
        Else
            Me.txtExportedFileLocation.Enabled = True
            Me.btnSelectExportedFileLocation.Enabled = True
        End If
    End Sub

    Private Sub btnSelectExportedFileLocation_Click(sender As Object, e As EventArgs) Handles btnSelectExportedFileLocation.Click
        Dim strPath As String

        strPath = Me.txtExportedFileLocation.Text

        Me.FolderBrowserDialog1.ShowNewFolderButton = True

        ' An empty box leaves the dialog at its own starting folder instead of seeding it with an
        ' empty path.
        If Len(strPath) <> 0 Then
            Me.FolderBrowserDialog1.SelectedPath = strPath
        End If

        Me.FolderBrowserDialog1.Description = "Select a Folder"
        If Me.FolderBrowserDialog1.ShowDialog() = DialogResult.OK Then
            strPath = Me.FolderBrowserDialog1.SelectedPath
            ' Mid with start Len(strPath) reads the last character. E.g. "C:\Out" becomes
            ' "C:\Out\", while a drive root "C:\" is left as is.
            If Mid(strPath, Len(strPath), 1) <> "\" Then
                strPath = Me.FolderBrowserDialog1.SelectedPath & "\"
            End If

            Me.txtExportedFileLocation.Text = strPath
        End If
    End Sub

#End Region

#Region "Rename Block Definitions"
    Private Sub btnRenameBlockDefinitions_SelectXls_Click(sender As Object, e As EventArgs) Handles btnRenameBlockDefinitions_SelectXls.Click
        Dim str() As Object

        ' Any result other than 1 from ConnectToExcel ends the handler before the workbook list is
        ' read.
        If Me.m_cExcel.ConnectToExcel(True, True, True, True) <> 1 Then
            MsgBox("Excel is not running! Open an Excel file and try again.")
            Exit Sub
        End If

        str = Me.m_cExcel.GetAllWorkbooks()
        ' The dialog returns the chosen workbook through its Tag; Nothing means no choice was made
        ' and the text box is left as it was.
        Dim prompt As New frmExcelFileSelection(str)
        prompt.ShowDialog()
        If prompt.Tag IsNot Nothing Then
            Me.txtRenameBlockDefinitions_ExcelFile.Text = prompt.Tag.ToString
        End If
        ' The dialog is disposed only after its Tag has been read.
        prompt.Dispose()

        ' Brings the main form back to the front after the modal dialog closes.
        Me.Activate()

    End Sub
#End Region

#Region "Replace Blocks"
    Private Sub btnReplaceBlocks_SourceDrawing_Click(sender As Object, e As EventArgs) Handles btnReplaceBlocks_SourceDrawing.Click

        Dim dt As DataTable = Nothing

        ' Without a batch object the dialog gets Nothing instead of a table of open drawing names.
        If m_cBatch IsNot Nothing Then
            dt = m_cBatch.GetAllOpenDocumentFullNames
        End If

        Dim prompt As New frmDwgFileSelection(dt)
        ' Browsing is switched off, so the choice comes from the drawings passed in.
        prompt.btnBrowse.Enabled = False
        prompt.ShowDialog()
        If prompt.Tag IsNot Nothing Then
            Me.txtReplaceBlocks_SourceDrawing.Text = prompt.Tag.ToString
        End If
        prompt.Dispose()

        Me.Activate()
    End Sub

#End Region

#Region "ZIP files"
    Private Sub btnSelectZipFileLocation_Click(sender As Object, e As EventArgs) Handles btnSelectZipFileLocation.Click
        Dim strPath As String

        strPath = Me.txtZipFileLocation.Text

        Me.FolderBrowserDialog1.ShowNewFolderButton = True

        ' An empty box seeds the dialog with the active drawing's folder plus "\". Unlike the
        ' Replace Blocks handler, this path uses m_cBatch without a Nothing check.
        If Len(strPath) = 0 Then
            Dim str = m_cBatch.GetActiveDocPath
            Me.FolderBrowserDialog1.SelectedPath = str & "\"
        Else
            Me.FolderBrowserDialog1.SelectedPath = strPath
        End If

        Me.FolderBrowserDialog1.Description = "Select a Folder"
        If Me.FolderBrowserDialog1.ShowDialog() = DialogResult.OK Then
            strPath = Me.FolderBrowserDialog1.SelectedPath
            If Mid(strPath, Len(strPath), 1) <> "\" Then
                strPath = Me.FolderBrowserDialog1.SelectedPath & "\"
            End If

            Me.txtZipFileLocation.Text = strPath
        End If
    End Sub

    Public Sub Event_DoneWithFile(iFileCount As Integer, strFileName As String) Handles m_cIonicZip.DoneWithFile

    End Sub

    Private Sub radZipFilesIndividually_CheckedChanged(sender As Object, e As EventArgs) Handles radZipFilesIndividually.CheckedChanged
        ' The zip file name box is editable only while individual zipping is not selected.
        If Me.radZipFilesIndividually.Checked Then
            Me.txtZipFileName.Enabled = False
        Else
            Me.txtZipFileName.Enabled = True
        End If
    End Sub

#End Region

#Region "Replace Text"
    Private Sub btnReplace_Text__Select_Source_ExcelFile_Click(sender As Object, e As EventArgs) Handles btnReplace_Text__Select_Source_ExcelFile.Click
        Dim str() As Object

        ' Same Excel connect-and-pick flow as the block-definition rename, writing into the
        ' Replace Text source box.
        If Me.m_cExcel.ConnectToExcel(True, True, True, True) <> 1 Then
            MsgBox("Excel is not running! Open an Excel file and try again.")
            Exit Sub
        End If

        str = Me.m_cExcel.GetAllWorkbooks()
        Dim prompt As New frmExcelFileSelection(str)
        prompt.ShowDialog()
        If prompt.Tag IsNot Nothing Then
            Me.txtReplace_Text__Select_Source_ExcelFile.Text = prompt.Tag.ToString
        End If
        prompt.Dispose()

        Me.Activate()

    End Sub

    Private Sub radReplace_Text__Replace_CheckedChanged(sender As Object, e As EventArgs) Handles radReplace_Text__Replace.CheckedChanged
        If Me.radReplace_Text__Replace.Checked Then
            ' The red background marks the Replace option while it is checked.
            Me.radReplace_Text__Replace.BackColor = Color.Red
        Else
            Me.radReplace_Text__Replace.BackColor = Color.Transparent
        End If
    End Sub

    Private Sub radReplace_Text__1Pair_CheckedChanged(sender As Object, e As EventArgs) Handles radReplace_Text__1Pair.CheckedChanged
        ' The single-pair and multiple-pairs groups are always enabled opposite to each other.
        If Me.radReplace_Text__1Pair.Checked Then
            Me.grpReplace_Text__1Pair.Enabled = True
            Me.grpReplace_Text__Multiple_Pairs.Enabled = False
        Else
            Me.grpReplace_Text__1Pair.Enabled = False
            Me.grpReplace_Text__Multiple_Pairs.Enabled = True
        End If
    End Sub

    Private Sub btnReplace_Text__Select_Click(sender As Object, e As EventArgs) Handles btnReplace_Text__Select.Click
        For Each dgvr As DataGridViewRow In Me.UserDGV1_BatchResults.DataGridView1.Rows
            ' Assumes a column named "Sel." exists in the Batch Results grid.
            dgvr.Cells("Sel.").Value = True
        Next
        ' RefreshEdit reloads a cell that is being edited, so the new check state shows at once.
        Me.UserDGV1_BatchResults.DataGridView1.RefreshEdit()
    End Sub

    Private Sub btnReplace_Text__NoneSelect_Click(sender As Object, e As EventArgs) Handles btnReplace_Text__NoneSelect.Click
        For Each dgvr As DataGridViewRow In Me.UserDGV1_BatchResults.DataGridView1.Rows
            dgvr.Cells("Sel.").Value = False
        Next
        ' Same refresh as Select All, so a cell being edited also shows the cleared state.
        Me.UserDGV1_BatchResults.DataGridView1.RefreshEdit()
    End Sub
#End Region

#Region "Import Page Setup"
    Private Sub btnImport_Page_Setup__List_Page_Setups_Click(sender As Object, e As EventArgs) Handles btnImport_Page_Setup__List_Page_Setups.Click

        ToolStripStatusLabel1.Text = "Please wait..."
        ToolStripStatusLabel1.ForeColor = Color.White
        ToolStripStatusLabel1.BackColor = Color.Red
        Cursor = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()

        ' The active drawing is set or added before its page setups are read into the grid.
        m_cBatch.SetOrAddActiveDoc()

        Me.UserDGV1_ImportPageSetup.DataGridView1.AllowUserToAddRows = False
        Me.UserDGV1_ImportPageSetup.DataGridView1.AllowUserToDeleteRows = False
        Me.UserDGV1_ImportPageSetup.DataGridView1.DataSource = m_cBatch.Get_PlotConfigurations()

        ' Only a one-column result gets fill width and full-row selection.
        If Me.UserDGV1_ImportPageSetup.DataGridView1.ColumnCount = 1 Then
            Me.UserDGV1_ImportPageSetup.DataGridView1.Columns(0).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            Me.UserDGV1_ImportPageSetup.DataGridView1.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        End If


        ResetInterface()
    End Sub
#End Region

#Region "Bar Codes"
    Private Sub BarCodes_CopyToClipboard_Click(sender As Object, e As EventArgs) Handles BarCodes_CopyToClipboard.Click
        Dim bmp As Bitmap = GetBarCodeBitmap()
        ' Nothing is copied when no bitmap can be made, e.g. no type chosen or empty text.
        If bmp IsNot Nothing Then
            My.Computer.Clipboard.SetImage(bmp)
        End If
    End Sub

    ''' <summary>
    ''' Runs on both type and text changes. With no type text shown, the preview keeps its last
    ''' image and only the prompt appears.
    ''' </summary>
    Private Sub txtBarCodes_Text_to_encode_TextChanged(sender As Object, e As EventArgs) Handles cboBarCodes_Type.SelectedIndexChanged, txtBarCodes_Text_to_encode.TextChanged
        If cboBarCodes_Type.Text = "" Then
            lblBarCodes_Error.Text = "Please select a barcode type."
        Else
            lblBarCodes_Error.Text = ""
            Dim bmp As Bitmap = GetBarCodeBitmap()
            If bmp IsNot Nothing Then
                picBarCodes.Image = bmp
            Else
                picBarCodes.Image = Nothing
            End If
        End If
    End Sub

    Private Function GetBarCodeBitmap() As Bitmap
        Try
            ' Both a selected format and non-empty text are required; otherwise the label is
            ' cleared and Nothing comes back.
            If cboBarCodes_Type.SelectedValue IsNot Nothing AndAlso txtBarCodes_Text_to_encode.Text <> "" Then
                Dim writer As New BarcodeWriter
                writer.Format = CType(cboBarCodes_Type.SelectedValue, BarcodeFormat)
                Dim bmpWritten As Bitmap = writer.Write(txtBarCodes_Text_to_encode.Text)
                ' New Bitmap(image) builds an independent copy, so the writer's bitmap can be
                ' disposed and the copy handed out.
                Dim bmp As New Bitmap(bmpWritten)
                bmpWritten.Dispose()
                lblBarCodes_Error.Text = ""
                Return bmp
            End If
            lblBarCodes_Error.Text = ""
            Return Nothing
        Catch ex As Exception
            ' Any error from the writer, such as text the chosen format cannot encode, is shown in
            ' the label instead of being thrown.
            lblBarCodes_Error.Text = ex.Message
            Return Nothing
        End Try
    End Function
#End Region


#Region "Load List from Excel"
    Private Sub btnLoad_List_from_Excel_Auto__Select_Folder_Click(sender As Object, e As EventArgs) Handles btnLoad_List_from_Excel_Auto__Select_Folder.Click
        ' The source folder picker hides the New Folder button; the move-destination picker below
        ' shows it.
        FolderBrowserDialog1.ShowNewFolderButton = False
        FolderBrowserDialog1.SelectedPath = txtLoad_List_from_Excel_Auto__Select_Folder.Text
        FolderBrowserDialog1.Description = "Select a Folder"
        If FolderBrowserDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            txtLoad_List_from_Excel_Auto__Select_Folder.Text = clsUtil.Path_FixTrailingSeparator(FolderBrowserDialog1.SelectedPath, "")
        End If
    End Sub
    Private Sub btnLoad_List_from_Excel_Auto__Select_Folder_Move_Excel_Click(sender As Object, e As EventArgs) Handles btnLoad_List_from_Excel_Auto__Select_Folder_Move_Excel.Click
        FolderBrowserDialog1.ShowNewFolderButton = True
        FolderBrowserDialog1.SelectedPath = txtLoad_List_from_Excel_Auto__Move_Excel_After.Text
        FolderBrowserDialog1.Description = "Select a Folder"
        If FolderBrowserDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            txtLoad_List_from_Excel_Auto__Move_Excel_After.Text = clsUtil.Path_FixTrailingSeparator(FolderBrowserDialog1.SelectedPath, "")
        End If
    End Sub
#End Region

#Region "XREF RePath"
    Private Sub btnXref_RePath__Select_New_Path_Click(sender As Object, e As EventArgs) Handles btnXref_RePath__Select_New_Path.Click
        Dim strPath As String

        strPath = Me.txtXref_RePath__New_Path.Text

        Me.FolderBrowserDialog1.ShowNewFolderButton = True

        ' Same seeding as the zip folder picker: the active drawing's folder when the box is
        ' empty. It also needs m_cBatch to be set.
        If Len(strPath) = 0 Then
            Dim str = m_cBatch.GetActiveDocPath
            Me.FolderBrowserDialog1.SelectedPath = str & "\"
        Else
            Me.FolderBrowserDialog1.SelectedPath = strPath
        End If

        Me.FolderBrowserDialog1.Description = "Select a Folder"
        If Me.FolderBrowserDialog1.ShowDialog() = DialogResult.OK Then
            strPath = Me.FolderBrowserDialog1.SelectedPath
            If Mid(strPath, Len(strPath), 1) <> "\" Then
                strPath = Me.FolderBrowserDialog1.SelectedPath & "\"
            End If

            Me.txtXref_RePath__New_Path.Text = strPath
        End If
    End Sub
#End Region


    Private Sub txtRestart_AutoCAD_After_TextChanged(sender As Object, e As EventArgs) Handles txtRestart_AutoCAD_After.TextChanged
        Dim tb As TextBox = CType(sender, TextBox)
        Dim input As Integer

        ' Only flags the box. E.g. "12" clears the error, while "1.5" or an empty box shows it;
        ' the text itself is left unchanged.
        If Not Integer.TryParse(tb.Text, input) Then
            Me.ErrorProvider1.SetError(tb, "Value must be an integer.")
        Else
            Me.ErrorProvider1.SetError(tb, "")
        End If
    End Sub

    Private Sub GetProcessPathAndFileName()
        ' Looks up each running notepad process and reads its command line through WMI.
        Dim processes As Process() = Process.GetProcessesByName("notepad")
        For Each p As Process In processes
            Try
                Using searcher As Management.ManagementObjectSearcher = New Management.ManagementObjectSearcher("SELECT CommandLine FROM Win32_Process WHERE ProcessId = " & p.Id)
                    For Each obj As Management.ManagementObject In searcher.Get()
                        ' Splitting on the double quote puts a quoted last argument second from
                        ' the end. E.g. "C:\Windows\notepad.exe" "C:\a b.txt" gives five pieces,
                        ' and the second-to-last one is C:\a b.txt.
                        Dim args As String() = obj("CommandLine").ToString.Split(""""c)
                        MsgBox(args(args.Length - 2))
                    Next
                End Using
            Catch e As Win32Exception
            End Try
        Next
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' Only the designer's component container is disposed here; the base call in Finally
            ' runs even if that throws.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
