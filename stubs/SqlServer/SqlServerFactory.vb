' Stand-in for SQL Server's ADO.NET provider, written for this project: SQL Server can't run here,
' so this factory hands every call on to MySqlConnector and a local MariaDB, rewriting only the
' SQL Server shapes that the project's code sends (see SqlDialect).
Imports System.Data.Common
Imports MySqlConnector

''' <summary>
''' Unlike SqlClientFactory, this factory does not override CreateCommandBuilder or
''' CreateConnectionStringBuilder, so both return Nothing from the DbProviderFactory base.
''' </summary>
Public NotInheritable Class SqlServerFactory
  Inherits DbProviderFactory

  Public Shared ReadOnly Instance As New SqlServerFactory

  Public Overrides Function CreateConnection() As DbConnection
    Return New StandInConnection
  End Function

  Public Overrides Function CreateCommand() As DbCommand
    Return New StandInCommand
  End Function

  ''' <summary>
  ''' Gives a MySqlParameter, not the SqlParameter that SqlClientFactory returns.
  ''' </summary>
  Public Overrides Function CreateParameter() As DbParameter
    Return New MySqlParameter
  End Function

  Public Overrides Function CreateDataAdapter() As DbDataAdapter
    Return New StandInDataAdapter
  End Function
End Class

Public NotInheritable Class StandInDataAdapter
  Inherits DbDataAdapter
End Class

Public NotInheritable Class StandInConnection
  Inherits DbConnection

  Friend ReadOnly Inner As New MySqlConnection

  Public Overrides Property ConnectionString As String
    Get
      Return Inner.ConnectionString
    End Get
    Set(value As String)
      Inner.ConnectionString = value
    End Set
  End Property

  Public Overrides ReadOnly Property Database As String
    Get
      Return Inner.Database
    End Get
  End Property

  Public Overrides ReadOnly Property DataSource As String
    Get
      Return Inner.DataSource
    End Get
  End Property

  Public Overrides ReadOnly Property ServerVersion As String
    Get
      Return Inner.ServerVersion
    End Get
  End Property

  Public Overrides ReadOnly Property State As ConnectionState
    Get
      Return Inner.State
    End Get
  End Property

  Public Overrides Sub Open()
    Inner.Open()
  End Sub

  Public Overrides Sub Close()
    Inner.Close()
  End Sub

  Public Overrides Sub ChangeDatabase(databaseName As String)
    Inner.ChangeDatabase(databaseName)
  End Sub

  Protected Overrides Function BeginDbTransaction(isolationLevel As IsolationLevel) As DbTransaction
    Return Inner.BeginTransaction(isolationLevel)
  End Function

  Protected Overrides Function CreateDbCommand() As DbCommand
    Return New StandInCommand With {.Connection = Me}
  End Function

  Protected Overrides Sub Dispose(disposing As Boolean)
    If disposing Then Inner.Dispose()
    MyBase.Dispose(disposing)
  End Sub
End Class

Public NotInheritable Class StandInCommand
  Inherits DbCommand

  Private ReadOnly _inner As New MySqlCommand
  Private _connection As StandInConnection

  Public Overrides Property CommandText As String
  Public Overrides Property CommandType As CommandType = CommandType.Text
  Public Overrides Property DesignTimeVisible As Boolean

  Public Overrides Property CommandTimeout As Integer
    Get
      Return _inner.CommandTimeout
    End Get
    Set(value As Integer)
      _inner.CommandTimeout = value
    End Set
  End Property

  Public Overrides Property UpdatedRowSource As UpdateRowSource
    Get
      Return _inner.UpdatedRowSource
    End Get
    Set(value As UpdateRowSource)
      _inner.UpdatedRowSource = value
    End Set
  End Property

  Protected Overrides Property DbConnection As DbConnection
    Get
      Return _connection
    End Get
    Set(value As DbConnection)
      _connection = CType(value, StandInConnection)
      _inner.Connection = If(_connection Is Nothing, Nothing, _connection.Inner)
    End Set
  End Property

  Protected Overrides ReadOnly Property DbParameterCollection As DbParameterCollection
    Get
      Return _inner.Parameters
    End Get
  End Property

  Protected Overrides Property DbTransaction As DbTransaction
    Get
      Return _inner.Transaction
    End Get
    Set(value As DbTransaction)
      _inner.Transaction = CType(value, MySqlTransaction)
    End Set
  End Property

  Public Overrides Sub Cancel()
    _inner.Cancel()
  End Sub

  ''' <summary>
  ''' The body is empty, so nothing is prepared on the server, unlike SqlCommand.Prepare.
  ''' </summary>
  Public Overrides Sub Prepare()
  End Sub

  Protected Overrides Function CreateDbParameter() As DbParameter
    Return New MySqlParameter
  End Function

  Private Function Ready() As MySqlCommand
    _inner.CommandType = CommandType
    _inner.CommandText = SqlDialect.Rewrite(CommandText, CommandType)
    If CommandType = CommandType.Text AndAlso SqlDialect.IsProcedureName(_inner.CommandText) Then
      _inner.CommandText = "CALL " & _inner.CommandText & "()"
    End If
    Return _inner
  End Function

  Protected Overrides Function ExecuteDbDataReader(behavior As CommandBehavior) As DbDataReader
    Return Ready().ExecuteReader(behavior)
  End Function

  Public Overrides Function ExecuteNonQuery() As Integer
    Return Ready().ExecuteNonQuery()
  End Function

  Public Overrides Function ExecuteScalar() As Object
    Return Ready().ExecuteScalar()
  End Function

  Protected Overrides Sub Dispose(disposing As Boolean)
    If disposing Then _inner.Dispose()
    MyBase.Dispose(disposing)
  End Sub
End Class
