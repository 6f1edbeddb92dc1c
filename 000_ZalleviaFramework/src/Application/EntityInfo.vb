Imports Zallevia.Framework.BusinessLogic
Imports Zallevia.Framework.DataServices

Namespace Application

  ''' <summary>An entity's metadata, read from the Entities and EntityFields tables.</summary>
  Public Class EntityInfo
    Public ReadOnly Property Application As ZalleviaApplication
    Public ReadOnly Property ID As Long
    Public ReadOnly Property Name As String
    Public ReadOnly Property DisplayName As String
    Public ReadOnly Property BaseTable As String
    Public ReadOnly Property BaseDatabase As String
    Public ReadOnly Property Fields As New List(Of EntityFieldMetaData)

    Friend Sub New(app As ZalleviaApplication, row As DataRow, fieldRows As DataRowCollection)
      Application = app
      ID = CLng(row("ID"))
      Name = CStr(row("Name"))
      DisplayName = If(IsDBNull(row("DisplayName")), Name, CStr(row("DisplayName")))
      BaseTable = CStr(row("BaseTable"))
      BaseDatabase = If(IsDBNull(row("BaseDatabase")), DataAction.DefaultDatabase, CStr(row("BaseDatabase")))
      For Each fieldRow As DataRow In fieldRows
        Fields.Add(New EntityFieldMetaData(fieldRow))
      Next
    End Sub
  End Class

End Namespace
