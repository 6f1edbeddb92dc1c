Imports System.Reflection
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.WindowsControls

''' <summary>
''' A form hosting the list on entity ListViewRecords (3000) and view 3000, loading synchronously. That load stops at the
''' attribute tools' hidden SQL before the rows (LoadEntityAttributeTools), so the grid stays empty; the host cancels
''' reloads and counts them.
''' </summary>
Public Class ListViewHost
  Inherits Form

  Public Shared ReadOnly Credentials As New UserCredentials With {.ZalleviaUserID = 3000, .SQLLogin = "lvtest", .CultureID = -1,
    .EntitiesDatabase = TestDatabase.Name, .UsersDatabase = TestDatabase.Name, .Server = "127.0.0.1"}
  Public Shared ReadOnly Data As New DataAction(Credentials)
  Public ReadOnly List As New EntityListView With {.Dock = DockStyle.Fill}
  ''' <summary>What the load showed.</summary>
  Public ReadOnly Loaded As New ModalWindows
  Public Refreshes As Integer

  Shared Sub New()
    Data.ExecuteNonQuery("CREATE TABLE IF NOT EXISTS ListViewRecords (ID BIGINT AUTO_INCREMENT PRIMARY KEY, Name VARCHAR(100) NOT NULL, City VARCHAR(60));
      REPLACE INTO Entities (ID, Name, DisplayName, BaseTable) VALUES (3000, 'ListViewRecords', 'List records', 'ListViewRecords');
      INSERT IGNORE INTO EntityFields (ID, EntityID, Name, SQLDataType, IsRequired, Sequence) VALUES (3001, 3000, 'Name', 'nvarchar', 1, 1), (3002, 3000, 'City', 'nvarchar', 0, 2);
      REPLACE INTO FormTemplates (ID, Name, EntityID) VALUES (3000, 'Record preview', 3000);
      REPLACE INTO FormTemplateFields (ID, FormTemplateID, FieldName, Sequence) VALUES (3000, 3000, 'Name', 1), (3001, 3000, 'City', 2);
      REPLACE INTO Views (ID, Name, EntityID, ViewSQL, UserID, PreviewPaneTemplateID, IsEntityBaseView) VALUES (3000, 'Test records', 3000, 'SELECT ID, Name, City FROM ListViewRecords ORDER BY ID', 'lvtest', 3000, 1);
      REPLACE INTO ViewFields (ID, ViewID, FieldName, DisplayName, Entity, SQLDataType, Width, Sequence) VALUES (3000, 3000, 'ID', 'ID', 'ListViewRecords', 'bigint', 40, 0),
        (3001, 3000, 'Name', 'Name', 'ListViewRecords', 'nvarchar', 120, 1), (3002, 3000, 'City', 'City', 'ListViewRecords', 'nvarchar', 100, 2);
      REPLACE INTO Views (ID, Name, EntityID, ViewSQL, UserID, IsEntityBaseView) VALUES (3001, 'Notes', 3001, 'SELECT ID, RecordID, Note FROM ListViewNotes ORDER BY ID', 'lvtest', 1),
        (3002, 'Records with notes', 3000, 'SELECT ID, Name FROM ListViewRecords ORDER BY ID', 'lvtest', 1);
      REPLACE INTO ViewFields (ID, ViewID, FieldName, DisplayName, Entity, SQLDataType, Width, Sequence) VALUES (3010, 3001, 'ID', 'ID', 'ListViewNotes', 'bigint', 40, 0),
        (3011, 3001, 'RecordID', 'Record', 'ListViewNotes', 'bigint', 60, 1), (3012, 3001, 'Note', 'Note', 'ListViewNotes', 'nvarchar', 100, 2),
        (3013, 3002, 'ID', 'ID', 'ListViewRecords', 'bigint', 40, 0), (3014, 3002, 'Name', 'Name', 'ListViewRecords', 'nvarchar', 120, 1);
      REPLACE INTO SubViews (ID, ViewID, SubViewID, EntityName, Name, ParentLink, ChildLink, IsGenerated) VALUES (3000, 3002, 3001, 'ListViewNotes', 'Notes', 'ID', 'RecordID', 0);
      REPLACE INTO EntityActions (ID, EntityID, Name, AssemblyName, ClassName) VALUES (3000, 3000, 'Tag records', 'Zallevia.Tests', 'Zallevia.Tests.TagAction');
      CREATE TABLE IF NOT EXISTS ListViewNotes (ID BIGINT AUTO_INCREMENT PRIMARY KEY, RecordID BIGINT, Note VARCHAR(100));
      REPLACE INTO Entities (ID, Name, DisplayName, BaseTable) VALUES (3001, 'ListViewNotes', 'Notes', 'ListViewNotes');
      REPLACE INTO EntityLinks (ID, ParentEntity, ChildEntity, LinkField) VALUES (3000, 'ListViewRecords', 'ListViewNotes', 'RecordID');
      DELETE FROM EntityPermissions WHERE EntityID = 3000; DELETE FROM Alerts WHERE EntityID = 3000;")
    ResetRecords()
  End Sub

  ''' <summary>Puts back the three records Ada (Oslo), Bo (Bergen) and Cy (Bodo), with no notes (ListViewNotes) on them, and the view without its preview pane.</summary>
  Public Shared Sub ResetRecords()
    Data.ExecuteNonQuery("DELETE FROM ListViewRecords; DELETE FROM ListViewNotes; UPDATE Views SET ShowPreviewPane = 0 WHERE ID = 3000;
      INSERT INTO ListViewRecords (ID, Name, City) VALUES (3001, 'Ada', 'Oslo'), (3002, 'Bo', 'Bergen'), (3003, 'Cy', 'Bodo');")
  End Sub

  ''' <summary>Shows the list signed in and runs view 3000 synchronously.</summary>
  Public Sub New()
    Size = New Size(700, 400)
    List.UserCredentials = Credentials
    List.Synchronous = True
    Controls.Add(List)
    AddHandler List.BeforeRefresh, Sub(ByRef cancel As Boolean)
                                     Refreshes += 1
                                     cancel = True
                                   End Sub
    Using Loaded
      Show()
      List.ExecuteView(3000, False, True, "")
    End Using
  End Sub

  Protected Overrides Sub Dispose(disposing As Boolean)
    Using New ModalWindows
      MyBase.Dispose(disposing)
    End Using
  End Sub

  ''' <summary>A context menu item by its place in the designer's order.</summary>
  Public Function MenuItem(index As Integer) As MenuItem
    Return List.ELVContextMenu.MenuItems(index)
  End Function

  ''' <summary>Clicks the toolbar button of the tool with that caption, as a user does.</summary>
  Public Sub ClickTool(caption As String)
    ClickTool(Me, caption)
  End Sub

  ''' <summary>Clicks the toolbar button with that caption under the parent, as a user does.</summary>
  Public Shared Sub ClickTool(parent As Control, caption As String)
    Application.DoEvents()
    Find(Of ToolStrip)(parent).SelectMany(Function(s) s.Items.OfType(Of ToolStripButton)()).Single(Function(b) b.ToolTipText = caption).PerformClick()
    Application.DoEvents()
  End Sub

  Public Shared Function Find(Of T As Control)(parent As Control) As IEnumerable(Of T)
    Return parent.Controls.OfType(Of T)().Concat(parent.Controls.Cast(Of Control)().SelectMany(Function(c) Find(Of T)(c)))
  End Function

  Public Shared Sub Press(form As Control, text As String)
    Find(Of Button)(form).Single(Function(b) b.Text = text).PerformClick()
  End Sub
End Class

''' <summary>
''' The list of view 3000 (or 3002, whose rows open their notes as a sub-view) on the three records as the program opens it (ZalleviaEntityListViewPopup.SetID: an EntityListForm
''' that loads in the background), once its rows are in the grid.
''' </summary>
Public Class ListFormHost
  Implements IDisposable
  Public ReadOnly Form As Form, List As EntityListView, Grid As C1.Win.C1FlexGrid.C1FlexGrid
  ''' <summary>What the load showed.</summary>
  Public ReadOnly Loaded As New ModalWindows

  Public Sub New(Optional view As Long = 3000)
    ListViewHost.ResetRecords()
    Using Loaded
      Call New ZalleviaEntityListViewPopup().SetID(view, 3000, ListViewHost.Credentials, "Test records")
      Form = Application.OpenForms.Cast(Of Form)().Last()
      List = ListViewHost.Find(Of EntityListView)(Form).Single()
      Grid = ListViewHost.Find(Of C1.Win.C1FlexGrid.C1FlexGrid)(List).First()
      WaitFor(Function() Grid.Rows.Count > 1)
    End Using
  End Sub

  ''' <summary>The IDs in the grid, top down.</summary>
  Public Function IDs() As String()
    Return Enumerable.Range(1, Grid.Rows.Count - 1).Select(Function(r) CStr(Grid(r, "ID"))).ToArray()
  End Function

  ''' <summary>Points at the cell (row 0: the header) and clicks it with the left button as the mouse does, twice for a double click.</summary>
  Public Sub Click(row As Integer, col As Integer, Optional twice As Boolean = False)
    Dim r = Grid.GetCellRect(row, col), at = New Point(r.Left + r.Width \ 2, r.Top + r.Height \ 2)
    Cursor.Position = Grid.PointToScreen(at)
    For Each msg In If(twice, {&H201, &H202, &H203, &H202}, {&H201, &H202})
      Send(msg, at)
    Next
  End Sub

  ''' <summary>Drags with the left button from one point of the grid to another.</summary>
  Public Sub Drag(from As Point, [to] As Point)
    Send(&H201, from)
    Send(&H200, [to])
    Send(&H202, [to])
  End Sub

  ''' <summary>Releases the key on the grid, as the keyboard does.</summary>
  Public Sub Key(k As Keys)
    Send(&H101, New IntPtr(k), IntPtr.Zero)
  End Sub

  ''' <summary>Hands the grid a mouse message (button down, up, double click or move with the left button held) at that point.</summary>
  Private Sub Send(msg As Integer, at As Point)
    Send(msg, If(msg = &H202, IntPtr.Zero, New IntPtr(1)), New IntPtr((at.Y << 16) Or at.X))
  End Sub

  ''' <summary>Hands the grid a window message, as the system does, and lets it run.</summary>
  Private Sub Send(msg As Integer, wParam As IntPtr, lParam As IntPtr)
    Dim m = Message.Create(Grid.Handle, msg, wParam, lParam)
    GetType(Control).GetMethod("WndProc", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Grid, {m})
    Application.DoEvents()
  End Sub

  ''' <summary>Clicks the toolbar button of the tool with that key, as a user does.</summary>
  Public Sub ClickTool(key As String)
    ListViewHost.ClickTool(List, List.UltraToolbarManager.Tools(key).SharedProps.Caption)
  End Sub

  ''' <summary>The box of the field in the preview pane's form.</summary>
  Public Function Preview(field As String) As ZalleviaTextBox
    Return ListViewHost.Find(Of ZalleviaTextBox)(List).Single(Function(b) b.DataField = field)
  End Function

  ''' <summary>The grid row of the record.</summary>
  Public Function RowOf(id As Long) As Integer
    Return Enumerable.Range(1, Grid.Rows.Count - 1).First(Function(r) Convert.ToString(Grid(r, "ID")) = CStr(id))
  End Function

  ''' <summary>Lets the form's messages run until the condition holds (10 seconds at most).</summary>
  Public Shared Sub WaitFor(condition As Func(Of Boolean))
    Dim until = Now.AddSeconds(10)
    Do Until condition() OrElse Now > until
      Application.DoEvents()
      Threading.Thread.Sleep(20)
    Loop
  End Sub

  Public Sub Dispose() Implements IDisposable.Dispose
    Using New ModalWindows
      Form.Close()
      Form.Dispose()
    End Using
  End Sub
