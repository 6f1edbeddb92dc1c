Imports Zallevia.Framework.Application
Imports Zallevia.Framework.BusinessLogic
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.ExceptionManagement

Namespace BusinessLogic.GenericEntity

  ''' <summary>A record of any entity, read and saved through the entity's metadata.</summary>
  Partial Public Class ZalleviaGenericEntityBase
    ''' <summary>
    ''' The application that supplied this record. Load and Save use its credentials, and Save sends
    ''' its change messages through it.
    ''' </summary>
    Private ReadOnly _app As ZalleviaApplication
    ''' <summary>
    ''' The source of the table name and of the field metadata that Fields is built from.
    ''' </summary>
    Private ReadOnly _entity As EntityInfo

    ''' <summary>
    ''' One field per metadata field of the entity, in the order entity.Fields gives, built once in
    ''' the constructor.
    ''' </summary>
    Public ReadOnly Property Fields As New ZalleviaGenericEntityFields
    ''' <summary>
    ''' Stays -1 until Load or an insert sets it. Save inserts whenever it is 0 or less and updates
    ''' otherwise.
    ''' </summary>
    Public Property RecordID As Long = -1
    Public Property LastError As String = ""
    ''' <summary>
    ''' Set by SetValue when a value changes, and cleared by Load and by a successful Save. Setting
    ''' a value back to what it was does not clear it.
    ''' </summary>
    Public Property IsDirty As Boolean

    Friend Sub New(app As ZalleviaApplication, entity As EntityInfo)
      _app = app
      _entity = entity
      For Each field In entity.Fields
        Fields.Add(New ZalleviaGenericEntityField(field))
      Next
    End Sub

    Public ReadOnly Property EntityName As String
      Get
        Return _entity.Name
      End Get
    End Property

    Public ReadOnly Property UserCredentials As UserCredentials
      Get
        Return _app.UserCredentials
      End Get
    End Property

    Private ReadOnly Property TableName As String
      Get
        ' A database..table name, so the table is found in the entity's own database under the
        ' default schema. Both parts go into the SQL text as they stand.
        Return _entity.BaseDatabase & ".." & _entity.BaseTable
      End Get
    End Property

    Friend Sub Load(id As Long)
      Dim data As New DataAction(_app.UserCredentials)
      Dim rows = data.GetDataTableParametrized("SELECT * FROM " & TableName & " WHERE [ID] = @ID", CommandType.Text,
                                               {data.GetDataParameter("@ID", SqlDbType.BigInt, id)}).Rows
      ' Throws when no row has that ID; in that case no field changes.
      If rows.Count = 0 Then Throw New ZalleviaGenericEntityRecordNotFoundException(EntityName, id)
      For Each field In Fields
        ' Only fields with a matching column are filled, and the rest keep whatever value they
        ' had. Null columns arrive as DBNull, which IsEmpty treats as empty.
        If rows(0).Table.Columns.Contains(field.Name) Then field.Value = rows(0)(field.Name)
      Next
      RecordID = id
      IsDirty = False
    End Sub

    Public Function GetValue(fieldName As String) As Object
      ' ID is answered from RecordID in any letter case, because it is not a field. An unknown
      ' name gives Nothing through the ?. operator.
      If String.Equals(fieldName, "ID", StringComparison.OrdinalIgnoreCase) Then Return RecordID
      Return Fields(fieldName)?.Value
    End Function

    ''' <summary>Sets the field; the record is dirty once a value differs from the one it held.</summary>
    Public Sub SetValue(fieldName As String, value As Object)
      ' Compares string forms, so setting 5 over "5" leaves IsDirty as it was. An unknown name
      ' fails here, because the collection returns Nothing for it.
      If Convert.ToString(Fields(fieldName).Value) <> Convert.ToString(value) Then IsDirty = True
      Fields(fieldName).Value = value
    End Sub

    ''' <summary>Validates and stores the record; on failure LastError says why.</summary>
    Public Function Save(displayErrors As Boolean) As Boolean
      Try
        ' Every field is checked before anything is written. Each failure adds a line such as
        ' "Name is required." (empty and required) or "Age is invalid." (the wrong type), and
        ' nothing is stored.
        Dim invalid = Fields.Where(Function(f) Not f.Validate()).Select(Function(f) f.DisplayNameWCulture & If(f.IsEmpty, " is required.", " is invalid.")).ToArray()
        If invalid.Length > 0 Then
          LastError = String.Join(vbCrLf, invalid)
          Return False
        End If
        Dim data As New DataAction(_app.UserCredentials)
        ' Only InTable fields are written. The field at position i in this list gets parameter @p
        ' followed by i (@p0, @p1 and so on), and the UPDATE text relies on the same numbering to
        ' pair each name with its value.
        Dim stored = Fields.Where(Function(f) f.InTable).ToList()
        ' A flag typed in a form ("True", "False") is stored as a boolean.
        Dim parameters = stored.Select(Function(f, i) data.GetDataParameter("@p" & i, f.DbType,
          If(f.IsEmpty, Nothing, If(f.DbType = SqlDbType.Bit, CObj(CBool(f.Value)), f.Value)))).ToList()
        ' The record is new when RecordID is 0 or less. The INSERT batch returns the new identity,
        ' which becomes RecordID.
        Dim adding = RecordID <= 0
        If adding Then
          Dim sql = "INSERT INTO " & TableName & " (" & String.Join(", ", stored.Select(Function(f) "[" & f.Name & "]")) &
                    ") VALUES (" & String.Join(", ", parameters.Select(Function(p) p.ParameterName)) & "); SELECT @@IDENTITY"
          RecordID = CLng(data.GetDataTableParametrized(sql, CommandType.Text, parameters.ToArray()).Rows(0)(0))
        Else
          ' @ID is added after every @p parameter, so the positions behind the @p names stay
          ' unchanged.
          parameters.Add(data.GetDataParameter("@ID", SqlDbType.BigInt, RecordID))
          Dim sql = "UPDATE " & TableName & " SET " & String.Join(", ", stored.Select(Function(f, i) "[" & f.Name & "] = @p" & i)) & " WHERE [ID] = @ID"
          data.ExecuteNonQueryParametrized(sql, CommandType.Text, parameters.ToArray())
        End If
        ' Runs after the row is written: it saves the sub-types read so far and adds a
        ' RecordHistory row. If it throws, the row is already stored and RecordID already set, yet
        ' Save returns False with the message in LastError.
        AfterSave(adding)
        IsDirty = False
        LastError = ""
        ' Two notices go out. For Contact record 42 just added, "Contact:42:ADD" is sent on
        ' channel Contact, and "ADD|42|" on channel ENTITY|CONTACT.
        _app.GlobalMessageCoordinator.SendMessage(EntityName, EntityName & ":" & RecordID & ":" & If(adding, "ADD", "UPDATE"))
        _app.GlobalMessageCoordinator.SendMessage("ENTITY|" & UCase(EntityName), If(adding, "ADD", "UPDATE") & "|" & RecordID & "|")
        Return True
      Catch ex As Exception
        ' Any exception in the steps above, including a database error, is published and turned
        ' into a False result, with its message in LastError.
        ExceptionManager.Publish(ex)
        LastError = ex.Message
        Return False
      End Try
    End Function
  End Class

  ''' <summary>A record's fields by name; an unknown name gives Nothing.</summary>
  Public Class ZalleviaGenericEntityFields
    Inherits NamedCollection(Of ZalleviaGenericEntityField)

    Protected Overrides Function GetKeyForItem(item As ZalleviaGenericEntityField) As String
      Return item.Name
    End Function
  End Class

  ''' <summary>One field of a record: its value and the rules its metadata sets.</summary>
  Public Class ZalleviaGenericEntityField
    Private ReadOnly _meta As EntityFieldMetaData

    Public Property Value As Object

    Friend Sub New(meta As EntityFieldMetaData)
      _meta = meta
    End Sub

    Public ReadOnly Property Name As String
      Get
        Return _meta.Name
      End Get
    End Property

    Public ReadOnly Property DisplayNameWCulture As String
      Get
        ' Gives the metadata's DisplayName as it is; no culture is applied here.
        Return _meta.DisplayName
      End Get
    End Property

    Public ReadOnly Property SQLDataType As String
      Get
        Return _meta.SQLDataType
      End Get
    End Property

    Public ReadOnly Property IsRequired As Boolean
      Get
        Return _meta.IsRequired
      End Get
    End Property

    Public ReadOnly Property InTable As Boolean
      Get
        Return _meta.InTable
      End Get
    End Property

    Friend ReadOnly Property IsEmpty As Boolean
      Get
        ' Empty means Nothing, DBNull or text of length zero. 0 and False are not empty, since
        ' CStr turns them into "0" and "False".
        Return Value Is Nothing OrElse IsDBNull(Value) OrElse Len(CStr(Value)) = 0
      End Get
    End Property

    Friend ReadOnly Property DbType As SqlDbType
      Get
        Dim type As SqlDbType
        ' Parses the lowercase SQL type name without regard to case, so "int" gives Int. A name
        ' that is not a SqlDbType member, such as "geography", falls back to NVarChar.
        Return If([Enum].TryParse(SQLDataType, True, type), type, SqlDbType.NVarChar)
      End Get
    End Property

    ''' <summary>False for an empty required value, or one that its SQL type can't hold.</summary>
    Public Function Validate() As Boolean
      ' An empty value is valid only when the field is not required, whatever its type.
      If IsEmpty Then Return Not IsRequired
      Select Case DbType
        ' For numeric types, IsNumeric accepts text such as "12.5" as well as numeric values.
        Case SqlDbType.BigInt, SqlDbType.Int, SqlDbType.SmallInt, SqlDbType.TinyInt, SqlDbType.Decimal, SqlDbType.Float, SqlDbType.Money, SqlDbType.Real
          Return IsNumeric(Value)
        Case SqlDbType.Date, SqlDbType.DateTime, SqlDbType.SmallDateTime, SqlDbType.DateTime2
          Return IsDate(Value)
        Case SqlDbType.Bit
          ' A bit accepts a Boolean, any number, or text that Boolean.TryParse reads, such as
          ' "true" or "False". Save then converts the value with CBool.
          Return TypeOf Value Is Boolean OrElse IsNumeric(Value) OrElse Boolean.TryParse(CStr(Value), Nothing)
      End Select
      ' Text and every other type pass once the value is non-empty; no length is checked.
      Return True
    End Function
  End Class

  Public Class ZalleviaGenericEntityRecordNotFoundException
    Inherits Exception

    Public Sub New(entityName As String, id As Long)
      ' For example: "No Contact record has ID 42."
      MyBase.New("No " & entityName & " record has ID " & id & ".")
    End Sub
  End Class

End Namespace
