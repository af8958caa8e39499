' Wraps a late-bound Excel automation session in which one application object, a current workbook
' and a current sheet live in three fields that many methods read or replace. ConnectToExcel or
' StartExcel attach to or start the application. OpenWorkbook, GetWorkbookAndActiveSheet, GetSheet
' and the other selectors then fill the workbook and sheet fields, and only after that can
' ReadColumn, ReadRow and the colour, comment and sizing methods work on cells. Many methods catch
' COM errors and report them through LogDataNet.Logger, a message box or the console, returning
' False, Nothing or a status text instead of throwing. GetDataFromExcel reads files through OLE DB
' without Excel, ExportToExcel runs its own short-lived Excel instance, and QuitExcel, Dispose and
' the process-closing methods end sessions.
Imports System.Data.OleDb
Imports System.Runtime.InteropServices
Public Class clsExcel
    'http://www.codeproject.com/KB/database/MSExcel.aspx
    'http://www.codeproject.com/KB/aspnet/WebFormsExcel.aspx
    Private m_oExcelApp, m_oMyWorkBook, m_oMySheet As Object
    Public Event clsExcelEvent(ByVal Text As String)


#Region "Const"
    ''' <summary>
    ''' Excel enumeration values are given as plain constants so that late-bound calls on Object can
    ''' pass them by name.
    ''' </summary>
    Public Const xlLastCell = 11
    Public Const xlDown = -4121
    Public Const xlToLeft = -4159
    Public Const xlToRight = -4161
    Public Const xlUp = -4162
    Public Const xlFormulas = -4123
    Public Const xlWhole = &H1
    Public Const xlPrevious = 2
    Public Const xlByColumns = 2
    Public Const xlSolid = 1
    Public Const xlNoChange = 1
    Public Const xlAutomatic = -4105
    Public Const xlNone = -4142

    Public Const xlEdgeLeft = 7
    Public Const xlEdgeTop = 8
    Public Const xlEdgeBottom = 9
    Public Const xlEdgeRight = 10
    ''' <summary>
    ''' xlInsideVertical and xlLastCell both equal 11, as do other pairs here such as xlNone and
    ''' xlColorIndexNone, because they come from different Excel enumerations; each one is
    ''' meaningful only for the argument it belongs to.
    ''' </summary>
    Public Const xlInsideVertical = 11
    Public Const xlInsideHorizontal = 12
    Public Const xlContinuous = 1
    Public Const xlMedium = -4138

    Public Const xlNormal = -4143

    Public Const xlTop = -4160
    Public Const xlLeft = -4131
    Public Const xlRight = -4152
    Public Const xlCenter = -4108
    Public Const xlBottom = -4107

    Public Const msoTrue As Integer = -1
    Public Const xlThin As Integer = 2

    ' Border Index: 
    ' xlEdgeLeft	7	Left border. 
    '    xlEdgeTop	8	Top border. 
    '    xlEdgeBottom	9	Bottom border. 
    '    xlEdgeRight	10	Right border. 
    '    xlDiagonalDown	5	Border running from the upper-left corner to the lower-right corner of each cell in the range. 
    '    xlDiagonalUp	6	Border running from the lower-left corner to the upper-right corner of each cell in the range. 
    '    xlInsideVertical	11	Vertical borders for all cells in the range except the borders on the edge of the range. 
    '    xlInsideHorizontal	12	Horizontal borders for all cells in the range except the borders on the edge of the range. 

    ' 
    '  Line style: 
    '   Style	Value	Description 
    '    xlContinuous	1	Thin continuous line. 
    '    xlDash	-4115	Dashed line.
    '    xlDashDot	4	Alternating dashes and dots.
    '    xlDashDotDot	5	Dash followed by two dots. 
    '    xlDot	-4118	Dotted line.
    '    xlDouble	-4119	Double lines.
    '    xlLineStyleNone	-4142	No border. 
    '    xlSlantDashDot	13	Slanted dashes.

    '
    ' Border weight: 
    ' Weight	Value	Description 
    '    xlHairline	1	Thin border. 
    '    xlThin	2	Thin border.
    '    xlMedium	-4138	Medium border. 
    '    xlThick	4	Thick border.  

    Public Const xlColorIndexNone As Integer = -4142
    Public Const xlColorIndexAutomatic As Integer = -4105
    Public Const xlBackgroundOpaque As Integer = 3
    Public Const xlBackgroundTransparent As Integer = 2
    Public Const xlOpaque As Integer = 3
    Public Const xlTransparent As Integer = 2

    Public Const xlCalculationManual As Integer = -4135
    Public Const xlCalculationAutomatic As Integer = -4105

    Public Const xlPatternSolid As Integer = 1

    Public Const xlCellTypeFormulas As Integer = -4123

    '---------------------------------------------------------------
    ' Page size    
    Public Const xlPaperLetter As Integer = 1     '8 1/2 x 11 in 
    Public Const xlPaperLegal As Integer = 5      '8 1/2 x 14 in 
    Public Const xlPaperA4 As Integer = 9         '210 x 297 mm 

    ' Page orientation 
    Public Const xlPortrait As Integer = 1
    Public Const xlLandscape As Integer = 2

    ' Page order 
    Public Const xlDownThenOver As Integer = 1

    ' Border weight: 
    Public Const xlHairline As Integer = 1
#End Region

    ''' <summary>
    ''' Read-only duplicate of the MyWorkBook getter.
    ''' </summary>
    Public ReadOnly Property oMyWorkBook() As Object
        Get
            Return m_oMyWorkBook
        End Get
    End Property

