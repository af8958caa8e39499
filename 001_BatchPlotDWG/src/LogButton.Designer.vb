<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LogButton
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        btnLog = New System.Windows.Forms.Button()
        SuspendLayout()
        ' 
        ' btnLog
        ' 
        btnLog.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        btnLog.DialogResult = System.Windows.Forms.DialogResult.Cancel
        btnLog.Location = New System.Drawing.Point(0, 0)
        btnLog.Name = "btnLog"
        btnLog.Size = New System.Drawing.Size(108, 23)
        btnLog.TabIndex = 1
        btnLog.Text = "Log"
        btnLog.UseVisualStyleBackColor = True
        ' 
        ' LogButton
        ' 
        AutoScaleDimensions = New System.Drawing.SizeF(6F, 13F)
        AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Controls.Add(btnLog)
        Name = "LogButton"
        Size = New System.Drawing.Size(108, 23)
        ResumeLayout(False)
    End Sub

    Friend WithEvents btnLog As System.Windows.Forms.Button

End Class
