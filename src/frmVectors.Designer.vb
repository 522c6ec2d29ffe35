<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmVectors
    Inherits System.Windows.Forms.Form

    Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then components.Dispose()
        End If
        MyBase.Dispose(Disposing)
    End Sub

    Private components As System.ComponentModel.IContainer
    Public WithEvents fgVector As System.Windows.Forms.DataGridView
    Public WithEvents cmdOK As System.Windows.Forms.Button
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents Index As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Element As System.Windows.Forms.DataGridViewTextBoxColumn

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.fgVector = New System.Windows.Forms.DataGridView
        Me.Index = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.Element = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.cmdOK = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        CType(Me.fgVector, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        Me.fgVector.AllowUserToAddRows = False
        Me.fgVector.AllowUserToDeleteRows = False
        Me.fgVector.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Index, Me.Element})
        Me.fgVector.Location = New System.Drawing.Point(8, 8)
        Me.fgVector.Name = "fgVector"
        Me.fgVector.Size = New System.Drawing.Size(276, 200)
        Me.Index.HeaderText = "Index"
        Me.Index.Name = "Index"
        Me.Index.ReadOnly = True
        Me.Element.HeaderText = "Value"
        Me.Element.Name = "Element"
        Me.cmdOK.Location = New System.Drawing.Point(128, 216)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 23)
        Me.cmdOK.Text = "OK"
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(209, 216)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.Text = "Cancel"
        Me.AcceptButton = Me.cmdOK
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(292, 247)
        Me.Controls.Add(Me.fgVector)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "frmVectors"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        CType(Me.fgVector, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
    End Sub
End Class
