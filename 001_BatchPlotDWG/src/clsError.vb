Imports System.Text

Public Class clsError
    Private Const SW_SHOW As Short = 1

    'Declare the API call
    Private Declare Ansi Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" _
        (ByVal hwnd As Integer, ByVal lpOperation As String, _
        ByVal lpFile As String, ByVal lpParameters As String, _
        ByVal lpDirectory As String, ByVal nShowCmd As Integer) As Integer

    ''' <summary>
    ''' Logs the error details and always returns True; ex must not be Nothing.
    ''' </summary>
    Public Shared Function FormatErrorText(ByVal ex As Exception, Optional ByVal sCustomMessage As String = "") As Boolean
        Dim sMessage As String = ""

        If sCustomMessage <> "" Then
            sMessage = sCustomMessage & vbNewLine
        End If

        sMessage = sMessage & "Type: " & ex.[GetType]().ToString()
        sMessage = sMessage & vbNewLine & "Exception Source: " & ex.Source

        sMessage = sMessage & vbNewLine & "Description: " & ex.ToString()

        ' Retrieve the inner exception that caused this exception
        If ex.InnerException IsNot Nothing Then
            sMessage = sMessage & vbNewLine & "Inner Exception"

            'Get the fill stack trace
            sMessage = sMessage & vbNewLine & GetFullStackTrace(ex)
        End If

        LogDataNet.Logger.Info(sMessage)

        Dim sDefaultApp As String
        sDefaultApp = DefaultEmailClient()

        If sDefaultApp = "Microsoft Outlook" Or sDefaultApp = "Outlook Express" Then
            Dim sTemp As String = "Error description: " & ex.Message & vbNewLine & vbNewLine &
            "Type: " & ex.[GetType]().ToString() & vbNewLine & vbNewLine &
            "Please notify the IT department about this error." & vbNewLine &
            "An e-mail will be automatically created." & vbNewLine & vbNewLine &
            "(Cancel button will exit the application.)"
        End If

        Return True
    End Function

    ''' <summary>
    ''' Takes an excpetion and returns an string that contains the full
    ''' stacktrace.
    ''' </summary>
    ''' <param name="ex">The <see cref="System.Exception"/> to get the stack trace from</param>
    ''' <returns>A string containing the full stack trace</returns>
    Private Shared Function GetFullStackTrace(ByVal ex As Exception) As String
        If ex Is Nothing Then
            Throw New ArgumentException("ex can not be null", "ex")
        End If

        Dim sbStackTrace As New StringBuilder()
        sbStackTrace.Append(ex.StackTrace)

        Dim iStackTraceCount As Byte = 0

        'Attempt to get the entire stack trace.  Use a loop
        'in case we have a bug in the original implementation
        'of exceptions.  For every inner exception add that
        'stacktrace to our overall stack trace.

        Dim exNested As Exception = ex.InnerException
        ' The walk stops after 50 inner exceptions, so a chain that loops back on itself cannot
        ' run forever.
        Do While ((exNested IsNot Nothing) AndAlso (iStackTraceCount < 50))

            ' Inserting at position 0 puts each deeper inner exception's trace in front, so the
            ' innermost trace comes first and the outer exception's trace ends the string.
            sbStackTrace.Insert(0, exNested.StackTrace)

            exNested = exNested.InnerException

            iStackTraceCount += 1

            'End Do-Loop and Avoid infinite loop from bug 328220 in the
            'MS connect site
        Loop

        Return sbStackTrace.ToString()
    End Function

    Public Shared Sub OpenEmail(ByVal mail_to As String, Optional ByVal mail_subject As String = "", Optional ByVal mail_body As String = "")

        Dim str_url As New StringBuilder

        ' Build the url string.
        str_url.Capacity = 10000
        str_url.Append("mailto:" & mail_to)
        str_url.Append("?subject=" & ReplaceSpecialCharacters(mail_subject))
        ' Long bodies keep only their first and last 700 characters around a dashed separator, so
        ' a 2000-character body becomes 700 + newline + 12 dashes + newline + 700.
        If mail_body.Length > 1590 Then
            mail_body = Left(mail_body, 700) & System.Environment.NewLine & "------------" & System.Environment.NewLine & Right(mail_body, 700)
        End If
        str_url.Append("&body=" & ReplaceSpecialCharacters(mail_body))
        ' Execute the mail command.
        ExecuteFile(str_url.ToString())
    End Sub

    Private Shared Function ReplaceSpecialCharacters(ByVal txt As String) As String

        Dim Res As String
        Dim i As Integer
        Dim strOneChar As String

        Res = ""
        ' Mid is 1-based, and an empty txt gives an empty result.
        For i = 1 To Len(txt)
            strOneChar = Mid(txt, i, 1)

            'Certain special characters prevent the mail function from executing and displaying
            'We will replace non-essential characters with hex keycodes which make them compatible
            If strOneChar < " " Or strOneChar > "~" Or strOneChar = "&" Or strOneChar = "#" Or strOneChar = "%" Then
                ' Control characters, characters above '~', '&', '#' and '%' become a percent sign
                ' plus two hex digits, so a line feed becomes %0A and '&' becomes %26.
                strOneChar = Right("00" & Hex(Asc(strOneChar)), 2)
                Res = Res & "%" & strOneChar
            Else
                Res = Res & strOneChar
            End If
        Next
        ReplaceSpecialCharacters = Res

    End Function

    Private Shared Function ExecuteFile(ByVal FileName As String) As Boolean

        ' Define a new process.
        Dim processStart As System.Diagnostics.Process = New System.Diagnostics.Process()
        processStart.StartInfo.FileName = FileName
        ' Shell execution hands the mailto: URL to the registered mail handler instead of starting
        ' it as a program.
        processStart.StartInfo.UseShellExecute = True
        processStart.StartInfo.RedirectStandardOutput = False
        ' Start the process.
        processStart.Start()
        ' Close process object to release process control objects.
        processStart.Dispose()
        Return True

    End Function

    Private Shared Function DefaultEmailClient() As String
        ' Returns the name of the default e-mail client.
        Dim RegKey As String = "HKEY_LOCAL_MACHINE\SOFTWARE\Clients\Mail\"
        Dim regEdit As Object
        ' If WScript.Shell or the key is unavailable, the function returns Nothing, which the
        ' string comparisons in FormatErrorText treat as empty.
        On Error Resume Next
        regEdit = CreateObject("WScript.Shell")
        DefaultEmailClient = regEdit.RegRead(RegKey)
    End Function

End Class
