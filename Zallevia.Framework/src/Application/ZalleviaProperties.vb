Namespace Application

  ''' <summary>Named values; a missing name reads as Nothing.</summary>
  Public Class ZalleviaCollection
    Private ReadOnly _values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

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

  ''' <summary>A bag of named values, as process-flow steps and form templates are handed them.</summary>
  Public Class ZalleviaProperties
    Inherits ZalleviaCollection

    Public Sub AddProperty(name As String, value As Object)
      Item(name) = value
    End Sub

    Public Function GetProperty(name As String) As Object
      Return Item(name)
    End Function
  End Class

  ''' <summary>The state handed to a process flow and shared by its steps.</summary>
  Public Class ZalleviaContext
    Public ReadOnly Property Properties As New ZalleviaProperties
  End Class

  ''' <summary>An item shown by its text that carries data, such as a tool's action.</summary>
  Public Class ListItem
    Public Property Text As String
    Public Property Data As Object

    Public Sub New(text As String)
      Me.Text = text
    End Sub

    Public Overrides Function ToString() As String
      Return Text
    End Function
  End Class

  ''' <summary>Compares names as the framework does: as text, ignoring case and outer spaces.</summary>
  Public NotInheritable Class Equality
    Private Sub New()
    End Sub

    Public Shared Shadows Function Equals(a As Object, b As Object) As Boolean
      Return String.Equals(Convert.ToString(a).Trim(), Convert.ToString(b).Trim(), StringComparison.OrdinalIgnoreCase)
    End Function
  End Class

  ''' <summary>An entity's extension of its list views: it adds its own menu items.</summary>
  Public Interface IZalleviaViewExtension
    Sub Config(app As ZalleviaApplication, view As Control)
    Sub Attach(menu As MenuItem)
  End Interface

End Namespace
