Imports Zallevia.Framework.Application

Namespace WindowsControls

  ''' <summary>Lets the user pick one of the records selected in a view, before a wizard runs on it.</summary>
  Public Class SelectRecordPage
    Inherits Form

    Private ReadOnly _records As New ListBox With {.Dock = DockStyle.Fill}
    ''' <summary>
    ''' A bold copy of the default font, so the title stands out from the list.
    ''' </summary>
    Private ReadOnly _title As New Label With {.Dock = DockStyle.Top, .Height = 24, .Font = New Font(SystemFonts.DefaultFont, FontStyle.Bold)}

    Public Property IsOk As Boolean
    ''' <summary>
    ''' Set only by Accept; until then IsOk is False and the ID is -1.
    ''' </summary>
    Public Property SelectedRecordID As Long = -1

    Public Sub New()
      Size = New Size(360, 300)
      StartPosition = FormStartPosition.CenterParent
      Dim ok As New Button With {.Text = "OK", .Dock = DockStyle.Bottom}
      ' The Fill list is added first so the button and the title dock before it.
      Controls.AddRange(New Control() {_records, ok, _title})
      AddHandler ok.Click, Sub() Accept()
      AddHandler _records.DoubleClick, Sub() Accept()
    End Sub

    ''' <summary>
    ''' Sets both the heading label and the window caption.
    ''' </summary>
    Public Property WizardTitle As String
      Get
        Return _title.Text
      End Get
      Set(value As String)
        _title.Text = value
        Text = value
      End Set
    End Property

    ''' <summary>
    ''' Each item shows the ID followed by the value of the entity's first field in that record,
    ''' with DBNull shown as empty; for example, ID 12 gives "12 Smith". A Nothing array leaves the
    ''' list empty.
    ''' </summary>
    Public Sub Config(app As ZalleviaApplication, entityName As String, selectedIDs As Object())
      _records.Items.Clear()
      If selectedIDs Is Nothing Then Return
      Dim info = app.Entity(entityName)
      For Each id In selectedIDs
        Dim record = app.GetEntityObject(entityName, CLng(id))
        Dim name = If(info.Fields.Count > 0, record.GetValue(info.Fields(0).Name), Nothing)
        _records.Items.Add(New KeyValuePair(Of Long, String)(CLng(id), CLng(id) & " " & CStr(If(IsDBNull(name), "", name))))
      Next
      ' Shows each item's text while Accept reads its Key.
      _records.DisplayMember = "Value"
      If _records.Items.Count > 0 Then _records.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' OK and a double-click both come here; with nothing selected, nothing is set and the form
    ''' stays open.
    ''' </summary>
    Private Sub Accept()
      If _records.SelectedItem Is Nothing Then Return
      SelectedRecordID = DirectCast(_records.SelectedItem, KeyValuePair(Of Long, String)).Key
      IsOk = True
      DialogResult = DialogResult.OK
      Close()
    End Sub
  End Class

End Namespace
