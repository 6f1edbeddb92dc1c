' A small working replacement for the framework's Global.asax base, written for this project from WebEntityListView's calls.
Imports System.Configuration
Imports System.Web
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.Web.Controls

Namespace Global

  ''' <summary>The base of a site's Global.asax: signs each session in as the user that the settings name (UserID, SQLLogin, CultureID).</summary>
  Public Class WebGlobal
    Inherits HttpApplication

    ''' <summary>The entities whose records the site's users may not create or delete; none unless the site adds some.</summary>
    Public Shared ReadOnly Property Exclusions As New EntityExclusions

    Public ReadOnly Property Credentials As UserCredentials
      Get
        Dim user = TryCast(Session("ZalleviaUser"), UserCredentials)
        If user Is Nothing Then
          Dim settings = ConfigurationManager.AppSettings
          user = New UserCredentials With {.ZalleviaUserID = CLng(settings("UserID")), .SQLLogin = settings("SQLLogin"), .CultureID = CInt(settings("CultureID"))}
          Session("ZalleviaUser") = user
        End If
        Return user
      End Get
    End Property
  End Class

End Namespace
