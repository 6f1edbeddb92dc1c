' A small working replacement for the framework's digital dashboard contracts, written for this project
' from the list view's calls.
Imports Zallevia.Framework.Application
Imports Zallevia.Framework.BusinessLogic.GenericEntity

Namespace DigitalDashboard

  Public Enum DashboardMode
    Run
    Design
  End Enum

  Public Enum ComponentState
    Unknown
    Loaded
  End Enum

  Public Enum ComponentOrientation
    Horizontal
    Vertical
  End Enum

  ''' <summary>The part of a dashboard that hosts components.</summary>
  Public Interface IDashboardArea
  End Interface

  ''' <summary>A part placed on a dashboard; its settings are in Properties before Config runs.</summary>
  Public Interface IDashboardComponent
    Sub Config(app As ZalleviaApplication, area As IDashboardArea, partID As Long, orientation As ComponentOrientation)
    ReadOnly Property ID As Long
    Property Mode As DashboardMode
    ReadOnly Property Properties As ZalleviaProperties
    Property State As ComponentState
  End Interface

  ''' <summary>The page that edits a dashboard part's settings, kept as sub-type records of the part.</summary>
  Public Interface IDashboardPropPage
    Sub Config(app As ZalleviaApplication)
    Sub LoadProperties(part As ZalleviaGenericEntityBase)
    Sub SaveProperties()
  End Interface

End Namespace
