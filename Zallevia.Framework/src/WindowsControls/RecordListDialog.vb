' A list of records in a grid, with an optional search box: a small working dialog written for this project.
Namespace WindowsControls

  ''' <summary>Shows rows in a read-only grid. With search, a text box and Find fill the grid; with open, a double-click opens the row's ID.</summary>
  Friend Class RecordListDialog
    Inherits Form

    Private ReadOnly _grid As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False,
      .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells}

    Public Sub New(title As String, rows As Object, Optional search As Func(Of String, DataTable) = Nothing, Optional open As Action(Of Long) = Nothing)
      Text = title
      Size = New Size(560, 360)
      StartPosition = FormStartPosition.CenterParent
      _grid.DataSource = rows
      Controls.Add(_grid)
      If search IsNot Nothing Then
        Dim box As New TextBox With {.Dock = DockStyle.Fill}
        Dim find As New Button With {.Text = "Find", .Dock = DockStyle.Right}
        Dim bar As New Panel With {.Dock = DockStyle.Top, .Height = 26}
        bar.Controls.AddRange(New Control() {box, find})
        Controls.Add(bar)
        AcceptButton = find
        AddHandler find.Click, Sub() _grid.DataSource = search(box.Text)
      End If
      If open IsNot Nothing Then
        AddHandler _grid.CellDoubleClick, Sub(s, e) If e.RowIndex >= 0 Then open(CLng(_grid.Rows(e.RowIndex).Cells("ID").Value))
      End If
    End Sub
  End Class

End Namespace
