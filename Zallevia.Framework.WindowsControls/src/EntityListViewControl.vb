Option Strict On
Option Explicit On

Imports Infragistics.Win.UltraWinToolbars
Imports Zallevia.Framework.ExceptionManagement
Imports Zallevia.Framework.Application
Imports Zallevia.Framework.BusinessLogic
Imports Zallevia.Framework.BusinessLogic.GenericEntity
Imports Zallevia.Framework.DataServices

Partial Public Class EntityListView
    Inherits System.Windows.Forms.UserControl
    Implements Zallevia.Framework.DigitalDashboard.IDashboardComponent, IZalleviaViewPlugIn, IZalleviaViewExecuteNonUI, IFormComponent

    ''' <summary>
    ''' Builds one grid column from a saved view field: records its state in _columnInfo, sets the
    ''' caption, in-place edit rights, colours, fonts, number format and currency link, then adds it
    ''' to Columns.
    ''' </summary>
    Private Sub CreateColumn(ByVal field As ViewField, ByVal fieldEntity As EntityInfo, ByVal info As ViewInfo, ByVal allowInPlaceEditing As Boolean, ByVal useInPlaceEditPermission As Boolean)
        Dim vf As ViewField = field
        Dim col As New ELVColumn(fieldEntity, _viewId)
        col.ViewField = field
        Dim v As ColumnState
        v.Width = vf.Width
        v.Sequence = vf.Sequence
        ' Hashtable.Add throws on a duplicate key, so two view fields whose trimmed names match
        ' stop here before the second column is added.
        _columnInfo.Add(vf.FieldName.Trim, v)

        col.Name = vf.FieldName.Trim
        If Not IsNothing(_userCredentials) Then
            col.DisplayName = CultureUtility.GetCultureLocal(vf.DisplayName.Trim, _userCredentials.CultureID, _userCredentials)
        Else
            col.DisplayName = vf.DisplayName.Trim
        End If
        col.AllowResizing = vf.AllowResizing
        col.Visible = vf.Visible
        ' set additional default to the ELVColumn.
        col.WordWrap = vf.WrapText
        col.Width = vf.Width
        ' The field's own alignment is used only when the view has custom formatting, field-level
        ' formatting is on, and the field does not defer to the view. The same test picks the
        ' colours below.
        If info.CustomFormatting AndAlso info.FieldLevelFormatting AndAlso (vf.UseViewFormatting = False) Then
            col.Alignment = vf.TextAlignment
        Else
            col.Alignment = vf.DefaultAlignment
        End If
        ' A column with no entity field is never editable in place. Switching it off here also
        ' lets the checks below read col.EntityField.
        If allowInPlaceEditing AndAlso (Not col.ViewField Is Nothing) AndAlso (col.EntityField Is Nothing) Then
            col.AllowInPlaceEdit = False
        Else
            ' check for Security permissions related to in place edit
            ' and set permission accordingly
            If allowInPlaceEditing Then
                ' Only fields of this list's own entity can be edited directly; the entity name
                ' compare ignores case.
                If col.ViewField Is Nothing OrElse String.Compare(col.ViewField.Entity, EntityName, True) = 0 Then
                    ' Edits are refused for the ID field, non-updateable fields, fields not in the
                    ' table, and fields that carry a parent linked value.
                    If col.EntityField.Updateable AndAlso col.EntityField.InTable AndAlso (col.EntityField.Name <> "ID") AndAlso Len(col.EntityField.ParentLinkedValue) = 0 Then
                        If useInPlaceEditPermission Then
                            If fieldEntity.GetFieldPermissions(col.EntityField.Name).InPlaceEdit = EntityPermissionType.esSet Then
                                col.AllowInPlaceEdit = True
                            Else
                                col.AllowInPlaceEdit = False
                            End If
                        Else
                            col.AllowInPlaceEdit = True
                        End If
                        ' Jumping to LoadVF skips the linked-field check and the reset to False
                        ' further down.
                        GoTo LoadVF
                    End If
                End If
            End If
            ' check if this column is an embedded field and permit in place edit.
            If allowInPlaceEditing Then
                If col.ViewField Is Nothing OrElse String.Compare(col.ViewField.Entity, EntityName, True) = 0 Then

                    ' A linked field is edited through the joined entity's object, so its rights
                    ' come from the target entity.
                    If IsLinkedField(col.EntityField) Then
                        ' this column is an embedded field.
                        Try
                            Dim targetEntity As EntityInfo = _zalleviaApplication.Entity(col.EntityField.JoinedEntity)
                            Dim ge As ZalleviaGenericEntityBase = GetLinkedEntityObject(col.EntityField.JoinedEntity, col.EntityField.JoinedField)
                            col.IsEmbeddedVirtualField = True
                            col.EmbeddedVirtualTargetGE = ge
                            ' Without field-level security on the target, editing is allowed. With
                            ' it, the permission is looked up by the linked object's "Name" value,
                            ' and a missing linked object means no edit.
                            If Not targetEntity.EntityMetaData.FieldLevelSecurity Then
                                col.AllowInPlaceEdit = True     ' basic permissions assumed
                            Else
                                ' check if logical field level security applies.
                                If ge Is Nothing Then
                                    col.AllowInPlaceEdit = False
                                Else
                                    If targetEntity.GetFieldPermissions(Convert.ToString(ge.GetValue("Name"))).InPlaceEdit = EntityPermissionType.esSet Then
                                        col.AllowInPlaceEdit = True
                                    Else
                                        col.AllowInPlaceEdit = False
                                    End If
                                End If
                            End If
                        Catch ex As Exception
                            ' The failure is published and not rethrown. The column is still
                            ' added, and AllowInPlaceEdit keeps whatever was set before the
                            ' failure.
                            ExceptionManager.Publish(ex)
                        End Try
                        GoTo LoadVF
                    End If
                End If
            End If
            ' Reached only when neither permission branch jumped to LoadVF.
            col.AllowInPlaceEdit = False
        End If
LoadVF:
        Dim converter As New ColorConverter()
        ' set to values from the Column's ViewField
        If info.CustomFormatting AndAlso info.FieldLevelFormatting AndAlso (vf.UseViewFormatting = False) Then
            ' A bad colour is published rather than rethrown, so column creation goes on.
            Try
                col.BackColor = vf.BackColor
                col.TextColor = vf.TextColor
            Catch ex As Exception
                ExceptionManager.Publish(ex)
            End Try
        Else
            col.BackColor = Color.White
            If info.CustomFormatting Then
                col.TextColor = info.TextColor
            Else
                col.TextColor = Me.ForeColor
            End If
        End If
        If info.CustomFormatting Then
            ' View-level fonts apply unless field-level formatting is on and the field does not
            ' defer. Only the field-level branch copies border and number-format settings.
            If info.FieldLevelFormatting = False Or (info.FieldLevelFormatting And vf.UseViewFormatting) Then
                ' default formatting for view is to be used.
                ' set it after the reset code above
                col.FontName = info.FontName
                col.FontSize = info.FontSize
                col.FontBold = info.FontBold
                col.FontItalic = info.FontItalic
                col.FontUnderline = info.FontUnderline
            Else
                ' field level formatting is turned on and values are available.
                col.FontName = vf.FontName
                col.FontSize = vf.FontSize
                col.FontBold = vf.FontBold
                col.FontItalic = vf.FontItalic
                col.FontUnderline = vf.FontUnderline
                col.BorderColor = vf.BorderColor
                col.BorderStyle = vf.BorderStyle
                col.BorderWidth = vf.BorderWidth
                col.FormatCategory = vf.FormatCategory
                col.FormatDecimalPlaces = vf.FormatDecimalPlaces
                col.FormatNegativeNumType = vf.FormatNegativeNumType
                col.FormatString = vf.FormatString
                col.FormatUse1000Separator = vf.FormatUse1000Separator
            End If
        Else
            ' Without custom formatting, DECIMAL and NUMERIC columns get a grouping format. That
            ' format is Nothing when the view has grouping off.
            If Not col.SQLDataType Is Nothing Then
                If col.SQLDataType.Trim.ToUpper = "DECIMAL" OrElse col.SQLDataType.Trim.ToUpper = "NUMERIC" Then
                    ' set a default format for the column
                    col.FormatString = GetGroupingFormat(info, col)
                End If
            End If
        End If
        If Not col.EntityField Is Nothing Then
            If UCase(vf.EntityFieldMetadata.SQLDataType) = "MONEY" Then
                If vf.EntityFieldMetadata.SupportsMultipleCurrencies Then
                    If Not vf.EntityFieldMetadata.CurrencyTypeField = "" Then
                        Dim aryCurrencyTypeFieldName(1) As String
                        ' CurrencyTypeField is read as "Part.Part", and the text after the first
                        ' dot becomes the link. For "A.B.C" that is "B". With no dot, no link is
                        ' set.
                        If InStr(vf.EntityFieldMetadata.CurrencyTypeField, ".") > 0 Then
                            aryCurrencyTypeFieldName = Split(vf.EntityFieldMetadata.CurrencyTypeField, ".")
                            col.LinkedCurrencyTypeID = aryCurrencyTypeFieldName(1)
                        End If
                    End If
                End If
            End If
        End If
        Columns.Add(col)
        vf = Nothing
    End Sub

    ''' <summary>
    ''' Columns are built from the reader only when none exist yet. Each one is 120 wide and not
    ''' editable, and the InPlaceEdit tool is hidden either way.
    ''' </summary>
    Private Sub AddColumnsFromReader(ByRef dr As IDataReader)
        Me.uToolbar.Tools(StringLookup.Decode("ᒲᓗᒹᓕᓊᓌᓎᒮᓍᓒᓝ")).SharedProps.Visible = False
        ' if the columns collection is empty then we haven't loaded yet - load the columns here
        ' this will happen if the view was empty/stale
        If Me.Columns.Count = 0 Then
            For i As Integer = 0 To dr.FieldCount - 1
                Dim col As New ELVColumn(_zalleviaApplication.Entity(_entityName), dr.GetDataTypeName(i))
                col.Name = dr.GetName(i)
                col.Width = 120
                col.AllowInPlaceEdit = False
                Me.Columns.Add(col)
            Next
        End If
    End Sub

    Private Function HasMultipleCurrencyTypes() As Boolean
        Dim nCurrencyTypes As Integer
        Dim Action As New DataAction(_userCredentials)
        Dim sCommandText As String

        ' True only when vwCurrencyTypes holds more than one row.
        sCommandText = "Select Count(*) from " & _zalleviaApplication.GetEntityBaseDatabase("Currency Types") & "..vwCurrencyTypes"
        nCurrencyTypes = CInt(Action.ExecuteScalar(sCommandText))

        If nCurrencyTypes > 1 Then
            Return True
        End If
        Return False

    End Function

    ''' <summary>
    ''' Returns a default format string for a given column
    ''' </summary>
    ''' <param name="info"><c>ViewInfo</c> object representing the current view in the application</param>
    ''' <param name="column"><c>ELVColumn</c> object for which the format is to be returned</param>
    ''' <returns><c>String</c> containing the default format to be applied on the given column</returns>
    ''' <remarks>
    ''' <para>Currently applicable for fields with SQL Datatype of <c>NUMERIC</c> and <c>DECIMAL</c></para>
    ''' </remarks>
    Private Function GetGroupingFormat(ByVal info As ViewInfo, ByVal column As ELVColumn) As String
        ' check if the view has asked to group by - needed to group by datatype
        If (Not info Is Nothing) AndAlso info.GroupingEnabled Then
            Dim sFormat As String
            Dim UcaseDatatype As String
            UcaseDatatype = column.SQLDataType.Trim.ToUpper
            If UcaseDatatype = "DECIMAL" OrElse UcaseDatatype = "NUMERIC" Then
                sFormat = ""

                ' add the # placeholders based on the setting and then
                ' check if it is to use a 1000 separator.
                If column.FormatUse1000Separator = True Then
                    sFormat = "#,##0"
                Else
                    sFormat = "###0"
                End If

                ' If the # of decimals is greater than 0, add it.
                If column.EntityField.SQLFieldScale > 0 Then
                    sFormat = sFormat & "." & RepeatString(column.EntityField.SQLFieldScale, CStr(Convert.ToChar("0")))
                End If

                Return sFormat
            Else
                ' if it is not a decimal or numeric field, exit the function and return nothing.
                Return Nothing
            End If
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Returns a default format string for a given column based on its format settings
    ''' </summary>
    ''' <param name="column"><c>ELVColumn</c> object for which the format is to be returned</param>
    ''' <returns><c>String</c> containing the default format to be applied on the given column</returns>
    Private Function GetNumberFormat(ByVal column As ELVColumn) As String
        ' Like GetGroupingFormat but driven by FormatDecimalPlaces. Separator off with 3 places
        ' gives "###0.000".
        Dim sFormat As String

        ' add the # placeholders based on the setting and then
        ' check if it is to use a 1000 separator.
        If column.FormatUse1000Separator = True Then
            sFormat = "#,##0"
        Else
            sFormat = "###0"
        End If

        ' If the # of decimals is greater than 0, add it.
        If column.FormatDecimalPlaces > 0 Then
            sFormat = sFormat & "." & RepeatString(column.FormatDecimalPlaces, CStr(Convert.ToChar("0")))
        End If
        Return sFormat
    End Function

    Private ReadOnly Property LoadCurrencyType() As CurrencyTypeData
        Get
            Dim Action As New DataAction(_userCredentials)
            Dim sSQL As String
            ' Every read runs the query and overwrites _currencyTypeId. An ID of zero or less
            ' clears the cached type. The cached object is reused while the ID is unchanged;
            ' otherwise it is fetched from CurrencyTypeCache.
            sSQL = "Select ID from " & _zalleviaApplication.GetEntityBaseDatabase("Currency Types") & "..vwCurrencyTypes"
            _currencyTypeId = CInt(Action.ExecuteScalar(sSQL))
            If _currencyTypeId <= 0 Then
                _currencyType = Nothing
            ElseIf _currencyType Is Nothing OrElse _currencyType.ID <> _currencyTypeId Then
                _currencyType = CurrencyTypeCache.Instance(_zalleviaApplication).CurrencyType(_currencyTypeId, False)
            End If
            Return _currencyType
        End Get
    End Property

    ''' <summary>
    ''' Holds only the ID from the last LoadCurrencyType read, and is 0 before any read.
    ''' </summary>
    Public ReadOnly Property CurrencyTypeID() As Integer
        Get
            Return _currencyTypeId
        End Get
    End Property

    Public ReadOnly Property CurrencyTypeFormat() As String
        Get
            ' LoadCurrencyType must run first because it refreshes _currencyType. When no currency
            ' type exists, "C" is the standard .NET currency format.
            If Not (LoadCurrencyType Is Nothing) Then
                Return _currencyType.FormatString
            Else
                Return "C"
            End If
        End Get
    End Property

End Class
