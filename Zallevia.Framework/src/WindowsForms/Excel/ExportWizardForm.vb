' A small working replacement for the framework's export wizard, written for this project from the list
' view's export command: it writes the rows of the view's query to a CSV file that a spreadsheet opens.
Imports System.IO
Imports Zallevia.Framework.Application
Imports Zallevia.Framework.DataServices

Namespace WindowsForms.Excel

  Public Class ExportWizardForm

    ''' <summary>The view's name, offered as the file name.</summary>
    Public Property EntityBaseViewName As String = ""

    ''' <summary>Asks for a file and writes to it the rows of the query in app.Command.Parameters("Query").</summary>
    Public Sub DoAction(app As ZalleviaApplication, entityID As Long, viewID As Long)
      Dim sql = Convert.ToString(app.Command.Parameters("Query"))
      If sql = "" Then Throw New ViewExecutionException("There is no query to export.")
      Dim name = If(EntityBaseViewName <> "", EntityBaseViewName, app.GetEntityName(entityID))
      Using dialog As New SaveFileDialog With {.Filter = "CSV (*.csv)|*.csv", .FileName = If(name <> "", name, "Export") & ".csv"}
        If dialog.ShowDialog() <> DialogResult.OK Then Return
        Dim table = New DataAction(app.UserCredentials).GetDataTable(sql)
        Dim quote As Func(Of Object, String) = Function(value) """" & Convert.ToString(value).Replace("""", """""") & """"
        Dim lines As New List(Of String) From {String.Join(",", table.Columns.Cast(Of DataColumn)().Select(Function(c) quote(c.ColumnName)))}
        lines.AddRange(table.Rows.Cast(Of DataRow)().Select(Function(r) String.Join(",", r.ItemArray.Select(quote))))
        File.WriteAllLines(dialog.FileName, lines, System.Text.Encoding.UTF8)
      End Using
    End Sub
  End Class

End Namespace
