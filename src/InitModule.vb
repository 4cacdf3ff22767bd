Namespace Global.InitModule

    ''' <summary>Shared helpers of the presentation tier: numbers as the grids show them, messages and dialogs.</summary>
    Public Module mInit
        Public Const mIntDigit_Price As Integer = 2
        Public Const mIntDigit_Amount As Integer = 2
        Public Const mIntDigit_Quantity As Integer = 2
        Public Const mIntDigitDecimal As Integer = 2

        ''' <summary>The value with intDigit decimals and thousands separators, e.g. 24691 with 2 gives "24,691.00".</summary>
        Public Function mFormatNumber(ByVal dblValue As Double, ByVal intDigit As Integer) As String
            Return dblValue.ToString("N" & intDigit, CultureInfo.InvariantCulture)
        End Function

        ''' <summary>The number in a cell or text as mFormatNumber writes it; 0 for Nothing, DBNull, empty text or text that is no number.</summary>
        Public Function mGetNumberDouble(ByVal objValue As Object) As Double
            Dim dblValue As Double = 0
            Double.TryParse(objValue & String.Empty, NumberStyles.Any, CultureInfo.InvariantCulture, dblValue)
            Return dblValue
        End Function

        ''' <summary>The average price paid for a product in a store, over the store receipts up to strDate; 0 when there are none.</summary>
        Public Function mGetAvgPrice(ByVal strStoreID As String, ByVal strProductID As String, ByVal strDate As String) As Double
            Dim dblQuantity As Double = 0, dblAmount As Double = 0
            For Each objRow As DataRow In BussinessTier.MasterData.mSelect("Receipt", "StoreID", strStoreID, "ProductID", strProductID)
                If Date.Parse(objRow("ReceiptDate"), CultureInfo.InvariantCulture) <= Date.Parse(strDate, CultureInfo.InvariantCulture) Then
                    dblQuantity += mGetNumberDouble(objRow("Quantity"))
                    dblAmount += mGetNumberDouble(objRow("Quantity")) * mGetNumberDouble(objRow("Price"))
                End If
            Next
            Return If(dblQuantity = 0, 0, dblAmount / dblQuantity)
        End Function

        Public Sub mShowMessage(ByVal strText As String, ByVal strTitle As String, ByVal strHelp As String, ByVal intType As MessageBoxIcon)
            MessageBox.Show(Form.ActiveForm, strText & If(strHelp = String.Empty, String.Empty, vbCrLf & strHelp), strTitle, MessageBoxButtons.OK, intType)
        End Sub

        Public Sub mShowException(ByVal ex As Exception)
            mShowMessage(ex.Message, mMsg.TITLE_ERROR, String.Empty, mc.TYPEMSG_CRITICAL)
        End Sub

        ''' <summary>Shows a choice dialog modally over the active form, so the caller reads its pick right after.</summary>
        Public Sub mShowFromDialog(ByVal frm As Form)
            frm.ShowDialog(Form.ActiveForm)
        End Sub
    End Module

    Public Module mMsg
        Public Const TITLE_ERROR As String = "Error"
        Public Const MSG_PRODUCTTAX_NO As String = "The product is not in the chosen list."
        Public Const TITLE_HELP_PRODUCTTAX_NO As String = "Choose a product of that list, or another list."
        Public Const constMessIfPriceNull As String = "The product has no price in the chosen price list."
        Public Const constPriceList As String = "Price list"
    End Module

    Public Module mc
        Public Const TYPEMSG_CRITICAL As MessageBoxIcon = MessageBoxIcon.Error
        Public Const rtMessageWarning As MessageBoxIcon = MessageBoxIcon.Warning
    End Module

End Namespace
