' Shared texts and the invalid-view exception of the application layer: a small working replacement written for this project.
Namespace Application

  Public NotInheritable Class Constants
    Private Sub New()
    End Sub

    Public Shared Function RecordPermissionDeniedMessage(entityName As String, action As String) As String
      Return "You do not have permission to " & LCase(action) & " " & entityName & " records."
    End Function
  End Class

  Public Class ZalleviaApplicationInvalidViewException
    Inherits Exception

    Public Sub New(message As String)
      MyBase.New(message)
    End Sub
  End Class

End Namespace
