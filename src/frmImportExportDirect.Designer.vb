<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class frmImportExportDirect

    Friend WithEvents dgvListTemplate As DataGridView
    Friend colExport, colImport As DataGridViewButtonColumn

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.dgvListTemplate = New DataGridView With {.Dock = DockStyle.Fill, .AutoGenerateColumns = False, .ReadOnly = True, .AllowUserToAddRows = False}
        Me.colExport = New DataGridViewButtonColumn With {.Name = "colExport", .HeaderText = "Export", .Text = "Export", .UseColumnTextForButtonValue = True}
        Me.colImport = New DataGridViewButtonColumn With {.Name = "colImport", .HeaderText = "Import", .Text = "Import", .UseColumnTextForButtonValue = True}
        Me.dgvListTemplate.Columns.Add(New DataGridViewTextBoxColumn With {.Name = "colName", .HeaderText = "Template", .DataPropertyName = "Name"})
        Me.dgvListTemplate.Columns.Add(New DataGridViewTextBoxColumn With {.Name = "colTableName", .HeaderText = "Data", .DataPropertyName = "TableName"})
        Me.dgvListTemplate.Columns.Add(New DataGridViewTextBoxColumn With {.Name = "colFileName", .HeaderText = "File", .DataPropertyName = "FileName"})
        Me.dgvListTemplate.Columns.AddRange({Me.colExport, Me.colImport})
        Me.Controls.Add(Me.dgvListTemplate)
        Me.Text = "Import / export"
        Me.ClientSize = New Size(600, 250)
    End Sub

End Class