#Region "Windows API used to close Excel session"
    ''' <summary>
    ''' These user32 and kernel32 entry points are used by EnsureProcessKilled to find a window by
    ''' its title, get the process that owns it and close that process; FindWindow is bound to its
    ''' ANSI form.
    ''' </summary>
    Public Declare Function EndTask Lib "user32.dll" (ByVal hWnd As IntPtr) As Integer
    Public Declare Function FindWindow Lib "user32.dll" Alias "FindWindowA" (ByVal lpClassName As String, ByVal lpWindowName As String) As IntPtr
    Public Declare Function GetWindowThreadProcessId Lib "user32.dll" (ByVal hWnd As IntPtr, ByRef lpdwProcessId As Integer) As Integer
    Public Declare Function SetLastError Lib "kernel32.dll" (ByVal dwErrCode As Integer) As IntPtr
#End Region


#Region "constructor"
#Region "Excel application"


    ''' <summary>
    ''' Counts running processes with the given name. UBound of an empty array is -1, so no matching
    ''' process gives 0, and two EXCEL processes give 2.
    ''' </summary>
    Public Function IsProcessRunning(ByVal sProcessName As String) As Integer
        Return (UBound(System.Diagnostics.Process.GetProcessesByName(sProcessName)) + 1)
    End Function
    ''' <summary>
    ''' Attaches the class to an Excel session and returns a count. It returns 0 when no Excel runs
    ''' and none may be or could be started, 1 after starting one or attaching to the single running
    ''' one, and the process count, such as 3, when several run. The last parameter decides whether
    ''' a missing Excel is started through StartExcel. Any COM or late-binding error is logged and
    ''' gives 0.
    ''' </summary>
    Public Function ConnectToExcel(ByVal bDisplayAlerts As Boolean, ByVal bInteractive As Boolean, ByVal bVisible As Boolean, Optional ByVal bStartExcelIfNotRunning As Boolean = True) As Integer
        Dim aoExcelPrc() As Process, iExcel As Integer, oExcelObj As Object
        Try
            aoExcelPrc = Process.GetProcessesByName("EXCEL")
            ' The branches go by UBound of the process array: -1 means no process, 0 means exactly
            ' one, and 1 or more means several.
            If UBound(aoExcelPrc) = -1 Then
                'NO EXCEL RUNNING IN WINDOWS TASK MANAGER                
                If bStartExcelIfNotRunning Then
                    If StartExcel(bDisplayAlerts, bInteractive, bVisible) = True Then
                        ConnectToExcel = 1
                    Else
                        ConnectToExcel = 0
                    End If
                Else
                    ConnectToExcel = 0
                End If
            ElseIf UBound(aoExcelPrc) = 0 Then
                'ONE EXCEL DETECTED IN WINDOW TASK MANAGER                 

                'If possible get the object already in progress 
                'to set the value... 

                m_oExcelApp = GetObject(, "Excel.Application")

                ' Visible is assigned when the caller asks for a hidden window or when the window
                ' is not yet visible. An instance that is already visible and is asked to stay
                ' visible is left untouched.
                If bVisible And m_oExcelApp.Visible = True Then
                    '' set visible is interuptive... 
                Else
                    m_oExcelApp.Visible = bVisible
                End If

                ' With no active workbook, the workbook and sheet fields are cleared and
                ' DisplayAlerts and Interactive are not applied. The result is still 1, so callers
                ' must open or add a workbook before using any sheet method.
                If m_oExcelApp.ActiveWorkbook Is Nothing Then
                    m_oMyWorkBook = Nothing
                    m_oMySheet = Nothing
                Else
                    m_oExcelApp.DisplayAlerts = bDisplayAlerts
                    m_oExcelApp.Interactive = bInteractive

                    If bVisible And m_oExcelApp.Visible = True Then
                        '' set visible is interuptive... 
                    Else
                        m_oExcelApp.Visible = bVisible
                    End If

                    m_oMyWorkBook = m_oExcelApp.ActiveWorkbook
                    m_oMySheet = m_oMyWorkBook.ActiveSheet
                End If
                ConnectToExcel = 1
            ElseIf UBound(aoExcelPrc) >= 1 Then
                'More than one process ID                 
                For Each oExcelObj In aoExcelPrc
                    'Get the spreadsheet object
                    m_oExcelApp = GetObject(, "Excel.Application")
                    ' Each pass asks GetObject for a running instance without reference to the
                    ' loop's process, so m_oExcelApp ends up as whichever instance GetObject last
                    ' returned, made visible.
                    m_oExcelApp.Visible = True
                Next

                m_oExcelApp.DisplayAlerts = bDisplayAlerts
                m_oExcelApp.Interactive = bInteractive


                If bVisible And m_oExcelApp.Visible = True Then
                    '' set visible is interuptive... 
                Else
                    m_oExcelApp.Visible = bVisible
                End If


                ' Unlike the single-process branch, this one adds a workbook when none is active,
                ' so the workbook and sheet fields are set whenever this branch returns a count.
                If m_oExcelApp.ActiveWorkbook Is Nothing Then
                    AddWorkbook()
                End If

                m_oMyWorkBook = m_oExcelApp.ActiveWorkbook
                m_oMySheet = m_oMyWorkBook.ActiveSheet

                ConnectToExcel = UBound(aoExcelPrc) + 1
            End If

        Catch ex As Exception
            ' Errors are logged, not rethrown, and the fields keep whatever was assigned before
            ' the failure.
            LogDataNet.Logger.Error(ex, "", 0)
            ConnectToExcel = 0
        End Try
    End Function

    ''' <summary>
    ''' Lets a caller hand in an application object obtained elsewhere. The setter leaves the
    ''' workbook and sheet fields unchanged, so they can still belong to the previous application.
    ''' </summary>
    Public Property ExcelApp() As Object
        Get
            Return m_oExcelApp
        End Get
        Set(ByVal Value As Object)
            m_oExcelApp = Value
        End Set
    End Property
    ''' <summary>
    ''' The setter takes a workbook name or index, not a workbook object, and looks it up in the
    ''' current application's Workbooks collection. It needs ExcelApp to be set, lets a lookup error
    ''' propagate and does not update the sheet field.
    ''' </summary>
    Public Property MyWorkBook() As Object
        Get
            Return m_oMyWorkBook
        End Get
        Set(ByVal Value As Object)
            m_oMyWorkBook = m_oExcelApp.Workbooks(Value)
        End Set
    End Property
    Public Property MySheet() As Object
        Get
            Return m_oMySheet
        End Get
        Set(ByVal Value As Object)
            ' Same pattern one level down: Value is a sheet name or a 1-based index within the
            ' current workbook.
            m_oMySheet = m_oMyWorkBook.Sheets(Value)
        End Set
    End Property

    ''' <summary>
    ''' Write-only pass-throughs to the application; a failure, for example when no application is
    ''' attached, is logged and otherwise ignored.
    ''' </summary>
    Public WriteOnly Property DisplayAlerts() As Object
        Set(ByVal Value As Object)
            Try
                m_oExcelApp.DisplayAlerts = Value
            Catch ex As Exception
                LogDataNet.Logger.Error(ex, "", 0)
            End Try
        End Set
    End Property

    Public WriteOnly Property ScreenUpdating() As Object
        Set(ByVal Value As Object)
            Try
                m_oExcelApp.ScreenUpdating = Value
            Catch ex As Exception
                LogDataNet.Logger.Error(ex, "", 0)
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Adds a workbook to the current application and makes it and its active sheet current. If Add
    ''' gave Nothing, reading ActiveSheet throws first, so that case ends in the Catch and also
    ''' returns False.
    ''' </summary>
    Public Function AddWorkbook() As Boolean
        Try
            m_oMyWorkBook = m_oExcelApp.Workbooks.Add()
            m_oMySheet = m_oMyWorkBook.ActiveSheet
            If m_oMyWorkBook Is Nothing Then
                AddWorkbook = False
            Else
                AddWorkbook = True
            End If
        Catch ex As Exception
            LogDataNet.Logger.Error(ex, "", 0)
            AddWorkbook = False
        End Try
    End Function

    ''' <summary>
    ''' Inserts a new sheet before the first worksheet, makes it current and names it after trimming
    ''' spaces. Renaming happens after the sheet is added and made current, so a rejected name, such
    ''' as a duplicate, is logged while the unnamed sheet is still returned.
    ''' </summary>
    Public Function AddSheetOLD(ByVal sSheetName As String) As Object
        Dim oReturnSheet As Object = Nothing
        Try
            oReturnSheet = m_oMyWorkBook.Sheets.Add(Before:=m_oMyWorkBook.Worksheets(1))
            m_oMySheet = oReturnSheet
            oReturnSheet.Name = sSheetName.Trim
        Catch oEx As Exception
            LogDataNet.Logger.Error(oEx, "", 0)
        End Try
        Return oReturnSheet
    End Function

    ''' <summary>
    ''' By default appends the sheet after the last worksheet, otherwise inserts it before the
    ''' first. The name is used as given, without trimming. As in AddSheetOLD, a failed rename still
    ''' leaves the new sheet added, current and returned, while a failure in Add returns Nothing.
    ''' </summary>
    Public Function AddSheet(ByVal sSheetName As String, Optional ByVal bAfterTheEnd As Boolean = True) As Object
        Dim oReturnSheet As Object = Nothing
        Try
            If bAfterTheEnd Then
                oReturnSheet = m_oMyWorkBook.Sheets.Add(After:=m_oMyWorkBook.Worksheets(m_oMyWorkBook.Worksheets.Count))
            Else
                oReturnSheet = m_oMyWorkBook.Sheets.Add(Before:=m_oMyWorkBook.Worksheets(1))
            End If
            m_oMySheet = oReturnSheet
            oReturnSheet.Name = sSheetName
        Catch oEx As Exception
            LogDataNet.Logger.Error(oEx, "", 0)
        End Try
        Return oReturnSheet
    End Function
    ''' <summary>
    ''' Activates the named sheet and then prints the workbook's active sheet, which is that same
    ''' sheet. The activation stays in effect afterwards, and m_oMySheet is not changed.
    ''' </summary>
    Public Sub PrintSheetName(ByVal sSheetName As String)
        Try
            m_oMyWorkBook.Sheets(sSheetName).Activate() 'grab a sheet
            m_oMyWorkBook.ActiveSheet.PrintOut()
        Catch ex As Exception
            LogDataNet.Logger.Error(ex, "", 0)
        End Try
    End Sub
    ''' <summary>
    ''' Always creates a new Excel instance rather than attaching to a running one. It applies the
    ''' three flags and makes the new instance's active workbook and sheet current, adding a
    ''' workbook when none exists. Returns True on success; a failure to create the object, or any
    ''' later COM error, is logged and returns False.
    ''' </summary>
    Public Function StartExcel(ByVal bDisplayAlerts As Boolean, ByVal bInteractive As Boolean, ByVal bVisible As Boolean) As Boolean
        Try
            'Get the spreadsheet object
            m_oExcelApp = CreateObject("Excel.Application")
            'IN this case we need to create a new instance
            If m_oExcelApp Is Nothing Then
                StartExcel = False
            Else
                m_oExcelApp.DisplayAlerts = bDisplayAlerts
                m_oExcelApp.Interactive = bInteractive
                m_oExcelApp.Visible = bVisible

                'Instantiate one workbook for our exercise  
                m_oMyWorkBook = m_oExcelApp.ActiveWorkbook

                ' Does the spreadsheet exist???
                If m_oMyWorkBook Is Nothing Then
                    m_oExcelApp.workbooks.add()
                    ' An uppercase GUID as the window caption gives this instance a title that no
                    ' other Excel window shares. CloseTHISExcelSession later passes that title to
                    ' FindWindow. The caption is only set when a workbook had to be added here.
                    m_oExcelApp.Caption = Guid.NewGuid().ToString().ToUpper()
                    'Take the Active workbook 
                    m_oMyWorkBook = m_oExcelApp.ActiveWorkbook
                End If

                'Instantiate a worksheet for our data
                m_oMySheet = m_oMyWorkBook.ActiveSheet
                Return True
            End If
        Catch ex As Exception
            LogDataNet.Logger.Error(ex, "", 0)
            StartExcel = False
        End Try
    End Function

    ''' <summary>
    ''' Asks the application to quit without releasing the COM reference or clearing the fields.
    ''' Returns True when there is nothing to quit, and False if Quit raises.
    ''' </summary>
    Public Function QuitExcel() As Boolean

        Try
            'RELEASE
            If m_oExcelApp Is Nothing Then
                QuitExcel = True
                Exit Function
            End If
            m_oExcelApp.Quit()
            Return True
        Catch
            Return False
        End Try

    End Function


