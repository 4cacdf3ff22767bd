#Region "Imports"

#End Region

Partial Public Class frmImportExportDirect
    Inherits System.Windows.Forms.Form

#Region "method"
#Region "Handle Cell Click"

    Private Sub ListTemplateCell_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' With no current cell, reading ColumnIndex would throw, so the click is ignored.
            If (dgvListTemplate.CurrentCell Is Nothing) Then
                Return
            End If
            Dim columnName As String = dgvListTemplate.Columns(dgvListTemplate.CurrentCell.ColumnIndex).Name
            HandleCellClick(columnName)
        Catch ex As Exception
            ' Errors are shown here rather than escaping the click handler.
            InitModule.mInit.mShowException(ex)
        End Try
    End Sub


#End Region


#End Region

End Class
