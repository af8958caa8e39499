' Stand-in for Microsoft Excel's automation objects (ProgId "Excel.Application"), which the program
' drives late bound (clsExcel, clsDGV_to_XLS). Only the members the program calls are here.
' Workbooks are .xlsx files read and written through ClosedXML. A running session is a process named
' EXCEL (started by stubs/excel) with its workbooks on its command line; GetObject attaches to it.
' When the program ends, each workbook it changed is written to its file; an added one (Book1, ...)
' goes into $BATCHPLOT_EXCEL_OUT (or /tmp/excel-out) as <Name>.xlsx.
Imports System.Runtime.InteropServices
Imports ClosedXML.Excel

<ProgId("Excel.Application")>
Public Class Application
    Private Const sProgId As String = "Excel.Application"
    Private ReadOnly m_oWorkbooks As New Workbooks
    Private m_oSession As Process

    Public Property Visible As Boolean
    Public Property DisplayAlerts As Boolean = True
    Public Property Interactive As Boolean = True
    Public Property Caption As String = "Excel"

    Public Sub New()
        If String.Equals(TryCast(AppDomain.CurrentDomain.GetData("ROT.Attach"), String), sProgId, StringComparison.OrdinalIgnoreCase) Then
            ' GetObject(, "Excel.Application"): attach to the running session and open what it lists.
            Dim aoPrc() As Process = Process.GetProcessesByName("EXCEL")
            If aoPrc.Length = 0 Then Throw New Exception("Cannot create ActiveX component.")
            Visible = True
            For Each sArg As String In File.ReadAllText("/proc/" & aoPrc(0).Id & "/cmdline").Split(ChrW(0)).Skip(1)
                If Path.GetExtension(sArg).StartsWith(".xl", StringComparison.OrdinalIgnoreCase) Then m_oWorkbooks.Open(sArg)
            Next
        Else
            ' A new session runs as a process named EXCEL: a copy of the shell under that name, reading
            ' a pipe from this program, so it ends with the program.
            Dim sExe As String = Path.Combine(Path.GetTempPath(), "excel-stand-in", "EXCEL")
            If Not File.Exists(sExe) Then
                Directory.CreateDirectory(Path.GetDirectoryName(sExe))
                File.Copy("/bin/sh", sExe)
            End If
            m_oSession = Process.Start(New ProcessStartInfo(sExe, "-c ""read _""") With {.UseShellExecute = False, .RedirectStandardInput = True})
        End If
        ' The running object table GetObject reads: the first session made here is the one it finds.
        If AppDomain.CurrentDomain.GetData("ROT:" & sProgId.ToLowerInvariant()) Is Nothing Then
            AppDomain.CurrentDomain.SetData("ROT:" & sProgId.ToLowerInvariant(), Me)
        End If
        AddHandler AppDomain.CurrentDomain.ProcessExit, AddressOf WriteBack
        AddHandler AppDomain.CurrentDomain.DomainUnload, AddressOf WriteBack
    End Sub

    Public ReadOnly Property Workbooks As Workbooks
        Get
            Return m_oWorkbooks
        End Get
    End Property

    Public ReadOnly Property ActiveWorkbook As Workbook
        Get
            Return m_oWorkbooks.List.LastOrDefault()
        End Get
    End Property

    Private Sub WriteBack(sender As Object, e As EventArgs)
        Dim sOut As String = If(Environment.GetEnvironmentVariable("BATCHPLOT_EXCEL_OUT"), "/tmp/excel-out")
        For Each oBook As Workbook In m_oWorkbooks.List.Where(Function(w) w.Changed)
            If oBook.FileName Is Nothing Then
                Directory.CreateDirectory(sOut)
                oBook.FileName = Path.Combine(sOut, oBook.Name & ".xlsx")
            End If
            oBook.Save()
        Next
        If m_oSession IsNot Nothing Then m_oSession.StandardInput.Close()
    End Sub
End Class

