''' <summary>
''' Moves the current cell across grdDetail's debit and credit groups: from an account, detail 1 or
''' detail 2 cell, AccID and Detail1 read that group's values, an unset detail reads empty, and
''' Quantity, outside any group, gives no account.
''' </summary>
Public Class ChoiceAndGridTests
    <Fact>
    Sub AccIDAndDetail1AreThoseOfTheCurrentCellsGroup()
        Dim frm As frmSaleReturn = mOpen(Of frmSaleReturn)()
        Dim grd = frm.grdDetail
        grd.Rows(0).Cells("DebitID").Value = "5212"
        grd.Rows(0).Cells("DebitDt1ID").Value = "HB"
        grd.Rows(0).Cells("CreditID").Value = "131"
        grd.CurrentCell = grd.Rows(0).Cells("DebitDt1ID")
        Assert.Equal("5212|HB", grd.AccID & "|" & grd.Detail1)
        grd.CurrentCell = grd.Rows(0).Cells("DebitDt2ID")
        Assert.Equal("5212|HB", grd.AccID & "|" & grd.Detail1)
        grd.CurrentCell = grd.Rows(0).Cells("CreditDt1ID")
        Assert.Equal("131|", grd.AccID & "|" & grd.Detail1)
        grd.CurrentCell = grd.Rows(0).Cells("Quantity")
        Assert.Equal("", grd.AccID)
    End Sub
End Class
