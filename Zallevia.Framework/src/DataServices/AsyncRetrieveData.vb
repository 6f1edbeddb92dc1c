Imports System.Threading

Namespace DataServices

  Public Delegate Sub DataReaderCallback(state As Integer, reader As IDataReader, errorInfo As String)

  ''' <summary>Runs a query on a worker thread and hands its reader (or the error) to a callback.</summary>
  Public Class AsyncRetrieveData
    Private ReadOnly _data As DataAction
    Private _cancelled As Boolean

    Public ReadOnly Property StillExecuting As Boolean
    ''' <summary>True while the callback is working on the reader.</summary>
    Public ReadOnly Property InProcess As Boolean
    Public ReadOnly Property DataReader As IDataReader

    Public Sub New(credentials As UserCredentials)
      _data = New DataAction(credentials)
    End Sub

    Public Sub BeginGetDataReader(sql As String, behavior As CommandBehavior, state As Integer, callback As DataReaderCallback)
      If StillExecuting Then Throw New ZalleviaDataAsyncOperationInProgressException()
      _cancelled = False
      _StillExecuting = True
      Dim worker As New Thread(
        Sub()
          Dim reader As IDataReader = Nothing
          Dim errorInfo = ""
          Try
            reader = _data.ExecuteDataReader(sql, behavior)
          Catch ex As Exception
            errorInfo = ex.Message
          End Try
          _StillExecuting = False
          If _cancelled Then
            reader?.Dispose()
            Return
          End If
          _DataReader = reader
          _InProcess = True
          Try
            callback(state, reader, errorInfo)
          Finally
            _InProcess = False
          End Try
        End Sub) With {.IsBackground = True}
      worker.Start()
    End Sub

    ''' <summary>The reader of a query still running is thrown away when it arrives.</summary>
    Public Sub CancelGetDataReader()
      _cancelled = True
      _StillExecuting = False
    End Sub
  End Class

End Namespace
