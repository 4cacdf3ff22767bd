Namespace Global.EntityTier

    ' Each field is filled from the master data column of the same name (BussinessTier.MasterData.mFind).

    Public Class ProductEntity
        Public ID, Name, Unit, Spec As String
        Public SaleReturnAccount, SaleReturnDetail1, SaleReturnDetail2 As String
        Public StockAccount, StockDetail1, StockDetail2 As String
    End Class

    Public Class StoreEntity
        Public ID As String
    End Class

    Public Class AccountEntity
        ''' <summary>The account of the object group (payables), on which the expense account chooser opens.</summary>
        Public Const constNhomDoiTUong As String = "331"
        Public ID As String
    End Class

    Public Class AccDt1Entity
        Public AccountID, Detail1ID As String
    End Class

    Public Class AccDt1Dt2Entity
        Public AccountID, Detail1ID, Detail2ID As String
    End Class

End Namespace
