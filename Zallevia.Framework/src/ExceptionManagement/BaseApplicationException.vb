' The base of the parts' own exceptions: a small working replacement written for this project.
Imports System.Runtime.Serialization

Namespace ExceptionManagement

  <Serializable>
  Public Class BaseApplicationException
    Inherits Exception

    Public Sub New(message As String)
      MyBase.New(message)
    End Sub

    Public Sub New(errorNumber As Integer, severity As Integer, message As String)
      MyBase.New(message)
    End Sub

    Public Sub New(errorNumber As Integer, severity As Integer, message As String, inner As Exception)
      MyBase.New(message, inner)
    End Sub

    Protected Sub New(info As SerializationInfo, context As StreamingContext)
      MyBase.New(info, context)
    End Sub
  End Class

End Namespace
