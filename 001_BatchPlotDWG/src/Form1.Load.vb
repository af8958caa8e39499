' Prepares the main batch-plot window and connects it to a running AutoCAD session before batch
' work can start. The constructor registers file logging from appSettings, restores saved form
' settings and applies fixed UI defaults. Form1_Load then shows a splash on a separate thread,
' builds the file-list grid columns, and loops until exactly one AutoCAD process is running and
' reachable. After that connection, AddPlotterDetails fills the plot area, stamp, plot device and
' plot style lists through m_cBatch, and btnStartBatch is enabled. Selection handlers keep
' m_cBatch's plot area and printer name in step with the lists.
Imports System.Configuration
Imports LogDataNet
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private WithEvents m_cIonicZip As clsIonicZip
    ''' <summary>
    ''' Relays each status message raised by the grid-to-Excel export helper into the status bar, so
    ''' export progress shows without that class touching the form's controls.
    ''' </summary>
    Public Sub Event_DataGridViewToXLS(ByVal value As String) Handles m_cDGV_to_XLS.clsDGV_to_XLS_Event
        ToolStripStatusLabel1.Text = value
    End Sub
    ''' <summary>
    ''' Created in Form1_Load rather than the constructor, so it is Nothing until the form loads.
    ''' The AutoCAD queries in this file (process count, connection, active document, plot devices,
    ''' plot styles) all go through it.
    ''' </summary>
    Private WithEvents m_cBatch As clsBatch
    ''' <summary>
    ''' Constructed in New with Nothing, before InitializeComponent, so its event is already wired
    ''' to Event_DataGridViewToXLS when the controls exist.
    ''' </summary>
    Private WithEvents m_cDGV_to_XLS As clsDGV_to_XLS
    Private m_cExcel As New clsExcel
    Sub New()
        '--- No need to change anything here! 
        m_cDGV_to_XLS = New clsDGV_to_XLS(Nothing)

        Dim c = DirectCast(System.Configuration.ConfigurationManager.GetSection("appSettings"), System.Collections.Specialized.NameValueCollection)
        Logger.Add(New Logging.LogFileListener(c("logAppName"),
                                               c("logDataFolder"),
                                               c("logDataFileSuffixPattern"),
                                               Int32.Parse(c("logDataMaxFileSizeInMB")),
                                               Int32.Parse(c("logDataRetainPolicyFileCount"))))

        InitializeComponent()

        Logger.Info(clsLogToFile.Title.StartProg.ToString)

        m_cMainFormSettings = New clsMainFormSettings
        m_cMainFormSettings.LoadFormSettings(Me)
        ' On later runs, the four lblHide click handlers are invoked directly with Nothing for
        ' sender and args, so those handlers must not rely on either. On the first run on this PC
        ' the two option defaults are set instead.
        If m_cMainFormSettings.FirstRunOnThisPC = False Then
            lblHide1_Click(Nothing, Nothing)
            lblHide2_Click(Nothing, Nothing)
            lblHide3_Click(Nothing, Nothing)
            lblHide4_Click(Nothing, Nothing)
        Else
            Me.chkConfirmEachPlot.Checked = False
            Me.radUseInitialFileForExport.Checked = True
        End If
        ' Shifts each table panel two pixels left while keeping its vertical position from the
        ' designer.
        TableLayoutPanel1.Location = New Point(-2, TableLayoutPanel1.Location.Y)
        TableLayoutPanel2.Location = New Point(-2, TableLayoutPanel2.Location.Y)
        TableLayoutPanel3.Location = New Point(-2, TableLayoutPanel3.Location.Y)
        TableLayoutPanel4.Location = New Point(-2, TableLayoutPanel4.Location.Y)
        ' Spring makes the label take all remaining width of the status strip, so long messages
        ' are not cut short by a fixed label size.
        ToolStripStatusLabel1.Spring = True
        ToolStripStatusLabel1.TextAlign = ContentAlignment.MiddleLeft

        '--- Do not allow user to uncheck this!
        chkConfirmEachPlot.Visible = False
        ' This runs after LoadFormSettings, so any saved checked state is overridden and the
        ' hidden box is always off at startup.
        chkConfirmEachPlot.Checked = False

        UserDGV1_BatchResults.btnClearList.Visible = False
        grpeTransmit.Visible = False
        grpPlotStamp.Visible = False

        '--- Disabled until someone starts AutoCAD with this app
        btnStartBatch.Enabled = False

        txtReplaceBlocks_TargetDrawing.ReadOnly = True
        tabAction.TabPages.Remove(TabPage16)

        '--- Color the app
        clsGradients.PaintControl(Me, Color.CornflowerBlue, Color.White)
        ' The tab page is looked up by its Name string, so this depends on the designer name
        ' staying "TabPage8".
        clsGradients.PaintControl(tabFilesSelection_BatchResults.TabPages("TabPage8"), Color.White, Color.Yellow)
        clsGradients.PaintControl(tabFileSelection, Color.White, Color.LightSkyBlue)
        clsGradients.PaintControl(tabAction, Color.White, Color.LightSkyBlue)

        Me.DoubleBuffered = True

        ' Falls back to 50 only when loaded settings left the box empty; a saved value is kept.
        If txtRestart_AutoCAD_After.Text = "" Then txtRestart_AutoCAD_After.Text = "50"

    End Sub

    Private Sub btnr_Click(sender As Object, e As EventArgs) Handles btnr.Click
        Dim r As New tfr
        r.ShowDialog()
    End Sub
    Private Sub ShowSplash()
        Dim frmSplashScreen As New frmSplashScreen
        frmSplashScreen.ShowDialog()
    End Sub

    Private Sub Form1_DoubleClick(sender As Object, e As EventArgs) Handles MyBase.DoubleClick

    End Sub

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles Me.Load

        Try

            ' The form is made visible first so it appears behind the splash before the blocking
            ' AutoCAD checks below.
            Me.Visible = True

            tabFilesSelection_BatchResults.SelectTab(0)

            Me.Text = My.Application.Info.AssemblyName & " ~ Ver." & My.Application.Info.Version.Major.ToString & "." & My.Application.Info.Version.Minor.ToString & " ~ Northwind Drafting"

            ' ShowDialog blocks the thread it runs on, so the splash gets its own thread while
            ' this method carries on with initialization.
            Dim th As New System.Threading.Thread(AddressOf ShowSplash)
            th.Start()
            ToolStripStatusLabel1.Text = "Please wait. Initializing!"
            ToolStripStatusLabel1.ForeColor = Color.White
            ToolStripStatusLabel1.BackColor = Color.Red
            Cursor = System.Windows.Forms.Cursors.WaitCursor
            ' DoEvents lets the red status text and wait cursor paint before the slower steps that
            ' follow.
            Application.DoEvents()

            HelpAndVersion1.Check("http://www.northwind-drafting.example/AutoCAD/" & Me.GetType.Namespace & "/" & Me.GetType.Namespace & m_iYearVersion.ToString & "Setup")

            ' The copy count is reset to 1 on every start, whatever was saved.
            txtNumberCopies.Text = "1"

            '--- Tooltips
            ToolTipCustom1.SetToolTip(Image1, "Click here to visit our web site and explore more software!")
            ToolTipCustom1.SetToolTip(UserDGV_DragDrop.DataGridView1, "Drag and drop files here. Double click to remove one item at a time from the list.")
            ToolTipCustom1.SetToolTip(btnPaste, "Paste values from the clipboard into the above list. ", "Ex: paste multiple cells copied from Excel.")
            ToolTipCustom1.SetToolTip(btnDragDrop_ExportToExcel, "Export list to Excel for future use (Left click to export with Hyperlinks, Right click to export without).")
            ToolTipCustom1.SetToolTip(btnLoadListfromExcel_SelectExcelFile, "Lists all open Excel files. Select the appropriate Excel file from the list.")
            ToolTipCustom1.SetToolTip(GroupBox11, "Controls whether to print duplicate file names or not.")
            ToolTipCustom1.SetToolTip(optDuplicatesExcelYes, "Controls whether to print duplicate file names or not.")
            ToolTipCustom1.SetToolTip(optDuplicatesExcelNo, "Controls whether to print duplicate file names or not.")
            ToolTipCustom1.SetToolTip(btnLoadListfromExcel_SelectFolder, "If the paths of the documents are not included in the list, browse to the folder where AutoCAD documents are located.")
            ToolTipCustom1.SetToolTip(btnSearchFolders_ExportToExcel, "Export list to Excel for future use (Left click to export with Hyperlinks, Right click to export without).")
            ToolTipCustom1.SetToolTip(btnSearchFolders_SelectFolder, "Search for drawings in the selected folder(s). You can click Select Folder button again to add other files to the list.")
            ToolTipCustom1.SetToolTip(btnSearchFolders_SelectFiles, "Select one or more files. Use Ctrl or Shift keys for multiple selections.")
            ToolTipCustom1.SetToolTip(chkeTransmit, "Attention, when eTransmit is selected the DWG files will be saved prior to the creation of the eTransmit!")
            ToolTipCustom1.SetToolTip(btnStartBatch, "You can batch process AutoCAD DWG, DXF and DWT files.")
            ToolTipCustom1.SetToolTip(btnBatchResults_ExportToExcel, "Export list to Excel (Left click to export with Hyperlinks, Right click to export without).")
            ToolTipCustom1.SetToolTip(grpPlotOffset, "Enter Plot Offset values in MM !", "These values will be automatically converted to inches when necessary.")
            ToolTipCustom1.SetToolTip(txtPlotOffset_X, "Enter Plot Offset values in MM !", "These values will be automatically converted to inches when necessary.")
            ToolTipCustom1.SetToolTip(txtPlotOffset_Y, "Enter Plot Offset values in MM !", "These values will be automatically converted to inches when necessary.")
            ToolTipCustom1.SetToolTip(chkUse_Spooler, "Use a spooler to send all plot files grouped together to the plotter.")
            ToolTipCustom1.SetToolTip(txtRenameBlockDefinitions_Sheet, "Sheet number from where to read block names. Usual value for this field: 1")
            ToolTipCustom1.SetToolTip(txtRenameBlockDefinitions_OldNameColumn, "Column number (or letter) to read current block names from. Usual value for this field: D")
            ToolTipCustom1.SetToolTip(txtRenameBlockDefinitions_NewNameColumn, "Column number (or letter) to read the NEW block names from. Usual value for this field: E")
            ToolTipCustom1.SetToolTip(btnReplace_Text__Select, "Select All Rows.")
            ToolTipCustom1.SetToolTip(btnReplace_Text__NoneSelect, "Unselect All Rows.")

            UserDGV1_ImportPageSetup.GroupBox1.Text = "Page Setups in Active Drawing:"
            UserDGV1_ImportPageSetup.btnClearList.Visible = False

            '--- Set active document scope for process
            optProcessActiveDoc.Checked = True
            optProcessAllOpenDoc.Checked = True

            ' clsBatch receives the form itself, and it must exist before the AutoCAD process loop
            ' below, which calls it.
            m_cBatch = New clsBatch(Me)

            ' A single style, copied from the drag-drop grid's default, is assigned to both file
            ' grids, so both show the same sky-blue selection colour.
            Dim style As New DataGridViewCellStyle(UserDGV_DragDrop.DataGridView1.DefaultCellStyle)
            style.SelectionBackColor = Color.SkyBlue

            ' With AutoGenerateColumns off, this link column shows data only if the bound source
            ' has a column named exactly "Path and File Name".
            Dim HLColumn = New DataGridViewLinkColumn()
            HLColumn.DataPropertyName = "Path and File Name"
            HLColumn.Name = "Path and File Name"
            HLColumn.HeaderText = "Path and File Name"
            HLColumn.SortMode = DataGridViewColumnSortMode.Automatic
            HLColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            UserDGV_DragDrop.DataGridView1.Columns.Add(HLColumn)
            UserDGV_DragDrop.DataGridView1.AutoGenerateColumns = False
            HLColumn.Width = 780
            UserDGV_DragDrop.DataGridView1.DefaultCellStyle = style
            UserDGV_DragDrop.DataGridView1.AllowDrop = True
            UserDGV_DragDrop.DataGridView1.AllowUserToAddRows = False
            UserDGV_DragDrop.DataGridView1.SelectionMode = DataGridViewSelectionMode.FullRowSelect

            Dim HLColumnSF = New DataGridViewLinkColumn()
            HLColumnSF.DataPropertyName = "Path and File Name"
            HLColumnSF.Name = "Path and File Name"
            HLColumnSF.HeaderText = "Path and File Name"
            HLColumnSF.SortMode = DataGridViewColumnSortMode.Automatic
            HLColumnSF.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            UserDGV1_SearchFolders.DataGridView1.Columns.Add(HLColumnSF)
            UserDGV1_SearchFolders.DataGridView1.AutoGenerateColumns = False
            UserDGV1_SearchFolders.DataGridView1.AllowUserToAddRows = False
            UserDGV1_SearchFolders.DataGridView1.DefaultCellStyle = style
            UserDGV1_SearchFolders.DataGridView1.SelectionMode = DataGridViewSelectionMode.FullRowSelect
            HLColumnSF.Width = 780
            UserDGV1_SearchFolders.GroupBox1.Text = "Drawings found in the specified folder(s):"


            ' When t.ein() returns False, the status text is cleared, btnr is shown and a tfr
            ' dialog runs modally before loading continues. Otherwise btnr stays hidden.
            If t.ein() = False Then
                ToolStripStatusLabel1.Text = ""
                btnr.Visible = True
                t.preatirziu(Nothing)
                Dim frm As New tfr
                frm.ShowDialog()
            Else
                btnr.Visible = False
            End If

            ToolStripStatusLabel1.Text = "Please wait. Initializing!"
            Application.DoEvents()
            ' Calls the tab-change handler directly so the current action tab's state is applied
            ' once at startup.
            tabAction_Changed(Nothing, Nothing)

            Dim iProcessCount As Integer
            ' The loop repeats until exactly one "acad" process can be connected to. More than
            ' one: OK counts again, Cancel leaves. None: OK counts again after the user starts
            ' AutoCAD, Cancel exits the loop. Exactly one: it either connects or gives up.
            Do
                iProcessCount = m_cBatch.IsProcessRunning("acad")
                If iProcessCount > 1 Then
                    Select Case MsgBox("You have multiple AutoCAD sessions open!" & vbNewLine &
                                       "Please close the extra AutoCAD session and try again!",
                                       vbOKCancel, "Batch Plot DWG")
                        Case MsgBoxResult.Cancel
                            ResetInterface()
                            Exit Sub
                        Case Else

                    End Select
                ElseIf iProcessCount = 1 Then
                    ' Connects to the AutoCAD release given by m_iYearVersion. A failure exits at
                    ' once, since waiting would not change which release is running.
                    If Not m_cBatch.GetAutoCAD(m_iYearVersion, True) Then
                        MsgBox("Cannot connect to AutoCAD " & m_iYearVersion.ToString & "!" & vbNewLine & _
                               "Please verify that the Batch Plot DWG version matches the AutoCAD version you use. If not, download the correct version of Batch Plot DWG from our website: www.northwind-drafting.example")
                        ResetInterface()
                        Exit Sub
                    Else
                        GoTo AutoCADConnected
                    End If
                ElseIf iProcessCount = 0 Then
                    Select Case MsgBox("Please start AutoCAD " & m_iYearVersion.ToString & " then click OK!",
                                       vbOKCancel, "Batch Plot DWG")
                        Case MsgBoxResult.Cancel
                            Exit Do
                        Case Else

                    End Select

                End If
            Loop
            ' Reached only through Cancel on the no-AutoCAD prompt. Like the other Exit Sub paths,
            ' it skips enabling btnStartBatch.
            ResetInterface()
            Exit Sub
AutoCADConnected:
            Activate()
            AddPlotterDetails()

        Catch ex As Exception
            ' Any exception here, including the "not responding" one thrown by GetPlotDevices, is
            ' handed to clsError. Execution then falls through to the lines below.
            clsError.FormatErrorText(ex, "")
        End Try
        ResetInterface()
        ' Reached after a successful connection or after a caught exception. The early Exit Sub
        ' paths never get here, so the button stays disabled.
        btnStartBatch.Enabled = True

    End Sub
    Private Sub AddPlotterDetails()
        ToolStripStatusLabel1.Text = "Please wait..."
        ToolStripStatusLabel1.ForeColor = Color.White
        ToolStripStatusLabel1.BackColor = Color.Red
        Cursor = System.Windows.Forms.Cursors.WaitCursor
        Application.DoEvents()

        ' The active document is registered with m_cBatch before the plot devices and styles are
        ' queried.
        m_cBatch.SetOrAddActiveDoc()

        '------ Plot AREAs
        lstPlotArea.Items.Clear()
        ' The trailing numbers are the values ConvertPlotAreaToPlotType returns, not list
        ' positions.
        lstPlotArea.Items.Add("Display") '0
        lstPlotArea.Items.Add("Extents") '1
        lstPlotArea.Items.Add("Limits")  '2
        lstPlotArea.Items.Add("Layout")  '5
        lstPlotArea.Items.Add("Window")  '4

        ' Reassigning Text asks the list to reselect an item with the same text after the refill.
        ' If nothing is selected, Extents becomes the default.
        lstPlotArea.Text = lstPlotArea.Text
        If lstPlotArea.Text = "" Then lstPlotArea.Text = "Extents"

        '------ Stamp only if PDF
        cboPlotStamp.Items.Clear()
        ' The empty first entry allows "no stamp" to be chosen.
        cboPlotStamp.Items.Add("")
        cboPlotStamp.Items.Add("RELEASED FOR APPROVAL")
        cboPlotStamp.Items.Add("RELEASED FOR CONSTRUCTION")
        cboPlotStamp.Items.Add("RELEASED FOR FABRICATION")
        cboPlotStamp.Items.Add("RELEASED FOR PROTOTYPE")
        cboPlotStamp.Text = cboPlotStamp.Text

        '------ Plot PrinterS
        GetPlotDevices()

        ' Re-runs the export checkbox logic once the device list has been filled.
        chkExport_CheckedChanged(Nothing, Nothing)

        '--- Fill Plot Style list and select default 
        ToolStripStatusLabel1.Text = "Getting Plot Styles..."
        ToolStripStatusLabel1.ForeColor = Color.White
        ToolStripStatusLabel1.BackColor = Color.Red
        Cursor = System.Windows.Forms.Cursors.WaitCursor
        Application.DoEvents()

        '------ SAVE current settings. TEXTBOX and LISTBOX get lost once PlotStyleTable items change
        Dim sCTB As String = lstCTB_PlotStyleTable.Text
        Dim sSTB As String = lstSTB_PlotStyleTable.Text

        lstCTB_PlotStyleTable.Text = ""
        lstSTB_PlotStyleTable.Text = ""

        ' Style tables are split by file extension. A name ending in "ctb" (any case, so
        ' "Mono.CTB" counts) goes to the CTB list, and every other name, such as "acad.stb", goes
        ' to the STB list. The previous selection is restored only if the same name comes back.
        Dim PlotStyleTable() As Object = m_cBatch.GetPlotStyleTable
        lstCTB_PlotStyleTable.Items.Clear()
        lstSTB_PlotStyleTable.Items.Clear()
        If IsArray(PlotStyleTable) Then
            For i As Integer = LBound(PlotStyleTable) To UBound(PlotStyleTable)
                If PlotStyleTable(i).ToString.ToLower.EndsWith("ctb") Then
                    lstCTB_PlotStyleTable.Items.Add(PlotStyleTable(i).ToString)
                    If sCTB = PlotStyleTable(i).ToString Then lstCTB_PlotStyleTable.Text = sCTB
                Else
                    lstSTB_PlotStyleTable.Items.Add(PlotStyleTable(i).ToString)
                    If sSTB = PlotStyleTable(i).ToString Then lstSTB_PlotStyleTable.Text = sSTB
                End If
            Next
        End If
        ' Sorting is switched on after the fill, so the restored selections are set while the
        ' items are still in AutoCAD's order.
        lstCTB_PlotStyleTable.Sorted = True
        lstSTB_PlotStyleTable.Sorted = True

        ResetInterface()

    End Sub
    ''' <summary>
    ''' Clicking the already-selected item again clears the selection, which lets the user choose no
    ''' CTB table. Tag holds the index from the previous click: for example, click item 3 and Tag
    ''' becomes 3; click item 3 again and the selection is cleared with Tag set to -1; a third click
    ''' selects it again.
    ''' </summary>
    Private Sub lstCTB_PlotStyleTable_MouseUp(sender As Object, e As MouseEventArgs) Handles lstCTB_PlotStyleTable.MouseUp
        If CInt(lstCTB_PlotStyleTable.Tag) = lstCTB_PlotStyleTable.SelectedIndex Then
            lstCTB_PlotStyleTable.SelectedItems.Clear()
            lstCTB_PlotStyleTable.Text = ""
            lstCTB_PlotStyleTable.Tag = -1
        Else
            lstCTB_PlotStyleTable.Tag = lstCTB_PlotStyleTable.SelectedIndex
        End If
    End Sub
    ''' <summary>
    ''' Resyncs Tag with the current selection whenever the list is shown or hidden, so the next
    ''' click on the selected item deselects it.
    ''' </summary>
    Private Sub lstCTB_PlotStyleTable_VisibleChanged(sender As Object, e As EventArgs) Handles lstCTB_PlotStyleTable.VisibleChanged
        lstCTB_PlotStyleTable.Tag = lstCTB_PlotStyleTable.SelectedIndex
    End Sub
    ''' <summary>
    ''' Same toggle-off behaviour as the CTB list, for STB plot style tables.
    ''' </summary>
    Private Sub lstSTB_PlotStyleTable_MouseUp(sender As Object, e As MouseEventArgs) Handles lstSTB_PlotStyleTable.MouseUp
        If CInt(lstSTB_PlotStyleTable.Tag) = lstSTB_PlotStyleTable.SelectedIndex Then
            lstSTB_PlotStyleTable.SelectedItems.Clear()
            lstSTB_PlotStyleTable.Text = ""
            lstSTB_PlotStyleTable.Tag = -1
        Else
            lstSTB_PlotStyleTable.Tag = lstSTB_PlotStyleTable.SelectedIndex
        End If
    End Sub
    Private Sub lstSTB_PlotStyleTable_VisibleChanged(sender As Object, e As EventArgs) Handles lstSTB_PlotStyleTable.VisibleChanged
        lstSTB_PlotStyleTable.Tag = lstSTB_PlotStyleTable.SelectedIndex
    End Sub

    ''' <summary>
    ''' An empty text is ignored, so m_cBatch keeps its previous plot area when nothing is selected.
    ''' </summary>
    Private Sub lstPlotArea_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lstPlotArea.SelectedIndexChanged
        If Len(lstPlotArea.Text) > 0 Then
            m_cBatch.iPlotArea = ConvertPlotAreaToPlotType(lstPlotArea.Text)
        End If
    End Sub
    ''' <summary>
    ''' Maps the displayed names to the ClsAcadLateBind plot-type constants. Any unlisted text
    ''' returns -1. Because the mapping goes by name, the order of items in lstPlotArea does not
    ''' matter.
    ''' </summary>
    Private Function ConvertPlotAreaToPlotType(ByRef sPlotArea As String) As Integer
        Select Case sPlotArea
            Case "Display"
                Return ClsAcadLateBind.acDisplay
            Case "Extents"
                Return ClsAcadLateBind.acExtents
            Case "Limits"
                Return ClsAcadLateBind.acLimits
            Case "Layout"
                Return ClsAcadLateBind.acLayout
            Case "Window"
                Return ClsAcadLateBind.acWindow
            Case Else
                Return -1
        End Select
    End Function

    ''' <summary>
    ''' Queries AutoCAD for its plot devices and appends five "DWG To" pseudo-devices that are
    ''' handled separately in lstPlotDevices_SelectedIndexChanged.
    ''' </summary>
    Private Sub GetPlotDevices()
        ToolStripStatusLabel1.Text = "Getting Plot Devices..."
        ToolStripStatusLabel1.ForeColor = Color.White
        ToolStripStatusLabel1.BackColor = Color.Red
        Cursor = System.Windows.Forms.Cursors.WaitCursor
        Application.DoEvents()
        Dim PlotDevices() As Object = m_cBatch.GetPlotDevices
        ' A non-array result is treated as AutoCAD being unresponsive. When called from Form1_Load
        ' through AddPlotterDetails, this exception ends up in Form1_Load's Catch.
        If Not IsArray(PlotDevices) Then
            ToolStripStatusLabel1.Text = ""
            Throw New System.Exception("AutoCAD is not responding! Please verify if AutoCAD is waiting for a user input, and then try again.")
        End If
        ' Each ReDim Preserve grows the array by one and keeps its contents. For example, 10
        ' devices (UBound 9) become 15 entries (UBound 14) after the five appends.
        ReDim Preserve PlotDevices(UBound(PlotDevices) + 1)
        PlotDevices(UBound(PlotDevices)) = "DWG To BMP"
        ReDim Preserve PlotDevices(UBound(PlotDevices) + 1)
        PlotDevices(UBound(PlotDevices)) = "DWG To DXF"
        ReDim Preserve PlotDevices(UBound(PlotDevices) + 1)
        PlotDevices(UBound(PlotDevices)) = "DWG To EPS"
        ReDim Preserve PlotDevices(UBound(PlotDevices) + 1)
        PlotDevices(UBound(PlotDevices)) = "DWG To SAT"
        ReDim Preserve PlotDevices(UBound(PlotDevices) + 1)
        PlotDevices(UBound(PlotDevices)) = "DWG To WMF"


        lstPlotDevices.Items.Clear()
        Dim i As Integer
        For i = LBound(PlotDevices) To UBound(PlotDevices)
            lstPlotDevices.Items.Add(PlotDevices(i))
        Next
        ' Sorting mixes the appended pseudo-devices alphabetically with AutoCAD's devices.
        ' Reassigning Text then reselects the previous device if it is still listed.
        lstPlotDevices.Sorted = True
        lstPlotDevices.Text = lstPlotDevices.Text
    End Sub

    ''' <summary>
    ''' Sorts the chosen device into one of three cases. File-producing devices force export on and
    ''' load media sizes. "DWG To" pseudo-devices force export on and disable the media and style
    ''' groups. Any other device is treated as a printer, with media sizes loaded and export
    ''' unchecked but left enabled.
    ''' </summary>
    Private Sub lstPlotDevices_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstPlotDevices.SelectedIndexChanged
        Dim sTemp As String = lstPlotDevices.Text
        ' The three groups are re-enabled first so that switching away from a "DWG To" device
        ' restores them.
        grpMediaSizes.Enabled = True
        grpCTBPlotStyles.Enabled = True
        grpSTBPlotStyles.Enabled = True
        If sTemp = "Adobe PDF" Or _
        sTemp = "DWF6 ePlot.pc3" Or _
        sTemp = "DWFx ePlot (XPS Compatible).pc3" Or _
        sTemp = "DWG To PDF.pc3" Or _
        sTemp = "PublishToWeb JPG.pc3" Or _
        sTemp = "PublishToWeb PNG.pc3" Then
            chkExport.Checked = True
            chkExport.Enabled = False
            If sTemp <> "" Then
                ' The printer name is stored on m_cBatch before GetMediaSize runs.
                m_cBatch.sPrinterName = sTemp
                GetMediaSize()
                chkExport_CheckedChanged(Nothing, Nothing)
            End If
        ElseIf sTemp = "DWG To BMP" Or _
                sTemp = "DWG To DXF" Or _
                sTemp = "DWG To EPS" Or _
                sTemp = "DWG To SAT" Or _
                sTemp = "DWG To WMF" Then
            ' These pseudo-devices clear the media list and disable media and plot-style
            ' selection; only the printer name is passed to m_cBatch.
            chkExport.Checked = True
            chkExport.Enabled = False
            m_cBatch.sPrinterName = sTemp
            lstMediaSizes.Items.Clear()
            grpMediaSizes.Enabled = False
            grpCTBPlotStyles.Enabled = False
            grpSTBPlotStyles.Enabled = False

        Else
            ' An empty selection skips the media lookup, but export is still unchecked and
            ' re-enabled.
            If sTemp <> "" Then
                m_cBatch.sPrinterName = sTemp
                GetMediaSize()
            End If
            chkExport.Checked = False
            chkExport.Enabled = True
        End If

        ResetInterface()

    End Sub

End Class
