Imports Xunit
Imports Zallevia.Framework.Application
Imports Zallevia.Framework.BusinessLogic.Alerts
Imports Zallevia.Framework.DigitalDashboard
Imports Zallevia.Framework.WindowsControls
Imports Tool = Zallevia.Framework.WindowsControls.EntityListView.ELVToolbarEnum

''' <summary>The list view's jobs that run without rows in the grid, each from its start in a host (ListViewHost).</summary>
Public Class ListViewTests
  ''' <summary>
  ''' Indexes into ELVContextMenu.MenuItems, as ListViewHost.MenuItem reads them. A change in the
  ''' menu's order moves them.
  ''' </summary>
  Private Const MenuNew = 0, MenuAddToList = 8, MenuPrintView = 12, MenuObjectViewer = 17, MenuViewProperties = 20

  Private Shared Function Scalar(sql As String) As String
    Return CStr(ListViewHost.Data.ExecuteScalar(sql))
  End Function

  ''' <summary>
  ''' Takes the last form of that type in Application.OpenForms. Last throws if none is open, which
  ''' fails the test.
  ''' </summary>
  Private Shared Function Opened(Of T As Form)() As T
    Return Application.OpenForms.OfType(Of T)().Last()
  End Function

  ''' <summary>
  ''' Single throws unless exactly one box on the form is bound to that DataField.
  ''' </summary>
  Private Shared Sub Fill(form As Control, field As String, value As String)
    ListViewHost.Find(Of ZalleviaTextBox)(form).Single(Function(b) b.DataField = field).Value = value
  End Sub

  <Fact>
  Public Sub NewRecordOpensTheRecordFormThatSavesThroughTheEntity()
    ' The host cancels every reload and counts it in Refreshes, so these tests check that count
    ' rather than rows.
    Using host As New ListViewHost
      host.List.DoToolBarAction(Tool.DoNew)
      Dim form = Opened(Of EntityRecordForm)()
      Fill(form, "Name", "Cy")
      Fill(form, "City", "Turku")
      ListViewHost.Press(form, "Save")
      form.Close()
      ' The table assigns the ID, so the new row is found by the values typed; the history must
      ' record it as an ADD.
      Dim id = Scalar("SELECT ID FROM ListViewRecords WHERE Name = 'Cy' AND City = 'Turku'")
      Assert.Equal("ADD", Scalar("SELECT Action FROM RecordHistory WHERE EntityName = 'ListViewRecords' AND RecordID = " & id))
      Assert.Equal(1, host.Refreshes) ' the list heard the save
      ' The context menu's New must open the same record form; it is closed at once.
      host.MenuItem(MenuNew).PerformClick()
      Opened(Of EntityRecordForm)().Close()
    End Using
  End Sub

  <Fact>
  Public Sub ViewPropertiesSavesTheViewRecordThenReloads()
    ' The answer renames and saves only the record form; every other window is closed and
    ' recorded.
    Using host As New ListViewHost, windows As New ModalWindows(Function(f)
                                                                   If Not TypeOf f Is EntityRecordForm Then Return False
                                                                   Fill(f, "Name", "Renamed records")
                                                                   ListViewHost.Press(f, "Save")
                                                                   Return True
                                                                 End Function)
      host.MenuItem(MenuViewProperties).PerformClick()
      Assert.Equal("Renamed records", Scalar("SELECT Name FROM Views WHERE ID = 3000"))
      Assert.Equal(1, host.Refreshes)
      ' Puts the name back, because the view rows are shared by every test.
      ListViewHost.Data.ExecuteNonQuery("UPDATE Views SET Name = 'Test records' WHERE ID = 3000")
    End Using
  End Sub

  <Fact>
  Public Sub FindListsTheRecordsThatMatch()
    Using host As New ListViewHost
      host.List.DoToolBarAction(Tool.DoFindDialog)
      ' The caption is "Find " followed by the entity's DisplayName from Entities.
      Dim dialog = Application.OpenForms.Cast(Of Form)().Single(Function(f) f.Text = "Find List records")
      ListViewHost.Find(Of TextBox)(dialog).Single().Text = "Berg"
      ListViewHost.Press(dialog, "Find")
      Dim grid = ListViewHost.Find(Of DataGridView)(dialog).Single()
      ' Only Bo's city, Bergen, matches "Berg".
      Assert.Equal({"Bo"}, grid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells("Name").Value)))
      dialog.Close()
    End Using
  End Sub

  <Fact>
  Public Sub ManageAlertsAddsAnAlertOnTheEntityFromTheView()
    Using host As New ListViewHost
      ' The tool at index 14 of the toolbar manager is clicked through its caption, as a user
      ' would.
      host.ClickTool(host.List.UltraToolbarManager.Tools(14).SharedProps.Caption)
      Dim form = Opened(Of AlertManagerForm)()
      ListViewHost.Find(Of TextBox)(form).Single().Text = "Watch Oslo"
      ListViewHost.Press(form, "Add")
      form.Close()
      ' The alert's AlertLinkID holds the view, 3000.
      Assert.Equal("3000", Scalar("SELECT AlertLinkID FROM Alerts WHERE EntityID = 3000 AND Description = 'Watch Oslo'"))
    End Using
  End Sub

  <Fact>
  Public Sub ExportWritesTheWholeViewToACsvFile()
    Dim file = IO.Path.Combine(IO.Path.GetTempPath(), "list-view-export.csv")
    ' Removing the file first makes sure the lines read below come from this run's export.
    IO.File.Delete(file)
    Using host As New ListViewHost, windows As New ModalWindows(Function(f)
                                                                   ' In the save dialog, the file-name box is the combo
                                                                   ' whose text ends in .csv without a wildcard, which
                                                                   ' excludes the filter list.
                                                                   ListViewHost.Find(Of ComboBox)(f).Single(Function(c) c.Text.EndsWith(".csv") AndAlso Not c.Text.Contains("*")).Text = file
                                                                   ListViewHost.Press(f, "Save")
                                                                   Return True
                                                                 End Function)
      host.List.DoToolBarAction(Tool.DoExcel)
    End Using
    Dim lines = IO.File.ReadAllLines(file)
    ' Every value is quoted, and the first line holds the column captions.
    Assert.Equal("""ID"",""Name"",""City""", lines(0))
    Assert.Contains("""3002"",""Bo"",""Bergen""", lines)
  End Sub

  <Fact>
  Public Sub PrintViewReloadsAndPreviewsTheGridWhileTheMenuSaysItIsNotAvailable()
    Using host As New ListViewHost
      Using windows As New ModalWindows
        host.List.PrintView(True)
        ' The reload stops with an error box, and the preview still opens after it, in that order.
        Assert.StartsWith("MessageBoxForm|", windows.Shown(0)) ' the reload's error box
        Assert.StartsWith("PrintPreviewDialog|", windows.Shown(1)) ' (Mono then says that no printer is installed)
      End Using
      Using windows As New ModalWindows
        host.MenuItem(MenuPrintView).PerformClick()
        Assert.EndsWith("|Print View is not available.", windows.Shown.Single())
      End Using
    End Using
  End Sub

  <Fact>
  Public Sub RefreshAsksTheHostFirstAndEmptyGridCommandsChangeNothing()
    Using host As New ListViewHost
      Dim after = 0
      AddHandler host.List.AfterRefresh, Sub() after += 1
      ' Refresh asks BeforeRefresh first, and the host cancels it, so AfterRefresh never runs: the
      ' counts are 1 and 0.
      host.List.DoToolBarAction(Tool.DoRefresh)
      Assert.Equal({1, 0}, {host.Refreshes, after})
      host.List.CancelOperation()
      host.List.Clear()
      ' After CancelOperation and Clear on an empty grid, Rows stays 1 and no ID is selected.
      Assert.Equal(1, host.List.Rows)
      Assert.Empty(host.List.GetSelectedIDs(GetType(Long)))
    End Using
  End Sub

  <Fact>
  Public Sub PopupShowsTheNoRecordsMessageForAnSqlStatementWithoutRows()
    Using windows As New ModalWindows
      ' ID < 0 matches none of the records, so a message box shows and no list form stays open.
      Call New ZalleviaEntityListViewPopup().SetViewSQL("SELECT ID, Name FROM ListViewRecords WHERE ID < 0", 3000, ListViewHost.Credentials, "None")
      Assert.StartsWith("MessageBoxForm|", windows.Shown.Single())
    End Using
    Assert.DoesNotContain(Application.OpenForms.Cast(Of Form)(), Function(f) f.GetType().Name = "EntityListForm")
  End Sub

  <Fact>
  Public Sub ASaveOrDeleteElsewhereReachesTheListOfThatEntityOnly()
    Using host As New ListViewHost
      Dim app As New ZalleviaApplication(ListViewHost.Credentials)
      Dim record = app.GetEntityObject("ListViewRecords", -1)
      record.SetValue("Name", "Dee")
      Assert.True(record.Save(False))
      Assert.Equal(1, host.Refreshes) ' ADD reloads; UPDATE and DELETE look for the row, which is not in the grid
      Assert.True(record.Save(False))
      Assert.True(app.DeleteEntityRecord("ListViewRecords", record.RecordID, ""))
      ' A save of a Views record belongs to another entity, so the count is still 1 afterwards.
      Dim view = app.GetEntityObject("Views", 3000)
      Assert.True(view.Save(False))
      Assert.Equal(1, host.Refreshes)
    End Using
  End Sub

  <Fact>
  Public Sub AddToListAndObjectViewerRunOnlyTheirOwnCommand()
    Using host As New ListViewHost, windows As New ModalWindows
      host.MenuItem(MenuAddToList).PerformClick() ' stops at its hidden ID column name with a message
      host.MenuItem(MenuObjectViewer).PerformClick() ' no row to show
      ' Across both commands exactly one window shows, and neither opens an alert manager.
      Assert.Single(windows.Shown)
      Assert.Empty(Application.OpenForms.OfType(Of AlertManagerForm)())
    End Using
  End Sub

  <Fact>
  Public Sub DeleteIsRefusedWithoutThePermission()
    ' Denies delete on entity 3000 to user 3000. Finally removes the row even if an assertion
    ' fails, since ListViewHost clears EntityPermissions only in its shared constructor.
    ListViewHost.Data.ExecuteNonQuery("INSERT INTO EntityPermissions (EntityID, UserID, AllowDelete) VALUES (3000, 3000, 0)")
    Try
      Using host As New ListViewHost, windows As New ModalWindows
        host.List.DoToolBarAction(Tool.DoDelete)
        Assert.EndsWith("|You do not have permission to delete ListViewRecords records.", windows.Shown.Single())
      End Using
    Finally
      ListViewHost.Data.ExecuteNonQuery("DELETE FROM EntityPermissions WHERE EntityID = 3000")
    End Try
  End Sub

  <Fact>
  Public Sub EntityActionToolRunsTheActionOnTheView()
    Using host As New ListViewHost
      host.ClickTool("Tag records")
      ' LastCall is "entityID viewID count": entity 3000, view 3000, and no IDs, because the grid
      ' has no rows.
      Assert.Equal("3000 3000 0", TagAction.LastCall)
    End Using
  End Sub

  Private Class Area
    Implements IDashboardArea
  End Class

  <Fact>
  Public Sub DashboardPartNeedsAnAreaAndItsPageRefusesIncompleteSettings()
    Dim app As New ZalleviaApplication(ListViewHost.Credentials)
    ' Config refuses Nothing for the area with ArgumentNullException.
    Assert.Throws(Of ArgumentNullException)(Sub() Call New EntityListView().Config(app, Nothing, 7, ComponentOrientation.Horizontal))
    Using form As New Form, page As New EntityListViewDashboardComponentPropertyPage
      form.Controls.Add(page)
      form.Show()
      page.Config(app)
      Assert.Throws(Of EntityListViewException)(Sub() page.SaveProperties()) ' a saved view, none picked
      ' The view's link box sits below the page, and its parent also holds the SQL text box.
      Dim view = ListViewHost.Find(Of ZalleviaLinkBox)(page).Single(Function(l) l.Parent IsNot page)
      Dim sql = view.Parent.Controls.OfType(Of TextBox)().Single()
      ' Checking the unchecked radio button switches the page to SQL: the SQL box shows and the
      ' view link hides.
      ListViewHost.Find(Of RadioButton)(page).Single(Function(r) Not r.Checked).Checked = True
      Assert.Equal({True, False}, {sql.Visible, view.Visible})
      Assert.Throws(Of EntityListViewException)(Sub() page.SaveProperties()) ' no SQL
      sql.Text = "SELECT ID, Name FROM ListViewRecords"
      Assert.Throws(Of EntityListViewException)(Sub() page.SaveProperties()) ' no entity
    End Using
  End Sub
End Class

''' <summary>The entity action of ListViewRecords (EntityActions 3000): notes what it was run on.</summary>
Public Class TagAction
  Implements IZalleviaAction
  ''' <summary>
  ''' Shared, so a test can read it without holding the instance that ran the action.
  ''' </summary>
  Public Shared LastCall As String

  Public Sub DoAction(app As ZalleviaApplication, entityID As Long, viewID As Long, ids As Object()) Implements IZalleviaAction.DoAction
    LastCall = entityID & " " & viewID & " " & ids.Length
  End Sub
End Class
