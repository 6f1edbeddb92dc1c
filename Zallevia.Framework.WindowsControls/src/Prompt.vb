Imports System.Text.RegularExpressions
Imports Zallevia.Framework.DataServices

''' <summary>
''' Asks the user for the values that a view's SQL prompts for: each &lt;PROMPT …&gt;Caption&lt;/PROMPT&gt;
''' tag is replaced by the value given for its caption (quotes doubled when the tag stands inside
''' quotes).
''' </summary>
Public Class Prompt
    Private Shared ReadOnly PromptTag As New Regex("<PROMPT(?<options>[^>]*)>(?<caption>.*?)</PROMPT>", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
    Private ReadOnly _owner As Control

    Public Property UserCredential As UserCredentials

    Public Sub New(ByVal owner As Control)
        _owner = owner
    End Sub

    ''' <summary>The SQL with the values filled in; "" when the user cancels.</summary>
    Public Function ProcessPrompts(ByVal sql As String) As String
        Dim cancelled As Boolean
        Dim result = PromptTag.Replace(sql,
            Function(m)
                If cancelled Then Return ""
                Dim caption = Regex.Replace(m.Groups("caption").Value.Trim(), "\s{2,}", " ")
                Dim value = InputBox(caption, _owner.Text)
                If value = "" Then cancelled = True
                Dim quoted = m.Index > 0 AndAlso sql.Substring(Math.Max(0, m.Index - 2), Math.Min(2, m.Index)).Contains("'")
                Return If(quoted, value.Replace("'", "''"), value)
            End Function)
        Return If(cancelled, "", result)
    End Function
End Class