#End Region

#Region "Open excel file"
    'http://www.codeproject.com/KB/aspnet/WebFormsExcel.aspx

    'http://www.windows-api.com/microsoft/Microsoft-Office/12897-microsoft-office-excel-2003-workbooks-the-open/
    'http://www.windows-api.com/microsoft/Microsoft-Office/13415-microsoft-office-excel-workbooks-open/


    Public Function OpenWorkbook( _
            ByVal sFileName As String, _
            Optional ByVal bUpdateLinks As Boolean = False, _
            Optional ByVal bReadOnly As Boolean = False, _
            Optional ByVal sFormat As String = "", _
            Optional ByVal sPassword As String = "", _
            Optional ByVal sWriteResPassword As String = "", _
            Optional ByVal bIgnoreReadOnlyRecommended As Boolean = True) _
            As Boolean
        ' Opens the file in the current application and makes it the current workbook; m_oMySheet
        ' is left as it was. An error is shown to the user in a message box rather than logged,
        ' and gives False.
        Try
            'Instantiate one workbook for our exercise
            m_oMyWorkBook = m_oExcelApp.Workbooks.Open(sFileName)
            If m_oMyWorkBook Is Nothing Then
                OpenWorkbook = False
            Else
                OpenWorkbook = True
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "")
            OpenWorkbook = False
        End Try
    End Function


    ''' <summary>
    ''' Selects a workbook already open in the current application, by its name when one is given
    ''' and otherwise the active workbook, and makes its active sheet current. The name must match
    ''' the workbook's Name, which is the file name without its folder, as ReadCellsFromExcelFile
    ''' passes it. A name that is not open makes the lookup throw, which returns False without
    ''' logging and leaves the workbook field Nothing.
    ''' </summary>
    Public Function GetWorkbookAndActiveSheet(Optional ByRef sOpenedWorkBookName As String = "") As Boolean
        Try
            m_oMyWorkBook = Nothing
            If sOpenedWorkBookName <> "" Then
                m_oMyWorkBook = m_oExcelApp.Workbooks(sOpenedWorkBookName)
            Else
                m_oMyWorkBook = m_oExcelApp.ActiveWorkbook
            End If

            ' ActiveSheet is read before the Nothing test, so a missing active workbook also ends
            ' in the Catch rather than in the False branch below.
            m_oMySheet = m_oMyWorkBook.ActiveSheet

            If m_oMyWorkBook Is Nothing Then
                GetWorkbookAndActiveSheet = False
            Else
                GetWorkbookAndActiveSheet = True
            End If
        Catch ex As Exception
            GetWorkbookAndActiveSheet = False
        End Try


    End Function



    ''' <summary>
    ''' Returns the application's open workbooks as an array. The array always keeps one spare slot
    ''' for the next item: with two workbooks it grows from one slot to three, and the final ReDim
    ''' drops the spare, leaving two. With no application or no workbooks, the final ReDim gives an
    ''' empty array.
    ''' </summary>
    Public Function GetAllWorkbooks() As Object()
        Dim objSchemaTable() As Object, objElement As Object
        ReDim objSchemaTable(0)

        If Not m_oExcelApp Is Nothing Then
            For Each objElement In m_oExcelApp.Workbooks
                objSchemaTable(UBound(objSchemaTable)) = objElement
                ReDim Preserve objSchemaTable(UBound(objSchemaTable) + 1)
            Next

        End If
        ReDim Preserve objSchemaTable(UBound(objSchemaTable) - 1)
        Return objSchemaTable
    End Function

    ''' <summary>
    ''' Looks for an open workbook whose Name equals the file-name part of the given path, makes the
    ''' first match current and returns True. The folder is discarded, so a workbook with the same
    ''' file name from another folder also matches. m_oMySheet is not changed.
    ''' </summary>
    Public Function IsFileOpen_SetWorkbook(ByVal sFileName As String) As Boolean
        Dim objElement As Object

        sFileName = System.IO.Path.GetFileName(sFileName)
        If Not m_oExcelApp Is Nothing Then
            For Each objElement In m_oExcelApp.Workbooks
                If sFileName = objElement.Name Then
                    m_oMyWorkBook = objElement
                    Return True
                End If
            Next
        End If
        Return False
    End Function

    ''' <summary>
    ''' Uses the same spare-slot growth as GetAllWorkbooks, over the current workbook's Sheets,
    ''' which include chart sheets as well as worksheets. It needs a current workbook and has no
    ''' error handling.
    ''' </summary>
    Public Function GetAllSheets() As Object()
        Dim objSchemaTable() As Object, objElement As Object
        ReDim objSchemaTable(0)
        For Each objElement In m_oMyWorkBook.Sheets
            objSchemaTable(UBound(objSchemaTable)) = objElement
            ReDim Preserve objSchemaTable(UBound(objSchemaTable) + 1)
        Next
        ReDim Preserve objSchemaTable(UBound(objSchemaTable) - 1)
        Return objSchemaTable
    End Function

    ''' <summary>
    ''' Returns each sheet's Index, its 1-based position in the tab order, in the same enumeration
    ''' order as GetAllSheets.
    ''' </summary>
    Public Function GetAllSheetsIndexes() As Integer()
        Dim objElement As Object
        Dim iSchemaTable() As Integer
        ReDim iSchemaTable(0)
        For Each objElement In m_oMyWorkBook.Sheets
            iSchemaTable(UBound(iSchemaTable)) = objElement.Index
            ReDim Preserve iSchemaTable(UBound(iSchemaTable) + 1)
        Next
        ReDim Preserve iSchemaTable(UBound(iSchemaTable) - 1)
        Return iSchemaTable
    End Function

    ''' <summary>
    ''' Makes a sheet current by name, or the active sheet when the name is empty. There is no Try
    ''' block, so a name the workbook doesn't have throws to the caller instead of returning False.
    ''' </summary>
    Public Function SetMySheetByNameOrNumber(ByRef sSheetName As String) As Boolean
        m_oMySheet = Nothing
        If sSheetName <> "" Then
            m_oMySheet = m_oMyWorkBook.Sheets(sSheetName)
        Else
            m_oMySheet = m_oMyWorkBook.ActiveSheet
        End If
        If m_oMySheet Is Nothing Then
            SetMySheetByNameOrNumber = False
        Else
            SetMySheetByNameOrNumber = True
        End If
    End Function

    ''' <summary>
    ''' In this Integer overload, numbers from 1 select by position and 0 or a negative number
    ''' selects the active sheet. An index past the last sheet throws to the caller.
    ''' </summary>
    Public Function SetMySheetByNameOrNumber(ByVal iSheetNumber As Integer) As Boolean
        m_oMySheet = Nothing
        If iSheetNumber > 0 Then
            m_oMySheet = m_oMyWorkBook.Sheets(iSheetNumber)
        Else
            m_oMySheet = m_oMyWorkBook.ActiveSheet
        End If
        If m_oMySheet Is Nothing Then
            SetMySheetByNameOrNumber = False
        Else
            SetMySheetByNameOrNumber = True
        End If
    End Function

    ''' <summary>
    ''' Chooses a sheet by number first, then by name, then falls back to the active sheet, so
    ''' GetSheet(2, "Data") takes the second sheet and ignores the name. Unlike
    ''' SetMySheetByNameOrNumber, lookup errors are logged and give False. The number is an Int16;
    ''' ReadCellsFromExcelFile converts its Integer with CShort.
    ''' </summary>
    Public Function GetSheet(Optional ByRef iSheetNumber As Int16 = 0, Optional ByRef sSheetName As String = "") As Boolean
        Try
            If iSheetNumber > 0 Then
                m_oMySheet = Nothing
                m_oMySheet = m_oMyWorkBook.Sheets(iSheetNumber)
            ElseIf sSheetName <> "" Then
                m_oMySheet = Nothing
                m_oMySheet = m_oMyWorkBook.Sheets(sSheetName)
            Else
                m_oMySheet = Nothing
                m_oMySheet = m_oMyWorkBook.ActiveSheet
            End If

            If m_oMySheet Is Nothing Then
                GetSheet = False
            Else
                GetSheet = True
            End If
        Catch ex As Exception
            LogDataNet.Logger.Error(ex, "", 0)
            GetSheet = False
        End Try
    End Function
    ''' <summary>
    ''' Checks only the Worksheets collection, so a chart sheet's name is not found. Found is never
    ''' set, so the Return inside the loop is the only way to get True.
    ''' </summary>
    Public Function Worksheet_Exists(ByVal sWorksheetName As String) As Boolean
        Dim Found As Boolean = False
        Dim oWs As Object
        For Each oWs In m_oMyWorkBook.Worksheets
            If oWs.Name = sWorksheetName Then
                Return True
            End If
        Next
        Return Found
    End Function
#End Region

#Region "Read Column from specific sheet"

    ''' <summary>
    ''' Reads one column of the current sheet into a string array indexed by row number. Both
    ''' optional arguments are ByRef and written back: a start row below 1 becomes 1, and a last row
    ''' below 1 is replaced by the last used row. For example, start row 2 and last row 5 give an
    ''' array of length 6 whose slots 2 to 5 hold cell values, while slots 0 and 1 stay Nothing.
    ''' Returns True even when no sheet is current, in which case the array is untouched.
    ''' </summary>
    Public Function ReadColumn(ByRef sColumn As String, _
                                ByRef sValuesRead() As String, _
                                Optional ByRef iStartAtRow As Integer = 0, _
                                Optional ByRef iLastRowNumber As Integer = 0) As Boolean
        If Not m_oMySheet Is Nothing Then

            Dim iRow As Integer

            If iStartAtRow < 1 Then iStartAtRow = 1 'use heading line ????

            'Read Excel ---------------------------
            Try
                If iLastRowNumber < 1 Then 'get the last row only if we do not have it already!
                    ' UsedRange is read before the last cell is requested, so that SpecialCells
                    ' works on the sheet's current used range. This relies on m_oMyWorkBook and
                    ' m_oMySheet naming the workbook and sheet to read.
                    m_oExcelApp.Workbooks(m_oMyWorkBook.Name).Worksheets(m_oMySheet.Name).UsedRange
                    iLastRowNumber = m_oMySheet.Cells.SpecialCells(xlLastCell).Row
                End If
            Catch ex As Exception
                ' If the last row cannot be found, a message is shown and reading continues with
                ' the last row unchanged. If that value was 0, the array gets one slot and no
                ' cells are read.
                MsgBox("Error: cannot read Excel file. Please make sure the sheet is not protected!")
            End Try

            ReDim sValuesRead(iLastRowNumber)

            ' A numeric column such as "3" is converted to its letter, here "C", and the letter is
            ' written back to the caller's variable through ByRef.
            If IsNumeric(sColumn) Then
                sColumn = Me.ColumnLetter(sColumn)
            End If

            ' The loop runs to the array's upper bound, which equals the last row. Value2 is read
            ' without the date and currency conversion that Value applies. An empty cell yields
            ' Nothing, which is stored as an empty string.
            For iRow = iStartAtRow To sValuesRead.Length - 1
                sValuesRead(iRow) = m_oMySheet.Range(sColumn & CStr(iRow)).Value2
                If sValuesRead(iRow) Is Nothing Then sValuesRead(iRow) = ""
            Next iRow
        End If

        Return True
    End Function

    ''' <summary>
    ''' This DataTable overload appends one table row per sheet row into the table's first column.
    ''' It creates the table when the caller passes Nothing, and adds a column named after the
    ''' column letter when the table has no columns. Rows are added, not replaced, so calling twice
    ''' with the same table doubles its rows. Start row 2 and last row 10 add 9 rows.
    ''' </summary>
    Public Function ReadColumn( _
            ByRef sColumn As String, _
            ByRef dtValuesRead As DataTable, _
            Optional ByRef iStartAtRow As Integer = 0, _
            Optional ByRef iLastRowNumber As Integer = 0) _
            As Boolean

        If Not m_oMySheet Is Nothing Then

            Dim iRow As Integer
            If iStartAtRow < 1 Then iStartAtRow = 1 'use heading line ????

            'Read Excel ***********************************************************************
            Try
                If iLastRowNumber < 1 Then 'get the last row only if we do not have it already!
                    m_oExcelApp.Workbooks(m_oMyWorkBook.Name).Worksheets(m_oMySheet.Name).UsedRange
                    iLastRowNumber = m_oMySheet.Cells.SpecialCells(xlLastCell).Row
                End If
            Catch ex As Exception
                MsgBox("Error: cannot read Excel file. Please make sure the sheet is not protected!")
            End Try
            If IsNumeric(sColumn) Then
                sColumn = Me.ColumnLetter(sColumn)
            End If

            If dtValuesRead Is Nothing Then dtValuesRead = New DataTable
            If dtValuesRead.Columns.Count = 0 Then
                dtValuesRead.Columns.Add(sColumn)
            End If

            Dim idRow As Integer
            Dim oDNewRow As DataRow
            idRow = -1
            For iRow = iStartAtRow To iLastRowNumber
                idRow = idRow + 1
                oDNewRow = dtValuesRead.Rows.Add()
                oDNewRow.Item(0) = m_oMySheet.Range(sColumn & CStr(iRow)).Value2
                If oDNewRow.Item(0) Is Nothing Then oDNewRow.Item(0) = ""
            Next iRow
        End If
        Return True
    End Function
    ''' <summary>
    ''' Shared entry point that reads one column of one sheet of a file into a DataTable through a
    ''' running Excel. The steps run in this order: attach to Excel, starting it when none runs; use
    ''' the workbook if one with that file name is already open, otherwise open it; select the sheet
    ''' by number; read the column from the given row to the last used row; rename the column; close
    ''' the workbook without saving. Each failing step shows a message or logs a warning and returns
    ''' Nothing.
    ''' </summary>
    Public Shared Function ReadCellsFromExcelFile( _
                           ByVal sReadDataFileName As String, _
                           ByVal iSheet As Integer, _
                           ByVal sLoad_List_from_Excel_Auto__ReadLookUpColumn As String, _
                           ByVal iReadStartAtRow As Integer) _
                           As DataTable

        Dim oExcel As New clsExcel

        ' Any result other than 1 stops here, including the process count returned when several
        ' Excel processes run.
        If oExcel.ConnectToExcel(False, True, True) <> 1 Then
            MsgBox("Excel is not running! Open an Excel file and try again.")
            Return Nothing
        End If

        ' Only the file name is compared, because Workbooks looks workbooks up by Name, which has
        ' no folder.
        If oExcel.GetWorkbookAndActiveSheet(System.IO.Path.GetFileName(sReadDataFileName)) = False Then

            If oExcel.OpenWorkbook(sReadDataFileName) = False Then
                LogDataNet.Logger.Warn("Cannot open Excel file: " + sReadDataFileName, "", 0)
                Return Nothing
            End If
        End If
        ' CShort raises an overflow error for sheet numbers above the Int16 range, and nothing
        ' here catches it. A value of 0 or below selects the active sheet.
        If oExcel.GetSheet(CShort(iSheet)) = False Then
            MsgBox("The specified sheet does not exits: " & iSheet.ToString)
            Return Nothing
        End If

        Dim adtExcelData As DataTable = Nothing
        ' adtExcelData starts as Nothing and is created inside ReadColumn through its ByRef
        ' parameter, which is why the next line can rename its only column.
        oExcel.ReadColumn(sLoad_List_from_Excel_Auto__ReadLookUpColumn, adtExcelData, iReadStartAtRow)
        adtExcelData.Columns(0).ColumnName = "Path and File Name"
        ' The workbook is closed by file name even when it was already open before this call, and
        ' any unsaved changes in it are discarded.
        oExcel.CloseWorkbook(sReadDataFileName, False)
        Return adtExcelData


    End Function
    ''' <summary>
    ''' Returns the last used row of a named sheet in the current workbook, found the same way as in
    ''' ReadColumn. Any error gives 1, so a caller looping from row 1 then reads exactly one row.
    ''' </summary>
    Public Function GetLastRow(ByVal sSheetName As String) As Integer
        Try
            m_oExcelApp.Workbooks(m_oMyWorkBook.Name).Worksheets(sSheetName).UsedRange
            Return m_oExcelApp.Workbooks(m_oMyWorkBook.Name).Worksheets(sSheetName).Cells.SpecialCells(xlLastCell).Row
        Catch ex As Exception
            Return 1
        End Try
    End Function
