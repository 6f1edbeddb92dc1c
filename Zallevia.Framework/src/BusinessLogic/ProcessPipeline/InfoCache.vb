Imports Zallevia.Framework.Application

Namespace BusinessLogic.ProcessPipeline

  Public Class ProcessFlowInfo
    Public Property ID As Long
    Public Property Name As String
  End Class

  ''' <summary>Metadata items by type and ID.</summary>
  Public NotInheritable Class InfoCache
    Private Sub New()
    End Sub

    ''' <summary>A process flow's info, or Nothing when no flow has that ID.</summary>
    Public Shared Function ItemInfo(type As Type, id As Long, refresh As Boolean, app As ZalleviaApplication) As Object
      If type IsNot GetType(ProcessFlowInfo) Then Return Nothing
      Dim rows = app.Query("SELECT Name FROM ProcessFlows WHERE ID = @ID", {app.Parameter("@ID", id)}).Rows
      Return If(rows.Count = 0, Nothing, New ProcessFlowInfo With {.ID = id, .Name = CStr(rows(0)(0))})
    End Function
  End Class

End Namespace
