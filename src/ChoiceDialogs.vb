Imports BussinessTier

''' <summary>A choice dialog: a list of candidates, picked by double-click, Enter or OK. Closed without a pick, retID stays empty.</summary>
Public Class frmChoice
    Inherits Form

    ''' <summary>
    ''' Added first, so it is at the front of the z-order; docking lays out the two bottom-docked
    ''' buttons first and the list fills only the space they leave.
    ''' </summary>
    Friend WithEvents lstChoice As New ListBox With {.Dock = DockStyle.Fill}
    Friend WithEvents btnOK As New Button With {.Text = "OK", .Dock = DockStyle.Bottom}
    ''' <summary>
    ''' Its DialogResult closes the modal dialog without going through mPick, so retID stays empty;
    ''' as CancelButton it also answers Escape.
    ''' </summary>
    Friend WithEvents btnCancel As New Button With {.Text = "Cancel", .Dock = DockStyle.Bottom, .DialogResult = DialogResult.Cancel}
    ''' <summary>
    ''' Parallel to lstChoice.Items: index i holds the bare field value of item i, whose shown text
    ''' may also carry the Name.
    ''' </summary>
    Protected lstID As New List(Of String)
    Protected retID As String = String.Empty

    Public Sub New()
        Text = "Choose"
        StartPosition = FormStartPosition.CenterParent
        Controls.AddRange({lstChoice, btnOK, btnCancel})
        ' Enter clicks btnOK, which runs mPick as a double-click does.
        AcceptButton = btnOK
        CancelButton = btnCancel
    End Sub

    ''' <summary>Lists the rows' strField (with their Name, where the table has one) and selects the first that starts with strOpenOn.</summary>
    Protected Sub mFill(ByVal lstRow As IEnumerable(Of DataRow), ByVal strField As String, ByVal strOpenOn As String)
        ' Each row adds one ID and one item, keeping both lists aligned; a row SP01 named Bolt
        ' shows as "SP01  Bolt" and returns SP01.
        For Each objRow As DataRow In lstRow
            lstID.Add(objRow(strField) & String.Empty)
            lstChoice.Items.Add(objRow(strField) & If(objRow.Table.Columns.Contains("Name"), "  " & objRow("Name"), String.Empty))
        Next
        ' FindIndex gives -1 when nothing matches, which clears the selection; an empty or Nothing
        ' strOpenOn matches the first ID.
        lstChoice.SelectedIndex = lstID.FindIndex(Function(strID) strID.StartsWith(strOpenOn & String.Empty, StringComparison.OrdinalIgnoreCase))
        ' An empty list keeps -1, so mPick returns without closing and the dialog stays open.
        If lstChoice.SelectedIndex < 0 AndAlso lstID.Count > 0 Then lstChoice.SelectedIndex = 0
    End Sub

    Private Sub mPick(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click, lstChoice.DoubleClick
        If lstChoice.SelectedIndex < 0 Then Exit Sub
        retID = lstID(lstChoice.SelectedIndex)
        ' Setting DialogResult closes the modal dialog, so the caller reads the ret property right
        ' after ShowDialog returns.
        DialogResult = DialogResult.OK
    End Sub
End Class

Public Class frmProductChoice
    Inherits frmChoice

    ''' <summary>The typed code: products that start with it are listed first.</summary>
    Public strPrefix As String = String.Empty

    Public Sub New(ByVal strCode As String)
    End Sub

    Public ReadOnly Property retProductID As String
        Get
            Return retID
        End Get
    End Property

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        ' Filled on load rather than in New, so a strPrefix set after construction is used; the
        ' key is False for matching IDs, so they sort first, and OrderBy keeps table order within
        ' each half.
        mFill(MasterData.Data.Tables("Product").Select().OrderBy(Function(objRow) Not (objRow("ID") & String.Empty).StartsWith(strPrefix, StringComparison.OrdinalIgnoreCase)), "ID", strPrefix)
        MyBase.OnLoad(e)
    End Sub
End Class

Public Class frmStoreChoice
    Inherits frmChoice

    Public Sub New(ByVal strCode As String)
        ' An empty open-on text matches the first ID, so the dialog opens on the first store.
        mFill(MasterData.Data.Tables("Store").Select(), "ID", String.Empty)
    End Sub

    Public ReadOnly Property retStoreID As String
        Get
            Return retID
        End Get
    End Property
End Class

''' <summary>Lists the accounts without children that start with strCode (all of them when none does), opened on strAccID.</summary>
Public Class frmAccountChoice
    Inherits frmChoice

    Public Sub New(ByVal strCode As String, ByVal strAccID As String)
        ' Keeps only accounts that no row of the table names as its ParentID.
        Dim lstLeaf As List(Of DataRow) = MasterData.Data.Tables("Account").Select().Where(Function(objRow) Not AccountBus.isHasChild(objRow("ID"))).ToList
        ' A code that no leaf starts with, such as 999, leaves lstCode empty, and then every leaf
        ' is listed.
        Dim lstCode As List(Of DataRow) = lstLeaf.FindAll(Function(objRow) (objRow("ID") & String.Empty).StartsWith(strCode))
        mFill(If(lstCode.Count > 0, lstCode, lstLeaf), "ID", strAccID)
    End Sub

    Public ReadOnly Property retAccID As String
        Get
            Return retID
        End Get
    End Property
End Class

Public Class frmDetail1Choice
    Inherits frmChoice

    Public Sub New(ByVal strCode As String, ByVal strAccID As String)
        ' Lists the detail 1 values that AccDt1 pairs with the account; with no pair the list is
        ' empty.
        mFill(MasterData.mSelect("AccDt1", "AccountID", strAccID), "Detail1ID", String.Empty)
    End Sub

    Public ReadOnly Property retDt1ID As String
        Get
            Return retID
        End Get
    End Property
End Class

Public Class frmDetail2Choice
    Inherits frmChoice

    Public Sub New(ByVal strCode As String, ByVal strAccID As String, ByVal strDetail1ID As String)
        ' Only detail 2 values paired with both the account and its detail 1 are listed.
        mFill(MasterData.mSelect("AccDt1Dt2", "AccountID", strAccID, "Detail1ID", strDetail1ID), "Detail2ID", String.Empty)
    End Sub

    Public ReadOnly Property retDt2ID As String
        Get
            Return retID
        End Get
    End Property
End Class
