' Runs batch jobs over a DataTable of drawing paths: plotting, exporting to files, zipping,
' reading system variables, purge and audit, listing, renaming, replacing, arranging and inserting
' blocks, listing XData, importing page setups and repathing xrefs. Most jobs reset each row to
' "Pending.", bind the form's results grid, then walk the rows in table order. For each row they
' open the drawing from disk, switch to an already open one, or use the active one, according to
' the selected tab, then call one operation inherited from the late-bound AutoCAD base class. Each
' row's Status text records progress and outcome, and later steps read that text to decide whether
' to go on. Every option, and the stop signal (the exit button's caption, read once per row in
' most loops), comes from the form given to the constructor. Listing jobs clone dtFiles' columns
' into a separate results table and show it, while xref repathing works through a kept ObjectDBX
' connection instead of the open documents.
Imports System.IO

''' <summary>
''' The inherited calls (OpenDWG, PlotActiveDoc, PaperSize and the rest) take no document argument
''' and act on whichever document was last opened or selected, so each loop opens or selects a
''' drawing before using them.
''' </summary>
Public Class clsBatch
    Inherits ClsAcadPlotLateBind

#Region " Declarations "

    ''' <summary>
    ''' Form whose check boxes, text boxes, tabs, exit button and results grid supply every option
    ''' read during a run; it is set once in the constructor.
    ''' </summary>
    Private m_oForm1 As Form1
    ''' <summary>
    ''' Zip helper, replaced by a new instance at the start of each StartBatchZip call.
    ''' </summary>
    Private WithEvents m_cIonicZip As clsIonicZip

    ''' <summary>
    ''' List of drawings being processed; every loop reads "Path and File Name" from its rows and
    ''' writes status text back, and the results grid is bound to it unless a job binds a separate
    ''' results table.
    ''' </summary>
    Private m_dtFiles As DataTable

    ''' <summary>
    ''' Plotter or output device name: printing and exporting set it as the plotter, and
    ''' StartBatchExport also compares it against five device names to choose Export over plotting
    ''' to a file.
    ''' </summary>
    Private m_sPrinterName As String
    ''' <summary>
    ''' Paper size name, applied after the plotter when printing (unless the size saved in the
    ''' drawing is kept) and on every exported row.
    ''' </summary>
    Private m_sPaperName As String
    ''' <summary>
    ''' Plot area as an AcPlotType value; the centering option is applied only when it is neither
    ''' acLimits nor acLayout.
    ''' </summary>
    Private m_iPlotArea As Integer
    Private m_dScale As Double
    Private m_iSheetNumber As Integer
    ''' <summary>
    ''' Copies per drawing. With the spooler it is the number of times each drawing is plotted to
    ''' the spool, otherwise the count passed to Set_NumberOfCopies; 0 with the spooler plots
    ''' nothing and the row reads "Printing failed.".
    ''' </summary>
    Private m_iNumberCopies As Short

    Private m_bExport As Boolean
    ''' <summary>
    ''' Controls scanned on every printed row; the first checked RadioButton named Option21 to
    ''' Option25 decides which layouts are plotted, and controls of any other type are skipped.
    ''' </summary>
    Public m_cntrPrintSheetOptions As Control.ControlCollection
    Private m_bSaveToCATIA As Boolean
    Private m_bSaveToDWG As Boolean
    Private m_bSaveToDXF As Boolean
    Private m_bSaveToeDrawings As Boolean
    Private m_bSaveToIGES As Boolean
    Private m_bSaveToJPG As Boolean
    Private m_bSaveToPDF As Boolean
    Private m_bSaveToSTEP As Boolean
    Private m_bSaveToSTL As Boolean
    Private m_bSaveToTIF As Boolean
    ''' <summary>
    ''' When True, exports go to the folder of each source drawing; when False, to
    ''' m_sExportedFileLocation for every row.
    ''' </summary>
    Private m_bUseInitialFileLocationExport As Boolean
    Private m_sExportedFileLocation As String
    ''' <summary>
    ''' When True, SetStatusAndPrint leaves the printer and paper size saved in the drawing as they
    ''' are; StartBatchExport sets them regardless.
    ''' </summary>
    Private m_bUseSizeSavedInDoc As Boolean
    Private m_bScaleToFit As Boolean

    ''' <summary>
    ''' Archive name for the combined zip, without the .zip extension; individual zipping overwrites
    ''' it with each archive's name, so after such a run it holds the last one.
    ''' </summary>
    Private m_sZipFileName As String
    Private m_bZipFilesIndividually As Boolean
    Private m_bUseInitialFileLocationZip As Boolean
    ''' <summary>
    ''' Folder prefix joined to archive names by plain concatenation, so it must already end with a
    ''' path separator.
    ''' </summary>
    Private m_sZipFileLocation As String

    ''' <summary>
    ''' ObjectDBX connection used only by StartBatch_Xref_RePath; kept between runs and rebuilt when
    ''' missing or when its visibility check no longer answers "No".
    ''' </summary>
    Private m_oDBX As clsObjectDBXLateBind

    ''' <summary>
    ''' Excel helper created with the instance and used by block renaming to read the old and new
    ''' name columns.
    ''' </summary>
    Private m_cExcel As New clsExcel

#End Region

#Region " Constructor "

    Sub New(ByRef oForm1 As Form1)
        ' Only the form is stored; dtFiles and the options must be set through the properties
        ' before a Start method runs, since every loop dereferences dtFiles.
        m_oForm1 = oForm1
    End Sub

#End Region

#Region " Main Properties "

    ''' <summary>
    ''' Table of drawings; it must hold a "Path and File Name" column, and SetUserDGV1_BatchResults
    ''' formats the first three grid columns generated from it.
    ''' </summary>
    Public Property dtFiles() As DataTable
        Get
            Return m_dtFiles
        End Get
        Set(ByVal Value As DataTable)
            m_dtFiles = Value
        End Set
    End Property

#End Region

#Region " Batch Plot Properties "

    ''' <summary>
    ''' Write-only: the printer name is read back only inside this class.
    ''' </summary>
    Public WriteOnly Property sPrinterName() As String
        Set(ByVal Value As String)
            m_sPrinterName = Value
        End Set
    End Property

    Public Property sPaperName() As String
        Get
            Return m_sPaperName
        End Get
        Set(ByVal Value As String)
            m_sPaperName = Value
        End Set
    End Property

    Public Property iPlotArea() As Integer
        Get
            Return m_iPlotArea
        End Get
        Set(ByVal Value As Integer)
            m_iPlotArea = Value
        End Set
    End Property

    Public Property iNumberCopies() As Short
        Get
            Return m_iNumberCopies
        End Get
        Set(ByVal Value As Short)
            m_iNumberCopies = Value
        End Set
    End Property

#End Region

#Region " Batch Export Properties "

    Public Property bExport() As Boolean
        Get
            Return m_bExport
        End Get
        Set(ByVal Value As Boolean)
            m_bExport = Value
        End Set
    End Property

    Public Property bUseInitialFileLocationExport() As Boolean
        Get
            Return m_bUseInitialFileLocationExport
        End Get
        Set(ByVal Value As Boolean)
            m_bUseInitialFileLocationExport = Value
        End Set
    End Property

    Public Property bUseSizeSavedInDoc() As Boolean
        Get
            Return m_bUseSizeSavedInDoc
        End Get
        Set(ByVal Value As Boolean)
            m_bUseSizeSavedInDoc = Value
        End Set
    End Property

    Public Property bScaleToFit() As Boolean
        Get
            Return m_bScaleToFit
        End Get
        Set(ByVal Value As Boolean)
            m_bScaleToFit = Value
        End Set
    End Property

    ''' <summary>
    ''' Target folder when bUseInitialFileLocationExport is False; unlike the per-drawing folder it
    ''' is used as given, without Path_FixTrailingSeparator.
    ''' </summary>
    Public Property sExportedFileLocation() As String
        Get
            Return m_sExportedFileLocation
        End Get
        Set(ByVal Value As String)
            m_sExportedFileLocation = Value
        End Set
    End Property

    Public Property sZipFileName() As String
        Get
            Return m_sZipFileName
        End Get
        Set(ByVal Value As String)
            m_sZipFileName = Value
        End Set
    End Property

    Public Property bZipFilesIndividually() As Boolean
        Get
            Return m_bZipFilesIndividually
        End Get
        Set(ByVal Value As Boolean)
            m_bZipFilesIndividually = Value
        End Set
    End Property

    Public Property sZipFileLocation() As String
        Get
            Return m_sZipFileLocation
        End Get
        Set(ByVal Value As String)
            m_sZipFileLocation = Value
        End Set
    End Property

#End Region

#Region " Main Start Batch "

    ''' <summary>
    ''' Prints every row in order and returns True once the loop ends, a stopped run included;
    ''' per-row outcomes live only in Status. Rows ending in .PLT go straight to the printer, while
    ''' other rows are opened or selected by tab, plotted per the checked sheet option, and closed
    ''' again when this method opened them. dtFiles must already hold "Status" and "Date" columns,
    ''' since this method does not add them and reads Status to decide whether to go on.
    ''' </summary>
    Public Function StartBatchPrint() As Boolean

        ' Clears spliced spool files left from an earlier run before this run splices new ones.
        clsPrint.DeleteSplicedFiles()

        ' Lets the form repaint before the grid is rebound.
        System.Windows.Forms.Application.DoEvents()

        SetUserDGV1_BatchResults(m_oForm1.UserDGV1_BatchResults.DataGridView1) ' 1. Must set the properties of the Datagrid before anything else.

        For i = 0 To dtFiles.Rows.Count - 1

            ' The caption is read once per row, so the run stops before the next row once it reads
            ' "Exit"; the DoEvents calls in the loop let the form handle clicks meanwhile.
            If m_oForm1.btnExit.Text = "Exit" Then Exit For

            ' Scrolls so the current row stays in view: with 10 rows visible, rows 0 to 9 keep the
            ' grid at index 0, and row 12 scrolls to 1 + 12 - 10 = 3, leaving row 12 as the last
            ' visible row.
            m_oForm1.UserDGV1_BatchResults.DataGridView1.FirstDisplayedScrollingRowIndex = IIf(i - m_oForm1.UserDGV1_BatchResults.DataGridView1.DisplayedRowCount(False) < 0, 0, 1 + i - m_oForm1.UserDGV1_BatchResults.DataGridView1.DisplayedRowCount(False))

            ' .PLT files are already plot output, so they skip opening and layout handling;
            ' ToUpper makes the extension test ignore case, so ".plt" matches too.
            If Path.GetExtension(dtFiles.Rows(i).Item("Path and File Name").ToString).ToUpper = ".PLT" Then

                ' Only the send result decides the status; the date is still stamped at the end of
                ' the row.
                If SendToPloter(m_sPrinterName, dtFiles.Rows(i).Item("Path and File Name").ToString) Then
                    dtFiles.Rows(i).Item("Status") = "Printed OK."
                    System.Windows.Forms.Application.DoEvents()
                Else
                    dtFiles.Rows(i).Item("Status") = "Printing failed."
                    System.Windows.Forms.Application.DoEvents()
                End If

            Else

                ' Any tab other than these two means the rows are files on disk that this loop
                ' opens and later closes; on "Active Drawing" nothing is opened and the current
                ' document is used.
                If m_oForm1.tabFileSelection.SelectedTab.Text <> "Active Drawing" And m_oForm1.tabFileSelection.SelectedTab.Text <> "All Open Drawings" Then
                    '
                    ' Open the doc:
                    '
                    If IO.File.Exists(dtFiles.Rows(i).Item("Path and File Name").ToString) Then
                        ' Status is written before the open so the grid shows progress while
                        ' OpenDWG runs.
                        dtFiles.Rows(i).Item("Status") = "Opening..."
                        System.Windows.Forms.Application.DoEvents()
                        If Not OpenDWG(dtFiles.Rows(i).Item("Path and File Name").ToString, False) Then
                            dtFiles.Rows(i).Item("Status") = "Cannot open file."
                        End If
                    Else
                        dtFiles.Rows(i).Item("Status") = "File not found."
                    End If
                ElseIf m_oForm1.tabFileSelection.SelectedTab.Text = "All Open Drawings" Then
                    ' On "All Open Drawings" the row's path selects an already open document
                    ' instead of opening one.
                    SetMyDocumentAndActiveLayout = dtFiles.Rows(i).Item("Path and File Name").ToString
                End If

                ' Only the two failure texts stop the row. On the two open-drawing tabs no open is
                ' tried, so the row goes ahead unless its Status already held one of these texts.
                If CStr(dtFiles.Rows(i).Item("Status")) <> "File not found." AndAlso CStr(dtFiles.Rows(i).Item("Status")) <> "Cannot open file." Then

                    dtFiles.Rows(i).Item("Status") = "Settings..."
                    System.Windows.Forms.Application.DoEvents()

                    ' Walks the sheet option controls; the first checked radio button with a known
                    ' name acts, and Exit For leaves this control loop, so no later button is
                    ' looked at.
                    For Each cNtrl As Control In m_cntrPrintSheetOptions
                        If cNtrl.GetType Is GetType(System.Windows.Forms.RadioButton) Then
                            Dim radOption As System.Windows.Forms.RadioButton = CType(cNtrl, System.Windows.Forms.RadioButton)
                            If radOption.Checked = True Then
                                Select Case cNtrl.Name
                                    Case "Option21"
                                        ' Option21 plots the document's current layout as it is.
                                        SetOrAddActiveDoc() : SetStatusAndPrint(dtFiles.Rows(i), m_oForm1)
                                        Exit For
                                    Case "Option22"
                                        ' Option22 switches to model space, then plots.
                                        SetOrAddActiveDoc() : SetActiveSpace(AcActiveSpace.acModelSpace) : SetStatusAndPrint(dtFiles.Rows(i), m_oForm1)
                                        Exit For
                                    Case "Option23"
                                        ' Option23 switches to paper space, then plots.
                                        SetOrAddActiveDoc() : SetActiveSpace(AcActiveSpace.acPaperSpace) : SetStatusAndPrint(dtFiles.Rows(i), m_oForm1)
                                        Exit For
                                    Case "Option24" ' print all but "Model"
                                        ' Option24 plots each layout whose name is not Model,
                                        ' compared without case. Each layout gets its own
                                        ' SetStatusAndPrint, so the row's Status ends as the
                                        ' result of the last layout; with Model, Layout1 and
                                        ' Layout2, two plots are made.
                                        SetOrAddActiveDoc() : SetActiveSpace(AcActiveSpace.acPaperSpace)
                                        Dim sLayoutName As String
                                        For Each sLayoutName In GetLayoutNames()
                                            If sLayoutName.ToUpper <> "MODEL" Then SetActiveLayoutByName(sLayoutName, 5, 300) : SetStatusAndPrint(dtFiles.Rows(i), m_oForm1)
                                        Next
                                        Exit For
                                    Case "Option25"
                                        ' Option25 plots every layout name returned, Model
                                        ' included, one plot per layout.
                                        SetOrAddActiveDoc()
                                        Dim sLayoutName As String
                                        For Each sLayoutName In GetLayoutNames()
                                            SetActiveLayoutByName(sLayoutName, 5, 300) : SetStatusAndPrint(dtFiles.Rows(i), m_oForm1)
                                        Next
                                        Exit For
                                End Select
                            End If
                        End If
                    Next


                    ' Closed only on the file tabs, where this loop opened it; drawings on the
                    ' other two tabs stay open. The first argument is False here, while purge and
                    ' audit pass True.
                    If m_oForm1.tabFileSelection.SelectedTab.Text <> "Active Drawing" And m_oForm1.tabFileSelection.SelectedTab.Text <> "All Open Drawings" Then
                        CloseActiveDocument(False, dtFiles.Rows(i).Item("Path and File Name").ToString, 10, 300)
                    End If
                End If

            End If

            ' Writes the "Date" column: DataRow lookup by name falls back to a case-insensitive
            ' match, so "date" reaches it. Every row visited gets a time, failed ones included.
            dtFiles.Rows(i).Item("date") = Now()

        Next i

        ' With the spooler, each plot was written to a spool file and spliced during the loop. The
        ' spooled output is sent to the printer once, after all files. When the printer does not
        ' take it, the drawings spooled (not the .PLT files sent on their own) read failed.
        If m_oForm1.chkUse_Spooler.Checked = True AndAlso Not clsPrint.Spooling(m_sPrinterName) Then
            For Each dr As DataRow In dtFiles.Rows
                If CStr(dr.Item("Status")) = "Printed OK." AndAlso Path.GetExtension(dr.Item("Path and File Name").ToString).ToUpper <> ".PLT" Then dr.Item("Status") = "Printing failed."
            Next
        End If

        Return True

    End Function

    ''' <summary>
    ''' Sends a ready .PLT file to the named printer. Returns False when the file does not exist,
    ''' when the printer does not take it, or when any step throws; the exception is only
    ''' formatted, not rethrown.
    ''' </summary>
    Private Function SendToPloter(ByVal sPrinterName As String, ByRef sFileFullName As String) As Boolean

        Try

            ' The dialog is never shown; it only carries a PrinterSettings object.
            Dim oPrintDialog1 As New System.Windows.Forms.PrintDialog

            If System.IO.File.Exists(sFileFullName) Then

                '
                ' Configure the PrintDialog with the printer to be used
                '
                oPrintDialog1.PrinterSettings = New System.Drawing.Printing.PrinterSettings
                ' PrinterName accepts any text, and the value read back in the send call is the
                ' one set here.
                oPrintDialog1.PrinterSettings.PrinterName = sPrinterName

                '
                ' Send the PLT file to the printer
                '
                Return clsPrint.SendFileToPrinter(oPrintDialog1.PrinterSettings.PrinterName, sFileFullName, CInt(iNumberCopies))
            Else
                Return False
            End If

        Catch ex As Exception
            clsError.FormatErrorText(ex, "")
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Same per-row flow as StartBatchPrint but without the .PLT branch, so every row, .PLT files
    ''' included, goes through opening and layout plotting. After a spool the printer does not take,
    ''' every row reading "Printed OK." is set to "Printing failed.", with no extension test.
    ''' </summary>
    Public Function StartBatchPrintOLD2() As Boolean

        clsPrint.DeleteSplicedFiles()

        System.Windows.Forms.Application.DoEvents()

        SetUserDGV1_BatchResults(m_oForm1.UserDGV1_BatchResults.DataGridView1) ' 1. Must set the properties of the Datagrid before anything else.

        ' Rows go in table order with the same exit check and scroll step as StartBatchPrint.
        For i = 0 To dtFiles.Rows.Count - 1

            If m_oForm1.btnExit.Text = "Exit" Then Exit For

            m_oForm1.UserDGV1_BatchResults.DataGridView1.FirstDisplayedScrollingRowIndex = IIf(i - m_oForm1.UserDGV1_BatchResults.DataGridView1.DisplayedRowCount(False) < 0, 0, 1 + i - m_oForm1.UserDGV1_BatchResults.DataGridView1.DisplayedRowCount(False))

            If m_oForm1.tabFileSelection.SelectedTab.Text <> "Active Drawing" And m_oForm1.tabFileSelection.SelectedTab.Text <> "All Open Drawings" Then
                '
                ' Open the doc:
                '
                If IO.File.Exists(dtFiles.Rows(i).Item("Path and File Name").ToString) Then
                    dtFiles.Rows(i).Item("Status") = "Opening..."
                    System.Windows.Forms.Application.DoEvents()
                    If Not OpenDWG(dtFiles.Rows(i).Item("Path and File Name").ToString, False) Then
                        dtFiles.Rows(i).Item("Status") = "Cannot open file."
                    End If
                Else
                    dtFiles.Rows(i).Item("Status") = "File not found."
                End If
            ElseIf m_oForm1.tabFileSelection.SelectedTab.Text = "All Open Drawings" Then
                SetMyDocumentAndActiveLayout = dtFiles.Rows(i).Item("Path and File Name").ToString
            End If

            ' On a file tab a failed or missing open skips the plot and the close; the date is
            ' still stamped below.
            If CStr(dtFiles.Rows(i).Item("Status")) <> "File not found." AndAlso CStr(dtFiles.Rows(i).Item("Status")) <> "Cannot open file." Then

                dtFiles.Rows(i).Item("Status") = "Settings..."
                System.Windows.Forms.Application.DoEvents()

                For Each cNtrl As Control In m_cntrPrintSheetOptions
                    If cNtrl.GetType Is GetType(System.Windows.Forms.RadioButton) Then
                        Dim radOption As System.Windows.Forms.RadioButton = CType(cNtrl, System.Windows.Forms.RadioButton)
                        If radOption.Checked = True Then
                            Select Case cNtrl.Name
                                Case "Option21"
                                    SetOrAddActiveDoc() : SetStatusAndPrint(dtFiles.Rows(i), m_oForm1)
                                    Exit For
                                Case "Option22"
                                    SetOrAddActiveDoc() : SetActiveSpace(AcActiveSpace.acModelSpace) : SetStatusAndPrint(dtFiles.Rows(i), m_oForm1)
                                    Exit For
                                Case "Option23"
                                    SetOrAddActiveDoc() : SetActiveSpace(AcActiveSpace.acPaperSpace) : SetStatusAndPrint(dtFiles.Rows(i), m_oForm1)
                                    Exit For
                                Case "Option24" ' print all but "Model"
                                    SetOrAddActiveDoc() : SetActiveSpace(AcActiveSpace.acPaperSpace)
                                    Dim sLayoutName As String
                                    For Each sLayoutName In GetLayoutNames()
                                        If sLayoutName.ToUpper <> "MODEL" Then SetActiveLayoutByName(sLayoutName, 5, 300) : SetStatusAndPrint(dtFiles.Rows(i), m_oForm1)
                                    Next
                                    Exit For
                                Case "Option25"
                                    SetOrAddActiveDoc()
                                    Dim sLayoutName As String
                                    For Each sLayoutName In GetLayoutNames()
                                        SetActiveLayoutByName(sLayoutName, 5, 300) : SetStatusAndPrint(dtFiles.Rows(i), m_oForm1)
                                    Next
                                    Exit For
                            End Select
                        End If
                    End If
                Next


                If m_oForm1.tabFileSelection.SelectedTab.Text <> "Active Drawing" And m_oForm1.tabFileSelection.SelectedTab.Text <> "All Open Drawings" Then
                    CloseActiveDocument(False, dtFiles.Rows(i).Item("Path and File Name").ToString, 10, 300)
                End If
            End If

            dtFiles.Rows(i).Item("date") = Now()

        Next i

        If m_oForm1.chkUse_Spooler.Checked = True AndAlso Not clsPrint.Spooling(m_sPrinterName) Then
            For Each dr As DataRow In dtFiles.Rows
                If CStr(dr.Item("Status")) = "Printed OK." Then dr.Item("Status") = "Printing failed."
            Next
        End If

        Return True

    End Function

#End Region

#Region " Batch Print "

    Private Sub SetStatusAndPrintOLD(ByVal drFile As DataRow, ByRef oForm1 As Form1)

    End Sub

    ''' <summary>
    ''' Applies the form's page settings to the current layout of the current document and plots it,
    ''' writing the outcome to drFile. Steps run in a fixed order: orientation, printer and paper,
    ''' plot style tables, area, scale, centering, origin, then the plot. Any exception in these
    ''' steps, such as non-numeric offset text at CDbl, ends the call with the exception text as the
    ''' row status and nothing plotted.
    ''' </summary>
    Private Sub SetStatusAndPrint(ByVal drFile As DataRow, ByRef oForm1 As Form1)


        ' Stays False unless a plot call returns True; with the spooler and zero copies the loop
        ' never runs and the row reads failed.
        Dim bRet As Boolean

        Try

            drFile.Item("Status") = "Printing..."
            System.Windows.Forms.Application.DoEvents()

            Dim answ As String

            ' Orientation is chosen before the printer and paper are set.
            SelectOrientation(oForm1)

            ' An empty answer means the plotter was set. Any other text is shown as the row status
            ' and the paper size step is skipped, but the method still goes on to plot. With
            ' bUseSizeSavedInDoc the printer and paper size saved in the drawing stay as they are.
            If bUseSizeSavedInDoc = False Then ' To set page size, you must set printer, and paper size.
                answ = Set_PlotterName(m_sPrinterName, 5, 300)
                If answ = "" Then
                    Try
                        ' Runs only when Set_PlotterName returned empty text; a failure here is
                        ' logged and written to Status, and plotting still goes on.
                        PaperSize(5, 300) = m_sPaperName
                    Catch ex As Exception
                        drFile.Item("Status") = ex.ToString
                        clsLogToFile.WriteToErrorLog(clsLogToFile.Title.Exception, ex.ToString, "")
                        LogDataNet.Logger.Info(Me.ToString, "", 0)
                    End Try
                Else
                    ' This text, like the paper size exception, is replaced by the final status
                    ' once the plot call returns.
                    drFile.Item("Status") = answ
                End If
            End If

            ' Both table names come from the form's lists; a non-empty answer is shown as a
            ' notification and does not stop the plot.
            answ = SetPlotStyleTable(m_oForm1.lstCTB_PlotStyleTable.Text, m_oForm1.lstSTB_PlotStyleTable.Text)
            If answ <> "" Then
                With New Growl_Notification.clsGrowl_Notification
                    .ShowMessageBox(Growl_Notification.typeOfNotification_enum.Information, answ, Nothing, False, Nothing, "")
                End With
            End If


            PlotArea = iPlotArea
            Set_PlotScale(0)

            ' When the plot area is acLimits or acLayout, centering is left as the layout had it.
            If Not iPlotArea = AcPlotType.acLimits AndAlso Not iPlotArea = AcPlotType.acLayout Then
                CenterPlot = m_oForm1.chkCenterPlot.Checked
            End If

            ' Offsets are applied here even when centering is on (export applies them only when it
            ' is off); CDbl throws on text that is not a number, which the outer Catch turns into
            ' the row status.
            PlotOrigin(CDbl(m_oForm1.txtPlotOffset_X.Text), CDbl(m_oForm1.txtPlotOffset_Y.Text))

            If m_oForm1.chkUse_Spooler.Checked = True Then
                ' Each copy is a separate plot to the spool path followed by a splice, so 3 copies
                ' give three plot-to-file calls and three splices; bRet keeps only the last copy's
                ' result.
                For i = 1 To iNumberCopies ' Send once for each copy you want.
                    bRet = PlotToFileActiveDoc(clsPrint.m_sSpoolPath, m_oForm1.chkExport_Include_layout_name.Checked, m_sPrinterName)
                    If m_oForm1.chkUse_Spooler.Checked = True Then clsPrint.SpliceFiles(m_sPrinterName)
                Next i
            Else
                ' This result is overwritten by the plot result on the next line, so only
                ' PlotActiveDoc decides the status.
                bRet = Set_NumberOfCopies(iNumberCopies)
                bRet = PlotActiveDoc()
            End If

            If bRet Then
                drFile.Item("Status") = "Printed OK."
                System.Windows.Forms.Application.DoEvents()
            Else
                drFile.Item("Status") = "Printing failed."
                System.Windows.Forms.Application.DoEvents()
            End If

            System.Windows.Forms.Application.DoEvents()

        Catch ex As Exception

            ' The full exception text, stack trace included, becomes the row status; the error is
            ' also written to the error log.
            drFile.Item("Status") = ex.ToString
            clsLogToFile.WriteToErrorLog(clsLogToFile.Title.Exception, ex.ToString, "")
            LogDataNet.Logger.Info(Me.ToString, "", 0)

        End Try


    End Sub

    ''' <summary>
    ''' Sets PlotRotation from the form: on auto, portrait when the current layout reports portrait
    ''' and landscape otherwise; on manual, 0 degrees gives portrait and 90 degrees landscape. When
    ''' neither manual button is checked, the rotation is left as it was.
    ''' </summary>
    Private Sub SelectOrientation(ByRef oForm1 As Form1)

        If oForm1.radAutoSelectOrientation.Checked = True Then
            If IsLayoutPortrait() = True Then
                PlotRotation = AcPlotRotation.acPlotPortrait
            Else
                PlotRotation = AcPlotRotation.acPlotLandscape
            End If
        Else
            If oForm1.rad0Degrees.Checked = True Then
                PlotRotation = AcPlotRotation.acPlotPortrait
            ElseIf oForm1.rad90Degrees.Checked = True Then
                PlotRotation = AcPlotRotation.acPlotLandscape
            End If
        End If

    End Sub

#End Region

#Region " Batch Export "

    ''' <summary>
    ''' Exports each row's drawing to a file, through Export for five device names and by plotting
    ''' to a file for any other, and writes "Exported OK." or an error to Status. Unlike printing,
    ''' it adds "Status" and "Date" when missing and resets every row to "Pending." first. It always
    ''' sets printer and paper size, whatever bUseSizeSavedInDoc says, and applies the plot origin
    ''' only when centering is unchecked. Returns True once the loop ends.
    ''' </summary>
    Public Function StartBatchExport() As Boolean

        Dim dr As DataRow
        Dim sDir As String

        If dtFiles.Columns.Contains("Status") = False Then
            dtFiles.Columns.Add("Status", GetType(System.String))
        End If

        ' Every row restarts as "Pending.", so failure texts from an earlier run do not make the
        ' checks below skip rows.
        For Each dr In dtFiles.Rows
            dr.Item("Status") = "Pending."
        Next

        If dtFiles.Columns.Contains("Date") = False Then
            dtFiles.Columns.Add("Date", GetType(System.DateTime))
        End If

        System.Windows.Forms.Application.DoEvents()

        SetUserDGV1_BatchResults(m_oForm1.UserDGV1_BatchResults.DataGridView1) ' 1. Must set the properties of the Datagrid before anything else.

        Dim sOverallErrorDescription As String

        ' These seven columns are added without a Contains test, and DataColumnCollection.Add
        ' throws DuplicateNameException when a name exists, so dtFiles must not already have them,
        ' for example from a block listing run on the same table.
        dtFiles.Columns.Add("Block definition name", GetType(System.String))
        dtFiles.Columns.Add("New block definition name", GetType(System.String))
        dtFiles.Columns.Add("Number of entities in block", GetType(System.String))
        dtFiles.Columns.Add("Is XRef", GetType(System.String))
        dtFiles.Columns.Add("Is Layout", GetType(System.String))
        dtFiles.Columns.Add("Units", GetType(System.String))
        dtFiles.Columns.Add("Explodable", GetType(System.String))

        Dim sFile As String
        sOverallErrorDescription = ""

        For i = 0 To dtFiles.Rows.Count - 1

            If m_oForm1.btnExit.Text = "Exit" Then Exit For

            m_oForm1.UserDGV1_BatchResults.DataGridView1.FirstDisplayedScrollingRowIndex = IIf(i - m_oForm1.UserDGV1_BatchResults.DataGridView1.DisplayedRowCount(False) < 0, 0, 1 + i - m_oForm1.UserDGV1_BatchResults.DataGridView1.DisplayedRowCount(False))

            If m_oForm1.tabFileSelection.SelectedTab.Text <> "Active Drawing" And m_oForm1.tabFileSelection.SelectedTab.Text <> "All Open Drawings" Then
                '
                ' Open the doc:
                '
                If IO.File.Exists(dtFiles.Rows(i).Item("Path and File Name").ToString) Then
                    dtFiles.Rows(i).Item("Status") = "Opening..."
                    System.Windows.Forms.Application.DoEvents()
                    If Not OpenDWG(dtFiles.Rows(i).Item("Path and File Name").ToString, False) Then
                        dtFiles.Rows(i).Item("Status") = "Cannot open file."
                    End If
                Else
                    dtFiles.Rows(i).Item("Status") = "File not found."
                End If
            ElseIf m_oForm1.tabFileSelection.SelectedTab.Text = "All Open Drawings" Then
                SetMyDocumentAndActiveLayout = dtFiles.Rows(i).Item("Path and File Name").ToString
            End If

            If CStr(dtFiles.Rows(i).Item("Status")) <> "File not found." AndAlso CStr(dtFiles.Rows(i).Item("Status")) <> "Cannot open file." Then

                dtFiles.Rows(i).Item("Status") = "Settings..."
                System.Windows.Forms.Application.DoEvents()


                If bUseInitialFileLocationExport Then ' Use Initial File Location
                    ' Per-drawing folder: the source file's directory passed through
                    ' Path_FixTrailingSeparator, so each export lands next to its source drawing.
                    sDir = clsUtil.Path_FixTrailingSeparator(Path.GetDirectoryName(dtFiles.Rows(i).Item("Path and File Name").ToString), "")
                Else
                    sDir = sExportedFileLocation
                End If


                '
                ' Set the Printer and Paper Size:
                '
                Set_PlotterName(m_sPrinterName, 5, 300)
                ' Unlike printing, the plotter and paper size results are not checked here, and an
                ' exception from the paper size is not caught and leaves this method.
                PaperSize(5, 300) = m_sPaperName

                '
                ' Set Orientation
                '
                SelectOrientation(m_oForm1)

                PlotArea = iPlotArea
                If Not iPlotArea = AcPlotType.acLimits AndAlso Not iPlotArea = AcPlotType.acLayout Then
                    CenterPlot = m_oForm1.chkCenterPlot.Checked
                End If

                ' With plot area acLimits and centering checked, neither centering nor the offsets
                ' are applied.
                If m_oForm1.chkCenterPlot.Checked = False Then
                    PlotOrigin(CDbl(m_oForm1.txtPlotOffset_X.Text), CDbl(m_oForm1.txtPlotOffset_Y.Text))
                End If

                Set_PlotScale(0)

                '
                ' Send the file to the command prompt:
                '
                dtFiles.Rows(i).Item("Status") = "Exporting..."
                System.Windows.Forms.Application.DoEvents()

                ' These five device names go through Export with sDir and the error description;
                ' any other name is plotted to a file in sDir, passing the form's
                ' include-layout-name option.
                If m_sPrinterName = "DWG To BMP" Or m_sPrinterName = "DWG To DXF" Or m_sPrinterName = "DWG To EPS" Or _
                   m_sPrinterName = "DWG To SAT" Or m_sPrinterName = "DWG To WMF" Then

                    If Export(sDir, m_sPrinterName, sOverallErrorDescription) Then
                        dtFiles.Rows(i).Item("Status") = "Exported OK."
                    Else
                        ' sOverallErrorDescription is set to empty only once, before the loop, and
                        ' its text after Export returns is appended to the status.
                        dtFiles.Rows(i).Item("Status") = "Error Exporting. " & sOverallErrorDescription
                    End If
                Else
                    If PlotToFileActiveDoc(sDir, m_oForm1.chkExport_Include_layout_name.Checked, m_sPrinterName) Then
                        dtFiles.Rows(i).Item("Status") = "Exported OK."
                    Else
                        dtFiles.Rows(i).Item("Status") = "Error Exporting."
                    End If
                End If

                System.Windows.Forms.Application.DoEvents()

                ' Closed only when opened from a file tab, with False as the first argument as in
                ' printing.
                If m_oForm1.tabFileSelection.SelectedTab.Text <> "Active Drawing" And m_oForm1.tabFileSelection.SelectedTab.Text <> "All Open Drawings" Then CloseActiveDocument(False, dtFiles.Rows(i).Item("Path and File Name").ToString, 10, 300)

            End If

            dtFiles.Rows(i).Item("date") = Now()

        Next i

        Return True

    End Function

#End Region

#Region " Batch Zip "

    ''' <summary>
    ''' Zips the listed files without opening them in AutoCAD, either one archive per file or one
    ''' archive for the whole list, and writes "Zipped OK." or the helper's returned text to Status.
    ''' An empty string from DoZip is taken as success. Archive paths join sZipFileLocation and a
    ''' name with no separator added, and Returns True once done.
    ''' </summary>
    Public Function StartBatchZip() As Boolean

        m_cIonicZip = New clsIonicZip

        Dim sRet As String = ""
        ' One-slot array reused as the file list: in individual mode slot 0 is refilled per row,
        ' and in combined mode it grows one slot per row.
        Dim sFiles(0) As String

        If dtFiles.Columns.Contains("Status") = False Then dtFiles.Columns.Add("Status", GetType(System.String))

        For Each dr As DataRow In dtFiles.Rows
            dr.Item("Status") = "Pending."
        Next

        If dtFiles.Columns.Contains("Date") = False Then dtFiles.Columns.Add("Date", GetType(System.DateTime))

        System.Windows.Forms.Application.DoEvents()

        SetUserDGV1_BatchResults(m_oForm1.UserDGV1_BatchResults.DataGridView1) ' 1. Must set the properties of the Datagrid before anything else.

        If bZipFilesIndividually Then
            '  Zip directly the original files
            For i = 0 To dtFiles.Rows.Count - 1

                If m_oForm1.btnExit.Text = "Exit" Then Exit For

                m_oForm1.UserDGV1_BatchResults.DataGridView1.FirstDisplayedScrollingRowIndex = IIf(i - m_oForm1.UserDGV1_BatchResults.DataGridView1.DisplayedRowCount(False) < 0, 0, 1 + i - m_oForm1.UserDGV1_BatchResults.DataGridView1.DisplayedRowCount(False))

                ' Providing the specific file directory
                Dim sZipFile As String = sExportedFileLocation & Path.GetFileNameWithoutExtension(dtFiles.Rows(i).Item("Path and File Name").ToString)

                dtFiles.Rows(i).Item("Status") = "Zipping..."
                System.Windows.Forms.Application.DoEvents()


                ' Zipping the current file and updating the log and the events
                sFiles(0) = dtFiles.Rows(i).Item("Path and File Name").ToString
                ' The archive takes the source file name with its extension changed:
                ' "C:\Dwg\A-101.dwg" gives "A-101.zip" in sZipFileLocation. Two sources with the
                ' same name in different folders give the same archive path.
                sZipFileName = Path.ChangeExtension(sFiles(0), "zip")
                sZipFileName = Path.GetFileName(sZipFileName)
                sRet = m_cIonicZip.DoZip(sFiles, sZipFileLocation & sZipFileName)


                If sRet = "" Then
                    dtFiles.Rows(i).Item("Status") = "Zipped OK."
                Else
                    dtFiles.Rows(i).Item("Status") = sRet
                End If


                System.Windows.Forms.Application.DoEvents()
                ' Individual mode stamps a date per row; combined mode sets none.
                dtFiles.Rows(i).Item("date") = Now()


            Next i
        Else
            ' Zip in one file all the batch list
            For i = 0 To dtFiles.Rows.Count - 1
                ' Each row fills the spare last slot and then adds a new empty one, so three rows
                ' leave slots 0 to 2 filled and slot 3 empty.
                sFiles(UBound(sFiles)) = dtFiles.Rows(i).Item("Path and File Name").ToString
                ReDim Preserve sFiles(UBound(sFiles) + 1)
                ' Combined mode has no per-row exit check or scroll step; all rows are marked
                ' before the single zip call.
                dtFiles.Rows(i).Item("Status") = "Zipping..."
            Next i

            ' Drops the trailing empty slot, so UBound 3 becomes 2 for three rows; with no rows
            ' the upper bound becomes -1, a zero-length list.
            ReDim Preserve sFiles(UBound(sFiles) - 1)

            ' One archive named sZipFileName plus ".zip" receives every file, and its single
            ' result is copied to all rows, so one failure marks every row.
            sRet = m_cIonicZip.DoZip(sFiles, sZipFileLocation & sZipFileName & ".zip")

            If sRet = "" Then
                For i = 0 To dtFiles.Rows.Count - 1
                    dtFiles.Rows(i).Item("Status") = "Zipped OK."
                Next i
            Else
                ' affix the error to all files
                For i = 0 To dtFiles.Rows.Count - 1
                    dtFiles.Rows(i).Item("Status") = sRet
                Next i
            End If
        End If


        Return True

    End Function

#End Region

#Region " Batch  - System Variables "

    ''' <summary>
    ''' Reads, for each drawing, the variables listed in an XML file and adds result rows to a
    ''' separate table shown in the grid, while dtFiles rows only track per-file status. The path is
    ''' given without extension, since ".xml" is appended. Returns True once the loop ends.
    ''' </summary>
    Public Function StartBatch_System_Variables(ByVal sSystem_Variables_xml_Path As String) As Boolean

        Dim dtVars As New DataTable
        Dim dsData As New DataSet
        dsData.ReadXml(sSystem_Variables_xml_Path & ".xml")
        ' DataTableCollection returns Nothing for a missing name, so dtVars is Nothing when the
        ' XML has no "Data" table.
        dtVars = dsData.Tables("Data")

        If dtFiles.Columns.Contains("Status") = False Then dtFiles.Columns.Add("Status", GetType(System.String))
        For Each dr As DataRow In dtFiles.Rows
            dr.Item("Status") = "Pending."
        Next

        If dtFiles.Columns.Contains("Date") = False Then dtFiles.Columns.Add("Date", GetType(System.DateTime))
        ' These columns are added only when missing, so repeated runs on the same table are
        ' allowed here, unlike the listing jobs.
        If dtFiles.Columns.Contains("Variable Name") = False Then dtFiles.Columns.Add("Variable Name", GetType(System.String))
        If dtFiles.Columns.Contains("Value 1") = False Then dtFiles.Columns.Add("Value 1", GetType(System.String))
        If dtFiles.Columns.Contains("Value 2") = False Then dtFiles.Columns.Add("Value 2", GetType(System.String))
        If dtFiles.Columns.Contains("Value 3") = False Then dtFiles.Columns.Add("Value 3", GetType(System.String))


        ' Clone copies the columns but no rows, so the results start empty with dtFiles' layout,
        ' including the columns just added.
        Dim dtBatchResults As DataTable = dtFiles.Clone


        System.Windows.Forms.Application.DoEvents()

        SetUserDGV1_BatchResults(m_oForm1.UserDGV1_BatchResults.DataGridView1) ' 1. Must set the properties of the Datagrid before anything else.

        ' Rebinding after SetUserDGV1_BatchResults makes the grid show dtBatchResults; dtFiles
        ' status changes from here on do not appear in the grid.
        m_oForm1.UserDGV1_BatchResults.DataGridView1.DataSource = dtBatchResults

        For i = 0 To dtFiles.Rows.Count - 1

            If m_oForm1.btnExit.Text = "Exit" Then Exit For

            If m_oForm1.tabFileSelection.SelectedTab.Text <> "Active Drawing" And m_oForm1.tabFileSelection.SelectedTab.Text <> "All Open Drawings" Then
                '
                ' Open the doc:
                '
                If IO.File.Exists(dtFiles.Rows(i).Item("Path and File Name").ToString) Then
                    dtFiles.Rows(i).Item("Status") = "Opening..."
                    System.Windows.Forms.Application.DoEvents()
                    If Not OpenDWG(dtFiles.Rows(i).Item("Path and File Name").ToString, False) Then
                        dtFiles.Rows(i).Item("Status") = "Cannot open file."
                        ' A failed open is also recorded in the results table so the grid shows
                        ' it; a missing file gets no results row.
                        Dim dr As DataRow = dtBatchResults.Rows.Add
                        dr.Item("Path and File Name") = dtFiles.Rows(i).Item("Path and File Name").ToString
                        dr.Item("Status") = "Cannot open file."
                        dr.Item("Date") = Now()
                    End If
                Else
                    dtFiles.Rows(i).Item("Status") = "File not found."
                End If
            ElseIf m_oForm1.tabFileSelection.SelectedTab.Text = "All Open Drawings" Then
                SetMyDocumentAndActiveLayout = dtFiles.Rows(i).Item("Path and File Name").ToString
            End If

            If CStr(dtFiles.Rows(i).Item("Status")) <> "File not found." AndAlso CStr(dtFiles.Rows(i).Item("Status")) <> "Cannot open file." Then
                dtFiles.Rows(i).Item("Status") = "Reading..."
                System.Windows.Forms.Application.DoEvents()

                ' Get_All_Variables receives the path, the variable list and the results table;
                ' only its Boolean result sets the row's status.
                If Get_All_Variables(dtFiles.Rows(i).Item("Path and File Name").ToString, dtVars, dtBatchResults) Then
                    dtFiles.Rows(i).Item("Status") = "Read OK."
                Else
                    dtFiles.Rows(i).Item("Status") = "Error!"
                End If

                System.Windows.Forms.Application.DoEvents()

            End If

            System.Windows.Forms.Application.DoEvents()

        Next i


        ' After all rows, every column is sized to its cell contents.
        For ii = 0 To m_oForm1.UserDGV1_BatchResults.DataGridView1.Columns.Count - 1
            m_oForm1.UserDGV1_BatchResults.DataGridView1.Columns(ii).AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        Next

        Return True

    End Function

#End Region

#Region " Batch  - Purge and Audit "

    ''' <summary>
    ''' Runs up to three steps on each drawing: purge, audit with fixing, and purge again, each
    ''' enabled by its check box. A step runs only while every earlier enabled step returned empty
    ''' text, so the first error stops the rest and the row reads "Error!". Drawings opened from
    ''' file tabs are closed with True as the first argument, and any text the close returns
    ''' replaces the status.
    ''' </summary>
    Public Function StartBatch_Purge_And_Audit() As Boolean

        Dim sOverallErrorDescription As String


        sOverallErrorDescription = ""

        If dtFiles.Columns.Contains("Status") = False Then dtFiles.Columns.Add("Status", GetType(System.String))
        For Each dr As DataRow In dtFiles.Rows
            dr.Item("Status") = "Pending."
        Next

        If dtFiles.Columns.Contains("Date") = False Then dtFiles.Columns.Add("Date", GetType(System.DateTime))

        System.Windows.Forms.Application.DoEvents()

        SetUserDGV1_BatchResults(m_oForm1.UserDGV1_BatchResults.DataGridView1) ' 1. Must set the properties of the Datagrid before anything else.


        For i = 0 To dtFiles.Rows.Count - 1

            If m_oForm1.btnExit.Text = "Exit" Then Exit For

            m_oForm1.UserDGV1_BatchResults.DataGridView1.FirstDisplayedScrollingRowIndex = IIf(i - m_oForm1.UserDGV1_BatchResults.DataGridView1.DisplayedRowCount(False) < 0, 0, 1 + i - m_oForm1.UserDGV1_BatchResults.DataGridView1.DisplayedRowCount(False))

            If m_oForm1.tabFileSelection.SelectedTab.Text <> "Active Drawing" And m_oForm1.tabFileSelection.SelectedTab.Text <> "All Open Drawings" Then
                '
                ' Open the doc:
                '
                If IO.File.Exists(dtFiles.Rows(i).Item("Path and File Name").ToString) Then
                    dtFiles.Rows(i).Item("Status") = "Opening..."
                    System.Windows.Forms.Application.DoEvents()
                    If Not OpenDWG(dtFiles.Rows(i).Item("Path and File Name").ToString, False) Then
                        dtFiles.Rows(i).Item("Status") = "Cannot open file."
                        ' A failed open gets its time here; a missing file gets no date from this
                        ' method.
                        dtFiles.Rows(i).Item("Date") = Now()
                    End If
                Else
                    dtFiles.Rows(i).Item("Status") = "File not found."
                End If
            ElseIf m_oForm1.tabFileSelection.SelectedTab.Text = "All Open Drawings" Then
                SetMyDocumentAndActiveLayout = dtFiles.Rows(i).Item("Path and File Name").ToString
            End If

            If CStr(dtFiles.Rows(i).Item("Status")) <> "File not found." AndAlso CStr(dtFiles.Rows(i).Item("Status")) <> "Cannot open file." Then
                dtFiles.Rows(i).Item("Status") = "Processing..."
                System.Windows.Forms.Application.DoEvents()

                '
                ' Purge
                '
                sOverallErrorDescription = ""
                ' The description is cleared just above for each row, so a previous drawing's
                ' error does not skip this one's steps; with purge unchecked it stays empty and
                ' the audit may still run.
                If m_oForm1.chkPurgeAll.Checked Then sOverallErrorDescription = PurgeAll()

                '
                ' Audit
                '
                If sOverallErrorDescription = "" AndAlso m_oForm1.chkAuditAndFixErrors.Checked Then sOverallErrorDescription = AuditInfo(True)

                '
                ' Purge Again
                '
                If sOverallErrorDescription = "" AndAlso m_oForm1.chkPurgeAllAgain.Checked Then sOverallErrorDescription = PurgeAll()

                ' Empty text after all enabled steps, including when no box is checked, counts as
                ' success.
                If sOverallErrorDescription = "" Then
                    dtFiles.Rows(i).Item("Status") = "Processed OK."
                Else
                    dtFiles.Rows(i).Item("Status") = "Error!"
                End If

                '
                ' Close active document
                '
                If m_oForm1.tabFileSelection.SelectedTab.Text <> "Active Drawing" And m_oForm1.tabFileSelection.SelectedTab.Text <> "All Open Drawings" Then
                    Dim sRet As String = CloseActiveDocument(True, dtFiles.Rows(i).Item("Path and File Name").ToString, 10, 300)
                    If sRet <> "" Then dtFiles.Rows(i).Item("Status") = sRet
                End If

                dtFiles.Rows(i).Item("Date") = Now()

                System.Windows.Forms.Application.DoEvents()
            End If

            System.Windows.Forms.Application.DoEvents()

        Next i


        For ii = 0 To m_oForm1.UserDGV1_BatchResults.DataGridView1.Columns.Count - 1
            m_oForm1.UserDGV1_BatchResults.DataGridView1.Columns(ii).AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        Next

        Return True

    End Function

#End Region

#Region " Batch  - List Block definitions "

    ''' <summary>
    ''' Lists the block definitions of each drawing into a separate results table shown in the grid.
    ''' Seven columns, plus eleven for entities inside blocks when that option is checked, are added
    ''' without a Contains test, so dtFiles must not already hold them. The check boxes themselves,
    ''' not their Checked values, are passed to List_Block_Definitions.
    ''' </summary>
    Public Function StartBatch_List_Block_Definitions() As Boolean

        If dtFiles.Columns.Contains("Status") = False Then dtFiles.Columns.Add("Status", GetType(System.String))
        For Each dr As DataRow In dtFiles.Rows
            dr.Item("Status") = "Pending."
        Next

        If dtFiles.Columns.Contains("Date") = False Then dtFiles.Columns.Add("Date", GetType(System.DateTime))

        dtFiles.Columns.Add("Block definition name", GetType(System.String))
        dtFiles.Columns.Add("New block definition name", GetType(System.String))
        dtFiles.Columns.Add("Number of entities in block", GetType(System.String))
        dtFiles.Columns.Add("Is XRef", GetType(System.String))
        dtFiles.Columns.Add("Is Layout", GetType(System.String))
        dtFiles.Columns.Add("Units", GetType(System.String))
        dtFiles.Columns.Add("Explodable", GetType(System.String))
        If m_oForm1.chkListBlockDefinitions_ListEntitiesPropertiesInsideBlocks.Checked Then
            dtFiles.Columns.Add("Nested block name", GetType(System.String))
            dtFiles.Columns.Add("Object name", GetType(System.String))
            dtFiles.Columns.Add("Color", GetType(System.String))
            dtFiles.Columns.Add("Layer", GetType(System.String))
            dtFiles.Columns.Add("Line type", GetType(System.String))
            dtFiles.Columns.Add("Linetype scale", GetType(System.String))
            dtFiles.Columns.Add("Line weight", GetType(System.String))
            dtFiles.Columns.Add("Plot style name", GetType(System.String))
            dtFiles.Columns.Add("Hidden", GetType(System.String))
            dtFiles.Columns.Add("Insert units", GetType(System.String))
            dtFiles.Columns.Add("Insert units factor", GetType(System.String))
        End If

        Dim dtBatchResults As DataTable = dtFiles.Clone

        System.Windows.Forms.Application.DoEvents()

        SetUserDGV1_BatchResults(m_oForm1.UserDGV1_BatchResults.DataGridView1) ' 1. Must set the properties of the Datagrid before anything else.

        m_oForm1.UserDGV1_BatchResults.DataGridView1.DataSource = dtBatchResults

        For i = 0 To dtFiles.Rows.Count - 1

            If m_oForm1.btnExit.Text = "Exit" Then Exit For

            If m_oForm1.tabFileSelection.SelectedTab.Text <> "Active Drawing" And m_oForm1.tabFileSelection.SelectedTab.Text <> "All Open Drawings" Then
                '
                ' Open the doc:
                '
                If IO.File.Exists(dtFiles.Rows(i).Item("Path and File Name").ToString) Then
                    dtFiles.Rows(i).Item("Status") = "Opening..."
                    System.Windows.Forms.Application.DoEvents()
                    If Not OpenDWG(dtFiles.Rows(i).Item("Path and File Name").ToString, False) Then
                        dtFiles.Rows(i).Item("Status") = "Cannot open file."
                        Dim dr As DataRow = dtBatchResults.Rows.Add
                        dr.Item("Path and File Name") = dtFiles.Rows(i).Item("Path and File Name").ToString
                        dr.Item("Status") = "Cannot open file."
                        dr.Item("Date") = Now()
                    End If
                Else
                    dtFiles.Rows(i).Item("Status") = "File not found."
                End If
            ElseIf m_oForm1.tabFileSelection.SelectedTab.Text = "All Open Drawings" Then
                SetMyDocumentAndActiveLayout = dtFiles.Rows(i).Item("Path and File Name").ToString
            End If

            ' A row goes on only while its status is "Pending." (a tab where no open happened) or
            ' "Opening..." (opened without error); any other text skips it.
            If CStr(dtFiles.Rows(i).Item("Status")) = "Pending." Or CStr(dtFiles.Rows(i).Item("Status")) = "Opening..." Then
                dtFiles.Rows(i).Item("Status") = "Reading..."
                System.Windows.Forms.Application.DoEvents()

                ' An empty return counts as success; any other text gives "Error!".
                Dim sRet As String = List_Block_Definitions(dtBatchResults, m_oForm1.chkListBlockDefinitions_IncludeXref, m_oForm1.chkListBlockDefinitions_ListEntitiesPropertiesInsideBlocks, m_oForm1.chkListBlockDefinitions_DetectEmptyBlockDefinition)

                If sRet = "" Then
                    dtFiles.Rows(i).Item("Status") = "Read OK."
                Else
                    dtFiles.Rows(i).Item("Status") = "Error!"
                End If
                dtFiles.Rows(i).Item("Date") = Now()

            End If

            dtFiles.Rows(i).Item("date") = Now()
            System.Windows.Forms.Application.DoEvents()


        Next i


        For ii = 0 To m_oForm1.UserDGV1_BatchResults.DataGridView1.Columns.Count - 1
            m_oForm1.UserDGV1_BatchResults.DataGridView1.Columns(ii).AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        Next

        Return True

    End Function

#End Region

#Region " Batch  - Rename Block definitions "

    ''' <summary>
    ''' Renames block definitions in each drawing using two columns read from an Excel workbook, one
    ''' of old names and one of new names. The workbook name and sheet number come from text boxes
    ''' on the form. Returns False only when Excel cannot be reached, otherwise True once the loop
    ''' ends.
    ''' </summary>
    Public Function StartBatch_Rename_Block_Definitions() As Boolean

        If dtFiles.Columns.Contains("Status") = False Then dtFiles.Columns.Add("Status", GetType(System.String))
        For Each dr As DataRow In dtFiles.Rows
            dr.Item("Status") = "Pending."
        Next

        If dtFiles.Columns.Contains("Date") = False Then dtFiles.Columns.Add("Date", GetType(System.DateTime))

        dtFiles.Columns.Add("Old block definition name", GetType(System.String))
        dtFiles.Columns.Add("New block definition name", GetType(System.String))

        Dim dtBatchResults As DataTable = dtFiles.Clone

        System.Windows.Forms.Application.DoEvents()

        SetUserDGV1_BatchResults(m_oForm1.UserDGV1_BatchResults.DataGridView1) ' 1. Must set the properties of the Datagrid before anything else.

        m_oForm1.UserDGV1_BatchResults.DataGridView1.DataSource = dtBatchResults

        Dim dtOldKey As New DataTable
        Dim dtNewKey As New DataTable

        ' Checked after the columns are added and the grid is rebound, so a failed connection
        ' returns False with dtFiles already extended.
        If m_cExcel.ConnectToExcel(True, True, True, True) <> 1 Then
            MsgBox("Excel is not running! Open an Excel file and try again.")
            Return False
        End If

        m_cExcel.MyWorkBook = m_oForm1.txtRenameBlockDefinitions_ExcelFile.Text
        ' CShort throws on text that is not a whole number in Short range, and nothing here
        ' catches it.
        m_cExcel.MySheet = CShort(m_oForm1.txtRenameBlockDefinitions_Sheet.Text)
        m_cExcel.ReadColumn(m_oForm1.txtRenameBlockDefinitions_OldNameColumn.Text, dtOldKey, 0, 0)
        ' Old and new names are read into separate tables, which Rename_Block_Definitions receives
        ' side by side.
        m_cExcel.ReadColumn(m_oForm1.txtRenameBlockDefinitions_NewNameColumn.Text, dtNewKey, 0, 0)


        For i = 0 To dtFiles.Rows.Count - 1

            If m_oForm1.btnExit.Text = "Exit" Then Exit For

            If m_oForm1.tabFileSelection.SelectedTab.Text <> "Active Drawing" And m_oForm1.tabFileSelection.SelectedTab.Text <> "All Open Drawings" Then
                '
                ' Open the doc:
                '
                If IO.File.Exists(dtFiles.Rows(i).Item("Path and File Name").ToString) Then
                    dtFiles.Rows(i).Item("Status") = "Opening..."
                    System.Windows.Forms.Application.DoEvents()
                    If Not OpenDWG(dtFiles.Rows(i).Item("Path and File Name").ToString, False) Then
                        dtFiles.Rows(i).Item("Status") = "Cannot open file."
                    End If
                Else
                    dtFiles.Rows(i).Item("Status") = "File not found."
                End If
            ElseIf m_oForm1.tabFileSelection.SelectedTab.Text = "All Open Drawings" Then
                SetMyDocumentAndActiveLayout = dtFiles.Rows(i).Item("Path and File Name").ToString
            End If

            ' Same status filter as the block listing: only "Pending." or "Opening..." rows go on.
            If CStr(dtFiles.Rows(i).Item("Status")) = "Pending." Or CStr(dtFiles.Rows(i).Item("Status")) = "Opening..." Then
                dtFiles.Rows(i).Item("Status") = "Reading..."
                System.Windows.Forms.Application.DoEvents()

                ' Receives the results table, both name tables and the grid itself.
                Dim sRet As String = Rename_Block_Definitions(dtBatchResults, dtOldKey, dtNewKey, m_oForm1.UserDGV1_BatchResults.DataGridView1)

            End If

        Next i


        For ii = 0 To m_oForm1.UserDGV1_BatchResults.DataGridView1.Columns.Count - 1
            m_oForm1.UserDGV1_BatchResults.DataGridView1.Columns(ii).AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        Next

        Return True

    End Function

#End Region

#Region " Batch  - List Block References "

    ''' <summary>
    ''' Lists every block reference into dtBatchResults. dtFiles must not already have any of the
    ''' columns added below.
    ''' </summary>
    Public Function StartBatch_List_Block_References() As Boolean

        If dtFiles.Columns.Contains("Status") = False Then dtFiles.Columns.Add("Status", GetType(System.String))
        For Each dr As DataRow In dtFiles.Rows
            dr.Item("Status") = "Pending."
        Next

        If dtFiles.Columns.Contains("Date") = False Then dtFiles.Columns.Add("Date", GetType(System.DateTime))

        ' 34 result columns are added in a fixed order, which sets their order in the cloned
        ' results table and in the grid.
        dtFiles.Columns.Add("Block reference name", GetType(System.String))
        dtFiles.Columns.Add("Effective name", GetType(System.String))
        dtFiles.Columns.Add("Model or Paper Space", GetType(System.String))
        dtFiles.Columns.Add("Layer", GetType(System.String))
        dtFiles.Columns.Add("Line type", GetType(System.String))
        dtFiles.Columns.Add("Line type scale", GetType(System.String))
        dtFiles.Columns.Add("Line weight", GetType(System.String))
        dtFiles.Columns.Add("Object name", GetType(System.String))
        dtFiles.Columns.Add("Plot style name", GetType(System.String))
        dtFiles.Columns.Add("Visible", GetType(System.String))
        dtFiles.Columns.Add("Insert units", GetType(System.String))
        dtFiles.Columns.Add("Ins units factor", GetType(System.String))
        dtFiles.Columns.Add("Rotation", GetType(System.String))
        dtFiles.Columns.Add("X Effective scale factor", GetType(System.String))
        dtFiles.Columns.Add("X Scale factor", GetType(System.String))
        dtFiles.Columns.Add("Y Effective scale factor", GetType(System.String))
        dtFiles.Columns.Add("Y Scale factor", GetType(System.String))
        dtFiles.Columns.Add("Z Effective scale factor", GetType(System.String))
        dtFiles.Columns.Add("Z Scale factor", GetType(System.String))
        dtFiles.Columns.Add("Dynamic property name", GetType(System.String))
        dtFiles.Columns.Add("Dynamic property value", GetType(System.String))
        dtFiles.Columns.Add("Attribute tag", GetType(System.String))
        dtFiles.Columns.Add("Attribute text", GetType(System.String))
        dtFiles.Columns.Add("Constant attribute tag", GetType(System.String))
        dtFiles.Columns.Add("Constant attribute text", GetType(System.String))
        dtFiles.Columns.Add("X min WCS coordinate", GetType(System.String))
        dtFiles.Columns.Add("Y min WCS coordinate", GetType(System.String))
        dtFiles.Columns.Add("Z min WCS coordinate", GetType(System.String))
        dtFiles.Columns.Add("X max WCS coordinate", GetType(System.String))
        dtFiles.Columns.Add("Y max WCS coordinate", GetType(System.String))
        dtFiles.Columns.Add("Z max WCS coordinate", GetType(System.String))
        dtFiles.Columns.Add("X center block WCS coordinate", GetType(System.String))
        dtFiles.Columns.Add("Y center block WCS coordinate", GetType(System.String))
        dtFiles.Columns.Add("Z center block WCS coordinate", GetType(System.String))




        ' Cloned after all columns exist, so result rows carry every block reference field.
        Dim dtBatchResults As DataTable = dtFiles.Clone

        System.Windows.Forms.Application.DoEvents()

        SetUserDGV1_BatchResults(m_oForm1.UserDGV1_BatchResults.DataGridView1) ' 1. Must set the properties of the Datagrid before anything else.

        m_oForm1.UserDGV1_BatchResults.DataGridView1.DataSource = dtBatchResults

        For i = 0 To dtFiles.Rows.Count - 1

            If m_oForm1.btnExit.Text = "Exit" Then Exit For

            If m_oForm1.tabFileSelection.SelectedTab.Text <> "Active Drawing" And m_oForm1.tabFileSelection.SelectedTab.Text <> "All Open Drawings" Then
                '
                ' Open the doc:
                '
                If IO.File.Exists(dtFiles.Rows(i).Item("Path and File Name").ToString) Then
                    dtFiles.Rows(i).Item("Status") = "Opening..."
                    System.Windows.Forms.Application.DoEvents()
                    If Not OpenDWG(dtFiles.Rows(i).Item("Path and File Name").ToString, False) Then
                        dtFiles.Rows(i).Item("Status") = "Cannot open file."
                        Dim dr As DataRow = dtBatchResults.Rows.Add
                        dr.Item("Path and File Name") = dtFiles.Rows(i).Item("Path and File Name").ToString
                        dr.Item("Status") = "Cannot open file."
                        dr.Item("Date") = Now()
                    End If
                Else
                    dtFiles.Rows(i).Item("Status") = "File not found."
                End If
            ElseIf m_oForm1.tabFileSelection.SelectedTab.Text = "All Open Drawings" Then
                SetMyDocumentAndActiveLayout = dtFiles.Rows(i).Item("Path and File Name").ToString
            End If

            ' Only rows still "Pending." or "Opening..." are read.
            If CStr(dtFiles.Rows(i).Item("Status")) = "Pending." Or CStr(dtFiles.Rows(i).Item("Status")) = "Opening..." Then
                dtFiles.Rows(i).Item("Status") = "Reading..."
                System.Windows.Forms.Application.DoEvents()

                ' Attribute listing and empty-reference detection are controlled by the two check
                ' boxes passed as controls.
                Dim sRet As String = List_Block_References(dtBatchResults, m_oForm1.chkListBlockReferences_ListAttributes, m_oForm1.chkListBlockReferences_DetectEmptyBlockReferences)

                If sRet = "" Then
                    dtFiles.Rows(i).Item("Status") = "Read OK."
                Else
                    dtFiles.Rows(i).Item("Status") = "Error!"
                End If
                dtFiles.Rows(i).Item("Date") = Now()

            End If

            dtFiles.Rows(i).Item("date") = Now()
            System.Windows.Forms.Application.DoEvents()


        Next i


        For ii = 0 To m_oForm1.UserDGV1_BatchResults.DataGridView1.Columns.Count - 1
            m_oForm1.UserDGV1_BatchResults.DataGridView1.Columns(ii).AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        Next

        Return True

    End Function

#End Region


#Region " Batch  - Replace Blocks "

    ''' <summary>
    ''' Replaces blocks in each drawing with definitions from a source drawing named on the form,
    ''' recording results in a separate table with four extra columns. The options passed cover
    ''' model space, all paper spaces, keeping attribute and dynamic property values, deleting
    ''' matched references and definitions, and a suffix text. Success is reported as "Read OK.".
    ''' </summary>
    Public Function StartBatch_Replace_Blocks() As Boolean

        If dtFiles.Columns.Contains("Status") = False Then dtFiles.Columns.Add("Status", GetType(System.String))
        For Each dr As DataRow In dtFiles.Rows
            dr.Item("Status") = "Pending."
        Next

        If dtFiles.Columns.Contains("Date") = False Then dtFiles.Columns.Add("Date", GetType(System.DateTime))

        dtFiles.Columns.Add("Block reference name", GetType(System.String))
        dtFiles.Columns.Add("Effective name", GetType(System.String))
        dtFiles.Columns.Add("Model or Paper Space", GetType(System.String))
        dtFiles.Columns.Add("Layer", GetType(System.String))

        Dim dtBatchResults As DataTable = dtFiles.Clone

        System.Windows.Forms.Application.DoEvents()

        SetUserDGV1_BatchResults(m_oForm1.UserDGV1_BatchResults.DataGridView1) ' 1. Must set the properties of the Datagrid before anything else.

        m_oForm1.UserDGV1_BatchResults.DataGridView1.DataSource = dtBatchResults

        For i = 0 To dtFiles.Rows.Count - 1

            If m_oForm1.btnExit.Text = "Exit" Then Exit For

            If m_oForm1.tabFileSelection.SelectedTab.Text <> "Active Drawing" And m_oForm1.tabFileSelection.SelectedTab.Text <> "All Open Drawings" Then
                '
                ' Open the doc:
                '
                If IO.File.Exists(dtFiles.Rows(i).Item("Path and File Name").ToString) Then
                    dtFiles.Rows(i).Item("Status") = "Opening..."
                    System.Windows.Forms.Application.DoEvents()
                    If Not OpenDWG(dtFiles.Rows(i).Item("Path and File Name").ToString, False) Then
                        dtFiles.Rows(i).Item("Status") = "Cannot open file."
                        Dim dr As DataRow = dtBatchResults.Rows.Add
                        dr.Item("Path and File Name") = dtFiles.Rows(i).Item("Path and File Name").ToString
                        dr.Item("Status") = "Cannot open file."
                        dr.Item("Date") = Now()
                    End If
                Else
                    dtFiles.Rows(i).Item("Status") = "File not found."
                End If
            ElseIf m_oForm1.tabFileSelection.SelectedTab.Text = "All Open Drawings" Then
                SetMyDocumentAndActiveLayout = dtFiles.Rows(i).Item("Path and File Name").ToString
            End If

            If CStr(dtFiles.Rows(i).Item("Status")) = "Pending." Or CStr(dtFiles.Rows(i).Item("Status")) = "Opening..." Then
                dtFiles.Rows(i).Item("Status") = "Reading..."
                System.Windows.Forms.Application.DoEvents()


                ' Called on the current document before Replace_Blocks; its return value is not
                ' kept.
                GetObjectLayoutName()
                Dim sRet As String = Replace_Blocks(dtBatchResults, m_oForm1.txtReplaceBlocks_SourceDrawing.Text, m_oForm1.chkReplaceBlocks_ModelSpace, m_oForm1.chkReplaceBlocks_AllPaperSpaces, m_oForm1.radReplaceBlocks_PreserveExistingAttValues, m_oForm1.chkReplaceBlocks_DeleteMatchedReferences, m_oForm1.chkReplaceBlocks_DeleteMatchedDefinitions, m_oForm1.chkReplaceBlocks_PreserveDynamicPropValues, m_oForm1.txtReplaceBlocks_Suffix.Text)

                If sRet = "" Then
                    dtFiles.Rows(i).Item("Status") = "Read OK."
                Else
                    dtFiles.Rows(i).Item("Status") = "Error!"
                End If
                dtFiles.Rows(i).Item("Date") = Now()

            End If

            dtFiles.Rows(i).Item("date") = Now()
            System.Windows.Forms.Application.DoEvents()


        Next i

        For ii = 0 To m_oForm1.UserDGV1_BatchResults.DataGridView1.Columns.Count - 1
            m_oForm1.UserDGV1_BatchResults.DataGridView1.Columns(ii).AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        Next

        Return True

    End Function

#End Region

#Region " Batch - Arrange Blocks by Alphabetical Order "

    ''' <summary>
    ''' For each drawing, calls Arrange_Blocks_Alphabetical_Order and reports the count read back
    ''' from iTot, for example "12 blocks found.", or "Error!" when the call returns text. Every
    ''' visited row gets a date, missing and unopened files included.
    ''' </summary>
    Public Function StartBatch_Arrange_Blocks() As Boolean

        Dim iTot As Integer = 0

        If dtFiles.Columns.Contains("Status") = False Then dtFiles.Columns.Add("Status", GetType(System.String))
        For Each dr As DataRow In dtFiles.Rows
            dr.Item("Status") = "Pending."
        Next

        If dtFiles.Columns.Contains("Date") = False Then dtFiles.Columns.Add("Date", GetType(System.DateTime))

        System.Windows.Forms.Application.DoEvents()

        SetUserDGV1_BatchResults(m_oForm1.UserDGV1_BatchResults.DataGridView1) ' 1. Must set the properties of the Datagrid before anything else.


        For i = 0 To dtFiles.Rows.Count - 1

            If m_oForm1.btnExit.Text = "Exit" Then Exit For

            m_oForm1.UserDGV1_BatchResults.DataGridView1.FirstDisplayedScrollingRowIndex = IIf(i - m_oForm1.UserDGV1_BatchResults.DataGridView1.DisplayedRowCount(False) < 0, 0, 1 + i - m_oForm1.UserDGV1_BatchResults.DataGridView1.DisplayedRowCount(False))

            If m_oForm1.tabFileSelection.SelectedTab.Text <> "Active Drawing" And m_oForm1.tabFileSelection.SelectedTab.Text <> "All Open Drawings" Then
                '
                ' Open the doc:
                '
                If IO.File.Exists(dtFiles.Rows(i).Item("Path and File Name").ToString) Then
                    dtFiles.Rows(i).Item("Status") = "Opening..."
                    System.Windows.Forms.Application.DoEvents()
                    If Not OpenDWG(dtFiles.Rows(i).Item("Path and File Name").ToString, False) Then
                        dtFiles.Rows(i).Item("Status") = "Cannot open file."
                    End If
                Else
                    dtFiles.Rows(i).Item("Status") = "File not found."
                End If
            ElseIf m_oForm1.tabFileSelection.SelectedTab.Text = "All Open Drawings" Then
                SetMyDocumentAndActiveLayout = dtFiles.Rows(i).Item("Path and File Name").ToString
            End If

            If CStr(dtFiles.Rows(i).Item("Status")) <> "File not found." AndAlso CStr(dtFiles.Rows(i).Item("Status")) <> "Cannot open file." Then

                dtFiles.Rows(i).Item("Status") = "Reading..."
                System.Windows.Forms.Application.DoEvents()

                ' Arrange the Blocks
                iTot = 0
                ' iTot is set to 0 just above for every drawing, so a count from the previous
                ' drawing never carries over; the exit button's caption is passed in as well.
                Dim sRet As String = Arrange_Blocks_Alphabetical_Order(iTot, m_oForm1.btnExit.Text)

                If sRet = "" Then
                    dtFiles.Rows(i).Item("Status") = iTot.ToString & " blocks found."
                Else
                    dtFiles.Rows(i).Item("Status") = "Error!"
                End If


            End If

            dtFiles.Rows(i).Item("Date") = Now()
            System.Windows.Forms.Application.DoEvents()

        Next i


        For ii = 0 To m_oForm1.UserDGV1_BatchResults.DataGridView1.Columns.Count - 1
            m_oForm1.UserDGV1_BatchResults.DataGridView1.Columns(ii).AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        Next

        Return True


    End Function

#End Region

#Region " Batch - Insert All Blocks "

    ''' <summary>
    ''' Inserts all block definitions of each drawing into it, laid out with offsets and text
    ''' heights from the form, then closes drawings opened from file tabs with True as the first
    ''' argument. dtFiles itself, not a results table, is passed to Insert_All_Blocks. Offsets are
    ''' passed as text, while the two heights go through CDbl, which throws on text that is not a
    ''' number.
    ''' </summary>
    Public Function StartBatch_Insert_All_Blocks() As Boolean

        If dtFiles.Columns.Contains("Status") = False Then dtFiles.Columns.Add("Status", GetType(System.String))
        For Each dr As DataRow In dtFiles.Rows
            dr.Item("Status") = "Pending."
        Next

        If dtFiles.Columns.Contains("Date") = False Then dtFiles.Columns.Add("Date", GetType(System.DateTime))

        System.Windows.Forms.Application.DoEvents()

        SetUserDGV1_BatchResults(m_oForm1.UserDGV1_BatchResults.DataGridView1) ' 1. Must set the properties of the Datagrid before anything else.


        For i = 0 To dtFiles.Rows.Count - 1

            If m_oForm1.btnExit.Text = "Exit" Then Exit For

            m_oForm1.UserDGV1_BatchResults.DataGridView1.FirstDisplayedScrollingRowIndex = IIf(i - m_oForm1.UserDGV1_BatchResults.DataGridView1.DisplayedRowCount(False) < 0, 0, 1 + i - m_oForm1.UserDGV1_BatchResults.DataGridView1.DisplayedRowCount(False))

            If m_oForm1.tabFileSelection.SelectedTab.Text <> "Active Drawing" And m_oForm1.tabFileSelection.SelectedTab.Text <> "All Open Drawings" Then
                '
                ' Open the doc:
                '
                If IO.File.Exists(dtFiles.Rows(i).Item("Path and File Name").ToString) Then
                    dtFiles.Rows(i).Item("Status") = "Opening..."
                    System.Windows.Forms.Application.DoEvents()
                    If Not OpenDWG(dtFiles.Rows(i).Item("Path and File Name").ToString, False) Then
                        dtFiles.Rows(i).Item("Status") = "Cannot open file."
                        dtFiles.Rows(i).Item("Date") = Now()
                    End If
                Else
                    dtFiles.Rows(i).Item("Status") = "File not found."
                End If
            ElseIf m_oForm1.tabFileSelection.SelectedTab.Text = "All Open Drawings" Then
                SetMyDocumentAndActiveLayout = dtFiles.Rows(i).Item("Path and File Name").ToString
            End If

            If CStr(dtFiles.Rows(i).Item("Status")) <> "File not found." AndAlso CStr(dtFiles.Rows(i).Item("Status")) <> "Cannot open file." Then

                dtFiles.Rows(i).Item("Status") = "Processing..."
                System.Windows.Forms.Application.DoEvents()

                '
                ' Insert All Blocks
                '
                Dim sRet As String = Insert_All_Blocks(dtFiles, m_oForm1.txtInsertAllBlocks_OffsetBetweenBlocks.Text, m_oForm1.txtInsertAllBlocks_OffsetBetweenBlocksAndBlocksNames.Text, m_oForm1.txtInsertAllBlocks_OffsetBetweenDynamicBlocksStates.Text, m_oForm1.chkInsertAllBlocks_SkipStarBlocks, m_oForm1.chkInsertAllBlocks_InsertTextWithBlockNames, m_oForm1.chkInsertAllBlocks_InsertDynamicBlocksInAllTheirStates, m_oForm1.chkInsertAllBlocks_InsertDynStatesNames, CDbl(m_oForm1.txtInsertAllBlocks_Height_BlockName.Text), CDbl(m_oForm1.txtInsertAllBlocks_Height_BlockState.Text))


                ' Only a failure writes here; on success the row keeps "Processing..." unless the
                ' close returns text.
                If sRet <> "" Then dtFiles.Rows(i).Item("Status") = "Error!"

                '
                ' Close active document
                '
                If m_oForm1.tabFileSelection.SelectedTab.Text <> "Active Drawing" And m_oForm1.tabFileSelection.SelectedTab.Text <> "All Open Drawings" Then
                    Dim sMsg As String = CloseActiveDocument(True, dtFiles.Rows(i).Item("Path and File Name").ToString, 10, 300)
                    If sMsg <> "" Then dtFiles.Rows(i).Item("Status") = sMsg
                End If

                dtFiles.Rows(i).Item("Date") = Now()

                System.Windows.Forms.Application.DoEvents()
            End If

            System.Windows.Forms.Application.DoEvents()

        Next i


        For ii = 0 To m_oForm1.UserDGV1_BatchResults.DataGridView1.Columns.Count - 1
            m_oForm1.UserDGV1_BatchResults.DataGridView1.Columns(ii).AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        Next

        Return True

    End Function

#End Region

#Region " Batch  - List XData "

    ''' <summary>
    ''' Lists extended data for the application name typed on the form, adding four result columns
    ''' and binding the grid to a cloned results table like the other listing jobs.
    ''' </summary>
    Public Function StartBatch_List_XData() As Boolean

        If dtFiles.Columns.Contains("Status") = False Then dtFiles.Columns.Add("Status", GetType(System.String))
        For Each dr As DataRow In dtFiles.Rows
            dr.Item("Status") = "Pending."
        Next

        If dtFiles.Columns.Contains("Date") = False Then dtFiles.Columns.Add("Date", GetType(System.DateTime))

        ' Added without a Contains test, so a second run on the same dtFiles throws
        ' DuplicateNameException.
        dtFiles.Columns.Add("Object Name", GetType(System.String))
        dtFiles.Columns.Add("Object ID", GetType(System.String))
        dtFiles.Columns.Add("Data Type", GetType(System.String))
        dtFiles.Columns.Add("Data Value", GetType(System.String))

        Dim dtBatchResults As DataTable = dtFiles.Clone

        System.Windows.Forms.Application.DoEvents()

        SetUserDGV1_BatchResults(m_oForm1.UserDGV1_BatchResults.DataGridView1) ' 1. Must set the properties of the Datagrid before anything else.

        m_oForm1.UserDGV1_BatchResults.DataGridView1.DataSource = dtBatchResults

        For i = 0 To dtFiles.Rows.Count - 1

            If m_oForm1.btnExit.Text = "Exit" Then Exit For

            If m_oForm1.tabFileSelection.SelectedTab.Text <> "Active Drawing" And m_oForm1.tabFileSelection.SelectedTab.Text <> "All Open Drawings" Then
                '
                ' Open the doc:
                '
                If IO.File.Exists(dtFiles.Rows(i).Item("Path and File Name").ToString) Then
                    dtFiles.Rows(i).Item("Status") = "Opening..."
                    System.Windows.Forms.Application.DoEvents()
                    If Not OpenDWG(dtFiles.Rows(i).Item("Path and File Name").ToString, False) Then
                        dtFiles.Rows(i).Item("Status") = "Cannot open file."
                        Dim dr As DataRow = dtBatchResults.Rows.Add
                        dr.Item("Path and File Name") = dtFiles.Rows(i).Item("Path and File Name").ToString
                        dr.Item("Status") = "Cannot open file."
                        dr.Item("Date") = Now()
                    End If
                Else
                    dtFiles.Rows(i).Item("Status") = "File not found."
                End If
            ElseIf m_oForm1.tabFileSelection.SelectedTab.Text = "All Open Drawings" Then
                SetMyDocumentAndActiveLayout = dtFiles.Rows(i).Item("Path and File Name").ToString
            End If

            If CStr(dtFiles.Rows(i).Item("Status")) = "Pending." Or CStr(dtFiles.Rows(i).Item("Status")) = "Opening..." Then
                dtFiles.Rows(i).Item("Status") = "Reading..."
                System.Windows.Forms.Application.DoEvents()

                ' The application name is passed as typed; an empty return counts as success.
                Dim sRet As String = List_XData(dtBatchResults, m_oForm1.txtListXData_ApplicationName.Text)

                If sRet = "" Then
                    dtFiles.Rows(i).Item("Status") = "Read OK."
                Else
                    dtFiles.Rows(i).Item("Status") = "Error!"
                End If
                dtFiles.Rows(i).Item("Date") = Now()

            End If

            dtFiles.Rows(i).Item("date") = Now()
            System.Windows.Forms.Application.DoEvents()


        Next i


        For ii = 0 To m_oForm1.UserDGV1_BatchResults.DataGridView1.Columns.Count - 1
            m_oForm1.UserDGV1_BatchResults.DataGridView1.Columns(ii).AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        Next

        Return True

    End Function

#End Region

#Region " Batch  - Import Page Setup "

    ''' <summary>
    ''' Copies page setups from the drawing that is active when the run starts into every other
    ''' listed drawing, using the setups listed in DGV_ImportPageSetup. The source row is marked
    ''' "Source file." and left alone, and after the loop the source document is made current again.
    ''' </summary>
    Public Function StartBatch_Import_Page_Setup(ByVal DGV_ImportPageSetup As DataGridView) As Boolean

        Dim sOverallErrorDescription As String = ""

        If dtFiles.Columns.Contains("Status") = False Then dtFiles.Columns.Add("Status", GetType(System.String))
        For Each dr As DataRow In dtFiles.Rows
            dr.Item("Status") = "Pending."
        Next

        If dtFiles.Columns.Contains("Date") = False Then dtFiles.Columns.Add("Date", GetType(System.DateTime))

        System.Windows.Forms.Application.DoEvents()

        Dim sSource As String
        ' Captured once before the loop; later opens change the active document but not sSource.
        sSource = Get_ActiveDrawing_FullPath() ' the active drawing is the source drawing

        SetUserDGV1_BatchResults(m_oForm1.UserDGV1_BatchResults.DataGridView1) ' 1. Must set the properties of the Datagrid before anything else.


        For i = 0 To dtFiles.Rows.Count - 1

            If m_oForm1.btnExit.Text = "Exit" Then Exit For

            ' Same scroll rule as StartBatchPrint: the current row ends as the last visible one.
            m_oForm1.UserDGV1_BatchResults.DataGridView1.FirstDisplayedScrollingRowIndex = IIf(i - m_oForm1.UserDGV1_BatchResults.DataGridView1.DisplayedRowCount(False) < 0, 0, 1 + i - m_oForm1.UserDGV1_BatchResults.DataGridView1.DisplayedRowCount(False))

            If m_oForm1.tabFileSelection.SelectedTab.Text <> "Active Drawing" And m_oForm1.tabFileSelection.SelectedTab.Text <> "All Open Drawings" Then
                '
                ' Open the doc:
                '
                If IO.File.Exists(dtFiles.Rows(i).Item("Path and File Name").ToString) Then
                    dtFiles.Rows(i).Item("Status") = "Opening..."
                    System.Windows.Forms.Application.DoEvents()
                    If Not OpenDWG(dtFiles.Rows(i).Item("Path and File Name").ToString, False) Then
                        dtFiles.Rows(i).Item("Status") = "Cannot open file."
                        dtFiles.Rows(i).Item("Date") = Now()
                    End If
                Else
                    dtFiles.Rows(i).Item("Status") = "File not found."
                End If
            ElseIf m_oForm1.tabFileSelection.SelectedTab.Text = "All Open Drawings" Then
                SetMyDocumentAndActiveLayout = dtFiles.Rows(i).Item("Path and File Name").ToString
            End If

            If CStr(dtFiles.Rows(i).Item("Status")) <> "File not found." AndAlso CStr(dtFiles.Rows(i).Item("Status")) <> "Cannot open file." Then
                dtFiles.Rows(i).Item("Status") = "Processing..."
                System.Windows.Forms.Application.DoEvents()

                '
                ' Import_Page_Setup
                '
                If sSource <> dtFiles.Rows(i).Item("Path and File Name").ToString Then ' We can exclude the source file

                    ' Reached only when the row's path text differs from sSource, so the same file
                    ' written with different text is treated as a target.
                    sOverallErrorDescription = Import_Page_Setup(sSource, DGV_ImportPageSetup)

                    If sOverallErrorDescription = "" Then
                        dtFiles.Rows(i).Item("Status") = "Processed OK."
                    Else
                        dtFiles.Rows(i).Item("Status") = sOverallErrorDescription
                    End If

                    '
                    ' Close active document
                    '
                    If m_oForm1.tabFileSelection.SelectedTab.Text <> "Active Drawing" And m_oForm1.tabFileSelection.SelectedTab.Text <> "All Open Drawings" Then
                        ' Only targets are closed; a non-empty close result replaces the import
                        ' status.
                        Dim sRet As String = CloseActiveDocument(True, dtFiles.Rows(i).Item("Path and File Name").ToString, 10, 300)
                        If sRet <> "" Then dtFiles.Rows(i).Item("Status") = sRet
                    End If

                Else
                    ' The source drawing is never changed or closed by this loop.
                    dtFiles.Rows(i).Item("Status") = "Source file."
                End If

                dtFiles.Rows(i).Item("Date") = Now()
                System.Windows.Forms.Application.DoEvents()
            End If

            System.Windows.Forms.Application.DoEvents()

        Next i

        ' Makes the source drawing current again after the targets have been opened and closed.
        SetMyDocumentAndActiveLayout = sSource


        For ii = 0 To m_oForm1.UserDGV1_BatchResults.DataGridView1.Columns.Count - 1
            m_oForm1.UserDGV1_BatchResults.DataGridView1.Columns(ii).AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        Next

        Return True

    End Function

#End Region

#Region " Batch  - Xref RePath "

    ''' <summary>
    ''' Rewrites the xref paths in each listed drawing through an ObjectDBX connection for the given
    ''' release year, without opening drawings in the editor and regardless of the selected tab.
    ''' Each xref gets its own results row showing old path, new path and whether saving succeeded.
    ''' Returns False when the connection cannot be made or more than two acad processes run, and
    ''' True once the loop ends.
    ''' </summary>
    Public Function StartBatch_Xref_RePath(ByVal iYearVersion As Integer) As Boolean

        ' Connects afresh when there is no connection yet or when IsAutoCADVisible answers
        ' anything other than "No"; otherwise the connection from an earlier run is reused.
        If m_oDBX Is Nothing OrElse Not m_oDBX.IsAutoCADVisible() = "No" Then
            m_oDBX = New clsObjectDBXLateBind(m_oForm1.btnExit.Text)
            Select Case m_oDBX.IsProcessRunning("acad")
                ' More than two running processes named acad stops the run before any row is
                ' touched.
                Case Is > 2
                    MsgBox("You have multiple AutoCad sessions open!" & vbNewLine & "Please close them and try again!")
                    Return False
            End Select

            ' The DBX helper is given the application object held by the base class before it
            ' connects.
            m_oDBX.oAcadApp = m_oAcadApp

            If Not m_oDBX.GetObjectDBX(iYearVersion) Then
                MsgBox("Cannot connect to AutoCAD " & iYearVersion.ToString & "! Please re-start program!")
                Return False
            End If

        End If


        ' A kept connection without a document is reconnected as well.
        If m_oDBX.Document Is Nothing Then
            If Not m_oDBX.GetObjectDBX(iYearVersion) Then
                MsgBox("Cannot connect to AutoCAD " & iYearVersion.ToString & "! Please re-start program!")
                Return False
            End If
        End If

        Dim sOverallErrorDescription As String = ""


        If dtFiles.Columns.Contains("Status") = False Then dtFiles.Columns.Add("Status", GetType(System.String))
        For Each dr As DataRow In dtFiles.Rows
            dr.Item("Status") = "Pending."
        Next

        If dtFiles.Columns.Contains("Date") = False Then dtFiles.Columns.Add("Date", GetType(System.DateTime))

        ' Added without a Contains test, so dtFiles must not already have these two columns.
        dtFiles.Columns.Add("Old Xref Path", GetType(System.String))
        dtFiles.Columns.Add("New Xref Path", GetType(System.String))

        Dim dtBatchResults As DataTable = dtFiles.Clone

        System.Windows.Forms.Application.DoEvents()

        SetUserDGV1_BatchResults(m_oForm1.UserDGV1_BatchResults.DataGridView1) ' 1. Must set the properties of the Datagrid before anything else.

        m_oForm1.UserDGV1_BatchResults.DataGridView1.DataSource = dtBatchResults


        For i = 0 To dtFiles.Rows.Count - 1

            If m_oForm1.btnExit.Text = "Exit" Then Exit For

            sOverallErrorDescription = ""

            System.Windows.Forms.Application.DoEvents()

            '------------------------------------------------
            ' OPEN part

            If IO.File.Exists(dtFiles.Rows(i).Item("Path and File Name").ToString) Then
                dtFiles.Rows(i).Item("Status") = "Opening..."
                System.Windows.Forms.Application.DoEvents()
                ' The DBX helper opens the file itself; the selected tab plays no part here.
                If m_oDBX.OpenDoc(dtFiles.Rows(i).Item("Path and File Name").ToString) = False Then
                    dtFiles.Rows(i).Item("Status") = "Cannot open file."
                    Dim dr As DataRow = dtBatchResults.Rows.Add
                    dr.Item("Path and File Name") = dtFiles.Rows(i).Item("Path and File Name").ToString
                    dr.Item("Status") = "Cannot open file."
                    dr.Item("Date") = Now()
                End If
            Else
                ' A missing file appears only in the results table; its dtFiles status stays
                ' "Pending." and the check below skips it.
                Dim dr As DataRow = dtBatchResults.Rows.Add
                dr.Item("Path and File Name") = dtFiles.Rows(i).Item("Path and File Name").ToString
                dr.Item("Status") = "File not found."
                dr.Item("Date") = Now()
            End If

            ' Only rows whose open succeeded still read "Opening..."; their dtFiles status is not
            ' changed after processing, and per-xref outcomes go to the results table.
            If CStr(dtFiles.Rows(i).Item("Status")) = "Opening..." Then
                System.Windows.Forms.Application.DoEvents()

                '
                ' All Xrefs
                '
                Dim dt As DataTable = m_oDBX.Get_Xrefs
                '
                If sOverallErrorDescription = "" Then
                    If Not dt Is Nothing Then
                        ' One results row per xref. For FullPath "D:\Old\Base.dwg", the new path
                        ' is the form's folder text passed through Path_FixTrailingSeparator
                        ' followed by "Base.dwg".
                        For Each dr As DataRow In dt.Rows
                            sOverallErrorDescription = ""
                            Dim dr_Results As DataRow = dtBatchResults.Rows.Add
                            dr_Results.Item("Path and File Name") = dtFiles.Rows(i).Item("Path and File Name").ToString
                            dr_Results.Item("Status") = "Read OK."
                            dr_Results.Item("Old Xref Path") = dr.Item("FullPath").ToString
                            dr_Results.Item("New Xref Path") = clsUtil.Path_FixTrailingSeparator(m_oForm1.txtXref_RePath__New_Path.Text, "") & Path.GetFileName(dr.Item("FullPath").ToString)
                            System.Windows.Forms.Application.DoEvents()
                            ' The xref is looked up by its block name, and the same name is given
                            ' as the new name, so only the path changes.
                            sOverallErrorDescription = m_oDBX.Change_Xref_Path(dr.Item("FileName").ToString, dr.Item("FileName").ToString, clsUtil.Path_FixTrailingSeparator(m_oForm1.txtXref_RePath__New_Path.Text, "") & Path.GetFileName(dr.Item("FullPath").ToString))
                            If sOverallErrorDescription = "" Then
                                ' The drawing is saved after each xref that changed. A later
                                ' failure does not undo earlier changes. A save that fails is the status.
                                If m_oDBX.Save() Then
                                    dr_Results.Item("Status") = "Xref changed."
                                Else
                                    dr_Results.Item("Status") = "Cannot save file."
                                End If
                            Else
                                dr_Results.Item("Status") = sOverallErrorDescription
                            End If
                            dr_Results.Item("Date") = Now()
                        Next
                    Else

                        ' When Get_Xrefs returns Nothing, the drawing still gets one results row
                        ' reading "No Xref found.".
                        Dim dr As DataRow = dtBatchResults.Rows.Add
                        dr.Item("Path and File Name") = dtFiles.Rows(i).Item("Path and File Name").ToString
                        dr.Item("Status") = "No Xref found."
                        dr.Item("Date") = Now()

                    End If

                Else
                    dtFiles.Rows(i).Item("Status") = "Error!"
                End If


            End If

        Next i


        For ii = 0 To m_oForm1.UserDGV1_BatchResults.DataGridView1.Columns.Count - 1
            m_oForm1.UserDGV1_BatchResults.DataGridView1.Columns(ii).AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        Next

        ' After the loop the DBX helper opens wa.dwg from the application's folder; the result of
        ' this open is not checked.
        m_oDBX.OpenDoc(My.Application.Info.DirectoryPath & "\wa.dwg")

        Return True


    End Function

#End Region

#Region " SetUserDGV1_BatchResults "

    ''' <summary>
    ''' Binds the grid to dtFiles and formats it: no blank new-row line, columns generated from the
    ''' table, a white background, and set widths on the first three columns. The table must yield
    ''' at least three columns, since Columns(2) throws ArgumentOutOfRangeException otherwise. Jobs
    ''' that show a results table rebind the grid right after this call.
    ''' </summary>
    Public Sub SetUserDGV1_BatchResults(ByRef dgv As DataGridView)

        dgv.DataSource = dtFiles

        dgv.AllowUserToAddRows = False ' so you don't get that last empty row at the bottom.

        dgv.AutoGenerateColumns = True

        dgv.BackgroundColor = Color.White

        dgv.Columns(0).Width = 300
        ' In Fill mode the first column takes the width left over by the others, so the 300 set
        ' just above does not fix its size.
        dgv.Columns(0).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        dgv.Columns(1).Width = 95
        dgv.Columns(2).Width = 120

    End Sub

#End Region

End Class
