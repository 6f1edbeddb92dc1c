' A small working replacement for the framework's record merge dialog, written for this project from the
' list view's "merge records" command. References are the fields that EntityLinks (db/30_records.sql) names
' as holding the merged entity's IDs.
Imports Zallevia.Framework.Application
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.ExceptionManagement

Namespace WindowsControls

  ''' <summary>
  ''' Merges records of one entity: the user keeps one, every reference to the others is pointed at it,
  ''' and the others are deleted.
  ''' </summary>
  Public Class MergingGUI
    Inherits Form

    Private _app As ZalleviaApplication
    Private _entityName As String
    ''' <summary>
    ''' Items are KeyValuePair values of ID and "ID  Name"; DisplayMember shows the text, and Merge
    ''' reads the Key.
    ''' </summary>
    Private ReadOnly _records As New ListBox With {.Dock = DockStyle.Fill, .DisplayMember = "Value"}

    Public Sub New()
      Text = "Merge records"
      Size = New Size(400, 320)
      StartPosition = FormStartPosition.CenterParent
      Dim prompt As New Label With {.Dock = DockStyle.Top, .Height = 36,
        .Text = "Choose the record to keep. References to the other records are moved to it, then the other records are deleted."}
      Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 32, .FlowDirection = FlowDirection.RightToLeft}
      Dim cancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel}
      Dim merge As New Button With {.Text = "Merge"}
      buttons.Controls.AddRange(New Control() {cancel, merge})
      ' The Fill list is added first, so the label docks to the top and the buttons to the bottom
      ' before the list takes the remaining space.
      Controls.AddRange(New Control() {_records, prompt, buttons})
      ' Escape clicks Cancel, whose DialogResult closes the form when it is shown as a dialog.
      CancelButton = cancel
      AddHandler merge.Click, Sub() Me.Merge()
    End Sub

    ''' <summary>ids holds the record IDs, separated by commas.</summary>
    Public Sub Initialize(credentials As UserCredentials, ids As String, entityName As String)
      _app = New ZalleviaApplication(credentials)
      _entityName = entityName
      _records.Items.Clear()
      ' Blank entries are dropped and repeated IDs are kept once; for example, "5,7,,5" gives 5
      ' and 7. An entry that is not a number makes CLng throw.
      Dim idList = If(ids, "").Split(","c).Where(Function(s) s.Trim() <> "").Select(Function(s) CLng(s)).Distinct().ToList()
      ' With no IDs the list stays empty, and Merge returns at its selection check.
      If idList.Count = 0 Then Return
      For Each row As DataRow In ToolRecords.ListRecords(_app, entityName, Nothing, idList).Rows
        _records.Items.Add(New KeyValuePair(Of Long, String)(CLng(row("ID")), row("ID").ToString() & "  " & Convert.ToString(row("Name"))))
      Next
      ' The first record starts selected, so Merge keeps it unless the user picks another.
      If _records.Items.Count > 0 Then _records.SelectedIndex = 0
    End Sub

    Public Overloads Sub Show(modal As Boolean, owner As Form)
      ' True blocks the caller until the dialog closes; False shows it modelessly with the owner.
      If modal Then ShowDialog(owner) Else Show(owner)
    End Sub

    Private Sub Merge()
      If _records.SelectedItem Is Nothing Then Return
      Dim keep = DirectCast(_records.SelectedItem, KeyValuePair(Of Long, String)).Key
      ' Every listed record other than the one kept will be merged away.
      Dim others = _records.Items.Cast(Of KeyValuePair(Of Long, String))().Select(Function(r) r.Key).Where(Function(id) id <> keep).ToList()
      ' Nothing is done when only one record is listed or when the user does not answer Yes.
      If others.Count = 0 OrElse MsgBox("Merge " & others.Count & " record(s) into record " & keep & "?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, Text) <> MsgBoxResult.Yes Then Return
      Try
        Dim info = _app.Entity(_entityName)
        Dim data As New DataAction(_app.UserCredentials)
        ' Each EntityLinks row whose parent is this entity gives a child entity and the field in
        ' it that holds this entity's IDs.
        Dim references = _app.Query("SELECT ChildEntity, LinkField FROM EntityLinks WHERE ParentEntity = @Entity", {_app.Parameter("@Entity", info.Name)}).Rows.Cast(Of DataRow)().
          Select(Function(r) New With {.Entity = _app.Entity(CStr(r("ChildEntity"))), .Field = CStr(r("LinkField"))}).ToList()
        ' For each removed record, the references in every linked table are pointed at the kept ID
        ' first, and only then is the row deleted.
        For Each old In others
          For Each reference In references
            data.ExecuteNonQueryParametrized("UPDATE " & reference.Entity.BaseDatabase & ".." & reference.Entity.BaseTable & " SET [" & reference.Field & "] = @Keep WHERE [" & reference.Field & "] = @Old",
              CommandType.Text, {_app.Parameter("@Keep", keep), _app.Parameter("@Old", old)})
          Next
          data.ExecuteNonQueryParametrized("DELETE FROM " & info.BaseDatabase & ".." & info.BaseTable & " WHERE [ID] = @Old",
            CommandType.Text, {_app.Parameter("@Old", old)})
        Next
        ' Setting OK lets the caller tell a finished merge from a cancel.
        DialogResult = DialogResult.OK
        Close()
      Catch ex As Exception
        ' The exception is published and shown, and the dialog stays open without setting
        ' DialogResult.
        ExceptionManager.Publish(ex)
        MsgBox(ex.Message, MsgBoxStyle.Exclamation, Text)
      End Try
    End Sub
  End Class

End Namespace
