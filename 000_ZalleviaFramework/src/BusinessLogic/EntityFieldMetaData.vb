Namespace BusinessLogic

  ''' <summary>One field of an entity, as the EntityFields table describes it.</summary>
  Public Class EntityFieldMetaData
    Public ReadOnly Property ID As Long
    Public ReadOnly Property Name As String
    Public ReadOnly Property DisplayName As String
    Public ReadOnly Property SQLDataType As String
    Public ReadOnly Property IsRequired As Boolean
    Public ReadOnly Property InTable As Boolean

    Friend Sub New(row As DataRow)
      ID = CLng(row("ID"))
      Name = CStr(row("Name"))
      DisplayName = If(IsDBNull(row("DisplayName")), Name, CStr(row("DisplayName")))
      SQLDataType = CStr(row("SQLDataType")).Trim().ToLowerInvariant()
      IsRequired = CBool(row("IsRequired"))
      InTable = CBool(row("InTable"))
    End Sub
  End Class

End Namespace
