' Appends formatted entries to a per-user text log, whose path Get_LogPathAndFileName builds from
' the user application-data folder and the assembly name. WriteToErrorLog chooses a block layout
' from the Title value. A start block lists user, machine, OS, memory figures and the list from
' Get_Loaded_Assemblies; a single line is written raw; the other types give a short block with
' message, optional stack trace and timestamp. FormatBytes turns the memory counts into readable
' sizes. Each call opens, writes and closes the file, so no stream is held between entries.
Imports System.Reflection

''' <summary>
''' LogToFile Class
''' </summary>
<CLSCompliant(True)> _
Public Module clsLogToFile
    ''' <summary>
    ''' Title properties.
    ''' </summary>
    Public Enum Title
        ''' <summary>
        ''' SingleLineOnly is -1, apart from the counted values; Exception is 0 and the rest follow
        ''' in order as 1 to 5.
        ''' </summary>
        SingleLineOnly = -1
        Exception = 0
        StartProg
        EndProg
        Warn
        Info
        Trace
    End Enum

    ''' <summary>
    ''' Write to LogToFile
    ''' </summary>
    ''' <param name="iTitle">ENUM Title</param>
    ''' <param name="sMsg">Message text to be saved in the LogToFile</param>
    ''' <param name="stkTrace">Stack Trace</param>
    ''' <returns>Succesfull execution of this procedure</returns>
    Public Function WriteToErrorLog(Optional ByVal iTitle As Title = Title.Exception, Optional ByVal sMsg As String = "", _
                                    Optional ByVal stkTrace As String = "") As Boolean
        ' Any exception while building the path or writing is caught and turned into a False
        ' result, so logging does not raise an exception to the caller.
        Try
            Dim LogPathAndFileName As String = Get_LogPathAndFileName()

            ' Opening with OpenOrCreate and closing at once makes sure the file exists before it
            ' is reopened below in Append mode, which places each entry after the existing text.
            Dim oFileStream As New System.IO.FileStream(LogPathAndFileName, System.IO.FileMode.OpenOrCreate, System.IO.FileAccess.ReadWrite)
            Dim oTmpStreamWriter As New System.IO.StreamWriter(oFileStream)
            oTmpStreamWriter.Close()
            oFileStream.Close()

            Dim oFileStream2 As New System.IO.FileStream(LogPathAndFileName, System.IO.FileMode.Append, System.IO.FileAccess.Write)
            Dim oStreamWriter As New System.IO.StreamWriter(oFileStream2)

            Dim sFormatDtTm As String = "u" 'ISO 8601 Universal Sortable Date/Time Pattern yyyy-MM-dd HH:mm:ssZ
            Select Case iTitle
                Case Title.StartProg
                    ' A start block has a line of equals signs above it and a dashed line below.
                    ' An EndProg block closes with equals signs, so the entries of one run sit
                    ' between the two heavy rules.
                    oStreamWriter.Write("==========================================================================================" & vbNewLine)
                    oStreamWriter.Write(My.Application.Info.AssemblyName & " ~ Ver." & My.Application.Info.Version.Major.ToString & "." & _
                                        My.Application.Info.Version.Minor.ToString & vbNewLine)
                    oStreamWriter.Write("Log Type: Start Program" & vbNewLine)
                    oStreamWriter.Write("User Name: " & clsUtil.GetUserName() & vbNewLine)
                    oStreamWriter.Write("Machine Name: " & clsUtil.GetMachineName() & vbNewLine)
                    oStreamWriter.Write("OS Name: " & My.Computer.Info.OSFullName & ". OS Version: " & My.Computer.Info.OSVersion & ". " & _
                                        System.Environment.OSVersion.ServicePack & ". OS Platform: " & System.Environment.OSVersion.Platform.ToString & "-bit" & vbNewLine)
                    oStreamWriter.Write("Physical Memory: " & FormatBytes(My.Computer.Info.AvailablePhysicalMemory) & " / " & FormatBytes(My.Computer.Info.TotalPhysicalMemory) & " (Free / Total). " & _
                                        "Virtual Memory: " & "   " & FormatBytes(My.Computer.Info.AvailableVirtualMemory) & " / " & FormatBytes(My.Computer.Info.TotalVirtualMemory) & " (Free / Total)" & vbNewLine)
                    If sMsg <> String.Empty Then
                        oStreamWriter.Write("Message: " & sMsg & vbNewLine)
                    End If
                    oStreamWriter.Write(Get_Loaded_Assemblies())
                    oStreamWriter.Write("Date/Time: " & Date.Now.ToString(sFormatDtTm) & vbNewLine)
                    oStreamWriter.Write("------------------------------------------------------------------------------------------" & vbNewLine)
                ' Writes the message as given, with no label, timestamp or separator; only the
                ' line break added after the Select ends it.
                Case Title.SingleLineOnly
                    oStreamWriter.Write(sMsg)

                Case Title.Exception
                    oStreamWriter.Write("Log Type: Exception" & vbNewLine)
                    If sMsg <> String.Empty Then oStreamWriter.Write("Message: " & sMsg & vbNewLine)
                    If stkTrace <> String.Empty Then oStreamWriter.Write("StackTrace: " & stkTrace & vbNewLine)
                    oStreamWriter.Write("Date/Time: " & Date.Now.ToString(sFormatDtTm) & vbNewLine)
                    oStreamWriter.Write("------------------------------------------------------------------------------------------" & vbNewLine)
                Case Title.Info
                    oStreamWriter.Write("Log Type: Info" & vbNewLine)
                    If sMsg <> String.Empty Then oStreamWriter.Write("Message: " & sMsg & vbNewLine)
                    oStreamWriter.Write("Date/Time: " & Date.Now.ToString(sFormatDtTm) & vbNewLine)
                    oStreamWriter.Write("------------------------------------------------------------------------------------------" & vbNewLine)
                Case Title.Warn
                    oStreamWriter.Write("Log Type: Warn" & vbNewLine)
                    If sMsg <> String.Empty Then oStreamWriter.Write("Message: " & sMsg & vbNewLine)
                    oStreamWriter.Write("Date/Time: " & Date.Now.ToString(sFormatDtTm) & vbNewLine)
                    oStreamWriter.Write("------------------------------------------------------------------------------------------" & vbNewLine)
                Case Title.Trace
                    oStreamWriter.Write("Log Type: Trace" & vbNewLine)
                    If sMsg <> String.Empty Then oStreamWriter.Write("Message: " & sMsg & vbNewLine)
                    oStreamWriter.Write("Date/Time: " & Date.Now.ToString(sFormatDtTm) & vbNewLine)
                    oStreamWriter.Write("------------------------------------------------------------------------------------------" & vbNewLine)
                Case Title.EndProg
                    oStreamWriter.Write("Log Type: End" & vbNewLine)
                    If sMsg <> String.Empty Then oStreamWriter.Write("Message: " & sMsg & vbNewLine)
                    oStreamWriter.Write("Date/Time: " & Date.Now.ToString(sFormatDtTm) & vbNewLine)
                    oStreamWriter.Write("==========================================================================================" & vbNewLine)
            End Select

            ' Every entry, whatever its type, ends with one extra line break, which leaves a blank
            ' line between blocks.
            oStreamWriter.Write(vbNewLine)
            oStreamWriter.Close()
            oFileStream2.Close()

            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Get Log File path
    ''' </summary>
    ''' <returns>Log File Path</returns>
    Public Function Get_LogPathAndFileName() As String
        ' The folder is created when missing, so the returned path can be opened at once; for
        ' example, an assembly named App gives <UserAppDataPath>\App log.txt.
        Dim sLogPathAndFileName As String = Application.UserAppDataPath
        If Not IO.Directory.Exists(sLogPathAndFileName) Then
            IO.Directory.CreateDirectory(sLogPathAndFileName)
        End If

        sLogPathAndFileName = sLogPathAndFileName & "\" & My.Application.Info.AssemblyName & " log.txt"
        Return sLogPathAndFileName
    End Function

    ''' <summary>
    ''' Chooses the unit by decimal thresholds but divides by powers of 1024, with two decimals. For
    ''' example, 500 gives 500B, 1,500,000 gives 1,500,000 / 1,048,576 = 1.43MB, and 2,000,000,000
    ''' falls to Case Else as 1.86GB.
    ''' </summary>
    Private Function FormatBytes(ByVal bytes As Long) As String
        Select Case bytes
            Case Is < 1000
                Return bytes & "B"
            Case 1000 To 999999
                Return FormatNumber(bytes / 1024, 2) & "KB"
            Case 1000000 To 999999999
                Return FormatNumber(bytes / 1048576, 2) & "MB"
            Case Else
                Return FormatNumber(bytes / 1073741824, 2) & "GB"
        End Select
    End Function

    ''' <summary>
    ''' The text starts with a line break and then has one line per loaded assembly. The running
    ''' executable is left out by matching its path in upper case. On Error Resume Next lets an
    ''' error in one step go on to the next statement, so the text gathered so far is still
    ''' returned.
    ''' </summary>
    Public Function Get_Loaded_Assemblies() As String
        On Error Resume Next
        Dim userAssemblies As New List(Of Assembly)
        Dim sAssemblies As String = vbNewLine
        For Each a As Assembly In My.Application.Info.LoadedAssemblies
            userAssemblies.Add(a)
        Next
        Dim oAsmComparer As New AsmComparer

        For Each asm As Assembly In userAssemblies
            If asm.Location.ToUpper = Application.ExecutablePath.ToUpper Then
                'do nothing
            Else
                sAssemblies &= "Loaded Assembly:   " & asm.ToString() & vbNewLine
            End If
        Next
        Return sAssemblies
    End Function

    ''' <summary>
    ''' Orders two assemblies by their display names using String.Compare, which is
    ''' culture-sensitive and case-sensitive.
    ''' </summary>
    Private Class AsmComparer
        Implements IComparer(Of Assembly)
        Public Function Compare(ByVal x As Assembly, ByVal y As Assembly) As Integer Implements IComparer(Of Assembly).Compare
            Return String.Compare(x.ToString, y.ToString)
        End Function
    End Class

End Module