#End Region

#Region "Read Row from specific sheet"
    ''' <summary>
    ''' Row counterpart of ReadColumn: it fills an array indexed by column number from the given
    ''' row, with the same ByRef normalising of the start and last column. ReDim Preserve keeps the
    ''' values already in the caller's array, so slots before the start column keep what they held.
    ''' For example, row "4", start 1 and last column 3 read A4, B4 and C4 into slots 1 to 3.
    ''' </summary>
    Public Function ReadRow(ByRef sRow As String, _
                            ByRef sValuesRead() As String, _
                            Optional ByRef iStartAtColumn As Integer = 0, _
                            Optional ByRef iLastColumnNumber As Integer = 0) As Boolean

        If Not m_oMySheet Is Nothing Then
            Dim iColumn As Integer, sColumn As String

            If iStartAtColumn < 1 Then iStartAtColumn = 1 'use heading line ????

            'Read Excel
            Try
                If iLastColumnNumber < 1 Then 'get the last column only if we do not have it already!
                    m_oExcelApp.Workbooks(m_oMyWorkBook.Name).Worksheets(m_oMySheet.Name).UsedRange
                    iLastColumnNumber = m_oMySheet.Cells.SpecialCells(xlLastCell).Column
                End If
            Catch ex As Exception
                MsgBox("Error: cannot read Excel file. Please make sure the sheet is not protected and that the selection is not a chart!")
            End Try

            ReDim Preserve sValuesRead(iLastColumnNumber)
            For iColumn = iStartAtColumn To sValuesRead.Length - 1
                sColumn = Me.ColumnLetter(iColumn)
                sValuesRead(iColumn) = m_oMySheet.Range(sColumn & sRow).Value2
                If sValuesRead(iColumn) Is Nothing Then sValuesRead(iColumn) = ""
            Next iColumn

        End If
        Return True
    End Function

    ''' <summary>
    ''' This DataTable overload adds exactly one table row per call, holding the cells from the
    ''' start column to the last used column of the given row. Columns are created only when the
    ''' table has none and are sized from that first call, so start 1 and last column 5 give five
    ''' columns. A later call with more cells fails on the extra ones, which are logged and dropped.
    ''' The table must already exist.
    ''' </summary>
    Public Function ReadRow( _
            ByRef sRow As String, _
            ByRef dtValuesRead As DataTable, _
            Optional ByRef iStartAtColumn As Integer = 0, _
            Optional ByRef iLastColumnNumber As Integer = 0) _
            As Boolean
        If Not m_oMySheet Is Nothing Then
            Dim iColumn As Integer, sColumn As String, drFixed As DataRow, idCol As Integer

            If iStartAtColumn < 1 Then iStartAtColumn = 1 'use heading line ????

            Try
                If iLastColumnNumber < 1 Then 'get the last column only if we do not have it already!
                    m_oExcelApp.Workbooks(m_oMyWorkBook.Name).Worksheets(m_oMySheet.Name).UsedRange
                    iLastColumnNumber = m_oMySheet.Cells.SpecialCells(xlLastCell).Column
                End If
            Catch ex As Exception
                MsgBox("Error: cannot read Excel file. Please make sure the sheet is not protected and that the selection is not a chart!")
            End Try

            If dtValuesRead.Columns.Count = 0 Then
                For iColumn = 0 To iLastColumnNumber - iStartAtColumn
                    dtValuesRead.Columns.Add()
                Next
            End If
            drFixed = dtValuesRead.Rows.Add
            idCol = -1
            For iColumn = iStartAtColumn To iLastColumnNumber
                idCol = idCol + 1
                Try
                    sColumn = Me.ColumnLetter(iColumn)
                    drFixed.Item(idCol) = m_oMySheet.Range(sColumn & sRow).Value2
                    If drFixed.Item(idCol) Is Nothing Then drFixed.Item(idCol) = ""
                Catch ex As Exception
                    LogDataNet.Logger.Error(ex, "", 0)
                End Try
            Next iColumn
        End If
        Return True
    End Function


#End Region

#Region "Write to the specific Cell in the specific sheet"
    ''' <summary>
    ''' Fills one cell of the current sheet with a palette colour index and a solid pattern. The
    ''' column may be a letter or a number held as text; a number is turned into its letter and
    ''' written back to the caller.
    ''' </summary>
    Public Sub ColorInterior(ByRef iRow As Integer, _
                            ByRef sColumn As String, _
                            ByRef iColor As Int16)
        If IsNumeric(sColumn) Then
            sColumn = Me.ColumnLetter(sColumn)
        End If

        With m_oMySheet.Range(sColumn & CStr(iRow)).Interior
            .ColorIndex = iColor
            .Pattern = xlSolid
        End With
    End Sub
    ''' <summary>
    ''' In this numeric-column overload, iColor is an index into the workbook's colour palette, not
    ''' an RGB value.
    ''' </summary>
    Public Sub ColorInterior(ByRef iRow As Integer, _
                                ByRef iColumn As Integer, _
                                ByRef iColor As Int16)
        Dim sColumn As String
        sColumn = Me.ColumnLetter(iColumn)
        With m_oMySheet.Range(sColumn & CStr(iRow)).Interior
            .ColorIndex = iColor
            .Pattern = xlSolid
        End With
    End Sub
