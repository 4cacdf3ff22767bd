''' <summary>Constants shared by the forms: the home currency, the VAT accounts, and frmSaleReturn's grdDetail column and dtb field names.</summary>
Public Class gc
    Public Const gCurrency_VND As String = "VND"
    Public Const ACC_VAT As String = "3331"
    Public Const ACC_VAT_DefaultID As String = "33311"
    Public Const msgInvalid As String = "Invalid"

    ' grdDetail column names, lower-cased.
    Public Const COL_ProductID As String = "productid"
    Public Const COL_StoreID As String = "storeid"
    Public Const COL_Unit As String = "unit"
    Public Const COL_Spec As String = "spec"
    Public Const COL_Quantity As String = "quantity"
    Public Const COL_Price As String = "price"
    Public Const COL_PriceNoTax As String = "pricenotax"
    Public Const COL_AmountHome As String = "amounthome"
    Public Const COL_AmountForeign As String = "amountforeign"
    Public Const COL_VATRate As String = "vatrate"
    Public Const COL_SCVAT As String = "scvat"
    Public Const COL_VATID As String = "vatid"
    Public Const COL_SCTAXID As String = "vatdt1id"
    Public Const COL_SCTAXDTID As String = "vatdt2id"
    Public Const COL_DEBTID As String = "debitid"
    Public Const COL_DEPLID As String = "debitdt1id"
    Public Const COL_DEPLDTID As String = "debitdt2id"
    Public Const COL_CREDITID As String = "creditid"
    Public Const COL_DEADID As String = "creditdt1id"
    Public Const COL_DEADDTID As String = "creditdt2id"
    Public Const COL_CostPrice As String = "costprice"

    ' dtb fields: each is also the name of the grdDetail column bound to it.
    Public Const FLD_StoreID As String = "StoreID"
    Public Const FLD_TotalQuantity As String = "Quantity"
    Public Const FLD_CostPrice As String = "CostPrice"
    Public Const FLD_AvgCost As String = "AvgCost"
    Public Const FLD_TotalAmount As String = "CostAmount"
End Class
