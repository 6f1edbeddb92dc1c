Namespace Application

  ''' <summary>A listener for global messages: it receives those sent on one of its filters.</summary>
  Public Class ZalleviaMessage
    Private ReadOnly _filters As New List(Of String)

    Public Event MessageReceived(Filter As String, Message As String)

    Public NotInheritable Class ZalleviaMessagingConstants
      ''' <summary>Sent, as filter and message, when the user logs out.</summary>
      Public Const LOGOUT As String = "LOGOUT"
    End Class

    Public Sub AddFilter(filter As String)
      SyncLock _filters
        _filters.Add(filter)
      End SyncLock
    End Sub

    Public Sub ClearFilters()
      SyncLock _filters
        _filters.Clear()
      End SyncLock
    End Sub

    Friend Sub Deliver(filter As String, message As String)
      Dim listening As Boolean
      SyncLock _filters
        listening = _filters.Exists(Function(f) String.Equals(f, filter, StringComparison.OrdinalIgnoreCase))
      End SyncLock
      If listening Then RaiseEvent MessageReceived(filter, message)
    End Sub
  End Class

  ''' <summary>Hands each message sent in this process to the registered listeners whose filter matches.</summary>
  Public Class MessageCoordinator
    Private ReadOnly _listeners As New List(Of ZalleviaMessage)

    Public Sub RegisterListener(listener As ZalleviaMessage)
      SyncLock _listeners
        If Not _listeners.Contains(listener) Then _listeners.Add(listener)
      End SyncLock
    End Sub

    Public Sub UnRegisterListener(listener As ZalleviaMessage)
      SyncLock _listeners
        _listeners.Remove(listener)
      End SyncLock
    End Sub

    Public Sub SendMessage(filter As String, message As String)
      Dim listeners As ZalleviaMessage()
      SyncLock _listeners
        listeners = _listeners.ToArray()
      End SyncLock
      ' A listener that fails is logged, so that the sender and the other listeners go on.
      For Each listener In listeners
        Try
          listener.Deliver(filter, message)
        Catch ex As Exception
          ExceptionManagement.ExceptionManager.Publish(ex)
        End Try
      Next
    End Sub
  End Class

End Namespace