#End Region

#Region "Helper function"

    ''' <summary>
    ''' Converts a 1-based column number to letters in a base-26 system without a zero digit,
    ''' building the result from the right. Trace for 28: the weight is 1 + 27 Mod 26 = 2, which
    ''' gives B and leaves (28 - 2) \ 26 = 1; the next weight is 1, which gives A and leaves 0, so
    ''' the result is AB. For 26, the first weight is 26, which gives Z and leaves 0. An input of 0
    ''' returns an empty string.
    ''' </summary>
    Public Function ColumnLetter(ByVal ColumnNumber As Integer) As String
        ' Weighting - 1=1,2=26,3=676
        Dim Weight As Long
        Dim ColLetter As String = ""

        While ColumnNumber <> 0
            Weight = 1 + (ColumnNumber - 1) Mod 26
            ColumnNumber = (ColumnNumber - Weight) \ 26
            ColLetter = Chr(64 + Weight) & ColLetter
        End While

        Return ColLetter
    End Function

#End Region

#Region "comment cell in Sheet"
    ''' <summary>
    ''' Returns a cell's comment text, or an empty string when the cell has none. The row and column
    ''' are 1-based numbers on the current sheet.
    ''' </summary>
    Public Function CommentGetText( _
                    ByRef iRow As Integer, _
                    ByRef iColumn As Integer) As String
        If m_oMySheet.Cells(iRow, iColumn).Comment Is Nothing Then
            Return ""
        Else
            Return m_oMySheet.Cells(iRow, iColumn).Comment.Text
        End If
    End Function
    ''' <summary>
    ''' Sets a cell's comment to the given text, replacing any existing one. AddComment is only
    ''' called on a cell that has no comment, so an existing comment is deleted and a new one
    ''' created rather than having its text edited.
    ''' </summary>
    Public Sub CommentAddReplace(ByRef iRow As Integer, _
                            ByRef iColumn As Integer, _
                             ByVal sComment As String)
        'http://www.xtremevbtalk.com/showthread.php?t=108233
        Dim oComm As Object

        oComm = m_oMySheet.Cells(iRow, iColumn).Comment

        If oComm Is Nothing Then

            oComm = m_oMySheet.Cells(iRow, iColumn).AddComment()
            oComm.Text(Text:=sComment)

        Else
            oComm.Delete()

            oComm = m_oMySheet.Cells(iRow, iColumn).AddComment()
            oComm.Text(Text:=sComment)

        End If

    End Sub
