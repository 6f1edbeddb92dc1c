Imports Xunit
Imports Zallevia.Framework.Application
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.GenericWizard
Imports Zallevia.Framework.GenericWizard.WindowsControls
Imports Zallevia.Framework.WindowsControls

''' <summary>Wizard 1100 (modeless, two pages) creates a WizardFormRecords record whose Name is required.</summary>
Public Class WizardFormTests
  Private ReadOnly _app As New ZalleviaApplication(New UserCredentials With {.ZalleviaUserID = 7, .CultureID = -1})
  Private ReadOnly _data As New DataAction(_app.UserCredentials)

  Public Sub New()
    ' Clears wizard 1100, its pages and template fields, then recreates them. The table, entity
    ' and entity fields use IF NOT EXISTS or INSERT IGNORE, so rows from an earlier run stay
    ' without key errors.
    _data.ExecuteNonQuery(String.Format("DELETE FROM {0}..Wizards WHERE ID = 1100; DELETE FROM {0}..WizardPages WHERE WizardID = 1100;
      DELETE FROM {0}..FormTemplateFields WHERE FormTemplateID IN (1100, 1101);
      CREATE TABLE IF NOT EXISTS {0}..WizardFormRecords (ID BIGINT AUTO_INCREMENT PRIMARY KEY, Name VARCHAR(100), Note VARCHAR(100));
      INSERT IGNORE INTO {0}..Entities (Name, BaseTable) VALUES ('WizardFormRecords', 'WizardFormRecords');
      INSERT IGNORE INTO {0}..EntityFields (EntityID, Name, IsRequired) SELECT ID, 'Name', 1 FROM {0}..Entities WHERE Name = 'WizardFormRecords';
      INSERT IGNORE INTO {0}..EntityFields (EntityID, Name, IsRequired) SELECT ID, 'Note', 0 FROM {0}..Entities WHERE Name = 'WizardFormRecords';
      INSERT INTO {0}..FormTemplateFields (FormTemplateID, FieldName, Sequence) VALUES (1100, 'Name', 1), (1101, 'Note', 1);
      INSERT INTO {0}..Wizards (ID, Name, TargetEntity, FinishMode, ShowStepList, IsModal) VALUES (1100, 'Form Wizard', 'WizardFormRecords', 'SaveEntity', 1, 0);
      INSERT INTO {0}..WizardPages (ID, WizardID, Sequence, Code, Name, FormTemplateID) VALUES
        (1101, 1100, 1, 'NAME', 'Name', 1100), (1102, 1100, 2, 'NOTE', 'Note', 1101);", TestDatabase.Name))
    ' Refresh so that the shared cache sees the rows just written.
    WizardMetadataCache.Instance(_app).Refresh()
  End Sub

  Private Function Start() As GenericWizardForm
    ' The wizard is modeless, so DoAction returns with the form still open; the newest
    ' GenericWizardForm is that form.
    Call New GenericWizardGUI With {.WizardId = 1100}.DoAction(_app, -1, -1, Nothing)
    Return Application.OpenForms.OfType(Of GenericWizardForm)().Last()
  End Function

  Private Shared Sub Fill(form As Form, field As String, value As String)
    ' Sets the first text box bound to the field; First throws when there is none.
    ListViewHost.Find(Of ZalleviaTextBox)(form).First(Function(b) b.DataField = field).Value = value
  End Sub

  <Fact>
  Public Sub GenericWizardGuiRunsTheWizardToItsFinish()
    ' A GUID in the name lets the final query find only this run's record.
    Dim name = "Form wizard " & Guid.NewGuid().ToString("N")
    Dim form = Start()
    Fill(form, "Name", name)
    ListViewHost.Press(form, "Next >")
    ' CurrentStep counts from 0, so 1 is the second page.
    Assert.Equal(1, ListViewHost.Find(Of WizardControl)(form).Single().CurrentStep)
    ListViewHost.Press(form, "< Back")
    Assert.Equal(0, ListViewHost.Find(Of WizardControl)(form).Single().CurrentStep)
    ListViewHost.Press(form, "Next >")
    Fill(form, "Note", "from the second page")
    ListViewHost.Press(form, "Finish")
    ' Finish saves the record and closes the form.
    Assert.True(form.IsDisposed)
    Assert.Equal("from the second page", _data.ExecuteScalar(String.Format("SELECT Note FROM {0}..WizardFormRecords WHERE Name = '{1}'", TestDatabase.Name, name)))
  End Sub

  <Fact>
  Public Sub AnEmptyRequiredFieldStopsNext()
    Dim form = Start()
    Dim shown As String = Nothing
    ' The message box that Next shows blocks inside Press. The timer keeps ticking while it is
    ' open, records its title and closes it, so Press can return.
    Dim closer As New Timer With {.Interval = 200}
    AddHandler closer.Tick, Sub()
                              ' The box is the last open form that isn't the wizard; until it
                              ' appears, the tick does nothing.
                              Dim box = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) Not TypeOf f Is GenericWizardForm)
                              If box Is Nothing Then Return
                              shown = box.Text
                              box.Close()
                            End Sub
    closer.Start()
    ListViewHost.Press(form, "Next >")
    closer.Stop()
    Assert.Equal(0, ListViewHost.Find(Of WizardControl)(form).Single().CurrentStep)
    Assert.Contains("Generic Wizard", shown)
    ' The wizard is still open after the failed Next, so the test disposes it.
    form.Dispose()
  End Sub
End Class
