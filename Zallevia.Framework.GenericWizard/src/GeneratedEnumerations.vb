' Defines the shared enumerations for message box buttons, icons and styles, and the result codes
' that decide what follows a wizard step.
Imports Microsoft.VisualBasic

Public Enum WizardMessageBoxButton
		Ok = 1
		Yes = 2
		No = 3
		Cancel = 4
End Enum

Public Enum ResultCode
		NoPageChange = 0
		ContinueToSpecifiedPage = 1
		FinishWizard = 2
		CancelWizard = 3
		ShowHelp = 4
		DisplayUserMessage = 5
		DisplayEntityRecord = 6
		RunProcessFlow = 7
		FinishWizardAndDisplayUserMessage = 8
		FinishWizardAndDisplayEntityRecord = 9
		''' <summary>
		''' InternalError is the only negative value in ResultCode.
		''' </summary>
		InternalError = -1
End Enum

Public Enum UserMessageBoxIcon
		NoImage = 0
		Information = 1
		Confirmation = 2
End Enum

Public Enum UserMessageBoxStyle
		OkOnly = 0
		OkCancel = 1
		YesNo = 2
		YesNoCancel = 3
End Enum