#End Region

    ''' <summary>
    ''' Selects a workbook and a sheet by name and reports the outcome as text. It returns "OK" on
    ''' success, "Excel file not found." or "Excel sheet not found." when the matching name is
    ''' empty, and an empty string when a lookup throws, for example for a workbook that isn't open.
    ''' Both fields are cleared first, so a failed step leaves Nothing in the field it was filling.
    ''' </summary>
    Public Function SetWorkbookAndSheet(ByVal sOpenedWorkBookName As String, ByVal sSheetName As String) As String
        Try
            m_oMyWorkBook = Nothing
            m_oMySheet = Nothing

            If sOpenedWorkBookName <> "" Then
                m_oMyWorkBook = m_oExcelApp.Workbooks(sOpenedWorkBookName)
            End If
            If m_oMyWorkBook Is Nothing Then
                Return "Excel file not found."
            End If

            If sSheetName <> "" Then
                m_oMySheet = m_oMyWorkBook.Sheets(sSheetName)
            End If
            If m_oMySheet Is Nothing Then
                Return "Excel sheet not found."
            End If

            Return "OK"

        Catch ex As Exception
            LogDataNet.Logger.Error(ex, "", 0)
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Saves the current workbook under a new path in the xlNormal format, with no passwords and no
    ''' backup. Alerts are off during the save, so an existing file is overwritten without a prompt.
    ''' The previous DisplayAlerts value is restored only after a successful save; when SaveAs
    ''' throws, the error is logged, False is returned and alerts stay off.
    ''' </summary>
    Public Function SaveAs(ByVal sPathAndName As String) As Boolean
        Try
            If m_oMyWorkBook Is Nothing Then
                SaveAs = False
            Else
                'The following 3 statements are for thwarting Excel's auto conversion
                'dialog. The dialog won't open after calling SaveAs command if the statements
                'are in place.
                m_oMyWorkBook.CheckCompatibility = False
                m_oMyWorkBook.DoNotPromptForConvert = True
                Dim bDisplayAlerts As Boolean = CBool(m_oExcelApp.DisplayAlerts)
                m_oExcelApp.DisplayAlerts = False

                m_oMyWorkBook.SaveAs(Filename:=sPathAndName, _
                                FileFormat:=xlNormal, _
                                Password:="", _
                                WriteResPassword:="", _
                                ReadOnlyRecommended:=False, _
                                CreateBackup:=False)

                m_oExcelApp.DisplayAlerts = bDisplayAlerts
                SaveAs = True
            End If
        Catch ex As Exception
            LogDataNet.Logger.Error(ex, "", 0)
            SaveAs = False

        End Try
    End Function

    ''' <summary>
    ''' Reads a workbook file into a DataSet through the Jet OLE DB provider, without Excel. With no
    ''' sheet name, every table the provider lists is loaded into a DataTable of the same name. With
    ''' a sheet name, only that sheet is read. Fill errors are only written to the console, so a
    ''' table that fails to load is simply missing from the result.
    ''' </summary>
    Public Function GetDataFromExcel(ByVal a_sFilepath As String, Optional ByVal sSheetName As String = "") As DataSet
        ''Retrieve Workbooks
        Dim sCon As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + a_sFilepath + ";Extended Properties= Excel 8.0"
        'Create a DataSet object to store the DataReader data....
        Dim ds As DataSet = New DataSet()

        'Create the connection...
        Dim conPath As OleDbConnection = New OleDbConnection(sCon)

        'Open the connection...
        Try
            ' An error opening the connection is only written to the console, and the code carries
            ' on with the connection in whatever state it is in.
            conPath.Open()
        Catch ex As System.Data.OleDb.OleDbException
            Console.WriteLine(ex.Message)
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try

        If sSheetName = "" Then
            'Get the worksheet names of all worksheets.  

            Dim dt As DataTable = New DataTable()
            dt = conPath.GetOleDbSchemaTable(System.Data.OleDb.OleDbSchemaGuid.Tables, Nothing)

            If Not dt Is Nothing OrElse dt.Rows.Count > 0 Then
                For i As Integer = 0 To dt.Rows.Count - 1
                    Try
                        Dim sheetName As String = dt.Rows(i)("table_name").ToString()
                        ' Closing brackets are removed from the table name so that it stays inside
                        ' the square-bracket quoting of the SELECT.
                        Dim sCmd As String = "SELECT * FROM [" + sheetName.Replace("]", "") + "]"

                        ''use Oledb Data Adapter to fill the dataset that will be created automatically
                        Dim da As OleDbDataAdapter = New OleDbDataAdapter(sCmd, conPath)
                        da.Fill(ds, sheetName)
                    Catch ex As DataException
                        Console.WriteLine(ex.Message)
                    Catch ex As Exception
                        Console.WriteLine(ex.Message)
                    End Try
                Next
            End If

            'Close the connection...
            conPath.Close()

            Return ds

        Else
            ' The given name gets "$" appended to address the worksheet, so sheet "Data" becomes
            ' [Data$], while the DataTable keeps the name without the dollar sign.
            Dim sCmd As String = "SELECT * FROM [" + sSheetName.Replace("]", "") + "$]"
            Try
                ''use Oledb Data Adapter to fill the dataset that will be created automatically
                Dim da As OleDbDataAdapter = New OleDbDataAdapter(sCmd, conPath)
                da.Fill(ds, sSheetName)
            Catch ex As DataException
                Console.WriteLine(ex.Message)
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
            'Close the connection...
            conPath.Close()

            Return ds

        End If
    End Function

    ''' <summary>
    ''' Closes the current workbook, saving or discarding changes as asked. The field still points
    ''' at the closed workbook afterwards, so select or open another before further calls. COM
    ''' errors give False without logging.
    ''' </summary>
    Public Function CloseWorkbook(ByVal bSaveChanges As Boolean) As Boolean
        Try
            If m_oMyWorkBook Is Nothing Then
                CloseWorkbook = False
            Else
                m_oMyWorkBook.Close(SaveChanges:=bSaveChanges)
                CloseWorkbook = True
            End If
        Catch
            CloseWorkbook = False
        End Try
    End Function
    ''' <summary>
    ''' Closes a workbook of the current application by its file name. A current workbook must
    ''' exist, even though it need not be the one closed. The folder part of the path is removed
    ''' because Workbooks looks workbooks up by Name.
    ''' </summary>
    Public Function CloseWorkbook(ByVal sWorkBookName As String, ByVal bSaveChanges As Boolean) As Boolean
        Try
            If m_oMyWorkBook Is Nothing Then
                CloseWorkbook = False
            Else
                m_oExcelApp.Workbooks(System.IO.Path.GetFileName(sWorkBookName)).Close(SaveChanges:=bSaveChanges)
                CloseWorkbook = True
            End If
        Catch
            CloseWorkbook = False
        End Try
    End Function

#Region "Export datatable to excel"

    ''' <summary>
    ''' Writes the first table of the DataSet to a new workbook file, using a separate, newly
    ''' created Excel instance that this method also closes, quits and releases. The workbook is
    ''' saved to the path first, then filled with a header row of column captions plus the data,
    ''' formatted, and saved again. Returns True on success; otherwise a_sErrorMessage holds the
    ''' reason and False is returned. The class's three fields are neither read nor changed.
    ''' </summary>
    Public Function ExportToExcel(ByVal a_sFilename As String, ByVal a_sData As System.Data.DataSet, ByVal a_sFileTitle As String, ByRef a_sErrorMessage As String) As Boolean
        a_sErrorMessage = String.Empty
        Dim ret As Boolean = False
        Dim m_Data As DataSet = Nothing
        Try
            m_Data = a_sData
            Dim oExcel As Object = Nothing
            Dim oBook As Object = Nothing
            Dim oSheet As Object = Nothing
            Dim oPasteModule As Object = Nothing
            Try
                oExcel = CreateObject("Excel.Application")
                oExcel.AlertBeforeOverwriting = False
                oExcel.DisplayAlerts = False

                oBook = oExcel.Workbooks.Add(System.Type.Missing)

                ' Saving straight after Add gives the workbook its file name and location, so the
                ' later Save writes the filled sheet to a_sFilename. With alerts off, an existing
                ' file there is replaced without asking.
                oBook.SaveAs(a_sFilename, , , , , , xlNoChange, , , , )

                oSheet = oExcel.ActiveWorkbook.ActiveSheet
                Dim l_sStartRange As String = "A1"
                ' The target range runs from A1 to the last column letter, one row further than
                ' the table has rows to allow for the header. For example, 3 columns and 10 rows
                ' give A1:C11, matching the array from GetData.
                Dim l_sEndRange As String = ColumnLetter(m_Data.Tables(0).Columns.Count)
                Dim l_sEndRangeNumber As String = l_sEndRange + (m_Data.Tables(0).Rows.Count + 1).ToString() ''MAX EXCEL LIMIT

                oPasteModule = oSheet.Range(l_sStartRange, l_sEndRangeNumber)

                ' The cells are set to text format before the values go in, so every value is
                ' stored as the text held in the array and Excel doesn't reinterpret it.
                oSheet.Range("A1", l_sEndRangeNumber).NumberFormat = "@"

                ' Assigning the whole two-dimensional array at once writes every cell in a single
                ' COM call.
                oPasteModule.Value2 = GetData(m_Data.Tables(0))

                oSheet.Range("A1", l_sEndRange + "1").Font.Bold = True
                oSheet.Range("A1", l_sEndRange + "1").HorizontalAlignment = xlCenter
                oSheet.Range(l_sStartRange, l_sEndRangeNumber).EntireColumn.AutoFit()

                If String.IsNullOrEmpty(a_sFileTitle) Then
                    oExcel.Caption = "untitled"
                Else
                    oExcel.Caption = a_sFileTitle
                End If

                oBook.Save()
                ret = True
            Catch excep As COMException
                ' Two COM error codes map to specific messages, one for Excel not being available
                ' and one for too many rows, as the message texts say. Any other code is reported
                ' with its message and number.
                If excep.ErrorCode = -2147221164 Then
                    a_sErrorMessage = "Error in export: Please install Microsoft Office (Excel) to use the Export to Excel feature."
                ElseIf excep.ErrorCode = -2146827284 Then
                    a_sErrorMessage = "Error in export: Excel allows only 65,536 maximum rows in a sheet."
                Else
                    a_sErrorMessage = "Error in export: " & excep.Message & System.Environment.NewLine & " Error: " & excep.ErrorCode
                End If
            Catch exp As Exception
                a_sErrorMessage = "Error in export: " & exp.Message
            Finally
                ' Clean-up runs whether or not the export worked. The workbooks are closed, the
                ' instance quits, the wrappers are released from range up to application, and the
                ' collector runs so that the Excel process can end. Any error during clean-up,
                ' such as oExcel being Nothing when creation failed, is ignored.
                Try
                    If (oBook IsNot Nothing) Then
                        oBook.Close(Nothing, Nothing, Nothing)
                    End If
                    oExcel.Workbooks.Close()
                    oExcel.Quit()
                    If oPasteModule IsNot Nothing Then
                        Marshal.ReleaseComObject(oPasteModule)
                    End If
                    If oSheet IsNot Nothing Then
                        Marshal.ReleaseComObject(oSheet)
                    End If
                    If oBook IsNot Nothing Then
                        Marshal.ReleaseComObject(oBook)
                    End If
                    If oExcel IsNot Nothing Then
                        Marshal.ReleaseComObject(oExcel)
                    End If
                Catch
                End Try
                oSheet = Nothing
                oBook = Nothing
                oExcel = Nothing
                System.GC.Collect()
                System.GC.WaitForPendingFinalizers()
            End Try

        Catch e As Exception
            a_sErrorMessage = "Error in export: " & e.Message
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Builds the object array that ExportToExcel writes: row 0 holds the column captions and row n
    ''' holds table row n - 1, so a table of 10 rows and 3 columns gives an 11 by 3 array. DateTime
    ''' columns become text in the format MM/dd/yy hh:mm tt and string columns lose carriage-return
    ''' characters. DBNull values and all other types pass through unchanged. An exception is
    ''' written to the console, and the partly filled array is returned.
    ''' </summary>
    Private Function GetData(ByVal a_dtData As DataTable) As Object(,)
        Dim results(0 To a_dtData.Rows.Count, 0 To a_dtData.Columns.Count - 1) As Object
        Try
            'add header
            For column As Integer = 0 To a_dtData.Columns.Count - 1
                results(0, column) = a_dtData.Columns(column).Caption
            Next

            Dim dt As DateTime = Nothing
            Dim str As String = String.Empty

            For row As Integer = 1 To a_dtData.Rows.Count
                For column As Integer = 0 To a_dtData.Columns.Count - 1
                    ' dt is compared only by its type, which stays DateTime whatever value it
                    ' holds, so it doubles as the TryParse target. A value that does not parse
                    ' leaves dt at DateTime.MinValue, which is then formatted.
                    If a_dtData.Columns(column).DataType Is dt.[GetType]() Then
                        If a_dtData.Rows(row - 1)(column) IsNot DBNull.Value Then
                            DateTime.TryParse(a_dtData.Rows(row - 1)(column).ToString(), dt)
                            results(row, column) = dt.ToString("MM/dd/yy hh:mm tt")
                        Else
                            results(row, column) = a_dtData.Rows(row - 1)(column)
                        End If
                    ElseIf a_dtData.Columns(column).DataType Is str.[GetType]() Then
                        If a_dtData.Rows(row - 1)(column) IsNot DBNull.Value Then
                            ' Only carriage returns are removed and line feeds stay, so a CR LF
                            ' line break becomes a single line feed in the cell.
                            str = a_dtData.Rows(row - 1)(column).ToString().Replace(ControlChars.Cr, "")
                            results(row, column) = str
                        Else
                            results(row, column) = a_dtData.Rows(row - 1)(column)
                        End If
                    Else
                        results(row, column) = a_dtData.Rows(row - 1)(column)
                    End If
                Next
            Next

        Catch e As Exception
            Console.WriteLine(e.Message)
        End Try

        Return results
    End Function

