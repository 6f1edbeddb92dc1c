' A small working replacement for the framework's web view plug-in base, written for this project from WebEntityListView's calls.
Imports System.Text.RegularExpressions
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Zallevia.Framework.Application
Imports Zallevia.Framework.DataServices
Imports DSLCacheSetting = Zallevia.Framework.DataServices.IZalleviaDataAction.DSLCacheSetting

Namespace Web.Controls

  ''' <summary>
  ''' A list of records in a page: a saved view (ViewID) or an SQL statement (ViewID -1), under a toolbar and
  ''' over a status bar. What names the list is kept in the view state, so that a postback can make the child
  ''' controls again before the page's Load.
  ''' </summary>
  Public MustInherit Class WebViewPlugInBase
    Inherits WebControl
    Implements ICallbackEventHandler, INamingContainer

    Private Shared ReadOnly TrailingOrderBy As New Regex("\sORDER\s+BY\s(?:(?!\)).)*$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
    Private _toolbar As WebViewToolbar
    Private _viewContainer, _statusBar As Panel
    Private _errorLabel As Label
    Private _sql As String

    Public Sub New()
      MyBase.New(HtmlTextWriterTag.Div)
    End Sub

    Public MustOverride Sub ExecuteView(viewID As Long, forceRefresh As Boolean, filterSQL As String)
    Public MustOverride Sub ExecuteViewSQL(entityID As Long, sql As String)
    Public MustOverride Sub ExecuteViewSQL(sql As String)
    Public MustOverride Function GetSelectedIDs(elementType As Type) As ArrayList
    Protected MustOverride Sub InternalPrintView()

    ''' <summary>The saved view shown, or -1 for an SQL statement.</summary>
    Public Property ViewID As Long
      Get
        Return If(ViewState("ViewID"), -1L)
      End Get
      Set(value As Long)
        If value <> ViewID Then
          ViewState.Remove("ViewSQL")
          _sql = Nothing
        End If
        ViewState("ViewID") = value
      End Set
    End Property

    ''' <summary>
    ''' The SQL shown: the one set, else the view's, ordered by the view's sorts. An SQL statement is kept for the
    ''' postbacks; an SQL set for a saved view (its prompts answered) only for this request.
    ''' </summary>
    Public Property ViewSQL As String
      Get
        Dim sql = If(_sql, CStr(ViewState("ViewSQL")))
        If sql IsNot Nothing OrElse ViewInfo Is Nothing Then Return If(sql, "")
        Dim sorts = Application.Query("SELECT FieldName, SortOrder FROM vwViewSorts WHERE ViewID = @ID ORDER BY Sequence",
                                      {Application.Parameter("@ID", ViewID)}).Rows.Cast(Of DataRow)().ToList()
        If sorts.Count = 0 Then Return ViewInfo.ViewSQL
        Return TrailingOrderBy.Replace(ViewInfo.ViewSQL, "") & " ORDER BY " &
          String.Join(", ", sorts.Select(Function(r) "[" & CStr(r("FieldName")).Trim() & "]" & If(Val(r("SortOrder")) = 0, "", " DESC")))
      End Get
      Set(value As String)
        _sql = value
        If ViewID <= 0 Then ViewState("ViewSQL") = value
      End Set
    End Property

    Public Property FilterSQL As String
      Get
        Return CStr(ViewState("FilterSQL"))
      End Get
      Set(value As String)
        ViewState("FilterSQL") = value
      End Set
    End Property

    ''' <summary>The entity listed: the one set, else the view's.</summary>
    Public Property EntityID As Long
      Get
        If ViewState("EntityID") IsNot Nothing Then Return CLng(ViewState("EntityID"))
        Return If(ViewInfo Is Nothing, -1, ViewInfo.EntityID)
      End Get
      Set(value As Long)
        ViewState("EntityID") = value
      End Set
    End Property

    Public ReadOnly Property EntityName As String
      Get
        Return If(EntityID > 0, Application.GetEntityName(EntityID), "")
      End Get
    End Property

    Public ReadOnly Property ViewInfo As ViewInfo
      Get
        Return If(ViewID <= 0, Nothing, Application.View(ViewID))
      End Get
    End Property

    ''' <summary>True when the SQL asks the user for values (a PROMPT tag).</summary>
    Public ReadOnly Property IsPromptedView As Boolean
      Get
        Return ViewSQL.IndexOf("<PROMPT", StringComparison.OrdinalIgnoreCase) >= 0
      End Get
    End Property

    ''' <summary>The signed-in user's application, made once per request so that it reads the metadata as it is now.</summary>
    Public ReadOnly Property Application As ZalleviaApplication
      Get
        Dim app = TryCast(Context.Items(GetType(ZalleviaApplication)), ZalleviaApplication)
        If app Is Nothing Then
          app = New ZalleviaApplication(CType(Context.ApplicationInstance, Global.WebGlobal).Credentials)
          Context.Items(GetType(ZalleviaApplication)) = app
        End If
        Return app
      End Get
    End Property

    Public ReadOnly Property DataAction As IZalleviaDataAction
      Get
        Return New FreshData(New DataServices.DataAction(Application.UserCredentials))
      End Get
    End Property

    Public ReadOnly Property Toolbar As WebViewToolbar
      Get
        Return _toolbar
      End Get
    End Property

    Public ReadOnly Property ViewContainer As Panel
      Get
        Return _viewContainer
      End Get
    End Property

    Public ReadOnly Property StatusBar As Panel
      Get
        Return _statusBar
      End Get
    End Property

    Public ReadOnly Property ErrorLabel As Label
      Get
        Return _errorLabel
      End Get
    End Property

    Protected Overrides Sub CreateChildControls()
      Controls.Clear()
      _toolbar = New WebViewToolbar With {.ID = "Toolbar"}
      _errorLabel = New Label With {.ID = "Error", .Visible = False, .ForeColor = Color.DarkRed}
      _viewContainer = New Panel With {.ID = "View"}
      _statusBar = New Panel With {.ID = "Status"}
      For Each part As Control In {_toolbar, _errorLabel, _viewContainer, _statusBar}
        Controls.Add(part)
      Next
    End Sub

    ''' <summary>The toolbar tells the client script which entity it lists.</summary>
    Protected Overrides Sub OnPreRender(e As EventArgs)
      MyBase.OnPreRender(e)
      If _toolbar IsNot Nothing Then _toolbar.InnerToolbarAttributes("entityName") = EntityName
    End Sub

    Public Overridable Sub OnRaiseCallbackEvent(eventArgument As String)
    End Sub

    Protected Overridable Function OnGetCallbackResult() As String
      Return ""
    End Function

    Private Sub RaiseCallbackEvent(eventArgument As String) Implements ICallbackEventHandler.RaiseCallbackEvent
      OnRaiseCallbackEvent(eventArgument)
    End Sub

    Private Function GetCallbackResult() As String Implements ICallbackEventHandler.GetCallbackResult
      Return OnGetCallbackResult()
    End Function

    ''' <summary>Reads past the process-wide cache, so that a page shows what the database holds now.</summary>
    Private Class FreshData
      Implements IZalleviaDataAction
      Private ReadOnly _data As DataServices.DataAction

      Public Sub New(data As DataServices.DataAction)
        _data = data
      End Sub

      Public Function GetDataTable(sql As String, cacheSetting As DSLCacheSetting) As DataTable Implements IZalleviaDataAction.GetDataTable
        Return _data.GetDataTable(sql, 0, DSLCacheSetting.BypassCache)
      End Function

      Public Function GetDataTable(sql As String, timeout As Integer, cacheSetting As DSLCacheSetting) As DataTable Implements IZalleviaDataAction.GetDataTable
        Return _data.GetDataTable(sql, timeout, DSLCacheSetting.BypassCache)
      End Function

      Public Function ExecuteScalar(sql As String, timeout As Integer, cacheSetting As DSLCacheSetting) As Object Implements IZalleviaDataAction.ExecuteScalar
        Return _data.ExecuteScalar(sql, timeout, DSLCacheSetting.BypassCache)
      End Function
    End Class
  End Class

End Namespace
