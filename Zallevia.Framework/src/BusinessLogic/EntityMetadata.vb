Imports Zallevia.Framework.Application
Imports Zallevia.Framework.DataServices

Namespace BusinessLogic

  ''' <summary>
  ''' How a field's value relates to another entity, read from the LinkType column. No values are
  ''' given, so None is 0, Join is 1 and ReverseJoin is 2.
  ''' </summary>
  Public Enum FieldLinkType
    None
    Join
    ReverseJoin
  End Enum

  ''' <summary>
  ''' The control a single-select field is shown with. It is read by position from
  ''' GUITypeSingleSelect, where TextBox is 0, Dropdown is 1 and LinkBox is 2.
  ''' </summary>
  Public Enum FieldGUITypeSingleSelect
    TextBox
    Dropdown
    LinkBox
  End Enum

  ''' <summary>A permission's state; every name other than Deny grants it.</summary>
  Public Enum EntityPermissionType
    ''' <summary>
    ''' Deny is the only 0; Allow, True, ReadPermission, AllowAccess and esSet all share the value
    ''' 1. Comparing a state with any of them gives the same answer, and these names cannot tell two
    ''' granted states apart.
    ''' </summary>
    Deny = 0
    Allow = 1
    [True] = 1
    ReadPermission = 1
    AllowAccess = 1
    esSet = 1
  End Enum

  ''' <summary>What the user may do with an entity's records, from the EntityPermissions table.</summary>
  Public Class EntityPermissions
    Inherits MetadataRow

    ''' <summary>
    ''' State tests for a Row of Nothing before it reads any column, so a permissions object without
    ''' a row is usable.
    ''' </summary>
    Friend Sub New(row As DataRow)
      MyBase.New(row)
    End Sub

    ''' <summary>With no row for the entity, everything is allowed.</summary>
    Private Function State(name As String) As EntityPermissionType
      ' Three cases grant: no row at all, a column whose Value is Nothing, or a set flag. Only a
      ' row whose flag is false denies. For example, a row with AllowDelete false and AllowRead
      ' null gives Delete = Deny and Read = Allow.
      Return If(Row Is Nothing OrElse Value(name) Is Nothing OrElse Flag(name), EntityPermissionType.Allow, EntityPermissionType.Deny)
    End Function

    Public ReadOnly Property Create As EntityPermissionType
      Get
        Return State("AllowCreate")
      End Get
    End Property

    Public ReadOnly Property Read As EntityPermissionType
      Get
        Return State("AllowRead")
      End Get
    End Property

    Public ReadOnly Property Edit As EntityPermissionType
      Get
        Return State("AllowEdit")
      End Get
    End Property

    Public ReadOnly Property Delete As EntityPermissionType
      Get
        Return State("AllowDelete")
      End Get
    End Property

    Public ReadOnly Property Merge As EntityPermissionType
      Get
        Return State("AllowMerge")
      End Get
    End Property

    Public ReadOnly Property ObjectViewer As EntityPermissionType
      Get
        Return State("AllowObjectViewer")
      End Get
    End Property

    Public ReadOnly Property AllowInPlaceEditing As EntityPermissionType
      Get
        Return State("AllowInPlaceEditing")
      End Get
    End Property

    ''' <summary>
    ''' Another name for AllowInPlaceEditing; both read the same AllowInPlaceEditing column through
    ''' State.
    ''' </summary>
    Public ReadOnly Property InPlaceEdit As EntityPermissionType
      Get
        Return AllowInPlaceEditing
      End Get
    End Property
  End Class

  ''' <summary>An entity's metadata as the Entities, EntityFields and EntityBaseViews tables hold it.</summary>
  Public Class EntityLevelMetaData
    Inherits MetadataRow

    ''' <summary>
    ''' Filled once in the constructor, with one entry per row of fieldRows, keyed by field name
    ''' through EntityFieldCollection.
    ''' </summary>
    Public ReadOnly Property Fields As New EntityFieldCollection
    ''' <summary>
    ''' Base views by name, compared without regard to case; a later row with the same name replaces
    ''' an earlier one.
    ''' </summary>
    Private ReadOnly _baseViews As New Dictionary(Of String, EntityBaseViewMetaData)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>
    ''' Every row in fieldRows becomes a field of this entity with no filtering, so the caller
    ''' decides which rows belong to it.
    ''' </summary>
    Friend Sub New(row As DataRow, entity As EntityInfo, fieldRows As DataRowCollection, baseViewRows As DataRowCollection, baseViewFieldRows As DataRowCollection)
      MyBase.New(row)
      For Each fieldRow As DataRow In fieldRows
        Fields.Add(New EntityFieldMetaData(fieldRow, entity))
      Next
      For Each baseView As DataRow In baseViewRows
        ' Each base view gets only the field rows whose EntityBaseViewID equals its ID; a view
        ' with ID 7 gets the rows with EntityBaseViewID 7. The Where is lazy, but the
        ' EntityBaseViewMetaData constructor walks it at once, so the filtering happens here, with
        ' one pass over baseViewFieldRows per view.
        _baseViews(CStr(baseView("Name"))) = New EntityBaseViewMetaData(baseView, baseViewFieldRows.Cast(Of DataRow).Where(Function(f) CLng(f("EntityBaseViewID")) = CLng(baseView("ID"))))
      Next
    End Sub

    ''' <summary>
    ''' The lookup ignores case and gives Nothing for an unknown name instead of throwing.
    ''' </summary>
    Public ReadOnly Property BaseViews(name As String) As EntityBaseViewMetaData
      Get
        Return If(_baseViews.ContainsKey(name), _baseViews(name), Nothing)
      End Get
    End Property

    Public Function AllowInPlaceEditing() As Boolean
      ' Allowed when Value gives Nothing for the column; otherwise the flag decides. Unlike its
      ' neighbours, this is a function rather than a property.
      Return Value("AllowInPlaceEditing") Is Nothing OrElse Flag("AllowInPlaceEditing")
    End Function

    Public ReadOnly Property FieldLevelSecurity As Boolean
      Get
        Return Flag("FieldLevelSecurity")
      End Get
    End Property

    Public ReadOnly Property EnableMRU As Boolean
      Get
        Return Flag("EnableMRU")
      End Get
    End Property

    Public ReadOnly Property EnableRecordsetQueryLimitation As Boolean
      Get
        Return Flag("EnableRecordsetQueryLimitation")
      End Get
    End Property

    Public ReadOnly Property DefaultPreviewPaneTemplateID As Long
      Get
        ' Passes -1 to Number as the fallback for this column.
        Return Number("DefaultPreviewPaneTemplateID", -1)
      End Get
    End Property

    ''' <summary>The entity's display name in that culture, else its display name.</summary>
    Public Function DisplayNameWithCulture(cultureID As Integer, plural As Boolean, credentials As UserCredentials) As String
      ' DisplayName is used when it has a value; otherwise the entity's Name is used. Either text
      ' then goes to CultureUtility for that culture's version.
      Dim display = If(Value("DisplayName") Is Nothing, Text("Name"), Text("DisplayName"))
      Return CultureUtility.GetCultureLocal(display, cultureID, credentials)
    End Function
  End Class

  ''' <summary>
  ''' Keys each field by its Name for the lookups NamedCollection offers.
  ''' </summary>
  Public Class EntityFieldCollection
    Inherits NamedCollection(Of EntityFieldMetaData)

    Protected Overrides Function GetKeyForItem(item As EntityFieldMetaData) As String
      Return item.Name
    End Function
  End Class

  ''' <summary>One field of an entity, as the EntityFields table describes it.</summary>
  Public Class EntityFieldMetaData
    Inherits NamedMetadataRow

    ''' <summary>
    ''' The entity this field belongs to, set once by the constructor.
    ''' </summary>
    Public ReadOnly Property Entity As EntityInfo

    Friend Sub New(row As DataRow, entity As EntityInfo)
      MyBase.New(row)
      Me.Entity = entity
    End Sub

    ''' <summary>
    ''' Starts from DisplayName, with no fallback to the field's name, and hands it to
    ''' CultureUtility for that culture.
    ''' </summary>
    Public Function DisplayNameWithCulture(cultureID As Integer, plural As Boolean, credentials As UserCredentials) As String
      Return CultureUtility.GetCultureLocal(DisplayName, cultureID, credentials)
    End Function

    Public ReadOnly Property SQLDataType As String
      Get
        ' Normalised so callers can compare plainly: " NVarChar " becomes "nvarchar".
        ' ZalleviaGenericEntityField.DbType parses this text, ignoring case, into a SqlDbType.
        Return Text("SQLDataType").Trim().ToLowerInvariant()
      End Get
    End Property

    Public ReadOnly Property SQLFieldScale As Integer
      Get
        ' CInt throws OverflowException when Number gives a value outside the Integer range.
        Return CInt(Number("SQLFieldScale"))
      End Get
    End Property

    Public ReadOnly Property ExtendedType As String
      Get
        Return Text("ExtendedType")
      End Get
    End Property

    Public ReadOnly Property IsRequired As Boolean
      Get
        Return Flag("IsRequired")
      End Get
    End Property

    ''' <summary>
    ''' True unless the column holds a value and its flag is false. ZalleviaGenericEntityBase.Save
    ''' writes only the fields for which this is True.
    ''' </summary>
    Public ReadOnly Property InTable As Boolean
      Get
        Return Value("InTable") Is Nothing OrElse Flag("InTable")
      End Get
    End Property

    ''' <summary>
    ''' Like InTable, this property defaults to True when Value gives Nothing, as do DefaultInView,
    ''' AllowInPlaceEditing and AllowSorting below.
    ''' </summary>
    Public ReadOnly Property Updateable As Boolean
      Get
        Return Value("Updateable") Is Nothing OrElse Flag("Updateable")
      End Get
    End Property

    Public ReadOnly Property EncryptData As Boolean
      Get
        Return Flag("EncryptData")
      End Get
    End Property

    Public ReadOnly Property DefaultInView As Boolean
      Get
        Return Value("DefaultInView") Is Nothing OrElse Flag("DefaultInView")
      End Get
    End Property

    Public ReadOnly Property IsSequence As Boolean
      Get
        Return Flag("IsSequence")
      End Get
    End Property

    Public ReadOnly Property AllowInPlaceEditing As Boolean
      Get
        Return Value("AllowInPlaceEditing") Is Nothing OrElse Flag("AllowInPlaceEditing")
      End Get
    End Property

    Public ReadOnly Property AllowSorting As Boolean
      Get
        Return Value("AllowSorting") Is Nothing OrElse Flag("AllowSorting")
      End Get
    End Property

    ''' <summary>A link to another entity's field: the entity and field the value is looked up in.</summary>
    Public ReadOnly Property LinkedEntity As String
      Get
        Return Text("LinkedEntity")
      End Get
    End Property

    Public ReadOnly Property LinkedEntityField As String
      Get
        Return Text("LinkedEntityField")
      End Get
    End Property

    ''' <summary>A field shown from a joined entity, through the foreign key field named in JoinForeignKey.</summary>
    Public ReadOnly Property JoinedEntity As String
      Get
        Return Text("JoinedEntity")
      End Get
    End Property

    Public ReadOnly Property JoinedField As String
      Get
        Return Text("JoinedField")
      End Get
    End Property

    Public ReadOnly Property JoinForeignKey As String
      Get
        Return Text("JoinForeignKey")
      End Get
    End Property

    Public ReadOnly Property LinkType As FieldLinkType
      Get
        ' CType does not check the number: 1 gives Join, while 5 gives an unnamed FieldLinkType
        ' that matches none of the three names.
        Return CType(Number("LinkType"), FieldLinkType)
      End Get
    End Property

    Public ReadOnly Property ParentLinkedValue As String
      Get
        Return Text("ParentLinkedValue")
      End Get
    End Property

    Public ReadOnly Property GUITypeSingleSelect As FieldGUITypeSingleSelect
      Get
        ' The same unchecked conversion as LinkType: 2 gives LinkBox, and a number outside 0 to 2
        ' gives an unnamed value.
        Return CType(Number("GUITypeSingleSelect"), FieldGUITypeSingleSelect)
      End Get
    End Property

    Public ReadOnly Property SupportsMultipleCurrencies As Boolean
      Get
        Return Flag("SupportsMultipleCurrencies")
      End Get
    End Property

    ''' <summary>The field that holds the currency type, written Entity.Field.</summary>
    Public ReadOnly Property CurrencyTypeField As String
      Get
        Return Text("CurrencyTypeField")
      End Get
    End Property
  End Class

  ''' <summary>A named base view of an entity (for example a sub-type's), with its fields' entity fields.</summary>
  Public Class EntityBaseViewMetaData
    Inherits MetadataRow

    ''' <summary>
    ''' Keyed by FieldName without regard to case; when a name repeats, the last row is kept.
    ''' </summary>
    Private ReadOnly _fields As New Dictionary(Of String, EntityBaseViewFieldMetaData)(StringComparer.OrdinalIgnoreCase)

    Friend Sub New(row As DataRow, fieldRows As IEnumerable(Of DataRow))
      MyBase.New(row)
      For Each field In fieldRows
        _fields(CStr(field("FieldName"))) = New EntityBaseViewFieldMetaData(field)
      Next
    End Sub

    Public ReadOnly Property BaseView As String
      Get
        Return Text("BaseView")
      End Get
    End Property

    ''' <summary>
    ''' An unknown name gives Nothing rather than an exception.
    ''' </summary>
    Public ReadOnly Property Fields(name As String) As EntityBaseViewFieldMetaData
      Get
        Return If(_fields.ContainsKey(name), _fields(name), Nothing)
      End Get
    End Property
  End Class

  Public Class EntityBaseViewFieldMetaData
    Inherits MetadataRow

    Friend Sub New(row As DataRow)
      MyBase.New(row)
    End Sub

    Public ReadOnly Property EntityField As String
      Get
        Return Text("EntityField")
      End Get
    End Property
  End Class

  ''' <summary>An action that an entity offers on its records, created by assembly and class.</summary>
  Public Class EntityAction
    Inherits MetadataRow

    Friend Sub New(row As DataRow)
      MyBase.New(row)
    End Sub

    Public ReadOnly Property Name As String
      Get
        Return Text("Name")
      End Get
    End Property

    Public ReadOnly Property NameCultureStringID As Long
      Get
        ' Passes -1 to Number as the fallback for this column.
        Return Number("NameCultureStringID", -1)
      End Get
    End Property

    Public ReadOnly Property RunFromPromptedView As Boolean
      Get
        Return Flag("RunFromPromptedView")
      End Get
    End Property

    Public ReadOnly Property RunFromTemporaryView As Boolean
      Get
        Return Flag("RunFromTemporaryView")
      End Get
    End Property

    Public ReadOnly Property ObjectName As String
      Get
        Return Text("ObjectName")
      End Get
    End Property

    Public ReadOnly Property AssemblyName As String
      Get
        Return Text("AssemblyName")
      End Get
    End Property

    Public ReadOnly Property ClassName As String
      Get
        Return Text("ClassName")
      End Get
    End Property

    ''' <summary>The name of the action's icon in the object repository.</summary>
    Public ReadOnly Property Icon As String
      Get
        Return Text("Icon")
      End Get
    End Property
  End Class

  ''' <summary>The entity metadata of the process, by entity name.</summary>
  Public Class MetadataSingleton
    ''' <summary>
    ''' One shared instance, created when the class is first used; it holds no state of its own.
    ''' </summary>
    Public Shared ReadOnly Property Instance As New MetadataSingleton

    Public Function EntityMetaData(entityName As String, credentials As UserCredentials) As EntityLevelMetaData
      ' Each call builds a new ZalleviaApplication from the credentials and asks it for the
      ' entity's metadata, so this class caches nothing between calls.
      Return New ZalleviaApplication(credentials).Entity(entityName).EntityMetaData
    End Function
  End Class

End Namespace