#End Region


    ''' <summary>
    ''' Kills every process named Excel, including instances this class never touched, without
    ''' saving their workbooks. Returns how many were killed; a process that can't be killed is
    ''' skipped silently.
    ''' </summary>
    Public Function CloseAllExcelSessions() As Int16
        'Close all Excel sessions (not just this one)

        Dim iReturn As Int16 = 0
        Dim p As System.Diagnostics.Process
        For Each p In System.Diagnostics.Process.GetProcessesByName("Excel")
            Try
                p.Kill()
                p.Close()
                iReturn += 1
            Catch ex As Exception
            End Try
        Next
        Return iReturn
    End Function

    ''' <summary>
    ''' Finds this instance's main window by its caption and ends its process. The caption is unique
    ''' only when StartExcel set the GUID caption; for an instance attached through ConnectToExcel,
    ''' another window with the same title may be matched. Nothing becomes IntPtr.Zero, which makes
    ''' EnsureProcessKilled look the window up.
    ''' </summary>
    Public Sub CloseTHISExcelSession()
        'close ONLY this instance (not any other Excel sessions)...
        EnsureProcessKilled(Nothing, m_oExcelApp.caption)
    End Sub

    ''' <summary>
    ''' Ends the process that owns a window; with a zero handle, the window is first looked up by
    ''' exact title with any class. When a process id is found, the process is asked to close its
    ''' main window and is killed if it has not exited when checked, which happens immediately,
    ''' without waiting. Without an id, it falls back to EndTask and throws ApplicationException if
    ''' that fails. A window that can't be found leaves everything as it is.
    ''' </summary>
    Public Sub EnsureProcessKilled(ByVal MainWindowHandle As System.IntPtr, ByVal Caption As String)
        ' Clears the thread's last-error value before the user32 calls.
        SetLastError(0)
        Dim ProcessId As Integer
        If Object.Equals(MainWindowHandle, IntPtr.Zero) Then
            Dim ClassName As String = Nothing
            MainWindowHandle = FindWindow(ClassName, Caption)
        End If
        If Not Object.Equals(MainWindowHandle, IntPtr.Zero) Then
            GetWindowThreadProcessId(MainWindowHandle, ProcessId)
            ' A process id of 0 means the window's owner could not be read, so EndTask is asked to
            ' close the window directly.
            If ProcessId = 0 Then
                'probably on vista, which has enhanced security that prevents normal procedure from working
                If EndTask(MainWindowHandle) = 0 Then
                    Throw New ApplicationException("Failed to close.")
                End If
            Else
                Dim LingeringProcess As Process = Process.GetProcessById(ProcessId)
                LingeringProcess.CloseMainWindow()
                LingeringProcess.Refresh()
                ' Refresh updates the cached process state before HasExited is read, but no time
                ' is allowed for the close to finish.
                If Not LingeringProcess.HasExited Then
                    'hasn't closed gracefully, so kill it
                    LingeringProcess.Kill()
                End If
            End If
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Reads a whole sheet into a DataTable, one table row per sheet row from row 1 to the last
    ''' used row, each running from column A to the last used column. A workbook with that file name
    ''' that is already open is used as is and left open; otherwise the file is opened read-only and
    ''' closed without saving afterwards. Excel is hidden and non-interactive while reading, and
    ''' afterwards is made visible and interactive again whatever its state was before. A workbook
    ''' that can't be opened gives Nothing.
    ''' </summary>
    Public Function ImportSheetData(ByVal sFilePathAndName As String, _
                                ByVal iSheetNumber As Int32) As DataTable
        'this function is OBSOLETE, for back-compatibility:
        Dim bFileWasOpen As Boolean, iRow As Integer

        'This functon returns a datatable 'object' :
        ImportSheetData = New DataTable

        bFileWasOpen = IsFileOpen_SetWorkbook(sFilePathAndName)

        ' OrElse skips opening when the workbook was found already open.
        If (bFileWasOpen OrElse OpenWorkbook(sFilePathAndName, False, True)) = False Then
            Return Nothing
        End If

        '----------

        m_oExcelApp.interactive = False
        ' DisplayAlerts goes through the property, so an error there is logged rather than thrown,
        ' while Interactive and Visible are set on the application directly.
        Me.DisplayAlerts = False
        m_oExcelApp.visible = False

        '----------

        ' A sheet number the workbook lacks gives Nothing, as a workbook that cannot be opened does.
        If GetSheet(iSheetNumber) Then
            'do the following for each row on the sheet, until the last row:
            For iRow = 1 To Me.GetLastRow(m_oMySheet.Name)
                ' Start column 1 reads from column A. The first call sizes the table's columns,
                ' and iRow is converted to text for ReadRow's String row parameter.
                ReadRow(iRow, ImportSheetData, 1)
            Next iRow
        Else
            ImportSheetData = Nothing
        End If

        ' Only a workbook this method opened is closed, so a workbook the user already had open
        ' stays open.
        If bFileWasOpen = False Then CloseWorkbook(False)
        Me.DisplayAlerts = True

        m_oExcelApp.interactive = True
        m_oExcelApp.visible = True
    End Function

    ''' <summary>
    ''' AutoFit ignores merged cells, so the row height is fitted on a temporary unmerged layout.
    ''' The first column is widened to the merged width and the row is auto-fitted; then the width
    ''' and the merge are restored and the row gets the larger of its old and fitted heights. For
    ''' example, in A26:C26 with three columns 10 wide, the text is fitted as if column A were 30
    ''' wide. Errors are swallowed, and one in the middle can leave the range unmerged or the column
    ''' widened.
    ''' </summary>
    Public Sub AutoFitMergedCellRowHeight(ByVal sRange As String)
        'autofit a merged cells range - but keep column the same width
        'Where sRange = "A26:D26" (but put in whatever merged cell is on that row)
        Dim original_column_width As Single, aditional_wide As Single, _
                column_width As Single, original_row_height As Single, _
                    Rng As Object, cel As Object
        Try

            Rng = m_oMySheet.Range(sRange)
            'Range must be merged

            If Rng.MergeCells Then
                ' The merge area of the first cell supplies the row-count and wrap checks, so
                ' those checks see the whole merged block.
                With Rng.Cells(1, 1).MergeArea
                    'Range must be on one row and the wrap text option must be on
                    If .Rows.Count = 1 And .WrapText = True Then
                        'Store the original row height
                        original_row_height = .RowHeight

                        'Get the original column width
                        original_column_width = Rng.ColumnWidth

                        'Sum the width of every cell in the merged range
                        For Each cel In Rng.cells
                            column_width = cel.ColumnWidth + column_width
                        Next

                        'Set the column width to be the sum width of all the cells
                        .MergeCells = False
                        ' Only the first cell's column is widened, so the wrapped text in that
                        ' cell is laid out at the full merged width during AutoFit.
                        .Cells(1).ColumnWidth = column_width

                        'Do the autofit
                        .EntireRow.AutoFit()
                        aditional_wide = .RowHeight

                        'Restore the column width and merge the original
                        .Cells(1).ColumnWidth = original_column_width
                        .MergeCells = True

                        'Set the Row height
                        .RowHeight = IIf(original_row_height > aditional_wide, original_row_height, aditional_wide)
                    End If
                End With
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Sets a column's width in millimetres. ColumnWidth is in character units, so the width is
    ''' tuned by trial: the point distance between this column's left edge and the next column's
    ''' left edge is compared with the target, and the width is stepped by 0.1 until it is within
    ''' 0.1 points. For example, 35 mm is 3.5 cm, about 99.2 points. There is no Try block, so
    ''' ScreenUpdating is switched back on only when the method reaches its end.
    ''' </summary>
    Public Sub SetColumnWidthMM(ByVal ColNo As Long, ByVal mmWidth As Integer)
        Dim nWidth As Single

        ' The upper bound of 255 keeps ColNo + 1, the column whose left edge is read, within 256
        ' columns.
        If ColNo < 1 Or ColNo > 255 Then     'Make sure the column number is valid
            Exit Sub
        End If

        m_oExcelApp.ScreenUpdating = False  'Stop screen updates to prevent screen flickering

        nWidth = m_oExcelApp.CentimetersToPoints(mmWidth / 10)

        'while the space between columns is greater than the wanted width
        Do While m_oMySheet.Columns(ColNo + 1).Left - m_oMySheet.Columns(ColNo).Left - 0.1 > nWidth
            ' Each step changes the width by 0.1 character units and both Left values are re-read
            ' on every pass, so a width far from the target takes many COM round trips.
            m_oMySheet.Columns(ColNo).ColumnWidth = m_oMySheet.Columns(ColNo).ColumnWidth - 0.1     'minus 0.1
        Loop

        'while the space between columns is less than the wanted width
        Do While m_oMySheet.Columns(ColNo + 1).Left - m_oMySheet.Columns(ColNo).Left + 0.1 < nWidth
            m_oMySheet.Columns(ColNo).ColumnWidth = m_oMySheet.Columns(ColNo).ColumnWidth + 0.1    'plus 0.1
        Loop

        m_oExcelApp.ScreenUpdating = True
    End Sub

    Public Sub SetRowHeightMM(ByVal RowNo As Long, ByVal mmHeight As Integer)
        If RowNo < 1 Or RowNo > 65536 Then      'Make sure the row number is valid
            Exit Sub
        End If
        ' RowHeight is already in points, so one conversion from millimetres is enough; rows
        ' outside 1 to 65536 are ignored.
        m_oMySheet.Rows(RowNo).RowHeight = m_oExcelApp.CentimetersToPoints(mmHeight / 10)
    End Sub
    Public Sub ChangeWidthAndHeight()
        SetColumnWidthMM(3, 35) 'Set Column width to 35mm
        SetRowHeightMM(3, 35)   'Set Row height to 35mm
    End Sub

#Region "Dispose"
    ''' <summary>
    ''' Runs the collector twice first so unreferenced wrappers are finalized, then releases sheet,
    ''' workbook and application in child-to-parent order, each only when it is a COM object.
    ''' Excel is not quit here.
    ''' </summary>
    Public Sub Dispose()
        GC.Collect()
        GC.WaitForPendingFinalizers()
        GC.Collect()
        GC.WaitForPendingFinalizers()

        If Not m_oMySheet Is Nothing AndAlso Marshal.IsComObject(m_oMySheet) Then
            System.Runtime.InteropServices.Marshal.ReleaseComObject(m_oMySheet)
        End If
        If Not m_oMyWorkBook Is Nothing AndAlso Marshal.IsComObject(m_oMyWorkBook) Then
            System.Runtime.InteropServices.Marshal.ReleaseComObject(m_oMyWorkBook)
        End If
        If Not m_oExcelApp Is Nothing AndAlso Marshal.IsComObject(m_oExcelApp) Then
            System.Runtime.InteropServices.Marshal.ReleaseComObject(m_oExcelApp)
        End If

        m_oExcelApp = Nothing
        m_oMyWorkBook = Nothing
        m_oMySheet = Nothing

        GC.Collect()
    End Sub
