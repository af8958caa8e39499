''' <summary>
''' Dialog for choosing one drawing, either from the list of files already open in AutoCAD or
''' through a file browser. The caller passes a table whose first column holds the open document
''' names. The choice comes back through Tag, DialogResult and bFileAlreadyOpenInAutoCAD. Every exit
''' hides the form instead of closing it, so the caller can still read these after ShowDialog
''' returns.
''' </summary>
Public Class frmDwgFileSelection
    ''' <summary>
    ''' True when the pick came from the open-files list and False when it came from the browser; it
    ''' is meaningful only when DialogResult is OK.
    ''' </summary>
    Public bFileAlreadyOpenInAutoCAD As Boolean
    Public Sub New(ByVal dtAllOpenDocumentFullNames As Data.DataTable)
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        If dtAllOpenDocumentFullNames IsNot Nothing Then
            ' Only column 0 of each row is used; a Nothing table leaves the list empty.
            For i As Integer = 0 To dtAllOpenDocumentFullNames.Rows.Count - 1
                ListBox1.Items.Add(dtAllOpenDocumentFullNames.Rows(i).Item(0).ToString)
            Next
        End If

    End Sub

    Private Sub frmDwgFileSelection_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = "Select a file."

        GroupBox1.Text = "Select a file that is currently open in AutoCAD:"
        GroupBox2.Text = "Select a file that is not open:"
        btnBrowse.Text = "Browse"

        btnCancel.Text = "Cancel"

        Me.Activate()
    End Sub
    ''' <summary>
    ''' Clicking an item commits the choice at once, with no confirm button.
    ''' </summary>
    Private Sub ListBox1_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListBox1.SelectedValueChanged
        ' A single leading backslash is dropped, so "\C:\a.dwg" becomes "C:\a.dwg", while
        ' "\\srv\a.dwg" is left unchanged.
        If Not Mid(ListBox1.Text, 1, 1) = "\" OrElse Mid(ListBox1.Text, 1, 2) = "\\" Then
            Me.Tag = ListBox1.Text
        Else
            Me.Tag = Mid(ListBox1.Text, 2)
        End If
        bFileAlreadyOpenInAutoCAD = True
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Hide()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Tag set to Nothing tells the caller nothing was chosen.
        Me.Tag = Nothing
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Hide()
    End Sub

    Private Sub btnBrowse_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBrowse.Click
        ' Cleared so a name from an earlier browse is not prefilled.
        OpenFileDialog1.FileName = ""
        OpenFileDialog1.Filter = "*.dwg|*.dwg|*.dxf|*.dxf|All Files (*.*)|*.*"

        ' If the browser is cancelled, the form stays open and its result is unchanged.
        If OpenFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            ' A network path (\\server\share) is kept whole.
            If Not Mid(OpenFileDialog1.FileName, 1, 1) = "\" OrElse Mid(OpenFileDialog1.FileName, 1, 2) = "\\" Then
                Me.Tag = OpenFileDialog1.FileName
            Else
                Me.Tag = Mid(OpenFileDialog1.FileName, 2)
            End If

            bFileAlreadyOpenInAutoCAD = False
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Hide()
        End If
    End Sub
End Class
