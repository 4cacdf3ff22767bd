Imports EntityTier

Namespace Global.BussinessTier

    ''' <summary>The master data: one XML file read by a DataSet. Its path is the setting MasterData of the .exe.config,
    ''' relative to the program's folder; FilePath may point elsewhere before the first lookup.</summary>
    Public Class MasterData
        Public Shared FilePath As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, ConfigurationManager.AppSettings("MasterData") & String.Empty)
        Private Shared m_dsData As DataSet

        Public Shared ReadOnly Property Data As DataSet
            Get
                If m_dsData Is Nothing Then
                    m_dsData = New DataSet
                    m_dsData.ReadXml(FilePath)
                End If
                Return m_dsData
            End Get
        End Property

        ''' <summary>Drops what was read, so that the next lookup reads FilePath again.</summary>
        Public Shared Sub mReload()
            m_dsData = Nothing
        End Sub

        Public Shared Sub mSave()
            Data.WriteXml(FilePath)
        End Sub

        ''' <summary>The rows of a table whose fields equal the values, ignoring case; arrFieldValue holds field, value, field, value...</summary>
        Public Shared Function mSelect(ByVal strTable As String, ByVal ParamArray arrFieldValue() As String) As List(Of DataRow)
            Dim lstRow As New List(Of DataRow)
            For Each objRow As DataRow In Data.Tables(strTable).Rows
                Dim isMatch As Boolean = True
                For i As Integer = 0 To arrFieldValue.Length - 1 Step 2
                    isMatch = isMatch And String.Equals(objRow(arrFieldValue(i)) & String.Empty, arrFieldValue(i + 1), StringComparison.OrdinalIgnoreCase)
                Next
                If isMatch Then lstRow.Add(objRow)
            Next
            Return lstRow
        End Function

        ''' <summary>The first row that mSelect finds as an entity, or Nothing.</summary>
        Friend Shared Function mFind(Of T As New)(ByVal strTable As String, ByVal ParamArray arrFieldValue() As String) As T
            Dim lstRow As List(Of DataRow) = mSelect(strTable, arrFieldValue)
            Return If(lstRow.Count = 0, Nothing, mToEntity(Of T)(lstRow(0)))
        End Function

        ''' <summary>An entity whose fields hold the row's columns of the same names.</summary>
        Friend Shared Function mToEntity(Of T As New)(ByVal objRow As DataRow) As T
            Dim objItem As New T
            For Each objField As FieldInfo In GetType(T).GetFields(BindingFlags.Public Or BindingFlags.Instance)
                If objRow.Table.Columns.Contains(objField.Name) Then objField.SetValue(objItem, objRow(objField.Name) & String.Empty)
            Next
            Return objItem
        End Function
    End Class

    Public Class ProductBus
        Public Shared Function isExist(ByVal strID As String) As Boolean
            Return GetItemByKey(strID) IsNot Nothing
        End Function

        Public Shared Function GetItemByKey(ByVal strID As String) As ProductEntity
            Return MasterData.mFind(Of ProductEntity)("Product", "ID", strID)
        End Function
    End Class

    Public Class StoreBus
        Public Shared Function isExist(ByVal strID As String) As Boolean
            Return MasterData.mFind(Of StoreEntity)("Store", "ID", strID) IsNot Nothing
        End Function

        Public Shared Function GetListArr() As ArrayList
            Dim arrStore As New ArrayList
            For Each objRow As DataRow In MasterData.Data.Tables("Store").Rows
                arrStore.Add(MasterData.mToEntity(Of StoreEntity)(objRow))
            Next
            Return arrStore
        End Function
    End Class

    Public Class AccountBus
        Public Shared Function GetItemByID(ByVal strID As String) As AccountEntity
            Return MasterData.mFind(Of AccountEntity)("Account", "ID", strID)
        End Function

        ''' <summary>True for an account that is the parent of another.</summary>
        Public Shared Function isHasChild(ByVal strID As String) As Boolean
            Return MasterData.mSelect("Account", "ParentID", strID).Count > 0
        End Function
    End Class

    Public Class AccDt1Bus
        ''' <summary>The accounts that list strDetail1ID as a detail 1, as AccDt1Entity.</summary>
        Public Shared Function ListDataByDetail1ID(ByVal strDetail1ID As String) As ArrayList
            Dim arrItem As New ArrayList
            For Each objRow As DataRow In MasterData.mSelect("AccDt1", "Detail1ID", strDetail1ID)
                arrItem.Add(MasterData.mToEntity(Of AccDt1Entity)(objRow))
            Next
            Return arrItem
        End Function

        Public Shared Function GetItemByKey(ByVal strAccountID As String, ByVal strDetail1ID As String) As AccDt1Entity
            Return MasterData.mFind(Of AccDt1Entity)("AccDt1", "AccountID", strAccountID, "Detail1ID", strDetail1ID)
        End Function
    End Class

    Public Class AccDt1Dt2Bus
        Public Shared Function GetItemByKey(ByVal strAccountID As String, ByVal strDetail1ID As String, ByVal strDetail2ID As String) As AccDt1Dt2Entity
            Return MasterData.mFind(Of AccDt1Dt2Entity)("AccDt1Dt2", "AccountID", strAccountID, "Detail1ID", strDetail1ID, "Detail2ID", strDetail2ID)
        End Function
    End Class

    ''' <summary>The lists that cboTAX and cboPriceCur choose from: each product's price and quantity in a list.</summary>
    Public Class PriceListBus
        Public Shared Function GetListID() As DataTable
            Return New DataView(MasterData.Data.Tables("PriceList")).ToTable(True, "ListID")
        End Function

        ''' <summary>True when the product is in the list with at least dblQuantity.</summary>
        Public Shared Function isExist(ByVal strListID As String, ByVal strProductID As String, Optional ByVal dblQuantity As Double = 0) As Boolean
            Dim lstRow As List(Of DataRow) = MasterData.mSelect("PriceList", "ListID", strListID, "ProductID", strProductID)
            Return lstRow.Count > 0 AndAlso dblQuantity <= InitModule.mGetNumberDouble(lstRow(0)("Quantity"))
        End Function

        ''' <summary>The product's price in the list; 0 when it is not in it.</summary>
        Public Shared Function GetPrice(ByVal strListID As String, ByVal strProductID As String) As Double
            For Each objRow As DataRow In MasterData.mSelect("PriceList", "ListID", strListID, "ProductID", strProductID)
                Return InitModule.mGetNumberDouble(objRow("Price"))
            Next
            Return 0
        End Function
    End Class

End Namespace
