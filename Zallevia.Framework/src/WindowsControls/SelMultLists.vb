' A small working replacement for the framework's list chooser, written for this project from the list
' view's "add to list" command. Lists of records are kept in the Lists table (db/40_tools.sql).
Imports Zallevia.Framework.Application
Imports Zallevia.Framework.DataServices

Namespace WindowsControls

  ''' <summary>Lets the user tick one or more lists of an entity's records, or name a new one.</summary>
  Public Class SelMultLists
    Inherits Form

    Private ReadOnly _credentials As UserCredentials
    Private ReadOnly _lists As New CheckedListBox With {.Dock = DockStyle.Fill, .CheckOnClick = True, .DisplayMember = "Value"}
    Private ReadOnly _newList As New TextBox With {.Dock = DockStyle.Bottom}

    ''' <summary>The IDs of the chosen lists.</summary>
    Public ReadOnly Property SelectedList As New List(Of Long)

    Public Sub New(credentials As UserCredentials)
      _credentials = credentials
      Text = "Lists"
      Size = New Size(320, 360)
      StartPosition = FormStartPosition.CenterParent
      Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 32, .FlowDirection = FlowDirection.RightToLeft}
      Dim cancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel}
      Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK}
      buttons.Controls.AddRange(New Control() {cancel, ok})
      Controls.AddRange(New Control() {_lists, New Label With {.Dock = DockStyle.Bottom, .Height = 18, .Text = "New list:"}, _newList, buttons})
      AcceptButton = ok
      CancelButton = cancel
    End Sub

    ''' <summary>
    ''' Shows the entity's lists; True when the user confirmed with at least one list ticked or named.
    ''' The arguments after the owner are accepted as the callers pass them and not used here.
    ''' </summary>
    Public Function SelectMultipleLists(entityName As String, owner As IWin32Window, filter As String, listID As Long, userID As Long,
                                        allowNew As Boolean, allowMultiple As Boolean, showAll As Boolean) As Boolean
      Dim app As New ZalleviaApplication(_credentials)
      Dim entityID = app.Entity(entityName).ID
      _lists.Items.Clear()
      For Each row As DataRow In app.Query("SELECT ID, Name FROM Lists WHERE EntityID = @Entity ORDER BY Name, ID", {app.Parameter("@Entity", entityID)}).Rows
        _lists.Items.Add(New KeyValuePair(Of Long, String)(CLng(row("ID")), CStr(row("Name"))))
      Next
      SelectedList.Clear()
      If ShowDialog(owner) <> DialogResult.OK Then Return False
      SelectedList.AddRange(_lists.CheckedItems.Cast(Of KeyValuePair(Of Long, String)).Select(Function(item) item.Key))
      If _newList.Text.Trim() <> "" Then
        SelectedList.Add(CLng(app.Query("INSERT INTO Lists (EntityID, Name, UserID) VALUES (@Entity, @Name, @User); SELECT @@IDENTITY",
          {app.Parameter("@Entity", entityID), app.Parameter("@Name", _newList.Text.Trim()), app.Parameter("@User", _credentials.ZalleviaUserID)}).Rows(0)(0)))
      End If
      Return SelectedList.Count > 0
    End Function
  End Class

End Namespace