End Class

''' <summary>While alive, closes each modal window that opens (unless Answer handles it) and records "type|caption|text".</summary>
Public Class ModalWindows
  Implements IDisposable
  Public ReadOnly Shown As New List(Of String)
  Private ReadOnly _answer As Func(Of Form, Boolean)
  Private ReadOnly _timer As New Timer With {.Interval = 150}
  Private ReadOnly _answered As New Dictionary(Of Form, Boolean)

  Public Sub New(Optional answer As Func(Of Form, Boolean) = Nothing)
    _answer = If(answer, Function(f) False)
    AddHandler _timer.Tick, AddressOf Tick
    _timer.Start()
  End Sub

  ' A window closed before its dialog loop runs stays open, so it is closed again on each tick.
  Private Sub Tick(sender As Object, e As EventArgs)
    For Each f In Application.OpenForms.Cast(Of Form)().Where(Function(w) w.Modal).ToList()
      If Not _answered.ContainsKey(f) Then
        Dim text = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)?.GetValue(f)
        Shown.Add(f.GetType().Name & "|" & f.Text & "|" & CStr(text))
        _answered(f) = _answer(f)
      End If
      If Not _answered(f) Then f.Close()
    Next
  End Sub

  Public Sub Dispose() Implements IDisposable.Dispose
    _timer.Dispose()
  End Sub
End Class

''' <summary>While alive, keeps what ExceptionManager publishes (it traces each exception as an error).</summary>
Public Class PublishedErrors
  Inherits TraceListener
  Public ReadOnly Text As New Text.StringBuilder

  Public Sub New()
    Trace.Listeners.Add(Me)
  End Sub

  Public Overrides Sub Write(message As String)
    Text.Append(message)
  End Sub

  Public Overrides Sub WriteLine(message As String)
    Text.AppendLine(message)
  End Sub

  Protected Overrides Sub Dispose(disposing As Boolean)
    Trace.Listeners.Remove(Me)
    MyBase.Dispose(disposing)
  End Sub
End Class
