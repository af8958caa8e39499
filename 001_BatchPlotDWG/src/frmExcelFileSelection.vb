Public Class frmExcelFileSelection
    Public Sub New(ByVal aWorkbooks As Object())
        ' This call is required by the designer.
        InitializeComponent()

        ' The array holds the open workbooks themselves (clsExcel.GetAllWorkbooks); each is listed
        ' by its full path, which is what the caller gets back in Tag.
        If aWorkbooks IsNot Nothing Then
            For Each oWorkbook As Object In aWorkbooks
                ListBox1.Items.Add(oWorkbook.FullName.ToString)
            Next
        End If

    End Sub

    Private Sub ListBox1_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListBox1.SelectedValueChanged
        Me.Tag = ListBox1.Text
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Hide()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Tag = Nothing
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Hide()
    End Sub
End Class