Public Class Workbooks
    Implements IEnumerable
    Friend ReadOnly List As New List(Of Workbook)
    Private Shared s_iAdded As Integer

    ''' <summary>
    ''' A name, the full path, or a 1-based index.
    ''' </summary>
    Default Public ReadOnly Property Item(Index As Object) As Workbook
        Get
            If TypeOf Index Is String Then
                Return List.First(Function(w) String.Equals(w.Name, CStr(Index), StringComparison.OrdinalIgnoreCase) OrElse
                                              String.Equals(w.FileName, CStr(Index), StringComparison.OrdinalIgnoreCase))
            End If
            Return List(CInt(Index) - 1)
        End Get
    End Property

    Public Function Add() As Workbook
        Dim oBook As New XLWorkbook()
        oBook.AddWorksheet("Sheet1")
        s_iAdded += 1
        List.Add(New Workbook(Me, oBook, "Book" & s_iAdded, Nothing))
        Return List.Last()
    End Function

    Public Function Open(Filename As String) As Workbook
        List.Add(New Workbook(Me, New XLWorkbook(Filename), Path.GetFileName(Filename), Path.GetFullPath(Filename)))
        Return List.Last()
    End Function

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return List.ToList().GetEnumerator()
    End Function
End Class

Public Class Workbook
    Private ReadOnly m_oParent As Workbooks
    Friend ReadOnly Book As XLWorkbook
    Friend FileName As String
    Friend Changed As Boolean
    Friend Active As IXLWorksheet
    Private ReadOnly m_sName As String

    Friend Sub New(oParent As Workbooks, oBook As XLWorkbook, sName As String, sFile As String)
        m_oParent = oParent
        Book = oBook
        m_sName = sName
        FileName = sFile
        Active = If(oBook.Worksheets.FirstOrDefault(Function(w) w.TabActive), oBook.Worksheet(1))
    End Sub

    Public ReadOnly Property Name As String
        Get
            Return m_sName
        End Get
    End Property

    Public ReadOnly Property FullName As String
        Get
            Return If(FileName, m_sName)
        End Get
    End Property

    Public ReadOnly Property Sheets As Sheets
        Get
            Return New Sheets(Me)
        End Get
    End Property

    Public ReadOnly Property Worksheets As Sheets
        Get
            Return New Sheets(Me)
        End Get
    End Property

    Public ReadOnly Property ActiveSheet As Worksheet
        Get
            Return New Worksheet(Me, Active)
        End Get
    End Property

    Public Sub Close(Optional SaveChanges As Boolean = False)
        If SaveChanges Then Save()
        m_oParent.List.Remove(Me)
    End Sub

    Friend Sub Save()
        Book.SaveAs(FileName)
        Changed = False
    End Sub
End Class

Public Class Sheets
    Implements IEnumerable
    Private ReadOnly m_oBook As Workbook

    Friend Sub New(oBook As Workbook)
        m_oBook = oBook
    End Sub

    ''' <summary>
    ''' A sheet name or a 1-based position.
    ''' </summary>
    Default Public ReadOnly Property Item(Index As Object) As Worksheet
        Get
            If TypeOf Index Is String Then Return New Worksheet(m_oBook, m_oBook.Book.Worksheet(CStr(Index)))
            Return New Worksheet(m_oBook, m_oBook.Book.Worksheet(CInt(Index)))
        End Get
    End Property

    Public ReadOnly Property Count As Integer
        Get
            Return m_oBook.Book.Worksheets.Count
        End Get
    End Property

    ''' <summary>
    ''' Adds a sheet named SheetN before or after the given one, and makes it the active sheet.
    ''' </summary>
    Public Function Add(Optional Before As Object = Nothing, Optional After As Object = Nothing) As Worksheet
        Dim iPosition As Integer = If(Before IsNot Nothing, CType(Before, Worksheet).Sheet.Position, If(After IsNot Nothing, CType(After, Worksheet).Sheet.Position + 1, m_oBook.Active.Position))
        Dim i As Integer = Count + 1
        While m_oBook.Book.Worksheets.Contains("Sheet" & i)
            i += 1
        End While
        m_oBook.Active = m_oBook.Book.AddWorksheet("Sheet" & i, iPosition)
        m_oBook.Changed = True
        Return New Worksheet(m_oBook, m_oBook.Active)
    End Function

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return m_oBook.Book.Worksheets.Select(Function(w) New Worksheet(m_oBook, w)).ToList().GetEnumerator()
    End Function
End Class

Public Class Worksheet
    Private ReadOnly m_oBook As Workbook
    Friend ReadOnly Sheet As IXLWorksheet

    Friend Sub New(oBook As Workbook, oSheet As IXLWorksheet)
        m_oBook = oBook
        Sheet = oSheet
    End Sub

    Public Property Name As String
        Get
            Return Sheet.Name
        End Get
        Set(value As String)
            Sheet.Name = value
            m_oBook.Changed = True
        End Set
    End Property

    Public ReadOnly Property Cells As Range
        Get
            Return New Range(m_oBook, Sheet.AsRange())
        End Get
    End Property

    Public ReadOnly Property UsedRange As Range
        Get
            Return New Range(m_oBook, If(Sheet.RangeUsed(), Sheet.Range("A1")))
        End Get
    End Property

    Public ReadOnly Property Range(Cell1 As String) As Range
        Get
            Return New Range(m_oBook, Sheet.Range(Cell1))
        End Get
    End Property

    Public ReadOnly Property Hyperlinks As Hyperlinks
        Get
            Return New Hyperlinks(m_oBook)
        End Get
    End Property
End Class

Public Class Range
    Private ReadOnly m_oBook As Workbook
    Friend ReadOnly Cells As IXLRange

    Friend Sub New(oBook As Workbook, oRange As IXLRange)
        m_oBook = oBook
        Cells = oRange
    End Sub

    ''' <summary>
    ''' The cell at a 1-based row and column of this range; setting it sets that cell's value.
    ''' </summary>
    Default Public Property Item(RowIndex As Integer, ColumnIndex As Integer) As Object
        Get
            Return New Range(m_oBook, Cells.Cell(RowIndex, ColumnIndex).AsRange())
        End Get
        Set(value As Object)
            Cells.Cell(RowIndex, ColumnIndex).Value = XLCellValue.FromObject(value)
            m_oBook.Changed = True
        End Set
    End Property

    ''' <summary>
    ''' The first cell's value: Nothing when empty, text, Boolean, or a Double (dates as serial
    ''' numbers).
    ''' </summary>
    Public ReadOnly Property Value2 As Object
        Get
            Dim v As XLCellValue = Cells.FirstCell().Value
            If v.IsBlank Then Return Nothing
            If v.IsText Then Return v.GetText()
            If v.IsBoolean Then Return v.GetBoolean()
            If v.IsUnifiedNumber Then Return v.GetUnifiedNumber()
            Return v.ToString()
        End Get
    End Property

    Public ReadOnly Property Row As Integer
        Get
            Return Cells.RangeAddress.FirstAddress.RowNumber
        End Get
    End Property

    Public ReadOnly Property Font As Font
        Get
            Return New Font(m_oBook, Cells)
        End Get
    End Property

    Public ReadOnly Property Interior As Interior
        Get
            Return New Interior(m_oBook, Cells)
        End Get
    End Property

    ''' <summary>
    ''' Type is xlCellTypeLastCell (11), the only one the program asks for: the cell at the last used
    ''' row and column of the sheet.
    ''' </summary>
    Public Function SpecialCells(Type As Integer) As Range
        Dim oSheet As IXLWorksheet = Cells.Worksheet
        Dim oRow As IXLRow = oSheet.LastRowUsed(), oColumn As IXLColumn = oSheet.LastColumnUsed()
        Return New Range(m_oBook, oSheet.Cell(If(oRow Is Nothing, 1, oRow.RowNumber()), If(oColumn Is Nothing, 1, oColumn.ColumnNumber())).AsRange())
    End Function
