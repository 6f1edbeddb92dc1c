Imports Zallevia.Framework.Application
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.BusinessLogic.GenericEntity
Imports Zallevia.Framework.BusinessLogic.ProcessPipeline
Imports Zallevia.Framework.ExceptionManagement

''' <summary>
''' Moves a wizard between pages and runs its configured process flows before and after each move,
''' on message-box buttons, and at start, finish and cancel. One instance keeps one Application and
''' one DataAction for all flows it runs.
''' </summary>
Public Class WizardProcessor

	''' <summary>
	''' Raised during page changes when AllowGUI is True. A handler answers through Result, which
	''' starts False.
	''' </summary>
	Public Event ProcessGUIEvent(ByVal EventType As WizardPage.PageMovementType, ByRef Result As Boolean)

	Private mZalleviaApp As ZalleviaApplication
	Private mDataAction As DataAction

	Public Overridable ReadOnly Property DataAction() As DataAction
		Get
			If mDataAction Is Nothing Then
				' The DataAction is created once on first use from Application.UserCredentials and
				' then shared by every process flow this instance runs. Application must be set
				' before first access.
				mDataAction = New DataAction(Application.UserCredentials)
			End If
			Return mDataAction
		End Get
	End Property
	Public Overridable Property Application() As ZalleviaApplication
		Set(ByVal value As ZalleviaApplication)
			' Application can never be reset to Nothing, but it is Nothing until first set.
			If value Is Nothing Then
				Throw New ArgumentNullException("Application")
			End If
			mZalleviaApp = value
		End Set
		Get
			Return mZalleviaApp
		End Get
	End Property

	Public Overridable ReadOnly Property MetadataCache() As WizardMetadataCache
		Get
			' The cache is looked up on each access for the current Application, not held by this
			' instance.
			Return WizardMetadataCache.Instance(Me.Application)
		End Get
	End Property


	Public Overridable Function HandlePageChange(ByVal WizardID As Long, ByVal CurrentPageCode As String, ByVal GE As ZalleviaGenericEntityBase, ByVal Type As WizardPage.PageMovementType, ByRef Result As WizardPageResult, ByVal AllowGUI As Boolean, ByVal ParamArray SelectedItems() As Object) As WizardPage

		' A Nothing wizard from the cache makes the overload below return Nothing.
		Return HandlePageChange(MetadataCache(WizardID), CurrentPageCode, GE, Type, Result, AllowGUI, SelectedItems)

	End Function
	''' <summary>
	''' Overload full processing flow logic for cases when user simply sends message box result to wizrad and want wizard to 
	''' auto handle what next is to do without breaking this process in two parts in client GUI layer.
	''' a.) Button click is shown to user if there is no matching wizard level process or page level process for this button
	''' where you can define what should happen after specific button is clicked 
	''' b.) in order to get process flow to run to auto handle what is defined as the processing unit for this button
	''' the function will identify what this process to run is and tun it in silent mode without diplaying anything to GUI 
	''' c.) By knowing the message box result and intended mvoement to what next is to do due to this button, this can be 
	''' call this function and let it do hte rest of the actions correctly without a need to break this processing logic in two parts
	''' on GUI layer. In this case, user good just click on a message box button to confirm the next action anfter this button
	''' is clcicked and that is everything.
	''' </summary>
	''' <param name="WizardID"></param>
	''' <param name="CurrentPageCode"></param>
	''' <param name="GE"></param>
	''' <param name="Type"></param>
	''' <param name="Button"></param>
	''' <param name="Result"></param>
	''' <param name="AllowGUI"></param>
	''' <param name="SelectedItems"></param>
	''' <remarks></remarks>
	Public Overridable Sub HandleMessageBoxButtonClick(ByVal WizardID As Long, ByVal CurrentPageCode As String, ByVal GE As ZalleviaGenericEntityBase, ByVal Type As WizardPage.PageMovementType, ByVal Button As WizardMessageBoxButton, ByRef Result As WizardPageResult, ByVal AllowGUI As Boolean, ByVal ParamArray SelectedItems() As Object)
		Dim itemprompt As String() = Nothing
		Dim itemids As Long() = Nothing
		' Non-numeric items keep their position with a value of 0, so {5, "x", "7"} becomes {5, 0,
		' 7}. PromptData is always Nothing and ViewID is -1 on this path.
		If Not SelectedItems Is Nothing AndAlso SelectedItems.Length > 0 Then
			itemids = New Long(SelectedItems.Length - 1) {}
			For i As Integer = 0 To SelectedItems.Length - 1
				If IsNumeric(SelectedItems(i)) Then
					itemids(i) = CLng(SelectedItems(i))
				End If
			Next
		End If

		HandleMessageBoxButtonClickEx(WizardID, CurrentPageCode, GE, Type, Button, Result, AllowGUI, -1, itemprompt, itemids)

	End Sub
	''' <summary>
	''' Same function as its ower load above except that this overload has additional parameters mainly for view
	''' identification and associated view action and mapping etc
	''' </summary>
	''' <param name="WizardID"></param>
	''' <param name="CurrentPageCode"></param>
	''' <param name="GE"></param>
	''' <param name="Type"></param>
	''' <param name="Button"></param>
	''' <param name="Result"></param>
	''' <param name="AllowGUI"></param>
	''' <param name="ViewID"></param>
	''' <param name="PromptData"></param>
	''' <param name="SelectedRecordIDs"></param>
	''' <remarks></remarks>
	Public Overridable Sub HandleMessageBoxButtonClickEx(ByVal WizardID As Long, ByVal CurrentPageCode As String, ByVal GE As ZalleviaGenericEntityBase, ByVal Type As WizardPage.PageMovementType, ByVal Button As WizardMessageBoxButton, ByRef Result As WizardPageResult, ByVal AllowGUI As Boolean, ByVal ViewID As Long, ByVal PromptData() As String, ByVal SelectedRecordIDs() As Long)
		Dim Wizard As Wizard = Me.MetadataCache(WizardID)

		Dim prf As WizardPageProcessFlow
		Dim processflowid As Long = -1

		If Wizard Is Nothing Then
			Throw New ArgumentException("Wizard ID (" & WizardID.ToString & ") is not found in wizard collection.", "WizardID")
		End If
		Dim page As WizardPage = Wizard.FindPage(CurrentPageCode)
		If page Is Nothing Then
			Throw New ArgumentException("Wizard Page Code (" & CurrentPageCode & ") is not found in wizard (" & Wizard.Name & ")" & " Wizard ID (" & WizardID.ToString & ").", "WizardPageID")
		End If

		' Buttons other than Ok, Yes, No and Cancel throw here, before any flow runs.
		prf = page.GetProcessFlow(TranslateButtonToProcessFlowType(Button))

		If Not prf Is Nothing Then
			processflowid = prf.ProcessFlowID
		End If

		' Only a positive flow ID runs. With no flow configured for the button, nothing happens
		' and Result stays as passed, possibly Nothing.
		If processflowid > 0 Then
			If Result Is Nothing Then
				Result = New WizardPageResult
			End If
			' The Boolean return is ignored. A failed flow shows up only as InternalError in
			' Result.
			Me.RunProcessFlowEx(Wizard, GE, Result, processflowid, ViewID, PromptData, SelectedRecordIDs)
		End If

	End Sub
	Protected Overridable Function TranslateButtonToProcessFlowType(ByVal Button As WizardMessageBoxButton) As WizardPageProcessFlow.WizardPageProcessFlowType

		Select Case Button
			Case WizardMessageBoxButton.Ok
				Return WizardPageProcessFlow.WizardPageProcessFlowType.Ok

			Case WizardMessageBoxButton.Yes
				Return WizardPageProcessFlow.WizardPageProcessFlowType.Yes

			Case WizardMessageBoxButton.No
				Return WizardPageProcessFlow.WizardPageProcessFlowType.No

			Case WizardMessageBoxButton.Cancel
				Return WizardPageProcessFlow.WizardPageProcessFlowType.Cancel

			Case Else
				Throw New ArgumentOutOfRangeException("Button", "WizardMessageBoxButton " & Button.ToString & " is not supported yet.")
		End Select

	End Function

	Public Overridable Function HandlePageChange(ByVal WizardID As Long, ByVal CurrentPageCode As String, ByVal GE As ZalleviaGenericEntityBase, ByVal Type As WizardPage.PageMovementType, ByRef Result As WizardPageResult) As WizardPage

		Return HandlePageChange(MetadataCache(WizardID), CurrentPageCode, GE, Type, Result)

	End Function
	Public Overridable Function HandlePageChange(ByVal Wizard As Wizard, ByVal CurrentPageCode As String, ByVal GE As ZalleviaGenericEntityBase, ByVal Type As WizardPage.PageMovementType, ByRef Result As WizardPageResult) As WizardPage

		If Not Wizard Is Nothing Then
			For Each wizpage As WizardPage In Wizard.Pages
				' Page codes compare case-insensitively, and the first matching page wins.
				If String.Compare(wizpage.Code, CurrentPageCode, True) = 0 Then
					Return Me.HandlePageChange(wizpage, GE, Type, Result, True, Nothing)
				End If
			Next
		Else
			Return Nothing
		End If

		Return Nothing
	End Function
	Public Overridable Function HandlePageChange(ByVal Wizard As Wizard, ByVal CurrentPageCode As String, ByVal GE As ZalleviaGenericEntityBase, ByVal Type As WizardPage.PageMovementType, ByRef Result As WizardPageResult, ByVal AllowGUI As Boolean, ByVal ParamArray SelectedItems() As Object) As WizardPage

		If Not Wizard Is Nothing Then
			For Each wizpage As WizardPage In Wizard.Pages
				If String.Compare(wizpage.Code, CurrentPageCode, True) = 0 Then
					Return Me.HandlePageChange(wizpage, GE, Type, Result, AllowGUI, SelectedItems)
				End If
			Next
		Else
			Return Nothing
		End If

		Return Nothing
	End Function
	Public Overridable Function HandlePageChangeEx(ByVal Wizard As Wizard, ByVal CurrentPageCode As String, ByVal GE As ZalleviaGenericEntityBase, ByVal Type As WizardPage.PageMovementType, ByRef Result As WizardPageResult, ByVal AllowGUI As Boolean, ByVal ViewID As Long, ByVal PromptData() As String, ByVal SelectedRecordIDs() As Long) As WizardPage

		If Not Wizard Is Nothing Then
			For Each wizpage As WizardPage In Wizard.Pages
				If String.Compare(wizpage.Code, CurrentPageCode, True) = 0 Then
					Return Me.HandlePageChangeEx(wizpage, GE, Type, Result, AllowGUI, ViewID, PromptData, SelectedRecordIDs)
				End If
			Next
		Else
			Return Nothing
		End If

		Return Nothing
	End Function
	Public Overridable Function HandlePageChange(ByVal WizardID As Long, ByVal CurrentPageID As Long, ByVal GE As ZalleviaGenericEntityBase, ByVal Type As WizardPage.PageMovementType, ByRef Result As WizardPageResult) As WizardPage

		Return HandlePageChange(MetadataCache(WizardID), CurrentPageID, GE, Type, Result)

	End Function
	Public Overridable Function HandlePageChange(ByVal Wizard As Wizard, ByVal CurrentPageID As Long, ByVal GE As ZalleviaGenericEntityBase, ByVal Type As WizardPage.PageMovementType, ByRef Result As WizardPageResult) As WizardPage
		If Not Wizard Is Nothing Then
			For Each wizpage As WizardPage In Wizard.Pages
				If wizpage.ID = CurrentPageID Then
					Return Me.HandlePageChange(wizpage, GE, Type, Result)
				End If
			Next
		Else
			Return Nothing
		End If

		Return Nothing
	End Function
	Public Overridable Function HandlePageChange(ByVal Wizard As Wizard, ByVal CurrentPageID As Long, ByVal GE As ZalleviaGenericEntityBase, ByVal Type As WizardPage.PageMovementType, ByRef Result As WizardPageResult, ByVal ParamArray SelectedItems() As Object) As WizardPage

		If Not Wizard Is Nothing Then
			For Each wizpage As WizardPage In Wizard.Pages
				If wizpage.ID = CurrentPageID Then
					' This resolves to the ParamArray overload that sets AllowGUI to True.
					Return Me.HandlePageChange(wizpage, GE, Type, Result, SelectedItems)
				End If
			Next
		Else
			Return Nothing
		End If

		Return Nothing
	End Function

	Public Overridable Function HandlePageChange(ByVal CurrentPageID As Long, ByVal GE As ZalleviaGenericEntityBase, ByVal Type As WizardPage.PageMovementType, ByRef Result As WizardPageResult) As WizardPage
		Dim PageRow As DataRow
		Dim page As WizardPage

		' Rows.Find needs a primary key on WizardPagesTable, matched here against the page ID.
		' With no matching row, page stays Nothing and is returned.
		PageRow = MetadataCache.WizardPagesTable.Rows.Find(CurrentPageID)
		If Not PageRow Is Nothing Then
			page = HandlePageChange(CType(PageRow("WizardID"), Long), CurrentPageID, GE, Type, Result)
		End If
		Return page
	End Function
	Public Overridable Function HandlePageChange(ByVal CurrentPage As WizardPage, ByVal GE As ZalleviaGenericEntityBase, ByVal Type As WizardPage.PageMovementType, ByRef Result As WizardPageResult) As WizardPage

		Return HandlePageChange(CurrentPage, GE, Type, Result, True, Nothing)
	End Function

	Public Overridable Function HandlePageChange(ByVal CurrentPage As WizardPage, ByVal GE As ZalleviaGenericEntityBase, ByVal Type As WizardPage.PageMovementType, ByRef Result As WizardPageResult, ByVal ParamArray SelectedItems() As Object) As WizardPage
		Return HandlePageChange(CurrentPage, GE, Type, Result, True, SelectedItems)
	End Function

	Public Overridable Function HandlePageChange(ByVal CurrentPage As WizardPage, ByVal GE As ZalleviaGenericEntityBase, ByVal Type As WizardPage.PageMovementType, ByRef Result As WizardPageResult, ByVal AllowGUI As Boolean, ByVal ParamArray SelectedItems() As Object) As WizardPage
		Dim itemprompt As String() = Nothing
		Dim itemids As Long() = Nothing
		' This is the same conversion as in HandleMessageBoxButtonClick, where non-numeric entries
		' become 0 in place.
		If Not SelectedItems Is Nothing AndAlso SelectedItems.Length > 0 Then
			itemids = New Long(SelectedItems.Length - 1) {}
			For i As Integer = 0 To SelectedItems.Length - 1
				If IsNumeric(SelectedItems(i)) Then
					itemids(i) = CLng(SelectedItems(i))
				End If
			Next
		End If

		Return HandlePageChangeEx(CurrentPage, GE, Type, Result, AllowGUI, -1, itemprompt, itemids)

	End Function

	Public Overridable Function HandlePageChangeEx(ByVal CurrentPage As WizardPage, ByVal GE As ZalleviaGenericEntityBase, ByVal Type As WizardPage.PageMovementType, ByRef Result As WizardPageResult, ByVal AllowGUI As Boolean, ByVal ViewID As Long, ByVal PromptData() As String, ByVal SelectedRecordIDs() As Long) As WizardPage
		Dim ProcessFlowType As WizardPageProcessFlow.WizardPageProcessFlowType
		Dim AfterType As WizardPageProcessFlow.WizardPageProcessFlowType
		Dim GoToPage As WizardPage
		Dim pc As WizardPageProcessFlow
		Dim GoAhead As Boolean
		Dim AfterFinishMode As WizardPageProcessFlow.WizardPageProcessFlowType
		Dim lastresult As WizardPageResult

		Dim overrideresults As String

		Try
			GoToPage = Nothing

			Select Case Type
				Case WizardPage.PageMovementType.Next
					ProcessFlowType = WizardPageProcessFlow.WizardPageProcessFlowType.BeforeNext
					AfterType = WizardPageProcessFlow.WizardPageProcessFlowType.AfterNext

				Case WizardPage.PageMovementType.Back
					ProcessFlowType = WizardPageProcessFlow.WizardPageProcessFlowType.BeforeBack
					AfterType = WizardPageProcessFlow.WizardPageProcessFlowType.AfterBack

				Case WizardPage.PageMovementType.Cancel
					ProcessFlowType = WizardPageProcessFlow.WizardPageProcessFlowType.BeforeCancel
					AfterType = WizardPageProcessFlow.WizardPageProcessFlowType.AfterCancel
					AfterFinishMode = WizardPageProcessFlow.WizardPageProcessFlowType.CancelMode

				Case WizardPage.PageMovementType.Finish
					ProcessFlowType = WizardPageProcessFlow.WizardPageProcessFlowType.BeforeFinish
					AfterType = WizardPageProcessFlow.WizardPageProcessFlowType.AfterFinish
					AfterFinishMode = WizardPageProcessFlow.WizardPageProcessFlowType.SaveFinishMode

				Case WizardPage.PageMovementType.Help
					ProcessFlowType = WizardPageProcessFlow.WizardPageProcessFlowType.BeforeHelp
					AfterType = WizardPageProcessFlow.WizardPageProcessFlowType.AfterHelp

			End Select

			' A configured before-flow replaces the default index-based navigation entirely.
			' ExecutePageMetaData does not run, so Next or Back only moves if the flow sets
			' ContinueToSpecifiedPage with a page code.
			pc = CurrentPage.GetProcessFlow(ProcessFlowType)
			If Not pc Is Nothing Then
				overrideresults = Nothing
				Result = RunPageLevelProcessFlowEx(CurrentPage, pc, GE, GoToPage, ViewID, PromptData, SelectedRecordIDs)
			Else
				Result = ExecutePageMetaData(CurrentPage, Type, GE, GoToPage, SelectedRecordIDs)
			End If
			lastresult = Result

			' A failed before-step stops here. No GUI event is raised, no after-flow runs, and
			' Nothing is returned while Result still carries the error message for the caller.
			If Result.Result = ResultCode.InternalError Then
				Return Nothing
			End If

			' Handlers must set GoAhead to True through the ByRef argument. With AllowGUI and no
			' handler doing so, a cancel is always declined.
			GoAhead = False
			' ask GUI if we can move to next page or not and pass back a result on that
			' comes from user click or programmaticatically get the GUI answer
			' this is important when a wizard step is setting default value to a radio option or dropdown selection
			If AllowGUI Then
				' The event is raised for every movement type, but only the Cancel branch below
				' reads GoAhead.
				RaiseEvent ProcessGUIEvent(Type, GoAhead)
			End If

			Select Case Type
				Case WizardPage.PageMovementType.Cancel
					' A declined cancel returns here, so neither CancelWizard nor the after-cancel
					' flow runs.
					If AllowGUI And Not GoAhead Then
						Return GoToPage
					End If
					' AndAlso binds tighter than Or. Because a declined GUI answer has already
					' returned above, this condition always holds when reached.
					If Not AllowGUI Or AllowGUI AndAlso GoAhead Then
						' handle page cancel mode
						Result = Me.CancelWizard(CurrentPage, GE, ViewID, PromptData, SelectedRecordIDs)
						lastresult = Result
					End If

				Case WizardPage.PageMovementType.Finish
					' Finish discards the before-step result and replaces it with the outcome of
					' the wizard finish mode. GoToPage is cleared.
					Result = Me.ExecuteFinishWizardPageMetaDataEx(CurrentPage, Type, GE, GoToPage, ViewID, PromptData, SelectedRecordIDs)
					lastresult = Result

				Case WizardPage.PageMovementType.Start
					' Start sets GoToPage to the current page and runs the start flow only in
					' StartAndRunProcessFlow mode.
					Result = Me.ExecuteStartWizardPageMetaDataEx(CurrentPage, Type, GE, GoToPage, ViewID, PromptData, SelectedRecordIDs)
					lastresult = Result

			End Select

			' The after-flow runs whatever the earlier steps returned, including an InternalError
			' from finish or cancel, and its fresh result replaces Result. It changes GoToPage
			' only when it continues to a specified page.
			pc = CurrentPage.GetProcessFlow(AfterType)
			If Not pc Is Nothing Then
				Result = RunPageLevelProcessFlowEx(CurrentPage, pc, GE, GoToPage, ViewID, PromptData, SelectedRecordIDs)
			End If
			' if nothing from metadata then replace result with what was run later in process flow as this can be used
			' in cases when user is happy to get the same result of metadata logic at this page and does not want to specify
			' new results to metadata but some in process flow meta data
			If IsNothing(Result.GoToPageCode) OrElse Result.GoToPageCode.Length <= 0 Then
				' An after-flow result with no GoToPageCode and one of these four codes falls back
				' to the before-flow, metadata, finish or start result. For example, an after-next
				' flow returning NoPageChange with an empty page code leaves the earlier
				' ContinueToSpecifiedPage result in place. Any other code, or any page code, keeps
				' the after-flow result.
				If Result.Result = ResultCode.NoPageChange OrElse Result.Result = ResultCode.ContinueToSpecifiedPage OrElse _
					Result.Result = ResultCode.FinishWizardAndDisplayEntityRecord OrElse Result.Result = ResultCode.FinishWizardAndDisplayUserMessage Then
					' restore to user default metadata result
					Result = lastresult
				End If
			End If
			' The returned page is the navigation target, and Result carries the code and
			' messages. Nothing means either no move or an error, and only Result tells them
			' apart.
			Return GoToPage

		Catch ex As Exception
			' Any exception, including an unknown result code name in a button action, ends here.
			' It is published and Nothing is returned, with Result carrying InternalError and the
			' exception's message.
			ExceptionManager.Publish(ex)
			If Result Is Nothing Then Result = New WizardPageResult
			Result.UserMessage = IIf(Len(Result.UserMessage) > 0, Result.UserMessage & vbCrLf & vbCrLf, "").ToString & ex.Message
			Result.DisplayUserMessage = True
			Result.Result = ResultCode.InternalError
			Return Nothing
		End Try

	End Function

	Protected Overridable Function ExecutePageMetaData(ByVal WizardPage As WizardPage, ByVal Type As WizardPage.PageMovementType, ByVal GE As ZalleviaGenericEntityBase, ByRef GoToPage As WizardPage) As WizardPageResult
		Return ExecutePageMetaData(WizardPage, Type, GE, GoToPage, Nothing)
	End Function
	Protected Overridable Function ExecutePageMetaData(ByVal WizardPage As WizardPage, ByVal Type As WizardPage.PageMovementType, ByVal GE As ZalleviaGenericEntityBase, ByRef GoToPage As WizardPage, ByVal ParamArray SelectedItems() As Object) As WizardPageResult
		Dim action As New WizardPageResult
		Dim pageindex, currentpageindex As Integer

		Try

			' find current index of this page 
			pageindex = 0
			' Pages are matched by reference, not by code. If the page is not in its wizard's
			' list, the index stays 0 and navigation acts as if on the first page.
			For Each p As WizardPage In WizardPage.Wizard.Pages
				If p Is WizardPage Then
					currentpageindex = pageindex
				End If
				pageindex += 1
			Next

			' this wizard metadata control allow better client wizard GUI custom features likethis
			' Mark the GoTo window to blank to tell the wizard form that this is the last page and
			' processing is the last step of this wizard. 
			' This allow user commands that may lead to hide GoTo buttons and only display finish button for instance
			' especially in the case of single step wizards.

			' these types of wizard metadata control can missional when wanting to change default wizard form action behavior such as when
			' you need, for example, to display default MessageBox Yes/No answer before moving to next step
			' if you do this in OnGotoNext method, then by the time you reach to AfterGotoNext, it will be too late to display confirmation box
			' becayse the next pahse moved already and you will only see the next page again 
			' the more suitable way is to swith to a BeforeNextPage event in this case, the user have opty=ion to show confirmation b ox
			' and based on result he can have wizard to decide to proceed with one more page (wizard is moving to next page) or cancel this request for now.
			' to get wizard to do that, the wizard after siwtch to next page event, it as penauty in this case but running test against 
			' a design field like this.

			GoToPage = Nothing

			' Only Next, Back and Cancel navigate. Finish, Start and Help return the default
			' result with no page.
			Select Case Type
				Case WizardPage.PageMovementType.Next
					' Next on the last page finds no target. For 3 pages at index 2, 2 + 1 < 3 is
					' false, so GoToPage stays Nothing and the result keeps its default code.
					If currentpageindex + 1 < WizardPage.Wizard.Pages.Count Then
						GoToPage = WizardPage.Wizard.Pages(currentpageindex + 1)
						action.Result = ResultCode.ContinueToSpecifiedPage
					End If

				Case WizardPage.PageMovementType.Back
					' Back on the first page likewise leaves GoToPage as Nothing.
					If currentpageindex > 0 Then
						GoToPage = WizardPage.Wizard.Pages(currentpageindex - 1)
						action.Result = ResultCode.ContinueToSpecifiedPage
					End If

				Case WizardPage.PageMovementType.Cancel
					GoToPage = Nothing
					action.Result = ResultCode.CancelWizard

			End Select

			Return action

		Catch ex As Exception
			ExceptionManager.Publish(ex)
			' give them at least the previous action since an exception occured preventing an action from being taken.
			' note that the wizard metadata handling must be able to process the action if more than just property changes were needed
			action.UserMessage = IIf(Len(action.UserMessage) > 0, action.UserMessage & vbCrLf & vbCrLf, "").ToString & ex.Message
			action.DisplayUserMessage = True
			action.Result = ResultCode.InternalError
			Return action
		End Try

	End Function

	Protected Overridable Function ExecuteFinishWizardPageMetaData(ByVal WizardPage As WizardPage, ByVal Type As WizardPage.PageMovementType, ByVal GE As ZalleviaGenericEntityBase, ByRef GoToPage As WizardPage, ByVal ParamArray SelectedItems() As Object) As WizardPageResult
		Dim itemprompt As String() = Nothing
		Dim itemids As Long() = Nothing
		' get view attached record id if any 
		If Not SelectedItems Is Nothing AndAlso SelectedItems.Length > 0 Then
			itemids = New Long(SelectedItems.Length - 1) {}
			For i As Integer = 0 To SelectedItems.Length - 1
				If IsNumeric(SelectedItems(i)) Then
					itemids(i) = CLng(SelectedItems(i))
				End If
			Next
		End If

		Return ExecuteFinishWizardPageMetaDataEx(WizardPage, Type, GE, GoToPage, -1, itemprompt, itemids)

	End Function
	Protected Overridable Function ExecuteFinishWizardPageMetaDataEx(ByVal WizardPage As WizardPage, ByVal Type As WizardPage.PageMovementType, ByVal GE As ZalleviaGenericEntityBase, ByRef GoToPage As WizardPage, ByVal ViewID As Long, ByVal PromptData() As String, ByVal SelectedRecordIDs() As Long) As WizardPageResult
		Dim action As New WizardPageResult
		Dim pageindex, currentpageindex As Integer
		Try


			' find current index of this page
			pageindex = 0
			For Each p As WizardPage In WizardPage.Wizard.Pages
				If p Is WizardPage Then
					currentpageindex = pageindex
				End If
				pageindex += 1
			Next

			' this wizard metadata control allow better client wizard GUI custom features likethis
			' Mark the GoTo window to blank to tell the wizard form that this is the last page and
			' processing is the last step of this wizard. 
			' This allow user commands that may lead to hide GoTo buttons and only display finish button for instance
			' especially in the case of single step wizards.

			GoToPage = Nothing

			Select Case Type
				Case WizardPage.PageMovementType.Finish
					GoToPage = Nothing
					' make wizard to execute fnish action
					Me.FinishWizardEx(WizardPage, GE, action, ViewID, PromptData, SelectedRecordIDs)

			End Select

			Return action

		Catch ex As Exception
			ExceptionManager.Publish(ex)
			' give them at least the previous action since an exception occured preventing an action from being taken.
			' note that the wizard metadata handling must be able to process the action if more than just property changes were needed
			action.UserMessage = IIf(Len(action.UserMessage) > 0, action.UserMessage & vbCrLf & vbCrLf, "").ToString & ex.Message
			action.DisplayUserMessage = True
			action.Result = ResultCode.InternalError
			Return action
		End Try

	End Function

	Protected Overridable Function ExecuteStartWizardPageMetaDataEx(ByVal WizardPage As WizardPage, ByVal Type As WizardPage.PageMovementType, ByVal GE As ZalleviaGenericEntityBase, ByRef GoToPage As WizardPage, ByVal ViewID As Long, ByVal PromptData() As String, ByVal SelectedRecordIDs() As Long) As WizardPageResult
		Dim action As New WizardPageResult
		Dim pageindex, currentpageindex As Integer
		Try

			pageindex = 0
			For Each p As WizardPage In WizardPage.Wizard.Pages
				If p Is WizardPage Then
					currentpageindex = pageindex
				End If
				pageindex += 1
			Next

			' this wizard metadata control allow better client wizard GUI custom features likethis
			' Mark the GoTo window to blank to tell the wizard form that this is the last page and
			' processing is the last step of this wizard. 
			' This allow user commands that may lead to hide GoTo buttons and only display finish button for instance
			' especially in the case of single step wizards.

			GoToPage = Nothing

			Select Case Type
				Case WizardPage.PageMovementType.Start
					' This uses the index from the loop above and falls back to the first page
					' when the current page is not found.
					GoToPage = WizardPage.Wizard.Pages(currentpageindex)
					Me.StartWizardEx(WizardPage, GE, action, ViewID, PromptData, SelectedRecordIDs)
			End Select

			Return action

		Catch ex As Exception
			ExceptionManager.Publish(ex)
			' give them at least the previous action since an exception occured preventing an action from being taken.
			' note that the wizard metadata handling must be able to process the action if more than just property changes were needed
			action.UserMessage = IIf(Len(action.UserMessage) > 0, action.UserMessage & vbCrLf & vbCrLf, "").ToString & ex.Message
			action.DisplayUserMessage = True
			action.Result = ResultCode.InternalError
			Return action
		End Try

	End Function

	Protected Overridable Sub FinishWizard(ByVal WizardPage As WizardPage, ByVal GE As ZalleviaGenericEntityBase, ByVal Result As WizardPageResult)
		FinishWizard(WizardPage, GE, Result, Nothing)
	End Sub

	Protected Overridable Sub FinishWizard(ByVal WizardPage As WizardPage, ByVal GE As ZalleviaGenericEntityBase, ByVal Result As WizardPageResult, ByVal ParamArray SelectedItems() As Object)

		Dim itemprompt As String() = Nothing
		Dim itemids As Long() = Nothing
		If Not SelectedItems Is Nothing AndAlso SelectedItems.Length > 0 Then
			itemids = New Long(SelectedItems.Length - 1) {}
			For i As Integer = 0 To SelectedItems.Length - 1
				If IsNumeric(SelectedItems(i)) Then
					itemids(i) = CLng(SelectedItems(i))
				End If
			Next
		End If

		' ideally if user send a view id (row id) then forward that to the finish function here so this finish function can perform proper actions when id is specified here
		Me.FinishWizardEx(WizardPage, GE, Result, -1, itemprompt, itemids)

	End Sub
	Protected Overridable Sub FinishWizardEx(ByVal WizardPage As WizardPage, ByVal GE As ZalleviaGenericEntityBase, ByVal Result As WizardPageResult, ByVal ViewID As Long, ByVal PromptData() As String, ByVal SelectedRecordIDs() As Long)
		Try
			' Any other finish mode leaves Result untouched.
			Select Case WizardPage.Wizard.FinishMode
				Case Wizard.WizardFinishMode.SaveEntity
					Me.SaveGEData(GE, Result)

				Case Wizard.WizardFinishMode.RunProcessFlow
					Me.RunProcessFlowEx(WizardPage.Wizard, GE, Result, WizardPage.Wizard.FinishProcessFlowID, ViewID, PromptData, SelectedRecordIDs)
					' Only InternalError and the two FinishWizardAndDisplay codes set by the flow
					' survive. Any other code, such as ContinueToSpecifiedPage, becomes
					' FinishWizard.
					If Result.Result <> ResultCode.InternalError AndAlso Result.Result <> ResultCode.FinishWizardAndDisplayEntityRecord AndAlso Result.Result <> ResultCode.FinishWizardAndDisplayUserMessage Then
						Result.Result = ResultCode.FinishWizard
					End If

				Case Wizard.WizardFinishMode.SaveAndRunProcessFlow
					Me.SaveGEData(GE, Result)
					' The finish flow runs only when the save did not fail, so a failed save
					' reports GE.LastError and the flow never runs.
					If Result.Result <> ResultCode.InternalError Then
						Me.RunProcessFlowEx(WizardPage.Wizard, GE, Result, WizardPage.Wizard.FinishProcessFlowID, ViewID, PromptData, SelectedRecordIDs)
						If Result.Result <> ResultCode.InternalError AndAlso Result.Result <> ResultCode.FinishWizardAndDisplayEntityRecord AndAlso Result.Result <> ResultCode.FinishWizardAndDisplayUserMessage Then
							Result.Result = ResultCode.FinishWizard
						End If
					End If

			End Select
		Catch ex As Exception
			' An exception is published and reported as InternalError with its message.
			ExceptionManager.Publish(ex)
			Result.UserMessage = IIf(Len(Result.UserMessage) > 0, Result.UserMessage & vbCrLf & vbCrLf, "").ToString & ex.Message
			Result.DisplayUserMessage = True
			Result.Result = ResultCode.InternalError
		End Try

	End Sub

	Protected Overridable Sub StartWizardEx(ByVal WizardPage As WizardPage, ByVal GE As ZalleviaGenericEntityBase, ByVal Result As WizardPageResult, ByVal ViewID As Long, ByVal PromptData() As String, ByVal SelectedRecordIDs() As Long)
		Try
			Select Case WizardPage.Wizard.StartMode
				Case Wizard.WizardStartMode.StartAndRunProcessFlow
					Me.RunProcessFlowEx(WizardPage.Wizard, GE, Result, WizardPage.Wizard.StartProcessFlowID, ViewID, PromptData, SelectedRecordIDs)
			End Select
		Catch ex As Exception
			ExceptionManager.Publish(ex)
		End Try

	End Sub

	Protected Overridable Function CancelWizard(ByVal WizardPage As WizardPage, ByVal GE As ZalleviaGenericEntityBase, ByVal ViewID As Long, ByVal PromptData() As String, ByVal SelectedRecordIDs() As Long) As WizardPageResult
		Dim Result As New WizardPageResult
		' Starting as CancelWizard means a cancel without a flow still reports it.
		Result.Result = ResultCode.CancelWizard
		' this wizard metadata control allow better client wizard GUI custom features likethis
		' Mark the GoTo window to blank to tell the wizard form that this is the last page and
		' processing is the last step of this wizard.
		' This allow user commands that may lead to hide GoTo buttons and only display finish button for instance
		' especially in the case of single step wizards.

		' pay cancel special care here
		' close option is automatic in strict sense here
		' but program logic (such as cahnges have been done in app and have to rollback those changes before canceling should go here )
		Try
			' Only RunProcessFlow and CloseAndRunProcessFlow run a flow, and only when
			' CancelProcessFlowID is positive. Every other mode returns CancelWizard with no flow.
			Select Case WizardPage.Wizard.CancelMode
				Case Wizard.WizardCancelMode.RunProcessFlow, Wizard.WizardCancelMode.CloseAndRunProcessFlow
					' allow run cancel when one of these two options enabled
					' by running this process, user can handle UI layer action for cancel (such as UI form dispose etc)
					' in many cases, cancel also means other things such as changes have been done by code at the logic layer and these have to be rolledback
					'    then run a process flow here to handle the logic layer operations
					If WizardPage.Wizard.CancelProcessFlowID > 0 Then
						Me.RunProcessFlowEx(WizardPage.Wizard, GE, Result, WizardPage.Wizard.CancelProcessFlowID, ViewID, PromptData, SelectedRecordIDs)
					End If
					If Result.Result <> ResultCode.InternalError Then
						' set final code not that the cancel process flow below may overrite this value sometime
						Result.Result = ResultCode.CancelWizard
					End If

				Case Else


			End Select
		Catch ex As Exception
			ExceptionManager.Publish(ex)
		End Try
		Return Result
	End Function

	Protected Overridable Function RunProcessFlow(ByVal Wizard As Wizard, ByVal GE As ZalleviaGenericEntityBase, ByVal Result As WizardPageResult, ByVal ProcessFlowID As Long) As Boolean
		Return RunProcessFlow(Wizard, GE, Result, ProcessFlowID, Nothing)
	End Function

	Protected Overridable Function RunProcessFlow(ByVal Wizard As Wizard, ByVal GE As ZalleviaGenericEntityBase, ByVal Result As WizardPageResult, ByVal ProcessFlowID As Long, ByVal ParamArray SelectedItems() As Object) As Boolean

		Dim itemprompt As String() = Nothing
		Dim itemids As Long() = Nothing
		If Not SelectedItems Is Nothing AndAlso SelectedItems.Length > 0 Then
			itemids = New Long(SelectedItems.Length - 1) {}
			For i As Integer = 0 To SelectedItems.Length - 1
				If IsNumeric(SelectedItems(i)) Then
					itemids(i) = CLng(SelectedItems(i))
				End If
			Next
		End If

		Return RunProcessFlowEx(Wizard, GE, Result, ProcessFlowID, -1, itemprompt, itemids)

	End Function
	Protected Overridable Function RunProcessFlowEx(ByVal Wizard As Wizard, ByVal GE As ZalleviaGenericEntityBase, ByVal Result As WizardPageResult, ByVal ProcessFlowID As Long, ByVal ViewID As Long, ByVal PromptData() As String, ByVal SelectedRecordIDs() As Long) As Boolean
		' this can be defined by user to allow runnig special code by callign the code and passing any
		' previous data manipulated by the wizard such as the GE object the wizard is always working with
		' or some values returned inside the WizardPageResult object
		' client can actually substitue running one single process and moving all these operations inside this process flow
		' logic instead of doing most or all of these tasks in client GUI code or in multiple process flow logic steps

		Dim ctx As ZalleviaContext
		Dim flowResult As ProcessFlowResult
		Dim itemid As Object()
		Dim i As Integer

		Try
			ctx = New ZalleviaContext
			itemid = New Object() {}
			If Not SelectedRecordIDs Is Nothing AndAlso SelectedRecordIDs.Length > 0 Then
				' This is a boxed copy, so {5, 7} becomes an Object array of two Long values. A
				' non-Nothing empty array is still passed, as an empty Object array.
				itemid = New Object(SelectedRecordIDs.Length - 1) {}
				For i = 0 To SelectedRecordIDs.Length - 1
					itemid(i) = SelectedRecordIDs(i)
				Next
			End If

			ctx.Properties.AddProperty("GE", GE)
			' The same Result object is handed to the flow, so the flow sets Result.Result and
			' GoToPageCode directly. The success branch below never changes Result.Result.
			ctx.Properties.AddProperty("Result", Result)
			ctx.Properties.AddProperty("Application", Me.Application)
			ctx.Properties.AddProperty("DataAction", DataAction)
			ctx.Properties.AddProperty("ViewID", ViewID)
			If Not IsNothing(PromptData) Then
				ctx.Properties.AddProperty("PromptData", PromptData)
			End If
			If Not IsNothing(SelectedRecordIDs) Then
				ctx.Properties.AddProperty("SelectedRecordIDs", itemid)
			End If
			flowResult = ProcessFlowEngine.ExecuteProcessFlow(Me.Application, ProcessFlowID, Nothing, ctx, True)
			' Or and OrElse share precedence and group left to right, so this reads (IsSuccess Or
			' no result code) OrElse empty result code. Only a failed flow that also returns a
			' non-empty result code takes the error branch.
			If flowResult.IsSuccess Or IsNothing(flowResult.ResultCode) OrElse flowResult.ResultCode.Length <= 0 Then
				' updated the code to be happy with success or no result code
				' with success, these results can be optional in the case of success only
				If Not flowResult.UserErrorMessage Is Nothing AndAlso flowResult.UserErrorMessage.Length > 0 Then
					' On success the message replaces any earlier UserMessage rather than
					' appending to it, and UserErrorMessage wins over ErrorMessage.
					Result.UserMessage = flowResult.UserErrorMessage
				ElseIf Not flowResult.ErrorMessage Is Nothing AndAlso flowResult.ErrorMessage.Length > 0 Then
					Result.UserMessage = flowResult.ErrorMessage
				End If
				Return True
			Else
				' explicit error and at least result code is set
				Result.Result = ResultCode.InternalError
				' On failure the text is appended, so messages set earlier by the flow stay in
				' front.
				Result.UserMessage &= "Process flow returns failure status message. Process flow returns result code: " & flowResult.ResultCode
				If Not flowResult.UserErrorMessage Is Nothing AndAlso flowResult.UserErrorMessage.Length > 0 Then
					Result.UserMessage &= (vbCrLf & flowResult.UserErrorMessage)
				ElseIf Not flowResult.ErrorMessage Is Nothing AndAlso flowResult.ErrorMessage.Length > 0 Then
					Result.UserMessage &= (vbCrLf & flowResult.ErrorMessage)
				End If
				Return False
			End If
		Catch ex As Exception
			' After a published exception the function returns False, the default Boolean, and
			' Result carries InternalError and the exception's message.
			ExceptionManager.Publish(ex)
			Result.UserMessage = IIf(Len(Result.UserMessage) > 0, Result.UserMessage & vbCrLf & vbCrLf, "").ToString & ex.Message
			Result.DisplayUserMessage = True
			Result.Result = ResultCode.InternalError
		End Try

	End Function

	Protected Overridable Sub RunProcessFlow(ByVal Wizard As Wizard, ByVal GE As ZalleviaGenericEntityBase, ByVal Result As ProcessFlowResult, ByVal ProcessFlowID As Long, ByVal ParamArray SelectedItems() As Object)
		Dim itemprompt As String() = Nothing
		Dim itemids As Long() = Nothing
		If Not SelectedItems Is Nothing AndAlso SelectedItems.Length > 0 Then
			itemids = New Long(SelectedItems.Length - 1) {}
			For i As Integer = 0 To SelectedItems.Length - 1
				If IsNumeric(SelectedItems(i)) Then
					itemids(i) = CLng(SelectedItems(i))
				End If
			Next
		End If

		Me.RunProcessFlowEx(Wizard, GE, Result, ProcessFlowID, -1, itemprompt, itemids)

	End Sub
	Protected Overridable Sub RunProcessFlowEx(ByVal Wizard As Wizard, ByVal GE As ZalleviaGenericEntityBase, ByVal Result As ProcessFlowResult, ByVal ProcessFlowID As Long, ByVal ViewID As Long, ByVal PromptData() As String, ByVal SelectedRecordIDs() As Long)

		Try
			' this can be defined by user to allow runnig special code by callign the code and passing any
			' previous data manipulated by the wizard such as the GE object the wizard is always working with
			' or some values returned inside the WizardPageResult object
			' client can actually substitue running one single process and moving all these operations inside this process flow
			' logic instead of doing most or all of these tasks in client GUI code or in multiple process flow logic steps
			Dim ctx As New ZalleviaContext
			Dim flowResult As ProcessFlowResult
			ctx.Properties.AddProperty("GE", GE)
			ctx.Properties.AddProperty("Application", Me.Application)
			ctx.Properties.AddProperty("DataAction", DataAction)
			ctx.Properties.AddProperty("ViewID", ViewID)
			If Not IsNothing(PromptData) Then
				ctx.Properties.AddProperty("PromptData", PromptData)
			End If
			If Not IsNothing(SelectedRecordIDs) Then
				' This variant passes the Long array itself, while the WizardPageResult variant
				' passes a boxed Object copy. Result is not placed in the context here; only three
				' fields are copied back afterwards.
				ctx.Properties.AddProperty("SelectedRecordIDs", SelectedRecordIDs)
			End If
			flowResult = ProcessFlowEngine.ExecuteProcessFlow(Me.Application, ProcessFlowID, Nothing, ctx, True)
			Result.ErrorMessage = flowResult.ErrorMessage
			Result.IsSuccess = flowResult.IsSuccess
			Result.UserErrorMessage = flowResult.UserErrorMessage

		Catch ex As Exception
			ExceptionManager.Publish(ex)
		End Try

	End Sub

	Protected Overridable Sub RunWizardLevelProcessFlow(ByVal Wizard As Wizard, ByVal GE As ZalleviaGenericEntityBase, ByVal Result As WizardPageResult, ByVal Type As WizardPage.PageMovementType)
		Dim processflowid As Long
		Try
			' Every type other than Finish uses the cancel flow ID. The result code is set only
			' when the flow reports success.
			If Type = WizardPage.PageMovementType.Finish Then
				processflowid = Wizard.FinishProcessFlowID
			Else
				processflowid = Wizard.CancelProcessFlowID
			End If
			If Me.RunProcessFlow(Wizard, GE, Result, processflowid) Then
				If Type = WizardPage.PageMovementType.Finish Then
					Result.Result = ResultCode.FinishWizard
				Else
					Result.Result = ResultCode.CancelWizard
				End If
			End If
		Catch ex As Exception
			ExceptionManager.Publish(ex)
		End Try

	End Sub

	Protected Overridable Sub SaveGEData(ByVal GE As ZalleviaGenericEntityBase, ByVal Result As WizardPageResult)
		' On failure GE.LastError replaces any earlier UserMessage.
		If GE.Save(False) Then
			Result.Result = ResultCode.FinishWizard
		Else
			Result.Result = ResultCode.InternalError
			Result.UserMessage = GE.LastError
		End If
	End Sub

	Public Overridable Function RunPageLevelProcessFlow(ByVal WizardPage As WizardPage, ByVal ProcessFlow As WizardPageProcessFlow, ByVal GE As ZalleviaGenericEntityBase, ByRef GoToPage As WizardPage) As WizardPageResult
		Return RunPageLevelProcessFlow(WizardPage, ProcessFlow, GE, GoToPage, Nothing)
	End Function
	Public Overridable Function RunPageLevelProcessFlow(ByVal WizardPage As WizardPage, ByVal ProcessFlow As WizardPageProcessFlow, ByVal GE As ZalleviaGenericEntityBase, ByRef GoToPage As WizardPage, ByVal ParamArray SelectedItems() As Object) As WizardPageResult

		Dim itemprompt As String() = Nothing
		Dim itemids As Long() = Nothing
		If Not SelectedItems Is Nothing AndAlso SelectedItems.Length > 0 Then
			itemids = New Long(SelectedItems.Length - 1) {}
			For i As Integer = 0 To SelectedItems.Length - 1
				If IsNumeric(SelectedItems(i)) Then
					itemids(i) = CLng(SelectedItems(i))
				End If
			Next
		End If

		Return RunPageLevelProcessFlowEx(WizardPage, ProcessFlow, GE, GoToPage, -1, itemprompt, itemids)

	End Function
	Public Overridable Function RunPageLevelProcessFlowEx(ByVal WizardPage As WizardPage, ByVal ProcessFlow As WizardPageProcessFlow, ByVal GE As ZalleviaGenericEntityBase, ByRef GoToPage As WizardPage, ByVal ViewID As Long, ByVal PromptData() As String, ByVal SelectedRecordIDs() As Long) As WizardPageResult
		' running page level process flow is similar to running wizard level process flow

		Dim result As New WizardPageResult
		Dim umsg As UserMessageAction
		Dim pageprcact As WizardPageProcessFlowMessageBoxButtonAction


		If ProcessFlow.MessageBoxButtonActions.Count > 0 Then

			' restructure process flow results buttons
			For Each pageprcact In ProcessFlow.MessageBoxButtonActions
				umsg = New UserMessageAction

				' transfer data bertweent two CLS obejcts with othe info with types 
				' defined deep in AptifAction control
				umsg.Button = CType(pageprcact.MessageBoxButtonID, WizardMessageBoxButton)
				' Enum.Parse ignores case, so "continuetospecifiedpage" maps to
				' ContinueToSpecifiedPage. A name that is not in ResultCode throws, and with no
				' Try in this method the exception goes to the caller.
				umsg.Action.Result = CType(System.Enum.Parse(GetType(ResultCode), pageprcact.ResultCode, True), ResultCode)
				umsg.Action.GoToPageCode = pageprcact.GoToPageCode
				If umsg.Action.Result = ResultCode.DisplayEntityRecord Then
					umsg.Action.DisplayEntityRecord = True
					umsg.Action.DisplayEntityRecordParameters.UseEntityGE = pageprcact.DisplayEntityRecordUseEntityGE
					umsg.Action.DisplayEntityRecordParameters.Entity = pageprcact.DisplayEntityRecordEntity
					umsg.Action.DisplayEntityRecordParameters.RecordID = pageprcact.DisplayEntityRecordID
				End If
				' Actions are keyed by button, one entry per configured button action.
				result.UserMessageParameters.Actions.Add(umsg.Button, umsg)
			Next
		End If
		' The button actions are attached before the flow runs, so the flow sees them on the same
		' result object it receives as the Result context property.
		RunProcessFlowEx(WizardPage.Wizard, GE, result, ProcessFlow.ProcessFlowID, ViewID, PromptData, SelectedRecordIDs)

		' GoToPage is written only for ContinueToSpecifiedPage; otherwise the caller's value
		' stays.
		If result.Result = ResultCode.ContinueToSpecifiedPage Then
			GoToPage = WizardPage.Wizard.FindPage(result.GoToPageCode)
		End If

		' have result actions mapped what would be available to handle the action if any but not override metadata changes although this metadata can be forcefully locked
		' in wizard to allow dependent information only to be usedby the UI layer
		Return result

	End Function


End Class
