' Read-only wrapper over one C1FlexGrid Row; every member reads live from that row, so values
' reflect the grid when accessed, not when the wrapper was built.
Imports C1.Win.C1FlexGrid

Public Class ELVRowInfo

    Private mfgRow As Row

    Friend Sub New(ByVal fgRow As Row)
        mfgRow = fgRow
    End Sub

    Public ReadOnly Property RowIndex() As Integer
        Get
            Return mfgRow.Index
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal ColumnName As String) As Object
        Get
            Return mfgRow.Item(ColumnName)
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal ColumnIndex As Integer) As Object
        Get
            Return mfgRow.Item(ColumnIndex)
        End Get
    End Property

    Public ReadOnly Property UserData() As Object
        Get
            Return mfgRow.UserData
        End Get
    End Property

    Public Function IndexOfColumn(ByVal ColumnName As String) As Integer
        ' Resolves the name through the owning grid's column collection rather than the row
        ' itself.
        Return mfgRow.Grid.Cols.IndexOf(ColumnName)
    End Function

End Class
