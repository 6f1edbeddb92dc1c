' Record services of the framework's application object (delete, dependencies, names, attributes, record dialogs, find, history): a small working replacement written for this project.
Imports Zallevia.Framework.BusinessLogic.GenericEntity
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.ExceptionManagement
Imports Zallevia.Framework.WindowsControls

Namespace Application

  Partial Public Class ZalleviaApplication
    Public ReadOnly Property Command As New ZalleviaCommand

    ''' <summary>The entity's table as db..table.</summary>
    Friend Function TableOf(entityName As String) As String
      Dim info = Entity(entityName)
      If info Is Nothing Then Throw New ArgumentException("Unknown entity " & entityName, NameOf(entityName))
      Return info.BaseDatabase & ".." & info.BaseTable
    End Function

    ''' <summary>The entity's links to the entities that hold its ID (EntityLinks).</summary>
    Friend Function EntityLinks(entityName As String) As DataRow()
      Return Query("SELECT * FROM EntityLinks WHERE ParentEntity = @Name ORDER BY ID", {Parameter("@Name", entityName)}).Select()
    End Function

    ''' <summary>The records of other entities whose link field holds this record's ID (sub-types excepted).</summary>
    Public Function GetEntityDependencies(entityName As String, id As Long) As EntityDependenciesBase
      Dim dependencies As New EntityDependenciesBase
      For Each link In EntityLinks(entityName).Where(Function(r) IsDBNull(r("SubTypeName")))
        Dim child = Entity(CStr(link("ChildEntity")))
        Dim rows = Query("SELECT * FROM " & TableOf(child.Name) & " WHERE [" & CStr(link("LinkField")) & "] = @ID ORDER BY [ID]", {Parameter("@ID", id)})
        For Each row As DataRow In rows.Rows
          dependencies.Add(New EntityDependency With {.EntityName = child.Name, .RecordID = CLng(row("ID")),
            .RecordName = If(rows.Columns.Contains(child.NameField), Convert.ToString(row(child.NameField)), "")})
        Next
      Next
      Return dependencies
    End Function

    ''' <summary>Deletes the record with its sub-type records; False with the reason when records depend on it or it fails.</summary>
    Public Function DeleteEntityRecord(entityName As String, id As Long, ByRef message As String) As Boolean
      Try
        Dim dependencies = GetEntityDependencies(entityName, id)
        If dependencies.Count > 0 Then
          message = "The record is referenced by " & dependencies.Count & " other record(s)."
          Return False
        End If
        Dim data As New DataAction(UserCredentials)
        For Each link In EntityLinks(entityName).Where(Function(r) Not IsDBNull(r("SubTypeName")))
          data.ExecuteNonQueryParametrized("DELETE FROM " & TableOf(CStr(link("ChildEntity"))) & " WHERE [" & CStr(link("LinkField")) & "] = @ID",
                                           CommandType.Text, {Parameter("@ID", id)})
        Next
        If data.ExecuteNonQueryParametrized("DELETE FROM " & TableOf(entityName) & " WHERE [ID] = @ID", CommandType.Text, {Parameter("@ID", id)}) = 0 Then
          Throw New ZalleviaGenericEntityRecordNotFoundException(entityName, id)
        End If
        message = ""
        GlobalMessageCoordinator.SendMessage(entityName, entityName & ":" & id & ":DELETE")
        GlobalMessageCoordinator.SendMessage("ENTITY|" & UCase(entityName), "DELETE|" & id & "|")
        Return True
      Catch ex As Exception
        ExceptionManager.Publish(ex)
        message = ex.Message
        Return False
      End Try
    End Function

    ''' <summary>The ID of the first record whose name field holds the name; -1 when none does.</summary>
    Public Function GetEntityRecordIDFromRecordName(entityName As String, recordName As String) As Long
      Dim info = Entity(entityName)
      If info Is Nothing Then Return -1
      Dim rows = Query("SELECT [ID] FROM " & TableOf(entityName) & " WHERE [" & info.NameField & "] = @Name ORDER BY [ID]", {Parameter("@Name", recordName)}).Rows
      Return If(rows.Count = 0, -1, CLng(rows(0)(0)))
    End Function

    Public Function GetEntityRecordName(entityName As String, id As Long) As String
      Dim rows = Query("SELECT [" & Entity(entityName).NameField & "] FROM " & TableOf(entityName) & " WHERE [ID] = @ID", {Parameter("@ID", id)}).Rows
      Return If(rows.Count = 0, "", Convert.ToString(rows(0)(0)))
    End Function

    ''' <summary>The entity's attribute of that name (EntityAttributes); empty when it has none.</summary>
    Public Function GetEntityAttribute(entityName As String, attributeName As String) As String
      Dim rows = Query("SELECT Value FROM EntityAttributes WHERE Entity = @Entity AND Name = @Name",
                       {Parameter("@Entity", entityName), Parameter("@Name", attributeName)}).Rows
      Return If(rows.Count = 0, "", Convert.ToString(rows(0)(0)))
    End Function

    ''' <summary>Opens a new record of the entity in its form. The parameter string is not read: its format is hidden in the callers.</summary>
    Public Sub DisplayNewEntityRecord(entityName As String, parameters As String, useObjectViewer As Boolean, owner As Form, modal As Boolean)
      ShowRecordForm(New EntityRecordForm(Me, GetEntityObject(entityName, -1)), owner, modal)
    End Sub

    ''' <summary>Opens the record in its form (there is no other object viewer); the parameter string is not read.</summary>
    Public Sub DisplayEntityRecord(entityName As String, id As Long, parameters As String, useObjectViewer As Boolean, owner As Form, modal As Boolean)
      ShowRecordForm(New EntityRecordForm(Me, GetEntityObject(entityName, id)), owner, modal)
    End Sub

    Private Shared Sub ShowRecordForm(form As Form, owner As Form, modal As Boolean)
      If modal Then
        Using form
          form.ShowDialog(owner)
        End Using
      Else
        form.Show(owner)
      End If
    End Sub

    ''' <summary>Opens a sub-type record in its form, modal, under the caption; OK once the user saved it.</summary>
    Public Function DisplaySubTypeEntityRecordDialog(record As ZalleviaGenericEntityBase, caption As String, owner As Form) As DialogResult
      Using form As New EntityRecordForm(Me, record) With {.Text = caption}
        Return form.ShowDialog(owner)
      End Using
    End Function

    ''' <summary>Opens the view's record (entity Views) in its form, modal; record is set to it.</summary>
    Public Function DisplayViewRecordDialog(viewId As Long, ByRef record As ZalleviaGenericEntityBase, owner As Form) As DialogResult
      record = GetEntityObject("Views", viewId)
      Return DisplayEntityRecordDialog(record, False, owner)
    End Function

    ''' <summary>A search over the entity's stored fields; double-clicking a found record opens it.</summary>
    Public Sub DisplayFindItems(entityName As String, owner As Form)
      Dim info = Entity(entityName)
      Dim fields = info.Fields.Where(Function(f) f.InTable).Select(Function(f) "[" & f.Name & "]").ToList()
      Dim sql = "SELECT [ID], " & String.Join(", ", fields) & " FROM " & TableOf(entityName) & " WHERE " &
                String.Join(" OR ", fields.Select(Function(f) f & " LIKE @Text")) & " ORDER BY [ID]"
      Dim dialog As New RecordListDialog("Find " & info.DisplayName, Nothing,
        Function(text) Query(sql, {Parameter("@Text", "%" & text & "%")}), Sub(id) DisplayEntityRecord(entityName, id))
      dialog.Show(owner)
    End Sub

    ''' <summary>Lists the record's saves (RecordHistory): when, by whom, and whether it was added or updated.</summary>
    Public Sub ShowRecordHistory(entityName As String, id As Long, owner As Form)
      Dim rows = Query("SELECT SavedAt, UserName, Action FROM RecordHistory WHERE EntityName = @Entity AND RecordID = @ID ORDER BY SavedAt, ID",
                       {Parameter("@Entity", entityName), Parameter("@ID", id)})
      Using dialog As New RecordListDialog("History of " & entityName & " " & id, rows)
        dialog.ShowDialog(owner)
      End Using
    End Sub

    Public Sub ShowEntityDependencies(dependencies As EntityDependenciesBase, Optional owner As Form = Nothing)
      Using dialog As New RecordListDialog("Dependent records", dependencies)
        dialog.ShowDialog(owner)
      End Using
    End Sub
  End Class

End Namespace
