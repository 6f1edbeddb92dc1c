Imports System.IO
Imports System.Net
Imports System.Text.RegularExpressions
Imports System.Threading
Imports System.Web
Imports System.Web.Hosting
Imports Xunit
Imports Zallevia.Framework.DataServices

''' <summary>
''' The web list (001) in the example site's Default.aspx (view 20 of Contacts, prompted view 21, ?sql: the SQL statement),
''' run by ASP.NET in this process: the site with its bin and this assembly is copied to a temporary folder and hosted in
''' an application domain of its own. Each test sends what the page's buttons and script send.
''' </summary>
Public Class WebListTests
  ''' <summary>
  ''' Site is shared, so StartSite runs once, when a test first touches it: it loads the database,
  ''' copies the site and creates the host. Every test then sends its requests into that one
  ''' application domain.
  ''' </summary>
  Private Shared ReadOnly Site As WebHost = StartSite()
  ''' <summary>
  ''' _data reads and writes the same database directly, to set up rows before a request and to
  ''' check afterwards what the page stored.
  ''' </summary>
  Private ReadOnly _data As New DataAction(New UserCredentials)
  ''' <summary>
  ''' _cookie keeps only the name=value part of the last Set-Cookie answer and is sent with every
  ''' later request. xUnit creates a new instance for each test, so each test starts with no cookie.
  ''' </summary>
  Private _cookie As String = ""

  Private Shared Function StartSite() As WebHost
    ' The root is four folders above the folder of the assembly that holds WebHost. CodeBase is a
    ' URI, so LocalPath turns it into a file path first.
    Dim root = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(New Uri(GetType(WebHost).Assembly.CodeBase).LocalPath), "..", "..", "..", ".."))
    ' Runs scripts/db.sh from the root with bash on example/data.sql and waits for it, so the
    ' example rows are in the database before the first request.
    Using loader = Process.Start(New ProcessStartInfo("bash", "scripts/db.sh example/data.sql") With {.WorkingDirectory = root, .UseShellExecute = False})
      loader.WaitForExit()
    End Using
    ' The site folder has a fixed name under the temp path, so each run reuses the folder and
    ' overwrites it.
    Dim source = Path.Combine(root, "example", "web"), site = Path.Combine(Path.GetTempPath(), "zallevia-web-tests")
    Directory.CreateDirectory(Path.Combine(site, "bin"))
    ' The top-level files of example/web go to the site folder. The DLLs of its bin and this test
    ' assembly go to site/bin, chosen by the ".dll" ending. Overwrite True replaces whatever an
    ' earlier run left.
    For Each file In Directory.GetFiles(source).Concat(Directory.GetFiles(Path.Combine(source, "bin"), "*.dll")).Append(GetType(WebHost).Assembly.Location)
      IO.File.Copy(file, Path.Combine(site, If(file.EndsWith(".dll"), "bin", ""), Path.GetFileName(file)), True)
    Next
    ' CreateApplicationHost makes a new application domain rooted at the site folder as "/" and
    ' returns a proxy to a WebHost created inside it. WebHost is loaded from the copied bin, and
    ' being MarshalByRefObject, calls to Run cross into that domain.
    Return CType(ApplicationHost.CreateApplicationHost(GetType(WebHost), "/", site), WebHost)
  End Function

  Private Function Send(query As String, form As String) As String
    Dim setCookie As String = Nothing
    ' A form of Nothing makes the request a GET; any other form makes it a POST.
    Dim answer = Site.Run(query, form, _cookie, setCookie)
    ' Splitting on ";" drops attributes such as path, so only the cookie itself is sent back. When
    ' the answer sets no cookie, the previous one stays.
    If setCookie IsNot Nothing Then _cookie = setCookie.Split(";"c)(0)
    Return answer
  End Function

  ''' <summary>Posts the page's form back as a browser does, with the fields given (name, value, name, value ...).</summary>
  Private Function Post(page As String, query As String, ParamArray fields As String()) As String
    ' The form starts from the page's hidden inputs, such as view state, matched only in this
    ' attribute order: type, name, id, value. Values are HTML-decoded because the markup holds
    ' them encoded, e.g. "&amp;" becomes "&".
    Dim form = Regex.Matches(page, "<input type=""hidden"" name=""(\w+)"" id=""\w+"" value=""([^""]*)""").Cast(Of Match)().
      ToDictionary(Function(m) m.Groups(1).Value, Function(m) WebUtility.HtmlDecode(m.Groups(2).Value))
    ' Fields come in pairs, the name at even index i and the value at i + 1. A given field
    ' replaces a hidden one of the same name or is added. An odd count throws at fields(i + 1).
    For i = 0 To fields.Length - 1 Step 2
      form(fields(i)) = fields(i + 1)
    Next
    ' Each name and value is URL-encoded and the pairs are joined by "&", matching the urlencoded
    ' content type that FormRequest declares.
    Return Send(query, String.Join("&", form.Select(Function(f) WebUtility.UrlEncode(f.Key) & "=" & WebUtility.UrlEncode(f.Value))))
  End Function

  Private Function GridEvent(page As String, argument As String) As String
    ' Posts back as a grid postback, with the grid inside List as the target and an argument such
    ' as "sort:City" or "size:Email:222".
    Return Post(page, "", "__EVENTTARGET", "List$EntityListView", "__EVENTARGUMENT", argument)
  End Function

  ''' <summary>The answer of the list's callback (what _DeleteCallback sends), without the framing.</summary>
  Private Function Callback(argument As String) As String
    ' A fresh GET supplies the hidden fields. Then __CALLBACKID and __CALLBACKPARAM are posted,
    ' the fields that an ASP.NET client callback sends.
    Dim answer = Post(Send("", Nothing), "", "__CALLBACKID", "List", "__CALLBACKPARAM", argument)
    ' Everything after the first "|" is kept. Without a "|", IndexOf gives -1 and the whole answer
    ' is returned.
    Return answer.Substring(answer.IndexOf("|"c) + 1)
  End Function

  Private Shared Function Keys(page As String) As String()
    ' Gives the data-key of each row in page order, as strings.
    Return Regex.Matches(page, "<tr data-key=""(\d+)""").Cast(Of Match)().Select(Function(m) m.Groups(1).Value).ToArray()
  End Function

  Private Function Sorts() As String
    ' Each stored sort of view 20 becomes "FieldName SortOrder", joined by ", ", e.g. "City 0".
    Return String.Join(", ", _data.GetDataTable("SELECT FieldName, SortOrder FROM ViewSorts WHERE ViewID = 20").Rows.Cast(Of DataRow)().Select(Function(r) r(0) & " " & r(1)))
  End Function

  <Fact>
  Public Sub FirstPageListsTheViewsFields()
    Dim page = Send("", Nothing)
    ' The example data makes 25 rows on the first page and three pages in all.
    Assert.Equal(25, Keys(page).Length)
    Assert.Matches("\d+ Rows, 3 Page\(s\)", page)
    Assert.Contains(">E-mail</a>", page)
  End Sub

  <Fact>
  Public Sub PagerGoesToTheNextAndTheLastPage()
    Dim first = Send("", Nothing)
    ' "page:" arguments would belong to a second pager; only the list's own pager text box is
    ' expected.
    Assert.DoesNotMatch("page:\d", first) ' one set of page controls: the list's own pager
    ' Typing 2 into the pager box and posting moves to page 2, and the box then shows 2.
    Dim second = Post(first, "", "List$ELVPagerTextBox", "2")
    Assert.Contains("value=""2"" name=""List$ELVPagerTextBox""", second)
    Dim ids = _data.GetDataTable("SELECT ID FROM Contacts ORDER BY ID").Rows.Cast(Of DataRow)().Select(Function(r) CStr(r(0)))
    ' Page 2 must hold the 26th to 50th ID in ascending order.
    Assert.Equal(ids.Skip(25).Take(25), Keys(second))
    Dim last = Post(second, "", "List$ELVPagerTextBox", "3")
    ' The third and last page holds the remainder: at least one row, fewer than a full page.
    Assert.InRange(Keys(last).Length, 1, 24)
  End Sub

  <Fact>
  Public Sub SortingByAColumnIsStoredInTheViewsSorts()
    ' With no stored sorts, the first click makes City the only sort. The same delete at the end
    ' leaves view 20 unsorted for other tests.
    _data.ExecuteNonQuery("DELETE FROM ViewSorts WHERE ViewID = 20")
    Dim page = GridEvent(Send("", Nothing), "sort:City")
    Assert.Equal("City 0", Sorts())
    ' Under the example data, sorting by City puts ID 3 first.
    Assert.Equal("3", Keys(page)(0))
    ' A second click on the same column turns the order from 0 to 1, and the header shows &#9660;
    ' after its link.
    page = GridEvent(page, "sort:City")
    Assert.Equal("City 1", Sorts())
    Assert.Contains("City</a> &#9660;", page)
    _data.ExecuteNonQuery("DELETE FROM ViewSorts WHERE ViewID = 20")
  End Sub

  <Fact>
  Public Sub ColumnWidthIsStoredInTheViewsFields()
    ' The argument is field:width. The width is written to the ViewFields row with ID 201, and a
    ' fresh GET renders it.
    GridEvent(Send("", Nothing), "size:Email:222")
    Assert.Equal(222, CInt(_data.ExecuteScalar("SELECT Width FROM ViewFields WHERE ID = 201")))
    Assert.Contains("width:222px", Send("", Nothing))
    ' Puts back the width of 200 for later tests.
    _data.ExecuteNonQuery("UPDATE ViewFields SET Width = 200 WHERE ID = 201")
  End Sub

  <Fact>
  Public Sub PromptedViewAsksForItsValueAndListsWhatWasSubmitted()
    ' view=21 is prompted: the box is prefilled with London and titled "A city", and there are no
    ' rows and no Refresh button until Submit.
    Dim page = Send("view=21", Nothing)
    Assert.Contains("value=""London"" name=""List$PromptBox0"" id=""List_PromptBox0"" title=""A city""", page)
    Assert.Empty(Keys(page))
    Assert.DoesNotContain("List_REFRESH", page)
    ' The Submit button's name is read from the page. Posting Paris with it lists 18 rows, each
    ' with Paris in a cell.
    page = Post(page, "view=21", "List$PromptBox0", "Paris", Regex.Match(page, "name=""([^""]+)"" value=""Submit""").Groups(1).Value, "Submit")
    Assert.Equal(18, Keys(page).Length)
    Assert.Equal(18, Regex.Matches(page, ">Paris</td>").Count)
    ' INSERT IGNORE keeps a row 1034 left by a failed run. Refresh must run the prompted query
    ' again with the submitted Paris to show the new row. Finally removes it even when the assert
    ' fails.
    _data.ExecuteNonQuery("INSERT IGNORE INTO Contacts (ID, Name, City) VALUES (1034, 'Refreshed', 'Paris')")
    Try
      Assert.Contains("1034", Keys(Post(page, "view=21", "__EVENTTARGET", "List$REFRESH")))
    Finally
      _data.ExecuteNonQuery("DELETE FROM Contacts WHERE ID = 1034")
    End Try
  End Sub

  <Fact>
  Public Sub PromptOutsideQuotesTakesTheTypedTextAsAValue()
    ' REPLACE INTO gives view 1021 the same definition whatever an earlier run left. Here the
    ' prompt stands outside quotes in the SQL, yet Paris must still select the 18 Paris rows.
    _data.ExecuteNonQuery("REPLACE INTO Views (ID, Name, EntityID, ViewSQL) VALUES (1021, 'Unquoted', 100, 'SELECT ID, Name FROM Contacts WHERE City = <PROMPT>City</PROMPT>')")
    Dim page = Send("view=1021", Nothing)
    page = Post(page, "view=1021", "List$PromptBox0", "Paris", Regex.Match(page, "name=""([^""]+)"" value=""Submit""").Groups(1).Value, "Submit")
    Assert.Equal(18, Keys(page).Length)
    _data.ExecuteNonQuery("DELETE FROM Views WHERE ID = 1021")
  End Sub

  <Fact>
  Public Sub QueryErrorShowsItsMessageAsText()
    _data.ExecuteNonQuery("REPLACE INTO Views (ID, Name, EntityID, ViewSQL) VALUES (1022, 'Broken', 100, 'SELECT ID, Nope FROM Contacts')")
    ' The database's error text appears inside pre, with its quotes HTML-encoded as &#39; and
    ' followed by an hr.
    Assert.Matches("<pre>Unknown column &#39;Nope&#39;[^<]*<hr></pre>", Send("view=1022", Nothing))
    _data.ExecuteNonQuery("DELETE FROM Views WHERE ID = 1022")
  End Sub

  <Fact>
  Public Sub DeletingSelectedRecordsThroughTheCallbackRemovesThem()
    _data.ExecuteNonQuery("INSERT IGNORE INTO Contacts (ID, Name) VALUES (1030, 'To delete'), (1031, 'To delete too')")
    ' The argument is DELETE|entity|id|id...; the answer is "deleted ids!!message".
    Assert.Equal("1030,1031!!Record 1030,1031 deleted successfully.", Callback("DELETE|Contacts|1030|1031"))
    Assert.Equal(0, CInt(_data.ExecuteScalar("SELECT COUNT(*) FROM Contacts WHERE ID IN (1030, 1031)")))
  End Sub

  <Fact>
  Public Sub RefreshShowsTheFirstPageAsTheDatabaseHoldsItNow()
    ' sql=1 runs the list with its SQL statement. Moving to page 2 first shows that Refresh goes
    ' back to the first page, where the new row must appear.
    Dim page = Post(Send("sql=1", Nothing), "sql=1", "List$ELVPagerTextBox", "2")
    _data.ExecuteNonQuery("INSERT IGNORE INTO Contacts (ID, Name, City) VALUES (1032, 'Refreshed', 'Aachen')")
    Try
      page = Post(page, "sql=1", "__EVENTTARGET", "List$REFRESH")
      Assert.Contains("1032", Keys(page))
    Finally
      _data.ExecuteNonQuery("DELETE FROM Contacts WHERE ID = 1032")
    End Try
  End Sub

  <Fact>
  Public Sub ToolbarHasItsButtonsWithTheirClientFunctions()
    Dim page = Send("", Nothing)
    Assert.Contains("entityName=""Contacts""", page)
    ' %3a is the URL-encoded ":" in the report wizard key.
    Assert.Matches("reportWizardKey=""ReportWizard%3a\w+""", page)
    For Each button In {"NEW"" type=""button"" data-uniqueid=""List$NEW"" onclick=""if(_ELVDoNewRecord(", "Delete"" type=""button"" data-uniqueid=""List$Delete"" onclick=""if(_ZalleviaEntity_CUSTOM_DoDeleteRecord_(",
                        "FIND"" type=""button"" data-uniqueid=""List$FIND"" onclick=""if(_ELVDisplayFindItems(", "REPORTWIZARD"" type=""button"" data-uniqueid=""List$REPORTWIZARD"" onclick=""if(_ELVDoReportWizard(",
                        "REFRESH"" type=""button"" data-uniqueid=""List$REFRESH"" onclick=""if(_refreshELVView("}
      ' Each button is checked for its id, its data-uniqueid and the client function its onclick
      ' starts with.
      Assert.Contains("<button id=""List_" & button, page)
    Next
  End Sub

  <Fact>
  Public Sub PromptGrammarMakesListCheckAndDefaultValues()
    ' '' doubles a quote inside the SQL string literal. The LIST prompt inside quotes offers three
    ' cities with Rome as default and a tooltip. The CHECK prompt outside quotes defaults to
    ' checked.
    _data.ExecuteNonQuery("REPLACE INTO Views (ID, Name, EntityID, ViewSQL) VALUES (1020, 'Grammar', 100, 'SELECT ID, Name FROM Contacts WHERE City = ''" &
      "<PROMPT CONTROLTYPE={LIST} VALUELIST=({London},{Paris},{Rome}) DEFAULT={Rome} TOOLTIP={Pick one}>City   name</PROMPT>'' AND " &
      "(<PROMPT CONTROLTYPE={CHECK} DEFAULT={1}>Low IDs</PROMPT> = 0 OR ID < 20)')")
    Dim page = Send("view=1020", Nothing)
    ' The label "City   name" is shown with its spaces collapsed to one.
    Assert.Contains(">City name</span>", page)
    Assert.Matches("<select[^>]*name=""List\$PromptBox0""[^>]*title=""Pick one""", page)
    Assert.Contains("<option selected=""selected"" value=""Rome"">", page)
    Assert.Matches("<input[^>]*name=""List\$PromptBox2""[^>]*checked=""checked""", page)
    ' Posting Paris with the box checked must give exactly these IDs, sorted as numbers because
    ' the page order isn't fixed.
    page = Post(page, "view=1020", "List$PromptBox0", "Paris", "List$PromptBox2", "on", Regex.Match(page, "name=""([^""]+)"" value=""Submit""").Groups(1).Value, "Submit")
    Assert.Equal({"10", "13", "16", "19"}, Keys(page).OrderBy(Function(k) CInt(k)))
    _data.ExecuteNonQuery("DELETE FROM Views WHERE ID = 1020")
  End Sub

  <Fact>
  Public Sub DeleteCallbackAnswersWhatCouldNotBeDeleted()
    ' Several statements run as one command: a row to delete, a view over Contacts, and an entity
    ' whose base table is that view.
    _data.ExecuteNonQuery("INSERT IGNORE INTO Contacts (ID, Name) VALUES (1033, 'To delete'); CREATE OR REPLACE VIEW WebTestLocked AS SELECT DISTINCT ID FROM Contacts;
      INSERT IGNORE INTO Entities (Name, BaseTable) VALUES ('WebTestLocked', 'WebTestLocked')")
    ' Each ID gets its own line, separated by Environment.NewLine. "0" stands before a message
    ' when nothing was deleted.
    Assert.Equal("1033!!Record 1033 deleted successfully." & Environment.NewLine &
      "0!!Record 1 can not be deleted because there are existing dependencies on this record.", Callback("DELETE|Contacts|1033|1"))
    ' Deleting 1033 a second time reports that the record no longer exists.
    Assert.Equal("0!!Record No Longer Exists.", Callback("DELETE|Contacts|1033"))
    ' Deleting through the view-based entity fails with the plain "can not be deleted" message.
    Assert.Equal("0!!Record 2 can not be deleted.", Callback("DELETE|WebTestLocked|2"))
    ' Removes the view and its entity so that a later run starts the same.
    _data.ExecuteNonQuery("DROP VIEW WebTestLocked; DELETE FROM Entities WHERE Name = 'WebTestLocked'")
  End Sub
End Class

''' <summary>Runs requests for Default.aspx of the site that it is hosted in (GET without a form, else POST).</summary>
Public Class WebHost
  Inherits MarshalByRefObject

  ''' <summary>
  ''' ProcessRequest may finish on another thread, so Run waits for Done before reading the output
  ''' and the cookie.
  ''' </summary>
  Public Function Run(query As String, form As String, cookie As String, ByRef setCookie As String) As String
    Dim output As New StringWriter
    Dim request As New FormRequest(query, form, cookie, output)
    HttpRuntime.ProcessRequest(request)
    request.Done.WaitOne()
    setCookie = request.SetCookie
    Return output.ToString()
  End Function

  ''' <summary>
  ''' Nothing gives the object an unlimited lease, so the shared proxy stays usable however long the
  ''' tests take.
  ''' </summary>
  Public Overrides Function InitializeLifetimeService() As Object
    Return Nothing
  End Function

  Private Class FormRequest
    Inherits SimpleWorkerRequest
    ''' <summary>
    ''' _form holds the form as UTF-8 bytes, or Nothing for a GET.
    ''' </summary>
    Private ReadOnly _form As Byte(), _cookie As String
    Public ReadOnly Done As New ManualResetEvent(False)
    Public SetCookie As String

    Public Sub New(query As String, form As String, cookie As String, output As TextWriter)
      ' The base class takes the page, the query string and the writer that receives the response
      ' body.
      MyBase.New("Default.aspx", query, output)
      _form = If(form Is Nothing, Nothing, Text.Encoding.UTF8.GetBytes(form))
      _cookie = cookie
    End Sub

    Public Overrides Function GetHttpVerbName() As String
      Return If(_form Is Nothing, "GET", "POST")
    End Function

    ''' <summary>
    ''' Supplies the cookie and, for a POST, the content type and the byte length of the body. Other
    ''' headers come from the base class.
    ''' </summary>
    Public Overrides Function GetKnownRequestHeader(index As Integer) As String
      Select Case index
        Case HeaderCookie : Return _cookie
        Case HeaderContentType : Return If(_form Is Nothing, Nothing, "application/x-www-form-urlencoded")
        Case HeaderContentLength : Return If(_form Is Nothing, Nothing, CStr(_form.Length))
      End Select
      Return MyBase.GetKnownRequestHeader(index)
    End Function

    Public Overrides Function GetPreloadedEntityBody() As Byte()
      Return _form
    End Function

    ''' <summary>
    ''' The whole body is in _form, so the runtime reads nothing more.
    ''' </summary>
    Public Overrides Function IsEntireEntityBodyIsPreloaded() As Boolean
      Return True
    End Function

    ''' <summary>
    ''' Set-Cookie may come through either header method; the last one wins.
    ''' </summary>
    Public Overrides Sub SendUnknownResponseHeader(name As String, value As String)
      If name = "Set-Cookie" Then SetCookie = value
    End Sub

    Public Overrides Sub SendKnownResponseHeader(index As Integer, value As String)
      If index = HeaderSetCookie Then SetCookie = value
    End Sub

    ''' <summary>
    ''' Releases the wait in Run.
    ''' </summary>
    Public Overrides Sub EndOfRequest()
      Done.Set()
    End Sub
  End Class
End Class
