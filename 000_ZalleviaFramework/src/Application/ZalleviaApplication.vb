Imports Zallevia.Framework.BusinessLogic.GenericEntity
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.WindowsControls

Namespace Application

  ''' <summary>The services of one signed-in user: entity metadata, records and messaging.</summary>
  Public Class ZalleviaApplication
    Private Shared ReadOnly _coordinator As New MessageCoordinator
    Private Shared ReadOnly _entities As New Dictionary(Of String, EntityInfo)(StringComparer.OrdinalIgnoreCase)

    Public ReadOnly Property UserCredentials As UserCredentials

    Public Sub New(credentials As UserCredentials)
      UserCredentials = credentials
    End Sub

    ''' <summary>One coordinator for the whole process, so that every window hears every other.</summary>
    Public ReadOnly Property GlobalMessageCoordinator As MessageCoordinator
      Get
        Return _coordinator
      End Get
    End Property

    Private Function Query(sql As String, name As String, value As Object) As DataTable
      Dim data As New DataAction(UserCredentials)
      Return data.GetDataTableParametrized(sql, CommandType.Text, {data.GetDataParameter(name, If(TypeOf value Is String, SqlDbType.NVarChar, SqlDbType.BigInt), value)})
    End Function

    ''' <summary>An entity's metadata, or Nothing when no entity has that name.</summary>
    Public Function Entity(name As String) As EntityInfo
      SyncLock _entities
        Dim found As EntityInfo = Nothing
        If _entities.TryGetValue(name, found) Then Return found
      End SyncLock
      Dim rows = Query("SELECT * FROM Entities WHERE Name = @Name", "@Name", name).Rows
      If rows.Count = 0 Then Return Nothing
      Dim fields = Query("SELECT * FROM EntityFields WHERE EntityID = @ID ORDER BY Sequence, ID", "@ID", rows(0)("ID")).Rows
      Dim info As New EntityInfo(Me, rows(0), fields)
      SyncLock _entities
        _entities(name) = info
      End SyncLock
      Return info
    End Function

    Public Function GetEntityName(id As Long) As String
      Dim rows = Query("SELECT Name FROM Entities WHERE ID = @ID", "@ID", id).Rows
      Return If(rows.Count = 0, "", CStr(rows(0)("Name")))
    End Function

    ''' <summary>The database that holds the entity's table; the configured one for an unknown entity.</summary>
    Public Function GetEntityBaseDatabase(name As String) As String
      Dim info = Entity(name)
      Return If(info Is Nothing, DataAction.DefaultDatabase, info.BaseDatabase)
    End Function

    ''' <summary>The record with that ID, or a new record when the ID is not positive.</summary>
    Public Function GetEntityObject(entityName As String, id As Long) As ZalleviaGenericEntityBase
      Dim info = Entity(entityName)
      If info Is Nothing Then Throw New ArgumentException("Unknown entity " & entityName, NameOf(entityName))
      Dim record As New ZalleviaGenericEntityBase(Me, info)
      If id > 0 Then record.Load(id)
      Return record
    End Function

    ''' <summary>Opens the record in its form, modeless.</summary>
    Public Sub DisplayEntityRecord(record As ZalleviaGenericEntityBase)
      Call New EntityRecordForm(Me, record).Show()
    End Sub

    Public Sub DisplayEntityRecord(entityName As String, id As Long)
      DisplayEntityRecord(GetEntityObject(entityName, id))
    End Sub

    ''' <summary>Opens the record in its form, modal over the owner.</summary>
    Public Function DisplayEntityRecordDialog(record As ZalleviaGenericEntityBase, readOnlyRecord As Boolean, owner As Form) As DialogResult
      Using form As New EntityRecordForm(Me, record)
        Return form.ShowDialog(owner)
      End Using
    End Function
  End Class

End Namespace