#End Region

    ''' <summary>
    ''' Reports whether a worksheet, workbook or range is protected, judged by the object's
    ''' TypeName; any other object gives False. A sheet counts only when its contents are protected
    ''' and Cells.Locked reads True, which Excel returns when every cell is locked. For a workbook,
    ''' protected structure or any such sheet gives True. For a range, a single cell is checked
    ''' directly and a larger range cell by cell, stopping at the first cell that is locked on a
    ''' protected sheet or lies in a workbook with protected structure.
    ''' </summary>
    Public Function IsProtected(ByVal objXL As Object) As Boolean
        Dim objElement As Object

        ' TypeName returns the COM class name of the late-bound object, such as Worksheet.
        Select Case TypeName(objXL)
            Case "Worksheet"
                ' The sheet object is protected.
                If objXL.ProtectContents _
                       AndAlso objXL.Cells.Locked = True Then Return True
            Case "Workbook"
                ' The workbook structure is protected.
                If objXL.ProtectStructure Then Return True
                ' Check each worksheet in the workbook.
                For Each objElement In objXL.Worksheets
                    ' The sheet object is protected.
                    If objElement.ProtectContents _
                           AndAlso objElement.Cells.Locked = True Then Return True
                Next
            ' A range's Parent is its worksheet and Parent.Parent is its workbook, which is how a
            ' cell reaches the sheet and workbook protection flags.
            Case "Range"
                ' If one cell is in the range, check directly.
                If objXL.Cells.Count = 1 Then
                    ' The cell is locked and the worksheet is protected,
                    ' or the workbook is protected.
                    If (objXL.Locked _
                        And objXL.Parent.ProtectContents) _
                             Or objXL.Parent.Parent.ProtectStructure Then Return True
                Else
                    ' Check every locked cell in the range.                    
                    For Each objElement In objXL
                        ' The cell is locked and the worksheet is protected,
                        ' or the workbook is protected.
                        If (objElement.Locked _
                            And objElement.Parent.ProtectContents) _
                            Or objElement.Parent.Parent.ProtectStructure Then Return True
                    Next
                End If
        End Select

        ' Everything checks out.
        Return False
    End Function

    ''' <summary>
    ''' Creates a separate, visible Excel instance in m_oExcelApp, replacing any reference held
    ''' there without releasing it, and throws when CreateObject gives Nothing.
    ''' </summary>
    Private Sub loadExcel()

        m_oExcelApp = CreateObject("Excel.Application")
        If m_oExcelApp Is Nothing Then
            Throw New Exception("The Excel libarary could not be loaded. You may an incorrect version of Excel installed. Please consult your system administrator. The instantiation failed without an exception.")
        Else
            m_oExcelApp.visible = True
        End If

    End Sub

    ''' <summary>
    ''' Holds the Workbooks collection once test1 has fetched it.
    ''' </summary>
    Dim workbooks As Object

    ''' <summary>
    ''' Reads the application's Workbooks property through reflection, the same property get that
    ''' the rest of the class performs by late binding on Object; it needs m_oExcelApp to be set.
    ''' </summary>
    Public Sub test1()
        workbooks = m_oExcelApp.GetType().InvokeMember("Workbooks", Reflection.BindingFlags.Public Or Reflection.BindingFlags.GetProperty, Nothing, m_oExcelApp, Nothing)
    End Sub


    ''' <summary>
    ''' Gets worksheet.Range(rangeString) by reflection, for an address such as "B7".
    ''' </summary>
    Private Function getRange(ByRef rangeString As String, ByVal worksheet As Object) As Object
        Return worksheet.GetType().InvokeMember("Range", Reflection.BindingFlags.Public Or Reflection.BindingFlags.GetProperty, Nothing, worksheet, New Object() {rangeString})
    End Function

    ''' <summary>
    ''' Builds the address from the column letters and the row number, so "B" and 7 read cell B7,
    ''' and returns the cell's text with surrounding spaces removed.
    ''' </summary>
    Private Function getCellValString(ByRef columnLetter As String, ByRef rowNum As Integer, ByVal workSheet As Object) As String

        Dim singleCell As Object = Nothing
        Dim rangeString As String = columnLetter + rowNum.ToString()

        singleCell = getRange(rangeString, workSheet)

        Return cellToString(singleCell).Trim()

    End Function


    Private Function cellToString(ByVal singleCell As Object) As String
        Dim val As Object = Nothing

        ' Reads Value rather than Value2, so a date cell comes back as a Date and is turned into
        ' text by ToString; an empty cell gives an empty string.
        val = singleCell.GetType().InvokeMember("Value", Reflection.BindingFlags.Public Or Reflection.BindingFlags.GetProperty, Nothing, singleCell, Nothing)
        If val Is Nothing Then
            Return String.Empty
        Else
            Return val.ToString()
        End If

    End Function

End Class
