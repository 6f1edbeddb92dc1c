Imports Zallevia.Framework.BusinessLogic
Imports Zallevia.Framework.BusinessLogic.GenericEntity
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.WindowsControls

Namespace Application

  ''' <summary>The services of one signed-in user: entity and view metadata, records and messaging.</summary>
  Partial Public Class ZalleviaApplication
    Private Shared ReadOnly _coordinator As New MessageCoordinator
    ''' <summary>
    ''' Entity metadata cached by name ignoring case, so "Orders" and "orders" share one entry.
    ''' Entity(name) fills it on first use and nothing in this class removes entries, so metadata
    ''' read once stays for the life of this object.
    ''' </summary>
    Private ReadOnly _entities As New Dictionary(Of String, EntityInfo)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' Views cached by ID; View(id, True) reads the view again and replaces its entry.
    ''' </summary>
    Private ReadOnly _views As New Dictionary(Of Long, ViewInfo)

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

    Friend Function Parameter(name As String, value As Object) As IDataParameter
      Return New DataAction(UserCredentials).GetDataParameter(name, If(TypeOf value Is String, SqlDbType.NVarChar, SqlDbType.BigInt), value)
    End Function

    ''' <summary>
    ''' Each call makes a new DataAction with this user's credentials and runs the SQL as text.
    ''' </summary>
    Friend Function Query(sql As String, parameters As IDataParameter()) As DataTable
      Return New DataAction(UserCredentials).GetDataTableParametrized(sql, CommandType.Text, parameters)
    End Function

    Private Function Query(sql As String, name As String, value As Object) As DataTable
      Return Query(sql, {Parameter(name, value)})
    End Function

    ''' <summary>An entity's metadata, or Nothing when no entity has that name.</summary>
    Public Function Entity(name As String) As EntityInfo
      ' The lock covers only the dictionary, so the database read below runs unlocked. Two threads
      ' missing at once may both query, and the last one written is kept.
      SyncLock _entities
        Dim found As EntityInfo = Nothing
        If _entities.TryGetValue(name, found) Then Return found
      End SyncLock
      Dim rows = Query("SELECT * FROM Entities WHERE Name = @Name", "@Name", name).Rows
      ' Unknown names are not cached, so each lookup of one queries the table again.
      If rows.Count = 0 Then Return Nothing
      Dim info As New EntityInfo(Me, rows(0))
      SyncLock _entities
        ' Stored under the name as passed; the case-insensitive comparer lets later lookups with
        ' other casing find it.
        _entities(name) = info
      End SyncLock
      Return info
    End Function

    Public Function Entity(id As Long) As EntityInfo
      ' The ID-to-name step is not cached: every call queries Entities, then goes through the name
      ' cache.
      Dim name = GetEntityName(id)
      Return If(name = "", Nothing, Entity(name))
    End Function

    Public Function GetEntityName(id As Long) As String
      Dim rows = Query("SELECT Name FROM Entities WHERE ID = @ID", "@ID", id).Rows
      Return If(rows.Count = 0, "", CStr(rows(0)("Name")))
    End Function

    Public Function GetEntityID(name As String) As Long
      Dim info = Entity(name)
      ' -1 marks an unknown entity, as in the other ID lookups here.
      Return If(info Is Nothing, -1, info.ID)
    End Function

    ''' <summary>The database that holds the entity's table; the configured one for an unknown entity.</summary>
    Public Function GetEntityBaseDatabase(name As String) As String
      Dim info = Entity(name)
      Return If(info Is Nothing, DataAction.DefaultDatabase, info.BaseDatabase)
    End Function

    Public Function GetEntityBaseView(name As String) As String
      ' The entity must exist, because Entity returns Nothing for an unknown name.
      Return Entity(name).BaseView
    End Function

    Public Function GetEntityPermissions(name As String) As EntityPermissions
      Return Entity(name).GetPermissions()
    End Function

    ''' <summary>A saved view with its fields and sub-views; refresh reads it again from the database.</summary>
    Public Function View(id As Long, Optional refresh As Boolean = False) As ViewInfo
      SyncLock _views
        ' With refresh the cache is skipped, but the fresh read still replaces the entry below.
        If Not refresh AndAlso _views.ContainsKey(id) Then Return _views(id)
      End SyncLock
      Dim rows = Query("SELECT * FROM Views WHERE ID = @ID", "@ID", id).Rows
      ' A missing view returns Nothing and is not cached; with refresh, any older cached entry is
      ' left in place.
      If rows.Count = 0 Then Return Nothing
      ' Fields and sub-views are ordered by Sequence, then ID, so equal sequences keep ID order.
      Dim info As New ViewInfo(rows(0), Query("SELECT * FROM ViewFields WHERE ViewID = @ID ORDER BY Sequence, ID", "@ID", id).Rows,
                               Query("SELECT * FROM SubViews WHERE ViewID = @ID ORDER BY Sequence, ID", "@ID", id).Rows)
      For Each field In info.ViewFields
        ' A field with an empty Entity belongs to the view's own entity, whose name is queried
        ' again for each such field.
        Dim owner = Entity(If(field.Entity = "", GetEntityName(info.EntityID), field.Entity))
        ' Fields whose entity is unknown keep no metadata.
        If owner IsNot Nothing Then field.EntityFieldMetadata = owner.Fields(field.FieldName)
      Next
      SyncLock _views
        _views(id) = info
      End SyncLock
      Return info
    End Function

    Public Function GetViewByID(id As Long) As ViewInfo
      Return View(id)
    End Function

    ''' <summary>A setting stored for a user (or -1 for every user) under a key; the default when none is stored.</summary>
    Public Function GetUserValue(userID As Long, applicationID As Long, key As String, defaultValue As String) As String
      Dim rows = Query("SELECT Value FROM UserValues WHERE UserID = @User AND ApplicationID = @App AND ValueKey = @Key",
        {Parameter("@User", userID), Parameter("@App", applicationID), Parameter("@Key", key)}).Rows
      ' A stored NULL reads as the default too.
      Return If(rows.Count = 0 OrElse IsDBNull(rows(0)(0)), defaultValue, CStr(rows(0)(0)))
    End Function

    Public Sub SetUserValue(userID As Long, applicationID As Long, key As String, value As String)
      ' The delete and insert run as one command text, so each call replaces the value and
      ' repeated calls leave one row per user, application and key.
      Call New DataAction(UserCredentials).ExecuteNonQueryParametrized(
        "DELETE FROM UserValues WHERE UserID = @User AND ApplicationID = @App AND ValueKey = @Key; INSERT INTO UserValues (UserID, ApplicationID, ValueKey, Value) VALUES (@User, @App, @Key, @Value)", CommandType.Text,
        {Parameter("@User", userID), Parameter("@App", applicationID), Parameter("@Key", key), Parameter("@Value", value)})
    End Sub

    ''' <summary>The record with that ID, or a new record when the ID is not positive.</summary>
    Public Function GetEntityObject(entityName As String, id As Long) As ZalleviaGenericEntityBase
      Dim info = Entity(entityName)
      If info Is Nothing Then Throw New ArgumentException("Unknown entity " & entityName, NameOf(entityName))
      Dim record As New ZalleviaGenericEntityBase(Me, info)
      ' An ID of 0 or less gives an unsaved record; for example, GetEntityObject("Orders", -1) is
      ' a new order.
      If id > 0 Then record.Load(id)
      Return record
    End Function

    ''' <summary>Opens the record in its form, modeless.</summary>
    Public Sub DisplayEntityRecord(record As ZalleviaGenericEntityBase)
      ' Modeless and without an owner; this method does not dispose the form.
      Call New EntityRecordForm(Me, record).Show()
    End Sub

    Public Sub DisplayEntityRecord(entityName As String, id As Long)
      DisplayEntityRecord(GetEntityObject(entityName, id))
    End Sub

    ''' <summary>Opens the record in its form, modal over the owner.</summary>
    Public Function DisplayEntityRecordDialog(record As ZalleviaGenericEntityBase, readOnlyRecord As Boolean, owner As Form) As DialogResult
      ' The form is disposed as soon as the dialog closes.
      Using form As New EntityRecordForm(Me, record)
        Return form.ShowDialog(owner)
      End Using
    End Function
  End Class

End Namespace
