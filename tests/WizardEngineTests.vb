Imports System.IO
Imports Xunit
Imports Zallevia.Framework.Application
Imports Zallevia.Framework.BusinessLogic.GenericEntity
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.GenericWizard
Imports Move = Zallevia.Framework.GenericWizard.WizardPage.PageMovementType

' The wizard engine (002) as the wizard form uses it, on the data of WizardTestData.
Public Class WizardEngineTests
  ''' <summary>
  ''' Fields are set again for each test because xUnit creates a new instance per test.
  ''' </summary>
  Private ReadOnly _cache As WizardMetadataCache = WizardTestData.Load()
  Private _wizard As Wizard = _cache(1000)
  ''' <summary>
  ''' WithEvents lets AnswerGui handle the processor's ProcessGUIEvent.
  ''' </summary>
  Private WithEvents _processor As WizardProcessor = _wizard.GetProcessorObject()
  Private ReadOnly _guiEvents As New List(Of Move)
  Private _guiAnswer As Boolean

  ''' <summary>
  ''' Records each GUI event type and answers with _guiAnswer, which is False until a test sets it.
  ''' </summary>
  Private Sub AnswerGui(type As Move, ByRef goAhead As Boolean) Handles _processor.ProcessGUIEvent
    _guiEvents.Add(type)
    goAhead = _guiAnswer
  End Sub

  ' As the wizard form calls the processor: the page by ID, with the selected records (none).
  Private Function Go(code As String, type As Move, Optional ge As ZalleviaGenericEntityBase = Nothing) As (Page As WizardPage, Result As WizardPageResult)
    Dim result As WizardPageResult = Nothing
    ' Passes the ID of the page found by code, the entity ge (Nothing unless given) and Nothing
    ' for the selected records. The result comes back through the ByRef argument.
    Dim page = _processor.HandlePageChange(_wizard, _wizard.FindPage(code).ID, ge, type, result, Nothing)
    Return (page, result)
  End Function

  Private Sub SetFinishMode(mode As String)
    ' The mode is passed as a parameter. The cache is refreshed and _wizard read again, because
    ' the old _wizard holds what was loaded before the update.
    Data.ExecuteNonQueryParametrized($"UPDATE {Name}..Wizards SET FinishMode = @Mode WHERE ID = 1000", CommandType.Text,
                                     {Data.GetDataParameter("@Mode", SqlDbType.NVarChar, mode)})
    _cache.Refresh()
    _wizard = _cache(1000)
  End Sub

  <Fact>
  Public Sub OneSharedCacheKeepsEachWizard()
    ' Instance for a new application must give back this same cache.
    Assert.Same(_cache, WizardMetadataCache.Instance(New ZalleviaApplication(New UserCredentials)))
    Assert.Same(_wizard, _cache(1000))
    Assert.Equal("Test Wizard", _wizard.Name)
  End Sub

  <Fact>
  Public Sub IdMissingFromTheLoadedDataReloadsOnce()
    ' 1099 is not in the loaded data, yet looking it up must find it. 1098 doesn't exist and gives
    ' Nothing.
    Data.ExecuteNonQuery($"INSERT INTO {Name}..Wizards (ID, Name) VALUES (1099, 'Added later')")
    Assert.Equal("Added later", _cache(1099).Name)
    Assert.Null(_cache(1098))
  End Sub

  <Fact>
  Public Sub WizardsMessageWithARecordKeyDropsTheCache()
    Data.ExecuteNonQuery($"UPDATE {Name}..Wizards SET Name = 'Renamed' WHERE ID = 1000")
    ' A message with key 0 leaves the cached wizard in place; key 1000 drops it, so the new name
    ' is read.
    App.GlobalMessageCoordinator.SendMessage("Wizards", "Wizards:0:UPDATE")
    Assert.Equal("Test Wizard", _cache(1000).Name)
    App.GlobalMessageCoordinator.SendMessage("Wizards", "Wizards:1000:UPDATE")
    Assert.Equal("Renamed", _cache(1000).Name)
  End Sub

  <Fact>
  Public Sub SettingsPagesFlowsAndButtonActionsComeFromTheMetadata()
    Assert.Equal(640, _wizard.Width)
    Assert.False(_wizard.ShowBack)
    Assert.True(_wizard.ShowNext)
    Assert.Equal(Wizard.WizardCancelMode.RunProcessFlow, _wizard.CancelMode)
    Assert.Equal({"P1", "P2", "P3"}, _wizard.Pages.Select(Function(p) p.Code))
    Assert.Equal(500, _wizard.PageMaxWidth)
    ' "p1" finds page P1, so page codes match regardless of case.
    Dim flow = _wizard.FindPage("p1").GetProcessFlow(WizardPageProcessFlow.WizardPageProcessFlowType.BeforeNext)
    Assert.Equal("Go to P3", flow.ProcessFlow)
    ' Each action shows its button ID, its result code and either its page code or its flow ID.
    Assert.Equal({"1 ContinueToSpecifiedPage P2", "3 RunProcessFlow 1002"},
                 flow.MessageBoxButtonActions.Select(Function(a) $"{a.MessageBoxButtonID} {a.ResultCode} {If(a.GoToPageCode, CStr(a.ProcessFlowID))}"))
  End Sub

  <Fact>
  Public Sub UserMayRunAnOpenWizardOrOneThatListsHim()
    ' Wizard 1010 lets user 7 run it; wizard 1000 refuses user 7 and allows user 8.
    Assert.True(_cache(1010).CanUserRunWizard(7))
    Assert.False(_wizard.CanUserRunWizard(7))
    Assert.True(_wizard.CanUserRunWizard(8))
  End Sub

  <Fact>
  Public Sub ProcessorIsTheDefaultOrTheOneTheWizardNames()
    Assert.Equal(GetType(WizardProcessor), _processor.GetType())
    Dim custom = _cache(1010).GetProcessorObject()
    Assert.IsType(Of TestProcessor)(custom)
    Assert.Same(_cache.Application, custom.Application)
  End Sub

  <Fact>
  Public Sub IconSideImageAndHelpComeFromTheRepository()
    Dim wizard = _cache(1010)
    Assert.Equal(2, wizard.IconObject.Width)
    Assert.Equal(2, wizard.WizardImageObject.Width)
    ' Mono's Help.ShowHelp starts the viewer that MONO_HELP_VIEWER names, with "file::/topic".
    Dim viewer = Path.Combine(Path.GetTempPath(), "wizardtest-viewer.sh"), shown = viewer & ".out"
    File.Delete(shown)
    ' The script writes its first argument to a .tmp file and then renames it, so the .out file
    ' never appears half-written.
    File.WriteAllText(viewer, $"#!/bin/sh{vbLf}echo ""$1"" > '{shown}.tmp' && mv '{shown}.tmp' '{shown}'{vbLf}")
    Process.Start("chmod", $"+x '{viewer}'").WaitForExit()
    Environment.SetEnvironmentVariable("MONO_HELP_VIEWER", viewer)
    wizard.DisplayHelp(New ContainerControl)
    ' Waits up to 50 × 100 ms, that is five seconds, for the viewer to run.
    For i = 1 To 50
      If File.Exists(shown) Then Exit For
      Threading.Thread.Sleep(100)
    Next
    Assert.Equal(Path.Combine(Path.GetTempPath(), "ZalleviaObjects", "wizardtest.chm") & "::/Intro.html", File.ReadAllText(shown).Trim())
  End Sub

  <Fact>
  Public Sub NextBackAndHelpMoveByPageOrderAndAskTheGui()
    ' Next from P2 goes to P3 and Back from P3 to P2. Next from the last page and Help give no
    ' page. Each move raises one GUI event.
    Dim moved = Go("P2", Move.Next)
    Assert.Equal("P3", moved.Page.Code)
    Assert.Equal(ResultCode.ContinueToSpecifiedPage, moved.Result.Result)
    Assert.Equal("P2", Go("P3", Move.Back).Page.Code)
    moved = Go("P3", Move.Next)
    Assert.Null(moved.Page)
    Assert.Equal(ResultCode.NoPageChange, moved.Result.Result)
    Assert.Null(Go("P3", Move.Help).Page)
    Assert.Equal("Next Back Next Help", String.Join(" ", _guiEvents))
  End Sub

  <Fact>
  Public Sub FlowsSetTheResultThatChoosesThePageAndOfferTheButtonActions()
    ' Back from P2 goes to P3 here, so the metadata's flows choose the page rather than page
    ' order.
    Assert.Equal("P3", Go("P2", Move.Back).Page.Code)
    Dim moved = Go("P1", Move.Next)
    Assert.Equal("P3", moved.Page.Code)
    Assert.Equal(ResultCode.ContinueToSpecifiedPage, moved.Result.Result)
    ' The result carries the flow's message box actions, keyed by button.
    Dim actions = moved.Result.UserMessageParameters.Actions
    Assert.Equal("P2", actions(WizardMessageBoxButton.Ok).Action.GoToPageCode)
    Assert.Equal(ResultCode.RunProcessFlow, actions(WizardMessageBoxButton.No).Action.Result)
  End Sub

  <Fact>
  Public Sub MessageBoxButtonRunsItsFlow()
    Dim result As WizardPageResult = Nothing
    ' Clicking No on P1 runs that button's flow, which cancels the wizard with the message
    ' "Cancelled".
    _processor.HandleMessageBoxButtonClick(1000, "P1", Nothing, Move.Next, WizardMessageBoxButton.No, result, True)
    Assert.Equal(ResultCode.CancelWizard, result.Result)
    Assert.Equal("Cancelled", result.UserMessage)
  End Sub

  <Theory>
  <InlineData("SaveEntity", ResultCode.FinishWizard, True, "")>
  <InlineData("RunProcessFlow", ResultCode.FinishWizardAndDisplayUserMessage, False, "Done")>
  <InlineData("Save And Run Process Flow", ResultCode.FinishWizardAndDisplayUserMessage, True, "Done")>
  Public Sub FinishSavesTheRecordAndOrRunsTheFinishFlow(mode As String, expected As ResultCode, saves As Boolean, message As String)
    ' Sets the finish mode for this run and reloads the wizard.
    SetFinishMode(mode)
    ' -1 asks for a new record, so a positive RecordID afterwards shows that it was saved.
    Dim ge = App.GetEntityObject("WizardTestRecords", -1)
    ge.SetValue("Name", "Finished")
    Dim finished = Go("P3", Move.Finish, ge)
    Assert.Null(finished.Page)
    Assert.Equal(expected, finished.Result.Result)
    Assert.Equal(message, finished.Result.UserMessage)
    Assert.Equal(saves, ge.RecordID > 0)
  End Sub

  <Fact>
  Public Sub FailedSaveReportsLastErrorAndSkipsTheFinishFlow()
    SetFinishMode("SaveAndRunProcessFlow")
    ' The new record has no Name, so the required check fails, and its message becomes the result.
    Dim finished = Go("P3", Move.Finish, App.GetEntityObject("WizardTestRecords", -1))
    Assert.Equal(ResultCode.InternalError, finished.Result.Result)
    Assert.Equal("Name is required.", finished.Result.UserMessage)
    ' With no record to save the save throws, and that is an error too.
    Assert.Equal(ResultCode.InternalError, Go("P3", Move.Finish).Result.Result)
  End Sub

  <Fact>
  Public Sub MetadataThatCannotBeLoadedGivesNoWizard()
    ' Pointing the Wizards entity at a missing database makes a new cache unable to load. Finally
    ' puts NULL back even when the assert fails.
    Data.ExecuteNonQuery($"UPDATE {Name}..Entities SET BaseDatabase = 'zallevia_missing' WHERE Name = 'Wizards'")
    Try
      Dim unloaded As New WizardMetadataCache(New ZalleviaApplication(App.UserCredentials))
      Assert.Null(unloaded(1000))
    Finally
      Data.ExecuteNonQuery($"UPDATE {Name}..Entities SET BaseDatabase = NULL WHERE Name = 'Wizards'")
    End Try
  End Sub

  <Fact>
  Public Sub CancelRunsTheCancelFlowOnlyWhenTheGuiAgrees()
    ' The GUI answers False at first, so the cancel flow doesn't run and the message stays empty.
    Assert.Equal("", Go("P2", Move.Cancel).Result.UserMessage)
    _guiAnswer = True
    Dim cancelled = Go("P2", Move.Cancel)
    Assert.Null(cancelled.Page)
    Assert.Equal(ResultCode.CancelWizard, cancelled.Result.Result)
    Assert.Equal("Cancelled", cancelled.Result.UserMessage)
  End Sub
End Class
