' Shows the master data's template rows in a grid, and clicking a cell in the export or import
' column copies that template's table to or from an XML file. The load handler binds the grid, the
' click handler takes the clicked column's name, and HandleCellClick acts on the current row's
' table and file. Exceptions from both handlers go to InitModule.mInit.mShowException.
#Region "Imports"

#End Region

Partial Public Class frmImportExportDirect
    Inherits System.Windows.Forms.Form

#Region "method"

    Private Sub frmImportExportDirect_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Try
            dgvListTemplate.DataSource = BussinessTier.MasterData.Data.Tables("Template")
        Catch ex As Exception
            InitModule.mInit.mShowException(ex)
        End Try
    End Sub

    ''' <summary>Export writes the current template's table of the master data to its file, beside the master data;
    ''' import reads that file back in place of the table and saves the master data. Other columns do nothing.</summary>
    Private Sub HandleCellClick(ByVal strColumnName As String)
        Dim rowTemplate As DataRowView = dgvListTemplate.CurrentRow.DataBoundItem
        Dim dtbData As DataTable = BussinessTier.MasterData.Data.Tables(rowTemplate("TableName"))
        ' For example, FileName "a.xml" with FilePath "C:\d\m.xml" gives "C:\d\a.xml".
        Dim strFile As String = Path.Combine(Path.GetDirectoryName(BussinessTier.MasterData.FilePath), rowTemplate("FileName"))
        Select Case strColumnName
            Case colExport.Name
                ' Writing the schema lets ReadXml below rebuild the columns into an empty
                ' DataTable.
                dtbData.WriteXml(strFile, XmlWriteMode.WriteSchema)
            Case colImport.Name
                Dim dtbFile As New DataTable
                dtbFile.ReadXml(strFile)
                ' Clearing first makes Merge replace the rows instead of adding to them.
                dtbData.Clear()
                dtbData.Merge(dtbFile)
                BussinessTier.MasterData.mSave()
        End Select
    End Sub

#Region "Handle Cell Click"

    Private Sub ListTemplateCell_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvListTemplate.CellClick
        Try
            ' With no current cell there is no column to dispatch on.
            If (dgvListTemplate.CurrentCell Is Nothing) Then
                Return
            End If
            Dim columnName As String = dgvListTemplate.Columns(dgvListTemplate.CurrentCell.ColumnIndex).Name
            HandleCellClick(columnName)
        Catch ex As Exception
            InitModule.mInit.mShowException(ex)
        End Try
    End Sub


#End Region


#End Region

End Class
