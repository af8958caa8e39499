' Reads a version number and change notes from an XML file beside a given path, compares that
' version with the running program's major.minor version, and sets the help button's tooltip and
' caption to match. Check must run first: it stores the path and fills the shared version fields
' that btnHelp_Click later re-reads to choose between opening the matching .zip and opening the
' web site. ParsingUsingXmlDocument returns its results through its ByRef arguments and leaves
' them unchanged when loading or parsing fails. ParsingUsingXmlTextReader walks a file node by
' node and logs any error.
Imports System.Xml

Public Class HelpAndVersion

    ''' <summary>
    ''' Starts empty, and Version.TryParse fails on an empty string, so the "could not check" branch
    ''' runs until an XML file supplies a version.
    ''' </summary>
    Dim m_sWeb_Program_Version As String = ""
    Dim m_sProgram_Change_Info As String = ""
    Dim m_sThis_Program_Version As String = ""

    Dim m_sPathAndFileName As String = ""

    ''' <summary>
    ''' Check if a new version of this program is available on the web site.
    ''' </summary>
    ''' <param name="sPathAndFileName">Path and file name without extension.</param>
    Public Sub Check(sPathAndFileName As String)

        ' Kept for btnHelp_Click, which appends ".zip" to the same base path.
        m_sPathAndFileName = sPathAndFileName

        ToolTip1.SetToolTip(btnHelp, "Click here to visit our web site for help on this software and to explore more software!")


        ' If the file is missing or unreadable, both fields keep their previous values, which are
        ' empty on the first call.
        ParsingUsingXmlDocument(m_sPathAndFileName & ".xml", m_sWeb_Program_Version, m_sProgram_Change_Info)

        m_sThis_Program_Version = My.Application.Info.Version.Major.ToString & "." & My.Application.Info.Version.Minor.ToString
        ' Compared as versions, number by number, so 1.10 is newer than 1.9.
        Dim oWebVersion As Version = Nothing
        ' A published version of "2.3.1" also counts as newer than "2.3", because a defined build
        ' number ranks above an undefined one.
        If Version.TryParse(m_sWeb_Program_Version, oWebVersion) AndAlso oWebVersion > New Version(m_sThis_Program_Version) Then
            ToolTip1.SetToolTip(btnHelp, "A new version is available: " & m_sWeb_Program_Version _
                                & System.Environment.NewLine & "What's new? " _
                                & System.Environment.NewLine & m_sProgram_Change_Info _
                                & System.Environment.NewLine & "Click here to download it.")

            btnHelp.Text = "New version available"
        ElseIf oWebVersion IsNot Nothing AndAlso oWebVersion = New Version(m_sThis_Program_Version) Then
            ToolTip1.SetToolTip(btnHelp, "This is the latest version available: " & m_sWeb_Program_Version _
                                & System.Environment.NewLine & "Click here to visit our web site for help on this software and to explore more software!")
        Else
            ' Reached when the published version is empty, cannot be parsed, or is older than this
            ' program's version.
            ToolTip1.SetToolTip(btnHelp, "The program could not check if this is the latest version." _
                                & System.Environment.NewLine & "It will attempt to check again at the next startup." _
                                & System.Environment.NewLine & "Click here to visit our web site for help on this software and to explore more software!")
        End If

    End Sub


    Private Sub btnHelp_Click(sender As Object, e As EventArgs) Handles btnHelp.Click

        Dim oWebVersion As Version = Nothing
        ' Uses the same test as Check, so the action matches the caption the user saw.
        If Version.TryParse(m_sWeb_Program_Version, oWebVersion) AndAlso oWebVersion > New Version(m_sThis_Program_Version) Then
            ' Opens the downloaded archive with whatever program the shell associates with .zip.
            System.Diagnostics.Process.Start(m_sPathAndFileName & ".zip")
        Else
            System.Diagnostics.Process.Start("https://www.vendor-site.example/")
        End If
    End Sub

    Public Sub ParsingUsingXmlDocument(sPathAndFileName As String, ByRef sProgram_Version As String, ByRef sProgram_Change_Info As String)
        Try
            Dim doc As XmlDocument = New XmlDocument()
            ' With no resolver, external entities and DTDs referenced by the file are not fetched.
            doc.XmlResolver = Nothing
            doc.Load(sPathAndFileName)

            ' Paths start at the root element XML_DIZ_INFO; if several nodes match, the last one's
            ' value wins.
            Dim nodes As XmlNodeList = doc.SelectNodes("XML_DIZ_INFO/Program_Info/Program_Version")

            ' Visit the Children
            For Each node As XmlNode In nodes
                sProgram_Version = node.ChildNodes.Item(0).InnerText
            Next

            nodes = doc.SelectNodes("XML_DIZ_INFO/Program_Info/Program_Change_Info")
            For Each node As XmlNode In nodes
                ' An empty element has no children and leaves the previous change notes in place.
                If node.ChildNodes.Count > 0 Then sProgram_Change_Info = node.ChildNodes.Item(0).InnerText
            Next

        Catch ex As Exception
            LogDataNet.Logger.Info(Me.ToString, "")
            ' Only the log records the failure; callers see their ByRef values unchanged.
            clsLogToFile.WriteToErrorLog(clsLogToFile.Title.Exception, ex.ToString)
        End Try

    End Sub

    Public Sub ParsingUsingXmlTextReader(sPathAndFileName As String)
        Dim reader As XmlTextReader = Nothing
        Try
            reader = New XmlTextReader(sPathAndFileName)
            reader.XmlResolver = Nothing
            reader.WhitespaceHandling = WhitespaceHandling.None

            ' Parse the file and read each of the nodes.
            reader.Read()
            ' The first two nodes are skipped before the loop reads the elements.
            reader.Read()

            While Not reader.EOF
                reader.Read()
                ' The loop stops at the first node that is not a start element, or at end of file.
                If Not reader.IsStartElement() Then
                    Exit While
                End If

                Dim sProgram_Info As String = reader.GetAttribute("Program_Info")
                reader.Read()

                ' ReadElementString throws if the current element has a different name; the Catch
                ' below logs it.
                Dim sProgram_Name As String = reader.ReadElementString("Program_Name")
                Dim sProgram_Version As String = reader.ReadElementString("Program_Version")
            End While


            'Close the reader.
            reader.Close()
        Catch ex As Exception
            LogDataNet.Logger.Error(ex)
        Finally
            ' Closed on a failed read or parse too.
            If reader IsNot Nothing Then reader.Close()
        End Try

    End Sub

End Class
