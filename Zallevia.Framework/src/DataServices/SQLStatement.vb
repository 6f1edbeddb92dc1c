Imports System.Text.RegularExpressions

Namespace DataServices

  ''' <summary>A SELECT statement that a filter can be added to, and that can be read a page at a time or counted.</summary>
  Public Class SQLStatement
    Private Shared ReadOnly OrderBy As New Regex("\sORDER\s+BY\s(?<order>(?:(?!\)).)*)$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
    Private Shared ReadOnly TailClause As New Regex("\s(GROUP\s+BY|HAVING|ORDER\s+BY)\s", RegexOptions.IgnoreCase)
    Private Shared ReadOnly WhereClause As New Regex("\sWHERE\s", RegexOptions.IgnoreCase)
    Private _order As String = ""

    Public Property SQL As String

    Public Sub New(sql As String, data As IZalleviaDataAction)
      Me.SQL = sql.Trim()
    End Sub

    ''' <summary>Adds the filter to the statement's WHERE clause, before its GROUP BY, HAVING or ORDER BY.</summary>
    Public Sub AppendFilterSQL(filter As String)
      If filter Is Nothing OrElse filter.Trim() = "" Then Return
      Dim tail = TailClause.Match(SQL)
      Dim head = If(tail.Success, SQL.Substring(0, tail.Index), SQL)
      Dim rest = If(tail.Success, SQL.Substring(tail.Index), "")
      SQL = head & If(WhereClause.IsMatch(head), " AND (" & filter & ")", " WHERE " & filter) & rest
    End Sub

    ''' <summary>The statement without its ORDER BY, which is kept for the row numbers.</summary>
    Private Function Unordered() As String
      Dim found = OrderBy.Match(SQL)
      _order = If(found.Success, found.Groups("order").Value.Trim(), "")
      Return If(found.Success, SQL.Substring(0, found.Index), SQL)
    End Function

    ''' <summary>The rows of one page (numbered from 1), with their row number in __RowNumber.</summary>
    Public Function GetPageSQL(pageIndex As Integer, pageSize As Integer) As String
      Dim inner = Unordered()
      Dim order = If(_order = "", "(SELECT NULL)", Regex.Replace(_order, "\b\w+\.(?=\w)", ""))
      Return "SELECT * FROM (SELECT ROW_NUMBER() OVER (ORDER BY " & order & ") AS __RowNumber, q.* FROM (" & inner & ") q) p" &
             " WHERE __RowNumber BETWEEN " & ((pageIndex - 1) * pageSize + 1) & " AND " & (pageIndex * pageSize) & " ORDER BY __RowNumber"
    End Function

    Public ReadOnly Property GetRowCountSQL As String
      Get
        Return "SELECT COUNT(*) FROM (" & Unordered() & ") q"
      End Get
    End Property
  End Class

End Namespace
