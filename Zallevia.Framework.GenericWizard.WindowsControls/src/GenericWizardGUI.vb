Imports Zallevia.Framework.Application

''' <summary>Runs a wizard in the wizard form, as a record tool of a list view does.</summary>
Public Class GenericWizardGUI

    ''' <summary>The wizard to run.</summary>
    Public Property WizardId As Long

    ''' <summary>Opens the wizard form on the view's selected records and shows the wizard.</summary>
    Public Overridable Sub DoAction(ByVal ApplicationObject As ZalleviaApplication, ByVal SourceEntityID As Long, ByVal ViewID As Long, ByVal SelectedItems As Object())
        Dim form As New GenericWizardForm()
        form.ViewID = ViewID
        form.SelectedItems = SelectedItems
        form.ConfigAndShow(ApplicationObject, WizardId, SourceEntityID)
    End Sub

End Class
