Imports Zallevia.Framework.BusinessLogic
Imports Zallevia.Framework.DataServices

Namespace Application

  Public Enum EntityPlugInType
    View
  End Enum

  ''' <summary>A plug-in that an entity names for one purpose, created by assembly and class.</summary>
  Public Structure EntityPlugIn
    Public ObjectTypeID As Long
    Public ObjectName As String
    Public AssemblyName As String
    Public ClassName As String
  End Structure

  ''' <summary>An entity: its table, base view, metadata, permissions and actions.</summary>
  Public Class EntityInfo
    Inherits NamedMetadataRow

    Public ReadOnly Property Application As ZalleviaApplication
    Public ReadOnly Property EntityMetaData As EntityLevelMetaData

    Friend Sub New(app As ZalleviaApplication, row As DataRow)
      MyBase.New(row)
      Application = app
      Dim byEntity = {app.Parameter("@ID", ID)}
      EntityMetaData = New EntityLevelMetaData(row, Me, app.Query("SELECT * FROM EntityFields WHERE EntityID = @ID ORDER BY Sequence, ID", byEntity).Rows,
        app.Query("SELECT * FROM EntityBaseViews WHERE EntityID = @ID", byEntity).Rows,
        app.Query("SELECT f.* FROM EntityBaseViewFields f JOIN EntityBaseViews v ON v.ID = f.EntityBaseViewID WHERE v.EntityID = @ID", byEntity).Rows)
    End Sub

    Public ReadOnly Property DisplayNameWCulture As String
      Get
        Return EntityMetaData.DisplayNameWithCulture(Application.UserCredentials.CultureID, False, Application.UserCredentials)
      End Get
    End Property

    Public ReadOnly Property BaseTable As String
      Get
        Return Text("BaseTable")
      End Get
    End Property

    ''' <summary>The database of the entity's table; the configured one when the entity names none.</summary>
    Public ReadOnly Property BaseDatabase As String
      Get
        Return If(Value("BaseDatabase") Is Nothing, DataAction.DefaultDatabase, Text("BaseDatabase"))
      End Get
    End Property

    ''' <summary>The view that lists the entity's records with their shown fields; the table when none is named.</summary>
    Public ReadOnly Property BaseView As String
      Get
        Return If(Value("BaseView") Is Nothing, BaseTable, Text("BaseView"))
      End Get
    End Property

    Public ReadOnly Property IsSubType As Boolean
      Get
        Return Flag("IsSubType")
      End Get
    End Property

    ''' <summary>The field that names a record.</summary>
    Public ReadOnly Property NameField As String
      Get
        Return If(Value("NameField") Is Nothing, "Name", Text("NameField"))
      End Get
    End Property

    ''' <summary>The stored procedure that adds records of this entity to a list.</summary>
    Public ReadOnly Property spAddToList As String
      Get
        Return Text("spAddToList")
      End Get
    End Property

    Public ReadOnly Property Fields As EntityFieldCollection
      Get
        Return EntityMetaData.Fields
      End Get
    End Property

    ''' <summary>The user's permissions: the row for the user, else the row for all users (UserID NULL).</summary>
    Public Function GetPermissions() As EntityPermissions
      Dim rows = Application.Query("SELECT * FROM EntityPermissions WHERE EntityID = @ID AND (UserID = @User OR UserID IS NULL) ORDER BY CASE WHEN UserID IS NULL THEN 1 ELSE 0 END",
        {Application.Parameter("@ID", ID), Application.Parameter("@User", Application.UserCredentials.ZalleviaUserID)}).Rows
      Return New EntityPermissions(If(rows.Count = 0, Nothing, rows(0)))
    End Function

    ''' <summary>The permissions that a field's own metadata sets (in-place editing).</summary>
    Public Function GetFieldPermissions(fieldName As String) As EntityPermissions
      Dim field = Fields(fieldName)
      Return New EntityPermissions(If(field Is Nothing, Nothing, field.Row))
    End Function

    Public Function EntityActions() As List(Of EntityAction)
      Return Application.Query("SELECT * FROM EntityActions WHERE EntityID = @ID ORDER BY Sequence, ID", {Application.Parameter("@ID", ID)}).Rows.
        Cast(Of DataRow).Select(Function(r) New EntityAction(r)).ToList()
    End Function

    ''' <summary>The entity's plug-in of that type; an empty one when it names none.</summary>
    Public Function GetEntityPlugIn(type As EntityPlugInType, refresh As Boolean) As EntityPlugIn
      Dim rows = Application.Query("SELECT * FROM EntityPlugIns WHERE EntityID = @ID AND PlugInType = @Type",
        {Application.Parameter("@ID", ID), Application.Parameter("@Type", type.ToString())}).Rows
      If rows.Count = 0 Then Return New EntityPlugIn With {.ObjectName = "", .AssemblyName = "", .ClassName = ""}
      Return New EntityPlugIn With {.ObjectTypeID = CLng(rows(0)("ID")), .ObjectName = CStr(rows(0)("ObjectName")),
        .AssemblyName = CStr(rows(0)("AssemblyName")), .ClassName = CStr(rows(0)("ClassName"))}
    End Function
  End Class

End Namespace
