Imports BussinessTier

Public Class StartTests
    <Fact>
    Sub MainOpensTheNamedForm()
        For Each strName As String In {"frmSaleReturn", "frmExportReturn", "frmImportExportDirect"}
            Dim strOpened As String = Nothing
            ' The timer is started before Program.Main so its tick can see the form Main opens;
            ' closing that form lets Main return, so each name gets its own run.
            Dim tmr As New Timer With {.Interval = 200}
            AddHandler tmr.Tick, Sub()
                                     tmr.Stop()
                                     ' The last open form is taken as the one Main just opened.
                                     Dim frm As Form = Application.OpenForms.Cast(Of Form).Last
                                     strOpened = frm.GetType.Name & " " & frm.Visible
                                     frm.Close()
                                 End Sub
            tmr.Start()
            Program.Main({strName})
            Assert.Equal(strName & " True", strOpened)
        Next
    End Sub
End Class

Public Class MasterDataTests
    <Fact>
    Sub LookupsIgnoreCaseAndReturnTheStoredKey()
        ' Each lookup test first reloads the shipped MasterData.xml, so earlier tests cannot leave
        ' other data behind.
        mUseData()
        ' And evaluates both lookups, so upper and lower case must each be found.
        Assert.True(ProductBus.isExist("SP01") And ProductBus.isExist("sp01"))
        Assert.Equal("SP01", ProductBus.GetItemByKey("sp01").ID)
        Assert.Equal("131", AccDt1Bus.GetItemByKey("131", "kh01").AccountID)
        Assert.NotNull(AccDt1Dt2Bus.GetItemByKey("131", "KH01", "hd02"))
        ' The lower-case store key is found here too.
        Assert.True(StoreBus.isExist("k1"))
    End Sub

    <Fact>
    Sub UnknownKeysGiveNothing()
        mUseData()
        Assert.Null(ProductBus.GetItemByKey("SP09"))
        Assert.Null(AccountBus.GetItemByID("999"))
        Assert.Null(AccDt1Bus.GetItemByKey("331", "KH01"))
        Assert.Null(AccDt1Dt2Bus.GetItemByKey("131", "KH02", "HD01"))
        Assert.False(StoreBus.isExist("K9"))
        Assert.Empty(AccDt1Bus.ListDataByDetail1ID("NCC09"))
    End Sub

    <Fact>
    Sub OnlyAParentHasChildren()
        mUseData()
        Assert.True(AccountBus.isHasChild("3331"))
        Assert.False(AccountBus.isHasChild("33311"))
        ' The lower-case "ncc01" still finds rows, and the first row's account is checked.
        Assert.Equal("331", CType(AccDt1Bus.ListDataByDetail1ID("ncc01")(0), EntityTier.AccDt1Entity).AccountID)
    End Sub
End Class

Public Class InitModuleTests
    <Fact>
    Sub NumbersReadBackWhatIsShown()
        ' Two decimals and thousands separators come back exactly, so the formatted text parses to
        ' the same double.
        Assert.Equal("24,691.20", mFormatNumber(24691.2, mIntDigit_Amount))
        Assert.Equal(24691.2, mGetNumberDouble(mFormatNumber(24691.2, mIntDigit_Amount)))
        Assert.Equal(-3.5, mGetNumberDouble("-3.50"))
    End Sub

    <Fact>
    Sub NoNumberReadsAsZero()
        ' Each value that is not a number, from Nothing to plain text, reads as 0.
        For Each objValue As Object In {Nothing, DBNull.Value, "", "abc", "Invalid"}
            Assert.Equal(0, mGetNumberDouble(objValue))
        Next
    End Sub

    <Fact>
    Sub AveragePriceIsTakenOverTheReceiptsUpToTheDate()
        mUseData()
        Assert.Equal(12000, mGetAvgPrice("K1", "SP01", "2026-03-01"))
        Assert.Equal(11000, mGetAvgPrice("k1", "sp01", "2026-02-01"))
        ' A date before any receipt gives 0, not an error.
        Assert.Equal(0, mGetAvgPrice("K1", "SP01", "2026-01-09"))
    End Sub
End Class
