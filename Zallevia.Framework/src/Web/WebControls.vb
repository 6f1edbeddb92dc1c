' A small working replacement for the framework's web helpers (toolbar, button, client script, report wizard state, resources, find), written for this project from WebEntityListView's calls.
Imports System.Web
Imports System.Web.SessionState
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Infragistics.WebUI.WebDataInput

Namespace Web.Controls

  ''' <summary>A row of buttons; the attributes of its element are read by the client script.</summary>
  Public Class WebViewToolbar
    Inherits WebControl

    Public Sub New()
      MyBase.New(HtmlTextWriterTag.Div)
    End Sub

    Public ReadOnly Property InnerToolbarAttributes As AttributeCollection
      Get
        Return Attributes
      End Get
    End Property

    ''' <summary>A button that calls the client function (oButton, oEvent) when clicked; its ID is the key.</summary>
    Public Function AddToolbarItem(key As String, text As String, imageUrl As String, disabledImageUrl As String, clientClick As String, autoPostBack As Boolean) As WebActiveButton
      Dim item As New WebActiveButton With {.ID = key, .Text = text, .AutoPostBack = autoPostBack}
      item.Appearance.Image.Url = imageUrl
      item.DisabledAppearance.Image.Url = disabledImageUrl
      item.ClientSideEvents.Click = clientClick
      Controls.Add(item)
      Return item
    End Function

    Public Function ToolbarItem(key As String) As WebActiveButton
      Return Controls.OfType(Of WebActiveButton)().FirstOrDefault(Function(b) String.Equals(b.ID, key, StringComparison.OrdinalIgnoreCase))
    End Function
  End Class

  Public Class WebActiveButton
    Inherits WebImageButton
  End Class

  Public Class ClientScript
    Public Property ScriptFunctionName As String
    Public Property ScriptText As String

    Public Sub New()
    End Sub

    Public Sub New(name As String, text As String)
      ScriptFunctionName = name
      ScriptText = text
    End Sub

    Public ReadOnly Property ScriptTextWithTags As String
      Get
        Return "<script type=""text/javascript"">" & vbCrLf & ScriptText & vbCrLf & "</script>"
      End Get
    End Property
  End Class

  ''' <summary>What the report wizard is to run for a list, kept in the session under a key.</summary>
  <Serializable>
  Public Class ReportWizardKeyData
    Public Enum ReportWizardRunType
      SQL
      ViewID
    End Enum

    <NonSerialized> Private ReadOnly _session As HttpSessionState
    Public Property RunType As ReportWizardRunType
    Public Property ViewSQL As String
    Public Property EntityID As Long
    Public Property ViewID As Long
    Public Property FilterSQL As String

    Public Sub New(session As HttpSessionState)
      _session = session
    End Sub

    ''' <summary>Keeps this state in the session and returns its key; the same state keeps the same key.</summary>
    Public Function StoreReportInfo() As String
      Dim key = "ReportWizard:" & String.Join("|", RunType, ViewID, EntityID, ViewSQL, FilterSQL).GetHashCode().ToString("x8")
      _session(key) = Me
      Return key
    End Function
  End Class

  Public NotInheritable Class WebControlUtility
    ''' <summary>A script block defining functionName(gridId, recordId), which hands the entity and the record to the client function target.</summary>
    Public Shared Function GetOpenEntityRecordWrapper(functionName As String, entityName As String, target As String) As String
      Return New ClientScript(functionName, "function " & functionName & "(gridId, id) { if (id) " & target & "('" &
                              HttpUtility.JavaScriptStringEncode(entityName) & "', id); }").ScriptTextWithTags
    End Function
  End Class

  Public NotInheritable Class WebClientResources
    ''' <summary>The toolbar's icons: blank placeholders, as the art is not here.</summary>
    Public NotInheritable Class Images
      Private Const Blank As String = "data:image/gif;base64,R0lGODlhEAAQAPAAAAAAAAAAACH5BAEAAAAALAAAAAAQABAAAAIOhI+py+0Po5y02ouzPgUAOw=="

      Public Shared Function NewIconURL(page As Page) As String
        Return Blank
      End Function

      Public Shared Function NewDisabledIconURL(page As Page) As String
        Return Blank
      End Function

      Public Shared Function DeleteIconURL(page As Page) As String
        Return Blank
      End Function

      Public Shared Function DeleteDisabledIconURL(page As Page) As String
        Return Blank
      End Function

      Public Shared Function FindIconURL(page As Page) As String
        Return Blank
      End Function

      Public Shared Function RefreshIconURL(page As Page) As String
        Return Blank
      End Function
    End Class

    ''' <summary>The framework's client script: zalleviaFind(gridId) selects the rows of the grid that hold a text.</summary>
    Public NotInheritable Class Scripts
      Private Const Script As String = "function zalleviaFind(gridId) {
  var text = prompt('Find', ''); if (!text) return 0;
  var rows = document.querySelectorAll('#' + gridId + ' tbody tr'), found = 0;
  for (var i = 0; i < rows.length; i++) {
    var hit = rows[i].textContent.toLowerCase().indexOf(text.toLowerCase()) >= 0;
    rows[i].classList.toggle('sel', hit); if (hit) found++;
  }
  return found;
}"

      Public Shared Sub AddFormTemplateScriptToPage(page As Page)
        page.ClientScript.RegisterClientScriptBlock(GetType(Scripts), "Zallevia", Script, True)
      End Sub
    End Class
  End Class

  Public NotInheritable Class WebFind
    Public Shared Sub AddFindScriptToPage(page As Page)
      WebClientResources.Scripts.AddFormTemplateScriptToPage(page)
    End Sub
  End Class

  ''' <summary>What a site keeps users from doing with an entity's records.</summary>
  Public Class EntityExclusion
    Public Property ViewOnly As Boolean
    Public Property ExcludeCreate As Boolean
    Public Property ExcludeDelete As Boolean
  End Class

  Public Class EntityExclusions
    Inherits Dictionary(Of String, EntityExclusion)

    Public Sub New()
      MyBase.New(StringComparer.OrdinalIgnoreCase)
    End Sub

    Public Function ContainsExclusion(entityName As String) As Boolean
      Return ContainsKey(entityName)
    End Function

    Public Function Entity(entityName As String) As EntityExclusion
      Return Me(entityName)
    End Function
  End Class

End Namespace
