' Part of the SQL Server stand-in: turns the SQL Server shapes that the project's code sends into
' MariaDB's, leaving string literals alone.
Imports System.Text
Imports System.Text.RegularExpressions

Public Module SqlDialect
  Private ReadOnly NamePart As New Regex("(?<=[\w\]])\.(?:dbo)?\.(?=[\w\[])|\[([^\]]*)\]", RegexOptions.IgnoreCase)
  Private ReadOnly ProcedureName As New Regex("^\s*[\w`]+(\.[\w`]+)?\s*$")

  ''' <summary>db..name and db.dbo.name become db.name, [name] becomes `name`, outside quotes.</summary>
  Public Function Rewrite(sql As String, kind As CommandType) As String
    If sql Is Nothing Then Return Nothing
    Dim result As New StringBuilder
    Dim start As Integer = 0
    Dim i As Integer = 0
    While i <= sql.Length
      If i = sql.Length OrElse sql(i) = "'"c Then
        result.Append(NamePart.Replace(sql.Substring(start, i - start), AddressOf Rename))
        If i = sql.Length Then Exit While
        Dim closing As Integer = i + 1
        While closing < sql.Length
          If sql(closing) = "'"c Then
            If closing + 1 < sql.Length AndAlso sql(closing + 1) = "'"c Then
              closing += 2
              Continue While
            End If
            Exit While
          End If
          closing += 1
        End While
        closing = Math.Min(closing, sql.Length - 1)
        result.Append(sql, i, closing - i + 1)
        i = closing + 1
        start = i
        Continue While
      End If
      i += 1
    End While
    Return result.ToString()
  End Function

  Private Function Rename(m As Match) As String
    Return If(m.Groups(1).Success, "`" & m.Groups(1).Value & "`", ".")
  End Function

  ''' <summary>True when a text command is only a procedure's name, as SQL Server runs it.</summary>
  Public Function IsProcedureName(sql As String) As Boolean
    Return ProcedureName.IsMatch(sql) AndAlso Not sql.Trim().StartsWith("select", StringComparison.OrdinalIgnoreCase)
  End Function
End Module
