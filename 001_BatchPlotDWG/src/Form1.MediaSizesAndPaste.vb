Imports LogDataNet
Imports System.Runtime.InteropServices
Imports System.Drawing.Drawing2D

Imports System.Drawing.Imaging
Imports System.Security.Permissions
Imports ToolTipCustom

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private Sub GetMediaSize()
        Dim lenList As Integer
        Dim cnt As Integer
        Dim strList() As String
        ToolStripStatusLabel1.Text = "Getting Media Sizes..."
        ToolStripStatusLabel1.ForeColor = Color.White
        ToolStripStatusLabel1.BackColor = Color.Red
        Me.Cursor = Cursors.WaitCursor
        ' Lets the status label and wait cursor repaint before the plotter query blocks the UI
        ' thread.
        Application.DoEvents()

        m_cBatch.Set_PlotterName(lstPlotDevices.Text, 5, 300)

        Dim strMedia() As Object = m_cBatch.GetMediaSizes

        lenList = UBound(strMedia)
        ReDim strList(lenList)

        'clear the datatable
        m_dtMediaName = New DataTable
        ' A new table each call, so sizes from a previously chosen plotter do not remain.
        m_dtMediaName.Columns.Add("MediaName")
        m_dtMediaName.Columns.Add("User_MediaName")

        lstMediaSizes.Items.Clear()
        For cnt = LBound(strMedia) To UBound(strMedia)
            Dim dtRow As DataRow = m_dtMediaName.Rows.Add()
            strList(cnt) = m_cBatch(strMedia(cnt).ToString())
            dtRow("MediaName") = strMedia(cnt).ToString
            dtRow("User_MediaName") = strList(cnt)

            'fill the listbox
            lstMediaSizes.Items.Add(strList(cnt))
        Next
        ' Sorting after filling means list order no longer follows the table rows, so a chosen
        ' name must be matched through User_MediaName.
        lstMediaSizes.Sorted = True
        lstMediaSizes.Text = lstMediaSizes.Text
    End Sub

    Private Sub chkExport_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkExport.CheckedChanged
        If chkExport.Checked Then
            grpExportedFileLocation.Enabled = True
            ' Passing Nothing reruns the radio-button logic so the group's inner controls match
            ' the current choice; the handler must accept Nothing for both arguments.
            radUseInitialFileLocation_CheckedChanged(Nothing, Nothing)
        End If
    End Sub

    Private Sub btnPaste_Click(sender As System.Object, e As System.EventArgs) Handles btnPaste.Click
        ' RTF is tried first because a spreadsheet copy keeps its cell boundaries there; every
        ' non-blank cell becomes its own grid row, row by row, left to right.
        If Clipboard.ContainsText(TextDataFormat.Rtf) Then
            Dim dt As DataTable = GetTableFromRtfString(Clipboard.GetText(TextDataFormat.Rtf).ToString())
            For Each odr As DataRow In dt.Rows
                For Each odc As DataColumn In dt.Columns
                    If odr(odc.ColumnName).ToString().Trim() <> "" Then
                        AddToDGV(odr(odc.ColumnName).ToString().Trim())
                    End If
                Next
            Next
        ElseIf Clipboard.ContainsText(TextDataFormat.Text) Then
            ' Split on CR only; the LF left at the start of each piece is removed by Trim.
            Dim astr() As String = Clipboard.GetText(TextDataFormat.Text).Split(ControlChars.Cr)
            For Each str As String In astr
                If str.Trim() <> "" Then
                    AddToDGV(str.Trim())
                End If
            Next
        Else
            MsgBox("Incompatible or missing value in the clipboard!", vbExclamation)
        End If
    End Sub

