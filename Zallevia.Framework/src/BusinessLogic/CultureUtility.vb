Imports Zallevia.Framework.DataServices

Namespace BusinessLogic

  ''' <summary>Localised text from the CultureStrings table for the user's culture.</summary>
  Public NotInheritable Class CultureUtility
    Private Sub New()
    End Sub

    Private Shared Function Lookup(where As String, key As Object, cultureID As Integer, credentials As UserCredentials) As String
      If cultureID < 0 Then Return Nothing
      Dim data As New DataAction(credentials)
      Dim rows = data.GetDataTableParametrized("SELECT Text FROM CultureStrings WHERE " & where & " = @Key AND CultureID = @Culture", CommandType.Text,
        {data.GetDataParameter("@Key", If(TypeOf key Is String, SqlDbType.NVarChar, SqlDbType.BigInt), key),
         data.GetDataParameter("@Culture", SqlDbType.Int, cultureID)}).Rows
      Return If(rows.Count = 0, Nothing, CStr(rows(0)(0)))
    End Function

    ''' <summary>The text for the key in the user's culture, else the given text.</summary>
    Public Shared Function GetCultureLocal(key As String, defaultText As String, credentials As UserCredentials) As String
      Return If(Lookup("StringKey", key, credentials.CultureID, credentials), defaultText)
    End Function

    ''' <summary>The text for the key (the text itself) in that culture, else the text.</summary>
    Public Shared Function GetCultureLocal(text As String, cultureID As Integer, credentials As UserCredentials) As String
      Return If(Lookup("StringKey", text, cultureID, credentials), text)
    End Function

    ''' <summary>The culture string's text in that culture; empty when it has none.</summary>
    Public Shared Function GetCultureLocal(cultureStringID As Long, cultureID As Integer, credentials As UserCredentials) As String
      Return If(Lookup("CultureStringID", cultureStringID, cultureID, credentials), "")
    End Function
  End Class

End Namespace
