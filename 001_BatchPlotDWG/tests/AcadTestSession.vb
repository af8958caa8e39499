Imports System.Globalization
Imports System.Reflection
Imports System.Text
Imports System.Windows.Forms
Imports BatchPlotDWG

''' <summary>
''' Shared by the job tests: writes small drawings (DXF text, as the AutoCAD stand-in reads them)
''' into a temp folder, starts an AutoCAD session as a user does (the acad stand-in process of
''' stubs/acad, the drawings open in it), and holds the main window as Form1_Load leaves it for a
''' job (its m_cBatch, the link column of the two file lists, attached to the session with the
''' plotter lists filled). Jobs are started through Form1's own Start Batch handler.
''' </summary>
Public Class AcadTestSession
    Implements IDisposable

    Private Const sProgId As String = "AutoCAD.Application.25.0"
    Private Shared s_iHandle As Integer = &H1000

    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "acadtest-" & Guid.NewGuid().ToString("N"))
    Public App As Object
    Public ReadOnly Form As Form1
    Public ReadOnly Batch As clsBatch
    Private m_oAcad As Process

    ''' <summary>
    ''' Before Windows Forms starts in this process (every test class that uses it derives from
    ''' this one): no X input method. Form1_Load shows the splash on a second thread; under Mono's
    ''' X11 driver that thread's XCreateIC races the main thread's XFilterEvent, a native crash.
    ''' </summary>
    Shared Sub New()
        Environment.SetEnvironmentVariable("MONO_WINFORMS_XIM_STYLE", "disabled")
    End Sub

    ''' <summary>With a window (made here, after the above), as Form1_Load leaves it: m_cBatch and the file lists' link column.</summary>
    Public Sub New(Optional oNewForm As Func(Of Form1) = Nothing)
        Directory.CreateDirectory(Folder)
        If oNewForm Is Nothing Then Return
        Form = oNewForm()
        Batch = New clsBatch(Form)
        GetType(Form1).GetProperty("m_cBatch", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(Form, Batch)
        For Each sList As String In {"UserDGV_DragDrop", "UserDGV1_SearchFolders"}
            Dim dgv As DataGridView = C(Of UserDGV)(sList).DataGridView1
            dgv.Columns.Add(New DataGridViewLinkColumn With {.Name = "Path and File Name", .HeaderText = "Path and File Name", .DataPropertyName = "Path and File Name"})
            dgv.AllowUserToAddRows = False
        Next
    End Sub

    ''' <summary>The code and value lines of the pairs (code, value, code, value ...).</summary>
    Public Shared Function Dxf(ParamArray aoPairs() As Object) As String
        Dim oText As New StringBuilder
        For i As Integer = 0 To aoPairs.Length - 2 Step 2
            oText.Append(aoPairs(i)).Append(vbLf).Append(Convert.ToString(aoPairs(i + 1), CultureInfo.InvariantCulture)).Append(vbLf)
        Next
        Return oText.ToString()
    End Function

    Private Shared Function NewHandle() As String
        s_iHandle += 1
        Return s_iHandle.ToString("X")
    End Function

    ''' <summary>A TEXT entity at (dX, dY).</summary>
    Public Shared Function Text(sText As String, dX As Double, dY As Double, Optional dHeight As Double = 2.5, Optional sLayer As String = "0") As String
        Return Dxf(0, "TEXT", 5, NewHandle(), 100, "AcDbEntity", 8, sLayer, 100, "AcDbText", 10, dX, 20, dY, 30, 0.0, 40, dHeight, 1, sText, 100, "AcDbText")
    End Function

    ''' <summary>
    ''' Writes the drawing sName into Folder and gives its full path: sModel (entities) in model
    ''' space, sLayout1 and sLayout2 on the paper space layouts "Layout1" and "Layout2", and sBlocks
    ''' (BLOCK ... ENDBLK items) as further block definitions. Limits are 0,0 to 420,297.
    ''' </summary>
    Public Function Drawing(sName As String, sModel As String, Optional sLayout1 As String = "", Optional sLayout2 As String = "", Optional sBlocks As String = "") As String
        Dim asRecord() As String = {"1F", "1B", "2B"}, asSpace() As String = {"*Model_Space", "*Paper_Space", "*Paper_Space0"}
        Dim oText As New StringBuilder
        oText.Append(Dxf(0, "SECTION", 2, "HEADER", 9, "$ACADVER", 1, "AC1032", 9, "$HANDSEED", 5, "FFFFF", 9, "$INSUNITS", 70, 4, 9, "$CLAYER", 8, "0",
                         9, "$LIMMIN", 10, 0.0, 20, 0.0, 9, "$LIMMAX", 10, 420.0, 20, 297.0, 9, "$TILEMODE", 70, 1, 9, "$PSTYLEMODE", 290, 1, 0, "ENDSEC"))
        oText.Append(Dxf(0, "SECTION", 2, "TABLES", 0, "TABLE", 2, "LAYER", 5, "2", 100, "AcDbSymbolTable", 70, 1,
                         0, "LAYER", 5, "10", 330, "2", 100, "AcDbSymbolTableRecord", 100, "AcDbLayerTableRecord", 2, "0", 70, 0, 62, 7, 6, "Continuous", 0, "ENDTAB",
                         0, "TABLE", 2, "BLOCK_RECORD", 5, "1", 100, "AcDbSymbolTable", 70, 3))
        For i As Integer = 0 To 2
            oText.Append(Dxf(0, "BLOCK_RECORD", 5, asRecord(i), 330, "1", 100, "AcDbSymbolTableRecord", 100, "AcDbBlockTableRecord", 2, asSpace(i), 70, 0))
        Next
        oText.Append(Dxf(0, "ENDTAB", 0, "ENDSEC", 0, "SECTION", 2, "BLOCKS"))
        For i As Integer = 0 To 2
            oText.Append(Dxf(0, "BLOCK", 5, NewHandle(), 330, asRecord(i), 100, "AcDbEntity", 8, "0", 100, "AcDbBlockBegin", 2, asSpace(i), 70, 0, 10, 0.0, 20, 0.0, 30, 0.0, 3, asSpace(i)))
            If i = 2 Then oText.Append(Paper(sLayout2))
            oText.Append(Dxf(0, "ENDBLK", 5, NewHandle(), 330, asRecord(i), 100, "AcDbEntity", 8, "0", 100, "AcDbBlockEnd"))
        Next
        oText.Append(sBlocks).Append(Dxf(0, "ENDSEC", 0, "SECTION", 2, "ENTITIES")).Append(sModel).Append(Paper(sLayout1))
        oText.Append(Dxf(0, "ENDSEC", 0, "SECTION", 2, "OBJECTS"))
        For i As Integer = 0 To 2
            oText.Append(Dxf(0, "LAYOUT", 5, NewHandle(), 100, "AcDbPlotSettings", 1, "", 2, "None", 4, "", 6, "", 46, 0.0, 47, 0.0, 48, 0.0, 49, 0.0, 140, 0.0, 141, 0.0, 142, 1.0, 143, 1.0,
                             70, If(i = 0, 1040, 16), 72, 1, 73, 0, 74, If(i = 0, 0, 5), 7, "", 75, If(i = 0, 0, 16),
                             100, "AcDbLayout", 1, If(i = 0, "Model", "Layout" & i), 70, 1, 71, i, 10, 0.0, 20, 0.0, 11, 420.0, 21, 297.0, 330, asRecord(i)))
        Next
        oText.Append(Dxf(0, "ENDSEC", 0, "EOF"))
        Dim sFile As String = Path.Combine(Folder, sName)
        File.WriteAllText(sFile, oText.ToString())
        Return sFile
    End Function

    ' The entities marked as paper space (group 67 = 1).
    Private Shared Function Paper(sEntities As String) As String
        Return sEntities.Replace(vbLf & "100" & vbLf & "AcDbEntity" & vbLf, vbLf & "100" & vbLf & "AcDbEntity" & vbLf & "67" & vbLf & "1" & vbLf)
    End Function

    ''' <summary>Starts the acad stand-in process with the drawings open in it (the first active).</summary>
    Public Sub Launch(ParamArray asDrawings() As String)
        AppDomain.CurrentDomain.SetData("ROT:" & sProgId.ToLowerInvariant(), Nothing)
        Dim sStub As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../../stubs/acad"))
        m_oAcad = Process.Start(New ProcessStartInfo(sStub, String.Join(" ", asDrawings.Select(Function(s) """" & s & """"))) With {.UseShellExecute = False})
        Do Until Process.GetProcessesByName("acad").Any(Function(p) p.Id = m_oAcad.Id)
            Assert.False(m_oAcad.HasExited, sStub & " ended.")
            Threading.Thread.Sleep(20)
        Loop
    End Sub

    ''' <summary>Launch, then what Form1_Load does once AutoCAD runs: attach to it, fill the plotter lists.</summary>
    Public Sub Start(ParamArray asDrawings() As String)
        Launch(asDrawings)
        Assert.True(Batch.GetAutoCAD(2024, True))
        App = Batch.oAcadApp
        Invoke("AddPlotterDetails")
    End Sub

    Public Function C(Of T As Control)(sName As String) As T
        Return C(Of T)(Form, sName)
    End Function

    Public Shared Function C(Of T As Control)(oForm As Control, sName As String) As T
        Return DirectCast(oForm.Controls.Find(sName, True)(0), T)
    End Function

    ''' <summary>Runs a method of the window (a handler, as its control raises it); its exception comes as is.</summary>
    Public Function Invoke(sName As String, ParamArray aoArgs() As Object) As Object
        Try
            Return GetType(Form1).GetMethod(sName, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).Invoke(Form, aoArgs)
        Catch ex As TargetInvocationException
            Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(ex.InnerException).Throw()
            Throw
        End Try
    End Function

    Public Sub SelectTab(sTabs As String, sText As String)
        C(Of TabControl)(sTabs).SelectedTab = C(Of TabControl)(sTabs).TabPages.Cast(Of TabPage).First(Function(p) p.Text = sText)
    End Sub

    ''' <summary>
    ''' Picks the file source and the action, drops the files (if any) on the Drag and Drop list, then
    ''' clicks Start Batch; gives the list the job ran on, with its Status and Date.
    ''' </summary>
    Public Function Run(sSource As String, sAction As String, ParamArray asFiles() As String) As DataTable
        SelectTab("tabFileSelection", sSource)
        SelectTab("tabAction", sAction)
        If asFiles.Length > 0 Then Raise(C(Of UserDGV)("UserDGV_DragDrop").DataGridView1, "OnDragDrop", New DragEventArgs(New DataObject(DataFormats.FileDrop, asFiles), 0, 0, 0, DragDropEffects.All, DragDropEffects.All))
        Invoke("btnStartBatch_Click", Nothing, EventArgs.Empty)
        Return Batch.dtFiles
    End Function

    ''' <summary>Raises a protected event method (OnDragDrop, OnCellDoubleClick ...) of a control.</summary>
    Public Shared Sub Raise(oControl As Control, sMethod As String, e As EventArgs)
        oControl.GetType().GetMethod(sMethod, BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, {e.GetType()}, Nothing).Invoke(oControl, {e})
    End Sub

    ''' <summary>The rows the Batch Results list shows.</summary>
    Public Function Results() As DataTable
        Return DirectCast(C(Of UserDGV)("UserDGV1_BatchResults").DataGridView1.DataSource, DataTable)
    End Function

    ''' <summary>Runs oAction once, when the job shows its list in Batch Results (it has started).</summary>
    Public Sub WhenTheRunStarts(oAction As Action(Of DataTable))
        Dim dgv As DataGridView = C(Of UserDGV)("UserDGV1_BatchResults").DataGridView1, bDone As Boolean
        AddHandler dgv.DataSourceChanged, Sub()
                                              If bDone OrElse dgv.DataSource Is Nothing Then Return
                                              bDone = True
                                              oAction(DirectCast(dgv.DataSource, DataTable))
                                          End Sub
    End Sub

    ''' <summary>The workbook, open in the running Excel (started if none runs), as a user opens it.</summary>
    Public Shared Sub OpenInExcel(sWorkbook As String)
        Dim oExcel As Object = If(AppDomain.CurrentDomain.GetData("ROT:excel.application"), CreateObject("Excel.Application"))
        oExcel.Workbooks.Open(sWorkbook)
    End Sub

    ''' <summary>
    ''' Answers each dialog a job shows, as a user does: clicks its button of one of these texts.
    ''' The texts clicked, in turn, are in its Tag.
    ''' </summary>
    Public Shared Function Closer(ParamArray asButtons() As String) As Timer
        Dim oCloser As New Timer With {.Interval = 200, .Tag = New List(Of String)}
        AddHandler oCloser.Tick, Sub()
                                     For Each oForm As Form In Application.OpenForms.Cast(Of Form).Where(Function(f) f.Modal AndAlso Not f.InvokeRequired).ToList()
                                         Dim oButton As Button = oForm.Controls.OfType(Of Button).FirstOrDefault(Function(b) asButtons.Contains(b.Text))
                                         If oButton Is Nothing Then Continue For
                                         oCloser.Tag.Add(oButton.Text)
                                         oButton.PerformClick()
                                     Next
                                 End Sub
        oCloser.Start()
        Return oCloser
    End Function

    ''' <summary>The window, the session started here (or the one registered, made by the job), the folder.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If Form IsNot Nothing Then Form.Dispose()
        Dim oApp As Object = If(App, AppDomain.CurrentDomain.GetData("ROT:" & sProgId.ToLowerInvariant()))
        If oApp IsNot Nothing Then oApp.Quit()
        If m_oAcad IsNot Nothing Then
            Try
                m_oAcad.Kill()
            Catch ex As Exception
                ' Quit has stopped it.
            End Try
            m_oAcad.WaitForExit()
        End If
        Directory.Delete(Folder, True)
    End Sub
End Class