#Region "Pasting from excel into the grid"
    Private Function GetTableFromRtfString(ByVal StrRtfData As String) As DataTable
        Dim iRowStart As Integer = 0
        Dim iRowStop As Integer = 0
        Dim dt As New DataTable
        Dim bFirstLine As Boolean = False
        Do
            'Find the start of 1 row from the first \row
            iRowStart = StrRtfData.IndexOf("\row", iRowStart, StringComparison.OrdinalIgnoreCase)
            If iRowStart < 0 Then
                'if there is no more "\Row" ,the loop stops
                'if no row was found, fall back to the plain text lines
                If dt.Rows.Count = 0 AndAlso Clipboard.ContainsText(TextDataFormat.Text) Then
                    Dim astr() As String = Clipboard.GetText(TextDataFormat.Text).Split(ControlChars.Cr)
                    dt.Columns.Add("1")
                    For Each str As String In astr
                        If str.Trim() <> "" Then
                            dt.Rows.Add(str.Trim())
                        End If
                    Next
                End If

                Exit Do
            End If
            If StrRtfData(iRowStart - 1) = "\"c Then
                'if a \ is found, this is not a exact strt of a row, \\row 
                'this step contains both current symbol and the next one
                iRowStart += 1
                Continue Do
            End If
            'Find the start of 1 row from the first \Trowd(iRowStart index) searching backward
            iRowStop = StrRtfData.LastIndexOf("\trowd", iRowStart, StringComparison.OrdinalIgnoreCase)
            If iRowStop < 0 Then
                'If there is no \Trowd found before the \row, the rtf is incomplete. Retun directly
                Exit Do
            End If
            If StrRtfData(iRowStop - 1) = "\"c Then
                'if a \ is found, this is not a exact start of a row, \\trowd
                'this step contains both current symbol and the next one
                iRowStart += 1
                Continue Do
            End If
            ' For example, \trowd at 100 and \row at 180 give an 80-character row covering indexes
            ' 100 to 179.
            Dim strOneRow As String = StrRtfData.Substring(iRowStop, iRowStart - iRowStop)
            iRowStart += 1	'the next begin of the searching
            'Find 1 Cell data from \Cell
            Dim iOffset As Integer = 0
            Dim iCellStop As Integer = 0
            Dim listOneRowCellsData As New List(Of String)
            Do
                iOffset = strOneRow.IndexOf("\Cell ", iOffset, StringComparison.OrdinalIgnoreCase)
                If iOffset < 0 Then
                    'if there is no more "\Cell" ,the loop stops
                    'that may not happen
                    Exit Do
                End If
                If strOneRow(iOffset - 1) = "\"c Then
                    'if a \ is found, this is not a exact strt of a Cell, \\Cell 
                    'this step contains both current symbol and the next one
                    iOffset = iOffset + 1
                    Continue Do
                End If
                'Find the start of 1 cell data from iCellStop and the \Cell(iOffset index)
                listOneRowCellsData.Add(PurgeRtfCmds(strOneRow.Substring(iCellStop, iOffset - iCellStop)))
                iCellStop = iOffset	'the next begin of the searching
                iOffset = iOffset + 1
            Loop While iCellStop > 0
            'If it is first row,then create the columns
            If bFirstLine Then
                bFirstLine = False
                For Each str As String In listOneRowCellsData
                    dt.Columns.Add(str)
                Next
            Else
                If dt.Columns.Count = 0 Then
                    For Each str As String In listOneRowCellsData
                        ' Columns are named by position, so a first row of three cells gives
                        ' columns "1", "2" and "3".
                        dt.Columns.Add((dt.Columns.Count + 1).ToString())
                    Next
                End If
                'Add a new row with the data for other rows or a initial row without columns
                dt.Rows.Add(listOneRowCellsData.ToArray())
            End If
        Loop While iRowStop > 0 AndAlso iRowStart > 0
        Return dt
    End Function
    Private Function PurgeRtfCmds(ByVal StrRtf As String) As String
        Dim index As Integer = 0
        Dim iSpace As Integer = 0

        While index < StrRtf.Length()
            index = StrRtf.IndexOf("\"c, index)
            If index < 0 Then
                Exit While
            End If
            ' A doubled backslash is a literal one: drop the first and step past the second so it
            ' is not read as a command.
            If StrRtf(index + 1) = "\"c Then
                'this is not really a command. 
                StrRtf = StrRtf.Remove(index, 1)
                index += 1
                Continue While
            End If
            iSpace = StrRtf.IndexOf(" "c, index)
            ' With no space after it, the command runs to the end of the string, so everything
            ' from the backslash onward is removed.
            If iSpace < 0 Then
                If StrRtf.Length > 0 Then
                    iSpace = StrRtf.Length - 1
                Else
                    Exit While
                End If
            End If
            ' Removes the control word and the space that ends it; for "\intbl Part1" the space is
            ' at 6, so 7 characters go and "Part1" is left.
            StrRtf = StrRtf.Remove(index, iSpace - index + 1)
        End While

        'remove the last space
        While StrRtf.Length > 0 AndAlso StrRtf(StrRtf.Length - 1) = " "c
            StrRtf = StrRtf.Remove(StrRtf.Length - 1)
        End While
        'remove the starting space
        While StrRtf.Length > 0 AndAlso StrRtf(0) = " "c
            StrRtf = StrRtf.Substring(1, StrRtf.Length - 1)
        End While

        Return StrRtf
    End Function
    Public Sub AddToDGV(ByVal sValue As String)
        UserDGV_DragDrop.DataGridView1.Rows.Add(sValue)
    End Sub
#End Region
End Class
