Imports Zallevia.Framework.BusinessLogic
Imports Zallevia.Framework.DataServices

Namespace Application

  ''' <summary>Message boxes whose text and caption may come from the culture strings.</summary>
  Public NotInheritable Class ZalleviaMessageBox
    ''' <summary>
    ''' There are only shared members, so no instance is made.
    ''' </summary>
    Private Sub New()
    End Sub

    Public Shared Function ShowMsgBox(message As String, style As MsgBoxStyle, caption As String) As MsgBoxResult
      Return MsgBox(message, style, caption)
    End Function

    Public Shared Function ShowMsgBox(credentials As UserCredentials, message As String, style As MsgBoxStyle, caption As String) As MsgBoxResult
      Return MsgBox(message, style, caption)
    End Function

    Public Shared Function ShowInputBox(credentials As UserCredentials, prompt As String, title As String, defaultText As String) As String
      ' InputBox gives an empty string when the user cancels.
      Return InputBox(prompt, title, defaultText)
    End Function

    Public Shared Sub Show(message As String)
      MsgBox(message)
    End Sub

    Public Shared Function CultureMsgBox(message As String, credentials As UserCredentials, style As MsgBoxStyle, caption As String) As MsgBoxResult
      Return MsgBox(message, style, caption)
    End Function

    Public Shared Function CultureMsgBox(key As String, defaultText As String, credentials As UserCredentials, style As MsgBoxStyle,
                                         caption As String, captionKey As String, Optional args As String() = Nothing) As MsgBoxResult
      ' The key is looked up in the user's culture, with defaultText as the fallback.
      Dim text = CultureUtility.GetCultureLocal(key, defaultText, credentials)
      ' Arguments are filled in after localisation, so a translated text must carry the same
      ' {0}-style placeholders. For example, "Deleted {0} rows" with {"3"} gives "Deleted 3 rows".
      If args IsNot Nothing Then text = String.Format(text, args)
      ' The caption is localised separately by captionKey and falls back to caption.
      Return MsgBox(text, style, CultureUtility.GetCultureLocal(captionKey, caption, credentials))
    End Function
  End Class

End Namespace
