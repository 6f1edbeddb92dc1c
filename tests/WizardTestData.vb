Imports System.IO
Imports Zallevia.Framework.Application
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.GenericWizard

''' <summary>
''' Wizard 1000 (pages P1..P3, record entity WizardTestRecords; Next on P1 runs flow 1000, which jumps to
''' P3 and offers buttons Ok and No; No runs flow 1002; after Back on P2 flow 1000 runs), and wizard 1010
''' with repository objects and a custom processor. Flows: 1000 go to P3, 1001 finish with message "Done", 1002 cancel with "Cancelled".
''' </summary>
Public Module WizardTestData
  ''' <summary>
  ''' Every test in the module shares this application, which carries the credentials of user 7.
  ''' </summary>
  Public ReadOnly App As New ZalleviaApplication(New UserCredentials With {.ZalleviaUserID = 7})
  ''' <summary>
  ''' Built from the application's credentials; Load sends its entire setup batch through this data
  ''' action in a single call.
  ''' </summary>
  Public ReadOnly Data As New DataAction(App.UserCredentials)

  ''' <summary>Loads the data afresh and drops the cached wizards.</summary>
  Public Function Load() As WizardMetadataCache
    ' Receives a 2x2 PNG whose bytes become the @png parameter, so all three ObjectRepository rows
    ' (image, help file and processor) get the same non-empty content.
    Dim png As New MemoryStream
    ' The Using block disposes the bitmap once it is saved; the encoded bytes stay in the stream
    ' and are read later by png.ToArray().
    Using image As New Bitmap(2, 2)
      image.Save(png, Imaging.ImageFormat.Png)
    End Using
    ' Expands to two quoted SQL literals separated by a comma, filling both AssemblyName and
    ' ClassName. For example, the row (1000, 1000, {component}, '4') becomes five values, so every
    ' step in flows 1000 to 1002 names SetWizardResult.
    Dim component = $"'ZalleviaFrameworkGenericWizard', '{GetType(SetWizardResult).FullName}'"
    ' The batch first deletes IDs or WizardIDs 1000 to 1099 from each wizard and flow table, so a
    ' repeated Load does not collide with the plain INSERTs that follow. The test table and its
    ' entity rows are not deleted and use IF NOT EXISTS or IGNORE instead. Both the {0}
    ' placeholder and {Name} supply the database prefix. Step properties map WizardPageResult to
    ' the context property Result. Flow 1000 then sets ContinueToSpecifiedPage with GoToPageCode
    ' P3. On flow link 1000, button 1 continues to P2 and button 3 runs flow 1002.
    Data.ExecuteNonQueryParametrized(String.Format("DELETE FROM {0}..Wizards WHERE ID BETWEEN 1000 AND 1099; DELETE FROM {0}..WizardPages WHERE WizardID BETWEEN 1000 AND 1099;
      DELETE FROM {0}..WizardPageProcessFlows WHERE WizardID BETWEEN 1000 AND 1099; DELETE FROM {0}..WizardPageMessageBoxButtonActions WHERE ID BETWEEN 1000 AND 1099;
      DELETE FROM {0}..WizardUsers WHERE WizardID BETWEEN 1000 AND 1099; DELETE FROM {0}..ProcessFlows WHERE ID BETWEEN 1000 AND 1099;
      DELETE FROM {0}..ProcessFlowStepProperties WHERE ID BETWEEN 1000 AND 1099; DELETE FROM {0}..ProcessFlowSteps WHERE ID BETWEEN 1000 AND 1099;
      DELETE FROM {0}..ObjectRepository WHERE ID BETWEEN 1000 AND 1099;", Name) & $"
      CREATE TABLE IF NOT EXISTS {Name}..WizardTestRecords (ID BIGINT AUTO_INCREMENT PRIMARY KEY, Name VARCHAR(100));
      INSERT IGNORE INTO {Name}..Entities (Name, BaseTable) VALUES ('WizardTestRecords', 'WizardTestRecords');
      INSERT IGNORE INTO {Name}..EntityFields (EntityID, Name, IsRequired) SELECT ID, 'Name', 1 FROM {Name}..Entities WHERE Name = 'WizardTestRecords';
      INSERT INTO {Name}..Wizards (ID, Name, Width, ShowBack, TargetEntity, FinishMode, FinishProcessFlowID, CancelMode, CancelProcessFlowID,
        Icon, WizardImage, HelpObject, HelpURL, ProcessorObject, ProcessorClass, ProcessorAssembly) VALUES
        (1000, 'Test Wizard', 640, 0, 'WizardTestRecords', 'SaveEntity', 1001, 'Run Process Flow', 1002, NULL, NULL, NULL, NULL, NULL, NULL, NULL),
        (1010, 'Dressed Wizard', NULL, 1, NULL, NULL, NULL, NULL, NULL, 'WizardTest.Image', 'WizardTest.Image', 'WizardTest.Help', 'Intro.html',
         'WizardTest.Processor', '{GetType(TestProcessor).FullName}', 'Zallevia.Tests');
      INSERT INTO {Name}..WizardUsers (WizardID, UserID) VALUES (1000, 8);
      INSERT INTO {Name}..WizardPages (ID, WizardID, Sequence, Code, Name, Width) VALUES
        (1001, 1000, 1, 'P1', 'First', 300), (1002, 1000, 2, 'P2', 'Second', 500), (1003, 1000, 3, 'P3', 'Third', 400);
      INSERT INTO {Name}..WizardPageProcessFlows (ID, WizardID, WizardPageID, Type, ProcessFlowID) VALUES
        (1000, 1000, 1001, 'Before Next', 1000), (1001, 1000, 1002, 'After Back', 1000);
      INSERT INTO {Name}..WizardPageMessageBoxButtonActions (ID, WizardPageProcessFlowID, Sequence, MessageBoxButtonID, ResultCode, GoToPageCode, ProcessFlowID) VALUES
        (1000, 1000, 1, 1, 'ContinueToSpecifiedPage', 'P2', NULL), (1001, 1000, 2, 3, 'RunProcessFlow', NULL, 1002);
      INSERT INTO {Name}..ProcessFlows (ID, Name) VALUES (1000, 'Go to P3'), (1001, 'Finish with message'), (1002, 'Cancelled');
      INSERT INTO {Name}..ProcessFlowSteps (ID, ProcessFlowID, AssemblyName, ClassName, SuccessResultCodes) VALUES
        (1000, 1000, {component}, '4'), (1001, 1001, {component}, '4'), (1002, 1002, {component}, '4');
      INSERT INTO {Name}..ProcessFlowStepProperties (ID, ProcessFlowStepID, Name, ContextProperty, Value) VALUES
        (1000, 1000, 'WizardPageResult', 'Result', NULL), (1001, 1000, 'Result', NULL, 'ContinueToSpecifiedPage'), (1002, 1000, 'GoToPageCode', NULL, 'P3'),
        (1003, 1001, 'WizardPageResult', 'Result', NULL), (1004, 1001, 'Result', NULL, 'FinishWizard'),
        (1005, 1001, 'DisplayUserMessage', NULL, 'True'), (1006, 1001, 'UserMessage', NULL, 'Done'),
        (1007, 1002, 'WizardPageResult', 'Result', NULL), (1008, 1002, 'Result', NULL, 'CancelWizard'), (1009, 1002, 'UserMessage', NULL, 'Cancelled');
      INSERT INTO {Name}..ObjectRepository (ID, Name, FileName, Content) VALUES (1000, 'WizardTest.Image', 'wizardtest.png', @png),
        (1001, 'WizardTest.Help', 'wizardtest.chm', @png), (1002, 'WizardTest.Processor', 'wizardtest-processor.dll', @png);",
      CommandType.Text, {Data.GetDataParameter("@png", SqlDbType.VarBinary, png.ToArray())})
    ' The cache is fetched only after the batch commits its writes, so the refresh below sees the
    ' new rows.
    Dim cache = WizardMetadataCache.Instance(App)
    ' Without this refresh, metadata cached before the delete and insert batch would still
    ' describe the old wizard rows.
    cache.Refresh()
    ' Callers get the refreshed cache directly and do not need a second Instance lookup.
    Return cache
  End Function
End Module

''' <summary>A custom wizard processor, named by wizard 1010.</summary>
Public Class TestProcessor
  Inherits WizardProcessor
End Class
