' Builds the list control's grid columns from its column definitions and the current view, and
' refreshes the entity state the list depends on. RebuildGridColumns resolves the view, raises
' BeforeConfigureGridColumns, applies grid-wide styles, then adds one typed, captioned and styled
' grid column per entry in Me.Columns. It calls GetColumnFormat, GetGroupingFormat and
' LoadComboList to produce format strings and dropdown lists. RefreshEntityState reloads
' permissions, registers a message listener once, sets the visibility of toolbar tools from
' _useSubTypes, and stores the record limit in _recordsetQueryLimit.
Imports Zallevia.Framework.Application
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.BusinessLogic

Partial Public Class EntityListView

    Inherits System.Windows.Forms.UserControl

#Region "Declarations"

#End Region
#Region "ConfiguringGrid"

    ''' <summary>
    ''' Rebuilds every grid column after the first from scratch, so it can run again whenever
    ''' Columns or the view change. Everything after the event sits in one Try that publishes any
    ''' exception, so a failure partway leaves the grid with only the columns added before it.
    ''' </summary>
    Private Sub RebuildGridColumns()
        Dim bCancel As Boolean = False
        Dim vwView As Zallevia.Framework.Application.ViewInfo = Nothing
        Dim objCurrCache As Zallevia.Framework.Application.CurrencyTypeCache
        Dim bColHyperlink As Boolean = False
        Dim bWordWrapHeading As Boolean = False
        Dim uDataAction As DataServices.DataAction
        Dim objFont As Font
        Dim objFontFamily As FontFamily = Nothing
        Dim style As FontStyle

        ' The currency cache is fetched up front but only DECIMAL and NUMERIC columns use it.
        objCurrCache = CurrencyTypeCache.Instance(_zalleviaApplication)

        uDataAction = New DataServices.DataAction(_userCredentials)

        ' A view id of zero or less leaves vwView as Nothing, which selects the default
        ' white/black styling and turns off all field-level formatting below.
        If _viewId > 0 Then
            vwView = _zalleviaApplication.View(_viewId, False)
        End If

        ' Handlers may set bCancel, but it does not stop the rebuild; it only makes DECIMAL and
        ' NUMERIC columns use CurrencyFormatString instead of a format from the currency cache.
        RaiseEvent BeforeConfigureGridColumns(bCancel)
        Try
            ' Header wrapping is reset first so that WrapCaption from a previously shown view does
            ' not carry over.
            fgMain.Styles.Fixed.WordWrap = False

            If Not vwView Is Nothing AndAlso vwView.CustomFormatting Then
                ' If the view's font cannot be built, for example because FontFamily rejects the
                ' name, the colors fall back to white on black and Normal keeps whatever font it
                ' already had.
                Try
                    If vwView.WrapCaption Then
                        fgMain.Styles.Fixed.WordWrap = True
                    End If

                    fgMain.Styles.Normal.BackColor = vwView.RowBackColor
                    fgMain.Styles.Normal.ForeColor = vwView.TextColor

                    objFontFamily = New FontFamily(vwView.FontName)

                    ' now get the style, bold, italic, etc
                    style = FontStyle.Regular
                    ' Flags are combined bitwise, so bold plus underline gives Bold Or Underline
                    ' on top of Regular.
                    If vwView.FontBold Then style = style Or FontStyle.Bold
                    If vwView.FontItalic Then style = style Or FontStyle.Italic
                    If vwView.FontUnderline Then style = style Or FontStyle.Underline

                    objFont = New Font(objFontFamily, vwView.FontSize, style)

                    fgMain.Styles.Normal.Font = objFont

                Catch ex As Exception
                    ExceptionManagement.ExceptionManager.Publish(ex)
                    fgMain.Styles.Normal.BackColor = Color.White
                    fgMain.Styles.Normal.ForeColor = Color.Black
                End Try

                ' Each color sits in its own Try so one bad value falls back alone without undoing
                ' the others.
                Try
                    fgMain.Styles.Alternate.BackColor = vwView.AlternateRowBackColor
                Catch ex As Exception
                    ExceptionManagement.ExceptionManager.Publish(ex)
                    fgMain.Styles.Alternate.BackColor = Color.White
                End Try

                Try
                    fgMain.Styles.Alternate.ForeColor = vwView.TextColor
                Catch ex As Exception
                    ExceptionManagement.ExceptionManager.Publish(ex)
                    fgMain.Styles.Alternate.ForeColor = Color.Black
                End Try
                ' Alternate, highlighted and editing cells share the Normal font, so rows keep one
                ' look while selected or edited.
                fgMain.Styles.Alternate.Font = fgMain.Styles.Normal.Font
                fgMain.Styles.Highlight.Font = fgMain.Styles.Normal.Font
                fgMain.Styles.Editor.Font = fgMain.Styles.Normal.Font

            Else
                ' Without custom formatting every shared style is reset to white, black and the
                ' control's font, which clears any look left by an earlier view.
                fgMain.Styles.Normal.BackColor = Color.White
                fgMain.Styles.Normal.ForeColor = Color.Black
                fgMain.Styles.Normal.Font = Me.Font
                fgMain.Styles.Alternate.BackColor = Color.White
                fgMain.Styles.Alternate.ForeColor = Color.Black
                fgMain.Styles.Alternate.Font = Me.Font
                fgMain.Styles.Highlight.Font = Me.Font
                fgMain.Styles.Editor.Font = fgMain.Styles.Normal.Font
            End If

            ' Removes every column from index 1 on and keeps column 0; with Count = 1 the range is
            ' empty. New columns are appended after it, so Me.Columns(i) ends up in grid column i
            ' + 1.
            fgMain.Cols.RemoveRange(1, fgMain.Cols.Count - 1)

            Dim strDataType As String
            Dim lngCount As Integer
            Dim csView As C1.Win.C1FlexGrid.CellStyle = Nothing
            Dim col As C1.Win.C1FlexGrid.Column

            For lngCount = 0 To Me.Columns.Count - 1
                ' Reset per column, because the hyperlink decision below must not leak into the
                ' next column.
                bColHyperlink = False
                col = fgMain.Cols.Add()

                With col
                    ' The SQL type is trimmed and upper-cased, so "datetime " matches the DATETIME
                    ' case; any unlisted type falls to String.
                    strDataType = Me.Columns(lngCount).SQLDataType.Trim.ToUpper()
                    ' Keeps the source column definition on the grid column so other code can map
                    ' a grid column back to its ELVColumn.
                    .UserData = Me.Columns(lngCount)
                    Select Case strDataType
                        Case "BIT"
                            .DataType = GetType(Boolean)
                        Case "DATETIME", "SMALLDATETIME"
                            .DataType = GetType(DateTime)
                        Case "DATE"
                            .DataType = GetType(DateTime)
                        Case "TIME"
                            .DataType = GetType(DateTime)
                            ' TIME values are still DateTime but show only 24-hour hours and
                            ' minutes.
                            .Format = "HH:mm"
                        Case "BIGINT"
                            .DataType = GetType(Int64)
                        Case "INT"
                            .DataType = GetType(Int32)
                        Case "SMALLINT"
                            .DataType = GetType(Int16)
                        Case "TINYINT"
                            .DataType = GetType(Byte)
                        Case "MONEY", "SMALLMONEY"
                            .DataType = GetType(Decimal)
                            ' 8/3/04 handle custom formatting
                            .Format = Me.GetGroupingFormat(vwView, Me.Columns(lngCount))
                        Case "FLOAT"
                            .DataType = GetType(Double)
                        Case "DECIMAL", "NUMERIC"
                            .DataType = GetType(Decimal)

                            ' default grid to functional currency or multiple currency
                            If Not bCancel Then
                                ' With no entity field, or a field that supports multiple
                                ' currencies: a single currency in use gives the functional
                                ' currency's format; several in use set the decimal places to the
                                ' largest any currency uses and build the format with
                                ' GetColumnFormat. Other fields use CurrencyFormatString.
                                If Me.Columns(lngCount).EntityField Is Nothing OrElse Me.Columns(lngCount).EntityField.SupportsMultipleCurrencies Then
                                    If Not objCurrCache.MultipleCurrenciesInUse Then
                                        .Format = objCurrCache.FunctionalCurrencyType.FormatString
                                    Else
                                        ' This writes to the ELVColumn itself, so the widened
                                        ' decimal places stay on the column definition after the
                                        ' rebuild.
                                        Me.Columns(lngCount).FormatDecimalPlaces = objCurrCache.MaxNumDigitsAfterDecimal

                                        ' 8/3/04 handle custom formatting
                                        .Format = Me.GetColumnFormat(Me.Columns(lngCount))
                                    End If
                                Else
                                    .Format = CurrencyFormatString
                                End If
                            Else
                                .Format = CurrencyFormatString
                            End If
                        Case "IMAGE", "BINARY", "VARBINARY"
                            .DataType = GetType(Byte())
                        Case Else ' all others use text such as, char, varchar, (n)text, uniqueidentifier
                            .DataType = GetType(String)
                    End Select

                    .Name = Me.Columns(lngCount).Name
                    ' Caption choice comes in three branches: a view field, no view or entity
                    ' field, or an entity field alone. A caption set explicitly on the column wins
                    ' when a view field exists.
                    If Not Me.Columns(lngCount).ViewField Is Nothing Then
                        ' figure out our caption
                        ' this case has priority because a view field will be present whether it is built from a template,
                        ' or derived based on the EntityField or LinkField

                        If Me.Columns(lngCount).DisplayNameSet Then

                            .Caption = Me.Columns(lngCount).DisplayName
                        ElseIf Me.Columns(lngCount).ViewField.DisplayName = "" Then
                            ' If we didn't find a View Field, check to see if there's an entity field -- use it in place of the below translation
                            If Not Me.Columns(lngCount).EntityField Is Nothing Then
                                ' An empty view-field caption falls back to the entity field's
                                ' culture-specific name, then to a culture lookup of the column's
                                ' own name, and finally to that name unchanged.
                                .Caption = Me.Columns(lngCount).EntityField.DisplayNameWithCulture(_userCredentials.CultureID, False, _userCredentials)
                            ElseIf Not IsNothing(_userCredentials) Then
                                .Caption = BusinessLogic.CultureUtility.GetCultureLocal(Me.Columns(lngCount).DisplayName, _userCredentials.CultureID, _userCredentials)
                            Else
                                .Caption = Me.Columns(lngCount).DisplayName
                            End If
                        Else
                            .Caption = Me.Columns(lngCount).ViewField.DisplayName
                        End If

                        ' handle allow sorting
                        If _userCredentials.SysAdminUser Then
                            ' System administrators can always sort; otherwise the view field's
                            ' metadata decides, and without metadata AllowSorting keeps the grid
                            ' column's existing value.
                            .AllowSorting = True
                        ElseIf Not Me.Columns(lngCount).ViewField.EntityFieldMetadata Is Nothing Then
                            .AllowSorting = Me.Columns(lngCount).ViewField.EntityFieldMetadata.AllowSorting
                        End If

                    ElseIf Me.Columns(lngCount).EntityField Is Nothing Then
                        ' this is odd but not an error...
                        If Not IsNothing(_userCredentials) Then
                            ' Without any field metadata the column's own name is localized when
                            ' credentials exist, and sorting is allowed.
                            .Caption = BusinessLogic.CultureUtility.GetCultureLocal(Me.Columns(lngCount).DisplayName, _userCredentials.CultureID, _userCredentials)
                        Else
                            .Caption = Me.Columns(lngCount).DisplayName
                        End If
                        .AllowSorting = True
                    Else
                        ' With no caption set explicitly, the entity field's culture-specific name
                        ' is used; an explicit caption is instead passed through the culture
                        ' lookup.
                        If Not Me.Columns(lngCount).DisplayNameSet Then
                            .Caption = Me.Columns(lngCount).EntityField.DisplayNameWithCulture(_userCredentials.CultureID, False, _userCredentials)
                        ElseIf Not IsNothing(_userCredentials) Then
                            .Caption = BusinessLogic.CultureUtility.GetCultureLocal(Me.Columns(lngCount).DisplayName, _userCredentials.CultureID, _userCredentials)
                        Else
                            .Caption = Me.Columns(lngCount).DisplayName
                        End If
                        ' handle allow sorting
                        If _userCredentials.SysAdminUser Then
                            .AllowSorting = True
                        Else
                            .AllowSorting = Me.Columns(lngCount).EntityField.AllowSorting
                        End If
                    End If
                    ' Whatever the branches above chose, the sort setting is then combined with a
                    ' check of the normalized SQL type against BIT and VARBINARY.
                    .AllowSorting = .AllowSorting AndAlso Not (Equality.Equals(strDataType, "BIT") OrElse Equality.Equals(strDataType, "VARBINARY"))

                    .Visible = Me.Columns(lngCount).Visible
                    .Width = Me.Columns(lngCount).Width
                    .AllowResizing = Me.Columns(lngCount).AllowResizing

                    ' A hyperlink column needs a view field that shows hyperlinks and allows
                    ' reading, and whose entity equals this list's EntityName ignoring case, e.g.
                    ' "account" matches "Account". The named style is added to the grid's style
                    ' collection.
                    If Not Me.Columns(lngCount).ViewField Is Nothing AndAlso Me.Columns(lngCount).ViewField.ShowHyperlinkInView AndAlso Me.Columns(lngCount).ViewField.AllowReadAccess AndAlso _
                        String.Compare(Me.Columns(lngCount).ViewField.Entity, Me.EntityName, True) = 0 Then
                        ' setting hyperlink cell style
                        csView = fgMain.Styles.Add("HyperlinkStyle")
                        bColHyperlink = True
                    End If

                    ' Field-level formatting applies only when the view has custom and field-level
                    ' formatting on and this view field opts out of view-wide formatting. A
                    ' hyperlink column keeps the hyperlink style in csView, so both sets of
                    ' settings land on one style.
                    If Not vwView Is Nothing AndAlso vwView.CustomFormatting AndAlso vwView.FieldLevelFormatting _
                        AndAlso Not Me.Columns(lngCount).ViewField Is Nothing AndAlso Me.Columns(lngCount).ViewField.UseViewFormatting = False Then

                        If bColHyperlink = False Then
                            csView = .StyleNew
                        End If

                        csView.BackColor = Me.Columns(lngCount).BackColor
                        csView.ForeColor = Me.Columns(lngCount).TextColor
                        csView.WordWrap = Me.Columns(lngCount).WordWrap
                        If csView.WordWrap = True Then
                            bWordWrapHeading = True
                        End If
                        ' The column font is replaced only when a font name is given;
                        ' objFontFamily and style are overwritten here and later reused for the
                        ' hyperlink font.
                        If Len(Me.Columns(lngCount).FontName) > 0 Then
                            objFontFamily = New FontFamily(Me.Columns(lngCount).FontName)

                            ' now get the style, bold, italic, etc
                            style = FontStyle.Regular
                            If Me.Columns(lngCount).FontBold Then style = style Or FontStyle.Bold
                            If Me.Columns(lngCount).FontItalic Then style = style Or FontStyle.Italic
                            If Me.Columns(lngCount).FontUnderline Then style = style Or FontStyle.Underline

                            objFont = New Font(objFontFamily, Me.Columns(lngCount).FontSize, style)
                            csView.Font = objFont

                        End If

                        csView.Border.Color = Me.Columns(lngCount).BorderColor
                        csView.Border.Width = Me.Columns(lngCount).BorderWidth

                        ' handle cell style borders
                        Select Case Me.Columns(lngCount).BorderStyle
                            Case ViewFieldBorderStyle.NotSet
                                ' NotSet copies the border style the column currently displays, so
                                ' only the color and width set above change.
                                csView.Border.Style = .StyleDisplay.Border.Style
                            Case ViewFieldBorderStyle.BorderDiagonalDown
                                csView.Border.Style = C1.Win.C1FlexGrid.BorderStyleEnum.Dotted
                            Case ViewFieldBorderStyle.BorderDiagonalUp
                                csView.Border.Style = C1.Win.C1FlexGrid.BorderStyleEnum.Double
                            Case ViewFieldBorderStyle.BorderHorizontal
                                csView.Border.Style = C1.Win.C1FlexGrid.BorderStyleEnum.Fillet
                            Case ViewFieldBorderStyle.BorderLeft
                                csView.Border.Style = C1.Win.C1FlexGrid.BorderStyleEnum.Flat
                            Case ViewFieldBorderStyle.BorderNone
                                csView.Border.Style = C1.Win.C1FlexGrid.BorderStyleEnum.Groove
                            Case ViewFieldBorderStyle.BorderOutline
                                csView.Border.Style = C1.Win.C1FlexGrid.BorderStyleEnum.Inset
                            Case ViewFieldBorderStyle.BorderRight
                                csView.Border.Style = C1.Win.C1FlexGrid.BorderStyleEnum.None
                            Case ViewFieldBorderStyle.BorderVertical
                                csView.Border.Style = C1.Win.C1FlexGrid.BorderStyleEnum.Raised
                        End Select

                        ' The column's custom format is set on the cell style, not on the column's
                        ' Format, and it comes from GetColumnFormat.
                        If Me.Columns(lngCount).ViewField.CustomFormat Then
                            csView.Format = Me.GetColumnFormat(Me.Columns(lngCount))
                        End If
                    End If

                    .AllowEditing = Me.Columns(lngCount).AllowInPlaceEdit

                    ' Alignment values other than these three leave TextAlign as it was.
                    Select Case Me.Columns(lngCount).Alignment
                        Case ViewFieldAlignment.Left
                            .TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter
                        Case ViewFieldAlignment.Center
                            .TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter
                        Case ViewFieldAlignment.Right
                            .TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
                    End Select

                    ' Dropdown lists are built only when AllowDragging is True on the column;
                    ' every other path sets an empty ComboList, which clears any list left from
                    ' before.
                    If .AllowDragging Then
                        If Not Me.Columns(lngCount).EntityField Is Nothing Then
                            If Me.Columns(lngCount).EntityField.GUITypeSingleSelect = FieldGUITypeSingleSelect.Dropdown Then
                                ' Entity fields shown as dropdowns load their choices through
                                ' LoadComboList, which queries the database for each such column
                                ' on every rebuild.
                                .ComboList = LoadComboList(Me.Columns(lngCount).EntityField.IsRequired, Me.Columns(lngCount).EntityField.Entity.Name, Me.Columns(lngCount).EntityField.Name)
                            ElseIf Me.Columns(lngCount).IsEmbeddedVirtualField AndAlso Not (Me.Columns(lngCount).EmbeddedVirtualTargetGE Is Nothing) Then
                                Dim strEntityName As String
                                Dim strFieldName As String
                                Dim bIsRequired As Boolean

                                ' For an embedded virtual field, three values are read from the
                                ' target object: an entity id, which is converted to Int64 and
                                ' resolved to an entity name, plus a field name and a required
                                ' flag. The list loads only if that target field is itself a
                                ' dropdown.
                                strEntityName = _zalleviaApplication.GetEntityName(System.Convert.ToInt64(Me.Columns(lngCount).EmbeddedVirtualTargetGE.GetValue(StringLookup.Decode("ᒮᓗᓝᓒᓝᓢᒲᒭ"))))
                                strFieldName = System.Convert.ToString(Me.Columns(lngCount).EmbeddedVirtualTargetGE.GetValue(StringLookup.Decode("ᒷᓊᓖᓎ")))
                                bIsRequired = CType(Me.Columns(lngCount).EmbeddedVirtualTargetGE.GetValue(StringLookup.Decode("ᒲᓜᒻᓎᓚᓞᓒᓛᓎᓍ")), Boolean)

                                If _zalleviaApplication.Entity(strEntityName).EntityMetaData.Fields(strFieldName).GUITypeSingleSelect = FieldGUITypeSingleSelect.Dropdown Then
                                    .ComboList = LoadComboList(bIsRequired, strEntityName, strFieldName)
                                End If
                            Else
                                .ComboList = String.Empty
                            End If
                        Else
                            .ComboList = String.Empty
                        End If
                    Else
                        .ComboList = String.Empty
                    End If

                    ' 7/21/03 set style with hyperlink

                    Try
                        ' The hyperlink font adds Underline to the last font family and style
                        ' built, which may come from the view or from an earlier column's font,
                        ' using this column's size. Without any family, the grid's font is
                        ' underlined. The style is then painted blue and assigned to the column.
                        If bColHyperlink Then

                            ' make it a hyperlink
                            If Not objFontFamily Is Nothing Then
                                csView.Font = New Font(objFontFamily, Me.Columns(lngCount).FontSize, style Or FontStyle.Underline)
                            Else
                                csView.Font = New Font(fgMain.Font, FontStyle.Underline)
                            End If
                            ' the cell style will be managed by hyperlink style and/or view field formatting
                            csView.ForeColor = System.Drawing.Color.Blue
                            ' make sure hyperlink format is set. 2/27/04
                            .Style = csView
                        End If

                    Catch e As Exception
                        ' A failure here only skips hyperlink styling for this column; the loop
                        ' carries on with the next one.
                        ExceptionManagement.ExceptionManager.Publish(e)
                    End Try

                End With

            Next


        Catch e As Exception
            ' Publishing the exception ends the rebuild without rethrowing, so callers get no
            ' signal that columns are missing.
            ExceptionManagement.ExceptionManager.Publish(e)
        End Try

    End Sub
    ''' <summary>
    ''' Maps a column's format category to a grid format string: None gives "", Custom gives the
    ''' column's own FormatString, and any category not listed gives Nothing. For Numeric with
    ''' thousands separator, 2 decimals and Minus, the result is "#,0.00;-#,0.00"; with parentheses
    ''' it is "#,0.00;(#,0.00)".
    ''' </summary>
    Private Function GetColumnFormat(ByVal col As ELVColumn) As String
        Select Case col.FormatCategory
            Case ViewFieldFormatCategory.None
                Return ""
            Case ViewFieldFormatCategory.SSN
                Return StringLookup.Decode("ᓍ")
            Case ViewFieldFormatCategory.Phone
                Return StringLookup.Decode("ᓐ")
            Case ViewFieldFormatCategory.Date
                Return "d"
            Case ViewFieldFormatCategory.Currency
                Return CurrencyFormatString
            Case ViewFieldFormatCategory.[Custom]
                Return col.FormatString
            Case ViewFieldFormatCategory.Numeric, ViewFieldFormatCategory.NumericCommas
                Dim currFmtCol As String
                If col.FormatUse1000Separator Then
                    currFmtCol = "#,0"
                Else
                    currFmtCol = "#0"
                End If

                ' Zero decimal places leaves just the integer part, e.g. "#,0".
                If col.FormatDecimalPlaces > 0 Then
                    currFmtCol += "." & Me.RepeatString(col.FormatDecimalPlaces, System.Convert.ToChar("0"))
                End If

                ' The commas category always groups thousands.
                If col.FormatCategory = ViewFieldFormatCategory.NumericCommas Then
                    ' NumericCommas without the separator flag turns "#0.00" into "#,0.00"; when
                    ' the separator is already present, "#0" does not occur and nothing changes.
                    currFmtCol = currFmtCol.Replace("#0", "#,0")
                End If
                ' The positive pattern is copied into a second, negative section after ";", with a
                ' leading minus or wrapped in parentheses.
                If col.FormatNegativeNumType = ViewFieldFormatNegativeNum.Minus Then
                    currFmtCol += ";-" & currFmtCol
                Else
                    currFmtCol += ";(" & currFmtCol & ")"
                End If
                Return currFmtCol
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' Concatenates ch count times, e.g. 3 and "0" give "000"; with a count of zero or less the
    ''' loop does not run and s is returned unassigned.
    ''' </summary>
    Private Function RepeatString(ByVal count As Integer, ByVal ch As String) As String
        Dim i As Integer
        Dim s As String
        For i = 0 To count - 1
            s += ch
        Next
        Return s
    End Function

    ''' <summary>
    ''' Builds the dropdown value list for one entity field from a parameterized query. The query
    ''' text is prefixed with the user's entities database, and the entity and field names go in as
    ''' NVarChar parameters. Query errors are rethrown, so inside RebuildGridColumns they end the
    ''' whole rebuild.
    ''' </summary>
    Private Function LoadComboList(ByVal bIsRequired As Boolean, ByVal strEntityName As String, ByVal strFieldName As String) As String
        Dim dtList As DataTable = Nothing
        Dim strList As String = Nothing
        Dim uDataAction As New DataServices.DataAction(_userCredentials)
        Dim p(1) As IDataParameter
        p(0) = uDataAction.GetDataParameter(StringLookup.Decode("ᒩᒮᓗᓝᓒᓝᓢᒷᓊᓖᓎ"), SqlDbType.NVarChar, strEntityName)
        p(1) = uDataAction.GetDataParameter(StringLookup.Decode("ᒩᒯᓒᓎᓕᓍᒷᓊᓖᓎ"), SqlDbType.NVarChar, strFieldName)
        Dim strSQL As String = StringLookup.Decode("ᒮᓁᒮᒬᒉ") & _userCredentials.EntitiesDatabase & StringLookup.Decode("ᒗᓍᓋᓘᒗᓜᓙᒰᓎᓝᒮᓗᓝᒯᓒᓎᓕᓍᒿᓊᓕᒫᓢᒷᓊᓖᓎᒉᒩᒮᓗᓝᓒᓝᓢᒷᓊᓖᓎᒕᒉᒩᒯᓒᓎᓕᓍᒷᓊᓖᓎ")
        Try
            ' The first column of each returned row gives one list entry, trimmed of surrounding
            ' spaces.
            dtList = uDataAction.GetDataTableParametrized(strSQL, CommandType.Text, p)
            If Not dtList Is Nothing Then
                For Each dr As DataRow In dtList.Rows
                    ' strList starts as Nothing, and in Visual Basic Nothing = "" is True, so the
                    ' first entry gets no leading separator. Every later entry is preceded by one.
                    strList = strList & CStr(IIf(strList = "", "", StringLookup.Decode("ᓥ"))) & Trim(CStr(dr(0)))
                Next
                dtList.Dispose()
            End If
            ' A field that is not required gets a leading separator, which gives the list an empty
            ' first choice. If the query returned no table, the result is just that separator, or
            ' Nothing when the field is required.
            If Not bIsRequired Then
                strList = StringLookup.Decode("ᓥ") & strList
            End If
            Return strList
        Catch ex As Exception
            Throw
        Finally
            ' The table is disposed here as well, so it is released even when the query or the
            ' loop throws.
            If Not dtList Is Nothing Then
                dtList.Dispose()
            End If
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Refreshes per-entity state: permissions, view extension, message filter, toolbar visibility
    ''' and the record limit. The bForceRequery argument is not read.
    ''' </summary>
    Private Sub RefreshEntityState(ByVal bForceRequery As Boolean)
        _entityPermissions = _zalleviaApplication.GetEntityPermissions(_entityName)

        ResetViewExtension()

        ' The message object is created and registered with the global coordinator only on the
        ' first call; later calls reuse the same listener.
        If m_EntityMessageObject Is Nothing Then
            m_EntityMessageObject = New ZalleviaMessage()
            ' Register the Message Object listener with the coordinator so that it gets called
            _zalleviaApplication.GlobalMessageCoordinator.RegisterListener(m_EntityMessageObject)

        End If

        ' The filter key is "ENTITY|" plus the upper-cased entity name, e.g. "Account" gives
        ' "ENTITY|ACCOUNT"; it is added on every call.
        m_EntityMessageObject.AddFilter("ENTITY|" & UCase(EntityName))

        ' These six toolbar tools are hidden when sub-types are in use and shown otherwise.
        uToolbar.Tools.Item(StringLookup.Decode("ᒪᓍᓍᒽᓘᒵᓒᓜᓝ")).SharedProps.Visible = Not _useSubTypes
        uToolbar.Tools.Item(StringLookup.Decode("ᒮᓡᓌᓎᓕ")).SharedProps.Visible = Not _useSubTypes
        uToolbar.Tools.Item(StringLookup.Decode("ᒯᓒᓗᓍ")).SharedProps.Visible = Not _useSubTypes
        uToolbar.Tools.Item(StringLookup.Decode("ᒶᓎᓜᓜᓊᓐᓒᓗᓐ")).SharedProps.Visible = Not _useSubTypes
        uToolbar.Tools.Item(StringLookup.Decode("ᒻᓎᓙᓘᓛᓝ")).SharedProps.Visible = Not _useSubTypes
        uToolbar.Tools.Item(StringLookup.Decode("ᒶᓊᓗᓊᓐᓎᒪᓕᓎᓛᓝᓜ")).SharedProps.Visible = Not _useSubTypes

        ' This flag decides whether the record-limit procedure runs. Without it the limit
        ' is 0.
        _recordsetLimitEnabled = _zalleviaApplication.Entity(_entityName).EntityMetaData.EnableRecordsetQueryLimitation

        ' next, run the stored procedure based on the entity's id
        If _recordsetLimitEnabled Then
            ' The stored procedure is qualified with the user's entities database, so it runs in
            ' that database.
            Dim strProcedure As String = UserCredentials.EntitiesDatabase & StringLookup.Decode("ᒗᓍᓋᓘᒗᓜᓙᒰᓎᓝᒮᓗᓝᓒᓝᓢᒻᓎᓌᓘᓛᓍᓜᓎᓝᒺᓞᓎᓛᓢᒵᓒᓖᓒᓝ")
            Dim p(1) As IDataParameter
            Try
                ' The entity id goes in as a BigInt input; the second parameter has no value and
                ' is marked Output to receive the limit.
                p(0) = GetDataAction.GetDataParameter(StringLookup.Decode("ᒩᒮᓗᓝᓒᓝᓢᒲᒭ"), SqlDbType.BigInt, _entityId)
                p(1) = GetDataAction.GetDataParameter(StringLookup.Decode("ᒩᒻᓎᓌᓘᓛᓍᓜᓎᓝᒺᓞᓎᓛᓢᒵᓒᓖᓒᓝ"), SqlDbType.Int)
                p(1).Direction = ParameterDirection.Output
                GetDataAction.ExecuteNonQueryParametrized(strProcedure, CommandType.StoredProcedure, p)

                ' A non-numeric output, such as a database null, gives a limit of 0.
                If Not IsNumeric(p(1).Value) Then
                    _recordsetQueryLimit = 0
                Else
                    _recordsetQueryLimit = CType(p(1).Value, Integer)
                End If
            Catch ex As Exception
                ' Any failure is published and gives a limit of 0, the same as when limiting is
                ' disabled, so the refresh itself never fails here.
                ExceptionManagement.ExceptionManager.Publish(ex)
                _recordsetQueryLimit = 0
            End Try
        Else
            _recordsetQueryLimit = 0
        End If

    End Sub

End Class
