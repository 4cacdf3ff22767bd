' Lets the user edit the lines of an export return in the grid dgList. Each finished cell edit
' goes through dgList_CellEndEdit to mSetNewCell, which branches on the lower-cased column name.
' Depending on the column, it checks codes against the product, store, account and detail lookups
' and opens a chooser dialog when a typed code is unknown, or it recomputes the line's amounts and
' tax from quantity, price, tax percent and the rate in txtExRate. Prices and stock checks use the
' price list selected in cboPriceCur, which the Load handler fills, so a list should be chosen
' before lines are entered. After most amount changes, mSumTotalAll refreshes the totals over all
' rows and mSetStockAccount fills an empty stock account from the product.
Imports InitModule
Imports BussinessTier
Imports EntityTier

Partial Public Class frmExportReturn
    Inherits System.Windows.Forms.Form

#Region " Members "

    ' dgList column names, lower-case.
    Private Const colProductID As String = "productid"
    Private Const colProductName As String = "productname"
    Private Const colUnitName As String = "unitname"
    Private Const colProductSpec As String = "productspec"
    Private Const colStoreID As String = "storeid"
    Private Const colSoluong As String = "soluong"
    Private Const colDonGia As String = "dongia"
    Private Const colTyGia As String = "tygia"
    Private Const colTotal As String = "total"
    Private Const colDonGiaCur As String = "dongiacur"
    Private Const colTaxPercent As String = "taxpercent"
    Private Const colCreditProductValue As String = "creditproductvalue"
    Private Const colCreditProductValueCur As String = "creditproductvaluecur"
    Private Const colGroupRowNum As String = "grouprownum"
    Private Const colCreditProductValuePercent As String = "creditproductvaluepercent"
    Private Const colTaxType As String = "taxtype"
    Private Const colTaxAccID As String = "taxaccid"
    Private Const colTaxDetail1 As String = "taxdetail1"
    Private Const colTaxDetail2 As String = "taxdetail2"
    Private Const colDebitAccID As String = "debitaccid"
    Private Const colDebitDetail1 As String = "debitdetail1"
    Private Const colDebitDetail2 As String = "debitdetail2"
    Private Const colCreditAccID As String = "creditaccid"
    Private Const colCreditDetail1 As String = "creditdetail1"
    Private Const colCreditDetail2 As String = "creditdetail2"
    Private Const colExpenseTKN As String = "expensetkn"
    Private Const colStockDetail1 As String = "stockdetail1"
    Private Const colStockDetail2 As String = "stockdetail2"
    Private Const colCostID As String = "costid"
    Private Const colNote As String = "note"

    ' Settings of PresentationTier.exe.config.
    Private intGroupID As Integer = CInt(Val(ConfigurationManager.AppSettings("GroupID")))
    ''' <summary>
    ''' Concatenating with String.Empty turns a missing setting (Nothing) into an empty string, so
    ''' later comparisons and cell assignments never see Nothing; intGroupID above likewise becomes
    ''' 0 when its setting is not numeric, because Val returns 0 for such text.
    ''' </summary>
    Private strTaxAccID As String = ConfigurationManager.AppSettings("TaxAccID") & String.Empty

    ''' <summary>The rate of the foreign entries; 1 means there are none.</summary>
    Private ReadOnly Property dblExRateItem As Double
        Get
            ' The rate is parsed from the text box on every read, so each recomputation in
            ' mSetNewCell uses whatever the box holds at that moment rather than a cached value.
            Return mGetNumberDouble(txtExRate.Text)
        End Get
    End Property

    ''' <summary>
    ''' Binds the price-list combo that every product lookup in mSetNewCell reads through
    ''' SelectedValue; a failure while loading the lists is reported and the combo stays unbound.
    ''' </summary>
    Private Sub frmExportReturn_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Try
            ' Display and value members are set before DataSource so the binding uses ListID from
            ' the start; both show and return the same list identifier.
            cboPriceCur.DisplayMember = "ListID"
            cboPriceCur.ValueMember = "ListID"
            cboPriceCur.DataSource = PriceListBus.GetListID
        Catch ex As Exception
            mShowException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Each committed edit is routed by the edited column's name, so the logic always works on the
    ''' grid's current row rather than on e.RowIndex.
    ''' </summary>
    Private Sub dgList_CellEndEdit(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles dgList.CellEndEdit
        mSetNewCell(dgList.Columns(e.ColumnIndex).Name)
    End Sub

    ''' <summary>True when the product has a price in the list chosen in cboPriceCur.</summary>
    Private Function isExist(ByVal strProductID As String, ByVal strPriceCur As String) As Boolean
        ' The price list is passed first and the product second, the reverse of this method's own
        ' parameter order.
        Return PriceListBus.isExist(strPriceCur, strProductID)
    End Function

    Private Function mGetPriceProduct(ByVal strProductID As String, ByVal strPriceCur As String) As Double
        ' Same argument order as isExist; mSetNewCell calls this only after isExist has confirmed
        ' that a price is present.
        Return PriceListBus.GetPrice(strPriceCur, strProductID)
    End Function

    ''' <summary>True when the list chosen in cboPriceCur holds at least dblQuantity of the product.</summary>
    Private Function mCheckQuantity(ByVal strProductID As String, ByVal strPriceCur As String, ByVal dblQuantity As Double) As Boolean
        ' The third argument carries the requested quantity, so a false result makes the
        ' colSoluong branch blank the quantity cell.
        Return PriceListBus.isExist(strPriceCur, strProductID, dblQuantity)
    End Function

    ''' <summary>Fills the line's stock account and its details from its product, when the account is empty.</summary>
    Private Sub mSetStockAccount(ByVal vdRow As DataGridViewRow)
        ' The product is looked up before the empty check, but nothing is written when the product
        ' is unknown or the stock account cell already holds a value, so an account the user typed
        ' is never overwritten.
        Dim objItem As ProductEntity = ProductBus.GetItemByKey(vdRow.Cells(colProductID).Value & String.Empty)
        If objItem Is Nothing OrElse vdRow.Cells(colTKN.Name).Value & String.Empty <> String.Empty Then Exit Sub
        vdRow.Cells(colTKN.Name).Value = objItem.StockAccount
        vdRow.Cells(colDt1.Name).Value = objItem.StockDetail1
        vdRow.Cells(colDt2.Name).Value = objItem.StockDetail2
    End Sub

    Private Sub mSumTotalAll()
        ' dgList.mSum is applied to the whole colTotal and colCreditProductValue columns, so the
        ' label shows the totals of every row, not only the edited one.
        lblTotal.Text = "Amount: " & mFormatNumber(dgList.mSum(colTotal), mIntDigit_Amount) & "    Tax: " & mFormatNumber(dgList.mSum(colCreditProductValue), mIntDigit_Amount)
    End Sub

#End Region

#Region " Methods "

    ''' <summary>
    ''' Dispatches one committed cell edit of the current row. Code columns are checked against
    ''' their lookups, with a chooser dialog shown for unknown codes. Amount columns recompute the
    ''' dependent amount and tax cells and then refresh the totals. Most branches end with
    ''' mSetStockAccount. Any exception is shown to the user, and cells written before the failure
    ''' keep their new values.
    ''' </summary>
    Private Sub mSetNewCell(ByVal strColName As String)
        Try
            Dim dblPriceProductCur As Double = 0
            Dim vdRow As DataGridViewRow = dgList.CurrentRow
            ' The configured group ID is passed to every chooser dialog except the expense account
            ' chooser, which uses its own fixed arguments.
            Dim vstrCode = intGroupID
            ' The grid column name is lower-cased so that it matches the lower-case constants
            ' whatever its case in the grid.
            Select Case strColName.ToLower
                Case colProductID
                    Dim vstrProductID As String = vdRow.Cells(strColName).Value & String.Empty
                    If vstrProductID.Trim = String.Empty Then Exit Sub
                    ' An unknown code opens the product chooser pre-filtered by what was typed. A
                    ' cancelled choice (empty ID) clears the product, name, unit, spec and store
                    ' cells and stops there.
                    If Not ProductBus.isExist(vstrProductID.ToUpper) Then
                        Dim frmProduct As New frmProductChoice(vstrCode)
                        frmProduct.strPrefix = vstrProductID
                        mInit.mShowFromDialog(frmProduct)
                        vstrProductID = frmProduct.retProductID
                        If vstrProductID = String.Empty Then
                            vdRow.Cells(strColName).Value = vstrProductID
                            vdRow.Cells(colProductName).Value = String.Empty
                            vdRow.Cells(colUnitName).Value = String.Empty
                            vdRow.Cells(colProductSpec).Value = String.Empty
                            vdRow.Cells(colStoreID).Value = String.Empty
                            Exit Sub
                        End If
                    End If

                    ' Even a valid product is rejected when the selected price list has no price
                    ' for it. Only the product cell is cleared; the name and other cells filled by
                    ' an earlier edit keep their values.
                    If Not isExist(vstrProductID, cboPriceCur.SelectedValue & String.Empty) Then
                        mShowMessage(constMessIfPriceNull, constPriceList, String.Empty, rtMessageWarning)
                        vdRow.Cells(strColName).Value = String.Empty
                        Exit Sub
                    End If

                    dblPriceProductCur = mGetPriceProduct(vstrProductID, cboPriceCur.SelectedValue & String.Empty)

                    vdRow.Cells(colDonGia).Value = mFormatNumber(dblPriceProductCur, mIntDigit_Price)
                    Dim objItem As ProductEntity = ProductBus.GetItemByKey(vstrProductID)
                    ' The cell is rewritten with the stored ID, replacing the typed or chosen
                    ' text; the name gets the spec in parentheses, so name Bolt with spec M8 shows
                    ' as Bolt (M8).
                    vdRow.Cells(strColName).Value = objItem.ID
                    vdRow.Cells(colProductName).Value = objItem.Name & IIf(objItem.Spec <> String.Empty, " (" & objItem.Spec & ")", String.Empty)
                    vdRow.Cells(colUnitName).Value = objItem.Unit
                    vdRow.Cells(colProductSpec).Value = objItem.Spec
                    ' The store is filled only when exactly one store exists; with several stores
                    ' the user must enter it in the colStoreID column.
                    If StoreBus.GetListArr.Count = 1 Then
                        vdRow.Cells(colStoreID).Value = CType(StoreBus.GetListArr(0), StoreEntity).ID
                    End If

                    ' These three lines fill the stock account and details only where the cells
                    ' are empty, so values already on the line survive a change of product.
                    vdRow.Cells(colTKN.Name).Value = IIf(vdRow.Cells(colTKN.Name).Value & String.Empty = String.Empty, objItem.StockAccount & String.Empty, vdRow.Cells(colTKN.Name).Value & String.Empty)
                    vdRow.Cells(colDt1.Name).Value = IIf(vdRow.Cells(colDt1.Name).Value & String.Empty = String.Empty, objItem.StockDetail1 & String.Empty, vdRow.Cells(colDt1.Name).Value & String.Empty)
                    vdRow.Cells(colDt2.Name).Value = IIf(vdRow.Cells(colDt2.Name).Value & String.Empty = String.Empty, objItem.StockDetail2 & String.Empty, vdRow.Cells(colDt2.Name).Value & String.Empty)
                    ' A tax account is defaulted from the configured strTaxAccID only when the
                    ' line already carries a tax value; the detail cells are just turned from
                    ' Nothing into empty strings.
                    If mGetNumberDouble(vdRow.Cells(dgcTaxValue.Name).Value) <> 0 Then
                        vdRow.Cells(dgcTaxAccID.Name).Value = IIf(vdRow.Cells(dgcTaxAccID.Name).Value & String.Empty = String.Empty, strTaxAccID, vdRow.Cells(dgcTaxAccID.Name).Value & String.Empty)
                        vdRow.Cells(dgcTaxDetail1.Name).Value = vdRow.Cells(dgcTaxDetail1.Name).Value & String.Empty
                        vdRow.Cells(dgcTaxDetail2.Name).Value = vdRow.Cells(dgcTaxDetail2.Name).Value & String.Empty
                    End If

                    ' When txtDetail3 holds a detail code, the debit account defaults to the
                    ' account of the first AccDt1 record with that detail, or stays empty when
                    ' none is found, and the debit detail 1 defaults to the code itself.
                    If txtDetail3.Text <> String.Empty Then
                        Dim strAccID As String = String.Empty
                        Dim listChk As ArrayList = AccDt1Bus.ListDataByDetail1ID(txtDetail3.Text)
                        If listChk.Count > 0 Then strAccID = CType(listChk.Item(0), AccDt1Entity).AccountID
                        vdRow.Cells(dgcDebitAccID.Name).Value = IIf(vdRow.Cells(dgcDebitAccID.Name).Value & String.Empty = String.Empty, strAccID, vdRow.Cells(dgcDebitAccID.Name).Value & String.Empty)
                        vdRow.Cells(dgcDebitDetail1.Name).Value = IIf(vdRow.Cells(dgcDebitDetail1.Name).Value & String.Empty = String.Empty, txtDetail3.Text, vdRow.Cells(dgcDebitDetail1.Name).Value & String.Empty)
                        vdRow.Cells(dgcDebitDetail2.Name).Value = vdRow.Cells(dgcDebitDetail2.Name).Value & String.Empty
                    End If
                    ' Runs after the stock cells above were defaulted, so it writes only if the
                    ' product's own stock account was empty.
                    mSetStockAccount(vdRow)

                Case colStoreID
                    Dim strStoreID As String = vdRow.Cells(strColName).Value & String.Empty
                    If strStoreID.Trim = String.Empty Then Exit Sub

                    ' An unknown store opens the store chooser and stores its result, empty when
                    ' nothing is chosen; a known store is kept upper-cased.
                    If Not StoreBus.isExist(strStoreID.ToUpper) Then
                        Dim frm As New frmStoreChoice(vstrCode)
                        mInit.mShowFromDialog(frm)
                        strStoreID = frm.retStoreID
                        vdRow.Cells(strColName).Value = strStoreID
                    Else
                        vdRow.Cells(strColName).Value = strStoreID.ToUpper
                    End If
                ' Clears the two cells immediately to the right of the edited account, so this
                ' relies on the grid placing that account's detail columns right after it.
                Case colDebitAccID, colCreditAccID
                    vdRow.Cells(dgList.CurrentCell.ColumnIndex + 1).Value = String.Empty
                    vdRow.Cells(dgList.CurrentCell.ColumnIndex + 2).Value = String.Empty
                    Dim strID As String = dgList.CurrentCell.Value & String.Empty
                    If strID.Trim = String.Empty Then Exit Sub
                    Dim objItem As AccountEntity = AccountBus.GetItemByID(strID)
                    ' An account that has child accounts, or that does not exist, cannot be used
                    ' directly; the chooser replaces it, and a valid account is left as typed.
                    If AccountBus.isHasChild(strID) Or objItem Is Nothing Then
                        Dim frm As New frmAccountChoice(vstrCode, strID)
                        mInit.mShowFromDialog(frm)
                        vdRow.Cells(strColName).Value = frm.retAccID
                        Exit Sub
                    End If
                Case colExpenseTKN
                    vdRow.Cells(dgList.CurrentCell.ColumnIndex + 1).Value = String.Empty
                    vdRow.Cells(dgList.CurrentCell.ColumnIndex + 2).Value = String.Empty
                    Dim strID As String = dgList.CurrentCell.Value & String.Empty
                    If strID.Trim = String.Empty Then Exit Sub
                    Dim objItem As AccountEntity = AccountBus.GetItemByID(strID)
                    If AccountBus.isHasChild(strID) Or objItem Is Nothing Then
                        ' Unlike the debit and credit branch, the chooser here gets fixed
                        ' arguments instead of the group ID and the typed code.
                        Dim frm As New frmAccountChoice("3", AccountEntity.constNhomDoiTUong)
                        mInit.mShowFromDialog(frm)
                        vdRow.Cells(strColName).Value = frm.retAccID
                        Exit Sub
                    End If
                ' Changing detail 1 clears the detail 2 cell to its right. Without an account,
                ' read through dgList.AccID, the detail is blanked, and an unknown pair of account
                ' and detail opens the detail chooser.
                Case colDebitDetail1, colCreditDetail1, colStockDetail1
                    vdRow.Cells(dgList.CurrentCell.ColumnIndex + 1).Value = String.Empty
                    Dim strAccountID As String = dgList.AccID
                    Dim strDetailID As String = dgList.CurrentCell.Value & String.Empty
                    If strAccountID = String.Empty Then vdRow.Cells(strColName).Value = String.Empty : Exit Sub
                    If strDetailID.Trim = String.Empty Then Exit Sub

                    Dim obj As AccDt1Entity = AccDt1Bus.GetItemByKey(strAccountID, strDetailID)
                    If obj IsNot Nothing Then
                        vdRow.Cells(strColName).Value = strDetailID.ToUpper
                    Else
                        Dim frmPop As New frmDetail1Choice(vstrCode, strAccountID)
                        mInit.mShowFromDialog(frmPop)
                        vdRow.Cells(strColName).Value = frmPop.retDt1ID
                    End If
                ' Detail 2 needs both the account and detail 1; if either is missing the cell is
                ' blanked, otherwise the triple is checked and an unknown one opens the chooser.
                Case colDebitDetail2, colCreditDetail2, colStockDetail2
                    Dim strAccountID As String = dgList.AccID
                    Dim strDetailID1 As String = dgList.Detail1
                    Dim strDetailID2 As String = dgList.CurrentCell.Value & String.Empty
                    If strAccountID = String.Empty Or strDetailID1 = String.Empty Then vdRow.Cells(strColName).Value = String.Empty : Exit Sub
                    If strDetailID2.Trim = String.Empty Then Exit Sub

                    Dim obj As AccDt1Dt2Entity = AccDt1Dt2Bus.GetItemByKey(strAccountID, strDetailID1, strDetailID2)
                    If obj IsNot Nothing Then
                        vdRow.Cells(strColName).Value = strDetailID2.ToUpper
                    Else
                        Dim frmPop As New frmDetail2Choice(vstrCode, strAccountID, strDetailID1)
                        mInit.mShowFromDialog(frmPop)
                        vdRow.Cells(strColName).Value = frmPop.retDt2ID
                    End If

                Case colTyGia
                    ' With a rate of 1 (no foreign entries) the cell is reset to "0" and the
                    ' branch exits before the totals and stock account are refreshed.
                    If dblExRateItem = 1 Then
                        vdRow.Cells(strColName).Value = "0"
                        Exit Sub
                    Else
                        Dim dblGiaNT As Double = mGetNumberDouble(vdRow.Cells(strColName).Value)
                        Dim dblDonGia As Double

                        'assign new values
                        dblDonGia = dblGiaNT * dblExRateItem
                        ' The edited value is taken as the foreign unit price, and its converted
                        ' value goes to the column just left of it. With rate 2, price 5 and
                        ' quantity 3, that column gets 10, colDonGiaCur 15 and colTotal 30.
                        vdRow.Cells(dgList.CurrentCell.ColumnIndex - 1).Value = mFormatNumber(dblDonGia, mIntDigit_Amount)

                        Dim dblSoluong As Double, dblThanhTien As Double, dblThanhTienNguyenTe As Double
                        'get current row's values
                        dblSoluong = mGetNumberDouble(vdRow.Cells(colSoluong).Value)

                        'assign new values
                        dblThanhTienNguyenTe = dblGiaNT * dblSoluong
                        dblThanhTien = dblGiaNT * dblSoluong * dblExRateItem

                        vdRow.Cells(colDonGiaCur).Value = mFormatNumber(dblThanhTienNguyenTe, mIntDigitDecimal)
                        vdRow.Cells(colTotal).Value = mFormatNumber(dblThanhTien, mIntDigit_Amount)

                        Dim dblThueSuat As Double, dblThueNguyenTe As Double, dblThue As Double
                        dblThueSuat = mGetNumberDouble(vdRow.Cells(colTaxPercent).Value)

                        ' Tax is recomputed from the freshly written totals: at colTaxPercent 10
                        ' the example gives 3 on colTotal and 1.5 on colDonGiaCur.
                        dblThue = ((dblThueSuat) * mGetNumberDouble(vdRow.Cells(colTotal).Value)) / 100
                        dblThueNguyenTe = ((dblThueSuat) * mGetNumberDouble(vdRow.Cells(colDonGiaCur).Value)) / 100

                        'set value to another columns
                        vdRow.Cells(colCreditProductValue).Value = mFormatNumber(dblThue, mIntDigit_Amount)
                        vdRow.Cells(colCreditProductValueCur).Value = mFormatNumber(dblThueNguyenTe, mIntDigitDecimal)

                    End If
                    mSumTotalAll()
                    mSetStockAccount(vdRow)
                Case colDonGia
                    ' As in colTyGia, a rate of 1 sets the cell to 0 and exits without refreshing
                    ' the totals.
                    If dblExRateItem = 1 Then
                        vdRow.Cells(strColName).Value = 0
                        Exit Sub
                    Else
                        Dim dblDonGiaNT As Double = mGetNumberDouble(vdRow.Cells(strColName).Value)
                        Dim dblThanhTien As Double

                        'assign new values
                        dblThanhTien = dblDonGiaNT * dblExRateItem
                        ' The edited value is treated as a foreign amount and converted into the
                        ' column to its left. Tax is taken from colTotal and colDonGiaCur as they
                        ' stand, not from the new value.
                        vdRow.Cells(dgList.CurrentCell.ColumnIndex - 1).Value = mFormatNumber(dblThanhTien, mIntDigit_Amount)

                        Dim dblThueSuat As Double, dblThueNguyenTe As Double, dblThue As Double
                        dblThueSuat = mGetNumberDouble(vdRow.Cells(colTaxPercent).Value)

                        dblThue = ((dblThueSuat) * mGetNumberDouble(vdRow.Cells(colTotal).Value)) / 100
                        dblThueNguyenTe = ((dblThueSuat) * mGetNumberDouble(vdRow.Cells(colDonGiaCur).Value)) / 100

                        'set value to another columns
                        vdRow.Cells(colCreditProductValue).Value = mFormatNumber(dblThue, mIntDigit_Amount)
                        vdRow.Cells(colCreditProductValueCur).Value = mFormatNumber(dblThueNguyenTe, mIntDigitDecimal)

                        ' The unit prices are derived only when the foreign unit price is still 0
                        ' and the quantity is nonzero, which also avoids dividing by zero: rate 2,
                        ' amount 300 and quantity 3 give foreign price 100 and price 200.
                        If mGetNumberDouble(vdRow.Cells(dgcGiaNT.Name).Value) = 0 And Not mGetNumberDouble(vdRow.Cells(dgcSoluong.Name).Value) = 0 Then
                            Dim dblSoluong As Double = mGetNumberDouble(vdRow.Cells(dgcSoluong.Name).Value)
                            Dim dblRate As Double = dblDonGiaNT / dblSoluong
                            Dim dblExRate As Double = dblRate * dblExRateItem
                            vdRow.Cells(dgcGiaNT.Name).Value = mFormatNumber(dblRate, mIntDigitDecimal)
                            vdRow.Cells(dgcDonGia.Name).Value = mFormatNumber(dblExRate, mIntDigit_Price)
                        End If

                    End If
                    mSumTotalAll()
                    mSetStockAccount(vdRow)
                Case colDonGiaCur
                    ' A rate of 1 again resets the cell to 0; otherwise only the converted amount
                    ' on the left changes, and tax is not recomputed here.
                    If dblExRateItem = 1 Then
                        vdRow.Cells(strColName).Value = 0
                        Exit Sub
                    Else
                        Dim dblThanhTienNguyenTe As Double = mGetNumberDouble(vdRow.Cells(strColName).Value)
                        Dim dblThanhTien As Double

                        dblThanhTien = dblThanhTienNguyenTe * dblExRateItem
                        vdRow.Cells(dgList.CurrentCell.ColumnIndex - 1).Value = mFormatNumber(dblThanhTien, mIntDigit_Amount)
                    End If
                    mSumTotalAll()
                Case colTaxPercent
                    Dim dblThue As Double, dblThueNguyenTe As Double, dblThueSuat As Double
                    dblThueSuat = mGetNumberDouble(vdRow.Cells(colTaxPercent).Value)

                    ' Both taxes are recomputed from the current totals, so colTaxPercent 10 on
                    ' colTotal 1000 gives 100.
                    dblThue = dblThueSuat * mGetNumberDouble(vdRow.Cells(colTotal).Value) / 100
                    dblThueNguyenTe = dblThueSuat * mGetNumberDouble(vdRow.Cells(colDonGiaCur).Value) / 100

                    vdRow.Cells(colCreditProductValue).Value = mFormatNumber(dblThue, mIntDigit_Amount)
                    vdRow.Cells(colCreditProductValueCur).Value = mFormatNumber(dblThueNguyenTe, mIntDigitDecimal)

                    ' Unlike the product branch, this overwrites the tax account with the
                    ' configured strTaxAccID and clears its details whenever the line carries a
                    ' tax value.
                    If mGetNumberDouble(vdRow.Cells(dgcTaxValue.Name).Value) <> 0 Then
                        vdRow.Cells(colTaxAccID).Value = strTaxAccID
                        vdRow.Cells(colTaxDetail1).Value = String.Empty
                        vdRow.Cells(colTaxDetail2).Value = String.Empty
                    End If
                    mSumTotalAll()
                    mSetStockAccount(vdRow)
                Case colGroupRowNum
                    Dim dblDonGia As Double = mGetNumberDouble(vdRow.Cells(strColName).Value)
                    Dim dblSoluong As Double = mGetNumberDouble(vdRow.Cells(colSoluong).Value)
                    Dim dblThueSuat As Double = mGetNumberDouble(vdRow.Cells(colTaxPercent).Value)
                    ' Math.Round rounds halves to even, so 37.5 becomes 38 but 36.5 becomes 36.
                    ' Tax is taken from the rounded amount and is not itself rounded: 38 at
                    ' colTaxPercent 10 gives 3.8.
                    Dim dblThanhTien As Double = Math.Round(dblDonGia * dblSoluong)
                    ' Same arithmetic as the colSoluong branch, except that the tax is not rounded
                    ' here.
                    Dim dblThue As Double = dblThueSuat * (dblThanhTien / 100)

                    vdRow.Cells(colTotal).Value = mFormatNumber(dblThanhTien, mIntDigit_Amount)
                    vdRow.Cells(colCreditProductValue).Value = mFormatNumber(dblThue, mIntDigit_Amount)
                    mSumTotalAll()
                    mSetStockAccount(vdRow)
                Case colCreditProductValuePercent
                    Dim dblThueSuat As Double, dblThanhTien As Double, dblThue As Double
                    dblThueSuat = mGetNumberDouble(vdRow.Cells(colTaxPercent).Value)
                    dblThanhTien = mGetNumberDouble(vdRow.Cells(strColName).Value)

                    ' The edited cell is treated as the amount. 500 at colTaxPercent 8 gives 40.
                    dblThue = dblThueSuat * (dblThanhTien / 100)

                    vdRow.Cells(colCreditProductValue).Value = mFormatNumber(dblThue, mIntDigit_Amount)

                    ' A unit price is filled only when it is 0 and the quantity is nonzero: amount
                    ' 500 with quantity 4 gives 125.
                    If mGetNumberDouble(vdRow.Cells(dgcDonGia.Name).Value) = 0 And Not mGetNumberDouble(vdRow.Cells(dgcSoluong.Name).Value) = 0 Then
                        Dim dblSoluong As Double = mGetNumberDouble(vdRow.Cells(dgcSoluong.Name).Value)
                        Dim dblDonGia As Double = dblThanhTien / dblSoluong
                        vdRow.Cells(dgcDonGia.Name).Value = mFormatNumber(dblDonGia, mIntDigit_Price)
                    End If
                    mSumTotalAll()
                    mSetStockAccount(vdRow)
                Case colSoluong
                    Dim dblSoluong As Double = mGetNumberDouble(vdRow.Cells(strColName).Value)
                    Dim dblDonGia As Double = mGetNumberDouble(vdRow.Cells(colDonGia).Value)
                    Dim dblThueSuat As Double = mGetNumberDouble(vdRow.Cells(colTaxPercent).Value)
                    ' A line without a product is left untouched. A quantity the price list cannot
                    ' cover is blanked, and totals are then not recomputed.
                    If vdRow.Cells(colProductID).Value & String.Empty = String.Empty Then Exit Sub
                    If Not mCheckQuantity(vdRow.Cells(colProductID).Value.ToString, cboPriceCur.SelectedValue & String.Empty, dblSoluong) Then
                        vdRow.Cells(strColName).Value = String.Empty
                        Exit Sub
                    End If

                    ' Both the amount and the tax are rounded half to even: price 12.5 and
                    ' quantity 3 give 38, and colTaxPercent 10 of 38 gives 3.8, rounded to 4.
                    Dim dblThanhTien As Double = Math.Round(dblDonGia * dblSoluong)
                    Dim dblThue As Double = Math.Round(dblThueSuat * (dblThanhTien / 100))

                    vdRow.Cells(colTotal).Value = mFormatNumber(dblThanhTien, mIntDigit_Amount)
                    vdRow.Cells(colCreditProductValue).Value = mFormatNumber(dblThue, mIntDigit_Amount)
                    mSumTotalAll()
                    mSetStockAccount(vdRow)
                Case colTaxType
                    Dim dblThueSuat As Double = mGetNumberDouble(vdRow.Cells(colTaxPercent).Value)
                    Dim strTaxType As String = vdRow.Cells(strColName).Value & String.Empty
                    ' The new tax type is copied to every row with the same positive tax percent,
                    ' so rows at 0 percent are never changed in bulk.
                    For Each dgRow As DataGridViewRow In dgList.Rows
                        If mGetNumberDouble(dgRow.Cells(colTaxPercent).Value) = dblThueSuat And dblThueSuat > 0 Then
                            dgRow.Cells(strColName).Value = strTaxType
                        End If
                    Next
                Case colCostID
                    ' A cost code change only refreshes the totals; nothing on the line is
                    ' recomputed.
                    mSumTotalAll()
                Case colNote
                    mSetStockAccount(vdRow)

            End Select
        Catch ex As Exception
            ' Any failure in a lookup or a dialog is shown to the user here and not rethrown.
            mShowException(ex)
        End Try

    End Sub

#End Region

End Class
