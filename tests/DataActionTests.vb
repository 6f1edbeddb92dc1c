Imports Xunit
Imports Zallevia.Framework.DataServices

''' <summary>
''' Runs DataAction as user 7 against SQL Server objects addressed as Name..Object, checking output
''' parameters, multi-result-set reads and the read cache.
''' </summary>
Public Class DataActionTests
  Private ReadOnly _data As New DataAction(New UserCredentials With {.ZalleviaUserID = 7})

  Public Sub New()
    ' xUnit builds a new instance for each fact, so every test starts with wizard 901 having no
    ' WizardUsers rows and wizard 902 listing only user 8. WizardUsers is emptied first so the
    ' insert cannot duplicate rows.
    _data.ExecuteNonQuery("DELETE FROM " & Name & "..WizardUsers; DELETE FROM " & Name & "..Wizards WHERE ID IN (901, 902);
      INSERT INTO " & Name & "..Wizards (ID, Name) VALUES (901, 'Open'), (902, 'Restricted');
      INSERT INTO " & Name & "..WizardUsers (WizardID, UserID) VALUES (902, 8);")
  End Sub

  Private Function CanRun(wizardId As Long, userId As Long) As Object
    Dim parameters = {_data.GetDataParameter("@WizardID", SqlDbType.BigInt, wizardId),
                      _data.GetDataParameter("@UserID", SqlDbType.BigInt, userId),
                      _data.GetDataParameter("@Authorized", SqlDbType.Bit)}
    ' @Authorized gets no input value; as an Output parameter it carries the procedure's answer
    ' back, which is read only after the call returns.
    parameters(2).Direction = ParameterDirection.Output
    _data.ExecuteNonQueryParametrized(Name & "..spCanUserRunWizard", CommandType.StoredProcedure, parameters)
    Return parameters(2).Value
  End Function

  <Fact>
  Public Sub StoredProcedureReturnsItsOutputParameter()
    ' Worked case: 901 has no user rows and is expected to be open to user 7. 902 lists only user
    ' 8, so user 7 is refused and user 8 allowed.
    Assert.True(CBool(CanRun(901, 7)))
    Assert.False(CBool(CanRun(902, 7)))
    Assert.True(CBool(CanRun(902, 8)))
  End Sub

  <Fact>
  Public Sub BareProcedureNameFillsOneTablePerResultSet()
    Dim data = _data.GetDataSet(Name & "..spGetWizardMetadata", IZalleviaDataAction.DSLCacheSetting.BypassCache)
    ' Each result set of the bare procedure name becomes one table, in the order the procedure
    ' returns them.
    Assert.Equal(4, data.Tables.Count)
    Assert.Contains(data.Tables(0).Rows.Cast(Of DataRow)(), Function(r) CStr(r("Name")) = "Restricted")
    Assert.True(data.Tables(1).Columns.Contains("FormTemplateID_Name"))
  End Sub

  <Fact>
  Public Sub CachedReadIsKeptUntilRefreshed()
    Dim sql = "SELECT Name FROM " & Name & ".dbo.Wizards WHERE [ID] = 901"
    Assert.Equal("Open", _data.ExecuteScalar(sql, IZalleviaDataAction.DSLCacheSetting.UseCache))
    _data.ExecuteNonQuery("UPDATE " & Name & "..Wizards SET Name = 'Renamed' WHERE ID = 901")
    ' UseCache still returns "Open" after the update, so the update does not reach the cached
    ' value. RefreshCache then rereads and stores "Renamed", which the next UseCache read returns.
    Assert.Equal("Open", _data.ExecuteScalar(sql, IZalleviaDataAction.DSLCacheSetting.UseCache))
    Assert.Equal("Renamed", _data.ExecuteScalar(sql, IZalleviaDataAction.DSLCacheSetting.RefreshCache))
    Assert.Equal("Renamed", _data.ExecuteScalar(sql, IZalleviaDataAction.DSLCacheSetting.UseCache))
  End Sub
End Class
