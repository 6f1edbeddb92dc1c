Imports System.Configuration
Imports System.Data.Common
Imports DSLCacheSetting = Zallevia.Framework.DataServices.IZalleviaDataAction.DSLCacheSetting

Namespace DataServices

  ''' <summary>
  ''' The framework's data access: ADO.NET through DbProviderFactories, with the provider and the
  ''' connection string that the configuration names (connection string "Zallevia"), and a shared
  ''' cache of results keyed by their SQL.
  ''' </summary>
  Public Class DataAction
    Implements IZalleviaDataAction

    ''' <summary>
    ''' Looked up in the configuration's connection strings on every access of Settings, so this one
    ''' entry supplies both the provider name and the connection string.
    ''' </summary>
    Public Const ConnectionName As String = "Zallevia"
    ''' <summary>
    ''' Shared by every instance and thread and guarded by SyncLock. Keys carry a kind prefix
    ''' ("table|", "set|", "scalar|"), so the same SQL read as a table, a data set and a scalar is
    ''' kept as three separate entries.
    ''' </summary>
    Private Shared ReadOnly _cache As New Dictionary(Of String, Object)
    Private ReadOnly _credentials As UserCredentials

    Public Sub New(credentials As UserCredentials)
      _credentials = credentials
    End Sub

    Private Shared ReadOnly Property Settings As ConnectionStringSettings
      Get
        Dim found = ConfigurationManager.ConnectionStrings(ConnectionName)
        ' Failing here makes every query, and DefaultDatabase, throw a configuration error rather
        ' than a null reference when the entry is missing.
        If found Is Nothing Then Throw New ConfigurationErrorsException("No connection string named " & ConnectionName & " is configured.")
        Return found
      End Get
    End Property

    ''' <summary>The database that the configured connection string names.</summary>
    Public Shared ReadOnly Property DefaultDatabase As String
      Get
        Return CStr(New DbConnectionStringBuilder With {.ConnectionString = Settings.ConnectionString}("Database"))
      End Get
    End Property

    Private Shared ReadOnly Property Factory As DbProviderFactory
      Get
        Return DbProviderFactories.GetFactory(Settings.ProviderName)
      End Get
    End Property

    ''' <summary>
    ''' The connection comes back open and the caller owns it: the callers here close it through
    ''' Using, except ExecuteDataReader, which hands it to the reader.
    ''' </summary>
    Private Shared Function OpenConnection() As DbConnection
      Dim connection = Factory.CreateConnection()
      connection.ConnectionString = Settings.ConnectionString
      connection.Open()
      Return connection
    End Function

    Private Shared Function NewCommand(connection As DbConnection, sql As String, kind As CommandType, timeout As Integer, parameters As IDataParameter()) As DbCommand
      Dim command = connection.CreateCommand()
      command.CommandText = sql
      command.CommandType = kind
      ' A timeout of 0 or less leaves the provider's default command timeout in place.
      If timeout > 0 Then command.CommandTimeout = timeout
      If parameters IsNot Nothing Then
        For Each parameter In parameters
          command.Parameters.Add(parameter)
        Next
      End If
      Return command
    End Function

    ''' <summary>Reads through the cache: UseCache keeps and reuses, RefreshCache reads and keeps, BypassCache only reads.</summary>
    Private Shared Function Cached(key As String, cacheSetting As DSLCacheSetting, read As Func(Of Object)) As Object
      Dim result As Object = Nothing
      ' A hit returns a copy and a miss stores a copy, so a caller editing the DataTable or
      ' DataSet it gets never changes what the cache holds. Other values, such as scalars, are
      ' kept as they are.
      If cacheSetting = DSLCacheSetting.UseCache Then
        SyncLock _cache
          If _cache.TryGetValue(key, result) Then Return CopyOf(result)
        End SyncLock
      End If
      ' The read runs outside the lock, so two callers missing on the same key at once both query
      ' the database, and the later one's result is the one kept.
      result = read()
      If cacheSetting <> DSLCacheSetting.BypassCache Then
        SyncLock _cache
          _cache(key) = CopyOf(result)
        End SyncLock
      End If
      Return result
    End Function

    Private Shared Function CopyOf(value As Object) As Object
      If TypeOf value Is DataTable Then Return DirectCast(value, DataTable).Copy()
      If TypeOf value Is DataSet Then Return DirectCast(value, DataSet).Copy()
      Return value
    End Function

    Private Shared Function Fill(sql As String, timeout As Integer, kind As CommandType, parameters As IDataParameter()) As DataSet
      Using connection = OpenConnection(), command = NewCommand(connection, sql, kind, timeout, parameters)
        Dim adapter = Factory.CreateDataAdapter()
        adapter.SelectCommand = command
        Dim result As New DataSet
        adapter.Fill(result)
        ' Clearing detaches the caller's parameter objects from this command, since a parameter
        ' can belong to only one command's collection at a time.
        command.Parameters.Clear()
        Return result
      End Using
    End Function

    Private Shared Function FirstTable(data As DataSet) As DataTable
      Dim table = If(data.Tables.Count > 0, data.Tables(0), New DataTable)
      ' The table is taken out of its DataSet, as a DataTable can belong to only one DataSet and
      ' callers may add it to another.
      data.Tables.Remove(table)
      Return table
    End Function

    Public Function GetDataTable(sql As String) As DataTable
      ' The overloads without a cache setting read straight from the database, and a timeout of 0
      ' keeps the provider default.
      Return GetDataTable(sql, 0, DSLCacheSetting.BypassCache)
    End Function

    Public Function GetDataTable(sql As String, cacheSetting As DSLCacheSetting) As DataTable Implements IZalleviaDataAction.GetDataTable
      Return GetDataTable(sql, 0, cacheSetting)
    End Function

    Public Function GetDataTable(sql As String, timeout As Integer, cacheSetting As DSLCacheSetting) As DataTable Implements IZalleviaDataAction.GetDataTable
      Return CType(Cached("table|" & sql, cacheSetting, Function() FirstTable(Fill(sql, timeout, CommandType.Text, Nothing))), DataTable)
    End Function

    Public Function GetDataSet(sql As String, cacheSetting As DSLCacheSetting) As DataSet
      Return CType(Cached("set|" & sql, cacheSetting, Function() Fill(sql, 0, CommandType.Text, Nothing)), DataSet)
    End Function

    ''' <summary>
    ''' Parametrized reads never go through the cache, whose key is the SQL text alone and would not
    ''' tell different parameter values apart.
    ''' </summary>
    Public Function GetDataTableParametrized(sql As String, kind As CommandType, parameters As IDataParameter()) As DataTable
      Return FirstTable(Fill(sql, 0, kind, parameters))
    End Function

    Public Function ExecuteScalar(sql As String) As Object
      Return ExecuteScalar(sql, 0, DSLCacheSetting.BypassCache)
    End Function

    Public Function ExecuteScalar(sql As String, cacheSetting As DSLCacheSetting) As Object
      Return ExecuteScalar(sql, 0, cacheSetting)
    End Function

    Public Function ExecuteScalar(sql As String, timeout As Integer, cacheSetting As DSLCacheSetting) As Object Implements IZalleviaDataAction.ExecuteScalar
      Return Cached("scalar|" & sql, cacheSetting,
        Function()
          Using connection = OpenConnection(), command = NewCommand(connection, sql, CommandType.Text, timeout, Nothing)
            Return command.ExecuteScalar()
          End Using
        End Function)
    End Function

    ''' <summary>
    ''' Writes never touch the cache, so a cached read of the changed rows stays stale until it is
    ''' read again with RefreshCache.
    ''' </summary>
    Public Function ExecuteNonQuery(sql As String, Optional timeout As Integer = 0) As Integer
      Return ExecuteNonQueryParametrized(sql, CommandType.Text, Nothing, timeout)
    End Function

    Public Function ExecuteNonQueryParametrized(sql As String, kind As CommandType, parameters As IDataParameter(), Optional timeout As Integer = 0) As Integer
      Using connection = OpenConnection(), command = NewCommand(connection, sql, kind, timeout, parameters)
        Dim count = command.ExecuteNonQuery()
        command.Parameters.Clear()
        Return count
      End Using
    End Function

    ''' <summary>The reader owns its connection; pass CommandBehavior.CloseConnection to close it with the reader.</summary>
    Public Function ExecuteDataReader(sql As String, behavior As CommandBehavior) As IDataReader
      ' The connection is not disposed here. With CommandBehavior.CloseConnection it closes when
      ' the reader is closed; otherwise it stays open after the reader is done.
      Dim connection = OpenConnection()
      Return NewCommand(connection, sql, CommandType.Text, 0, Nothing).ExecuteReader(behavior)
    End Function

    Public Function GetDataParameter(name As String, type As SqlDbType) As IDataParameter
      Dim parameter = Factory.CreateParameter()
      parameter.ParameterName = name
      ' The SqlDbType is turned into a generic DbType through SqlParameter's own mapping, so the
      ' provider's parameter gets a type; for example, NVarChar becomes DbType.String.
      parameter.DbType = New SqlClient.SqlParameter With {.SqlDbType = type}.DbType
      Return parameter
    End Function

    Public Function GetDataParameter(name As String, type As SqlDbType, value As Object) As IDataParameter
      Dim parameter = GetDataParameter(name, type)
      ' Nothing becomes DBNull.Value, since ADO.NET treats a parameter whose Value is Nothing as
      ' not supplied.
      parameter.Value = If(value, DBNull.Value)
      Return parameter
    End Function
  End Class

End Namespace
