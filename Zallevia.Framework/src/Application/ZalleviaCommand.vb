' The named values that a part hands to the actions and wizards it starts: a small working replacement written for this project.
Namespace Application

  Public Class ZalleviaCommand
    Public Const VIEW_SQL_PARAM As String = "ViewSQL"
    Public Const BASE_VIEW_PARAM As String = "BaseView"

    Public ReadOnly Property Parameters As New ZalleviaCommandParameters
  End Class

  ''' <summary>Values by name; a missing name reads as Nothing.</summary>
  Public Class ZalleviaCommandParameters
    Private ReadOnly _values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

    Public Sub Add(value As Object, name As String)
      _values(name) = value
    End Sub

    Public Sub Remove(name As String)
      _values.Remove(name)
    End Sub

    Default Public Property Item(name As String) As Object
      Get
        Dim value As Object = Nothing
        _values.TryGetValue(name, value)
        Return value
      End Get
      Set(value As Object)
        _values(name) = value
      End Set
    End Property
  End Class

End Namespace
