Namespace Application

  ''' <summary>A bag of named values; a missing name reads as Nothing.</summary>
  Public Class ZalleviaProperties
    Private ReadOnly _values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

    Public Sub AddProperty(name As String, value As Object)
      _values(name) = value
    End Sub

    Public Function GetProperty(name As String) As Object
      Dim value As Object = Nothing
      _values.TryGetValue(name, value)
      Return value
    End Function

    Default Public Property Item(name As String) As Object
      Get
        Return GetProperty(name)
      End Get
      Set(value As Object)
        AddProperty(name, value)
      End Set
    End Property
  End Class

  ''' <summary>The state handed to a process flow and shared by its steps.</summary>
  Public Class ZalleviaContext
    Public ReadOnly Property Properties As New ZalleviaProperties
  End Class

End Namespace
