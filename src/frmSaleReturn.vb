' Runs a sale-return entry form. Its detail grid, grdDetail, is mirrored field for field by the
' DataTable dtb, so code can read or write a line through grid cells or through dtb fields. Load
' builds dtb's columns from the grid's columns. The CellValueChanged and dtb ColumnChanged
' handlers copy each change to the other side, and RowsRemoved and mAddRows keep the two row
' counts aligned. When a cell edit ends, grdChange acts on the edited column: it checks product,
' store and account codes and opens a choice dialog for unknown ones, or it recomputes prices,
' home and foreign amounts, VAT and cost totals, then refreshes the footer label. txtRate, cboTAX,
' txtInDate and txtDeadLine feed these calculations.
Imports EntityTier
Imports BussinessTier
Imports InitModule
Partial Public Class frmSaleReturn
    Inherits Form

#Region " Members "

    ' grdDetail column names.
    Private Const xCOL_ProductID As String = "ProductID"
    Private Const xCOL_ProductName As String = "ProductName"
    Private Const xCOL_Unit As String = "Unit"
    Private Const xCOL_Spec As String = "Spec"
    ''' <summary>
    ''' xCOL_StoreID and xCOL_Quantity take their names from gc field constants. The grid columns
    ''' they name are therefore the same dtb fields that the cost code reads as FLD_StoreID and
    ''' FLD_TotalQuantity.
    ''' </summary>
    Private Const xCOL_StoreID As String = gc.FLD_StoreID
    Private Const xCOL_Quantity As String = gc.FLD_TotalQuantity
    Private Const xCOL_Price As String = "Price"
    Private Const xCOL_AmountHome As String = "AmountHome"
    Private Const xCOL_AmountForeign As String = "AmountForeign"
    Private Const xCOL_VATRate As String = "VATRate"
    Private Const xCOL_VATAmount As String = "VATAmount"
    Private Const xCOL_SCVAT As String = "SCVAT"
    Private Const xCOL_VATID As String = "VATID"
    Private Const xCOL_VATDT1ID As String = "VATDT1ID"
    Private Const xCOL_VATDT2ID As String = "VATDT2ID"

    ''' <summary>The rows behind grdDetail, one field per column: row i is grid row i.</summary>
    Friend WithEvents dtb As New DataTable
    ''' <summary>
    ''' Default VAT account. It goes into an empty VATID cell when a product is picked on a line
    ''' with a nonzero grdVAT value, and into VATID again whenever the VAT rate is edited on such a
    ''' line.
    ''' </summary>
    Private m_VATAccID As String = gc.ACC_VAT_DefaultID

    ''' <summary>The rate of the foreign entries; 1 means there are none.</summary>
    Private ReadOnly Property m_ExRate As Double
        Get
            ' Parsed from txtRate on every read, so a new rate in the box applies to the next
            ' calculation with no refresh step. Each foreign-currency case in grdChange checks
            ' this value against 1 before doing anything.
            Return mInit.mGetNumberDouble(txtRate.Text)
        End Get
    End Property

    Private Sub frmSaleReturn_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Try
            For Each col As DataGridViewColumn In grdDetail.Columns
                ' dtb gets one column per grid column, in grid order and with the grid's names.
                ' The sync handlers depend on this: one indexes dtb by the grid column index, the
                ' other finds the grid cell by the dtb column name. Columns added by name alone
                ' hold strings.
                dtb.Columns.Add(col.Name)
            Next
            cboTAX.DisplayMember = "ListID"
            cboTAX.ValueMember = "ListID"
            ' Each price list shows and returns its ListID. SelectedValue is the list passed to
            ' the price and availability checks in grdChange.
            cboTAX.DataSource = PriceListBus.GetListID
            ' This date text is what grdChange passes to mInit.mGetAvgPrice when it looks up a
            ' line's average cost.
            txtInDate.Text = Date.Today.ToString("yyyy-MM-dd")
        Catch ex As Exception
            mInit.mShowException(ex)
        End Try
    End Sub

    ' dtb keeps a row for each grid row, added once the row is written or edited, and each field holds what its cell holds,
    ' whichever of the two is written.
    Private Sub grdDetail_RowsRemoved(ByVal sender As Object, ByVal e As DataGridViewRowsRemovedEventArgs) Handles grdDetail.RowsRemoved
        ' Removes dtb rows at the removed index until dtb is no longer longer than the grid.
        ' Example: grid and dtb both have 5 rows and row 2 is deleted, so the grid drops to 4 and
        ' one dtb row at index 2 goes. Including e.RowIndex in the Max means RemoveAt only runs
        ' while dtb has a row at that index, so rows dtb never received cause no removal.
        Do While dtb.Rows.Count > Math.Max(grdDetail.Rows.Count, e.RowIndex)
            dtb.Rows.RemoveAt(e.RowIndex)
        Loop
    End Sub

    Private Sub mAddRows()
        ' Pads dtb with empty rows until it has one per grid row, the grid's new-entry row
        ' included. Callers do this before indexing dtb by a grid row index.
        Do While dtb.Rows.Count < grdDetail.Rows.Count
            dtb.Rows.Add()
        Loop
    End Sub

    Private Sub grdDetail_CellValueChanged(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles grdDetail.CellValueChanged
        ' A negative index is a header cell, which has no dtb row.
        If e.RowIndex < 0 Then Exit Sub
        mAddRows()
        ' Appending String.Empty turns an unset cell into text, so it compares equal to an empty
        ' field.
        Dim strValue As String = grdDetail(e.ColumnIndex, e.RowIndex).Value & String.Empty
        ' The field is written only when the text differs. That write raises dtb ColumnChanged,
        ' which then finds the cell already equal and stops, so the two handlers do not call each
        ' other without end.
        If dtb.Rows(e.RowIndex).Item(e.ColumnIndex) & String.Empty <> strValue Then dtb.Rows(e.RowIndex).Item(e.ColumnIndex) = strValue
    End Sub

    Private Sub dtb_ColumnChanged(ByVal sender As Object, ByVal e As DataColumnChangeEventArgs) Handles dtb.ColumnChanged
        ' Pushes a dtb field written in code, such as the cost fields, back to the grid cell of
        ' the same column name. The row's position in dtb is its grid row index.
        Dim objCell As DataGridViewCell = grdDetail(e.Column.ColumnName, dtb.Rows.IndexOf(e.Row))
        If objCell.Value & String.Empty <> e.ProposedValue & String.Empty Then objCell.Value = e.ProposedValue
    End Sub

    ''' <summary>An edit ends: grdChange recomputes the line.</summary>
    Private Sub grdDetail_CellEndEdit(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles grdDetail.CellEndEdit
        ' Padding comes first because grdChange and mChangeProductFromProduct index dtb by the
        ' current grid row.
        mAddRows()
        ' grdChange works on grdDetail.CurrentRow, which is taken to be the row that just finished
        ' editing.
        grdChange(grdDetail.Columns(e.ColumnIndex).Name)
    End Sub

    ''' <summary>True when the product is in the list chosen in cboTAX, with at least dblQuantity there.</summary>
    Private Function mIsExistProductTax(ByVal strProductID As String, ByVal strListID As String, Optional ByVal dblQuantity As Double = 0) As Boolean
        Return PriceListBus.isExist(strListID, strProductID, dblQuantity)
    End Function

    ''' <summary>The product's price in the list chosen in cboTAX.</summary>
    Private Function mGetAvgPrice(ByVal strProductID As String, ByVal strListID As String) As Double
        ' Returned unformatted; the product case formats it with mIntDigit_Price before writing
        ' the Price cell.
        Return PriceListBus.GetPrice(strListID, strProductID)
    End Function

    Private Sub sumTotal()
        ' Footer label built from the grid's mSum of the AmountHome and VATAmount columns, both
        ' formatted with the amount digit count.
        lblTotal.Text = "Amount: " & mInit.mFormatNumber(grdDetail.mSum(xCOL_AmountHome), mInit.mIntDigit_Amount) & "    VAT: " & mInit.mFormatNumber(grdDetail.mSum(xCOL_VATAmount), mInit.mIntDigit_Amount)
    End Sub

    ''' <summary>Tinh gia VND cho tung mua: the line's cost amount, its fixed cost (or else its average cost) times its quantity.</summary>
    Private Sub mChangeProductFromProduct(ByVal rowChange As DataGridViewRow)
        Dim rowDetail As DataRow = dtb.Rows(rowChange.Index)
        Dim dblCost As Double = mInit.mGetNumberDouble(rowDetail.Item(gc.FLD_CostPrice))
        ' Example: CostPrice empty and AvgCost 12,000, so 12,000 is used; with quantity 5 the
        ' total amount is 60,000.
        If dblCost = 0 Then dblCost = mInit.mGetNumberDouble(rowDetail.Item(gc.FLD_AvgCost))
        ' Written to dtb, so dtb_ColumnChanged carries the formatted figure to the grid cell.
        rowDetail.Item(gc.FLD_TotalAmount) = mInit.mFormatNumber(dblCost * mInit.mGetNumberDouble(rowDetail.Item(gc.FLD_TotalQuantity)), mInit.mIntDigit_Amount)
    End Sub

#End Region

    ''' <summary>
    ''' Recomputes a line after one of its cells is edited. The Select is matched on the lowercased
    ''' column name. Every cell written here goes through CellValueChanged into dtb at once, so
    ''' later reads of dtb in the same case see those writes.
    ''' </summary>
    Private Sub grdChange(ByVal colName As String)
        Try
            Dim rowChange As DataGridViewRow = grdDetail.CurrentRow
            ' Currency code passed to each choice dialog opened below.
            Dim gzCurrency As String = gc.gCurrency_VND
            Dim rowDetailChange As DataRow
            Select Case colName.ToLower
                Case gc.COL_ProductID
                    Dim sgProductID As String = rowChange.Cells(colName).Value & String.Empty
                    ' A blank product code leaves the line as it is.
                    If sgProductID.Trim = String.Empty Then Exit Sub
                    ' The typed code is looked up in upper case; an unknown code opens the product
                    ' chooser.
                    If ProductBus.isExist(sgProductID.ToUpper) = False Then
                        Dim rpt As New frmProductChoice(gzCurrency)
                        mInit.mShowFromDialog(rpt)
                        sgProductID = rpt.retProductID
                        ' No product picked in the dialog: the code, name, unit, spec and store
                        ' cells are all cleared.
                        If sgProductID = String.Empty Then
                            rowChange.Cells(colName).Value = sgProductID
                            rowChange.Cells(xCOL_ProductName).Value = String.Empty
                            rowChange.Cells(xCOL_Unit).Value = String.Empty
                            rowChange.Cells(xCOL_Spec).Value = String.Empty
                            rowChange.Cells(xCOL_StoreID).Value = String.Empty
                            Exit Sub
                        End If
                    End If
                    ' The product must belong to the price list selected in cboTAX. If it does
                    ' not, a message is shown and only the product code is cleared.
                    If mIsExistProductTax(sgProductID, cboTAX.SelectedValue & String.Empty) = False Then 'Kiem tra mat hang co thuoc nhom the nay ko?
                        mInit.mShowMessage(mMsg.MSG_PRODUCTTAX_NO, mMsg.TITLE_ERROR, mMsg.TITLE_HELP_PRODUCTTAX_NO, mc.TYPEMSG_CRITICAL)
                        rowChange.Cells(colName).Value = String.Empty
                        Exit Sub
                    End If
                    Dim sngAvgPrice As Double = mGetAvgPrice(sgProductID, cboTAX.SelectedValue & String.Empty)
                    ' Unit price comes from the selected price list, not from the product record.
                    rowChange.Cells(xCOL_Price).Value = mInit.mFormatNumber(sngAvgPrice, mInit.mIntDigit_Price)
                    Dim pro As ProductEntity = ProductBus.GetItemByKey(sgProductID)
                    ' The record's ID replaces the typed or chosen code, so the cell holds the
                    ' stored form of the code.
                    rowChange.Cells(colName).Value = pro.ID
                    ' The name cell shows "Name (Spec)" when the product has a spec, and the bare
                    ' name otherwise.
                    rowChange.Cells(xCOL_ProductName).Value = pro.Name & IIf(pro.Spec <> String.Empty, " (" & pro.Spec & ")", String.Empty)
                    rowChange.Cells(xCOL_Unit).Value = pro.Unit
                    rowChange.Cells(xCOL_Spec).Value = pro.Spec
                    ' The store is filled in only when exactly one store exists; otherwise the
                    ' user picks it.
                    If StoreBus.GetListArr.Count = 1 Then rowChange.Cells(xCOL_StoreID).Value = CType(StoreBus.GetListArr(0), StoreEntity).ID
                    'VAT- accID
                    If mInit.mGetNumberDouble(rowChange.Cells(grdVAT.Name).Value) <> 0 Then
                        ' Only when grdVAT is nonzero: an empty VAT account gets m_VATAccID, and
                        ' the two VAT detail cells are rewritten as text.
                        rowChange.Cells(grdVATID.Name).Value = IIf((rowChange.Cells(grdVATID.Name).Value & String.Empty) = String.Empty, m_VATAccID, rowChange.Cells(grdVATID.Name).Value & String.Empty)
                        rowChange.Cells(grdVATDt1ID.Name).Value = rowChange.Cells(grdVATDt1ID.Name).Value & String.Empty
                        rowChange.Cells(grdVATDt2ID.Name).Value = rowChange.Cells(grdVATDt2ID.Name).Value & String.Empty
                    End If

                    ' Debit account and details come from the product's sale-return settings only
                    ' where the cell is empty, so codes the user typed survive a change of
                    ' product.
                    rowChange.Cells(grdDebitID.Name).Value = IIf((rowChange.Cells(grdDebitID.Name).Value & String.Empty) = String.Empty, pro.SaleReturnAccount & String.Empty, rowChange.Cells(grdDebitID.Name).Value & String.Empty)
                    rowChange.Cells(grdDebitDt1ID.Name).Value = IIf((rowChange.Cells(grdDebitDt1ID.Name).Value & String.Empty) = String.Empty, pro.SaleReturnDetail1 & String.Empty, rowChange.Cells(grdDebitDt1ID.Name).Value & String.Empty)
                    rowChange.Cells(grdDebitDt2ID.Name).Value = IIf((rowChange.Cells(grdDebitDt2ID.Name).Value & String.Empty) = String.Empty, pro.SaleReturnDetail2 & String.Empty, rowChange.Cells(grdDebitDt2ID.Name).Value & String.Empty)
                    If txtDeadLine.Text <> String.Empty Then
                        Dim accID As String = String.Empty
                        ' The credit account is the first account whose detail1 list holds the
                        ' txtDeadLine code, or empty if there is none. The credit detail1 defaults
                        ' to that code.
                        Dim listAcc As ArrayList = AccDt1Bus.ListDataByDetail1ID(txtDeadLine.Text)
                        If listAcc.Count > 0 Then accID = CType(listAcc(0), AccDt1Entity).AccountID
                        rowChange.Cells(grdCreditID.Name).Value = IIf((rowChange.Cells(grdCreditID.Name).Value & String.Empty) = String.Empty, accID, rowChange.Cells(grdCreditID.Name).Value & String.Empty)
                        rowChange.Cells(grdCreditDt1ID.Name).Value = IIf((rowChange.Cells(grdCreditDt1ID.Name).Value & String.Empty) = String.Empty, txtDeadLine.Text, rowChange.Cells(grdCreditDt1ID.Name).Value & String.Empty)
                        rowChange.Cells(grdCreditDt2ID.Name).Value = rowChange.Cells(grdCreditDt2ID.Name).Value & String.Empty
                    End If

                    'Tinh so tien=============================
                    rowDetailChange = dtb.Rows(rowChange.Index)
                    ' Recalculates only when FLD_CostPrice is zero; otherwise the stored
                    ' figures are left alone. The amount is the average price for the row's store
                    ' at txtInDate times FLD_TotalQuantity, e.g. 12,000 × 5 = 60,000.
                    If mInit.mGetNumberDouble(rowDetailChange.Item(gc.FLD_CostPrice)) = 0 Then
                        Dim dbTongTien As Double = 0 'tinh theo gia ban
                        Dim dbTongTienNhap As Double = 0 'tinh theo gia nhap - tong tien cua totalquantity
                        ' Reads store and quantity from dtb, which already holds the store written
                        ' above because each cell write was copied into dtb as it happened.
                        dbTongTien = mInit.mGetAvgPrice(rowDetailChange.Item(gc.FLD_StoreID) & String.Empty, sgProductID, txtInDate.Text)
                        dbTongTienNhap = dbTongTien * mInit.mGetNumberDouble(rowDetailChange.Item(gc.FLD_TotalQuantity))
                        ' The average cost is stored with the quantity digit count; the total
                        ' amount uses the amount digit count.
                        rowDetailChange.Item(gc.FLD_AvgCost) = mInit.mFormatNumber(dbTongTien, mInit.mIntDigit_Quantity)
                        rowDetailChange.Item(gc.FLD_TotalAmount) = mInit.mFormatNumber(dbTongTienNhap, mInit.mIntDigit_Amount)
                    End If
                    ' Runs whether or not CostPrice was zero. The total amount ends as CostPrice ×
                    ' quantity when a cost price is set, and as the fresh AvgCost × quantity
                    ' otherwise.
                    mChangeProductFromProduct(rowChange)
                Case gc.COL_StoreID
                    Dim sgStoreID As String = rowChange.Cells(colName).Value & String.Empty
                    If sgStoreID.Trim = String.Empty Then Exit Sub
                    If StoreBus.isExist(sgStoreID.ToUpper) = False Then
                        Dim rpt As New frmStoreChoice(gzCurrency)
                        mInit.mShowFromDialog(rpt)
                        sgStoreID = rpt.retStoreID
                        ' The dialog's result is stored as is, so cancelling leaves the store cell
                        ' empty.
                        rowChange.Cells(colName).Value = sgStoreID
                    Else
                        ' A known store code is kept in upper case.
                        rowChange.Cells(colName).Value = sgStoreID.ToUpper
                    End If

                    'Tinh so tien=============================
                    rowDetailChange = dtb.Rows(rowChange.Index)
                    If mInit.mGetNumberDouble(rowDetailChange.Item(gc.FLD_CostPrice)) = 0 Then
                        Dim dbTongTien As Double = 0 'tinh theo gia ban
                        Dim dbTongTienNhap As Double = 0 'tinh theo gia nhap - tong tien cua totalquantity
                        ' The product code is read from the grid because this case starts from a
                        ' store edit.
                        Dim sgProductID As String = rowChange.Cells(xCOL_ProductID).Value & String.Empty
                        dbTongTien = mInit.mGetAvgPrice(rowDetailChange.Item(gc.FLD_StoreID) & String.Empty, sgProductID, txtInDate.Text)
                        dbTongTienNhap = dbTongTien * mInit.mGetNumberDouble(rowDetailChange.Item(gc.FLD_TotalQuantity))
                        rowDetailChange.Item(gc.FLD_AvgCost) = mInit.mFormatNumber(dbTongTien, mInit.mIntDigit_Quantity)
                        rowDetailChange.Item(gc.FLD_TotalAmount) = mInit.mFormatNumber(dbTongTienNhap, mInit.mIntDigit_Amount)
                    End If
                Case gc.COL_CREDITID, gc.COL_DEBTID
                    ' Clears the two columns just to the right, which must be the account's
                    ' detail1 and detail2 cells. This is done before the checks, so any account
                    ' change resets the details.
                    rowChange.Cells(grdDetail.CurrentCell.ColumnIndex + 1).Value = String.Empty
                    rowChange.Cells(grdDetail.CurrentCell.ColumnIndex + 2).Value = String.Empty
                    Dim sgAccID As String = grdDetail.CurrentCell.Value & String.Empty
                    If sgAccID.Trim = String.Empty Then Exit Sub
                    Dim acc As AccountEntity = AccountBus.GetItemByID(sgAccID)
                    ' A code that has child accounts, or that matches no account, opens the
                    ' chooser seeded with the typed code. Only a leaf account typed in full is
                    ' kept as typed.
                    If AccountBus.isHasChild(sgAccID) Or acc Is Nothing Then
                        Dim rpt As New frmAccountChoice(gzCurrency, sgAccID)
                        mInit.mShowFromDialog(rpt)
                        rowChange.Cells(colName).Value = rpt.retAccID
                    End If
                Case gc.COL_VATID
                    rowChange.Cells(grdDetail.CurrentCell.ColumnIndex + 1).Value = String.Empty
                    rowChange.Cells(grdDetail.CurrentCell.ColumnIndex + 2).Value = String.Empty
                    Dim sgAccID As String = grdDetail.CurrentCell.Value & String.Empty
                    If sgAccID.Trim = String.Empty Then Exit Sub
                    Dim acc As AccountEntity = AccountBus.GetItemByID(sgAccID)
                    If AccountBus.isHasChild(sgAccID) Or acc Is Nothing Then
                        ' For the VAT column, the chooser opens on the VAT account group with its
                        ' default account.
                        Dim rpt As New frmAccountChoice(gc.ACC_VAT, gc.ACC_VAT_DefaultID)
                        mInit.mShowFromDialog(rpt)
                        rowChange.Cells(colName).Value = rpt.retAccID
                    End If
                Case gc.COL_SCTAXID, gc.COL_DEPLID, gc.COL_DEADID
                    ' A detail1 edit clears the detail2 cell to its right.
                    rowChange.Cells(grdDetail.CurrentCell.ColumnIndex + 1).Value = String.Empty
                    ' With no account in grdDetail.AccID for this cell, a detail1 code cannot be
                    ' checked, so the cell is cleared.
                    Dim acctID As String = grdDetail.AccID
                    Dim Detail1 As String = grdDetail.CurrentCell.Value & String.Empty
                    If acctID = String.Empty Then
                        rowChange.Cells(colName).Value = String.Empty
                        Exit Sub
                    End If
                    If Detail1.Trim = String.Empty Then Exit Sub
                    Dim acc As AccDt1Entity = AccDt1Bus.GetItemByKey(acctID, Detail1)
                    'Kiem tra tai khoan
                    If acc IsNot Nothing Then
                        ' A detail1 code found under the account is kept in upper case; otherwise
                        ' the chooser lists that account's detail1 codes.
                        rowChange.Cells(colName).Value = Detail1.ToUpper
                    Else
                        Dim rpt As New frmDetail1Choice(gzCurrency, acctID)
                        mInit.mShowFromDialog(rpt)
                        rowChange.Cells(colName).Value = rpt.retDt1ID
                    End If
                Case gc.COL_SCTAXDTID, gc.COL_DEPLDTID, gc.COL_DEADDTID
                    Dim acctID As String = grdDetail.AccID
                    Dim Detail1 As String = grdDetail.Detail1
                    Dim Detail2 As String = grdDetail.CurrentCell.Value & String.Empty
                    ' Detail2 is checked only under both an account and a detail1. If either is
                    ' missing, the cell is cleared.
                    If acctID = String.Empty Or Detail1 = String.Empty Then
                        rowChange.Cells(colName).Value = String.Empty
                        Exit Sub
                    End If
                    If Detail2.Trim = String.Empty Then Exit Sub
                    Dim acc As AccDt1Dt2Entity = AccDt1Dt2Bus.GetItemByKey(acctID, Detail1, Detail2)
                    'Kiem tra tai khoan
                    If acc IsNot Nothing Then
                        rowChange.Cells(colName).Value = Detail2.ToUpper
                    Else
                        ' The chooser is limited to the detail2 codes of this account and detail1.
                        Dim rpt As New frmDetail2Choice(gzCurrency, acctID, Detail1)
                        mInit.mShowFromDialog(rpt)
                        rowChange.Cells(colName).Value = rpt.retDt2ID
                    End If
                Case gc.COL_PriceNoTax
                    ' When m_ExRate is 1 the entry is reset to 0 and nothing downstream is
                    ' recalculated.
                    If m_ExRate = 1 Then
                        rowChange.Cells(colName).Value = 0
                        Exit Sub
                    End If
                    Dim dbPrice As Double = mInit.mGetNumberDouble(rowChange.Cells(colName).Value)
                    ' The column to the left receives the entry times m_ExRate, e.g. 10 × 2 = 20.
                    Dim dbPriceHome As Double = dbPrice * m_ExRate
                    rowChange.Cells(grdDetail.CurrentCell.ColumnIndex - 1).Value = mInit.mFormatNumber(dbPriceHome, mInit.mIntDigit_Amount)

                    Dim dbQuantity As Double = mInit.mGetNumberDouble(rowChange.Cells(xCOL_Quantity).Value)
                    ' Example: foreign price 10, quantity 3, rate 2 gives a foreign amount of 30
                    ' and a home amount of 60.
                    rowChange.Cells(xCOL_AmountForeign).Value = mInit.mFormatNumber(dbPrice * dbQuantity, mInit.mIntDigitDecimal)
                    rowChange.Cells(xCOL_AmountHome).Value = mInit.mFormatNumber(dbPrice * dbQuantity * m_ExRate, mInit.mIntDigit_Amount)

                    Dim dbVATRate As Double = mInit.mGetNumberDouble(rowChange.Cells(xCOL_VATRate).Value)
                    ' VAT is the rate as a percentage of each amount. At 10 the example gives 6
                    ' home and 3 foreign.
                    Dim dbVatAmount As Double = dbVATRate * mInit.mGetNumberDouble(rowChange.Cells(xCOL_AmountHome).Value) / 100
                    Dim dbSCVat As Double = dbVATRate * mInit.mGetNumberDouble(rowChange.Cells(xCOL_AmountForeign).Value) / 100
                    rowChange.Cells(xCOL_VATAmount).Value = mInit.mFormatNumber(dbVatAmount, mInit.mIntDigit_Amount)
                    rowChange.Cells(xCOL_SCVAT).Value = mInit.mFormatNumber(dbSCVat, mInit.mIntDigitDecimal)
                    ' Totals are refreshed before the cost amount, which has no part in the
                    ' footer.
                    sumTotal()

                    'Tinh gia VND cho tung mua
                    mChangeProductFromProduct(rowChange)
                Case gc.COL_AmountForeign
                    If m_ExRate = 1 Then
                        rowChange.Cells(colName).Value = 0
                        Exit Sub
                    End If
                    Dim dbAmountForeign As Double = mInit.mGetNumberDouble(rowChange.Cells(colName).Value)
                    ' Example: a foreign amount of 30 at rate 2 puts 60 in the column to the left.
                    Dim dbAmountHome As Double = dbAmountForeign * m_ExRate
                    rowChange.Cells(grdDetail.CurrentCell.ColumnIndex - 1).Value = mInit.mFormatNumber(dbAmountHome, mInit.mIntDigit_Amount)

                    Dim dbVATRate As Double = mInit.mGetNumberDouble(rowChange.Cells(xCOL_VATRate).Value)
                    ' The column to the left of AmountForeign is taken to be AmountHome; this VAT
                    ' reads the AmountHome cell that was just written.
                    Dim dbVatAmount As Double = dbVATRate * mInit.mGetNumberDouble(rowChange.Cells(xCOL_AmountHome).Value) / 100
                    Dim dbSCVat As Double = dbVATRate * mInit.mGetNumberDouble(rowChange.Cells(xCOL_AmountForeign).Value) / 100

                    rowChange.Cells(xCOL_VATAmount).Value = mInit.mFormatNumber(dbVatAmount, mInit.mIntDigit_Amount)
                    rowChange.Cells(xCOL_SCVAT).Value = mInit.mFormatNumber(dbSCVat, mInit.mIntDigitDecimal)
                    ' Derived only when the foreign price is empty and the quantity is nonzero. The
                    ' nonzero check also keeps the divisor below from being zero.
                    If mInit.mGetNumberDouble(rowChange.Cells(grdPriceNoTax.Name).Value) = 0 And mInit.mGetNumberDouble(rowChange.Cells(grdQuantity.Name).Value) <> 0 Then
                        Dim dbTotalQtt As Double = mInit.mGetNumberDouble(rowChange.Cells(grdQuantity.Name).Value)
                        ' Example: foreign amount 30 and quantity 3 give a foreign price of 10 and
                        ' a home price of 20 at rate 2.
                        Dim dbPriceNoTax As Double = dbAmountForeign / dbTotalQtt
                        Dim dbDongia As Double = dbPriceNoTax * m_ExRate
                        rowChange.Cells(grdPriceNoTax.Name).Value = mInit.mFormatNumber(dbPriceNoTax, mInit.mIntDigitDecimal)
                        rowChange.Cells(grdPrice.Name).Value = mInit.mFormatNumber(dbDongia, mInit.mIntDigit_Price)
                    End If

                    sumTotal()
                    'Tinh gia VND cho tung mua
                    mChangeProductFromProduct(rowChange)
                Case gc.COL_SCVAT
                    If m_ExRate = 1 Then
                        rowChange.Cells(colName).Value = 0
                        Exit Sub
                    End If
                    Dim dbSCVat As Double = mInit.mGetNumberDouble(rowChange.Cells(colName).Value)
                    ' Example: SCVAT 3 at rate 2 puts 6 in the column to the left. Nothing else on
                    ' the line is recomputed.
                    Dim dbVatAmount As Double = dbSCVat * m_ExRate
                    rowChange.Cells(grdDetail.CurrentCell.ColumnIndex - 1).Value = mInit.mFormatNumber(dbVatAmount, mInit.mIntDigit_Amount)
                    sumTotal()
                Case gc.COL_VATRate
                    Dim dbVATRate As Double = mInit.mGetNumberDouble(rowChange.Cells(xCOL_VATRate).Value)
                    ' Example: rate 10 on a home amount of 60 and a foreign amount of 30 gives 6
                    ' and 3.
                    Dim dbVatAmount As Double = dbVATRate * mInit.mGetNumberDouble(rowChange.Cells(xCOL_AmountHome).Value) / 100
                    Dim dbSCVat As Double = dbVATRate * mInit.mGetNumberDouble(rowChange.Cells(xCOL_AmountForeign).Value) / 100
                    rowChange.Cells(xCOL_VATAmount).Value = mInit.mFormatNumber(dbVatAmount, mInit.mIntDigit_Amount)
                    rowChange.Cells(xCOL_SCVAT).Value = mInit.mFormatNumber(dbSCVat, mInit.mIntDigitDecimal)
                    ' When grdVAT is nonzero, the VAT account is reset to m_VATAccID and its
                    ' details cleared, replacing any account chosen before.
                    If mInit.mGetNumberDouble(rowChange.Cells(grdVAT.Name).Value) <> 0 Then
                        rowChange.Cells(xCOL_VATID).Value = m_VATAccID
                        rowChange.Cells(xCOL_VATDT1ID).Value = String.Empty
                        rowChange.Cells(xCOL_VATDT2ID).Value = String.Empty
                    End If
                    sumTotal()
                    'Tinh gia VND cho tung mua
                    mChangeProductFromProduct(rowChange)
                Case gc.COL_Price
                    Dim dbUnitPrice As Double = mInit.mGetNumberDouble(rowChange.Cells(colName).Value)
                    Dim dbTotalQtt As Double = mInit.mGetNumberDouble(rowChange.Cells(xCOL_Quantity).Value)
                    Dim dbVATRate As Double = mInit.mGetNumberDouble(rowChange.Cells(xCOL_VATRate).Value)
                    ' Amounts are rounded to whole units. Example: 12,500 × 3 = 37,500, and VAT at
                    ' 10 is 3,750. Math.Round rounds halves to the even neighbour, so 2.5 becomes
                    ' 2.
                    Dim dbAmountHome As Double = Math.Round(dbUnitPrice * dbTotalQtt)
                    Dim dbVatAmount As Double = Math.Round(dbVATRate * (dbAmountHome / 100))
                    rowChange.Cells(xCOL_AmountHome).Value = mInit.mFormatNumber(dbAmountHome, mInit.mIntDigit_Amount)
                    rowChange.Cells(xCOL_VATAmount).Value = mInit.mFormatNumber(dbVatAmount, mInit.mIntDigit_Amount)
                    sumTotal()
                    mChangeProductFromProduct(rowChange)

                Case gc.COL_AmountHome
                    Dim dbVATRate As Double = mInit.mGetNumberDouble(rowChange.Cells(xCOL_VATRate).Value)
                    Dim dbAmountHome As Double = mInit.mGetNumberDouble(rowChange.Cells(colName).Value)
                    ' This VAT is not rounded, unlike the Price and Quantity cases.
                    Dim dbTaxAmount As Double = dbVATRate * (dbAmountHome / 100)
                    rowChange.Cells(xCOL_VATAmount).Value = mInit.mFormatNumber(dbTaxAmount, mInit.mIntDigit_Amount)
                    ' The price is derived only when empty and the quantity is nonzero. Example:
                    ' 60,000 over 5 gives a price of 12,000.
                    If mInit.mGetNumberDouble(rowChange.Cells(grdPrice.Name).Value) = 0 And mInit.mGetNumberDouble(rowChange.Cells(grdQuantity.Name).Value) <> 0 Then
                        Dim dbTotalQtt As Double = mInit.mGetNumberDouble(rowChange.Cells(grdQuantity.Name).Value)
                        Dim dbPrice As Double = dbAmountHome / dbTotalQtt
                        rowChange.Cells(grdPrice.Name).Value = mInit.mFormatNumber(dbPrice, mInit.mIntDigit_Price)
                    End If

                    sumTotal()
                    'Tinh gia VND cho tung mua
                    mChangeProductFromProduct(rowChange)
                Case gc.COL_Quantity
                    Dim dbTotalQtt As Double = mInit.mGetNumberDouble(rowChange.Cells(colName).Value)
                    Dim dbUnitPrice As Double = mInit.mGetNumberDouble(rowChange.Cells(xCOL_Price).Value)

                    Dim dbVATRate As Double = mInit.mGetNumberDouble(rowChange.Cells(xCOL_VATRate).Value)

                    Dim rowDtAll As DataRow = dtb.Rows(rowChange.Index)
                    ' A quantity on a line with no product is left as is, with nothing recomputed.
                    If (rowChange.Cells(xCOL_ProductID).Value & String.Empty) = String.Empty Then Exit Sub
                    ' The selected price list must hold the product with at least this quantity.
                    ' If not, the quantity is cleared and the total amount field is marked with
                    ' gc.msgInvalid.
                    If mIsExistProductTax(rowChange.Cells(xCOL_ProductID).Value.ToString, cboTAX.SelectedValue.ToString, dbTotalQtt) = False Then     'Kiem tra mat hang co thuoc nhom the nay ko?
                        rowChange.Cells(colName).Value = String.Empty
                        rowDtAll.Item(gc.FLD_TotalAmount) = gc.msgInvalid
                        Exit Sub
                    End If

                    ' Same rounding as the Price case: a price of 12,500 with quantity 2 gives
                    ' 25,000, and VAT at 10 gives 2,500.
                    Dim dbAmountHome As Double = Math.Round(dbUnitPrice * dbTotalQtt)
                    Dim dbVatAmount As Double = Math.Round(dbVATRate * (dbAmountHome / 100))

                    rowChange.Cells(xCOL_AmountHome).Value = mInit.mFormatNumber(dbAmountHome, mInit.mIntDigit_Amount)
                    rowChange.Cells(xCOL_VATAmount).Value = mInit.mFormatNumber(dbVatAmount, mInit.mIntDigit_Amount)

                    'condition to sum total V------------------
                    If mInit.mGetNumberDouble(rowDtAll.Item(gc.FLD_CostPrice)) <> 0 Then
                        ' When FLD_CostPrice is set, the total amount is FLD_CostPrice ×
                        ' FLD_TotalQuantity, e.g. 3 × 4,000 = 12,000.
                        Dim dbCostPrice As Double = 0
                        Dim dbCostAmount As Double = 0

                        dbCostPrice = mInit.mGetNumberDouble(rowDtAll.Item(gc.FLD_CostPrice))
                        dbCostAmount = dbCostPrice * mInit.mGetNumberDouble(rowDtAll.Item(gc.FLD_TotalQuantity))

                        rowDtAll.Item(gc.FLD_TotalAmount) = mInit.mFormatNumber(dbCostAmount, mInit.mIntDigit_Amount)

                    End If

                    ' mChangeProductFromProduct below recomputes the total amount from CostPrice,
                    ' or else AvgCost, and the new quantity.
                    sumTotal()
                    'Tinh gia VND cho tung mua
                    mChangeProductFromProduct(rowChange)
                Case gc.COL_Unit
                    ' The edited line's VAT rate picks which lines receive the new unit.
                    Dim dbVATRate As Double = mInit.mGetNumberDouble(rowChange.Cells(xCOL_VATRate).Value)
                    Dim sgUnit As String = rowChange.Cells(colName).Value & String.Empty
                    ' Copies the unit to every row, including this one, that has the same positive
                    ' VAT rate. Rows with a zero rate are never touched.
                    For Each iRow As DataGridViewRow In grdDetail.Rows
                        If mInit.mGetNumberDouble(iRow.Cells(xCOL_VATRate).Value) = dbVATRate And dbVATRate > 0 Then
                            iRow.Cells(colName).Value = sgUnit
                        End If
                    Next
                Case gc.COL_Spec
                    ' A spec edit changes no figure; only the footer is refreshed.
                    sumTotal()
                Case gc.COL_CostPrice
                    ' A new cost price only changes the line's total amount.
                    mChangeProductFromProduct(rowChange)
            End Select
        Catch ex As Exception
            ' Any exception ends work on this edit. Cells already written before it stay as they
            ' are.
            mInit.mShowException(ex)
        End Try
    End Sub
End Class
