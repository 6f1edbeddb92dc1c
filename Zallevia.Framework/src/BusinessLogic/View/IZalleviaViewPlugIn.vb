Imports System.Drawing.Printing
Imports Zallevia.Framework.Application

Namespace BusinessLogic.View

  ''' <summary>A control that shows a view inside the shell: configured with the application, it tells the shell of changes.</summary>
  Public Interface IZalleviaViewPlugIn
    Delegate Sub ViewAddedEventHandler()
    Delegate Sub ViewDeletedEventHandler()
    Delegate Sub ViewModifiedEventHandler()
    Delegate Sub ViewRefreshedEventHandler()
    Delegate Sub NodeSelectedEventHandler()
    ''' <summary>
    ''' NodeChanged is the one event that carries data: the node that changed and the caption to
    ''' show for it. Every other event takes no arguments.
    ''' </summary>
    Delegate Sub NodeChangedEventHandler(node As NodeInfo, caption As String)
    Delegate Sub NodeAddedEventHandler()
    Delegate Sub NodeRemovedEventHandler()

    ''' <summary>
    ''' Each event uses the delegate of the same stem declared above, so a host's handlers must
    ''' match those signatures.
    ''' </summary>
    Event ViewAdded As ViewAddedEventHandler
    Event ViewDeleted As ViewDeletedEventHandler
    Event ViewModified As ViewModifiedEventHandler
    Event ViewRefreshed As ViewRefreshedEventHandler
    Event NodeSelected As NodeSelectedEventHandler
    Event NodeChanged As NodeChangedEventHandler
    Event NodeAdded As NodeAddedEventHandler
    Event NodeRemoved As NodeRemovedEventHandler

    Sub Config(app As ZalleviaApplication, viewTypeID As Long)
    ReadOnly Property SupportsSelectAll As Boolean
    ReadOnly Property PageSettings As PageSettings
    ReadOnly Property PrinterSettings As PrinterSettings
    ''' <summary>
    ''' ShowPageSetup and ShowPrintPreview pair with SupportsPageSetup and SupportsPrintPreview
    ''' below, flags a host can read before offering either command.
    ''' </summary>
    Sub ShowPageSetup()
    Sub ShowPrintPreview()
    ReadOnly Property SupportsPageSetup As Boolean
    ReadOnly Property SupportsPrintPreview As Boolean
  End Interface

End Namespace
