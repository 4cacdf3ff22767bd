<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class frmExportReturn

    Friend WithEvents dgList As AccountGrid
    Friend WithEvents cboPriceCur As ComboBox
    Friend WithEvents txtDetail3 As TextBox
    Friend WithEvents txtExRate As TextBox
    Friend WithEvents lblTotal As Label
    Friend dgcSoluong, dgcDonGia, dgcGiaNT, dgcTaxValue As DataGridViewTextBoxColumn
    Friend dgcTaxAccID, dgcTaxDetail1, dgcTaxDetail2, dgcDebitAccID, dgcDebitDetail1, dgcDebitDetail2, colTKN, colDt1, colDt2 As DataGridViewTextBoxColumn

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.dgList = New AccountGrid With {.Dock = DockStyle.Fill}
        Me.cboPriceCur = New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
        Me.txtDetail3 = New TextBox
        Me.txtExRate = New TextBox With {.Text = "1"}
        Me.lblTotal = New Label With {.Dock = DockStyle.Bottom}
        Dim pnlTop As New FlowLayoutPanel With {.Dock = DockStyle.Top, .AutoSize = True}
        pnlTop.Controls.AddRange({New Label With {.Text = "Price list", .AutoSize = True}, Me.cboPriceCur, New Label With {.Text = "Supplier", .AutoSize = True}, Me.txtDetail3,
                                  New Label With {.Text = "Rate", .AutoSize = True}, Me.txtExRate})
        Me.dgcSoluong = New DataGridViewTextBoxColumn With {.Name = colSoluong, .HeaderText = "Quantity"}
        Me.dgcDonGia = New DataGridViewTextBoxColumn With {.Name = "dongiavnd", .HeaderText = "Price VND"}
        Me.dgcGiaNT = New DataGridViewTextBoxColumn With {.Name = colTyGia, .HeaderText = "Foreign price"}
        Me.dgcTaxValue = New DataGridViewTextBoxColumn With {.Name = colCreditProductValue, .HeaderText = "Tax"}
        Me.dgcTaxAccID = New DataGridViewTextBoxColumn With {.Name = colTaxAccID, .HeaderText = "Tax account", .Tag = "Account"}
        Me.dgcTaxDetail1 = New DataGridViewTextBoxColumn With {.Name = colTaxDetail1, .HeaderText = "Tax detail 1"}
        Me.dgcTaxDetail2 = New DataGridViewTextBoxColumn With {.Name = colTaxDetail2, .HeaderText = "Tax detail 2"}
        Me.dgcDebitAccID = New DataGridViewTextBoxColumn With {.Name = colDebitAccID, .HeaderText = "Debit account", .Tag = "Account"}
        Me.dgcDebitDetail1 = New DataGridViewTextBoxColumn With {.Name = colDebitDetail1, .HeaderText = "Debit detail 1"}
        Me.dgcDebitDetail2 = New DataGridViewTextBoxColumn With {.Name = colDebitDetail2, .HeaderText = "Debit detail 2"}
        Me.colTKN = New DataGridViewTextBoxColumn With {.Name = colExpenseTKN, .HeaderText = "Stock account", .Tag = "Account"}
        Me.colDt1 = New DataGridViewTextBoxColumn With {.Name = colStockDetail1, .HeaderText = "Stock detail 1"}
        Me.colDt2 = New DataGridViewTextBoxColumn With {.Name = colStockDetail2, .HeaderText = "Stock detail 2"}
        ' The order matters: mSetNewCell writes the column left of dongia, tygia and dongiacur, and the two right of an account.
        Me.dgList.Columns.Add(colProductID, "Product")
        Me.dgList.Columns.Add(colProductName, "Name")
        Me.dgList.Columns.Add(colUnitName, "Unit")
        Me.dgList.Columns.Add(colProductSpec, "Spec")
        Me.dgList.Columns.Add(colStoreID, "Store")
        Me.dgList.Columns.AddRange({Me.dgcSoluong, Me.dgcDonGia})
        Me.dgList.Columns.Add(colDonGia, "Price")
        Me.dgList.Columns.Add(Me.dgcGiaNT)
        Me.dgList.Columns.Add(colTotal, "Amount")
        Me.dgList.Columns.Add(colDonGiaCur, "Foreign amount")
        Me.dgList.Columns.Add(colTaxPercent, "Tax %")
        Me.dgList.Columns.Add(Me.dgcTaxValue)
        Me.dgList.Columns.Add(colCreditProductValueCur, "Foreign tax")
        Me.dgList.Columns.Add(colGroupRowNum, "Rounded price")
        Me.dgList.Columns.Add(colCreditProductValuePercent, "Taxed amount")
        Me.dgList.Columns.Add(colTaxType, "Tax type")
        Me.dgList.Columns.AddRange({Me.dgcTaxAccID, Me.dgcTaxDetail1, Me.dgcTaxDetail2, Me.dgcDebitAccID, Me.dgcDebitDetail1, Me.dgcDebitDetail2})
        Me.dgList.Columns.Add(colCreditAccID, "Credit account")
        Me.dgList.Columns(colCreditAccID).Tag = "Account"
        Me.dgList.Columns.Add(colCreditDetail1, "Credit detail 1")
        Me.dgList.Columns.Add(colCreditDetail2, "Credit detail 2")
        Me.dgList.Columns.AddRange({Me.colTKN, Me.colDt1, Me.colDt2})
        Me.dgList.Columns.Add(colCostID, "Cost item")
        Me.dgList.Columns.Add(colNote, "Note")
        Me.Controls.AddRange({Me.dgList, pnlTop, Me.lblTotal})
        Me.Text = "Export return"
        Me.ClientSize = New Size(1000, 450)
    End Sub

End Class
