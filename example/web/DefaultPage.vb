' The example site's page: the view that the query names (?view=ID, else the ViewID setting), or with ?sql the
' SQL statement that the settings hold (ViewSQL, listing entity SQLEntityID).
Imports System.Configuration
Imports Zallevia.Framework.Web.Common

Public Class DefaultPage
  Inherits Page

  Private Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
    Dim settings = ConfigurationManager.AppSettings, list = CType(FindControl("List"), WebEntityListView)
    If Request.QueryString("sql") IsNot Nothing Then
      list.ExecuteViewSQL(CLng(settings("SQLEntityID")), settings("ViewSQL"))
    Else
      list.ExecuteView(CLng(If(Request.QueryString("view"), settings("ViewID"))), False, Nothing)
    End If
  End Sub
End Class
