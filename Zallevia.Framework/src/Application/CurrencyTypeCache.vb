Imports Zallevia.Framework.DataServices

Namespace Application

  Public Class CurrencyTypeData
    Public Property ID As Integer
    Public Property Name As String
    ''' <summary>The .NET format string for amounts in this currency.</summary>
    Public Property FormatString As String
    Public Property DigitsAfterDecimal As Integer
  End Class

  ''' <summary>The currency types of the CurrencyTypes table; the functional one is the base currency.</summary>
  Public Class CurrencyTypeCache
    ''' <summary>
    ''' Shared across the application: Instance builds it on the first call only, so the first
    ''' caller's credentials serve every later call and load.
    ''' </summary>
    Private Shared _instance As CurrencyTypeCache
    Private ReadOnly _types As New Dictionary(Of Integer, CurrencyTypeData)
    Private ReadOnly _credentials As UserCredentials
    ''' <summary>
    ''' Stands in as the base currency (ID -1, "#,##0.00", 2 digits) until Load meets a row flagged
    ''' IsFunctional. A refresh that finds no such row keeps whichever one was set before.
    ''' </summary>
    Public ReadOnly Property FunctionalCurrencyType As New CurrencyTypeData With {.ID = -1, .FormatString = "#,##0.00", .DigitsAfterDecimal = 2}

    Private Sub New(credentials As UserCredentials)
      _credentials = credentials
      ' The types load in the constructor, so the cache Instance returns is already filled.
      Load()
    End Sub

    Public Shared Function Instance(app As ZalleviaApplication) As CurrencyTypeCache
      If _instance Is Nothing Then _instance = New CurrencyTypeCache(app.UserCredentials)
      Return _instance
    End Function

    Private Sub Load()
      ' Clearing first lets a refresh drop types deleted from the table. A repeated ID keeps its
      ' last row.
      _types.Clear()
      For Each row As DataRow In New DataAction(_credentials).GetDataTable("SELECT * FROM CurrencyTypes").Rows
        Dim type As New CurrencyTypeData With {.ID = CInt(row("ID")), .Name = CStr(row("Name")), .FormatString = CStr(row("FormatString")), .DigitsAfterDecimal = CInt(row("DigitsAfterDecimal"))}
        _types(type.ID) = type
        ' Assigns the read-only property through its backing field. With several functional rows,
        ' the last one read wins.
        If CBool(row("IsFunctional")) Then _FunctionalCurrencyType = type
      Next
    End Sub

    Public ReadOnly Property MultipleCurrenciesInUse As Boolean
      Get
        Return _types.Count > 1
      End Get
    End Property

    Public ReadOnly Property MaxNumDigitsAfterDecimal As Integer
      Get
        ' An empty table falls back to the functional type's digits. Otherwise types with 2 and 3
        ' digits give 3.
        Return If(_types.Count = 0, FunctionalCurrencyType.DigitsAfterDecimal, _types.Values.Max(Function(t) t.DigitsAfterDecimal))
      End Get
    End Property

    Public Function CurrencyType(id As Integer, Optional refresh As Boolean = False) As CurrencyTypeData
      If refresh Then Load()
      ' An unknown ID, such as one deleted since loading, quietly yields the functional currency
      ' rather than failing.
      Return If(_types.ContainsKey(id), _types(id), FunctionalCurrencyType)
    End Function
  End Class

End Namespace
