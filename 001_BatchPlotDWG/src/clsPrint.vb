' Sends print data to a Windows printer, either as raw bytes through the spooler API or as a
' raster image through PrintDocument. For plotting, separate .plt files in a temp spool folder are
' appended into one spliced file. Spooling then sends that file and deletes it. Shared fields hold
' the spool folder, the spliced file name and the image path, so CreateUniqueFileName (called by
' SpliceFiles when no name is set) must run before Spooling can find anything. PrintGraphics
' stores its path before Print raises GraphicPrint.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Drawing.Printing
Imports LogDataNet

Public Class clsPrint
    ''' <summary>
    ''' Sequential Unicode layout of the three string pointers StartDocPrinter reads at level 1; a
    ''' field left Nothing is marshalled as a null pointer.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)>
    Public Structure DOCINFOW
        <MarshalAs(UnmanagedType.LPWStr)> Public pDocName As String
        <MarshalAs(UnmanagedType.LPWStr)> Public pOutputFile As String
        <MarshalAs(UnmanagedType.LPWStr)> Public pDataType As String
    End Structure

    <DllImport("winspool.Drv", EntryPoint:="OpenPrinterW",
    CharSet:=CharSet.Unicode,
    SetLastError:=True, ExactSpelling:=True,
    CallingConvention:=CallingConvention.StdCall)>
    Shared Function OpenPrinter(
    <MarshalAs(UnmanagedType.LPWStr)>ByVal src As String,
    ByRef hPrinter As IntPtr, ByVal pd As Int32) As Boolean
    End Function

    <DllImport("winspool.Drv", EntryPoint:="ClosePrinter",
    CharSet:=CharSet.Unicode,
    SetLastError:=True, ExactSpelling:=True,
    CallingConvention:=CallingConvention.StdCall)>
    Shared Function ClosePrinter(
    ByVal hPrinter As IntPtr) As Boolean
    End Function

    <DllImport("winspool.Drv", EntryPoint:="StartDocPrinterW",
    CharSet:=CharSet.Unicode,
    SetLastError:=True, ExactSpelling:=True,
    CallingConvention:=CallingConvention.StdCall)>
    Shared Function StartDocPrinter(
    ByVal hPrinter As IntPtr, ByVal level As Int32,
    ByRef pDI As DOCINFOW) As Boolean
    End Function

    <DllImport("winspool.Drv", EntryPoint:="EndDocPrinter",
    CharSet:=CharSet.Unicode,
    SetLastError:=True, ExactSpelling:=True,
    CallingConvention:=CallingConvention.StdCall)>
    Shared Function EndDocPrinter(
    ByVal hPrinter As IntPtr) As Boolean
    End Function

    <DllImport("winspool.Drv", EntryPoint:="StartPagePrinter",
    CharSet:=CharSet.Unicode,
    SetLastError:=True, ExactSpelling:=True,
    CallingConvention:=CallingConvention.StdCall)>
    Shared Function StartPagePrinter(
    ByVal hPrinter As IntPtr) As Boolean
    End Function

    <DllImport("winspool.Drv", EntryPoint:="EndPagePrinter",
    CharSet:=CharSet.Unicode,
    SetLastError:=True, ExactSpelling:=True,
    CallingConvention:=CallingConvention.StdCall)>
    Shared Function EndPagePrinter(
    ByVal hPrinter As IntPtr) As Boolean
    End Function

    <DllImport("winspool.Drv", EntryPoint:="WritePrinter",
    CharSet:=CharSet.Unicode,
    SetLastError:=True, ExactSpelling:=True,
    CallingConvention:=CallingConvention.StdCall)>
    Shared Function WritePrinter(
    ByVal hPrinter As IntPtr, ByVal pBytes As IntPtr,
    ByVal dwCount As Int32, ByRef dwWritten As Int32) As Boolean
    End Function

    ''' <summary>
    ''' Opens the printer and brackets one write between StartDoc/StartPage and their matching End
    ''' calls. The nesting ensures each End or Close runs only after its Start succeeded. The result
    ''' is WritePrinter's return value, so it stays False if opening or starting fails. The "RAW"
    ''' data type hands the bytes to the printer unchanged.
    ''' </summary>
    Shared Function SendBytesToPrinter(ByVal szPrinterName As String, ByVal pBytes As IntPtr,
    ByVal dwCount As Int32, ByVal szFileName As String) As Boolean
        Dim hPrinter As IntPtr
        Dim di As DOCINFOW = New DOCINFOW() With {
    .pDocName = szFileName,
    .pDataType = "RAW"
}
        Dim dwWritten As Int32
        Dim bSuccess As Boolean = False

        ' Try opening printer and if successful - do more.
        If OpenPrinter(szPrinterName, hPrinter, 0) Then
            If StartDocPrinter(hPrinter, 1, di) Then
                If StartPagePrinter(hPrinter) Then
                    bSuccess = WritePrinter(hPrinter, pBytes, dwCount, dwWritten)
                    EndPagePrinter(hPrinter)
                End If
                EndDocPrinter(hPrinter)
            End If

            ClosePrinter(hPrinter)
        End If

        If bSuccess = False Then
            Marshal.GetLastWin32Error()
        End If

        Return bSuccess
    End Function

    ''' <summary>
    ''' Reads the whole file into memory and copies it once into an unmanaged block that every copy
    ''' reuses. The block is freed after the loop. Only the last copy's result is returned, and with
    ''' iCopies of 0 or less the loop never runs and False is returned.
    ''' </summary>
    Shared Function SendFileToPrinter(ByVal szPrinterName As String, ByVal szFileName As String, ByRef iCopies As Int32) As Boolean

        Logger.Info("PrinterName: " & szPrinterName, "", 0)
        Logger.Info("FileName: " & szFileName, "", 0)

        Dim fs = New FileStream(szFileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
        Dim bytes = New BinaryReader(fs).ReadBytes(fs.Length)
        fs.Close()

        ' Open the file.
        Dim pUnmanagedBytes As IntPtr
        Dim bSuccess As Boolean

        pUnmanagedBytes = Marshal.AllocCoTaskMem(bytes.Length)
        Marshal.Copy(bytes, 0, pUnmanagedBytes, bytes.Length)

        ' Send the file to the printer.
        For i As Int32 = 1 To iCopies
            bSuccess = SendBytesToPrinter(szPrinterName, pUnmanagedBytes, bytes.Length, szFileName)
        Next

        Marshal.FreeCoTaskMem(pUnmanagedBytes)

        Return bSuccess
    End Function
    ''' <summary>
    ''' Copies the file onto the printer name as if it were a file path, once per copy, through
    ''' late-bound FileSystemObject. Any error from Copyfile propagates, and otherwise True is
    ''' returned.
    ''' </summary>
    Shared Function SendFileToPrinternew(ByVal szPrinterName As String, ByVal szFileName As String, ByRef iCopies As Int32) As Boolean

        Dim objFSO = CreateObject("Scripting.FileSystemObject")

        ' Send the file to the printer.
        For i As Int32 = 1 To iCopies
            objFSO.Copyfile(szFileName, szPrinterName, True)
        Next

        Return True
    End Function

    Shared Function SendStringToPrinter(ByVal szPrinterName As String, ByVal szString As String) As Boolean
        Dim pBytes As IntPtr
        Dim dwCount As Int32

        ' How many characters are in the string?
        dwCount = szString.Length
        ' Assume that the printer is expecting ANSI text, and then convert
        ' the string to ANSI text.
        pBytes = Marshal.StringToCoTaskMemAnsi(szString)

        ' The block is freed only after the synchronous send has returned.
        Dim bSuccess As Boolean = SendBytesToPrinter(szPrinterName, pBytes, dwCount, "Send String")

        Marshal.FreeCoTaskMem(pBytes)
        Return bSuccess
    End Function

    ''' <summary>
    ''' GetTempPath ends in a separator and this value adds one more, so code below can append a
    ''' file name directly.
    ''' </summary>
    Public Shared m_sSpoolPath As String = Path.Combine(Path.GetTempPath(), "spool\")
    ''' <summary>
    ''' Every spliced file name starts with this prefix; it is how spliced output is told apart from
    ''' incoming .plt files.
    ''' </summary>
    Private Shared m_sSplicedFilePattern As String = "$__TEMP__oo"
    ''' <summary>
    ''' Empty until CreateUniqueFileName finds a free name; Spooling keeps it after deleting the
    ''' file so appends recreate the same file.
    ''' </summary>
    Private Shared m_sSplicedFileName As String
    Private Shared m_sPathFileNameExt As String

    ''' <summary>
    ''' Creates the spool folder if it is missing, and returns True because there is then nothing to
    ''' delete. Otherwise it deletes only files named with the splice prefix and a .plt extension.
    ''' Any exception yields False.
    ''' </summary>
    Public Shared Function DeleteSplicedFiles() As Boolean
        Try
            If Not Directory.Exists(m_sSpoolPath) Then
                Directory.CreateDirectory(m_sSpoolPath)
                Return True
            End If

            For Each sFile In Directory.GetFiles(clsUtil.Path_FixTrailingSeparator(m_sSpoolPath, ""), m_sSplicedFilePattern & "*.plt")
                File.Delete(sFile)
            Next

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Each "*" in the pattern becomes the counter. For example, pattern "*" gives
    ''' "$__TEMP__oo1.plt", then "$__TEMP__oo2.plt", until a name not in the spool folder is found.
    ''' If all 1000 exist, the previous name is kept.
    ''' </summary>
    Public Shared Sub CreateUniqueFileName(ByVal sPattern As String)
        Try
            Dim sFileName As String

            For i As Integer = 1 To 1000
                sFileName = (m_sSplicedFilePattern & sPattern).Replace("*", i) & ".plt"

                If Not File.Exists(clsUtil.Path_FixTrailingSeparator(m_sSpoolPath, "") & sFileName) Then
                    m_sSplicedFileName = sFileName
                    Return
                End If
            Next
        Catch ex As Exception
            m_sSplicedFileName = ""
        End Try
    End Sub

    ''' <summary>
    ''' Sums the sizes of all files in the spool folder, but only when the spliced file already
    ''' exists. A missing folder is created instead.
    ''' </summary>
    Private Shared Sub CheckFileSize(ByVal sPrinterName As String)
        If Not Directory.Exists(m_sSpoolPath) Then
            Directory.CreateDirectory(m_sSpoolPath)
            Return
        End If

        Dim files As String() = Directory.GetFiles(m_sSpoolPath, "*.*")
        Dim iFileSize As Long

        If File.Exists(m_sSpoolPath & m_sSplicedFileName) = False Then Return

        For i As Int32 = 0 To UBound(files)
            iFileSize += New FileInfo(files(i)).Length
        Next

        ' The total counts every file in the spool folder, including the spliced file. Above
        ' 375,000,000 bytes the spliced file is sent and, once the printer took it, deleted; its
        ' name is kept so the next append creates it again.
        If iFileSize > 375000000 Then
            Spooling(sPrinterName)
            Return
        End If
    End Sub

    ''' <summary>
    ''' Appends every .plt file in the spool folder that is not a spliced file to the spliced file,
    ''' deleting each source after it is copied. The size check runs first, so the limit applies to
    ''' the folder as it was before this round's appends. A missing folder returns without splicing.
    ''' </summary>
    Public Shared Sub SpliceFiles(ByVal sPrinterName As String)
        If m_sSplicedFileName = "" Then CreateUniqueFileName("*")

        If Not Directory.Exists(m_sSpoolPath) Then Return

        CheckFileSize(sPrinterName)

        Dim files As String() = Directory.GetFiles(m_sSpoolPath, "*.plt")

        ' Files are appended in the order GetFiles returns them.
        For Each sFile As String In files.Where(Function(x) x.Contains(m_sSplicedFilePattern) = False)
            Logger.Info("File: " & sFile, "", 0)
            Logger.Info("SpoolPath \ SplicedFileName: " & clsUtil.Path_FixTrailingSeparator(m_sSpoolPath, "") & m_sSplicedFileName, "", 0)
            Call DoSpliceFiles(sFile, clsUtil.Path_FixTrailingSeparator(m_sSpoolPath, "") & m_sSplicedFileName)
            Call File.Delete(sFile)
        Next
    End Sub

    ''' <summary>
    ''' Append opens an existing file positioned at its end, so each call adds the input after what
    ''' is already there; Create starts a new file.
    ''' </summary>
    Private Shared Sub DoSpliceFiles(ByRef sFileIn As String, ByRef sFileOut As String)
        Dim fileIn As Byte() = System.IO.File.ReadAllBytes(sFileIn)
        Dim objR As FileStream

        If File.Exists(sFileOut) Then
            objR = New FileStream(sFileOut, FileMode.Append, FileAccess.Write)
        Else
            objR = New FileStream(sFileOut, FileMode.Create, FileAccess.Write)
        End If

        objR.Write(fileIn, 0, fileIn.Length)
        objR.Close()
    End Sub

    ''' <summary>
    ''' False when the printer did not take the spliced file. The spliced file is deleted only once
    ''' it was taken, so a failed send keeps the plot data. With no spliced file nothing is left to
    ''' send (a plot sent by CheckFileSize was taken then).
    ''' </summary>
    Public Shared Function Spooling(ByVal sPrinterName As String) As Boolean
        ' Relies on m_sSpoolPath ending with a separator for this concatenation.
        If File.Exists(m_sSpoolPath & m_sSplicedFileName) Then
            If Not SendFileToPrinter(sPrinterName, m_sSpoolPath & m_sSplicedFileName, 1) Then Return False
            File.Delete(m_sSpoolPath & m_sSplicedFileName)
            Return True
        End If

        Logger.Info("Plot file not found. Verify that the selected plotter functions correctly. PrinterName: " & sPrinterName, "", 0)
        Return True
    End Function

    ''' <summary>
    ''' The path goes into a shared field because the PrintPage handler cannot receive it as an
    ''' argument. The handler is added before Print and removed after it, so repeated successful
    ''' calls do not attach it twice. Errors are logged and reported as False.
    ''' </summary>
    Public Shared Function PrintGraphics(ByVal sPathFileNameExt As String, ByVal sPrinterName As String, ByVal sPaperName As String, ByVal bLandscape As Boolean) As Boolean
        m_sPathFileNameExt = sPathFileNameExt
        Try
            AddHandler PrintDocument1.PrintPage, AddressOf GraphicPrint

            PrintDocument1.PrinterSettings.PrinterName = sPrinterName
            Dim objPrinterSetting = New PageSetupDialog()
            ' The orientation is set before printing: a change inside PrintPage comes too late for
            ' the page being printed.
            PrintDocument1.DefaultPageSettings.Landscape = bLandscape
            ' Matches the paper by PaperKind name, so "A4" selects a size whose Kind is A4. If
            ' several match, the last one wins; if none matches, the printer's default paper is
            ' kept.
            For i As Int32 = 0 To PrintDocument1.PrinterSettings.PaperSizes.Count - 1
                If PrintDocument1.PrinterSettings.PaperSizes(i).Kind.ToString() = sPaperName Then
                    PrintDocument1.DefaultPageSettings.PaperSize = PrintDocument1.PrinterSettings.PaperSizes(i)
                End If
            Next
            ' Print raises PrintPage synchronously, so GraphicPrint has run when this returns.
            PrintDocument1.Print()
            RemoveHandler PrintDocument1.PrintPage, AddressOf GraphicPrint 'clean-up 
            Return True
        Catch ex As Exception
            Logger.Error(ex, "", 0)
            Return False
        End Try
    End Function

    Friend Shared WithEvents PrintDocument1 As New System.Drawing.Printing.PrintDocument

    ''' <summary>
    ''' Converts pixels to hundredths of an inch, the unit of MarginBounds. For example, 3000 px at
    ''' 300 dpi gives 1000, and with a margin width of 650 the factor xc is about 1.54.
    ''' </summary>
    Private Shared Sub GraphicPrint(sender As Object, e As System.Drawing.Printing.PrintPageEventArgs)
        Dim image = Global.System.Drawing.Image.FromFile(m_sPathFileNameExt)
        Dim imgWidth As Double = image.Width * 100 / image.HorizontalResolution
        Dim imgHeight As Double = image.Height * 100 / image.VerticalResolution

        Dim xc As Double = imgWidth / e.MarginBounds.Width
        Dim yc As Double = imgHeight / e.MarginBounds.Height
        ' Both sides are divided by the larger factor, so both fit, keeping the aspect ratio. Images
        ' within the margins are drawn at natural size and never enlarged.
        If xc > 1 Or yc > 1 Then
            If xc > yc Then
                imgWidth = imgWidth / xc
                imgHeight = imgHeight / xc
            Else
                imgWidth = imgWidth / yc
                imgHeight = imgHeight / yc
            End If
        End If

        ' The page being printed keeps the orientation set before Print (bLandscape): a change here
        ' comes too late for it. PrintPage never sets HasMorePages, so each Print call produces one
        ' page.
        If image.Width > image.Height Then
            e.PageSettings.Landscape = True
        Else
            e.PageSettings.Landscape = False
        End If
        ' The image is drawn from the page origin, at the size computed above.
        e.Graphics.DrawImage(image, 0, 0, CInt(imgWidth), CInt(imgHeight))
    End Sub
End Class
