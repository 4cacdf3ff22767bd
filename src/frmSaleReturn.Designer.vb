<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class frmSaleReturn

    Friend WithEvents grdDetail As AccountGrid
    Friend WithEvents cboTAX As ComboBox
    Friend WithEvents txtDeadLine As TextBox
    Friend WithEvents txtInDate As TextBox
    Friend WithEvents txtRate As TextBox
    Friend WithEvents lblTotal As Label
    Friend grdQuantity, grdPrice, grdPriceNoTax, grdVAT As DataGridViewTextBoxColumn
    Friend grdVATID, grdVATDt1ID, grdVATDt2ID, grdDebitID, grdDebitDt1ID, grdDebitDt2ID, grdCreditID, grdCreditDt1ID, grdCreditDt2ID As DataGridViewTextBoxColumn

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.grdDetail = New AccountGrid With {.Dock = DockStyle.Fill}
        Me.cboTAX = New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
        Me.txtDeadLine = New TextBox
        Me.txtInDate = New TextBox
        Me.txtRate = New TextBox With {.Text = "1"}
        Me.lblTotal = New Label With {.Dock = DockStyle.Bottom}
        Dim pnlTop As New FlowLayoutPanel With {.Dock = DockStyle.Top, .AutoSize = True}
        pnlTop.Controls.AddRange({New Label With {.Text = "List", .AutoSize = True}, Me.cboTAX, New Label With {.Text = "Customer", .AutoSize = True}, Me.txtDeadLine,
                                  New Label With {.Text = "Date", .AutoSize = True}, Me.txtInDate, New Label With {.Text = "Rate", .AutoSize = True}, Me.txtRate})
        Me.grdQuantity = New DataGridViewTextBoxColumn With {.Name = xCOL_Quantity, .HeaderText = "Quantity"}
        Me.grdPrice = New DataGridViewTextBoxColumn With {.Name = xCOL_Price, .HeaderText = "Price"}
        Me.grdPriceNoTax = New DataGridViewTextBoxColumn With {.Name = "PriceNoTax", .HeaderText = "Foreign price"}
        Me.grdVAT = New DataGridViewTextBoxColumn With {.Name = xCOL_VATAmount, .HeaderText = "VAT"}
        Me.grdVATID = New DataGridViewTextBoxColumn With {.Name = xCOL_VATID, .HeaderText = "VAT account", .Tag = "Account"}
        Me.grdVATDt1ID = New DataGridViewTextBoxColumn With {.Name = xCOL_VATDT1ID, .HeaderText = "VAT detail 1"}
        Me.grdVATDt2ID = New DataGridViewTextBoxColumn With {.Name = xCOL_VATDT2ID, .HeaderText = "VAT detail 2"}
        Me.grdDebitID = New DataGridViewTextBoxColumn With {.Name = "DebitID", .HeaderText = "Debit account", .Tag = "Account"}
        Me.grdDebitDt1ID = New DataGridViewTextBoxColumn With {.Name = "DebitDt1ID", .HeaderText = "Debit detail 1"}
        Me.grdDebitDt2ID = New DataGridViewTextBoxColumn With {.Name = "DebitDt2ID", .HeaderText = "Debit detail 2"}
        Me.grdCreditID = New DataGridViewTextBoxColumn With {.Name = "CreditID", .HeaderText = "Credit account", .Tag = "Account"}
        Me.grdCreditDt1ID = New DataGridViewTextBoxColumn With {.Name = "CreditDt1ID", .HeaderText = "Credit detail 1"}
        Me.grdCreditDt2ID = New DataGridViewTextBoxColumn With {.Name = "CreditDt2ID", .HeaderText = "Credit detail 2"}
        ' The order matters: grdChange writes the column left of PriceNoTax, AmountForeign and SCVAT, and the two right of an account.
        Me.grdDetail.Columns.Add(xCOL_ProductID, "Product")
        Me.grdDetail.Columns.Add(xCOL_ProductName, "Name")
        Me.grdDetail.Columns.Add(xCOL_Unit, "Unit")
        Me.grdDetail.Columns.Add(xCOL_Spec, "Spec")
        Me.grdDetail.Columns.Add(xCOL_StoreID, "Store")
        Me.grdDetail.Columns.AddRange({Me.grdQuantity, Me.grdPrice, Me.grdPriceNoTax})
        Me.grdDetail.Columns.Add(xCOL_AmountHome, "Amount")
        Me.grdDetail.Columns.Add(xCOL_AmountForeign, "Foreign amount")
        Me.grdDetail.Columns.Add(xCOL_VATRate, "VAT %")
        Me.grdDetail.Columns.Add(Me.grdVAT)
        Me.grdDetail.Columns.Add(xCOL_SCVAT, "Foreign VAT")
        Me.grdDetail.Columns.AddRange({Me.grdVATID, Me.grdVATDt1ID, Me.grdVATDt2ID, Me.grdDebitID, Me.grdDebitDt1ID, Me.grdDebitDt2ID, Me.grdCreditID, Me.grdCreditDt1ID, Me.grdCreditDt2ID})
        Me.grdDetail.Columns.Add(gc.FLD_CostPrice, "Fixed cost")
        Me.grdDetail.Columns.Add(gc.FLD_AvgCost, "Average cost")
        Me.grdDetail.Columns.Add(gc.FLD_TotalAmount, "Cost amount")
        Me.Controls.AddRange({Me.grdDetail, pnlTop, Me.lblTotal})
        Me.Text = "Sale return"
        Me.ClientSize = New Size(1000, 450)
    End Sub

End Class
