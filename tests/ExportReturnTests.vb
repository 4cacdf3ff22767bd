''' <summary>
''' Drives frmExportReturn through its dgList grid, typing into named cells and checking the values
''' the line ends up with. Product, store and detail codes are upper-cased when found; unknown ones
''' open a chooser whose pick, or lack of one, decides the cell. Amounts follow the header rate and
''' the tax percent, line totals are rounded to whole units, and the figures are summed in lblTotal.
''' </summary>
Public Class ExportReturnTests
    <Fact>
    Sub KnownProductFillsTheLine()
        Dim frm As frmExportReturn = mOpen(Of frmExportReturn)()
        Dim grd = frm.dgList
        frm.txtDetail3.Text = "NCC01"
        mType(grd, "creditproductvalue", "5")
        mType(grd, "productid", "sp01")
        Assert.Equal("SP01|Bolt (M6)|pcs|M6|K1|||12,345.60|||||5|||||1331|||331|NCC01|||||1561|K1|A1||", String.Join("|", grd.Rows(0).Cells.Cast(Of DataGridViewCell).Select(Function(c) c.Value & "")))
    End Sub

    <Fact>
    Sub UnknownOrUnpricedProductIsChosenOrRefused()
        Dim frm As frmExportReturn = mOpen(Of frmExportReturn)()
        Dim grd = frm.dgList
        Dim lstListed = mChoose("VT03")
        mType(grd, "productid", "vt")
        Assert.Equal({"frmProductChoice: VT03  Washer", "VT03  Washer", "SP01  Bolt", "SP02  Nut"}, lstListed)
        Assert.Equal("Washer (W8)", mCell(grd, "productname"))
        mChoose(Nothing)
        mType(grd, "productid", "x")
        Assert.Equal("||||", mCells(grd, 0, "productid", "productname", "unitname", "productspec", "storeid"))
        frm.cboPriceCur.SelectedValue = "USD"
        Dim strTitle = mAcknowledge()
        mType(grd, "productid", "vt03")
        Assert.Equal(mMsg.constPriceList, strTitle())
        Assert.Equal("", mCell(grd, "productid"))
    End Sub

    <Fact>
    Sub StoreIsUpperCasedOrChosen()
        Dim frm As frmExportReturn = mOpen(Of frmExportReturn)()
        mType(frm.dgList, "storeid", "k1")
        Assert.Equal("K1", mCell(frm.dgList, "storeid"))
        Dim lstListed = mChoose("K1")
        mType(frm.dgList, "storeid", "k9")
        Assert.Equal("frmStoreChoice: K1", lstListed(0))
    End Sub

    <Fact>
    Sub AccountsAndDetailsAreCheckedInTheirGroup()
        Dim frm As frmExportReturn = mOpen(Of frmExportReturn)()
        Dim grd = frm.dgList
        Dim lstListed = mChoose("33312")
        mType(grd, "expensetkn", "999")
        Assert.Equal({"frmAccountChoice: 331  Payables", "331  Payables", "33311  Output VAT, home", "33312  Output VAT, import"}, lstListed)
        mType(grd, "expensetkn", "1561")
        mType(grd, "stockdetail1", "k1")
        mType(grd, "stockdetail2", "a1")
        Assert.Equal("1561|K1|A1", mCells(grd, 0, "expensetkn", "stockdetail1", "stockdetail2"))
        lstListed = mChoose(Nothing)
        mType(grd, "stockdetail1", "k2")
        Assert.Equal({"frmDetail1Choice: K1", "K1"}, lstListed)
        Assert.Equal("|", mCells(grd, 0, "stockdetail1", "stockdetail2"))
        mType(grd, "creditdetail2", "a1")
        Assert.Equal("", mCell(grd, "creditdetail2"))
        mChoose("111")
        mType(grd, "debitaccid", "156")
        Assert.Equal("111", mCell(grd, "debitaccid"))
    End Sub

    <Fact>
    Sub FiguresUseTheRateAndRound()
        Dim frm As frmExportReturn = mOpen(Of frmExportReturn)()
        Dim grd = frm.dgList
        mType(grd, "soluong", "5")
        mType(grd, "taxpercent", "10")
        mType(grd, "tygia", "2")
        Assert.Equal("0", mCell(grd, "tygia"))
        frm.txtExRate.Text = "23000"
        mType(grd, "tygia", "2")
        Assert.Equal("46,000.00|10.00|230,000.00|23,000.00|1.00", mCells(grd, 0, "dongia", "dongiacur", "total", "creditproductvalue", "creditproductvaluecur"))
        mType(grd, "dongiacur", "20")
        Assert.Equal("460,000.00|23,000.00", mCells(grd, 0, "total", "creditproductvalue"))
        mType(grd, "taxpercent", "5")
        Assert.Equal("23,000.00|1.00|1331", mCells(grd, 0, "creditproductvalue", "creditproductvaluecur", "taxaccid"))
        mType(grd, "soluong", "4", 1)
        mType(grd, "dongia", "100", 1)
        Assert.Equal("25.00|575,000.00", mCells(grd, 1, "tygia", "dongiavnd"))
        mType(grd, "soluong", "5", 2)
        mType(grd, "taxpercent", "10", 2)
        mType(grd, "grouprownum", "7.5", 2)
        Assert.Equal("38.00|3.80", mCells(grd, 2, "total", "creditproductvalue"))
        mType(grd, "soluong", "4", 3)
        mType(grd, "taxpercent", "8", 3)
        mType(grd, "creditproductvaluepercent", "500", 3)
        Assert.Equal("40.00|125.00", mCells(grd, 3, "creditproductvalue", "dongiavnd"))
        Assert.Equal("Amount: 460,038.00    Tax: 23,043.80", frm.lblTotal.Text)
    End Sub

    <Fact>
    Sub QuantityIsCheckedAndRounded()
        Dim frm As frmExportReturn = mOpen(Of frmExportReturn)()
        Dim grd = frm.dgList
        mType(grd, "productid", "sp01")
        mType(grd, "taxpercent", "10")
        mType(grd, "soluong", "2")
        Assert.Equal("24,691.00|2,469.00", mCells(grd, 0, "total", "creditproductvalue"))
        mType(grd, "soluong", "6000")
        Assert.Equal("", mCell(grd, "soluong"))
    End Sub

    <Fact>
    Sub TaxTypeIsCopiedToLinesWithTheSameTaxPercent()
        Dim frm As frmExportReturn = mOpen(Of frmExportReturn)()
        Dim grd = frm.dgList
        mType(grd, "taxpercent", "10")
        mType(grd, "taxpercent", "10", 1)
        mType(grd, "note", "x", 2)
        mType(grd, "taxtype", "A")
        Assert.Equal("A|A|", mCell(grd, "taxtype") & "|" & mCell(grd, "taxtype", 1) & "|" & mCell(grd, "taxtype", 2))
    End Sub
End Class