End Class

Public Class Font
    Private ReadOnly m_oBook As Workbook
    Private ReadOnly m_oRange As IXLRange

    Friend Sub New(oBook As Workbook, oRange As IXLRange)
        m_oBook = oBook
        m_oRange = oRange
    End Sub

    Public Property Bold As Boolean
        Get
            Return m_oRange.Style.Font.Bold
        End Get
        Set(value As Boolean)
            m_oRange.Style.Font.Bold = value
            m_oBook.Changed = True
        End Set
    End Property
End Class

Public Class Interior
    Private ReadOnly m_oBook As Workbook
    Private ReadOnly m_oRange As IXLRange

    Friend Sub New(oBook As Workbook, oRange As IXLRange)
        m_oBook = oBook
        m_oRange = oRange
    End Sub

    ''' <summary>
    ''' An index into Excel's 56-colour palette (3 red, 4 green, 7 magenta, 15 grey), which is the
    ''' file format's indexed colours from 8 on; xlNone (-4142) clears the fill.
    ''' </summary>
    Public WriteOnly Property ColorIndex As Integer
        Set(value As Integer)
            If value = -4142 Then
                m_oRange.Style.Fill.PatternType = XLFillPatternValues.None
            Else
                m_oRange.Style.Fill.PatternType = XLFillPatternValues.Solid
                m_oRange.Style.Fill.BackgroundColor = XLColor.FromColor(XLColor.FromIndex(value + 7).Color)
            End If
            m_oBook.Changed = True
        End Set
    End Property

    ''' <summary>
    ''' xlSolid (1), the only pattern the program sets, or xlNone (-4142).
    ''' </summary>
    Public WriteOnly Property Pattern As Integer
        Set(value As Integer)
            m_oRange.Style.Fill.PatternType = If(value = -4142, XLFillPatternValues.None, XLFillPatternValues.Solid)
            m_oBook.Changed = True
        End Set
    End Property
End Class

Public Class Hyperlinks
    Private ReadOnly m_oBook As Workbook

    Friend Sub New(oBook As Workbook)
        m_oBook = oBook
    End Sub

    ''' <summary>
    ''' Links the anchor's first cell to Address, showing TextToDisplay in it when given. An empty
    ''' Address leaves the text with no target, as Excel keeps it.
    ''' </summary>
    Public Sub Add(Anchor As Object, Address As String, Optional SubAddress As Object = Nothing, Optional ScreenTip As Object = Nothing, Optional TextToDisplay As Object = Nothing)
        Dim oCell As IXLCell = CType(Anchor, Range).Cells.FirstCell()
        If Address <> "" Then oCell.SetHyperlink(New XLHyperlink(New Uri(Address, UriKind.RelativeOrAbsolute)))
        If TextToDisplay IsNot Nothing Then oCell.Value = CStr(TextToDisplay)
        m_oBook.Changed = True
    End Sub
End Class
