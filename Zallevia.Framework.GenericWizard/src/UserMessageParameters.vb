''' <summary>
'''   Object used to display messages to an user within the context of the GenericWizard.
''' </summary>
''' <remarks>
'''   uses the same functionalitly as the ZalleviaApplication Uiservices DisplayUserMessage method
''' </remarks>
Public Class UserMessageParameters
    ''' <summary>
    '''   Type of buttons that should be displayed inside the message.
    ''' </summary>
    Public MessageBoxStyle As UserMessageBoxStyle = UserMessageBoxStyle.OkOnly
    ''' <summary>
    '''   Indicates the types of image that will appear in the message box.
    ''' </summary>
    Public MessageBoxIcon As UserMessageBoxIcon = UserMessageBoxIcon.NoImage

    ''' <summary>
    '''   Message that will be displayed to the user.
    ''' </summary>
    Public Message As String

    ''' <summary>
    '''   Caption of the message box.
    ''' </summary>
    Public Caption As String

    ''' <summary>
    '''   The UserMessageAction object define what action should be taken depending on which button the user chooses on the message box.
    ''' </summary>
    ''' <remarks>For each button in the message box, a new action must be specified</remarks>
    Public Actions As New Dictionary(Of WizardMessageBoxButton, UserMessageAction)
End Class
''' <summary>
'''   Defines the action that should be taken on the Wizard if a determined button is chosen by the user in the UserIterface.
''' </summary>
Public Class UserMessageAction

    ''' <summary>
    '''   Button taken by the user.
    ''' </summary>
    Public Button As WizardMessageBoxButton

    ''' <summary>
    '''   Action that the Wizard should take it. 
    ''' </summary>
    Public Action As New WizardPageResult
End Class
