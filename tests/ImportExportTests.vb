Imports System.IO

Public Class ImportExportTests
    ''' <summary>
    ''' Sets or clears the current cell, then raises CellClick through the protected OnCellClick by
    ''' reflection, passing row 0 in the event when intRow is -1.
    ''' </summary>
    Private Sub mClick(ByVal grd As DataGridView, ByVal strCol As String, ByVal intRow As Integer)
        If intRow >= 0 Then grd.CurrentCell = grd.Rows(intRow).Cells(strCol) Else grd.CurrentCell = Nothing
        GetType(DataGridView).GetMethod("OnCellClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(grd, {New DataGridViewCellEventArgs(grd.Columns(strCol).Index, Math.Max(intRow, 0))})
    End Sub

    <Fact>
    Sub TemplateCellsExportAndImportTheirData()
        Dim frm As frmImportExportDirect = mOpen(Of frmImportExportDirect)()
        ' Works on a copy in a new temporary folder, so the exports and the import leave the
        ' program's master data file alone.
        Dim strFolder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
        File.Copy(BussinessTier.MasterData.FilePath, Path.Combine(strFolder, "MasterData.xml"))
        mUseData(Path.Combine(strFolder, "MasterData.xml"))
        Dim grd = frm.dgvListTemplate
        mClick(grd, "colName", 1)
        mClick(grd, "colExport", 1)
        mClick(grd, "colExport", -1)
        ' After exporting row 1 and then clicking export with no current cell, stores.xml is the
        ' only s*.xml file in the folder.
        Assert.Equal({"stores.xml"}, Directory.GetFiles(strFolder, "s*.xml").Select(Function(f) Path.GetFileName(f)))
        mClick(grd, "colExport", 0)
        File.WriteAllText(Path.Combine(strFolder, "products.xml"), File.ReadAllText(Path.Combine(strFolder, "products.xml")).Replace(">Bolt<", ">Screw<"))
        mClick(grd, "colImport", 0)
        Assert.Equal("Screw|3", BussinessTier.ProductBus.GetItemByKey("SP01").Name & "|" & BussinessTier.MasterData.Data.Tables("Product").Rows.Count)
        ' Reading the copy again shows the import was written to the file, not only held in
        ' memory.
        mUseData(Path.Combine(strFolder, "MasterData.xml"))
        Assert.Equal("Screw", BussinessTier.ProductBus.GetItemByKey("SP01").Name)
    End Sub
End Class
