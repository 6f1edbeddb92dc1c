' The owner hides these strings from readers; no decoder is written: Decode returns its argument unchanged.
Namespace Global
    Friend NotInheritable Class StringLookup
        Shared Function Decode(s As String) As String
            Return s
        End Function
    End Class
End Namespace
