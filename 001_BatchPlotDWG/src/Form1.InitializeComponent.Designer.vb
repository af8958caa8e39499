Partial Class Form1
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.tabFilesSelection_BatchResults = New TabControl()
        Me.TabPage7 = New TabPage()
        Me.TabPage8 = New TabPage()
        Me.tabFileSelection = New TabControl()
        Me.TabPage1 = New TabPage()
        Me.TabPage2 = New TabPage()
        Me.TabPage22 = New TabPage()
        Me.TabPage3 = New TabPage()
        Me.TabPage4 = New TabPage()
        Me.TabPage5 = New TabPage()
        Me.TableLayoutPanel1 = New TableLayoutPanel()
        Me.PictureBox1 = New PictureBox()
        Me.Label16 = New Label()
        Me.Label18 = New Label()
        Me.lblHide1 = New Label()
        Me.UserDGV_DragDrop = New Global.BatchPlotDWG.UserDGV()
        Me.btnPaste = New Button()
        Me.btnDragDrop_ExportToExcel = New Button()
        Me.TableLayoutPanel2 = New TableLayoutPanel()
        Me.PictureBox2 = New PictureBox()
        Me.Label7 = New Label()
        Me.lblHide2 = New Label()
        Me.GroupBox9 = New GroupBox()
        Me.txtReadDataFromExcelFile = New TextBox()
        Me.btnLoadListfromExcel_SelectExcelFile = New Button()
        Me.Label3 = New Label()
        Me.txtReadSheetNumber = New TextBox()
        Me.Label4 = New Label()
        Me.txtReadLookUpColumn = New TextBox()
        Me.Label5 = New Label()
        Me.txtReadStartAtRow = New TextBox()
        Me.GroupBox10 = New GroupBox()
        Me.optFileLocationInExcelLoadList = New RadioButton()
        Me.optUseFolderLoadList = New RadioButton()
        Me.txtLoadListfromExcel_UseFolder = New TextBox()
        Me.btnLoadListfromExcel_SelectFolder = New Button()
        Me.GroupBox11 = New GroupBox()
        Me.optDuplicatesExcelYes = New RadioButton()
        Me.optDuplicatesExcelNo = New RadioButton()
        Me.GroupBox25 = New GroupBox()
        Me.txtLoad_List_from_Excel_Auto__Select_Folder = New TextBox()
        Me.btnLoad_List_from_Excel_Auto__Select_Folder = New Button()
        Me.Label58 = New Label()
        Me.txtLoad_List_from_Excel_Auto__ReadSheetNumber = New TextBox()
        Me.Label59 = New Label()
        Me.txtLoad_List_from_Excel_Auto__ReadLookUpColumn = New TextBox()
        Me.Label60 = New Label()
        Me.txtLoad_List_from_Excel_Auto__ReadStartAtRow = New TextBox()
        Me.GroupBox26 = New GroupBox()
        Me.radLoad_List_from_Excel_Auto__Duplicates = New RadioButton()
        Me.RadioButton2 = New RadioButton()
        Me.GroupBox27 = New GroupBox()
        Me.txtLoad_List_from_Excel_Auto__Move_Excel_After = New TextBox()
        Me.btnLoad_List_from_Excel_Auto__Select_Folder_Move_Excel = New Button()
        Me.TableLayoutPanel3 = New TableLayoutPanel()
        Me.PictureBox3 = New PictureBox()
        Me.Label17 = New Label()
        Me.Label22 = New Label()
        Me.lblHide3 = New Label()
        Me.Label1 = New Label()
        Me.txtSelectFolderSearchFoldersTab = New TextBox()
        Me.btnSearchFolders_SelectFolder = New Button()
        Me.btnSearchFolders_SelectFiles = New Button()
        Me.chkUseSubFolders = New CheckBox()
        Me.UserDGV1_SearchFolders = New Global.BatchPlotDWG.UserDGV()
        Me.btnSearchFolders_ExportToExcel = New Button()
        Me.optProcessAllOpenDoc = New RadioButton()
        Me.chkCloseAllFiles = New CheckBox()
        Me.optProcessActiveDoc = New RadioButton()
        Me.UserDGV1_BatchResults = New Global.BatchPlotDWG.UserDGV()
        Me.btnBatchResults_ExportToExcel = New Button()
        Me.Label12 = New Label()
        Me.btnReplace_Text__Select = New Button()
        Me.btnReplace_Text__NoneSelect = New Button()
        Me.tabAction = New TabControl()
        Me.TabPage9 = New TabPage()
        Me.TabPage10 = New TabPage()
        Me.TabPage21 = New TabPage()
        Me.TabPage12 = New TabPage()
        Me.TabPage11 = New TabPage()
        Me.TabPage13 = New TabPage()
        Me.TabPage14 = New TabPage()
        Me.TabPage15 = New TabPage()
        Me.TabPage18 = New TabPage()
        Me.TabPage17 = New TabPage()
        Me.TabPage6 = New TabPage()
        Me.TabPage24 = New TabPage()
        Me.TabPage19 = New TabPage()
        Me.TabPage23 = New TabPage()
        Me.TabPage20 = New TabPage()
        Me.TabPage16 = New TabPage()
        Me.TableLayoutPanel4 = New TableLayoutPanel()
        Me.PictureBox4 = New PictureBox()
        Me.Label9 = New Label()
        Me.Label2 = New Label()
        Me.Label8 = New Label()
        Me.lblHide4 = New Label()
        Me.GroupBox12 = New GroupBox()
        Me.Label13 = New Label()
        Me.chkExport = New CheckBox()
        Me.grpExportedFileLocation = New GroupBox()
        Me.radUseInitialFileForExport = New RadioButton()
        Me.radUseFolderForExport = New RadioButton()
        Me.txtExportedFileLocation = New TextBox()
        Me.btnSelectExportedFileLocation = New Button()
        Me.chkExport_Include_layout_name = New CheckBox()
        Me.GroupBox4 = New GroupBox()
        Me.radUseThisName = New RadioButton()
        Me.txtZipFileName = New TextBox()
        Me.radZipFilesIndividually = New RadioButton()
        Me.GroupBox18 = New GroupBox()
        Me.Label6 = New Label()
        Me.txtZipFileLocation = New TextBox()
        Me.btnSelectZipFileLocation = New Button()
        Me.radReplace_Text__1Pair = New RadioButton()
        Me.radReplace_Text__Multiple_Pairs = New RadioButton()
        Me.grpReplace_Text__1Pair = New GroupBox()
        Me.Label52 = New Label()
        Me.txtFindText = New TextBox()
        Me.Label53 = New Label()
        Me.txtReplaceText = New TextBox()
        Me.grpReplace_Text__Multiple_Pairs = New GroupBox()
        Me.txtReplace_Text__Select_Source_ExcelFile = New TextBox()
        Me.btnReplace_Text__Select_Source_ExcelFile = New Button()
        Me.Label54 = New Label()
        Me.txtReplace_Text__SheetNumber = New TextBox()
        Me.Label55 = New Label()
        Me.txtReplace_Text__StartAtRow = New TextBox()
        Me.Label56 = New Label()
        Me.txtReplace_Text__FindTextColumn = New TextBox()
        Me.Label57 = New Label()
        Me.txtReplace_Text__ReplaceTextColumn = New TextBox()
        Me.GroupBox23 = New GroupBox()
        Me.chkTextModelSpace = New CheckBox()
        Me.chkTextPaperSpace = New CheckBox()
        Me.chkTextBlockDefinitions = New CheckBox()
        Me.chkAttributesModelSpace = New CheckBox()
        Me.chkAttributesPaperSpace = New CheckBox()
        Me.GroupBox24 = New GroupBox()
        Me.chkCaseSensitive = New CheckBox()
        Me.chkWholeWord = New CheckBox()
        Me.GroupBox32 = New GroupBox()
        Me.radReplace_Text__Preview = New RadioButton()
        Me.radReplace_Text__Replace = New RadioButton()
        Me.GroupBox33 = New GroupBox()
        Me.txtReplace_Text__Note = New TextBox()
        Me.GroupBox3 = New GroupBox()
        Me.Label14 = New Label()
        Me.Label15 = New Label()
        Me.GroupBox1 = New GroupBox()
        Me.Label10 = New Label()
        Me.Label11 = New Label()
        Me.chkPurgeAll = New CheckBox()
        Me.chkAuditAndFixErrors = New CheckBox()
        Me.chkPurgeAllAgain = New CheckBox()
        Me.GroupBox5 = New GroupBox()
        Me.Label19 = New Label()
        Me.Label20 = New Label()
        Me.chkListBlockDefinitions_IncludeXref = New CheckBox()
        Me.chkListBlockDefinitions_ListEntitiesPropertiesInsideBlocks = New CheckBox()
        Me.chkListBlockDefinitions_DetectEmptyBlockDefinition = New CheckBox()
        Me.GroupBox20 = New GroupBox()
        Me.txtRenameBlockDefinitions_ExcelFile = New TextBox()
        Me.btnRenameBlockDefinitions_SelectXls = New Button()
        Me.Label25 = New Label()
        Me.txtRenameBlockDefinitions_Sheet = New TextBox()
        Me.Label26 = New Label()
        Me.txtRenameBlockDefinitions_OldNameColumn = New TextBox()
        Me.Label27 = New Label()
        Me.txtRenameBlockDefinitions_NewNameColumn = New TextBox()
        Me.Label24 = New Label()
        Me.GroupBox7 = New GroupBox()
        Me.Label28 = New Label()
        Me.Label29 = New Label()
        Me.chkListBlockReferences_ListAttributes = New CheckBox()
        Me.chkListBlockReferences_DetectEmptyBlockReferences = New CheckBox()
        Me.GroupBox8 = New GroupBox()
        Me.txtReplaceBlocks_SourceDrawing = New TextBox()
        Me.btnReplaceBlocks_SourceDrawing = New Button()
        Me.GroupBox14 = New GroupBox()
        Me.txtReplaceBlocks_TargetDrawing = New TextBox()
        Me.GroupBox13 = New GroupBox()
        Me.Label30 = New Label()
        Me.Label31 = New Label()
        Me.Label32 = New Label()
        Me.GroupBox15 = New GroupBox()
        Me.chkReplaceBlocks_ModelSpace = New CheckBox()
        Me.chkReplaceBlocks_AllPaperSpaces = New CheckBox()
        Me.radReplaceBlocks_PreserveExistingAttValues = New RadioButton()
        Me.radReplaceBlocks_EmptyAttributesValues = New RadioButton()
        Me.chkReplaceBlocks_PreserveDynamicPropValues = New CheckBox()
        Me.chkReplaceBlocks_DeleteMatchedReferences = New CheckBox()
        Me.chkReplaceBlocks_DeleteMatchedDefinitions = New CheckBox()
        Me.Label33 = New Label()
        Me.txtReplaceBlocks_Suffix = New TextBox()
        Me.GroupBox6 = New GroupBox()
        Me.Label21 = New Label()
        Me.Label23 = New Label()
        Me.GroupBox17 = New GroupBox()
        Me.Label38 = New Label()
        Me.Label39 = New Label()
        Me.GroupBox16 = New GroupBox()
        Me.chkInsertAllBlocks_SkipStarBlocks = New CheckBox()
        Me.Label34 = New Label()
        Me.txtInsertAllBlocks_OffsetBetweenBlocks = New TextBox()
        Me.chkInsertAllBlocks_InsertTextWithBlockNames = New CheckBox()
        Me.Label35 = New Label()
        Me.txtInsertAllBlocks_OffsetBetweenBlocksAndBlocksNames = New TextBox()
        Me.Label49 = New Label()
        Me.txtInsertAllBlocks_Height_BlockName = New TextBox()
        Me.GroupBox19 = New GroupBox()
        Me.chkInsertAllBlocks_InsertDynamicBlocksInAllTheirStates = New CheckBox()
        Me.Label40 = New Label()
        Me.txtInsertAllBlocks_OffsetBetweenDynamicBlocksStates = New TextBox()
        Me.chkInsertAllBlocks_InsertDynStatesNames = New CheckBox()
        Me.Label48 = New Label()
        Me.txtInsertAllBlocks_Height_BlockState = New TextBox()
        Me.Label37 = New Label()
        Me.GroupBox21 = New GroupBox()
        Me.Label36 = New Label()
        Me.Label41 = New Label()
        Me.Label42 = New Label()
        Me.txtListXData_ApplicationName = New TextBox()
        Me.GroupBox22 = New GroupBox()
        Me.Label47 = New Label()
        Me.Label44 = New Label()
        Me.btnImport_Page_Setup__List_Page_Setups = New Button()
        Me.Label43 = New Label()
        Me.UserDGV1_ImportPageSetup = New Global.BatchPlotDWG.UserDGV()
        Me.GroupBox28 = New GroupBox()
        Me.Label61 = New Label()
        Me.Label62 = New Label()
        Me.Label63 = New Label()
        Me.GroupBox29 = New GroupBox()
        Me.txtXref_RePath__New_Path = New TextBox()
        Me.btnXref_RePath__Select_New_Path = New Button()
        Me.Label64 = New Label()
        Me.txtRestart_AutoCAD_After = New TextBox()
        Me.Label50 = New Label()
        Me.cboBarCodes_Type = New ComboBox()
        Me.Label51 = New Label()
        Me.txtBarCodes_Text_to_encode = New TextBox()
        Me.BarCodes_CopyToClipboard = New Button()
        Me.lblBarCodes_Error = New Label()
        Me.picBarCodes = New PictureBox()
        Me.radUseFolderConvertion = New RadioButton()
        Me.radUseFolderExport = New RadioButton()
        Me.GroupBox2 = New GroupBox()
        Me.lstPlotDevices = New ListBox()
        Me.grpMediaSizes = New GroupBox()
        Me.lstMediaSizes = New ListBox()
        Me.grpCTBPlotStyles = New GroupBox()
        Me.lstCTB_PlotStyleTable = New ListBox()
        Me.grpSTBPlotStyles = New GroupBox()
        Me.lstSTB_PlotStyleTable = New ListBox()
        Me.grpPlotArea = New GroupBox()
        Me.lstPlotArea = New ListBox()
        Me.grpDrawing_Orientation = New GroupBox()
        Me.radAutoSelectOrientation = New RadioButton()
        Me.rad0Degrees = New RadioButton()
        Me.rad90Degrees = New RadioButton()
        Me.grpNumberCopies = New GroupBox()
        Me.txtNumberCopies = New TextBox()
        Me.grpModalPaperOptions = New GroupBox()
        Me.Option21 = New RadioButton()
        Me.Option22 = New RadioButton()
        Me.Option23 = New RadioButton()
        Me.Option24 = New RadioButton()
        Me.Option25 = New RadioButton()
        Me.grpPlotOffset = New GroupBox()
        Me.chkCenterPlot = New CheckBox()
        Me.Label45 = New Label()
        Me.txtPlotOffset_X = New TextBox()
        Me.Label46 = New Label()
        Me.txtPlotOffset_Y = New TextBox()
        Me.chkUse_Spooler = New CheckBox()
        Me.chkConfirmEachPlot = New CheckBox()
        Me.grpPlotStamp = New GroupBox()
        Me.cboPlotStamp = New ComboBox()
        Me.grpeTransmit = New GroupBox()
        Me.chkeTransmit = New CheckBox()
        Me.btnStartBatch = New Button()
        Me.btnExit = New Button()
        Me.btnr = New Button()
        Me.HelpAndVersion1 = New Global.BatchPlotDWG.HelpAndVersion()
        Me.LogButton1 = New Global.BatchPlotDWG.LogButton()
        Me.Image1 = New PictureBox()
        Me.StatusStrip1 = New StatusStrip()
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolTipCustom1 = New ToolTipCustom.ToolTipCustom(Me.components)
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.tabFilesSelection_BatchResults.SuspendLayout()
        Me.TabPage7.SuspendLayout()
        Me.TabPage8.SuspendLayout()
        Me.tabFileSelection.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.TabPage22.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.TabPage5.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.GroupBox9.SuspendLayout()
        Me.GroupBox10.SuspendLayout()
        Me.GroupBox11.SuspendLayout()
        Me.GroupBox25.SuspendLayout()
        Me.GroupBox26.SuspendLayout()
        Me.GroupBox27.SuspendLayout()
        Me.TableLayoutPanel3.SuspendLayout()
        Me.tabAction.SuspendLayout()
        Me.TabPage9.SuspendLayout()
        Me.TabPage10.SuspendLayout()
        Me.TabPage21.SuspendLayout()
        Me.TabPage12.SuspendLayout()
        Me.TabPage11.SuspendLayout()
        Me.TabPage13.SuspendLayout()
        Me.TabPage14.SuspendLayout()
        Me.TabPage15.SuspendLayout()
        Me.TabPage18.SuspendLayout()
        Me.TabPage17.SuspendLayout()
        Me.TabPage6.SuspendLayout()
        Me.TabPage24.SuspendLayout()
        Me.TabPage19.SuspendLayout()
        Me.TabPage23.SuspendLayout()
        Me.TabPage20.SuspendLayout()
        Me.TabPage16.SuspendLayout()
        Me.TableLayoutPanel4.SuspendLayout()
        Me.GroupBox12.SuspendLayout()
        Me.grpExportedFileLocation.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox18.SuspendLayout()
        Me.grpReplace_Text__1Pair.SuspendLayout()
        Me.grpReplace_Text__Multiple_Pairs.SuspendLayout()
        Me.GroupBox23.SuspendLayout()
        Me.GroupBox24.SuspendLayout()
        Me.GroupBox32.SuspendLayout()
        Me.GroupBox33.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.GroupBox20.SuspendLayout()
        Me.GroupBox7.SuspendLayout()
        Me.GroupBox8.SuspendLayout()
        Me.GroupBox14.SuspendLayout()
        Me.GroupBox13.SuspendLayout()
        Me.GroupBox15.SuspendLayout()
        Me.GroupBox6.SuspendLayout()
        Me.GroupBox17.SuspendLayout()
        Me.GroupBox16.SuspendLayout()
        Me.GroupBox19.SuspendLayout()
        Me.GroupBox21.SuspendLayout()
        Me.GroupBox22.SuspendLayout()
        Me.GroupBox28.SuspendLayout()
        Me.GroupBox29.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.grpMediaSizes.SuspendLayout()
        Me.grpCTBPlotStyles.SuspendLayout()
        Me.grpSTBPlotStyles.SuspendLayout()
        Me.grpPlotArea.SuspendLayout()
        Me.grpDrawing_Orientation.SuspendLayout()
        Me.grpNumberCopies.SuspendLayout()
        Me.grpModalPaperOptions.SuspendLayout()
        Me.grpPlotOffset.SuspendLayout()
        Me.grpPlotStamp.SuspendLayout()
        Me.grpeTransmit.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'tabFilesSelection_BatchResults
        '
        Me.tabFilesSelection_BatchResults.Anchor = CType((((AnchorStyles.Top Or AnchorStyles.Bottom) Or AnchorStyles.Left) Or AnchorStyles.Right), AnchorStyles)
        Me.tabFilesSelection_BatchResults.Controls.Add(Me.TabPage7)
        Me.tabFilesSelection_BatchResults.Controls.Add(Me.TabPage8)
        Me.tabFilesSelection_BatchResults.Location = New Point(6, 6)
        Me.tabFilesSelection_BatchResults.Name = "tabFilesSelection_BatchResults"
        Me.tabFilesSelection_BatchResults.Size = New Size(800, 430)
        '
        'TabPage7
        '
        Me.TabPage7.Controls.Add(Me.tabFileSelection)
        Me.TabPage7.Location = New Point(4, 22)
        Me.TabPage7.Name = "TabPage7"
        Me.TabPage7.Size = New Size(792, 404)
        Me.TabPage7.Text = "File Selection"
        '
        'TabPage8
        '
        Me.TabPage8.Controls.Add(Me.UserDGV1_BatchResults)
        Me.TabPage8.Controls.Add(Me.btnBatchResults_ExportToExcel)
        Me.TabPage8.Controls.Add(Me.Label12)
        Me.TabPage8.Controls.Add(Me.btnReplace_Text__Select)
        Me.TabPage8.Controls.Add(Me.btnReplace_Text__NoneSelect)
        Me.TabPage8.Location = New Point(4, 22)
        Me.TabPage8.Name = "TabPage8"
        Me.TabPage8.Size = New Size(792, 404)
        Me.TabPage8.Text = "Batch Results"
        '
        'tabFileSelection
        '
        Me.tabFileSelection.Controls.Add(Me.TabPage1)
        Me.tabFileSelection.Controls.Add(Me.TabPage2)
        Me.tabFileSelection.Controls.Add(Me.TabPage22)
        Me.tabFileSelection.Controls.Add(Me.TabPage3)
        Me.tabFileSelection.Controls.Add(Me.TabPage4)
        Me.tabFileSelection.Controls.Add(Me.TabPage5)
        Me.tabFileSelection.Name = "tabFileSelection"
        Me.tabFileSelection.Dock = DockStyle.Fill
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.TableLayoutPanel1)
        Me.TabPage1.Controls.Add(Me.UserDGV_DragDrop)
        Me.TabPage1.Controls.Add(Me.btnPaste)
        Me.TabPage1.Controls.Add(Me.btnDragDrop_ExportToExcel)
        Me.TabPage1.Location = New Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Size = New Size(784, 380)
        Me.TabPage1.Text = "Drag and Drop"
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.TableLayoutPanel2)
        Me.TabPage2.Controls.Add(Me.GroupBox9)
        Me.TabPage2.Controls.Add(Me.GroupBox10)
        Me.TabPage2.Controls.Add(Me.GroupBox11)
        Me.TabPage2.Location = New Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Size = New Size(784, 380)
        Me.TabPage2.Text = "Load List from Excel"
        '
        'TabPage22
        '
        Me.TabPage22.Controls.Add(Me.GroupBox25)
        Me.TabPage22.Controls.Add(Me.GroupBox26)
        Me.TabPage22.Controls.Add(Me.GroupBox27)
        Me.TabPage22.Location = New Point(4, 22)
        Me.TabPage22.Name = "TabPage22"
        Me.TabPage22.Size = New Size(784, 380)
        Me.TabPage22.Text = "Load List from Excel Auto"
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.TableLayoutPanel3)
        Me.TabPage3.Controls.Add(Me.Label1)
        Me.TabPage3.Controls.Add(Me.txtSelectFolderSearchFoldersTab)
        Me.TabPage3.Controls.Add(Me.btnSearchFolders_SelectFolder)
        Me.TabPage3.Controls.Add(Me.btnSearchFolders_SelectFiles)
        Me.TabPage3.Controls.Add(Me.chkUseSubFolders)
        Me.TabPage3.Controls.Add(Me.UserDGV1_SearchFolders)
        Me.TabPage3.Controls.Add(Me.btnSearchFolders_ExportToExcel)
        Me.TabPage3.Location = New Point(4, 22)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Size = New Size(784, 380)
        Me.TabPage3.Text = "Search Folders"
        '
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me.optProcessAllOpenDoc)
        Me.TabPage4.Controls.Add(Me.chkCloseAllFiles)
        Me.TabPage4.Location = New Point(4, 22)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Size = New Size(784, 380)
        Me.TabPage4.Text = "All Open Drawings"
        '
        'TabPage5
        '
        Me.TabPage5.Controls.Add(Me.optProcessActiveDoc)
        Me.TabPage5.Location = New Point(4, 22)
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage5.Size = New Size(784, 380)
        Me.TabPage5.Text = "Active Drawing"
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Controls.Add(Me.PictureBox1, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Label16, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Label18, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.lblHide1, 2, 0)
        Me.TableLayoutPanel1.Location = New Point(-2, 4)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.Size = New Size(465, 60)
        Me.TableLayoutPanel1.BackColor = Color.LightYellow
        Me.TableLayoutPanel1.ColumnCount = 3
        Me.TableLayoutPanel1.RowCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 22.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 40.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New RowStyle(SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New RowStyle(SizeType.Percent, 50.0!))
        '
        'PictureBox1
        '
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New Size(20, 20)
        Me.PictureBox1.BorderStyle = BorderStyle.FixedSingle
        Me.PictureBox1.Cursor = Cursors.Hand
        Me.PictureBox1.Margin = New Padding(1)
        '
        'Label16
        '
        Me.Label16.Name = "Label16"
        Me.Label16.Text = "Drag drawings (DWG, DXF, DWT) from a folder window and drop them on the list, or paste a list copied from Excel."
        Me.Label16.Dock = DockStyle.Fill
        '
        'Label18
        '
        Me.Label18.Name = "Label18"
        Me.Label18.Text = "Double click a row to remove it. Click a file name to open it."
        Me.Label18.Dock = DockStyle.Fill
        '
        'lblHide1
        '
        Me.lblHide1.Name = "lblHide1"
        Me.lblHide1.Text = "Hide"
        Me.lblHide1.Dock = DockStyle.Fill
        Me.lblHide1.Cursor = Cursors.Hand
        Me.lblHide1.ForeColor = Color.Blue
        '
        'UserDGV_DragDrop
        '
        Me.UserDGV_DragDrop.Anchor = CType((((AnchorStyles.Top Or AnchorStyles.Bottom) Or AnchorStyles.Left) Or AnchorStyles.Right), AnchorStyles)
        Me.UserDGV_DragDrop.Location = New Point(6, 66)
        Me.UserDGV_DragDrop.Name = "UserDGV_DragDrop"
        Me.UserDGV_DragDrop.Size = New Size(772, 276)
        '
        'btnPaste
        '
        Me.btnPaste.Anchor = CType((AnchorStyles.Bottom Or AnchorStyles.Left), AnchorStyles)
        Me.btnPaste.Location = New Point(6, 348)
        Me.btnPaste.Name = "btnPaste"
        Me.btnPaste.Size = New Size(120, 24)
        Me.btnPaste.Text = "Paste"
        '
        'btnDragDrop_ExportToExcel
        '
        Me.btnDragDrop_ExportToExcel.Anchor = CType((AnchorStyles.Bottom Or AnchorStyles.Left), AnchorStyles)
        Me.btnDragDrop_ExportToExcel.Location = New Point(132, 348)
        Me.btnDragDrop_ExportToExcel.Name = "btnDragDrop_ExportToExcel"
        Me.btnDragDrop_ExportToExcel.Size = New Size(140, 24)
        Me.btnDragDrop_ExportToExcel.Text = "Export to Excel"
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.Controls.Add(Me.PictureBox2, 0, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.Label7, 1, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.lblHide2, 2, 0)
        Me.TableLayoutPanel2.Location = New Point(-2, 4)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.Size = New Size(465, 36)
        Me.TableLayoutPanel2.BackColor = Color.LightYellow
        Me.TableLayoutPanel2.ColumnCount = 3
        Me.TableLayoutPanel2.RowCount = 1
        Me.TableLayoutPanel2.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 22.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 40.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0!))
        '
        'PictureBox2
        '
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New Size(20, 20)
        Me.PictureBox2.BorderStyle = BorderStyle.FixedSingle
        Me.PictureBox2.Cursor = Cursors.Hand
        Me.PictureBox2.Margin = New Padding(1)
        '
        'Label7
        '
        Me.Label7.Name = "Label7"
        Me.Label7.Text = "Open the workbook in Excel and select it here; the drawing cells are coloured after the run."
        Me.Label7.Dock = DockStyle.Fill
        '
        'lblHide2
        '
        Me.lblHide2.Name = "lblHide2"
        Me.lblHide2.Text = "Hide"
        Me.lblHide2.Dock = DockStyle.Fill
        Me.lblHide2.Cursor = Cursors.Hand
        Me.lblHide2.ForeColor = Color.Blue
        '
        'GroupBox9
        '
        Me.GroupBox9.Controls.Add(Me.txtReadDataFromExcelFile)
        Me.GroupBox9.Controls.Add(Me.btnLoadListfromExcel_SelectExcelFile)
        Me.GroupBox9.Controls.Add(Me.Label3)
        Me.GroupBox9.Controls.Add(Me.txtReadSheetNumber)
        Me.GroupBox9.Controls.Add(Me.Label4)
        Me.GroupBox9.Controls.Add(Me.txtReadLookUpColumn)
        Me.GroupBox9.Controls.Add(Me.Label5)
        Me.GroupBox9.Controls.Add(Me.txtReadStartAtRow)
        Me.GroupBox9.Location = New Point(6, 46)
        Me.GroupBox9.Name = "GroupBox9"
        Me.GroupBox9.Size = New Size(772, 84)
        Me.GroupBox9.Text = "Excel file with the drawing list"
        '
        'txtReadDataFromExcelFile
        '
        Me.txtReadDataFromExcelFile.Location = New Point(8, 22)
        Me.txtReadDataFromExcelFile.Name = "txtReadDataFromExcelFile"
        Me.txtReadDataFromExcelFile.Size = New Size(620, 20)
        '
        'btnLoadListfromExcel_SelectExcelFile
        '
        Me.btnLoadListfromExcel_SelectExcelFile.Location = New Point(636, 20)
        Me.btnLoadListfromExcel_SelectExcelFile.Name = "btnLoadListfromExcel_SelectExcelFile"
        Me.btnLoadListfromExcel_SelectExcelFile.Size = New Size(128, 24)
        Me.btnLoadListfromExcel_SelectExcelFile.Text = "Select Excel File"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New Point(8, 56)
        Me.Label3.Name = "Label3"
        Me.Label3.Text = "Sheet Number:"
        '
        'txtReadSheetNumber
        '
        Me.txtReadSheetNumber.Location = New Point(110, 53)
        Me.txtReadSheetNumber.Name = "txtReadSheetNumber"
        Me.txtReadSheetNumber.Size = New Size(50, 20)
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New Point(190, 56)
        Me.Label4.Name = "Label4"
        Me.Label4.Text = "From Column:"
        '
        'txtReadLookUpColumn
        '
        Me.txtReadLookUpColumn.Location = New Point(290, 53)
        Me.txtReadLookUpColumn.Name = "txtReadLookUpColumn"
        Me.txtReadLookUpColumn.Size = New Size(50, 20)
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New Point(370, 56)
        Me.Label5.Name = "Label5"
        Me.Label5.Text = "Start at Row:"
        '
        'txtReadStartAtRow
        '
        Me.txtReadStartAtRow.Location = New Point(470, 53)
        Me.txtReadStartAtRow.Name = "txtReadStartAtRow"
        Me.txtReadStartAtRow.Size = New Size(50, 20)
        '
        'GroupBox10
        '
        Me.GroupBox10.Controls.Add(Me.optFileLocationInExcelLoadList)
        Me.GroupBox10.Controls.Add(Me.optUseFolderLoadList)
        Me.GroupBox10.Controls.Add(Me.txtLoadListfromExcel_UseFolder)
        Me.GroupBox10.Controls.Add(Me.btnLoadListfromExcel_SelectFolder)
        Me.GroupBox10.Location = New Point(6, 136)
        Me.GroupBox10.Name = "GroupBox10"
        Me.GroupBox10.Size = New Size(772, 76)
        Me.GroupBox10.Text = "Drawing file locations"
        '
        'optFileLocationInExcelLoadList
        '
        Me.optFileLocationInExcelLoadList.AutoSize = True
        Me.optFileLocationInExcelLoadList.Location = New Point(8, 20)
        Me.optFileLocationInExcelLoadList.Name = "optFileLocationInExcelLoadList"
        Me.optFileLocationInExcelLoadList.Text = "The Excel list holds the full paths"
        '
        'optUseFolderLoadList
        '
        Me.optUseFolderLoadList.AutoSize = True
        Me.optUseFolderLoadList.Location = New Point(8, 46)
        Me.optUseFolderLoadList.Name = "optUseFolderLoadList"
        Me.optUseFolderLoadList.Text = "Drawings are in this folder:"
        '
        'txtLoadListfromExcel_UseFolder
        '
        Me.txtLoadListfromExcel_UseFolder.Location = New Point(230, 45)
        Me.txtLoadListfromExcel_UseFolder.Name = "txtLoadListfromExcel_UseFolder"
        Me.txtLoadListfromExcel_UseFolder.Size = New Size(398, 20)
        '
        'btnLoadListfromExcel_SelectFolder
        '
        Me.btnLoadListfromExcel_SelectFolder.Location = New Point(636, 43)
        Me.btnLoadListfromExcel_SelectFolder.Name = "btnLoadListfromExcel_SelectFolder"
        Me.btnLoadListfromExcel_SelectFolder.Size = New Size(128, 24)
        Me.btnLoadListfromExcel_SelectFolder.Text = "Select Folder"
        '
        'GroupBox11
        '
        Me.GroupBox11.Controls.Add(Me.optDuplicatesExcelYes)
        Me.GroupBox11.Controls.Add(Me.optDuplicatesExcelNo)
        Me.GroupBox11.Location = New Point(6, 218)
        Me.GroupBox11.Name = "GroupBox11"
        Me.GroupBox11.Size = New Size(772, 50)
        Me.GroupBox11.Text = "Duplicate file names"
        '
        'optDuplicatesExcelYes
        '
        Me.optDuplicatesExcelYes.AutoSize = True
        Me.optDuplicatesExcelYes.Location = New Point(8, 20)
        Me.optDuplicatesExcelYes.Name = "optDuplicatesExcelYes"
        Me.optDuplicatesExcelYes.Text = "Process duplicates"
        '
        'optDuplicatesExcelNo
        '
        Me.optDuplicatesExcelNo.AutoSize = True
        Me.optDuplicatesExcelNo.Location = New Point(230, 20)
        Me.optDuplicatesExcelNo.Name = "optDuplicatesExcelNo"
        Me.optDuplicatesExcelNo.Text = "Skip duplicates"
        '
        'GroupBox25
        '
        Me.GroupBox25.Controls.Add(Me.txtLoad_List_from_Excel_Auto__Select_Folder)
        Me.GroupBox25.Controls.Add(Me.btnLoad_List_from_Excel_Auto__Select_Folder)
        Me.GroupBox25.Controls.Add(Me.Label58)
        Me.GroupBox25.Controls.Add(Me.txtLoad_List_from_Excel_Auto__ReadSheetNumber)
        Me.GroupBox25.Controls.Add(Me.Label59)
        Me.GroupBox25.Controls.Add(Me.txtLoad_List_from_Excel_Auto__ReadLookUpColumn)
        Me.GroupBox25.Controls.Add(Me.Label60)
        Me.GroupBox25.Controls.Add(Me.txtLoad_List_from_Excel_Auto__ReadStartAtRow)
        Me.GroupBox25.Location = New Point(6, 6)
        Me.GroupBox25.Name = "GroupBox25"
        Me.GroupBox25.Size = New Size(772, 84)
        Me.GroupBox25.Text = "Read every Excel file in this folder"
        '
        'txtLoad_List_from_Excel_Auto__Select_Folder
        '
        Me.txtLoad_List_from_Excel_Auto__Select_Folder.Location = New Point(8, 22)
        Me.txtLoad_List_from_Excel_Auto__Select_Folder.Name = "txtLoad_List_from_Excel_Auto__Select_Folder"
        Me.txtLoad_List_from_Excel_Auto__Select_Folder.Size = New Size(620, 20)
        '
        'btnLoad_List_from_Excel_Auto__Select_Folder
        '
        Me.btnLoad_List_from_Excel_Auto__Select_Folder.Location = New Point(636, 20)
        Me.btnLoad_List_from_Excel_Auto__Select_Folder.Name = "btnLoad_List_from_Excel_Auto__Select_Folder"
        Me.btnLoad_List_from_Excel_Auto__Select_Folder.Size = New Size(128, 24)
        Me.btnLoad_List_from_Excel_Auto__Select_Folder.Text = "Select Folder"
        '
        'Label58
        '
        Me.Label58.AutoSize = True
        Me.Label58.Location = New Point(8, 56)
        Me.Label58.Name = "Label58"
        Me.Label58.Text = "Sheet Number:"
        '
        'txtLoad_List_from_Excel_Auto__ReadSheetNumber
        '
        Me.txtLoad_List_from_Excel_Auto__ReadSheetNumber.Location = New Point(110, 53)
        Me.txtLoad_List_from_Excel_Auto__ReadSheetNumber.Name = "txtLoad_List_from_Excel_Auto__ReadSheetNumber"
        Me.txtLoad_List_from_Excel_Auto__ReadSheetNumber.Size = New Size(50, 20)
        '
        'Label59
        '
        Me.Label59.AutoSize = True
        Me.Label59.Location = New Point(190, 56)
        Me.Label59.Name = "Label59"
        Me.Label59.Text = "From Column:"
        '
        'txtLoad_List_from_Excel_Auto__ReadLookUpColumn
        '
        Me.txtLoad_List_from_Excel_Auto__ReadLookUpColumn.Location = New Point(290, 53)
        Me.txtLoad_List_from_Excel_Auto__ReadLookUpColumn.Name = "txtLoad_List_from_Excel_Auto__ReadLookUpColumn"
        Me.txtLoad_List_from_Excel_Auto__ReadLookUpColumn.Size = New Size(50, 20)
        '
        'Label60
        '
        Me.Label60.AutoSize = True
        Me.Label60.Location = New Point(370, 56)
        Me.Label60.Name = "Label60"
        Me.Label60.Text = "Start at Row:"
        '
        'txtLoad_List_from_Excel_Auto__ReadStartAtRow
        '
        Me.txtLoad_List_from_Excel_Auto__ReadStartAtRow.Location = New Point(470, 53)
        Me.txtLoad_List_from_Excel_Auto__ReadStartAtRow.Name = "txtLoad_List_from_Excel_Auto__ReadStartAtRow"
        Me.txtLoad_List_from_Excel_Auto__ReadStartAtRow.Size = New Size(50, 20)
        '
        'GroupBox26
        '
        Me.GroupBox26.Controls.Add(Me.radLoad_List_from_Excel_Auto__Duplicates)
        Me.GroupBox26.Controls.Add(Me.RadioButton2)
        Me.GroupBox26.Location = New Point(6, 96)
        Me.GroupBox26.Name = "GroupBox26"
        Me.GroupBox26.Size = New Size(772, 50)
        Me.GroupBox26.Text = "Duplicate file names"
        '
        'radLoad_List_from_Excel_Auto__Duplicates
        '
        Me.radLoad_List_from_Excel_Auto__Duplicates.AutoSize = True
        Me.radLoad_List_from_Excel_Auto__Duplicates.Location = New Point(8, 20)
        Me.radLoad_List_from_Excel_Auto__Duplicates.Name = "radLoad_List_from_Excel_Auto__Duplicates"
        Me.radLoad_List_from_Excel_Auto__Duplicates.Text = "Process duplicates"
        '
        'RadioButton2
        '
        Me.RadioButton2.AutoSize = True
        Me.RadioButton2.Location = New Point(230, 20)
        Me.RadioButton2.Name = "RadioButton2"
        Me.RadioButton2.Text = "Skip duplicates"
        '
        'GroupBox27
        '
        Me.GroupBox27.Controls.Add(Me.txtLoad_List_from_Excel_Auto__Move_Excel_After)
        Me.GroupBox27.Controls.Add(Me.btnLoad_List_from_Excel_Auto__Select_Folder_Move_Excel)
        Me.GroupBox27.Location = New Point(6, 152)
        Me.GroupBox27.Name = "GroupBox27"
        Me.GroupBox27.Size = New Size(772, 54)
        Me.GroupBox27.Text = "Move each Excel file after the run to this folder"
        '
        'txtLoad_List_from_Excel_Auto__Move_Excel_After
        '
        Me.txtLoad_List_from_Excel_Auto__Move_Excel_After.Location = New Point(8, 22)
        Me.txtLoad_List_from_Excel_Auto__Move_Excel_After.Name = "txtLoad_List_from_Excel_Auto__Move_Excel_After"
        Me.txtLoad_List_from_Excel_Auto__Move_Excel_After.Size = New Size(620, 20)
        '
        'btnLoad_List_from_Excel_Auto__Select_Folder_Move_Excel
        '
        Me.btnLoad_List_from_Excel_Auto__Select_Folder_Move_Excel.Location = New Point(636, 20)
        Me.btnLoad_List_from_Excel_Auto__Select_Folder_Move_Excel.Name = "btnLoad_List_from_Excel_Auto__Select_Folder_Move_Excel"
        Me.btnLoad_List_from_Excel_Auto__Select_Folder_Move_Excel.Size = New Size(128, 24)
        Me.btnLoad_List_from_Excel_Auto__Select_Folder_Move_Excel.Text = "Select Folder"
        '
        'TableLayoutPanel3
        '
        Me.TableLayoutPanel3.Controls.Add(Me.PictureBox3, 0, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.Label17, 1, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.Label22, 1, 1)
        Me.TableLayoutPanel3.Controls.Add(Me.lblHide3, 2, 0)
        Me.TableLayoutPanel3.Location = New Point(-2, 4)
        Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
        Me.TableLayoutPanel3.Size = New Size(465, 60)
        Me.TableLayoutPanel3.BackColor = Color.LightYellow
        Me.TableLayoutPanel3.ColumnCount = 3
        Me.TableLayoutPanel3.RowCount = 2
        Me.TableLayoutPanel3.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 22.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 40.0!))
        Me.TableLayoutPanel3.RowStyles.Add(New RowStyle(SizeType.Percent, 50.0!))
        Me.TableLayoutPanel3.RowStyles.Add(New RowStyle(SizeType.Percent, 50.0!))
        '
        'PictureBox3
        '
        Me.PictureBox3.Name = "PictureBox3"
        Me.PictureBox3.Size = New Size(20, 20)
        Me.PictureBox3.BorderStyle = BorderStyle.FixedSingle
        Me.PictureBox3.Cursor = Cursors.Hand
        Me.PictureBox3.Margin = New Padding(1)
        '
        'Label17
        '
        Me.Label17.Name = "Label17"
        Me.Label17.Text = "Select a folder to list its drawings, or select single files. Each selection adds to the list."
        Me.Label17.Dock = DockStyle.Fill
        '
        'Label22
        '
        Me.Label22.Name = "Label22"
        Me.Label22.Text = "Double click a row to remove it. Click a file name to open it."
        Me.Label22.Dock = DockStyle.Fill
        '
        'lblHide3
        '
        Me.lblHide3.Name = "lblHide3"
        Me.lblHide3.Text = "Hide"
        Me.lblHide3.Dock = DockStyle.Fill
        Me.lblHide3.Cursor = Cursors.Hand
        Me.lblHide3.ForeColor = Color.Blue
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New Point(6, 73)
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "Folder:"
        '
        'txtSelectFolderSearchFoldersTab
        '
        Me.txtSelectFolderSearchFoldersTab.Location = New Point(60, 70)
        Me.txtSelectFolderSearchFoldersTab.Name = "txtSelectFolderSearchFoldersTab"
        Me.txtSelectFolderSearchFoldersTab.Size = New Size(300, 20)
        '
        'btnSearchFolders_SelectFolder
        '
        Me.btnSearchFolders_SelectFolder.Location = New Point(368, 68)
        Me.btnSearchFolders_SelectFolder.Name = "btnSearchFolders_SelectFolder"
        Me.btnSearchFolders_SelectFolder.Size = New Size(110, 24)
        Me.btnSearchFolders_SelectFolder.Text = "Select Folder"
        '
        'btnSearchFolders_SelectFiles
        '
        Me.btnSearchFolders_SelectFiles.Location = New Point(484, 68)
        Me.btnSearchFolders_SelectFiles.Name = "btnSearchFolders_SelectFiles"
        Me.btnSearchFolders_SelectFiles.Size = New Size(110, 24)
        Me.btnSearchFolders_SelectFiles.Text = "Select Files"
        '
        'chkUseSubFolders
        '
        Me.chkUseSubFolders.AutoSize = True
        Me.chkUseSubFolders.Location = New Point(604, 71)
        Me.chkUseSubFolders.Name = "chkUseSubFolders"
        Me.chkUseSubFolders.Text = "Include subfolders"
        '
        'UserDGV1_SearchFolders
        '
        Me.UserDGV1_SearchFolders.Anchor = CType((((AnchorStyles.Top Or AnchorStyles.Bottom) Or AnchorStyles.Left) Or AnchorStyles.Right), AnchorStyles)
        Me.UserDGV1_SearchFolders.Location = New Point(6, 98)
        Me.UserDGV1_SearchFolders.Name = "UserDGV1_SearchFolders"
        Me.UserDGV1_SearchFolders.Size = New Size(772, 244)
        '
        'btnSearchFolders_ExportToExcel
        '
        Me.btnSearchFolders_ExportToExcel.Anchor = CType((AnchorStyles.Bottom Or AnchorStyles.Left), AnchorStyles)
        Me.btnSearchFolders_ExportToExcel.Location = New Point(6, 348)
        Me.btnSearchFolders_ExportToExcel.Name = "btnSearchFolders_ExportToExcel"
        Me.btnSearchFolders_ExportToExcel.Size = New Size(140, 24)
        Me.btnSearchFolders_ExportToExcel.Text = "Export to Excel"
        '
        'optProcessAllOpenDoc
        '
        Me.optProcessAllOpenDoc.AutoSize = True
        Me.optProcessAllOpenDoc.Location = New Point(10, 12)
        Me.optProcessAllOpenDoc.Name = "optProcessAllOpenDoc"
        Me.optProcessAllOpenDoc.Text = "Process every drawing open in AutoCAD"
        '
        'chkCloseAllFiles
        '
        Me.chkCloseAllFiles.AutoSize = True
        Me.chkCloseAllFiles.Location = New Point(10, 40)
        Me.chkCloseAllFiles.Name = "chkCloseAllFiles"
        Me.chkCloseAllFiles.Text = "Close the drawings after processing"
        '
        'optProcessActiveDoc
        '
        Me.optProcessActiveDoc.AutoSize = True
        Me.optProcessActiveDoc.Location = New Point(10, 12)
        Me.optProcessActiveDoc.Name = "optProcessActiveDoc"
        Me.optProcessActiveDoc.Text = "Process the active drawing in AutoCAD"
        '
        'UserDGV1_BatchResults
        '
        Me.UserDGV1_BatchResults.Anchor = CType((((AnchorStyles.Top Or AnchorStyles.Bottom) Or AnchorStyles.Left) Or AnchorStyles.Right), AnchorStyles)
        Me.UserDGV1_BatchResults.Location = New Point(6, 6)
        Me.UserDGV1_BatchResults.Name = "UserDGV1_BatchResults"
        Me.UserDGV1_BatchResults.Size = New Size(780, 362)
        '
        'btnBatchResults_ExportToExcel
        '
        Me.btnBatchResults_ExportToExcel.Anchor = CType((AnchorStyles.Bottom Or AnchorStyles.Left), AnchorStyles)
        Me.btnBatchResults_ExportToExcel.Location = New Point(6, 374)
        Me.btnBatchResults_ExportToExcel.Name = "btnBatchResults_ExportToExcel"
        Me.btnBatchResults_ExportToExcel.Size = New Size(140, 24)
        Me.btnBatchResults_ExportToExcel.Text = "Export to Excel"
        '
        'Label12
        '
        Me.Label12.Anchor = CType((AnchorStyles.Bottom Or AnchorStyles.Left), AnchorStyles)
        Me.Label12.AutoSize = True
        Me.Label12.Location = New Point(152, 380)
        Me.Label12.Name = "Label12"
        Me.Label12.Text = "Left click: with hyperlinks. Right click: without."
        '
        'btnReplace_Text__Select
        '
        Me.btnReplace_Text__Select.Anchor = CType((AnchorStyles.Bottom Or AnchorStyles.Right), AnchorStyles)
        Me.btnReplace_Text__Select.Location = New Point(580, 374)
        Me.btnReplace_Text__Select.Name = "btnReplace_Text__Select"
        Me.btnReplace_Text__Select.Size = New Size(100, 24)
        Me.btnReplace_Text__Select.Text = "Select All"
        '
        'btnReplace_Text__NoneSelect
        '
        Me.btnReplace_Text__NoneSelect.Anchor = CType((AnchorStyles.Bottom Or AnchorStyles.Right), AnchorStyles)
        Me.btnReplace_Text__NoneSelect.Location = New Point(686, 374)
        Me.btnReplace_Text__NoneSelect.Name = "btnReplace_Text__NoneSelect"
        Me.btnReplace_Text__NoneSelect.Size = New Size(100, 24)
        Me.btnReplace_Text__NoneSelect.Text = "Select None"
        '
        'tabAction
        '
        Me.tabAction.Anchor = CType(((AnchorStyles.Bottom Or AnchorStyles.Left) Or AnchorStyles.Right), AnchorStyles)
        Me.tabAction.Controls.Add(Me.TabPage9)
        Me.tabAction.Controls.Add(Me.TabPage10)
        Me.tabAction.Controls.Add(Me.TabPage21)
        Me.tabAction.Controls.Add(Me.TabPage12)
        Me.tabAction.Controls.Add(Me.TabPage11)
        Me.tabAction.Controls.Add(Me.TabPage13)
        Me.tabAction.Controls.Add(Me.TabPage14)
        Me.tabAction.Controls.Add(Me.TabPage15)
        Me.tabAction.Controls.Add(Me.TabPage18)
        Me.tabAction.Controls.Add(Me.TabPage17)
        Me.tabAction.Controls.Add(Me.TabPage6)
        Me.tabAction.Controls.Add(Me.TabPage24)
        Me.tabAction.Controls.Add(Me.TabPage19)
        Me.tabAction.Controls.Add(Me.TabPage23)
        Me.tabAction.Controls.Add(Me.TabPage20)
        Me.tabAction.Controls.Add(Me.TabPage16)
        Me.tabAction.Location = New Point(6, 442)
        Me.tabAction.Name = "tabAction"
        Me.tabAction.Size = New Size(800, 430)
        '
        'TabPage9
        '
        Me.TabPage9.Controls.Add(Me.TableLayoutPanel4)
        Me.TabPage9.Controls.Add(Me.GroupBox12)
        Me.TabPage9.Controls.Add(Me.chkExport)
        Me.TabPage9.Controls.Add(Me.grpExportedFileLocation)
        Me.TabPage9.Location = New Point(4, 22)
        Me.TabPage9.Name = "TabPage9"
        Me.TabPage9.Size = New Size(784, 380)
        Me.TabPage9.Text = "Plot / Export"
        '
        'TabPage10
        '
        Me.TabPage10.Controls.Add(Me.GroupBox4)
        Me.TabPage10.Controls.Add(Me.GroupBox18)
        Me.TabPage10.Location = New Point(4, 22)
        Me.TabPage10.Name = "TabPage10"
        Me.TabPage10.Size = New Size(784, 380)
        Me.TabPage10.Text = "Zip"
        '
        'TabPage21
        '
        Me.TabPage21.Controls.Add(Me.radReplace_Text__1Pair)
        Me.TabPage21.Controls.Add(Me.radReplace_Text__Multiple_Pairs)
        Me.TabPage21.Controls.Add(Me.grpReplace_Text__1Pair)
        Me.TabPage21.Controls.Add(Me.grpReplace_Text__Multiple_Pairs)
        Me.TabPage21.Controls.Add(Me.GroupBox23)
        Me.TabPage21.Controls.Add(Me.GroupBox24)
        Me.TabPage21.Controls.Add(Me.GroupBox32)
        Me.TabPage21.Controls.Add(Me.GroupBox33)
        Me.TabPage21.Location = New Point(4, 22)
        Me.TabPage21.Name = "TabPage21"
        Me.TabPage21.Size = New Size(784, 380)
        Me.TabPage21.Text = "Replace Text"
        '
        'TabPage12
        '
        Me.TabPage12.Controls.Add(Me.GroupBox3)
        Me.TabPage12.Location = New Point(4, 22)
        Me.TabPage12.Name = "TabPage12"
        Me.TabPage12.Size = New Size(784, 380)
        Me.TabPage12.Text = "System Variables"
        '
        'TabPage11
        '
        Me.TabPage11.Controls.Add(Me.GroupBox1)
        Me.TabPage11.Controls.Add(Me.chkPurgeAll)
        Me.TabPage11.Controls.Add(Me.chkAuditAndFixErrors)
        Me.TabPage11.Controls.Add(Me.chkPurgeAllAgain)
        Me.TabPage11.Location = New Point(4, 22)
        Me.TabPage11.Name = "TabPage11"
        Me.TabPage11.Size = New Size(784, 380)
        Me.TabPage11.Text = "Purge and Audit"
        '
        'TabPage13
        '
        Me.TabPage13.Controls.Add(Me.GroupBox5)
        Me.TabPage13.Controls.Add(Me.chkListBlockDefinitions_IncludeXref)
        Me.TabPage13.Controls.Add(Me.chkListBlockDefinitions_ListEntitiesPropertiesInsideBlocks)
        Me.TabPage13.Controls.Add(Me.chkListBlockDefinitions_DetectEmptyBlockDefinition)
        Me.TabPage13.Location = New Point(4, 22)
        Me.TabPage13.Name = "TabPage13"
        Me.TabPage13.Size = New Size(784, 380)
        Me.TabPage13.Text = "List Block Definitions"
        '
        'TabPage14
        '
        Me.TabPage14.Controls.Add(Me.GroupBox20)
        Me.TabPage14.Location = New Point(4, 22)
        Me.TabPage14.Name = "TabPage14"
        Me.TabPage14.Size = New Size(784, 380)
        Me.TabPage14.Text = "Rename Block Definitions"
        '
        'TabPage15
        '
        Me.TabPage15.Controls.Add(Me.GroupBox7)
        Me.TabPage15.Controls.Add(Me.chkListBlockReferences_ListAttributes)
        Me.TabPage15.Controls.Add(Me.chkListBlockReferences_DetectEmptyBlockReferences)
        Me.TabPage15.Location = New Point(4, 22)
        Me.TabPage15.Name = "TabPage15"
        Me.TabPage15.Size = New Size(784, 380)
        Me.TabPage15.Text = "List Block References"
        '
        'TabPage18
        '
        Me.TabPage18.Controls.Add(Me.GroupBox8)
        Me.TabPage18.Controls.Add(Me.GroupBox14)
        Me.TabPage18.Controls.Add(Me.GroupBox13)
        Me.TabPage18.Controls.Add(Me.GroupBox15)
        Me.TabPage18.Controls.Add(Me.radReplaceBlocks_PreserveExistingAttValues)
        Me.TabPage18.Controls.Add(Me.radReplaceBlocks_EmptyAttributesValues)
        Me.TabPage18.Controls.Add(Me.chkReplaceBlocks_PreserveDynamicPropValues)
        Me.TabPage18.Controls.Add(Me.chkReplaceBlocks_DeleteMatchedReferences)
        Me.TabPage18.Controls.Add(Me.chkReplaceBlocks_DeleteMatchedDefinitions)
        Me.TabPage18.Controls.Add(Me.Label33)
        Me.TabPage18.Controls.Add(Me.txtReplaceBlocks_Suffix)
        Me.TabPage18.Location = New Point(4, 22)
        Me.TabPage18.Name = "TabPage18"
        Me.TabPage18.Size = New Size(784, 380)
        Me.TabPage18.Text = "Replace Blocks"
        '
        'TabPage17
        '
        Me.TabPage17.Controls.Add(Me.GroupBox6)
        Me.TabPage17.Location = New Point(4, 22)
        Me.TabPage17.Name = "TabPage17"
        Me.TabPage17.Size = New Size(784, 380)
        Me.TabPage17.Text = "Arrange Blocks"
        '
        'TabPage6
        '
        Me.TabPage6.Controls.Add(Me.GroupBox17)
        Me.TabPage6.Controls.Add(Me.GroupBox16)
        Me.TabPage6.Controls.Add(Me.GroupBox19)
        Me.TabPage6.Controls.Add(Me.Label37)
        Me.TabPage6.Location = New Point(4, 22)
        Me.TabPage6.Name = "TabPage6"
        Me.TabPage6.Size = New Size(784, 380)
        Me.TabPage6.Text = "Insert All Blocks"
        '
        'TabPage24
        '
        Me.TabPage24.Controls.Add(Me.GroupBox21)
        Me.TabPage24.Controls.Add(Me.Label42)
        Me.TabPage24.Controls.Add(Me.txtListXData_ApplicationName)
        Me.TabPage24.Location = New Point(4, 22)
        Me.TabPage24.Name = "TabPage24"
        Me.TabPage24.Size = New Size(784, 380)
        Me.TabPage24.Text = "List XData"
        '
        'TabPage19
        '
        Me.TabPage19.Controls.Add(Me.GroupBox22)
        Me.TabPage19.Controls.Add(Me.btnImport_Page_Setup__List_Page_Setups)
        Me.TabPage19.Controls.Add(Me.Label43)
        Me.TabPage19.Controls.Add(Me.UserDGV1_ImportPageSetup)
        Me.TabPage19.Location = New Point(4, 22)
        Me.TabPage19.Name = "TabPage19"
        Me.TabPage19.Size = New Size(784, 380)
        Me.TabPage19.Text = "Import Page Setup"
        '
        'TabPage23
        '
        Me.TabPage23.Controls.Add(Me.GroupBox28)
        Me.TabPage23.Controls.Add(Me.GroupBox29)
        Me.TabPage23.Controls.Add(Me.Label64)
        Me.TabPage23.Controls.Add(Me.txtRestart_AutoCAD_After)
        Me.TabPage23.Location = New Point(4, 22)
        Me.TabPage23.Name = "TabPage23"
        Me.TabPage23.Size = New Size(784, 380)
        Me.TabPage23.Text = "Xref RePath"
        '
        'TabPage20
        '
        Me.TabPage20.Controls.Add(Me.Label50)
        Me.TabPage20.Controls.Add(Me.cboBarCodes_Type)
        Me.TabPage20.Controls.Add(Me.Label51)
        Me.TabPage20.Controls.Add(Me.txtBarCodes_Text_to_encode)
        Me.TabPage20.Controls.Add(Me.BarCodes_CopyToClipboard)
        Me.TabPage20.Controls.Add(Me.lblBarCodes_Error)
        Me.TabPage20.Controls.Add(Me.picBarCodes)
        Me.TabPage20.Location = New Point(4, 22)
        Me.TabPage20.Name = "TabPage20"
        Me.TabPage20.Size = New Size(784, 380)
        Me.TabPage20.Text = "BarCodes"
        '
        'TabPage16
        '
        Me.TabPage16.Controls.Add(Me.radUseFolderConvertion)
        Me.TabPage16.Controls.Add(Me.radUseFolderExport)
        Me.TabPage16.Location = New Point(4, 22)
        Me.TabPage16.Name = "TabPage16"
        Me.TabPage16.Size = New Size(784, 380)
        Me.TabPage16.Text = "Convert"
        '
        'TableLayoutPanel4
        '
        Me.TableLayoutPanel4.Controls.Add(Me.PictureBox4, 0, 0)
        Me.TableLayoutPanel4.Controls.Add(Me.Label9, 1, 0)
        Me.TableLayoutPanel4.Controls.Add(Me.Label2, 1, 1)
        Me.TableLayoutPanel4.Controls.Add(Me.Label8, 1, 2)
        Me.TableLayoutPanel4.Controls.Add(Me.lblHide4, 2, 0)
        Me.TableLayoutPanel4.Location = New Point(-2, 4)
        Me.TableLayoutPanel4.Name = "TableLayoutPanel4"
        Me.TableLayoutPanel4.Size = New Size(465, 84)
        Me.TableLayoutPanel4.BackColor = Color.LightYellow
        Me.TableLayoutPanel4.ColumnCount = 3
        Me.TableLayoutPanel4.RowCount = 3
        Me.TableLayoutPanel4.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 22.0!))
        Me.TableLayoutPanel4.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0!))
        Me.TableLayoutPanel4.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 40.0!))
        Me.TableLayoutPanel4.RowStyles.Add(New RowStyle(SizeType.Percent, 33.3!))
        Me.TableLayoutPanel4.RowStyles.Add(New RowStyle(SizeType.Percent, 33.3!))
        Me.TableLayoutPanel4.RowStyles.Add(New RowStyle(SizeType.Percent, 33.3!))
        '
        'PictureBox4
        '
        Me.PictureBox4.Name = "PictureBox4"
        Me.PictureBox4.Size = New Size(20, 20)
        Me.PictureBox4.BorderStyle = BorderStyle.FixedSingle
        Me.PictureBox4.Cursor = Cursors.Hand
        Me.PictureBox4.Margin = New Padding(1)
        '
        'Label9
        '
        Me.Label9.Name = "Label9"
        Me.Label9.Text = "File plotters (PDF, DWF, PNG, JPG) and the DWG To entries always export."
        Me.Label9.Dock = DockStyle.Fill
        '
        'Label2
        '
        Me.Label2.Name = "Label2"
        Me.Label2.Text = "Exported files go next to each drawing or into the folder chosen below."
        Me.Label2.Dock = DockStyle.Fill
        '
        'Label8
        '
        Me.Label8.Name = "Label8"
        Me.Label8.Text = "The plot settings are on the right."
        Me.Label8.Dock = DockStyle.Fill
        '
        'lblHide4
        '
        Me.lblHide4.Name = "lblHide4"
        Me.lblHide4.Text = "Hide"
        Me.lblHide4.Dock = DockStyle.Fill
        Me.lblHide4.Cursor = Cursors.Hand
        Me.lblHide4.ForeColor = Color.Blue
        '
        'GroupBox12
        '
        Me.GroupBox12.Controls.Add(Me.Label13)
        Me.GroupBox12.Location = New Point(6, 90)
        Me.GroupBox12.Name = "GroupBox12"
        Me.GroupBox12.Size = New Size(772, 42)
        Me.GroupBox12.Text = "About this action"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New Point(8, 20)
        Me.Label13.Name = "Label13"
        Me.Label13.Text = "Plots every drawing of the list with the plotter, media, style and layouts chosen on the right."
        '
        'chkExport
        '
        Me.chkExport.AutoSize = True
        Me.chkExport.Location = New Point(10, 140)
        Me.chkExport.Name = "chkExport"
        Me.chkExport.Text = "Export (plot to file)"
        '
        'grpExportedFileLocation
        '
        Me.grpExportedFileLocation.Controls.Add(Me.radUseInitialFileForExport)
        Me.grpExportedFileLocation.Controls.Add(Me.radUseFolderForExport)
        Me.grpExportedFileLocation.Controls.Add(Me.txtExportedFileLocation)
        Me.grpExportedFileLocation.Controls.Add(Me.btnSelectExportedFileLocation)
        Me.grpExportedFileLocation.Controls.Add(Me.chkExport_Include_layout_name)
        Me.grpExportedFileLocation.Location = New Point(6, 164)
        Me.grpExportedFileLocation.Name = "grpExportedFileLocation"
        Me.grpExportedFileLocation.Size = New Size(772, 104)
        Me.grpExportedFileLocation.Text = "Exported file location"
        '
        'radUseInitialFileForExport
        '
        Me.radUseInitialFileForExport.AutoSize = True
        Me.radUseInitialFileForExport.Location = New Point(8, 20)
        Me.radUseInitialFileForExport.Name = "radUseInitialFileForExport"
        Me.radUseInitialFileForExport.Text = "The drawing's folder"
        '
        'radUseFolderForExport
        '
        Me.radUseFolderForExport.AutoSize = True
        Me.radUseFolderForExport.Location = New Point(8, 46)
        Me.radUseFolderForExport.Name = "radUseFolderForExport"
        Me.radUseFolderForExport.Text = "This folder:"
        '
        'txtExportedFileLocation
        '
        Me.txtExportedFileLocation.Location = New Point(150, 45)
        Me.txtExportedFileLocation.Name = "txtExportedFileLocation"
        Me.txtExportedFileLocation.Size = New Size(478, 20)
        '
        'btnSelectExportedFileLocation
        '
        Me.btnSelectExportedFileLocation.Location = New Point(636, 43)
        Me.btnSelectExportedFileLocation.Name = "btnSelectExportedFileLocation"
        Me.btnSelectExportedFileLocation.Size = New Size(128, 24)
        Me.btnSelectExportedFileLocation.Text = "Select Folder"
        '
        'chkExport_Include_layout_name
        '
        Me.chkExport_Include_layout_name.AutoSize = True
        Me.chkExport_Include_layout_name.Location = New Point(8, 76)
        Me.chkExport_Include_layout_name.Name = "chkExport_Include_layout_name"
        Me.chkExport_Include_layout_name.Text = "Add the layout name to the file name"
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.radUseThisName)
        Me.GroupBox4.Controls.Add(Me.txtZipFileName)
        Me.GroupBox4.Controls.Add(Me.radZipFilesIndividually)
        Me.GroupBox4.Location = New Point(6, 6)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New Size(772, 78)
        Me.GroupBox4.Text = "Zip file name"
        '
        'radUseThisName
        '
        Me.radUseThisName.AutoSize = True
        Me.radUseThisName.Location = New Point(8, 22)
        Me.radUseThisName.Name = "radUseThisName"
        Me.radUseThisName.Text = "One archive named:"
        '
        'txtZipFileName
        '
        Me.txtZipFileName.Location = New Point(200, 21)
        Me.txtZipFileName.Name = "txtZipFileName"
        Me.txtZipFileName.Size = New Size(300, 20)
        '
        'radZipFilesIndividually
        '
        Me.radZipFilesIndividually.AutoSize = True
        Me.radZipFilesIndividually.Location = New Point(8, 50)
        Me.radZipFilesIndividually.Name = "radZipFilesIndividually"
        Me.radZipFilesIndividually.Text = "One archive for each drawing"
        '
        'GroupBox18
        '
        Me.GroupBox18.Controls.Add(Me.Label6)
        Me.GroupBox18.Controls.Add(Me.txtZipFileLocation)
        Me.GroupBox18.Controls.Add(Me.btnSelectZipFileLocation)
        Me.GroupBox18.Location = New Point(6, 90)
        Me.GroupBox18.Name = "GroupBox18"
        Me.GroupBox18.Size = New Size(772, 54)
        Me.GroupBox18.Text = "Zip file location"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New Point(8, 25)
        Me.Label6.Name = "Label6"
        Me.Label6.Text = "Folder:"
        '
        'txtZipFileLocation
        '
        Me.txtZipFileLocation.Location = New Point(60, 22)
        Me.txtZipFileLocation.Name = "txtZipFileLocation"
        Me.txtZipFileLocation.Size = New Size(568, 20)
        '
        'btnSelectZipFileLocation
        '
        Me.btnSelectZipFileLocation.Location = New Point(636, 20)
        Me.btnSelectZipFileLocation.Name = "btnSelectZipFileLocation"
        Me.btnSelectZipFileLocation.Size = New Size(128, 24)
        Me.btnSelectZipFileLocation.Text = "Select Folder"
        '
        'radReplace_Text__1Pair
        '
        Me.radReplace_Text__1Pair.AutoSize = True
        Me.radReplace_Text__1Pair.Location = New Point(8, 4)
        Me.radReplace_Text__1Pair.Name = "radReplace_Text__1Pair"
        Me.radReplace_Text__1Pair.Text = "One pair of find and replace text"
        '
        'radReplace_Text__Multiple_Pairs
        '
        Me.radReplace_Text__Multiple_Pairs.AutoSize = True
        Me.radReplace_Text__Multiple_Pairs.Location = New Point(394, 4)
        Me.radReplace_Text__Multiple_Pairs.Name = "radReplace_Text__Multiple_Pairs"
        Me.radReplace_Text__Multiple_Pairs.Text = "Pairs of text from Excel"
        '
        'grpReplace_Text__1Pair
        '
        Me.grpReplace_Text__1Pair.Controls.Add(Me.Label52)
        Me.grpReplace_Text__1Pair.Controls.Add(Me.txtFindText)
        Me.grpReplace_Text__1Pair.Controls.Add(Me.Label53)
        Me.grpReplace_Text__1Pair.Controls.Add(Me.txtReplaceText)
        Me.grpReplace_Text__1Pair.Location = New Point(6, 28)
        Me.grpReplace_Text__1Pair.Name = "grpReplace_Text__1Pair"
        Me.grpReplace_Text__1Pair.Size = New Size(380, 108)
        Me.grpReplace_Text__1Pair.Text = "Find and replace"
        '
        'Label52
        '
        Me.Label52.AutoSize = True
        Me.Label52.Location = New Point(8, 28)
        Me.Label52.Name = "Label52"
        Me.Label52.Text = "Find Text:"
        '
        'txtFindText
        '
        Me.txtFindText.Location = New Point(110, 25)
        Me.txtFindText.Name = "txtFindText"
        Me.txtFindText.Size = New Size(260, 20)
        '
        'Label53
        '
        Me.Label53.AutoSize = True
        Me.Label53.Location = New Point(8, 62)
        Me.Label53.Name = "Label53"
        Me.Label53.Text = "Replace With:"
        '
        'txtReplaceText
        '
        Me.txtReplaceText.Location = New Point(110, 59)
        Me.txtReplaceText.Name = "txtReplaceText"
        Me.txtReplaceText.Size = New Size(260, 20)
        '
        'grpReplace_Text__Multiple_Pairs
        '
        Me.grpReplace_Text__Multiple_Pairs.Controls.Add(Me.txtReplace_Text__Select_Source_ExcelFile)
        Me.grpReplace_Text__Multiple_Pairs.Controls.Add(Me.btnReplace_Text__Select_Source_ExcelFile)
        Me.grpReplace_Text__Multiple_Pairs.Controls.Add(Me.Label54)
        Me.grpReplace_Text__Multiple_Pairs.Controls.Add(Me.txtReplace_Text__SheetNumber)
        Me.grpReplace_Text__Multiple_Pairs.Controls.Add(Me.Label55)
        Me.grpReplace_Text__Multiple_Pairs.Controls.Add(Me.txtReplace_Text__StartAtRow)
        Me.grpReplace_Text__Multiple_Pairs.Controls.Add(Me.Label56)
        Me.grpReplace_Text__Multiple_Pairs.Controls.Add(Me.txtReplace_Text__FindTextColumn)
        Me.grpReplace_Text__Multiple_Pairs.Controls.Add(Me.Label57)
        Me.grpReplace_Text__Multiple_Pairs.Controls.Add(Me.txtReplace_Text__ReplaceTextColumn)
        Me.grpReplace_Text__Multiple_Pairs.Location = New Point(392, 28)
        Me.grpReplace_Text__Multiple_Pairs.Name = "grpReplace_Text__Multiple_Pairs"
        Me.grpReplace_Text__Multiple_Pairs.Size = New Size(386, 108)
        Me.grpReplace_Text__Multiple_Pairs.Text = "Excel file with the pairs"
        '
        'txtReplace_Text__Select_Source_ExcelFile
        '
        Me.txtReplace_Text__Select_Source_ExcelFile.Location = New Point(8, 21)
        Me.txtReplace_Text__Select_Source_ExcelFile.Name = "txtReplace_Text__Select_Source_ExcelFile"
        Me.txtReplace_Text__Select_Source_ExcelFile.Size = New Size(236, 20)
        '
        'btnReplace_Text__Select_Source_ExcelFile
        '
        Me.btnReplace_Text__Select_Source_ExcelFile.Location = New Point(250, 19)
        Me.btnReplace_Text__Select_Source_ExcelFile.Name = "btnReplace_Text__Select_Source_ExcelFile"
        Me.btnReplace_Text__Select_Source_ExcelFile.Size = New Size(128, 24)
        Me.btnReplace_Text__Select_Source_ExcelFile.Text = "Select Excel File"
        '
        'Label54
        '
        Me.Label54.AutoSize = True
        Me.Label54.Location = New Point(8, 53)
        Me.Label54.Name = "Label54"
        Me.Label54.Text = "Sheet Number:"
        '
        'txtReplace_Text__SheetNumber
        '
        Me.txtReplace_Text__SheetNumber.Location = New Point(118, 50)
        Me.txtReplace_Text__SheetNumber.Name = "txtReplace_Text__SheetNumber"
        Me.txtReplace_Text__SheetNumber.Size = New Size(50, 20)
        '
        'Label55
        '
        Me.Label55.AutoSize = True
        Me.Label55.Location = New Point(200, 53)
        Me.Label55.Name = "Label55"
        Me.Label55.Text = "Start at Row:"
        '
        'txtReplace_Text__StartAtRow
        '
        Me.txtReplace_Text__StartAtRow.Location = New Point(318, 50)
        Me.txtReplace_Text__StartAtRow.Name = "txtReplace_Text__StartAtRow"
        Me.txtReplace_Text__StartAtRow.Size = New Size(50, 20)
        '
        'Label56
        '
        Me.Label56.AutoSize = True
        Me.Label56.Location = New Point(8, 81)
        Me.Label56.Name = "Label56"
        Me.Label56.Text = "Find Column:"
        '
        'txtReplace_Text__FindTextColumn
        '
        Me.txtReplace_Text__FindTextColumn.Location = New Point(118, 78)
        Me.txtReplace_Text__FindTextColumn.Name = "txtReplace_Text__FindTextColumn"
        Me.txtReplace_Text__FindTextColumn.Size = New Size(50, 20)
        '
        'Label57
        '
        Me.Label57.AutoSize = True
        Me.Label57.Location = New Point(200, 81)
        Me.Label57.Name = "Label57"
        Me.Label57.Text = "Replace Column:"
        '
        'txtReplace_Text__ReplaceTextColumn
        '
        Me.txtReplace_Text__ReplaceTextColumn.Location = New Point(318, 78)
        Me.txtReplace_Text__ReplaceTextColumn.Name = "txtReplace_Text__ReplaceTextColumn"
        Me.txtReplace_Text__ReplaceTextColumn.Size = New Size(50, 20)
        '
        'GroupBox23
        '
        Me.GroupBox23.Controls.Add(Me.chkTextModelSpace)
        Me.GroupBox23.Controls.Add(Me.chkTextPaperSpace)
        Me.GroupBox23.Controls.Add(Me.chkTextBlockDefinitions)
        Me.GroupBox23.Controls.Add(Me.chkAttributesModelSpace)
        Me.GroupBox23.Controls.Add(Me.chkAttributesPaperSpace)
        Me.GroupBox23.Location = New Point(6, 142)
        Me.GroupBox23.Name = "GroupBox23"
        Me.GroupBox23.Size = New Size(380, 100)
        Me.GroupBox23.Text = "Search in"
        '
        'chkTextModelSpace
        '
        Me.chkTextModelSpace.AutoSize = True
        Me.chkTextModelSpace.Location = New Point(8, 20)
        Me.chkTextModelSpace.Name = "chkTextModelSpace"
        Me.chkTextModelSpace.Text = "Text in model space"
        '
        'chkTextPaperSpace
        '
        Me.chkTextPaperSpace.AutoSize = True
        Me.chkTextPaperSpace.Location = New Point(8, 44)
        Me.chkTextPaperSpace.Name = "chkTextPaperSpace"
        Me.chkTextPaperSpace.Text = "Text in paper space"
        '
        'chkTextBlockDefinitions
        '
        Me.chkTextBlockDefinitions.AutoSize = True
        Me.chkTextBlockDefinitions.Location = New Point(8, 68)
        Me.chkTextBlockDefinitions.Name = "chkTextBlockDefinitions"
        Me.chkTextBlockDefinitions.Text = "Text in blocks"
        '
        'chkAttributesModelSpace
        '
        Me.chkAttributesModelSpace.AutoSize = True
        Me.chkAttributesModelSpace.Location = New Point(190, 20)
        Me.chkAttributesModelSpace.Name = "chkAttributesModelSpace"
        Me.chkAttributesModelSpace.Text = "Attributes in model space"
        '
        'chkAttributesPaperSpace
        '
        Me.chkAttributesPaperSpace.AutoSize = True
        Me.chkAttributesPaperSpace.Location = New Point(190, 44)
        Me.chkAttributesPaperSpace.Name = "chkAttributesPaperSpace"
        Me.chkAttributesPaperSpace.Text = "Attributes in paper space"
        '
        'GroupBox24
        '
        Me.GroupBox24.Controls.Add(Me.chkCaseSensitive)
        Me.GroupBox24.Controls.Add(Me.chkWholeWord)
        Me.GroupBox24.Location = New Point(392, 142)
        Me.GroupBox24.Name = "GroupBox24"
        Me.GroupBox24.Size = New Size(190, 100)
        Me.GroupBox24.Text = "Match"
        '
        'chkCaseSensitive
        '
        Me.chkCaseSensitive.AutoSize = True
        Me.chkCaseSensitive.Location = New Point(8, 20)
        Me.chkCaseSensitive.Name = "chkCaseSensitive"
        Me.chkCaseSensitive.Text = "Case sensitive"
        '
        'chkWholeWord
        '
        Me.chkWholeWord.AutoSize = True
        Me.chkWholeWord.Location = New Point(8, 44)
        Me.chkWholeWord.Name = "chkWholeWord"
        Me.chkWholeWord.Text = "Whole word"
        '
        'GroupBox32
        '
        Me.GroupBox32.Controls.Add(Me.radReplace_Text__Preview)
        Me.GroupBox32.Controls.Add(Me.radReplace_Text__Replace)
        Me.GroupBox32.Location = New Point(588, 142)
        Me.GroupBox32.Name = "GroupBox32"
        Me.GroupBox32.Size = New Size(190, 100)
        Me.GroupBox32.Text = "Mode"
        '
        'radReplace_Text__Preview
        '
        Me.radReplace_Text__Preview.AutoSize = True
        Me.radReplace_Text__Preview.Location = New Point(8, 20)
        Me.radReplace_Text__Preview.Name = "radReplace_Text__Preview"
        Me.radReplace_Text__Preview.Text = "Preview"
        '
        'radReplace_Text__Replace
        '
        Me.radReplace_Text__Replace.AutoSize = True
        Me.radReplace_Text__Replace.Location = New Point(8, 44)
        Me.radReplace_Text__Replace.Name = "radReplace_Text__Replace"
        Me.radReplace_Text__Replace.Text = "Replace"
        '
        'GroupBox33
        '
        Me.GroupBox33.Controls.Add(Me.txtReplace_Text__Note)
        Me.GroupBox33.Location = New Point(6, 248)
        Me.GroupBox33.Name = "GroupBox33"
        Me.GroupBox33.Size = New Size(772, 140)
        Me.GroupBox33.Text = "Note"
        '
        'txtReplace_Text__Note
        '
        Me.txtReplace_Text__Note.Location = New Point(6, 16)
        Me.txtReplace_Text__Note.Name = "txtReplace_Text__Note"
        Me.txtReplace_Text__Note.Size = New Size(760, 118)
        Me.txtReplace_Text__Note.Multiline = True
        Me.txtReplace_Text__Note.ReadOnly = True
        Me.txtReplace_Text__Note.ScrollBars = ScrollBars.Vertical
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.Label14)
        Me.GroupBox3.Controls.Add(Me.Label15)
        Me.GroupBox3.Location = New Point(6, 6)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New Size(772, 62)
        Me.GroupBox3.Text = "About this action"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New Point(8, 20)
        Me.Label14.Name = "Label14"
        Me.Label14.Text = "Reads from each drawing the value of each system variable listed in 'System Variables.xml'."
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New Point(8, 40)
        Me.Label15.Name = "Label15"
        Me.Label15.Text = "The file lies in the program's folder: edit it to choose the variables to read."
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Label10)
        Me.GroupBox1.Controls.Add(Me.Label11)
        Me.GroupBox1.Location = New Point(6, 6)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New Size(772, 62)
        Me.GroupBox1.Text = "About this action"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New Point(8, 20)
        Me.Label10.Name = "Label10"
        Me.Label10.Text = "Purges and audits each drawing, in the order of the boxes below, then saves it."
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New Point(8, 40)
        Me.Label11.Name = "Label11"
        Me.Label11.Text = "Tick at least one box."
        '
        'chkPurgeAll
        '
        Me.chkPurgeAll.AutoSize = True
        Me.chkPurgeAll.Location = New Point(10, 76)
        Me.chkPurgeAll.Name = "chkPurgeAll"
        Me.chkPurgeAll.Text = "Purge all"
        '
        'chkAuditAndFixErrors
        '
        Me.chkAuditAndFixErrors.AutoSize = True
        Me.chkAuditAndFixErrors.Location = New Point(10, 100)
        Me.chkAuditAndFixErrors.Name = "chkAuditAndFixErrors"
        Me.chkAuditAndFixErrors.Text = "Audit and fix errors"
        '
        'chkPurgeAllAgain
        '
        Me.chkPurgeAllAgain.AutoSize = True
        Me.chkPurgeAllAgain.Location = New Point(10, 124)
        Me.chkPurgeAllAgain.Name = "chkPurgeAllAgain"
        Me.chkPurgeAllAgain.Text = "Purge all again"
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.Label19)
        Me.GroupBox5.Controls.Add(Me.Label20)
        Me.GroupBox5.Location = New Point(6, 6)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New Size(772, 62)
        Me.GroupBox5.Text = "About this action"
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Location = New Point(8, 20)
        Me.Label19.Name = "Label19"
        Me.Label19.Text = "Lists the block definitions of each drawing in the Batch Results tab."
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Location = New Point(8, 40)
        Me.Label20.Name = "Label20"
        Me.Label20.Text = "Export the list to Excel from there."
        '
        'chkListBlockDefinitions_IncludeXref
        '
        Me.chkListBlockDefinitions_IncludeXref.AutoSize = True
        Me.chkListBlockDefinitions_IncludeXref.Location = New Point(10, 76)
        Me.chkListBlockDefinitions_IncludeXref.Name = "chkListBlockDefinitions_IncludeXref"
        Me.chkListBlockDefinitions_IncludeXref.Text = "Include xrefs"
        '
        'chkListBlockDefinitions_ListEntitiesPropertiesInsideBlocks
        '
        Me.chkListBlockDefinitions_ListEntitiesPropertiesInsideBlocks.AutoSize = True
        Me.chkListBlockDefinitions_ListEntitiesPropertiesInsideBlocks.Location = New Point(10, 100)
        Me.chkListBlockDefinitions_ListEntitiesPropertiesInsideBlocks.Name = "chkListBlockDefinitions_ListEntitiesPropertiesInsideBlocks"
        Me.chkListBlockDefinitions_ListEntitiesPropertiesInsideBlocks.Text = "List the properties of the entities inside each block"
        '
        'chkListBlockDefinitions_DetectEmptyBlockDefinition
        '
        Me.chkListBlockDefinitions_DetectEmptyBlockDefinition.AutoSize = True
        Me.chkListBlockDefinitions_DetectEmptyBlockDefinition.Location = New Point(10, 124)
        Me.chkListBlockDefinitions_DetectEmptyBlockDefinition.Name = "chkListBlockDefinitions_DetectEmptyBlockDefinition"
        Me.chkListBlockDefinitions_DetectEmptyBlockDefinition.Text = "Detect empty block definitions"
        '
        'GroupBox20
        '
        Me.GroupBox20.Controls.Add(Me.txtRenameBlockDefinitions_ExcelFile)
        Me.GroupBox20.Controls.Add(Me.btnRenameBlockDefinitions_SelectXls)
        Me.GroupBox20.Controls.Add(Me.Label25)
        Me.GroupBox20.Controls.Add(Me.txtRenameBlockDefinitions_Sheet)
        Me.GroupBox20.Controls.Add(Me.Label26)
        Me.GroupBox20.Controls.Add(Me.txtRenameBlockDefinitions_OldNameColumn)
        Me.GroupBox20.Controls.Add(Me.Label27)
        Me.GroupBox20.Controls.Add(Me.txtRenameBlockDefinitions_NewNameColumn)
        Me.GroupBox20.Controls.Add(Me.Label24)
        Me.GroupBox20.Location = New Point(6, 6)
        Me.GroupBox20.Name = "GroupBox20"
        Me.GroupBox20.Size = New Size(772, 112)
        Me.GroupBox20.Text = "Excel file with the old and new block names"
        '
        'txtRenameBlockDefinitions_ExcelFile
        '
        Me.txtRenameBlockDefinitions_ExcelFile.Location = New Point(8, 22)
        Me.txtRenameBlockDefinitions_ExcelFile.Name = "txtRenameBlockDefinitions_ExcelFile"
        Me.txtRenameBlockDefinitions_ExcelFile.Size = New Size(620, 20)
        '
        'btnRenameBlockDefinitions_SelectXls
        '
        Me.btnRenameBlockDefinitions_SelectXls.Location = New Point(636, 20)
        Me.btnRenameBlockDefinitions_SelectXls.Name = "btnRenameBlockDefinitions_SelectXls"
        Me.btnRenameBlockDefinitions_SelectXls.Size = New Size(128, 24)
        Me.btnRenameBlockDefinitions_SelectXls.Text = "Select Excel File"
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.Location = New Point(8, 56)
        Me.Label25.Name = "Label25"
        Me.Label25.Text = "Sheet Number:"
        '
        'txtRenameBlockDefinitions_Sheet
        '
        Me.txtRenameBlockDefinitions_Sheet.Location = New Point(110, 53)
        Me.txtRenameBlockDefinitions_Sheet.Name = "txtRenameBlockDefinitions_Sheet"
        Me.txtRenameBlockDefinitions_Sheet.Size = New Size(50, 20)
        '
        'Label26
        '
        Me.Label26.AutoSize = True
        Me.Label26.Location = New Point(190, 56)
        Me.Label26.Name = "Label26"
        Me.Label26.Text = "Old Name Column:"
        '
        'txtRenameBlockDefinitions_OldNameColumn
        '
        Me.txtRenameBlockDefinitions_OldNameColumn.Location = New Point(310, 53)
        Me.txtRenameBlockDefinitions_OldNameColumn.Name = "txtRenameBlockDefinitions_OldNameColumn"
        Me.txtRenameBlockDefinitions_OldNameColumn.Size = New Size(50, 20)
        '
        'Label27
        '
        Me.Label27.AutoSize = True
        Me.Label27.Location = New Point(390, 56)
        Me.Label27.Name = "Label27"
        Me.Label27.Text = "New Name Column:"
        '
        'txtRenameBlockDefinitions_NewNameColumn
        '
        Me.txtRenameBlockDefinitions_NewNameColumn.Location = New Point(512, 53)
        Me.txtRenameBlockDefinitions_NewNameColumn.Name = "txtRenameBlockDefinitions_NewNameColumn"
        Me.txtRenameBlockDefinitions_NewNameColumn.Size = New Size(50, 20)
        '
        'Label24
        '
        Me.Label24.AutoSize = True
        Me.Label24.Location = New Point(8, 86)
        Me.Label24.Name = "Label24"
        Me.Label24.Text = "Works on the active drawing: select the Active Drawing tab."
        '
        'GroupBox7
        '
        Me.GroupBox7.Controls.Add(Me.Label28)
        Me.GroupBox7.Controls.Add(Me.Label29)
        Me.GroupBox7.Location = New Point(6, 6)
        Me.GroupBox7.Name = "GroupBox7"
        Me.GroupBox7.Size = New Size(772, 62)
        Me.GroupBox7.Text = "About this action"
        '
        'Label28
        '
        Me.Label28.AutoSize = True
        Me.Label28.Location = New Point(8, 20)
        Me.Label28.Name = "Label28"
        Me.Label28.Text = "Lists the block references of each drawing in the Batch Results tab."
        '
        'Label29
        '
        Me.Label29.AutoSize = True
        Me.Label29.Location = New Point(8, 40)
        Me.Label29.Name = "Label29"
        Me.Label29.Text = "Export the list to Excel from there."
        '
        'chkListBlockReferences_ListAttributes
        '
        Me.chkListBlockReferences_ListAttributes.AutoSize = True
        Me.chkListBlockReferences_ListAttributes.Location = New Point(10, 76)
        Me.chkListBlockReferences_ListAttributes.Name = "chkListBlockReferences_ListAttributes"
        Me.chkListBlockReferences_ListAttributes.Text = "List attributes"
        '
        'chkListBlockReferences_DetectEmptyBlockReferences
        '
        Me.chkListBlockReferences_DetectEmptyBlockReferences.AutoSize = True
        Me.chkListBlockReferences_DetectEmptyBlockReferences.Location = New Point(10, 100)
        Me.chkListBlockReferences_DetectEmptyBlockReferences.Name = "chkListBlockReferences_DetectEmptyBlockReferences"
        Me.chkListBlockReferences_DetectEmptyBlockReferences.Text = "Detect empty block references"
        '
        'GroupBox8
        '
        Me.GroupBox8.Controls.Add(Me.txtReplaceBlocks_SourceDrawing)
        Me.GroupBox8.Controls.Add(Me.btnReplaceBlocks_SourceDrawing)
        Me.GroupBox8.Location = New Point(6, 6)
        Me.GroupBox8.Name = "GroupBox8"
        Me.GroupBox8.Size = New Size(772, 52)
        Me.GroupBox8.Text = "Source drawing (open in AutoCAD)"
        '
        'txtReplaceBlocks_SourceDrawing
        '
        Me.txtReplaceBlocks_SourceDrawing.Location = New Point(8, 21)
        Me.txtReplaceBlocks_SourceDrawing.Name = "txtReplaceBlocks_SourceDrawing"
        Me.txtReplaceBlocks_SourceDrawing.Size = New Size(620, 20)
        '
        'btnReplaceBlocks_SourceDrawing
        '
        Me.btnReplaceBlocks_SourceDrawing.Location = New Point(636, 19)
        Me.btnReplaceBlocks_SourceDrawing.Name = "btnReplaceBlocks_SourceDrawing"
        Me.btnReplaceBlocks_SourceDrawing.Size = New Size(128, 24)
        Me.btnReplaceBlocks_SourceDrawing.Text = "Select Drawing"
        '
        'GroupBox14
        '
        Me.GroupBox14.Controls.Add(Me.txtReplaceBlocks_TargetDrawing)
        Me.GroupBox14.Location = New Point(6, 62)
        Me.GroupBox14.Name = "GroupBox14"
        Me.GroupBox14.Size = New Size(772, 52)
        Me.GroupBox14.Text = "Target drawing (the active drawing)"
        '
        'txtReplaceBlocks_TargetDrawing
        '
        Me.txtReplaceBlocks_TargetDrawing.Location = New Point(8, 21)
        Me.txtReplaceBlocks_TargetDrawing.Name = "txtReplaceBlocks_TargetDrawing"
        Me.txtReplaceBlocks_TargetDrawing.Size = New Size(756, 20)
        '
        'GroupBox13
        '
        Me.GroupBox13.Controls.Add(Me.Label30)
        Me.GroupBox13.Controls.Add(Me.Label31)
        Me.GroupBox13.Controls.Add(Me.Label32)
        Me.GroupBox13.Location = New Point(6, 118)
        Me.GroupBox13.Name = "GroupBox13"
        Me.GroupBox13.Size = New Size(772, 82)
        Me.GroupBox13.Text = "How it works"
        '
        'Label30
        '
        Me.Label30.AutoSize = True
        Me.Label30.Location = New Point(8, 20)
        Me.Label30.Name = "Label30"
        Me.Label30.Text = "Blocks of the target whose names are defined in the source are replaced by the source blocks."
        '
        'Label31
        '
        Me.Label31.AutoSize = True
        Me.Label31.Location = New Point(8, 40)
        Me.Label31.Name = "Label31"
        Me.Label31.Text = "The old definitions are kept under their name plus the suffix below."
        '
        'Label32
        '
        Me.Label32.AutoSize = True
        Me.Label32.Location = New Point(8, 60)
        Me.Label32.Name = "Label32"
        Me.Label32.Text = "Works on the active drawing: select the Active Drawing tab."
        '
        'GroupBox15
        '
        Me.GroupBox15.Controls.Add(Me.chkReplaceBlocks_ModelSpace)
        Me.GroupBox15.Controls.Add(Me.chkReplaceBlocks_AllPaperSpaces)
        Me.GroupBox15.Location = New Point(6, 204)
        Me.GroupBox15.Name = "GroupBox15"
        Me.GroupBox15.Size = New Size(240, 72)
        Me.GroupBox15.Text = "Replace in"
        '
        'chkReplaceBlocks_ModelSpace
        '
        Me.chkReplaceBlocks_ModelSpace.AutoSize = True
        Me.chkReplaceBlocks_ModelSpace.Location = New Point(8, 20)
        Me.chkReplaceBlocks_ModelSpace.Name = "chkReplaceBlocks_ModelSpace"
        Me.chkReplaceBlocks_ModelSpace.Text = "Model space"
        '
        'chkReplaceBlocks_AllPaperSpaces
        '
        Me.chkReplaceBlocks_AllPaperSpaces.AutoSize = True
        Me.chkReplaceBlocks_AllPaperSpaces.Location = New Point(8, 44)
        Me.chkReplaceBlocks_AllPaperSpaces.Name = "chkReplaceBlocks_AllPaperSpaces"
        Me.chkReplaceBlocks_AllPaperSpaces.Text = "All paper spaces"
        '
        'radReplaceBlocks_PreserveExistingAttValues
        '
        Me.radReplaceBlocks_PreserveExistingAttValues.AutoSize = True
        Me.radReplaceBlocks_PreserveExistingAttValues.Location = New Point(260, 208)
        Me.radReplaceBlocks_PreserveExistingAttValues.Name = "radReplaceBlocks_PreserveExistingAttValues"
        Me.radReplaceBlocks_PreserveExistingAttValues.Text = "Keep the attribute values"
        '
        'radReplaceBlocks_EmptyAttributesValues
        '
        Me.radReplaceBlocks_EmptyAttributesValues.AutoSize = True
        Me.radReplaceBlocks_EmptyAttributesValues.Location = New Point(260, 232)
        Me.radReplaceBlocks_EmptyAttributesValues.Name = "radReplaceBlocks_EmptyAttributesValues"
        Me.radReplaceBlocks_EmptyAttributesValues.Text = "Empty the attribute values"
        '
        'chkReplaceBlocks_PreserveDynamicPropValues
        '
        Me.chkReplaceBlocks_PreserveDynamicPropValues.AutoSize = True
        Me.chkReplaceBlocks_PreserveDynamicPropValues.Location = New Point(260, 256)
        Me.chkReplaceBlocks_PreserveDynamicPropValues.Name = "chkReplaceBlocks_PreserveDynamicPropValues"
        Me.chkReplaceBlocks_PreserveDynamicPropValues.Text = "Keep the dynamic property values"
        '
        'chkReplaceBlocks_DeleteMatchedReferences
        '
        Me.chkReplaceBlocks_DeleteMatchedReferences.AutoSize = True
        Me.chkReplaceBlocks_DeleteMatchedReferences.Location = New Point(520, 208)
        Me.chkReplaceBlocks_DeleteMatchedReferences.Name = "chkReplaceBlocks_DeleteMatchedReferences"
        Me.chkReplaceBlocks_DeleteMatchedReferences.Text = "Delete the old references"
        '
        'chkReplaceBlocks_DeleteMatchedDefinitions
        '
        Me.chkReplaceBlocks_DeleteMatchedDefinitions.AutoSize = True
        Me.chkReplaceBlocks_DeleteMatchedDefinitions.Location = New Point(520, 232)
        Me.chkReplaceBlocks_DeleteMatchedDefinitions.Name = "chkReplaceBlocks_DeleteMatchedDefinitions"
        Me.chkReplaceBlocks_DeleteMatchedDefinitions.Text = "Delete the old definitions"
        '
        'Label33
        '
        Me.Label33.AutoSize = True
        Me.Label33.Location = New Point(520, 259)
        Me.Label33.Name = "Label33"
        Me.Label33.Text = "Suffix:"
        '
        'txtReplaceBlocks_Suffix
        '
        Me.txtReplaceBlocks_Suffix.Location = New Point(580, 256)
        Me.txtReplaceBlocks_Suffix.Name = "txtReplaceBlocks_Suffix"
        Me.txtReplaceBlocks_Suffix.Size = New Size(100, 20)
        '
        'GroupBox6
        '
        Me.GroupBox6.Controls.Add(Me.Label21)
        Me.GroupBox6.Controls.Add(Me.Label23)
        Me.GroupBox6.Location = New Point(6, 6)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Size = New Size(772, 62)
        Me.GroupBox6.Text = "About this action"
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Location = New Point(8, 20)
        Me.Label21.Name = "Label21"
        Me.Label21.Text = "Arranges the block references of the active space in alphabetical order of their names."
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Location = New Point(8, 40)
        Me.Label23.Name = "Label23"
        Me.Label23.Text = "Works on the active drawing: select the Active Drawing tab."
        '
        'GroupBox17
        '
        Me.GroupBox17.Controls.Add(Me.Label38)
        Me.GroupBox17.Controls.Add(Me.Label39)
        Me.GroupBox17.Location = New Point(6, 6)
        Me.GroupBox17.Name = "GroupBox17"
        Me.GroupBox17.Size = New Size(772, 62)
        Me.GroupBox17.Text = "About this action"
        '
        'Label38
        '
        Me.Label38.AutoSize = True
        Me.Label38.Location = New Point(8, 20)
        Me.Label38.Name = "Label38"
        Me.Label38.Text = "Inserts every block definition of the active drawing into its active space, in a row."
        '
        'Label39
        '
        Me.Label39.AutoSize = True
        Me.Label39.Location = New Point(8, 40)
        Me.Label39.Name = "Label39"
        Me.Label39.Text = "Works on the active drawing: select the Active Drawing tab."
        '
        'GroupBox16
        '
        Me.GroupBox16.Controls.Add(Me.chkInsertAllBlocks_SkipStarBlocks)
        Me.GroupBox16.Controls.Add(Me.Label34)
        Me.GroupBox16.Controls.Add(Me.txtInsertAllBlocks_OffsetBetweenBlocks)
        Me.GroupBox16.Controls.Add(Me.chkInsertAllBlocks_InsertTextWithBlockNames)
        Me.GroupBox16.Controls.Add(Me.Label35)
        Me.GroupBox16.Controls.Add(Me.txtInsertAllBlocks_OffsetBetweenBlocksAndBlocksNames)
        Me.GroupBox16.Controls.Add(Me.Label49)
        Me.GroupBox16.Controls.Add(Me.txtInsertAllBlocks_Height_BlockName)
        Me.GroupBox16.Location = New Point(6, 72)
        Me.GroupBox16.Name = "GroupBox16"
        Me.GroupBox16.Size = New Size(380, 150)
        Me.GroupBox16.Text = "Blocks"
        '
        'chkInsertAllBlocks_SkipStarBlocks
        '
        Me.chkInsertAllBlocks_SkipStarBlocks.AutoSize = True
        Me.chkInsertAllBlocks_SkipStarBlocks.Location = New Point(8, 20)
        Me.chkInsertAllBlocks_SkipStarBlocks.Name = "chkInsertAllBlocks_SkipStarBlocks"
        Me.chkInsertAllBlocks_SkipStarBlocks.Text = "Skip anonymous (*) blocks"
        '
        'Label34
        '
        Me.Label34.AutoSize = True
        Me.Label34.Location = New Point(8, 48)
        Me.Label34.Name = "Label34"
        Me.Label34.Text = "Offset between blocks:"
        '
        'txtInsertAllBlocks_OffsetBetweenBlocks
        '
        Me.txtInsertAllBlocks_OffsetBetweenBlocks.Location = New Point(250, 45)
        Me.txtInsertAllBlocks_OffsetBetweenBlocks.Name = "txtInsertAllBlocks_OffsetBetweenBlocks"
        Me.txtInsertAllBlocks_OffsetBetweenBlocks.Size = New Size(80, 20)
        '
        'chkInsertAllBlocks_InsertTextWithBlockNames
        '
        Me.chkInsertAllBlocks_InsertTextWithBlockNames.AutoSize = True
        Me.chkInsertAllBlocks_InsertTextWithBlockNames.Location = New Point(8, 72)
        Me.chkInsertAllBlocks_InsertTextWithBlockNames.Name = "chkInsertAllBlocks_InsertTextWithBlockNames"
        Me.chkInsertAllBlocks_InsertTextWithBlockNames.Text = "Write the block names"
        '
        'Label35
        '
        Me.Label35.AutoSize = True
        Me.Label35.Location = New Point(8, 100)
        Me.Label35.Name = "Label35"
        Me.Label35.Text = "Offset between block and name:"
        '
        'txtInsertAllBlocks_OffsetBetweenBlocksAndBlocksNames
        '
        Me.txtInsertAllBlocks_OffsetBetweenBlocksAndBlocksNames.Location = New Point(250, 97)
        Me.txtInsertAllBlocks_OffsetBetweenBlocksAndBlocksNames.Name = "txtInsertAllBlocks_OffsetBetweenBlocksAndBlocksNames"
        Me.txtInsertAllBlocks_OffsetBetweenBlocksAndBlocksNames.Size = New Size(80, 20)
        '
        'Label49
        '
        Me.Label49.AutoSize = True
        Me.Label49.Location = New Point(8, 126)
        Me.Label49.Name = "Label49"
        Me.Label49.Text = "Name text height:"
        '
        'txtInsertAllBlocks_Height_BlockName
        '
        Me.txtInsertAllBlocks_Height_BlockName.Location = New Point(250, 123)
        Me.txtInsertAllBlocks_Height_BlockName.Name = "txtInsertAllBlocks_Height_BlockName"
        Me.txtInsertAllBlocks_Height_BlockName.Size = New Size(80, 20)
        '
        'GroupBox19
        '
        Me.GroupBox19.Controls.Add(Me.chkInsertAllBlocks_InsertDynamicBlocksInAllTheirStates)
        Me.GroupBox19.Controls.Add(Me.Label40)
        Me.GroupBox19.Controls.Add(Me.txtInsertAllBlocks_OffsetBetweenDynamicBlocksStates)
        Me.GroupBox19.Controls.Add(Me.chkInsertAllBlocks_InsertDynStatesNames)
        Me.GroupBox19.Controls.Add(Me.Label48)
        Me.GroupBox19.Controls.Add(Me.txtInsertAllBlocks_Height_BlockState)
        Me.GroupBox19.Location = New Point(392, 72)
        Me.GroupBox19.Name = "GroupBox19"
        Me.GroupBox19.Size = New Size(386, 150)
        Me.GroupBox19.Text = "Dynamic blocks"
        '
        'chkInsertAllBlocks_InsertDynamicBlocksInAllTheirStates
        '
        Me.chkInsertAllBlocks_InsertDynamicBlocksInAllTheirStates.AutoSize = True
        Me.chkInsertAllBlocks_InsertDynamicBlocksInAllTheirStates.Location = New Point(8, 20)
        Me.chkInsertAllBlocks_InsertDynamicBlocksInAllTheirStates.Name = "chkInsertAllBlocks_InsertDynamicBlocksInAllTheirStates"
        Me.chkInsertAllBlocks_InsertDynamicBlocksInAllTheirStates.Text = "Insert them in all their states"
        '
        'Label40
        '
        Me.Label40.AutoSize = True
        Me.Label40.Location = New Point(8, 48)
        Me.Label40.Name = "Label40"
        Me.Label40.Text = "Offset between states:"
        '
        'txtInsertAllBlocks_OffsetBetweenDynamicBlocksStates
        '
        Me.txtInsertAllBlocks_OffsetBetweenDynamicBlocksStates.Location = New Point(250, 45)
        Me.txtInsertAllBlocks_OffsetBetweenDynamicBlocksStates.Name = "txtInsertAllBlocks_OffsetBetweenDynamicBlocksStates"
        Me.txtInsertAllBlocks_OffsetBetweenDynamicBlocksStates.Size = New Size(80, 20)
        '
        'chkInsertAllBlocks_InsertDynStatesNames
        '
        Me.chkInsertAllBlocks_InsertDynStatesNames.AutoSize = True
        Me.chkInsertAllBlocks_InsertDynStatesNames.Location = New Point(8, 72)
        Me.chkInsertAllBlocks_InsertDynStatesNames.Name = "chkInsertAllBlocks_InsertDynStatesNames"
        Me.chkInsertAllBlocks_InsertDynStatesNames.Text = "Write the state names"
        '
        'Label48
        '
        Me.Label48.AutoSize = True
        Me.Label48.Location = New Point(8, 100)
        Me.Label48.Name = "Label48"
        Me.Label48.Text = "State text height:"
        '
        'txtInsertAllBlocks_Height_BlockState
        '
        Me.txtInsertAllBlocks_Height_BlockState.Location = New Point(250, 97)
        Me.txtInsertAllBlocks_Height_BlockState.Name = "txtInsertAllBlocks_Height_BlockState"
        Me.txtInsertAllBlocks_Height_BlockState.Size = New Size(80, 20)
        '
        'Label37
        '
        Me.Label37.AutoSize = True
        Me.Label37.Location = New Point(8, 230)
        Me.Label37.Name = "Label37"
        Me.Label37.Text = "Offsets and heights are in drawing units."
        '
        'GroupBox21
        '
        Me.GroupBox21.Controls.Add(Me.Label36)
        Me.GroupBox21.Controls.Add(Me.Label41)
        Me.GroupBox21.Location = New Point(6, 6)
        Me.GroupBox21.Name = "GroupBox21"
        Me.GroupBox21.Size = New Size(772, 62)
        Me.GroupBox21.Text = "About this action"
        '
        'Label36
        '
        Me.Label36.AutoSize = True
        Me.Label36.Location = New Point(8, 20)
        Me.Label36.Name = "Label36"
        Me.Label36.Text = "Lists the extended data (XData) of the entities of each drawing in the Batch Results tab."
        '
        'Label41
        '
        Me.Label41.AutoSize = True
        Me.Label41.Location = New Point(8, 40)
        Me.Label41.Name = "Label41"
        Me.Label41.Text = "Give the registered application name to read."
        '
        'Label42
        '
        Me.Label42.AutoSize = True
        Me.Label42.Location = New Point(10, 79)
        Me.Label42.Name = "Label42"
        Me.Label42.Text = "Application name:"
        '
        'txtListXData_ApplicationName
        '
        Me.txtListXData_ApplicationName.Location = New Point(130, 76)
        Me.txtListXData_ApplicationName.Name = "txtListXData_ApplicationName"
        Me.txtListXData_ApplicationName.Size = New Size(300, 20)
        '
        'GroupBox22
        '
        Me.GroupBox22.Controls.Add(Me.Label47)
        Me.GroupBox22.Controls.Add(Me.Label44)
        Me.GroupBox22.Location = New Point(6, 6)
        Me.GroupBox22.Name = "GroupBox22"
        Me.GroupBox22.Size = New Size(772, 62)
        Me.GroupBox22.Text = "About this action"
        '
        'Label47
        '
        Me.Label47.AutoSize = True
        Me.Label47.Location = New Point(8, 20)
        Me.Label47.Name = "Label47"
        Me.Label47.Text = "Imports the page setups selected below, from the active drawing, into each drawing of the list."
        '
        'Label44
        '
        Me.Label44.AutoSize = True
        Me.Label44.Location = New Point(8, 40)
        Me.Label44.Name = "Label44"
        Me.Label44.Text = "Use Ctrl or Shift to select several."
        '
        'btnImport_Page_Setup__List_Page_Setups
        '
        Me.btnImport_Page_Setup__List_Page_Setups.Location = New Point(6, 72)
        Me.btnImport_Page_Setup__List_Page_Setups.Name = "btnImport_Page_Setup__List_Page_Setups"
        Me.btnImport_Page_Setup__List_Page_Setups.Size = New Size(160, 24)
        Me.btnImport_Page_Setup__List_Page_Setups.Text = "List Page Setups"
        '
        'Label43
        '
        Me.Label43.AutoSize = True
        Me.Label43.Location = New Point(176, 77)
        Me.Label43.Name = "Label43"
        Me.Label43.Text = "Reads the page setups of the active drawing into the list below."
        '
        'UserDGV1_ImportPageSetup
        '
        Me.UserDGV1_ImportPageSetup.Location = New Point(6, 102)
        Me.UserDGV1_ImportPageSetup.Name = "UserDGV1_ImportPageSetup"
        Me.UserDGV1_ImportPageSetup.Size = New Size(772, 226)
        '
        'GroupBox28
        '
        Me.GroupBox28.Controls.Add(Me.Label61)
        Me.GroupBox28.Controls.Add(Me.Label62)
        Me.GroupBox28.Controls.Add(Me.Label63)
        Me.GroupBox28.Location = New Point(6, 6)
        Me.GroupBox28.Name = "GroupBox28"
        Me.GroupBox28.Size = New Size(772, 82)
        Me.GroupBox28.Text = "About this action"
        '
        'Label61
        '
        Me.Label61.AutoSize = True
        Me.Label61.Location = New Point(8, 20)
        Me.Label61.Name = "Label61"
        Me.Label61.Text = "Points the xrefs of each drawing to the folder below, keeping their file names."
        '
        'Label62
        '
        Me.Label62.AutoSize = True
        Me.Label62.Location = New Point(8, 40)
        Me.Label62.Name = "Label62"
        Me.Label62.Text = "The drawings are opened in the background and saved."
        '
        'Label63
        '
        Me.Label63.AutoSize = True
        Me.Label63.Location = New Point(8, 60)
        Me.Label63.Name = "Label63"
        Me.Label63.Text = "Does not work with All Open Drawings or Active Drawing."
        '
        'GroupBox29
        '
        Me.GroupBox29.Controls.Add(Me.txtXref_RePath__New_Path)
        Me.GroupBox29.Controls.Add(Me.btnXref_RePath__Select_New_Path)
        Me.GroupBox29.Location = New Point(6, 92)
        Me.GroupBox29.Name = "GroupBox29"
        Me.GroupBox29.Size = New Size(772, 52)
        Me.GroupBox29.Text = "New xref folder"
        '
        'txtXref_RePath__New_Path
        '
        Me.txtXref_RePath__New_Path.Location = New Point(8, 21)
        Me.txtXref_RePath__New_Path.Name = "txtXref_RePath__New_Path"
        Me.txtXref_RePath__New_Path.Size = New Size(620, 20)
        '
        'btnXref_RePath__Select_New_Path
        '
        Me.btnXref_RePath__Select_New_Path.Location = New Point(636, 19)
        Me.btnXref_RePath__Select_New_Path.Name = "btnXref_RePath__Select_New_Path"
        Me.btnXref_RePath__Select_New_Path.Size = New Size(128, 24)
        Me.btnXref_RePath__Select_New_Path.Text = "Select Folder"
        '
        'Label64
        '
        Me.Label64.AutoSize = True
        Me.Label64.Location = New Point(10, 157)
        Me.Label64.Name = "Label64"
        Me.Label64.Text = "Restart AutoCAD after this many drawings:"
        '
        'txtRestart_AutoCAD_After
        '
        Me.txtRestart_AutoCAD_After.Location = New Point(290, 154)
        Me.txtRestart_AutoCAD_After.Name = "txtRestart_AutoCAD_After"
        Me.txtRestart_AutoCAD_After.Size = New Size(60, 20)
        '
        'Label50
        '
        Me.Label50.AutoSize = True
        Me.Label50.Location = New Point(10, 13)
        Me.Label50.Name = "Label50"
        Me.Label50.Text = "Barcode type:"
        '
        'cboBarCodes_Type
        '
        Me.cboBarCodes_Type.Location = New Point(120, 10)
        Me.cboBarCodes_Type.Name = "cboBarCodes_Type"
        Me.cboBarCodes_Type.Size = New Size(180, 21)
        '
        'Label51
        '
        Me.Label51.AutoSize = True
        Me.Label51.Location = New Point(10, 43)
        Me.Label51.Name = "Label51"
        Me.Label51.Text = "Text to encode:"
        '
        'txtBarCodes_Text_to_encode
        '
        Me.txtBarCodes_Text_to_encode.Location = New Point(120, 40)
        Me.txtBarCodes_Text_to_encode.Name = "txtBarCodes_Text_to_encode"
        Me.txtBarCodes_Text_to_encode.Size = New Size(400, 20)
        '
        'BarCodes_CopyToClipboard
        '
        Me.BarCodes_CopyToClipboard.Location = New Point(530, 38)
        Me.BarCodes_CopyToClipboard.Name = "BarCodes_CopyToClipboard"
        Me.BarCodes_CopyToClipboard.Size = New Size(140, 24)
        Me.BarCodes_CopyToClipboard.Text = "Copy to Clipboard"
        '
        'lblBarCodes_Error
        '
        Me.lblBarCodes_Error.AutoSize = True
        Me.lblBarCodes_Error.Location = New Point(10, 68)
        Me.lblBarCodes_Error.Name = "lblBarCodes_Error"
        Me.lblBarCodes_Error.ForeColor = Color.Red
        '
        'picBarCodes
        '
        Me.picBarCodes.Location = New Point(10, 90)
        Me.picBarCodes.Name = "picBarCodes"
        Me.picBarCodes.Size = New Size(400, 236)
        Me.picBarCodes.BorderStyle = BorderStyle.FixedSingle
        Me.picBarCodes.SizeMode = PictureBoxSizeMode.Zoom
        '
        'radUseFolderConvertion
        '
        Me.radUseFolderConvertion.AutoSize = True
        Me.radUseFolderConvertion.Location = New Point(10, 12)
        Me.radUseFolderConvertion.Name = "radUseFolderConvertion"
        Me.radUseFolderConvertion.Text = "Use this folder for converted files"
        '
        'radUseFolderExport
        '
        Me.radUseFolderExport.AutoSize = True
        Me.radUseFolderExport.Location = New Point(10, 36)
        Me.radUseFolderExport.Name = "radUseFolderExport"
        Me.radUseFolderExport.Text = "Use the export folder"
        '
        'GroupBox2
        '
        Me.GroupBox2.Anchor = CType((AnchorStyles.Top Or AnchorStyles.Right), AnchorStyles)
        Me.GroupBox2.Controls.Add(Me.lstPlotDevices)
        Me.GroupBox2.Location = New Point(814, 6)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New Size(462, 124)
        Me.GroupBox2.Text = "Plot Device"
        '
        'lstPlotDevices
        '
        Me.lstPlotDevices.Location = New Point(8, 20)
        Me.lstPlotDevices.Name = "lstPlotDevices"
        Me.lstPlotDevices.Size = New Size(446, 95)
        '
        'grpMediaSizes
        '
        Me.grpMediaSizes.Anchor = CType((AnchorStyles.Top Or AnchorStyles.Right), AnchorStyles)
        Me.grpMediaSizes.Controls.Add(Me.lstMediaSizes)
        Me.grpMediaSizes.Location = New Point(814, 134)
        Me.grpMediaSizes.Name = "grpMediaSizes"
        Me.grpMediaSizes.Size = New Size(462, 124)
        Me.grpMediaSizes.Text = "Media Size"
        '
        'lstMediaSizes
        '
        Me.lstMediaSizes.Location = New Point(8, 20)
        Me.lstMediaSizes.Name = "lstMediaSizes"
        Me.lstMediaSizes.Size = New Size(446, 95)
        '
        'grpCTBPlotStyles
        '
        Me.grpCTBPlotStyles.Anchor = CType((AnchorStyles.Top Or AnchorStyles.Right), AnchorStyles)
        Me.grpCTBPlotStyles.Controls.Add(Me.lstCTB_PlotStyleTable)
        Me.grpCTBPlotStyles.Location = New Point(814, 262)
        Me.grpCTBPlotStyles.Name = "grpCTBPlotStyles"
        Me.grpCTBPlotStyles.Size = New Size(228, 104)
        Me.grpCTBPlotStyles.Text = "Plot Style Table (CTB)"
        '
        'lstCTB_PlotStyleTable
        '
        Me.lstCTB_PlotStyleTable.Location = New Point(8, 20)
        Me.lstCTB_PlotStyleTable.Name = "lstCTB_PlotStyleTable"
        Me.lstCTB_PlotStyleTable.Size = New Size(212, 69)
        '
        'grpSTBPlotStyles
        '
        Me.grpSTBPlotStyles.Anchor = CType((AnchorStyles.Top Or AnchorStyles.Right), AnchorStyles)
        Me.grpSTBPlotStyles.Controls.Add(Me.lstSTB_PlotStyleTable)
        Me.grpSTBPlotStyles.Location = New Point(1048, 262)
        Me.grpSTBPlotStyles.Name = "grpSTBPlotStyles"
        Me.grpSTBPlotStyles.Size = New Size(228, 104)
        Me.grpSTBPlotStyles.Text = "Plot Style Table (STB)"
        '
        'lstSTB_PlotStyleTable
        '
        Me.lstSTB_PlotStyleTable.Location = New Point(8, 20)
        Me.lstSTB_PlotStyleTable.Name = "lstSTB_PlotStyleTable"
        Me.lstSTB_PlotStyleTable.Size = New Size(212, 69)
        '
        'grpPlotArea
        '
        Me.grpPlotArea.Anchor = CType((AnchorStyles.Top Or AnchorStyles.Right), AnchorStyles)
        Me.grpPlotArea.Controls.Add(Me.lstPlotArea)
        Me.grpPlotArea.Location = New Point(814, 370)
        Me.grpPlotArea.Name = "grpPlotArea"
        Me.grpPlotArea.Size = New Size(130, 104)
        Me.grpPlotArea.Text = "Plot Area"
        '
        'lstPlotArea
        '
        Me.lstPlotArea.Location = New Point(8, 20)
        Me.lstPlotArea.Name = "lstPlotArea"
        Me.lstPlotArea.Size = New Size(114, 69)
        '
        'grpDrawing_Orientation
        '
        Me.grpDrawing_Orientation.Anchor = CType((AnchorStyles.Top Or AnchorStyles.Right), AnchorStyles)
        Me.grpDrawing_Orientation.Controls.Add(Me.radAutoSelectOrientation)
        Me.grpDrawing_Orientation.Controls.Add(Me.rad0Degrees)
        Me.grpDrawing_Orientation.Controls.Add(Me.rad90Degrees)
        Me.grpDrawing_Orientation.Location = New Point(948, 370)
        Me.grpDrawing_Orientation.Name = "grpDrawing_Orientation"
        Me.grpDrawing_Orientation.Size = New Size(200, 104)
        Me.grpDrawing_Orientation.Text = "Drawing Orientation"
        '
        'radAutoSelectOrientation
        '
        Me.radAutoSelectOrientation.AutoSize = True
        Me.radAutoSelectOrientation.Location = New Point(8, 20)
        Me.radAutoSelectOrientation.Name = "radAutoSelectOrientation"
        Me.radAutoSelectOrientation.Text = "Auto (layout shape)"
        '
        'rad0Degrees
        '
        Me.rad0Degrees.AutoSize = True
        Me.rad0Degrees.Location = New Point(8, 44)
        Me.rad0Degrees.Name = "rad0Degrees"
        Me.rad0Degrees.Text = "Portrait"
        '
        'rad90Degrees
        '
        Me.rad90Degrees.AutoSize = True
        Me.rad90Degrees.Location = New Point(8, 68)
        Me.rad90Degrees.Name = "rad90Degrees"
        Me.rad90Degrees.Text = "Landscape"
        '
        'grpNumberCopies
        '
        Me.grpNumberCopies.Anchor = CType((AnchorStyles.Top Or AnchorStyles.Right), AnchorStyles)
        Me.grpNumberCopies.Controls.Add(Me.txtNumberCopies)
        Me.grpNumberCopies.Location = New Point(1152, 370)
        Me.grpNumberCopies.Name = "grpNumberCopies"
        Me.grpNumberCopies.Size = New Size(124, 104)
        Me.grpNumberCopies.Text = "Copies"
        '
        'txtNumberCopies
        '
        Me.txtNumberCopies.Location = New Point(8, 22)
        Me.txtNumberCopies.Name = "txtNumberCopies"
        Me.txtNumberCopies.Size = New Size(60, 20)
        '
        'grpModalPaperOptions
        '
        Me.grpModalPaperOptions.Anchor = CType((AnchorStyles.Top Or AnchorStyles.Right), AnchorStyles)
        Me.grpModalPaperOptions.Controls.Add(Me.Option21)
        Me.grpModalPaperOptions.Controls.Add(Me.Option22)
        Me.grpModalPaperOptions.Controls.Add(Me.Option23)
        Me.grpModalPaperOptions.Controls.Add(Me.Option24)
        Me.grpModalPaperOptions.Controls.Add(Me.Option25)
        Me.grpModalPaperOptions.Location = New Point(814, 478)
        Me.grpModalPaperOptions.Name = "grpModalPaperOptions"
        Me.grpModalPaperOptions.Size = New Size(228, 146)
        Me.grpModalPaperOptions.Text = "Layouts to Plot"
        '
        'Option21
        '
        Me.Option21.AutoSize = True
        Me.Option21.Location = New Point(8, 20)
        Me.Option21.Name = "Option21"
        Me.Option21.Text = "Active layout"
        '
        'Option22
        '
        Me.Option22.AutoSize = True
        Me.Option22.Location = New Point(8, 44)
        Me.Option22.Name = "Option22"
        Me.Option22.Text = "Model"
        '
        'Option23
        '
        Me.Option23.AutoSize = True
        Me.Option23.Location = New Point(8, 68)
        Me.Option23.Name = "Option23"
        Me.Option23.Text = "Paper"
        '
        'Option24
        '
        Me.Option24.AutoSize = True
        Me.Option24.Location = New Point(8, 92)
        Me.Option24.Name = "Option24"
        Me.Option24.Text = "All layouts but Model"
        '
        'Option25
        '
        Me.Option25.AutoSize = True
        Me.Option25.Location = New Point(8, 116)
        Me.Option25.Name = "Option25"
        Me.Option25.Text = "All layouts"
        '
        'grpPlotOffset
        '
        Me.grpPlotOffset.Anchor = CType((AnchorStyles.Top Or AnchorStyles.Right), AnchorStyles)
        Me.grpPlotOffset.Controls.Add(Me.chkCenterPlot)
        Me.grpPlotOffset.Controls.Add(Me.Label45)
        Me.grpPlotOffset.Controls.Add(Me.txtPlotOffset_X)
        Me.grpPlotOffset.Controls.Add(Me.Label46)
        Me.grpPlotOffset.Controls.Add(Me.txtPlotOffset_Y)
        Me.grpPlotOffset.Location = New Point(1048, 478)
        Me.grpPlotOffset.Name = "grpPlotOffset"
        Me.grpPlotOffset.Size = New Size(228, 84)
        Me.grpPlotOffset.Text = "Plot Offset (mm)"
        '
        'chkCenterPlot
        '
        Me.chkCenterPlot.AutoSize = True
        Me.chkCenterPlot.Location = New Point(8, 20)
        Me.chkCenterPlot.Name = "chkCenterPlot"
        Me.chkCenterPlot.Text = "Center the plot"
        '
        'Label45
        '
        Me.Label45.AutoSize = True
        Me.Label45.Location = New Point(8, 53)
        Me.Label45.Name = "Label45"
        Me.Label45.Text = "X:"
        '
        'txtPlotOffset_X
        '
        Me.txtPlotOffset_X.Location = New Point(30, 50)
        Me.txtPlotOffset_X.Name = "txtPlotOffset_X"
        Me.txtPlotOffset_X.Size = New Size(70, 20)
        '
        'Label46
        '
        Me.Label46.AutoSize = True
        Me.Label46.Location = New Point(114, 53)
        Me.Label46.Name = "Label46"
        Me.Label46.Text = "Y:"
        '
        'txtPlotOffset_Y
        '
        Me.txtPlotOffset_Y.Location = New Point(136, 50)
        Me.txtPlotOffset_Y.Name = "txtPlotOffset_Y"
        Me.txtPlotOffset_Y.Size = New Size(70, 20)
        '
        'chkUse_Spooler
        '
        Me.chkUse_Spooler.Anchor = CType((AnchorStyles.Top Or AnchorStyles.Right), AnchorStyles)
        Me.chkUse_Spooler.AutoSize = True
        Me.chkUse_Spooler.Location = New Point(1056, 570)
        Me.chkUse_Spooler.Name = "chkUse_Spooler"
        Me.chkUse_Spooler.Text = "Use the spooler"
        '
        'chkConfirmEachPlot
        '
        Me.chkConfirmEachPlot.Anchor = CType((AnchorStyles.Top Or AnchorStyles.Right), AnchorStyles)
        Me.chkConfirmEachPlot.AutoSize = True
        Me.chkConfirmEachPlot.Location = New Point(1056, 594)
        Me.chkConfirmEachPlot.Name = "chkConfirmEachPlot"
        Me.chkConfirmEachPlot.Text = "Confirm each plot"
        '
        'grpPlotStamp
        '
        Me.grpPlotStamp.Anchor = CType((AnchorStyles.Top Or AnchorStyles.Right), AnchorStyles)
        Me.grpPlotStamp.Controls.Add(Me.cboPlotStamp)
        Me.grpPlotStamp.Location = New Point(814, 630)
        Me.grpPlotStamp.Name = "grpPlotStamp"
        Me.grpPlotStamp.Size = New Size(228, 52)
        Me.grpPlotStamp.Text = "Plot Stamp"
        '
        'cboPlotStamp
        '
        Me.cboPlotStamp.Location = New Point(8, 20)
        Me.cboPlotStamp.Name = "cboPlotStamp"
        Me.cboPlotStamp.Size = New Size(212, 21)
        '
        'grpeTransmit
        '
        Me.grpeTransmit.Anchor = CType((AnchorStyles.Top Or AnchorStyles.Right), AnchorStyles)
        Me.grpeTransmit.Controls.Add(Me.chkeTransmit)
        Me.grpeTransmit.Location = New Point(1048, 630)
        Me.grpeTransmit.Name = "grpeTransmit"
        Me.grpeTransmit.Size = New Size(228, 52)
        Me.grpeTransmit.Text = "eTransmit"
        '
        'chkeTransmit
        '
        Me.chkeTransmit.AutoSize = True
        Me.chkeTransmit.Location = New Point(8, 22)
        Me.chkeTransmit.Name = "chkeTransmit"
        Me.chkeTransmit.Text = "Create an eTransmit package"
        '
        'btnStartBatch
        '
        Me.btnStartBatch.Anchor = CType((AnchorStyles.Bottom Or AnchorStyles.Right), AnchorStyles)
        Me.btnStartBatch.Location = New Point(814, 700)
        Me.btnStartBatch.Name = "btnStartBatch"
        Me.btnStartBatch.Size = New Size(228, 48)
        Me.btnStartBatch.Text = "Start Batch"
        Me.btnStartBatch.Font = New Font("Microsoft Sans Serif", 12.0!, FontStyle.Bold)
        '
        'btnExit
        '
        Me.btnExit.Anchor = CType((AnchorStyles.Bottom Or AnchorStyles.Right), AnchorStyles)
        Me.btnExit.Location = New Point(1048, 700)
        Me.btnExit.Name = "btnExit"
        Me.btnExit.Size = New Size(228, 48)
        Me.btnExit.Text = "Exit"
        Me.btnExit.Font = New Font("Microsoft Sans Serif", 12.0!, FontStyle.Bold)
        '
        'btnr
        '
        Me.btnr.Anchor = CType((AnchorStyles.Bottom Or AnchorStyles.Right), AnchorStyles)
        Me.btnr.Location = New Point(814, 756)
        Me.btnr.Name = "btnr"
        Me.btnr.Size = New Size(108, 23)
        Me.btnr.Text = "Register"
        '
        'HelpAndVersion1
        '
        Me.HelpAndVersion1.Anchor = CType((AnchorStyles.Bottom Or AnchorStyles.Right), AnchorStyles)
        Me.HelpAndVersion1.Location = New Point(931, 756)
        Me.HelpAndVersion1.Name = "HelpAndVersion1"
        Me.HelpAndVersion1.Size = New Size(108, 23)
        '
        'LogButton1
        '
        Me.LogButton1.Anchor = CType((AnchorStyles.Bottom Or AnchorStyles.Right), AnchorStyles)
        Me.LogButton1.Location = New Point(1048, 756)
        Me.LogButton1.Name = "LogButton1"
        Me.LogButton1.Size = New Size(108, 23)
        '
        'Image1
        '
        Me.Image1.Anchor = CType((AnchorStyles.Bottom Or AnchorStyles.Right), AnchorStyles)
        Me.Image1.Location = New Point(814, 786)
        Me.Image1.Name = "Image1"
        Me.Image1.Size = New Size(462, 84)
        Me.Image1.BorderStyle = BorderStyle.FixedSingle
        Me.Image1.Cursor = Cursors.Hand
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1})
        Me.StatusStrip1.Location = New Point(0, 878)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New Size(1284, 22)
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Text = "Ready"
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'Form1
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(1284, 900)
        Me.Controls.Add(Me.tabFilesSelection_BatchResults)
        Me.Controls.Add(Me.tabAction)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.grpMediaSizes)
        Me.Controls.Add(Me.grpCTBPlotStyles)
        Me.Controls.Add(Me.grpSTBPlotStyles)
        Me.Controls.Add(Me.grpPlotArea)
        Me.Controls.Add(Me.grpDrawing_Orientation)
        Me.Controls.Add(Me.grpNumberCopies)
        Me.Controls.Add(Me.grpModalPaperOptions)
        Me.Controls.Add(Me.grpPlotOffset)
        Me.Controls.Add(Me.chkUse_Spooler)
        Me.Controls.Add(Me.chkConfirmEachPlot)
        Me.Controls.Add(Me.grpPlotStamp)
        Me.Controls.Add(Me.grpeTransmit)
        Me.Controls.Add(Me.btnStartBatch)
        Me.Controls.Add(Me.btnExit)
        Me.Controls.Add(Me.btnr)
        Me.Controls.Add(Me.HelpAndVersion1)
        Me.Controls.Add(Me.LogButton1)
        Me.Controls.Add(Me.Image1)
        Me.Controls.Add(Me.StatusStrip1)
        Me.MinimumSize = New System.Drawing.Size(1200, 800)
        Me.Name = "Form1"
        Me.Text = "Batch Plot DWG"
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.grpeTransmit.ResumeLayout(False)
        Me.grpeTransmit.PerformLayout()
        Me.grpPlotStamp.ResumeLayout(False)
        Me.grpPlotStamp.PerformLayout()
        Me.grpPlotOffset.ResumeLayout(False)
        Me.grpPlotOffset.PerformLayout()
        Me.grpModalPaperOptions.ResumeLayout(False)
        Me.grpModalPaperOptions.PerformLayout()
        Me.grpNumberCopies.ResumeLayout(False)
        Me.grpNumberCopies.PerformLayout()
        Me.grpDrawing_Orientation.ResumeLayout(False)
        Me.grpDrawing_Orientation.PerformLayout()
        Me.grpPlotArea.ResumeLayout(False)
        Me.grpPlotArea.PerformLayout()
        Me.grpSTBPlotStyles.ResumeLayout(False)
        Me.grpSTBPlotStyles.PerformLayout()
        Me.grpCTBPlotStyles.ResumeLayout(False)
        Me.grpCTBPlotStyles.PerformLayout()
        Me.grpMediaSizes.ResumeLayout(False)
        Me.grpMediaSizes.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox29.ResumeLayout(False)
        Me.GroupBox29.PerformLayout()
        Me.GroupBox28.ResumeLayout(False)
        Me.GroupBox28.PerformLayout()
        Me.GroupBox22.ResumeLayout(False)
        Me.GroupBox22.PerformLayout()
        Me.GroupBox21.ResumeLayout(False)
        Me.GroupBox21.PerformLayout()
        Me.GroupBox19.ResumeLayout(False)
        Me.GroupBox19.PerformLayout()
        Me.GroupBox16.ResumeLayout(False)
        Me.GroupBox16.PerformLayout()
        Me.GroupBox17.ResumeLayout(False)
        Me.GroupBox17.PerformLayout()
        Me.GroupBox6.ResumeLayout(False)
        Me.GroupBox6.PerformLayout()
        Me.GroupBox15.ResumeLayout(False)
        Me.GroupBox15.PerformLayout()
        Me.GroupBox13.ResumeLayout(False)
        Me.GroupBox13.PerformLayout()
        Me.GroupBox14.ResumeLayout(False)
        Me.GroupBox14.PerformLayout()
        Me.GroupBox8.ResumeLayout(False)
        Me.GroupBox8.PerformLayout()
        Me.GroupBox7.ResumeLayout(False)
        Me.GroupBox7.PerformLayout()
        Me.GroupBox20.ResumeLayout(False)
        Me.GroupBox20.PerformLayout()
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox33.ResumeLayout(False)
        Me.GroupBox33.PerformLayout()
        Me.GroupBox32.ResumeLayout(False)
        Me.GroupBox32.PerformLayout()
        Me.GroupBox24.ResumeLayout(False)
        Me.GroupBox24.PerformLayout()
        Me.GroupBox23.ResumeLayout(False)
        Me.GroupBox23.PerformLayout()
        Me.grpReplace_Text__Multiple_Pairs.ResumeLayout(False)
        Me.grpReplace_Text__Multiple_Pairs.PerformLayout()
        Me.grpReplace_Text__1Pair.ResumeLayout(False)
        Me.grpReplace_Text__1Pair.PerformLayout()
        Me.GroupBox18.ResumeLayout(False)
        Me.GroupBox18.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.grpExportedFileLocation.ResumeLayout(False)
        Me.grpExportedFileLocation.PerformLayout()
        Me.GroupBox12.ResumeLayout(False)
        Me.GroupBox12.PerformLayout()
        Me.TableLayoutPanel4.ResumeLayout(False)
        Me.TableLayoutPanel4.PerformLayout()
        Me.TabPage16.ResumeLayout(False)
        Me.TabPage16.PerformLayout()
        Me.TabPage20.ResumeLayout(False)
        Me.TabPage20.PerformLayout()
        Me.TabPage23.ResumeLayout(False)
        Me.TabPage23.PerformLayout()
        Me.TabPage19.ResumeLayout(False)
        Me.TabPage19.PerformLayout()
        Me.TabPage24.ResumeLayout(False)
        Me.TabPage24.PerformLayout()
        Me.TabPage6.ResumeLayout(False)
        Me.TabPage6.PerformLayout()
        Me.TabPage17.ResumeLayout(False)
        Me.TabPage17.PerformLayout()
        Me.TabPage18.ResumeLayout(False)
        Me.TabPage18.PerformLayout()
        Me.TabPage15.ResumeLayout(False)
        Me.TabPage15.PerformLayout()
        Me.TabPage14.ResumeLayout(False)
        Me.TabPage14.PerformLayout()
        Me.TabPage13.ResumeLayout(False)
        Me.TabPage13.PerformLayout()
        Me.TabPage11.ResumeLayout(False)
        Me.TabPage11.PerformLayout()
        Me.TabPage12.ResumeLayout(False)
        Me.TabPage12.PerformLayout()
        Me.TabPage21.ResumeLayout(False)
        Me.TabPage21.PerformLayout()
        Me.TabPage10.ResumeLayout(False)
        Me.TabPage10.PerformLayout()
        Me.TabPage9.ResumeLayout(False)
        Me.TabPage9.PerformLayout()
        Me.tabAction.ResumeLayout(False)
        Me.TableLayoutPanel3.ResumeLayout(False)
        Me.TableLayoutPanel3.PerformLayout()
        Me.GroupBox27.ResumeLayout(False)
        Me.GroupBox27.PerformLayout()
        Me.GroupBox26.ResumeLayout(False)
        Me.GroupBox26.PerformLayout()
        Me.GroupBox25.ResumeLayout(False)
        Me.GroupBox25.PerformLayout()
        Me.GroupBox11.ResumeLayout(False)
        Me.GroupBox11.PerformLayout()
        Me.GroupBox10.ResumeLayout(False)
        Me.GroupBox10.PerformLayout()
        Me.GroupBox9.ResumeLayout(False)
        Me.GroupBox9.PerformLayout()
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel2.PerformLayout()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.TabPage5.ResumeLayout(False)
        Me.TabPage5.PerformLayout()
        Me.TabPage4.ResumeLayout(False)
        Me.TabPage4.PerformLayout()
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage3.PerformLayout()
        Me.TabPage22.ResumeLayout(False)
        Me.TabPage22.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.tabFileSelection.ResumeLayout(False)
        Me.TabPage8.ResumeLayout(False)
        Me.TabPage8.PerformLayout()
        Me.TabPage7.ResumeLayout(False)
        Me.TabPage7.PerformLayout()
        Me.tabFilesSelection_BatchResults.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    ''' <summary>
    ''' The Designer files declare 23 tab pages; the file sources (6), the actions (15), the Convert
    ''' page the constructor removes and the two outer pages need one more.
    ''' </summary>
    Friend WithEvents TabPage24 As System.Windows.Forms.TabPage
End Class
