''' <summary>
''' Drives frmSaleReturn through grdDetail, an AccountGrid, typing into named cells and checking the
''' line, dtb and lblTotal. Found codes are upper-cased, unknown ones open a chooser, and refused
''' products and details are cleared. SaleReturnFigureTests traces how quantity, prices, amounts,
''' VAT and cost move when one of them is typed: in foreign currency through txtRate, and in home
''' currency with rounding.
''' </summary>
Public Class SaleReturnTests
    <Fact>
    Sub KnownProductFillsTheLine()
        Dim frm As frmSaleReturn = mOpen(Of frmSaleReturn)()
        frm.txtDeadLine.Text = "KH01"
        mType(frm.grdDetail, "ProductID", "sp01")
        mType(frm.grdDetail, "Quantity", "5")
        Dim lstValue = frm.grdDetail.Rows(0).Cells.Cast(Of DataGridViewCell).Select(Function(c) c.Value & "")
        Assert.Equal("SP01|Bolt (M6)|pcs|M6|K1|5|12,345.60||61,728.00|||0.00|||||5212|HB|HB1|131|KH01|||12,000.00|60,000.00", String.Join("|", lstValue))
        Assert.Equal(2, frm.grdDetail.Rows.Count)
        Assert.Equal("60,000.00", frm.dtb.Rows(0)("CostAmount"))
    End Sub

    <Fact>
    Sub UnknownProductOpensTheChooser()
        Dim frm As frmSaleReturn = mOpen(Of frmSaleReturn)()
        Dim lstListed = mChoose("SP02")
        mType(frm.grdDetail, "ProductID", "x")
        Assert.Equal("frmProductChoice: SP01  Bolt", lstListed(0))
        Assert.Equal("Nut", mCell(frm.grdDetail, "ProductName"))
        mChoose(Nothing)
        mType(frm.grdDetail, "ProductID", "y")
        Assert.Equal("||||", mCells(frm.grdDetail, 0, "ProductID", "ProductName", "Unit", "Spec", "StoreID"))
    End Sub

    <Fact>
    Sub ProductOutsideTheListIsRefused()
        Dim frm As frmSaleReturn = mOpen(Of frmSaleReturn)()
        frm.cboTAX.SelectedValue = "USD"
        Dim strTitle = mAcknowledge()
        mType(frm.grdDetail, "ProductID", "vt03")
        Assert.Equal(mMsg.TITLE_ERROR, strTitle())
        Assert.Equal("", mCell(frm.grdDetail, "ProductID") & mCell(frm.grdDetail, "ProductName"))
    End Sub

    <Fact>
    Sub StoreIsUpperCasedOrChosen()
        Dim frm As frmSaleReturn = mOpen(Of frmSaleReturn)()
        mType(frm.grdDetail, "StoreID", "k1")
        Assert.Equal("K1", mCell(frm.grdDetail, "StoreID"))
        Dim lstListed = mChoose("K1")
        mType(frm.grdDetail, "StoreID", "k9")
        Assert.Equal("frmStoreChoice: K1", lstListed(0))
        Assert.Equal("K1", mCell(frm.grdDetail, "StoreID"))
    End Sub

    <Fact>
    Sub AccountsAndDetailsAreCheckedInTheirGroup()
        Dim frm As frmSaleReturn = mOpen(Of frmSaleReturn)()
        Dim grd = frm.grdDetail
        mType(grd, "CreditDt1ID", "KH01")
        Assert.Equal("", mCell(grd, "CreditDt1ID"))
        mType(grd, "CreditID", "131")
        mType(grd, "CreditDt1ID", "kh01")
        mType(grd, "CreditDt2ID", "hd02")
        Assert.Equal("131|KH01|HD02", mCells(grd, 0, "CreditID", "CreditDt1ID", "CreditDt2ID"))
        Dim lstListed = mChoose("HD01")
        mType(grd, "CreditDt2ID", "zz")
        Assert.Equal({"frmDetail2Choice: HD01", "HD01", "HD02"}, lstListed)
        lstListed = mChoose("KH02")
        mType(grd, "CreditDt1ID", "zz")
        Assert.Equal({"frmDetail1Choice: KH01", "KH01", "KH02"}, lstListed)
        Assert.Equal("KH02", mCell(grd, "CreditDt1ID"))
        lstListed = mChoose("1561")
        mType(grd, "CreditID", "156")
        Assert.Equal("1561|||", mCells(grd, 0, "CreditID", "CreditDt1ID", "CreditDt2ID", "DebitID"))
        lstListed = mChoose(Nothing)
        mType(grd, "VATID", "3331")
        Assert.Equal({"frmAccountChoice: 33311  Output VAT, home", "33311  Output VAT, home", "33312  Output VAT, import"}, lstListed)
    End Sub
End Class

Public Class SaleReturnFigureTests
    <Fact>
    Sub ForeignEntriesUseTheRate()
        Dim frm As frmSaleReturn = mOpen(Of frmSaleReturn)()
        Dim grd = frm.grdDetail
        mType(grd, "Quantity", "5")
        mType(grd, "VATRate", "10")
        mType(grd, "PriceNoTax", "5000")
        Assert.Equal("0", mCell(grd, "PriceNoTax"))
        frm.txtRate.Text = "2"
        mType(grd, "PriceNoTax", "5000")
        Assert.Equal("10,000.00|25,000.00|50,000.00|5,000.00|2,500.00", mCells(grd, 0, "Price", "AmountForeign", "AmountHome", "VATAmount", "SCVAT"))
        mType(grd, "SCVAT", "100")
        Assert.Equal("200.00", mCell(grd, "VATAmount"))
        mType(grd, "AmountForeign", "30000")
        Assert.Equal("60,000.00|6,000.00|3,000.00|5000", mCells(grd, 0, "AmountHome", "VATAmount", "SCVAT", "PriceNoTax"))
        mType(grd, "VATRate", "5")
        Assert.Equal("3,000.00|33311", mCells(grd, 0, "VATAmount", "VATID"))
        mType(grd, "Quantity", "4", 1)
        mType(grd, "AmountForeign", "100", 1)
        Assert.Equal("25.00|50.00|200.00", mCells(grd, 1, "PriceNoTax", "Price", "AmountHome"))
        Assert.Equal("Amount: 60,200.00    VAT: 3,000.00", frm.lblTotal.Text)
    End Sub

    <Fact>
    Sub HomeEntriesRoundAndCheckTheQuantity()
        Dim frm As frmSaleReturn = mOpen(Of frmSaleReturn)()
        Dim grd = frm.grdDetail
        mType(grd, "ProductID", "sp01")
        mType(grd, "VATRate", "10")
        mType(grd, "Quantity", "2")
        mType(grd, "Price", "12345.6")
        Assert.Equal("24,691.00|2,469.00", mCells(grd, 0, "AmountHome", "VATAmount"))
        mType(grd, "Quantity", "6000")
        Assert.Equal("|Invalid", mCell(grd, "Quantity") & "|" & frm.dtb.Rows(0)("CostAmount"))
        mType(grd, "CostPrice", "3")
        mType(grd, "Quantity", "4000")
        Assert.Equal("12,000.00", frm.dtb.Rows(0)("CostAmount"))
        mType(grd, "VATRate", "10", 1)
        mType(grd, "Quantity", "4", 1)
        mType(grd, "AmountHome", "50000", 1)
        Assert.Equal("5,000.00|12,500.00", mCells(grd, 1, "VATAmount", "Price"))
        Assert.Equal("Amount: 49,432,400.00    VAT: 4,943,240.00", frm.lblTotal.Text)
    End Sub

    <Fact>
    Sub UnitIsCopiedToLinesWithTheSameRate()
        Dim frm As frmSaleReturn = mOpen(Of frmSaleReturn)()
        Dim grd = frm.grdDetail
        mType(grd, "VATRate", "10")
        mType(grd, "VATRate", "10", 1)
        mType(grd, "Spec", "x", 2)
        mType(grd, "Unit", "kg")
        Assert.Equal("kg|kg|", mCell(grd, "Unit") & "|" & mCell(grd, "Unit", 1) & "|" & mCell(grd, "Unit", 2))
    End Sub
End Class
