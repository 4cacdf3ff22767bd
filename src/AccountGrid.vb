''' <summary>The detail grid of the return forms. Each account column (Tag "Account") is followed by its detail 1, then its detail 2.
''' A line is added by typing into the blank line kept at its end: under Mono, a value typed into DataGridView's own new row
''' is stored only after CellEndEdit, too late for the forms' handlers.</summary>
Public Class AccountGrid
    Inherits DataGridView

    Public Sub New()
        AllowUserToAddRows = False
    End Sub

    Protected Overrides Sub OnHandleCreated(ByVal e As EventArgs)
        MyBase.OnHandleCreated(e)
        If Rows.Count = 0 Then Rows.Add()
    End Sub

    Protected Overrides Sub OnCellEndEdit(ByVal e As DataGridViewCellEventArgs)
        MyBase.OnCellEndEdit(e)
        If Rows(Rows.Count - 1).Cells.Cast(Of DataGridViewCell).Any(Function(objCell) objCell.Value & String.Empty <> String.Empty) Then Rows.Add()
    End Sub

    ''' <summary>The account of the group that the current cell belongs to.</summary>
    Public ReadOnly Property AccID As String
        Get
            Return mGroupCell(0)
        End Get
    End Property

    ''' <summary>The detail 1 of the group that the current cell belongs to.</summary>
    Public ReadOnly Property Detail1 As String
        Get
            Return mGroupCell(1)
        End Get
    End Property

    ''' <summary>The sum of a column over all rows.</summary>
    Public Function mSum(ByVal strColName As String) As Double
        Dim dblSum As Double = 0
        For Each objRow As DataGridViewRow In Rows
            dblSum += InitModule.mGetNumberDouble(objRow.Cells(strColName).Value)
        Next
        Return dblSum
    End Function

    Private Function mGroupCell(ByVal intOffset As Integer) As String
        For i As Integer = CurrentCell.ColumnIndex To Math.Max(CurrentCell.ColumnIndex - 2, 0) Step -1
            If Columns(i).Tag = "Account" Then Return CurrentRow.Cells(i + intOffset).Value & String.Empty
        Next
        Return String.Empty
    End Function
End Class
