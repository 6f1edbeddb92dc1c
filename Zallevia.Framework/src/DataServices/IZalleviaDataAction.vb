Namespace DataServices

  ''' <summary>
  ''' DataAction implements this contract, and so does the web list's FreshData wrapper, which
  ''' ignores the cache setting it is given and always bypasses the cache.
  ''' </summary>
  Public Interface IZalleviaDataAction
    Enum DSLCacheSetting
      UseCache
      BypassCache
      RefreshCache
    End Enum

    Function GetDataTable(sql As String, cacheSetting As DSLCacheSetting) As DataTable
    Function GetDataTable(sql As String, timeout As Integer, cacheSetting As DSLCacheSetting) As DataTable
    Function ExecuteScalar(sql As String, timeout As Integer, cacheSetting As DSLCacheSetting) As Object
  End Interface

End Namespace
