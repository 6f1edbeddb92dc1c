Imports Zallevia.Framework.Application
Imports Zallevia.Framework.BusinessLogic.GenericEntity
Imports Zallevia.Framework.ObjectRepository

Namespace WindowsControls

  ''' <summary>A record in its entity's form template, with Save and Close.</summary>
  Public Class EntityRecordForm
    Inherits Form

    ''' <summary>
    ''' The record this form edits: the constructor binds the layout to it, and SaveRecord writes
    ''' the layout's values into it before saving.
    ''' </summary>
    Private ReadOnly _record As ZalleviaGenericEntityBase
    Private ReadOnly _layout As FormTemplateLayout

    Public Sub New(app As ZalleviaApplication, record As ZalleviaGenericEntityBase)
      _record = record
      ' The title is the entity's display name, with the record ID appended only when it is above
      ' zero; for example, ID 42 gives the name followed by " 42", while ID 0 gives the name
      ' alone.
      Text = app.Entity(record.EntityName).DisplayName & If(record.RecordID > 0, " " & record.RecordID, "")
      Size = New Size(480, 360)
      Dim templateID = New ZalleviaFormTemplateHost().GetEntityFormTemplateID(record.EntityName)
      ' When the entity has no form template, GetEntityFormTemplateID gives -1, the field query
      ' returns no rows, and FieldNames comes back empty.
      _layout = FormTemplateLayoutGlobals.GetLayoutControl(New DataServices.DataAction(app.UserCredentials), templateID, New ZalleviaObjectRepository(app.UserCredentials))
      ' With no template fields, every field of the record is shown, in the order the record lists
      ' them.
      If _layout.FieldNames.Count = 0 Then _layout.FieldNames.AddRange(record.Fields.Select(Function(f) f.Name))
      _layout.Dock = DockStyle.Fill
      Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 34, .FlowDirection = FlowDirection.RightToLeft}
      Dim close As New Button With {.Text = "Close"}
      Dim save As New Button With {.Text = "Save", .Name = "btnSave"}
      buttons.Controls.AddRange(New Control() {close, save})
      ' The Fill layout is added before the bottom bar because docking runs from the last control
      ' added, so the bar takes its strip first and the layout fills the rest.
      Controls.AddRange(New Control() {_layout, buttons})
      AddHandler save.Click, Sub() SaveRecord()
      AddHandler close.Click, Sub() Me.Close()
      ' This must follow the FieldNames fallback, because configuring builds one box per name;
      ' Show then calls Refresh, which loads the record's values into those boxes.
      _layout.FormComponentConfig(New ZalleviaFormTemplateContext(record))
      _layout.Show()
    End Sub

    ''' <summary>
    ''' Returns True and sets DialogResult to OK when the save succeeds, which closes the form when
    ''' it is shown as a dialog; on failure it shows LastError and leaves the form open.
    ''' </summary>
    Public Function SaveRecord() As Boolean
      _layout.TransferDataToObject(False)
      If _record.Save(True) Then
        DialogResult = DialogResult.OK
        Return True
      End If
      MsgBox(_record.LastError, MsgBoxStyle.Exclamation, Text)
      Return False
    End Function
  End Class

End Namespace
