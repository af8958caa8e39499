Imports System
Imports System.IO
Imports Microsoft.VisualBasic
Imports System.Text
Imports System.Collections
Imports System.Globalization
Imports System.Threading
Imports LogDataNet


''' <summary>
''' Miscelaneous utilities
''' </summary>
Public Class clsUtil

    ''' <summary>
    ''' Determines the amount of instances running of process sProcessName
    ''' </summary>
    ''' <param name="sProcessName"></param>
    ''' <returns>Amount of instances of process running.<br/> 0 if not running</returns>
    ''' <remarks></remarks>
    Public Shared Function IsProcessRunning(sProcessName As String) As Integer
        ' GetProcessesByName returns an empty array when nothing matches, UBound of that is -1, so
        ' the count is 0.
        Return UBound(Process.GetProcessesByName(sProcessName)) + 1
    End Function

    ''' <summary>
    ''' Kills all processes with name sProcessName
    ''' </summary>
    ''' <param name="sProcessName"></param>
    ''' <remarks></remarks>
    Public Shared Sub ProcessKillByName(sProcessName As String)
        Dim AllProcess As Process() = Process.GetProcessesByName(sProcessName)

        ' If Ubound >= 0 at least one Process is running.
        If UBound(AllProcess) >= 0 Then
            For Each oProcess As Process In AllProcess
                ' Kill only requests termination and does not wait for the process to exit.
                oProcess.Kill()
            Next
        End If
    End Sub

    ''' <summary>
    ''' [Get property] Returns machine user (Desktop user)
    ''' </summary>
    ''' <returns>user.name</returns>
    ''' <remarks></remarks>
    Public Shared Function GetUserName() As String
        Return Environment.UserName
    End Function

    ''' <summary>
    ''' [Get property] Return machine name
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetMachineName() As String
        Return Environment.MachineName
    End Function

    ''' <summary>
    ''' Returns current process app folder path. Ex.: C:\MyApp\ 
    ''' </summary>
    ''' <returns>Path with Trailing bckSlash</returns>
    ''' <remarks></remarks>
    Public Shared Function GetApplicationDirectoryPath() As String
        Return Path_FixTrailingSeparator(My.Application.Info.DirectoryPath, "")
    End Function


    ''' <summary>
    ''' Waits until the file exists, retrying.
    ''' </summary>
    ''' <param name="pathAndFileName">Path and File name to check the existance for.</param>
    ''' <param name="exReturn">Returns Nothing if the file exists.<br/>If an exception occurred, returns last exception</param>
    ''' <param name="retryCount">Retry count. Default = 50</param>
    ''' <param name="msWaitBeforeEachRetry">Wait time before each retry. Default = 300 ms</param>
    ''' <returns>True if the file exists.</returns>
    ''' <remarks></remarks>
    Public Shared Function FileExistsRetry(pathAndFileName As String, ByRef exReturn As Exception, Optional ByVal retryCount As Integer = 50, Optional msWaitBeforeEachRetry As Integer = 300) As Boolean
        Dim bFileExists As Boolean = False

        ' With retryCount 0 or less no check is made, False is returned and exReturn is left
        ' unchanged. With the defaults the longest wait is 50 × 300 ms, about 15 s.
        For retry As Integer = 0 To retryCount - 1
            Try
                bFileExists = File.Exists(pathAndFileName)
                If bFileExists Then
                    ' exReturn is cleared only when the file is found. A timeout with no exception
                    ' leaves the value it had on entry.
                    exReturn = Nothing
                    Exit For
                Else
                    Threading.Thread.Sleep(msWaitBeforeEachRetry)
                End If
            Catch ex As Exception
                exReturn = ex
                ' The last failed attempt skips the sleep, so the call returns without the extra
                ' wait.
                If retry = (retryCount - 1) Then
                    Exit For
                Else
                    Threading.Thread.Sleep(msWaitBeforeEachRetry)
                End If
            End Try
        Next
        Return bFileExists
    End Function

    Public Shared Function FileExistsPatternRetry(ByVal path As String, ByVal fileName As String, Optional ByVal retryCount As Integer = 100, Optional msWaitBeforeEachRetry As Integer = 300) As String()
        For retry As Integer = 0 To retryCount - 1
            Try
                ' fileName is a search pattern, so wildcards match, and the full paths of every
                ' match are returned. With the defaults the call gives up after at least 100 × 300
                ' ms, about 30 s.
                Dim files() As String = Directory.GetFiles(path, fileName, SearchOption.TopDirectoryOnly)
                If files.Length > 0 Then
                    Return files
                End If

            Catch ex As Exception
                If retry = (retryCount - 1) Then
                    Exit For
                Else
                    Threading.Thread.Sleep(msWaitBeforeEachRetry)
                End If
            End Try

            Threading.Thread.Sleep(msWaitBeforeEachRetry)
        Next
        ' Nothing, not an empty array, signals that no match was found.
        Return Nothing
    End Function

    ''' <summary>
    ''' Will try to move file.
    ''' </summary>
    ''' <param name="retryOnExceptionTypes"></param>
    ''' <param name="fullPathSourceFileName"></param>
    ''' <param name="fullPathDestFileName"></param>
    ''' <param name="deleteIfExits"></param>
    ''' <param name="retryCount">Retry Count. Default=50</param>
    ''' <param name="msWaitBeforeEachRetry">Wait beftore each retry. Default = 300 ms</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function FileMoveRetry(ByVal retryOnExceptionTypes As List(Of Type), ByVal fullPathSourceFileName As String, ByVal fullPathDestFileName As String, ByVal deleteIfExits As Boolean, Optional ByVal retryCount As Integer = 50, Optional msWaitBeforeEachRetry As Integer = 300) As Boolean
        For retry As Integer = 0 To retryCount - 1
            Try
                If deleteIfExits Then
                    If File.Exists(fullPathDestFileName) Then
                        ' File.Move fails when the destination exists, so it is deleted first when
                        ' that is allowed.
                        File.Delete(fullPathDestFileName)
                    End If
                End If
                File.Move(fullPathSourceFileName, fullPathDestFileName)
                Return True
            Catch ex As Exception
                ' Only the exception types in retryOnExceptionTypes (or types derived from them)
                ' are retried; any other error, or the last attempt, returns False with no sleep.
                If retry = (retryCount - 1) OrElse Not retryOnExceptionTypes.Exists(Function(oType) oType.IsInstanceOfType(ex)) Then
                    Exit For
                End If
            End Try
            Thread.Sleep(msWaitBeforeEachRetry)
        Next
        Return False
    End Function

    ''' <summary>
    ''' Check if bit iBitnum is set in iNumber
    ''' </summary>
    ''' <param name="iNumber"></param>
    ''' <param name="iBitnum"></param>
    ''' <returns>True if bit iBitnum is set in iNumber, False otherwise</returns>
    ''' <remarks></remarks>
    Public Shared Function BitIsSet(iNumber As Integer, iBitnum As Integer) As Boolean
        ' VB masks the shift count to its low 5 bits for Integer, so iBitnum 32 acts as 0.
        ' Example: BitIsSet(5, 2) gives 5 And 4 = 4, so True.
        Return CBool(iNumber And 1 << iBitnum)
    End Function

    ''' <summary>
    ''' Return Max value between parameters passed
    ''' </summary>
    ''' <param name="Items"></param>
    ''' <returns>Doble</returns>
    ''' <remarks></remarks>
    Public Shared Function Max(ByVal ParamArray Items() As Double) As Double
        ' // Assume the first element in the array is the highest
        Dim mx As Double = Items(0)
        Dim Loop1 As Integer = 0

        For Each i As Double In Items
            If i > mx Then mx = i
            Loop1 += 1
        Next
        Return mx
    End Function

    ''' <summary>
    ''' Return Min value between parameters passed
    ''' </summary>
    ''' <param name="Items"></param>
    ''' <returns>Double</returns>
    ''' <remarks></remarks>
    Public Shared Function Min(ByVal ParamArray Items() As Double) As Double
        ' // Assume the first element in the array is the lowest
        Dim MN As Double = Items(0)
        Dim Loop1 As Integer = 0

        For Each i As Double In Items
            If i < MN Then MN = i
            Loop1 += 1
        Next
        Return MN
    End Function



    Public Shared Function BetterCInt(ByVal oExpression As Object) As Integer
        If IsDBNull(oExpression) Then
            Return 0
        ElseIf Not IsNumeric(oExpression) Then
            Return 0
        Else
            ' The implicit conversion rounds halves to even, so "2.5" returns 2. Nothing fails
            ' IsNumeric and returns 0.
            Return oExpression
        End If
    End Function

    ''' <summary>
    ''' If oExpression is nothing return String.Empty <br/>
    ''' if oExpression is oTestValue then return oValuetrue <br/>
    ''' else sValueFalse
    ''' </summary>
    ''' <param name="oExpression"></param>
    ''' <param name="oTestValue"></param>
    ''' <param name="oValueTrue"></param>
    ''' <param name="sValueFalse"></param>
    ''' <returns>oValueTrue or sValueFalse</returns>
    ''' <remarks></remarks>
    Public Shared Function IIFStr(ByVal oExpression As Object, ByVal oTestValue As Object, ByVal oValueTrue As Object, ByVal sValueFalse As String) As Object
        If oExpression Is Nothing Then
            Return String.Empty
        ElseIf Object.Equals(oExpression, oTestValue) Then
            Return oValueTrue
        Else
            Return sValueFalse
        End If
    End Function

    Public Shared Function BetterCDbl(ByVal oExpression As Object) As Double
        If oExpression Is Nothing OrElse IsDBNull(oExpression) OrElse oExpression.ToString = String.Empty Then
            Return 0.0
        Else
            Return oExpression
        End If
    End Function

    Public Shared Function BetterCBool(ByVal oExpression As Object) As Boolean
        If oExpression Is Nothing OrElse IsDBNull(oExpression) OrElse oExpression.ToString = String.Empty Then
            Return False
        Else
            Return oExpression
        End If
    End Function


    ''' <summary>
    ''' Returns the current date and time as a string formatted MM-dd-yyyy HH:m:ss
    ''' </summary>
    ''' <param name="dummy"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function DateTimeMM_dd_yyyy(ByVal dummy As String) As String
        ' dummy is not read. It only separates this String-returning overload from the
        ' Date-returning one.
        Dim iFormatProvider As System.IFormatProvider
        Dim myDT As Date = Date.Now
        ' The round trip through the current culture's string form drops the sub-second part.
        myDT = Convert.ToDateTime(myDT.ToString)
        ' "m" leaves the minute unpadded, so minute 5 prints as 5, not 05.
        ' ":" in a format is the culture's time separator, so the invariant one (":") is used.
        Dim mySdt As String = myDT.ToString("MM-dd-yyyy HH:m:ss", CultureInfo.InvariantCulture)
        iFormatProvider = New CultureInfo("en-US", True)
        Date.ParseExact(mySdt, "MM-dd-yyyy HH:m:ss", iFormatProvider)
        Return mySdt
    End Function


    ''' <summary>
    ''' Get Date to be inserted in the sql server.
    ''' </summary>
    ''' <returns>Date formated usable by the SqlServer database</returns>
    ''' <remarks></remarks>
    Public Shared Function DateTimeMM_dd_yyyy() As Date
        Dim iFormatProvider As System.IFormatProvider
        Dim myDT As Date = Date.Now
        myDT = Convert.ToDateTime(myDT.ToString)
        ' ":" in a format is the culture's time separator, so the invariant one (":") is used.
        Dim mySdt As String = myDT.ToString("MM-dd-yyyy HH:m:ss", CultureInfo.InvariantCulture)
        iFormatProvider = New CultureInfo("en-US", True)
        ' The returned Date is whole seconds only.
        Return Date.ParseExact(mySdt, "MM-dd-yyyy HH:m:ss", iFormatProvider)
    End Function


    Public Shared Function Date_yyyy_MM_dd_HH_m_ss(ByRef dDate As Date) As String
        Dim myDT As Date = dDate
        myDT = Convert.ToDateTime(myDT.ToString)
        ' This is a 24-hour, year-first form that sorts as text.
        Dim mySdt As String = myDT.ToString("yyyy-MM-dd HH:mm:ss")
        Return mySdt
    End Function

    Public Shared Function Date_yyyy_MM_dd(ByRef dDate As Date) As String
        Dim myDT As Date = dDate
        ' ToShortDateString drops the time, so only the date part is formatted.
        Dim mySdt As String = Convert.ToDateTime(myDT.ToShortDateString.ToString).ToString("yyyy-MM-dd")
        Return mySdt
    End Function


    Public Shared Function DateMM_dd_yyyy(ByRef dDate As Date) As String
        Dim myDT As Date = dDate
        myDT = Convert.ToDateTime(myDT.ToString)
        Dim mySdt As String = myDT.ToString("MM-dd-yyyy")
        Return mySdt
    End Function


    Public Shared Function Date_dd_MM_yy(ByRef dDate As Date) As String
        Dim myDT As Date = dDate
        myDT = Convert.ToDateTime(myDT.ToString)
        Dim mySdt As String = myDT.ToString("dd-MM-yy")
        Return mySdt
    End Function


    Public Shared Function Date_dd__MM__yyyy(ByRef dDate As Date) As String
        ' The output is month first, MM/dd/yyyy, and the "/" follows the current culture's date
        ' separator.
        Dim sdt As String = Date.Parse(dDate.ToString(), System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat).ToString("MM/dd/yyyy")
        Return sdt
    End Function


    Public Shared Function DateMMddyyyy(ByRef dDate As Date) As String
        ' The "/" in a custom format string becomes the current culture's date separator, so both
        ' "/" and "-" are stripped to leave eight digits, MMddyyyy.
        Dim sdt As String = Date.Parse(dDate.ToString(), System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat).ToString("MM/dd/yyyy").Replace("/", "").Replace("-", "")
        Return sdt
    End Function


    Public Shared Function Date_d_MMM_yyyy(ByRef dDate As Date) As String
        ' The output is the same eight-digit MMddyyyy form as DateMMddyyyy.
        Dim sdt As String = Date.Parse(dDate.ToString(), System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat).ToString("MM/dd/yyyy").Replace("/", "").Replace("-", "")
        Return sdt
    End Function


    ''' <summary>
    ''' Replaces nulls or nothing in the passed object
    ''' </summary>
    ''' <param name="o"></param>
    ''' <returns>If Null or Nothing return "", o otherwise</returns>
    ''' <remarks></remarks>
    Public Shared Function FixNullNothing(ByRef o As Object) As Object
        If IsDBNull(o) Or IsNothing(o) Then
            Return ""
        End If
        Return o
    End Function

    ''' <summary>
    ''' Fixes string to be used in db
    ''' </summary>
    ''' <param name="s"></param>
    ''' <returns>String.empty if is nothing<br/>s otherwise</returns>
    ''' <remarks></remarks>
    Public Shared Function BetterToString(ByRef s As String) As String
        If s Is Nothing Then
            Return String.Empty
        End If
        Return s
    End Function

    Public Shared Function GetValue(Of T)(ByVal value As Object) As T
        Dim returnvalue As T
        If value Is Nothing OrElse value Is DBNull.Value Then
            ' Nothing here yields the default of T: 0 for numbers, Nothing for reference types.
            Return Nothing
        Else
            Try
                returnvalue = CType(value, T)
            Catch ex As Exception
                LogDataNet.Logger.Error(ex, "", 0)
            End Try

        End If
        Return returnvalue
    End Function

    ''' <summary>
    ''' Rounds up a Double to lngPlaces
    ''' </summary>
    ''' <param name="dblOrig"></param>
    ''' <param name="lngPlaces"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function dRound(ByVal dblOrig As Double, Optional ByVal lngPlaces As Long = 0) As Double
        ' Zero must return early, because dblOrig / Math.Abs(dblOrig) would be 0 / 0, which is
        ' NaN.
        If dblOrig = 0 Then Return 0
        ' Adding 0.500001 before Int rounds halves away from zero and absorbs binary error such as
        ' 234.4999999. Example: dRound(2.345, 2) gives 234.5 + 0.500001, Int 235, so 2.35. The
        ' sign is put back by dblOrig / Abs(dblOrig), so -2.345 gives -2.35.
        Return Int((Math.Abs(dblOrig) * 10 ^ lngPlaces) + 0.500001) / 10 ^ lngPlaces * (dblOrig / Math.Abs(dblOrig))
    End Function

    ''' <summary>
    ''' dVal / dMultiplier, rounded up to integer, multiplied by dMultiplier
    ''' </summary>
    ''' <param name="dVal"></param>
    ''' <param name="dMultiplier"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CeilingMultiplier(ByVal dVal As Double, ByVal dMultiplier As Double) As Double
        ' The result rounds toward positive infinity. (7, 5) gives 10, and (-7, 5) gives -5. A
        ' zero multiplier gives NaN.
        Return (Math.Ceiling(dVal / dMultiplier)) * dMultiplier
    End Function


    ''' <summary>
    ''' Returns a path with trailler separator
    ''' </summary>
    ''' <param name="sPath"></param>
    ''' <param name="sPathSeparator"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function Path_FixTrailingSeparator(ByVal sPath As String, Optional ByVal sPathSeparator As String = "") As String
        If sPathSeparator = "" Then
            sPathSeparator = Path.DirectorySeparatorChar.ToString
        End If

        ' Right of an empty path is "", so an empty path becomes just the separator.
        If Right(sPath, 1) = sPathSeparator Then
            Return sPath
        Else
            Return sPath & sPathSeparator
        End If
    End Function

    ''' <summary>
    ''' Create Directory sDirName
    ''' </summary>
    ''' <param name="sDirName">Full Path Directory Name</param>
    ''' <returns>True if Directory already exists or was created<br/>
    ''' False if cannot be created</returns>
    ''' <remarks></remarks>
    Public Shared Function CreateDirectory(sDirName As String) As Boolean
        Try
            ' This does not throw when the directory already exists, so True also covers that
            ' case.
            Directory.CreateDirectory(sDirName)
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function


    ''' <summary>
    ''' Returns a path filename unique on directory 
    ''' </summary>
    ''' <param name="sPathAndFileName">Path and File Name</param>
    ''' <param name="sExtention">File extension</param>
    ''' <returns>string pathandfilename with an increment number to be unique</returns>
    ''' <remarks>If returns sPathAndFileName it is unique, if returns string.empty an error occurred</remarks>
    Public Shared Function Find_Unique_FileName(sPathAndFileName As String, sExtention As String) As String
        Try
            Dim iUniqueFileNum As Integer = 1
            If Dir(sPathAndFileName + sExtention, FileAttribute.Normal) = "" Then
                Return sPathAndFileName
            Else
                While True
                    ' The number is appended with no separator, and the extension is not part of
                    ' the result. "report" becomes "report1", then "report2".
                    If Dir(sPathAndFileName & iUniqueFileNum & sExtention, FileAttribute.Normal) = "" Then
                        Return sPathAndFileName & iUniqueFileNum
                    End If
                    iUniqueFileNum += 1
                End While
            End If

        Catch ex As Exception
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Sleeps for iMilliSeconds keeping the UI responsive
    ''' </summary>
    ''' <param name="iMilliSeconds"></param>
    ''' <remarks></remarks>
    Public Shared Sub ResponsiveSleep(ByRef iMilliSeconds As Integer)
        ' The Double bound is converted to Integer with banker's rounding, so the wait moves in
        ' 500 ms steps. 1250 gives 2 loops, 1750 gives 4, and anything up to 250 gives none.
        ' DoEvents between sleeps keeps the form repainting.
        For Loops As Integer = 1 To iMilliSeconds / 500
            System.Threading.Thread.Sleep(500)
            Application.DoEvents()
        Next
    End Sub

    Public Shared Function NumberDecimalSeparatorEnsured(value As String) As String
        ' useUserOverride False takes the culture's stock separator and ignores changes made in
        ' the user's regional settings.
        Dim fi As CultureInfo = New CultureInfo(CultureInfo.CurrentCulture.Name, False)
        If fi.NumberFormat.NumberDecimalSeparator = "," Then
            ' Every "." and "," is swapped, not just the decimal one, so input must have no group
            ' separators. Under a comma culture, "1,234.5" becomes "1,234,5".
            Return value.Replace("."c, ","c)
        End If
        Return value.Replace(","c, "."c)
    End Function
    Public Shared Function NumberDecimalSeparatorEnsuredOLD(value As String) As String
        If My.Computer.Info.InstalledUICulture.NumberFormat.NumberDecimalSeparator = "," Then
            Return value.Replace("."c, ","c)
        End If
        Return value.Replace(","c, "."c)
    End Function


    Private Shared Function GetDateTimeFromDMYString(s As String, Optional seperator As Char = "/"c) As DateTime
        'Dates format dd/mm/yyyy
        Dim da() As String = s.Split(seperator)
        ' Parts are taken in day, month, year order, and fewer than three parts throws.
        Return New DateTime(Int32.Parse(da(2)), Int32.Parse(da(1)), Int32.Parse(da(0)))
    End Function

    '''<Summary>
    '''Sets the 'Bit' of Number to present a TRUE state.
    '''Bit numbers start at zero.
    '''</Summary>
    '''
    Public Function BitSet(ByVal Number As Long, ByVal Bit As Long) As Long
        'Purpose:   Sets the 'Bit' of Number to present a TRUE state.
        '           Bit numbers start at zero.

        If Bit = 31 Then
            Number = &H80000000 Or Number
        Else
            Number = 2 ^ Bit Or Number
        End If

        Return Number

    End Function

    '''<Summary>
    '''Returns the state of 'Bit' of Number.
    '''Bit numbers start at zero.
    '''</Summary>
    Public Function BitIsSet(ByVal Number As Long, ByVal Bit As Long) As Boolean
        'Purpose:   Returns the state of 'Bit' of Number.
        '           Bit numbers start at zero.

        BitIsSet = False

        If Bit = 31 Then
            If Number And &H80000000 Then BitIsSet = True
        Else

            If Number And 2 ^ Bit Then BitIsSet = True

        End If

    End Function

    ''' <summary>
    ''' Returns a copy of OrigArray without the empty strings
    ''' </summary>
    ''' <param name="OrigArray"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function RemoveEmptyStringInArray(ByRef OrigArray() As String) As String()
        Dim sResult() As String = New String() {}
        Dim i As Integer

        For i = 0 To OrigArray.Length - 1
            ' Whitespace-only strings are dropped as well, and kept strings are not trimmed.
            If OrigArray(i).Trim <> "" Then
                ReDim Preserve sResult(sResult.Length)
                sResult(sResult.Length - 1) = OrigArray(i)
            End If
        Next
        Return sResult
    End Function

    ''' <summary>
    ''' Returns the distinct strings of OrigArray
    ''' </summary>
    ''' <param name="OrigArray"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function DistinctStringInArray(ByRef OrigArray() As String) As String()
        Dim sResult(0) As String
        Dim i As Integer
        Dim alDistinct As New ArrayList

        For i = 0 To OrigArray.Length - 1
            ' ArrayList.Contains uses Equals, so the comparison is case-sensitive and the order of
            ' first occurrences is kept.
            If Not alDistinct.Contains(OrigArray(i)) Then
                alDistinct.Add(OrigArray(i))
            End If
        Next

        ' With empty input this gives a zero-length array.
        ReDim sResult(alDistinct.Count - 1)
        For i = 0 To alDistinct.Count - 1
            sResult(i) = CStr(alDistinct(i))
        Next
        Return sResult
    End Function

    ''' <summary>
    ''' Marks as True each element of sOrigArray that repeats an earlier one
    ''' </summary>
    ''' <param name="sOrigArray"></param>
    ''' <param name="bMarkDuplicates"></param>
    ''' <remarks></remarks>
    Public Shared Sub MarkDuplicatesInArrray(sOrigArray() As String, ByRef bMarkDuplicates() As Boolean)
        Dim i As Integer
        Dim colItems As New Collection

        ReDim bMarkDuplicates(sOrigArray.Length - 1)
        For i = 0 To sOrigArray.Length - 1
            Try
                ' Collection keys compare without regard to case, so "A" after "a" is marked as a
                ' duplicate, unlike DistinctStringInArray, which compares with case. A repeated
                ' key raises an exception, and the Catch below is what marks the element.
                colItems.Add(sOrigArray(i), sOrigArray(i))
                bMarkDuplicates(i) = False
            Catch
                bMarkDuplicates(i) = True
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Marks as True each element of sOrigArray that is the first of its value
    ''' </summary>
    ''' <param name="sOrigArray"></param>
    ''' <param name="bMarkUnique"></param>
    ''' <remarks></remarks>
    Public Shared Sub MarkUniqueInArrray(sOrigArray() As String, ByRef bMarkUnique() As Boolean)
        Dim i As Integer
        Dim colItems As New Collection

        ReDim bMarkUnique(sOrigArray.Length - 1)
        For i = 0 To sOrigArray.Length - 1
            Try
                ' Keys compare without regard to case, so only the first of "A" and "a" is marked
                ' True.
                colItems.Add(sOrigArray(i), sOrigArray(i))
                bMarkUnique(i) = True
            Catch
                bMarkUnique(i) = False
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Get or set Default Printer Name
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Property DefaultPrinterName() As String
        Get
            Dim pSet As New Drawing.Printing.PrinterSettings
            ' A new PrinterSettings starts out pointing at the current default printer.
            Return pSet.PrinterName
        End Get
        Set(value As String)
            ' printui /y sets the default printer named by /n. Quotes are stripped because the
            ' name is wrapped in quotes on the command line. Shell does not wait, so reading
            ' DefaultPrinterName right after may still return the old printer.
            Shell(String.Format("rundll32 printui.dll,PrintUIEntry /y /n ""{0}""",
                     If(value, "").Replace("""", "")))
        End Set
    End Property
    ''' <summary>
    ''' Constructs an ADO filter out of the raw filter, escaping the special characters
    ''' * and % as required. These filters are suitable to be used by AutoFilter, or in
    ''' the call to DataTable.Select() for an ADO DataTable.
    ''' </summary>
    ''' <param name="vstrRawFilter">The filter string.</param>
    ''' <returns>The filter string with wildcards properly escaped.</returns>
    ''' <remarks></remarks>
    Public Shared Function EscapeADO(vstrRawFilter As String) As String
        Dim stbFilter As New StringBuilder

        ' Brackets make LIKE treat [, ], * and % literally, and a doubled quote keeps ' inside the
        ' string literal of the DataTable filter expression.
        For Each chrCurrent In vstrRawFilter
            Select Case chrCurrent
                Case "["c
                    stbFilter.Append("[[]")
                Case "]"c
                    stbFilter.Append("[]]")
                Case "'"c
                    stbFilter.Append("''")
                Case "*"c
                    stbFilter.Append("[*]")
                Case "%"c
                    stbFilter.Append("[%]")
                Case Else
                    stbFilter.Append(chrCurrent)
            End Select
        Next

        Return stbFilter.ToString()
    End Function

End Class
