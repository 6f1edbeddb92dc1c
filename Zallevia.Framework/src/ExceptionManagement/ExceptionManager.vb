Imports System.Collections.Specialized
Imports Zallevia.Framework.DataServices

Namespace ExceptionManagement

  ''' <summary>Logs the exceptions that the framework and its parts catch; it never throws.</summary>
  Public NotInheritable Class ExceptionManager
    Private Sub New()
    End Sub

    Public Shared Sub Publish(ex As Exception)
      Write(ex.ToString())
    End Sub

    ''' <summary>Logs the exception with the extra values, one "name = value" line each.</summary>
    Public Shared Sub Publish(ex As Exception, extra As NameValueCollection)
      Write(ex.ToString() & String.Concat(extra.AllKeys.Select(Function(k) vbCrLf & "  " & k & " = " & extra(k))))
    End Sub

    ''' <summary>Logs the exception and shows its message over the control's form.</summary>
    Public Shared Sub PublishAndDisplayException(control As Control, ex As Exception, Optional info As Object = Nothing, Optional credentials As UserCredentials = Nothing)
      Publish(ex)
      MessageBox.Show(control, ex.Message, MessageBoxCaption(control), MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    ''' <summary>The caption of the control's form; the program's name when it has none.</summary>
    Public Shared Function MessageBoxCaption(control As Control) As String
      Dim form = control?.FindForm()
      Return If(form Is Nothing OrElse form.Text = "", System.Windows.Forms.Application.ProductName, form.Text)
    End Function

    Private Shared Sub Write(text As String)
      Try
        Trace.TraceError(text)
        Console.Error.WriteLine("[Zallevia] " & text)
      Catch
      End Try
    End Sub
  End Class

End Namespace
