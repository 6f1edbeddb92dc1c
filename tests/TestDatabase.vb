Imports System.Configuration
Imports System.Data.Common

''' <summary>The database that the settings name, as the code writes it in db..name.</summary>
Public Module TestDatabase
  Public ReadOnly Name As String = CStr(New DbConnectionStringBuilder With {
    .ConnectionString = ConfigurationManager.ConnectionStrings("Zallevia").ConnectionString}("Database"))
End Module
