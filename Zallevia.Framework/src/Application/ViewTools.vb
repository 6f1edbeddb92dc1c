' A small working replacement for the framework's view tool types (IZalleviaAction, NodeInfo, NodeType,
' ViewExecutionException), written for this project from the list view's calls.
Imports System.Collections.Specialized

Namespace Application

  ''' <summary>A toolbar action of an entity: it acts on the selected records of a view.</summary>
  Public Interface IZalleviaAction
    Sub DoAction(app As ZalleviaApplication, entityID As Long, viewID As Long, ids As Object())
  End Interface

  Public Enum NodeType
    View
  End Enum

  ''' <summary>A node of the navigation tree that a view plug-in reports as changed.</summary>
  Public Class NodeInfo
    Public ReadOnly Property NodeType As NodeType
    Public ReadOnly Property ID As Long
    Public Property Loaded As Boolean

    Public Sub New(type As NodeType, id As Long)
      NodeType = type
      Me.ID = id
    End Sub
  End Class

  ''' <summary>A view could not be run, printed or exported; AdditionalInformation says with what.</summary>
  Public Class ViewExecutionException
    Inherits Exception

    Public ReadOnly Property AdditionalInformation As New NameValueCollection

    Public Sub New(message As String)
      MyBase.New(message)
    End Sub
  End Class

End Namespace
