' Thrown when an asynchronous data operation is started while another runs: a small working replacement written for this project.
Namespace DataServices

  Public Class ZalleviaDataAsyncOperationInProgressException
    Inherits Exception

    Public Sub New()
      MyBase.New("An asynchronous data operation is already in progress.")
    End Sub
  End Class

End Namespace
