Namespace ExceptionManagement

  ''' <summary>Logs the exceptions that the framework and its parts catch; it never throws.</summary>
  Public NotInheritable Class ExceptionManager
    Private Sub New()
    End Sub

    Public Shared Sub Publish(ex As Exception)
      Try
        Trace.TraceError(ex.ToString())
        Console.Error.WriteLine("[Zallevia] " & ex.ToString())
      Catch
      End Try
    End Sub
  End Class

End Namespace
