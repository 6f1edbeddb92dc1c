Imports System.Text.RegularExpressions
Imports Zallevia.Framework.BusinessLogic

Namespace Application

  ''' <summary>
  ''' ViewField.TextAlignment casts the stored number to this enum, so members keep their order.
  ''' ViewField_Default (3) marks "no alignment set", and DefaultAlignment then decides.
  ''' </summary>
  Public Enum ViewFieldAlignment
    Left
    Center
    Right
    ViewField_Default
  End Enum

  ''' <summary>
  ''' Stored numbers map by position; a missing BorderStyle reads as 0, which is NotSet.
  ''' </summary>
  Public Enum ViewFieldBorderStyle
    NotSet
    BorderDiagonalDown
    BorderDiagonalUp
    BorderHorizontal
    BorderLeft
    BorderNone
    BorderOutline
    BorderRight
    BorderVertical
  End Enum

  ''' <summary>
  ''' A missing FormatCategory reads as 0, which is None; the stored number picks the member by
  ''' position.
  ''' </summary>
  Public Enum ViewFieldFormatCategory
    None
    SSN
    Phone
    [Date]
    Currency
    [Custom]
    Numeric
    NumericCommas
  End Enum

  Public Enum ViewFieldFormatNegativeNum
    Minus
    Parentheses
  End Enum

  ''' <summary>
  ''' ViewField.ZalleviaFieldType derives one of these from the column's SQL type name.
  ''' </summary>
  Public Enum ZalleviaDataFieldType
    adText
    adNumeric
    adDate
  End Enum

  ''' <summary>Reads the columns of one metadata row; a missing column or NULL gives the type's empty value.</summary>
  Public MustInherit Class MetadataRow
    ''' <summary>
    ''' May be Nothing; Value then answers Nothing for every column, so the typed readers all return
    ''' their empty values.
    ''' </summary>
    Protected Friend ReadOnly Row As DataRow

    Protected Sub New(row As DataRow)
      Me.Row = row
    End Sub

    ''' <summary>The row's value for a column, or Nothing.</summary>
    Public Function Value(name As String) As Object
      ' Each of three cases (no row, a column the table lacks, DBNull) returns Nothing. Metadata
      ' tables without a newer column still read.
      If Row Is Nothing OrElse Not Row.Table.Columns.Contains(name) OrElse IsDBNull(Row(name)) Then Return Nothing
      Return Row(name)
    End Function

    Protected Function Text(name As String) As String
      ' CStr of Nothing is Nothing, so the If turns a missing text into "".
      Return If(CStr(Value(name)), "")
    End Function

    Protected Function Flag(name As String) As Boolean
      ' Missing or NULL is False. A present value goes through CBool, so 0 is False and any other
      ' number is True.
      Return Value(name) IsNot Nothing AndAlso CBool(Value(name))
    End Function

    Protected Function Number(name As String, Optional empty As Long = 0) As Long
      ' The caller's empty value applies only to missing or NULL; a stored value that is not
      ' numeric makes CLng throw.
      Return If(Value(name) Is Nothing, empty, CLng(Value(name)))
    End Function

    Protected Function Colour(name As String) As Color
      ' Missing gives Color.Empty. Otherwise the text is parsed as HTML colour, e.g. "#FF0000"
      ' gives red.
      Return If(Value(name) Is Nothing, Color.Empty, ColorTranslator.FromHtml(CStr(Value(name))))
    End Function
  End Class

  ''' <summary>Items by name, ignoring case; an unknown name gives Nothing.</summary>
  Public MustInherit Class NamedCollection(Of T As Class)
    Inherits ObjectModel.KeyedCollection(Of String, T)

    Protected Sub New()
      ' Keys compare ignoring case, so "Name" and "NAME" are one key, and adding both throws.
      ' Subclasses supply GetKeyForItem.
      MyBase.New(StringComparer.OrdinalIgnoreCase)
    End Sub

    Default Public Overloads ReadOnly Property Item(name As String) As T
      Get
        ' Hides the base indexer, which throws for an unknown key, and returns Nothing instead.
        Return If(Contains(name), MyBase.Item(name), Nothing)
      End Get
    End Property
  End Class

  ''' <summary>A metadata row with an ID, a name and a display name (the name when it has none).</summary>
  Public MustInherit Class NamedMetadataRow
    Inherits MetadataRow

    Protected Sub New(row As DataRow)
      MyBase.New(row)
    End Sub

    Public ReadOnly Property ID As Long
      Get
        ' 0 when the row has no ID; ViewInfo.ViewID uses -1 instead.
        Return Number("ID")
      End Get
    End Property

    Public ReadOnly Property Name As String
      Get
        Return Text("Name")
      End Get
    End Property

    Public ReadOnly Property DisplayName As String
      Get
        ' Only a missing or NULL DisplayName falls back to Name; an empty string is returned as it
        ' is.
        Return If(Value("DisplayName") Is Nothing, Name, Text("DisplayName"))
      End Get
    End Property
  End Class

  ''' <summary>A view's or a field's text colour and font.</summary>
  Public MustInherit Class FormattedMetadataRow
    Inherits MetadataRow

    Protected Sub New(row As DataRow)
      MyBase.New(row)
    End Sub

    Public ReadOnly Property TextColor As Color
      Get
        Return Colour("TextColor")
      End Get
    End Property

    Public ReadOnly Property FontName As String
      Get
        Return Text("FontName")
      End Get
    End Property

    Public ReadOnly Property FontSize As Single
      Get
        ' Read through Number, and so through CLng: a stored 10.5 becomes 10, and a missing size
        ' gives 8.
        Return CSng(Number("FontSize", 8))
      End Get
    End Property

    Public ReadOnly Property FontBold As Boolean
      Get
        Return Flag("FontBold")
      End Get
    End Property

    Public ReadOnly Property FontItalic As Boolean
      Get
        Return Flag("FontItalic")
      End Get
    End Property

    Public ReadOnly Property FontUnderline As Boolean
      Get
        Return Flag("FontUnderline")
      End Get
    End Property
  End Class

  ''' <summary>A saved view: its SQL, layout, formatting and sub-views, from the Views tables.</summary>
  Public Class ViewInfo
    Inherits FormattedMetadataRow

    ''' <summary>
    ''' The output kind that the list view's save, print and mail calls take.
    ''' </summary>
    Public Enum ViewOutputType
      ExcelData
      DataOnly
      PDF
    End Enum

    ''' <summary>
    ''' Filled once in the constructor, in the order of the rows given. Nothing here sorts them by
    ''' Sequence.
    ''' </summary>
    Public ReadOnly Property ViewFields As New ViewFields
    Public ReadOnly Property SubViews As New List(Of SubView)

    Friend Sub New(row As DataRow, fields As DataRowCollection, subViews As DataRowCollection)
      MyBase.New(row)
      For Each field As DataRow In fields
        ViewFields.Add(New ViewField(field))
      Next
      For Each subView As DataRow In subViews
        Me.SubViews.Add(New SubView(subView))
      Next
    End Sub

    Public ReadOnly Property ViewID As Long
      Get
        ' -1 when the row has no ID, so an unsaved view can be told apart from any stored one.
        Return Number("ID", -1)
      End Get
    End Property

    Public ReadOnly Property ViewName As String
      Get
        Return Text("Name")
      End Get
    End Property

    Public Overrides Function ToString() As String
      Return ViewName
    End Function

    Public ReadOnly Property EntityID As Long
      Get
        Return Number("EntityID", -1)
      End Get
    End Property

    Public ReadOnly Property ViewSQL As String
      Get
        Return Text("ViewSQL")
      End Get
    End Property

    ''' <summary>True when the view's SQL asks the user for values (a PROMPT tag).</summary>
    Public ReadOnly Property IsPromptedView As Boolean
      Get
        ' Ignores case, like the Prompt class's tag pattern, so "<prompt" also counts.
        Return ViewSQL.IndexOf("<PROMPT", StringComparison.OrdinalIgnoreCase) >= 0
      End Get
    End Property

    Public ReadOnly Property IsEntityBaseView As Boolean
      Get
        Return Flag("IsEntityBaseView")
      End Get
    End Property

    Public ReadOnly Property EntityBaseViewName As String
      Get
        Return Text("EntityBaseViewName")
      End Get
    End Property

    Public ReadOnly Property BaseView As String
      Get
        Return Text("BaseView")
      End Get
    End Property

    Public ReadOnly Property BaseDatabase As String
      Get
        Return Text("BaseDatabase")
      End Get
    End Property

    Public ReadOnly Property IsCustomSQL As Boolean
      Get
        Return Flag("IsCustomSQL")
      End Get
    End Property

    Public ReadOnly Property ShowPreviewPane As Boolean
      Get
        Return Flag("ShowPreviewPane")
      End Get
    End Property

    Public ReadOnly Property FormTemplateID As Long
      Get
        Return Number("FormTemplateID", -1)
      End Get
    End Property

    Public ReadOnly Property RecordTemplateID As Long
      Get
        Return Number("RecordTemplateID", -1)
      End Get
    End Property

    Public ReadOnly Property PreviewPaneTemplateID As Long
      Get
        Return Number("PreviewPaneTemplateID", -1)
      End Get
    End Property

    Public ReadOnly Property PagingEnabled As Boolean
      Get
        Return Flag("PagingEnabled")
      End Get
    End Property

    Public ReadOnly Property PagingSize As Integer
      Get
        ' 50 rows per page when no size is stored.
        Return CInt(Number("PagingSize", 50))
      End Get
    End Property

    Public ReadOnly Property GroupingEnabled As Boolean
      Get
        Return Flag("GroupingEnabled")
      End Get
    End Property

    Public ReadOnly Property GroupingSubtotalPosition As Integer
      Get
        Return CInt(Number("GroupingSubtotalPosition"))
      End Get
    End Property

    Public ReadOnly Property GroupField As String
      Get
        Return Text("GroupField")
      End Get
    End Property

    Public ReadOnly Property GroupFieldLocalString As String
      Get
        Return Text("GroupFieldLocalString")
      End Get
    End Property

    Public ReadOnly Property GroupingCaption As String
      Get
        Return Text("GroupingCaption")
      End Get
    End Property

    Public ReadOnly Property RowHeight As Integer
      Get
        Return CInt(Number("RowHeight"))
      End Get
    End Property

    Public ReadOnly Property PrimarySortField As String
      Get
        Return Text("PrimarySortField")
      End Get
    End Property

    Public ReadOnly Property PrimarySortAsc As Boolean
      Get
        ' Ascending unless the row explicitly stores false; missing or NULL sorts ascending.
        Return Value("PrimarySortAsc") Is Nothing OrElse Flag("PrimarySortAsc")
      End Get
    End Property

    Public ReadOnly Property CustomFormatting As Boolean
      Get
        Return Flag("CustomFormatting")
      End Get
    End Property

    Public ReadOnly Property FieldLevelFormatting As Boolean
      Get
        Return Flag("FieldLevelFormatting")
      End Get
    End Property

    Public ReadOnly Property WrapCaption As Boolean
      Get
        Return Flag("WrapCaption")
      End Get
    End Property

    Public ReadOnly Property RowBackColor As Color
      Get
        Return Colour("RowBackColor")
      End Get
    End Property

    Public ReadOnly Property AlternateRowBackColor As Color
      Get
        Return Colour("AlternateRowBackColor")
      End Get
    End Property

    ''' <summary>
    ''' Leading whitespace, then SELECT as a whole word. The \b keeps "SELECTED" from matching.
    ''' </summary>
    Private Shared ReadOnly FirstSelect As New Regex("^\s*SELECT\b", RegexOptions.IgnoreCase)

    ''' <summary>The statement, preceded by the read-uncommitted isolation level when it is a query.</summary>
    Public Function SetIsolationReadUncommitted(sql As String) As String
      ' Only statements that begin with SELECT get the prefix. "  select * from X" is prefixed,
      ' while "WITH c AS (…)" or "EXEC p" comes back unchanged.
      If Not FirstSelect.IsMatch(sql) Then Return sql
      Return "SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED; " & sql
    End Function
  End Class

  ''' <summary>A view's fields by position or name, in sequence.</summary>
  Public Class ViewFields
    Inherits List(Of ViewField)

    Default Public Overloads ReadOnly Property Item(name As String) As ViewField
      Get
        ' List.Find gives Nothing when no field matches; with duplicate names, the first in list
        ' order wins.
        Return Find(Function(f) String.Equals(f.FieldName, name, StringComparison.OrdinalIgnoreCase))
      End Get
    End Property

    Public Overloads Function IndexOf(name As String) As Integer
      ' -1 when no field has the name, matching the first one ignoring case otherwise.
      Return FindIndex(Function(f) String.Equals(f.FieldName, name, StringComparison.OrdinalIgnoreCase))
    End Function
  End Class

  ''' <summary>One column of a view: its caption, layout and formatting.</summary>
  Public Class ViewField
    Inherits FormattedMetadataRow

    Friend Sub New(row As DataRow)
      MyBase.New(row)
    End Sub

    Public ReadOnly Property FieldName As String
      Get
        Return Text("FieldName")
      End Get
    End Property

    Public ReadOnly Property DisplayName As String
      Get
        ' Like NamedMetadataRow.DisplayName, only a missing value falls back, here to FieldName.
        Return If(Value("DisplayName") Is Nothing, FieldName, Text("DisplayName"))
      End Get
    End Property

    Public ReadOnly Property Width As Integer
      Get
        ' 100 when no width is stored.
        Return CInt(Number("Width", 100))
      End Get
    End Property

    Public ReadOnly Property Sequence As Integer
      Get
        Return CInt(Number("Sequence"))
      End Get
    End Property

    Public ReadOnly Property Visible As Boolean
      Get
        ' Visible unless explicitly false, so columns from older metadata still show.
        Return Value("Visible") Is Nothing OrElse Flag("Visible")
      End Get
    End Property

    Public ReadOnly Property AllowResizing As Boolean
      Get
        Return Value("AllowResizing") Is Nothing OrElse Flag("AllowResizing")
      End Get
    End Property

    Public ReadOnly Property WrapText As Boolean
      Get
        Return Flag("WrapText")
      End Get
    End Property

    ''' <summary>The entity whose field this column shows.</summary>
    Public ReadOnly Property Entity As String
      Get
        Return Text("Entity")
      End Get
    End Property

    Public ReadOnly Property SQLDataType As String
      Get
        Return Text("SQLDataType")
      End Get
    End Property

    Public ReadOnly Property ZalleviaFieldType As ZalleviaDataFieldType
      Get
        ' Trimmed and lower-cased, so "DateTime " gives adDate. Names not listed, such as
        ' "varchar", "bit" or "datetime2", fall through to adText.
        Select Case SQLDataType.Trim().ToLowerInvariant()
          Case "date", "datetime", "smalldatetime"
            Return ZalleviaDataFieldType.adDate
          Case "int", "bigint", "smallint", "tinyint", "decimal", "numeric", "money", "float", "real"
            Return ZalleviaDataFieldType.adNumeric
        End Select
        Return ZalleviaDataFieldType.adText
      End Get
    End Property

    Public ReadOnly Property UseViewFormatting As Boolean
      Get
        Return Value("UseViewFormatting") Is Nothing OrElse Flag("UseViewFormatting")
      End Get
    End Property

    Public ReadOnly Property TextAlignment As ViewFieldAlignment
      Get
        ' A missing value and a stored 3 both give ViewField_Default; callers then use
        ' DefaultAlignment.
        Return CType(Number("TextAlignment", ViewFieldAlignment.ViewField_Default), ViewFieldAlignment)
      End Get
    End Property

    Public ReadOnly Property DefaultAlignment As ViewFieldAlignment
      Get
        ' Numeric SQL types align right and everything else left, e.g. "money" gives Right and
        ' "date" gives Left.
        Return If(ZalleviaFieldType = ZalleviaDataFieldType.adNumeric, ViewFieldAlignment.Right, ViewFieldAlignment.Left)
      End Get
    End Property

    Public ReadOnly Property BackColor As Color
      Get
        Return Colour("BackColor")
      End Get
    End Property

    Public ReadOnly Property BorderColor As Color
      Get
        Return Colour("BorderColor")
      End Get
    End Property

    Public ReadOnly Property BorderWidth As Integer
      Get
        Return CInt(Number("BorderWidth"))
      End Get
    End Property

    Public ReadOnly Property BorderStyle As ViewFieldBorderStyle
      Get
        ' Missing gives 0, which is NotSet.
        Return CType(Number("BorderStyle"), ViewFieldBorderStyle)
      End Get
    End Property

    Public ReadOnly Property FormatCategory As ViewFieldFormatCategory
      Get
        ' Missing gives 0, which is None, i.e. no formatting category.
        Return CType(Number("FormatCategory"), ViewFieldFormatCategory)
      End Get
    End Property

    Public ReadOnly Property FormatDecimalPlaces As Integer
      Get
        Return CInt(Number("FormatDecimalPlaces"))
      End Get
    End Property

    Public ReadOnly Property FormatNegativeNumType As ViewFieldFormatNegativeNum
      Get
        ' Missing gives 0, which is Minus.
        Return CType(Number("FormatNegativeNumType"), ViewFieldFormatNegativeNum)
      End Get
    End Property

    Public ReadOnly Property FormatString As String
      Get
        Return Text("FormatString")
      End Get
    End Property

    Public ReadOnly Property FormatUse1000Separator As Boolean
      Get
        Return Flag("FormatUse1000Separator")
      End Get
    End Property

    Public ReadOnly Property CustomFormat As Boolean
      Get
        Return Flag("CustomFormat")
      End Get
    End Property

    Public ReadOnly Property ShowHyperlinkInView As Boolean
      Get
        Return Flag("ShowHyperlinkInView")
      End Get
    End Property

    Public ReadOnly Property AllowReadAccess As Boolean
      Get
        ' Readable unless the row explicitly stores false.
        Return Value("AllowReadAccess") Is Nothing OrElse Flag("AllowReadAccess")
      End Get
    End Property

    ''' <summary>The grid's aggregate for the column's subtotals (0 = none).</summary>
    Public ReadOnly Property AggregateFunction As Integer
      Get
        Return CInt(Number("AggregateFunction"))
      End Get
    End Property

    ''' <summary>
    ''' Not read from the row; it stays Nothing until code outside this class assigns it.
    ''' </summary>
    Public Property EntityFieldMetadata As EntityFieldMetaData

    ''' <summary>
    ''' A click on the field's cell runs the field's ClickSQL with the record (@ID) and whether the
    ''' cell was clicked before (@Again); its first value, when a number, is kept for the next click.
    ''' </summary>
    Public Function ProcessClick(data As DataServices.DataAction, id As Long, again As Boolean) As Object
      ' Nothing, not 0, when the field has no ClickSQL, so callers can tell "no action" from "ran,
      ' no number".
      If Text("ClickSQL") = "" Then Return Nothing
      ' The record ID goes in as BigInt and the again flag as Bit.
      Dim rows = data.GetDataTableParametrized(Text("ClickSQL"), CommandType.Text,
        {data.GetDataParameter("@ID", SqlDbType.BigInt, id), data.GetDataParameter("@Again", SqlDbType.Bit, again)}).Rows
      ' Only the first column of the first row counts. A "42" gives 42L, and no rows or
      ' non-numeric text gives 0L.
      Return If(rows.Count > 0 AndAlso IsNumeric(rows(0)(0)), CLng(rows(0)(0)), 0L)
    End Function
  End Class

  ''' <summary>A view or an entity shown under a row of another view, linked by its fields.</summary>
  Public Class SubView
    Inherits MetadataRow

    Friend Sub New(row As DataRow)
      MyBase.New(row)
    End Sub

    Public ReadOnly Property SubViewID As Long
      Get
        ' -1 when the row names no sub-view, e.g. when the sub-view is an entity rather than a
        ' view.
        Return Number("SubViewID", -1)
      End Get
    End Property

    Public ReadOnly Property EntityID As Long
      Get
        Return Number("EntityID", -1)
      End Get
    End Property

    Public ReadOnly Property EntityName As String
      Get
        Return Text("EntityName")
      End Get
    End Property

    Public ReadOnly Property Name As String
      Get
        Return Text("Name")
      End Get
    End Property

    Public ReadOnly Property Description As String
      Get
        Return Text("Description")
      End Get
    End Property

    Public ReadOnly Property ParentLink As String
      Get
        ' "" when the row has no parent link.
        Return Text("ParentLink")
      End Get
    End Property

    Public ReadOnly Property ChildLink As String
      Get
        Return Text("ChildLink")
      End Get
    End Property

    Public ReadOnly Property IsGenerated As Boolean
      Get
        Return Flag("IsGenerated")
      End Get
    End Property

    Public ReadOnly Property AllowEdit As Boolean
      Get
        Return Flag("AllowEdit")
      End Get
    End Property

    Public ReadOnly Property AllowDelete As Boolean
      Get
        Return Flag("AllowDelete")
      End Get
    End Property

    Public ReadOnly Property SQL As String
      Get
        ' "" when the row stores no SQL of its own.
        Return Text("SQL")
      End Get
    End Property
  End Class

End Namespace
