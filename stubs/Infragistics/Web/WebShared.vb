' Small stand-in for Infragistics.WebUI.Shared (the Cursors enum), written for this project from its callers in 001.
Namespace Infragistics.WebUI.Shared

    ''' <summary>Hand renders as "cursor:pointer".</summary>
    Public Enum Cursors
        NotSet
        Hand
    End Enum

End Namespace
