Imports Xunit
Imports Zallevia.Framework.Application
Imports Zallevia.Framework.WindowsControls
Imports Tool = Zallevia.Framework.WindowsControls.EntityListView.ELVToolbarEnum

''' <summary>The list view's jobs on the rows of view 3000, in the list as the program opens it (ListFormHost).</summary>
Public Class ListViewRowTests
  Implements IDisposable
  ''' <summary>
  ''' Indexes into ELVContextMenu.MenuItems, as Menu reads them. If the menu's item order changes,
  ''' these constants must change with it.
  ''' </summary>
  Private Const MenuOpen = 1, MenuDelete = 3, MenuRecordHistory = 16, MenuObjectViewer = 17, MenuClearSelection = 21, MenuSelectAll = 22, MenuSendTo = 23
  ''' <summary>
  ''' xUnit builds one instance per fact, so every test gets a newly opened list on the three reset
  ''' records, and Dispose closes it.
  ''' </summary>
  Private ReadOnly _host As New ListFormHost

  Public Sub Dispose() Implements IDisposable.Dispose
    _host.Dispose()
  End Sub

  Private Function Menu(index As Integer) As MenuItem
    Return _host.List.ELVContextMenu.MenuItems(index)
  End Function

  ''' <summary>The Name field of each record form that opens while the action runs.</summary>
  Private Shared Function RecordsOpened(action As Action) As List(Of String)
    Dim names As New List(Of String)
    ' The answer returns False for every window, so any dialog that opens meanwhile is recorded
    ' and closed instead of blocking the test.
    Using windows As New ModalWindows(Function(f) False)
      action()
      ' Waits at most ten seconds. If no record form opens, the loop finds nothing and the
      ' returned list is empty.
      ListFormHost.WaitFor(Function() Application.OpenForms.OfType(Of EntityRecordForm)().Any())
      ' ToList copies the open forms first, because closing them inside the loop changes
      ' Application.OpenForms.
      For Each form In Application.OpenForms.OfType(Of EntityRecordForm)().ToList()
        names.Add(ListViewHost.Find(Of ZalleviaTextBox)(form).Single(Function(b) b.DataField = "Name").Value)
        form.Close()
      Next
    End Using
    Return names
  End Function

  <Fact>
  Public Sub AViewFillsTheGridWithItsRowsAndColumns()
    ' Column 0 is skipped. The captions follow the ViewFields Sequence order 0, 1, 2 of view 3000.
    Assert.Equal({"ID", "Name", "City"}, Enumerable.Range(1, _host.Grid.Cols.Count - 1).Select(Function(c) _host.Grid.Cols(c).Caption))
    Assert.Equal({"3001", "3002", "3003"}, _host.IDs())
    Assert.Equal("Bergen", _host.List.GetData(_host.RowOf(3002), "City"))
  End Sub

  <Fact>
  Public Sub TheRecordOfTheCurrentRowOpensFromTheGridTheMenuTheToolbarAndTheObjectViewer()
    ' A single click must publish nothing through ExceptionManager's trace. The record forms below
    ' open only from the double click and the commands.
    Using published As New PublishedErrors
      _host.Click(_host.RowOf(3002), 2)
      Assert.Equal("", published.Text.ToString())
    End Using
    ' Each route must open exactly one form, for the current row 3002 (Bo), which the earlier
    ' click selected.
    Assert.Equal({"Bo"}, RecordsOpened(Sub() _host.Click(_host.RowOf(3002), 2, twice:=True)))
    Assert.Equal({"Bo"}, RecordsOpened(Sub() Menu(MenuOpen).PerformClick()))
    Assert.Equal({"Bo"}, RecordsOpened(Sub() _host.List.DoToolBarAction(Tool.DoOpen)))
    Assert.Equal({"Bo"}, RecordsOpened(Sub() Menu(MenuObjectViewer).PerformClick()))
  End Sub

  <Fact>
  Public Sub ANewRecordSavedFromTheListReloadsIt()
    _host.List.DoToolBarAction(Tool.DoNew)
    Dim form = Application.OpenForms.OfType(Of EntityRecordForm)().Last()
    ListViewHost.Find(Of ZalleviaTextBox)(form).Single(Function(b) b.DataField = "Name").Value = "Dee"
    ListViewHost.Press(form, "Save")
    form.Close()
    ' Once the list reloads, the grid holds four records. The view orders by ID, and the assertion
    ' expects the new record's row to be 4, after 3003.
    ListFormHost.WaitFor(Function() _host.IDs().Length = 4)
    Assert.Equal("Dee", _host.List.GetData(4, "Name"))
  End Sub

  <Fact>
  Public Sub RecordHistoryListsTheSavesOfTheCurrentRow()
    ' Saving record 3003 through the application gives the history dialog something to list.
    Dim record = New ZalleviaApplication(ListViewHost.Credentials).GetEntityObject("ListViewRecords", 3003)
    Assert.True(record.Save(False))
    _host.Click(_host.RowOf(3003), 2)
    Using windows As New ModalWindows
      Menu(MenuRecordHistory).PerformClick()
      ' ModalWindows records "type|caption|text", so the prefix checks the dialog type and its
      ' caption naming the entity and record.
      Assert.StartsWith("RecordListDialog|History of ListViewRecords 3003|", windows.Shown.Single())
    End Using
  End Sub

  <Fact>
  Public Sub MailRecipientAttachesTheSelectedRows()
    ' Files already in the temp folder are noted first, so that Except leaves only the mail this
    ' command writes.
    Dim before = IO.Directory.GetFiles(IO.Path.GetTempPath(), "*.eml")
    Menu(MenuSelectAll).PerformClick()
    Menu(MenuSendTo).MenuItems(0).PerformClick()
    Dim mail = IO.File.ReadAllText(IO.Directory.GetFiles(IO.Path.GetTempPath(), "*.eml").Except(before).Single())
    Assert.Contains("Content-Disposition: attachment", mail)
    Dim detail = $"ZalleviaWC.aspx?server=127.0.0.1&userdatabase={TestDatabase.Name}&username=lvtest&form=ListViewRecords&view=&id=3001" & Environment.NewLine
    ' The attachment must hold this link line for record 3001, with an empty view= parameter,
    ' Base64-encoded with line breaks as MIME bodies are.
    Assert.Contains(Convert.ToBase64String(Text.Encoding.UTF8.GetBytes(detail), Base64FormattingOptions.InsertLineBreaks), mail)
  End Sub

  <Fact>
  Public Sub SelectAllAndClearSelectionMarkEveryRowOrNone()
    Menu(MenuSelectAll).PerformClick()
    ' Three selected rows, one for each reset record; row 0 (the header) is not counted.
    Assert.Equal(3, _host.Grid.Rows.Selected.Count)
    Menu(MenuClearSelection).PerformClick()
    Assert.Equal(0, _host.Grid.Rows.Selected.Count)
  End Sub

  <Fact>
  Public Sub DeleteAsksThenRemovesTheRowAndItsRecord()
    _host.Click(_host.RowOf(3003), 2)
    ' The answer presses Yes and returns True, so ModalWindows leaves the window to close itself
    ' instead of closing it.
    Using windows As New ModalWindows(Function(f)
                                        ListViewHost.Press(f, "Yes")
                                        Return True
                                      End Function)
      Menu(MenuDelete).PerformClick()
      Assert.Single(windows.Shown)
    End Using
    Assert.Equal({"3001", "3002"}, _host.IDs())
    ' The record must be gone from the table too, not only from the grid.
    Assert.Equal(0, CInt(ListViewHost.Data.ExecuteScalar("SELECT COUNT(*) FROM ListViewRecords WHERE ID = 3003")))
  End Sub

  <Fact>
  Public Sub ADeleteThatRecordsBlockOffersTheirListForOneRowAndTheFailureDialogForSeveral()
    ' Notes on 3001 and 3002 block their deletion; 3003 has none.
    ListViewHost.Data.ExecuteNonQuery("INSERT INTO ListViewNotes (RecordID, Note) VALUES (3001, 'a'), (3002, 'b')")
    _host.Click(_host.RowOf(3001), 2)
    Using windows As New ModalWindows(Function(f)
                                        ' A window without a Yes button is recorded and closed; a
                                        ' confirmation gets Yes.
                                        If Not ListViewHost.Find(Of Button)(f).Any(Function(b) b.Text = "Yes") Then Return False
                                        ListViewHost.Press(f, "Yes")
                                        Return True
                                      End Function)
      Menu(MenuDelete).PerformClick()
      ' With one blocked row, the dependent records are listed; with several rows selected,
      ' DeleteFailureDialog shows instead.
      Assert.StartsWith("RecordListDialog|Dependent records|", windows.Shown.Last())
      Menu(MenuSelectAll).PerformClick()
      Menu(MenuDelete).PerformClick()
      Assert.StartsWith("DeleteFailureDialog|", windows.Shown.Last())
    End Using
    ' 3003, which has no notes, goes in the second delete, and the two blocked records stay.
    Assert.Equal({"3001", "3002"}, _host.IDs())
  End Sub

  <Fact>
  Public Sub AClickOnAColumnHeaderSortsTheRowsAndStoresTheSortInTheView()
    ' Removes any stored sort, so the query below sees only what the header click writes.
    ListViewHost.Data.ExecuteNonQuery("DELETE FROM ViewSorts WHERE ViewID = 3000")
    _host.Click(0, _host.Grid.Cols("City").Index)
    ' Worked case, ascending by City: Bergen (3002), Bodo (3003), Oslo (3001).
    Assert.Equal({"3002", "3003", "3001"}, _host.IDs())
    Assert.Equal("City", CStr(ListViewHost.Data.ExecuteScalar("SELECT FieldName FROM ViewSorts WHERE ViewID = 3000")))
  End Sub

  <Fact>
  Public Sub FindFirstAndNextLookInTheCurrentColumn()
    ' With 3002's City cleared, a search for "o" in that column must pass over it.
    _host.Grid(_host.RowOf(3002), "City") = Nothing
    _host.Click(1, _host.Grid.Cols("City").Index)
    Dim menus = _host.List.ELVContextMenu.MenuItems
    Using windows As New ModalWindows(Function(f)
                                        ' Only the find prompt holds a text box; every other
                                        ' window is closed.
                                        Dim box = ListViewHost.Find(Of TextBox)(f).SingleOrDefault()
                                        If box Is Nothing Then Return False
                                        box.Text = "o"
                                        ListViewHost.Press(f, "OK")
                                        Return True
                                      End Function)
      ' The last two menu items are used here. Worked case for "o": the first match is 3001
      ' (Oslo), and the next skips the empty 3002 cell to reach 3003 (Bodo).
      menus(menus.Count - 2).PerformClick()
      Assert.Equal(3001, CLng(_host.Grid(_host.Grid.Row, "ID")))
      menus(menus.Count - 1).PerformClick()
      Assert.Equal(3003, CLng(_host.Grid(_host.Grid.Row, "ID")))
    End Using
  End Sub

  <Fact>
  Public Sub ASaveOrDeleteElsewhereReloadsTheList()
    Dim app As New ZalleviaApplication(ListViewHost.Credentials)
    Dim record = app.GetEntityObject("ListViewRecords", -1)
    record.SetValue("Name", "Dee")
    Assert.True(record.Save(False))
    ' The save happens outside this list, yet the list reloads by itself and shows the new ID.
    ListFormHost.WaitFor(Function() _host.IDs().Length = 4)
    Assert.Contains(CStr(record.RecordID), _host.IDs())
    ' Deleting 3001 elsewhere must drop it from the grid as well.
    Assert.True(app.DeleteEntityRecord("ListViewRecords", 3001, ""))
    ListFormHost.WaitFor(Function() Not _host.IDs().Contains("3001"))
    Assert.Equal(3, _host.IDs().Length)
  End Sub

  <Fact>
  Public Sub AColumnOrRowDraggedWiderIsHandedOnAndEveryRowTakesTheRowsHeight()
    Dim resized As New List(Of Integer), col = _host.Grid.Cols("Name").Index, width = _host.Grid.GetCellRect(0, col).Width
    AddHandler _host.List.AfterResizeColumn, Sub(c) resized.Add(c)
    Dim header = _host.Grid.GetCellRect(0, col)
    ' Drags the header's right edge 30 pixels. AfterResizeColumn must fire once, with this
    ' column's index, and the header must end up 30 pixels wider.
    _host.Drag(New Point(header.Right, header.Top + 5), New Point(header.Right + 30, header.Top + 5))
    Assert.Equal({col}, resized)
    Assert.Equal(width + 30, _host.Grid.GetCellRect(0, col).Width)
    Dim row = _host.Grid.GetCellRect(1, 0)
    ' Drags row 1's bottom edge down 12 pixels; rows 2 and 3 must take the same new height.
    _host.Drag(New Point(row.Left + 5, row.Bottom), New Point(row.Left + 5, row.Bottom + 12))
    Assert.Equal({row.Height + 12, row.Height + 12}, {_host.Grid.Rows(2).HeightDisplay, _host.Grid.Rows(3).HeightDisplay})
  End Sub

  <Fact>
  Public Sub ThePreviewPaneShowsTheCurrentRowsRecordSavesItAndAsksBeforeARowChangeDropsAnEdit()
    ' Row 3002 is made current before the pane opens, so the pane shows Bo.
    _host.Click(_host.RowOf(3002), 2)
    _host.ClickTool("ᒹᓛᓎᓟᓒᓎᓠ")
    Assert.Equal("Bo", _host.Preview("Name").Value)
    ' Opening the pane is stored in the view as ShowPreviewPane; ResetRecords sets it back to 0.
    Assert.True(CBool(ListViewHost.Data.ExecuteScalar("SELECT ShowPreviewPane FROM Views WHERE ID = 3000")))
    _host.Click(_host.RowOf(3003), 2)
    Assert.Equal("Cy", _host.Preview("Name").Value)
    ' After the toolbar click that follows, the table holds Tromso. The later Alta edit is never
    ' saved: the row change asks once, the question is closed, the pane moves to Ada, and the
    ' table keeps Tromso.
    _host.Preview("City").Value = "Tromso"
    _host.ClickTool("ᒼᓊᓟᓎ")
    Assert.Equal("Tromso", CStr(ListViewHost.Data.ExecuteScalar("SELECT City FROM ListViewRecords WHERE ID = 3003")))
    _host.Preview("City").Value = "Alta"
    Using windows As New ModalWindows
      _host.Click(_host.RowOf(3001), 2)
      Assert.Single(windows.Shown)
    End Using
    Assert.Equal("Ada", _host.Preview("Name").Value)
    Assert.Equal("Tromso", CStr(ListViewHost.Data.ExecuteScalar("SELECT City FROM ListViewRecords WHERE ID = 3003")))
  End Sub

  <Fact>
  Public Sub ACellEditedInPlaceIsSavedWhenTheRowChanges()
    _host.ClickTool("ᒲᓗᒹᓕᓊᓌᓎᒮᓍᓒᓝ")
    _host.Grid.Select(_host.RowOf(3002), _host.Grid.Cols("City").Index)
    ' After the toolbar click, the City cell of 3002 must accept editing.
    Assert.True(_host.Grid.StartEditing())
    ListViewHost.Find(Of TextBox)(_host.Grid).Single().Text = "Narvik"
    ' Moving to another row stores the edit, and Narvik reaches the table before FinishEditing
    ' runs.
    _host.Click(_host.RowOf(3001), _host.Grid.Cols("City").Index)
    Assert.Equal("Narvik", CStr(ListViewHost.Data.ExecuteScalar("SELECT City FROM ListViewRecords WHERE ID = 3002")))
    _host.Grid.FinishEditing()
    ' Only the key-up of Backspace reaches the current cell, 3001's City. Leaving the row then
    ' stores that cell as NULL.
    _host.Key(Keys.Back)
    _host.Click(_host.RowOf(3003), _host.Grid.Cols("City").Index)
    Assert.IsType(Of DBNull)(ListViewHost.Data.ExecuteScalar("SELECT City FROM ListViewRecords WHERE ID = 3001"))
  End Sub

  <Fact>
  Public Sub ARowOpensItsSubViewAndClosesAgainByItselfOrWithTheOthers()
    ' View 3002 has sub-view 3001, which lists a record's notes by RecordID. The windows guard
    ' closes any dialog that opens.
    Using host As New ListFormHost(3002), windows As New ModalWindows
      ListViewHost.Data.ExecuteNonQuery("INSERT INTO ListViewNotes (RecordID, Note) VALUES (3002, 'Called'), (3002, 'Wrote')")
      Dim row = host.RowOf(3002)
      host.Click(row, 0)
      Dim notes = ListViewHost.Find(Of EntityListView)(host.Grid).Single()
      Dim grid = ListViewHost.Find(Of C1.Win.C1FlexGrid.C1FlexGrid)(notes).First()
      ' Waits for the notes grid to hold the header and both notes.
      ListFormHost.WaitFor(Function() grid.Rows.Count > 2)
      ' Notes are ordered by ID, so row 2 is the second note inserted.
      Assert.Equal("Wrote", notes.GetData(2, "Note"))
      ' Each click on column 0 of the row flips whether grid row row + 2 is visible.
      Assert.True(host.Grid.Rows(row + 2).Visible)
      host.Click(row, 0)
      Assert.False(host.Grid.Rows(row + 2).Visible)
      host.Click(row, 0)
      Assert.True(host.Grid.Rows(row + 2).Visible)
      For r = 1 To 2 ' each note shows within its row of the list
        ' The middle of each note's cell, mapped into the notes list's coordinates, must lie
        ' within the height of row row + 2.
        Dim cell = notes.RectangleToClient(grid.RectangleToScreen(grid.GetCellRect(r, 1)))
        Assert.InRange((cell.Top + cell.Bottom) \ 2, 0, host.Grid.Rows(row + 2).Height)
      Next
      host.Click(host.RowOf(3001), 0)
      ' Opens 3001's sub-view first; the toolbar click that follows must hide it along with the
      ' others.
      host.ClickTool("ᒱᓒᓎᓛᓊᓛᓌᓑᓢᒬᓕᓘᓜᓎ")
      Assert.False(host.Grid.Rows(host.RowOf(3001) + 2).Visible)
    End Using
  End Sub
End Class
