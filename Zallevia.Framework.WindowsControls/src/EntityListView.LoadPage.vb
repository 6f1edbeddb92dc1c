Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.UltraWinStatusBar
Imports C1.Win.C1FlexGrid

Imports Zallevia.Framework.ExceptionManagement
Imports Zallevia.Framework.Application
Imports Zallevia.Framework.BusinessLogic
Imports Zallevia.Framework.BusinessLogic.GenericEntity
Imports Zallevia.Framework.DataServices


#Region "EntityListView"
Partial Public Class EntityListView
    Inherits System.Windows.Forms.UserControl

    Private _beforeLoadHandler As BeforeLoadEventHandler
    Private _afterLoadHandler As AfterLoadEventHandler


#Region " Class Member Declarations "



    'Sort information for the view


#End Region
    ''' <summary>Loads a page of data into the list view.</summary>
    ''' <param name="nPage">The page to load, starting at 1.</param>
    ''' <param name="bForceRefresh">Reload the view from the server when its columns are built.</param>
    Private Sub LoadPage(ByVal nPage As Integer, ByVal bForceRefresh As Boolean)
        Dim bCancel As Boolean = False
        Dim strPagedSql As String
        Dim strLast As String
        Dim lsql As String
        Dim r As IDataReader
        ' fire the BeforeLoad event; if any clients return true
        ' then we'll cancel the load
        Dim beforeLoadHandler As BeforeLoadEventHandler = _beforeLoadHandler
        ' The delegate is copied first so that the check and the call use the same handler. A
        ' handler that sets the flag to True cancels the whole load, including AfterLoad.
        If beforeLoadHandler IsNot Nothing Then
            beforeLoadHandler.Invoke(bCancel)
        End If
        If bCancel = False Then
            WaitForLoadingTimer()
            Dim nCurrentRecord As Integer = 0

            ' turn on a busy cursor
            Me.Cursor = Cursors.WaitCursor

            _loadStartTicks = DateTime.Now.Ticks
            _countQuery = ""
            ' Pages are numbered from 1.
            If nPage <= 0 Then
                Throw New ArgumentOutOfRangeException(StringLookup.Decode("ᓒᒹᓊᓐᓎ"), CultureUtility.GetCultureLocal(StringLookup.Decode("ᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒗᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒗᒹᓘᓙᓞᓕᓊᓝᓎᒰᓛᓒᓍᒗᒪᓛᓐᓞᓖᓎᓗᓝᒸᓞᓝᒸᓏᒻᓊᓗᓐᓎᒮᓡᓌᓎᓙᓝᓒᓘᓗ"), StringLookup.Decode("ᓒᒹᓊᓐᓎᒉᓙᓊᓛᓊᓖᓎᓝᓎᓛᒉᓖᓞᓜᓝᒉᓋᓎᒉᓊᓗᒉᓒᓗᓝᓎᓐᓎᓛᒉᓐᓛᓎᓊᓝᓎᓛᒉᓝᓑᓊᓗᒉᒙᒗ"), UserCredentials))
            Else

                If _pagingEnabled Then

                    ' The first page needs no offset, so only a row limit is put into the
                    ' source text.
                    If nPage = 1 Then
                        'Executes the first page
                        If _selectPosition > 1 Then
                            _countQuery = _selectSql.Substring(0, _selectPosition - 1)
                        Else
                            _countQuery = ""
                        End If
                        _countQuery = _countQuery & StringLookup.Decode("ᒼᒮᒵᒮᒬᒽᒉᒽᒸᒹᒉ") & _pageRowCount & Mid(_viewSql, _selectPosition + 6)
                    Else
                        ' This ordering is used when the view supplies no ORDER BY clause.
                        strLast = StringLookup.Decode("ᒸᒻᒭᒮᒻᒉᒫᓂᒉᒲᒭ")
                        If Not String.IsNullOrEmpty(_orderByClause) Then
                            strLast = _orderByClause
                        End If
                        ' The inner limit is _pageRowCount * nPage and the cutoff below is
                        ' _pageRowCount * (nPage - 1); with 50 rows per page, page 3 gives 150
                        ' and 100, which leaves the 50 rows after the first 100.
                        strPagedSql = StringLookup.Decode("ᒼᒮᒵᒮᒬᒽᒉᒽᒸᒹᒉ") & (_pageRowCount * nPage) & Environment.NewLine & StringLookup.Decode("ᒉᒻᒸᓀᓈᒷᒾᒶᒫᒮᒻᒑᒒᒉᒸᒿᒮᒻᒑ") & strLast & StringLookup.Decode("ᒒᒉᒻᓘᓠᒷᓞᓖᓋᓎᓛᓈᓡᒕ") & Environment.NewLine
                        ' Mid counts from 1 and Substring from 0, so both paging branches
                        ' resume at the same character of _viewSql; with
                        ' _selectPosition = 1 both start at index 6.
                        strPagedSql &= _viewSql.Substring(_selectPosition + 5)
                        _countQuery = StringLookup.Decode("ᒼᒮᒵᒮᒬᒽᒉᒽᒸᒹᒉ") & _pageRowCount & StringLookup.Decode("ᒉᒓᒉᒯᒻᒸᒶᒉᒑ") & strPagedSql & StringLookup.Decode("ᒒᒉᒿᓒᓎᓠᒼᓞᓋᒺᓞᓎᓛᓢᒉ") & Environment.NewLine & StringLookup.Decode("ᓀᒱᒮᒻᒮᒉᒻᓘᓠᒷᓞᓖᓋᓎᓛᓈᓡᒉᒧᒉ") & (_pageRowCount * (nPage - 1)) & StringLookup.Decode("ᒉᒸᒻᒭᒮᒻᒉᒫᓂᒉᒻᓘᓠᒷᓞᓖᓋᓎᓛᓈᓡᒉᒪᒼᒬ")
                    End If

                Else
                    ' With paging off, the full source query is run as it stands.
                    _countQuery = _viewSql
                End If
            End If
            ' only run when there is SQL to execute
            If _countQuery.Length > 0 Then

                ' The requested page is recorded so that column setup only happens on page 1.
                _currentPage = nPage

                ' show the waiting label
                lblWaiting.Text = CultureUtility.GetCultureLocal(StringLookup.Decode("ᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒗᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒗᒹᓘᓙᓞᓕᓊᓝᓎᒰᓛᓒᓍᒗᒻᓞᓗᓗᓒᓗᓐᒿᓒᓎᓠ"), StringLookup.Decode("ᒻᓞᓗᓗᓒᓗᓐᒉᒿᓒᓎᓠᒗᒗᒗ"), UserCredentials).Trim()

                If sBar.Visible Then
                    SetStatusPanelText(StringLookup.Decode("ᒶᓎᓜᓜᓊᓐᓎ"), CultureUtility.GetCultureLocal(StringLookup.Decode("ᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒗᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒗᒹᓘᓙᓞᓕᓊᓝᓎᒰᓛᓒᓍᒗᒻᓞᓗᓗᓒᓗᓐᒿᓒᓎᓠ"), StringLookup.Decode("ᒻᓞᓗᓗᓒᓗᓐᒉᒿᓒᓎᓠᒗᒗᒗ"), UserCredentials).Trim())
                End If
                ' Any cancellation left over from a previous load is cleared.
                _cancelRequested = False

                ' When the recordset limit is enabled and set, the query is wrapped in
                ' extra statements that carry _recordsetQueryLimit. Otherwise it runs unchanged.
                If _recordsetLimitEnabled AndAlso _recordsetQueryLimit > 0 Then
                    lsql = StringLookup.Decode("ᒼᒮᒽᒉᒻᒸᓀᒬᒸᒾᒷᒽᒉ") & _recordsetQueryLimit.ToString() & StringLookup.Decode("ᑶᑳ") & _countQuery & StringLookup.Decode("ᑶᑳᒼᒮᒽᒉᒻᒸᓀᒬᒸᒾᒷᒽᒉᒙ")
                Else
                    lsql = _countQuery
                End If

                If _synchronousMode Then
                    Try
                        ' CloseConnection ties the connection to the reader, so the connection
                        ' closes when the reader is closed.
                        r = GetDataAction().ExecuteDataReader(ApplyReadUncommitted(lsql), CommandBehavior.CloseConnection)
                        ' Columns are built only for the first page and only if they have not
                        ' been built yet. Without a view they are taken from the reader's own
                        ' fields.
                        If _viewId > 0 Then
                            If _currentPage = 1 AndAlso Not _gridPrepared Then
                                ProcessReader(Nothing, bForceRefresh)
                            End If
                        Else
                            ProcessReader(r)
                        End If
                        PopulateGrid(r)
                    Catch ex As Exception

                        ' The error is published and shown, and AfterLoad still fires.
                        ExceptionManager.Publish(ex)
                        ZalleviaMessageBox.CultureMsgBox(StringLookup.Decode("ᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒗᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒗᒸᓗᒭᓊᓝᓊᒻᓎᓊᓍᓎᓛᒬᓊᓕᓕᓋᓊᓌᓔᒗᒮᓛᓛᓘᓛᒲᓗᒼᓚᓕᒼᓝᓊᓝᓎᓖᓎᓗᓝ"), StringLookup.Decode("ᒪᓗᒉᓎᓛᓛᓘᓛᒉᓘᓌᓌᓞᓛᓛᓎᓍᒉᓠᓑᓒᓕᓎᒉᓎᓡᓎᓌᓞᓝᓒᓗᓐᒉᓝᓑᓎᒉᒼᒺᒵᒉᓜᓝᓊᓝᓎᓖᓎᓗᓝᒗᓤᓋᓛᓦᓤᒙᓦ"), UserCredentials, MsgBoxStyle.OkOnly, StringLookup.Decode("ᒪᓙᓝᓒᓏᓢᒉᒮᒵᒿ"), StringLookup.Decode("ᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒗᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒗᒸᓗᒭᓊᓝᓊᒻᓎᓊᓍᓎᓛᒬᓊᓕᓕᓋᓊᓌᓔᒗᒮᓛᓛᓘᓛᒲᓗᒼᓚᓕᒼᓝᓊᓝᓎᓖᓎᓗᓝᒽᓒᓝᓕᓎ"), New String() {ex.Message})
                        If Not r Is Nothing Then
                            r.Close()
                            r.Dispose()
                        End If

                    End Try
                Else

                    Try
                        ' make sure prev operation is not running.
                        If GetRetrieveData(False).StillExecuting Then
                            GetRetrieveData(False).CancelGetDataReader()
                        End If

                        GetRetrieveData(False).BeginGetDataReader(ApplyReadUncommitted(lsql), CommandBehavior.CloseConnection, 0, AddressOf QueueDataReader)
                        _asyncLoadStarted = True
                    Catch OperationInProgress As ZalleviaDataAsyncOperationInProgressException
                        ' publish the unexpected exception and start the query again
                        ExceptionManager.Publish(OperationInProgress)
                        GetRetrieveData(True).BeginGetDataReader(ApplyReadUncommitted(lsql), CommandBehavior.CloseConnection, 0, AddressOf QueueDataReader)

                    End Try
                    ' start the "waiting" timer
                    tmrWaiting.Start()

                    ' For a view, the columns come from the view definition and not from the
                    ' reader, so they are built here while the query is still running. Rows
                    ' arrive later through QueueDataReader.
                    If _currentPage = 1 AndAlso Not _gridPrepared AndAlso _viewId > 0 Then
                        ProcessReader(Nothing, bForceRefresh)
                    End If

                    ' set waiting flag
                    ApplyViewLayout(GetRetrieveData(False).StillExecuting)
                End If
            End If
            Dim afterLoadHandler As AfterLoadEventHandler = _afterLoadHandler
            If afterLoadHandler IsNot Nothing Then
                afterLoadHandler.Invoke()
            End If
        End If
    End Sub
    Private Function ApplyReadUncommitted(ByVal sSQL As String) As String

        ' Only view-based queries get the read-uncommitted rewrite. Ad hoc SQL passes through
        ' as given.
        If ViewID > 0 Then
            Return _zalleviaApplication.View(ViewID, False).SetIsolationReadUncommitted(sSQL)
        Else
            Return sSQL
        End If
    End Function
    Private Sub BuildNewRecordParameters()
        If ViewID > 0 Then
            _viewInfo = _zalleviaApplication.View(ViewID, False)

            ' add the form and record template IDs
            Dim formTemplateId As String = StringLookup.Decode("ᒥᒎᒯᓘᓛᓖᒽᓎᓖᓙᓕᓊᓝᓎᒲᒭᒎᒧᒉᒦᒉ") & _viewInfo.FormTemplateID
            formTemplateId = formTemplateId & StringLookup.Decode("ᓥᒥᒎᒻᓎᓌᓘᓛᓍᒽᓎᓖᓙᓕᓊᓝᓎᒲᒭᒎᒧᒉᒦ") & _viewInfo.RecordTemplateID

            ' Parameters that already hold the form template key are rebuilt from scratch.
            ' Other parameters get the IDs inserted before the closing token, and Replace does
            ' this at every occurrence. Non-empty text without the marker is left unchanged.
            If (NewRecordParameters = "") Then
                NewRecordParameters = StringLookup.Decode("ᒹᒪᒻᒪᒶᒼᒑ") & formTemplateId & StringLookup.Decode("ᒒ")
            ElseIf NewRecordParameters.Contains(StringLookup.Decode("ᒹᒪᒻᒪᒶᒼ")) Then
                If NewRecordParameters.Contains(StringLookup.Decode("ᒥᒎᒯᓘᓛᓖᒽᓎᓖᓙᓕᓊᓝᓎᒲᒭᒎᒧ")) Then
                    NewRecordParameters = StringLookup.Decode("ᒹᒪᒻᒪᒶᒼᒑ") & formTemplateId & StringLookup.Decode("ᒒ")
                Else
                    If ((NewRecordParameters.IndexOf(StringLookup.Decode("ᒒ"))) > 0) Then
                        NewRecordParameters = NewRecordParameters.Replace(StringLookup.Decode("ᒒ"), StringLookup.Decode("ᓥ") & formTemplateId & StringLookup.Decode("ᒒ"))
                    End If
                End If
            End If

        End If

    End Sub
    Private Sub ProcessReader(ByRef r As IDataReader)
        ProcessReader(r, False)
    End Sub
    Private Sub ProcessReader(ByRef r As IDataReader, ByVal bForceRefresh As Boolean)

        Try
            ' Grid setup runs only once per control. The flag is set below before the columns
            ' are rebuilt, so later pages refresh only the tools.
            If Not _gridPrepared Then
                PrepareGrid()


                If _viewId > 0 Then
                    LoadColumns(bForceRefresh)
                Else
                    If Not r Is Nothing Then
                        AddColumnsFromReader(r)
                        ' This tool is hidden when the columns come straight from a reader.
                        uToolbar.Tools(StringLookup.Decode("ᒱᓒᓎᓛᓊᓛᓌᓑᓢᒬᓕᓘᓜᓎ")).SharedProps.Visible = False
                    End If
                End If

                _gridPrepared = True
                RebuildGridColumns()
                ' This runs after the columns are rebuilt because it looks up the sort column
                ' by name.
                ApplySortOrder()
            End If
            LoadEntityActionTools()
            LoadRecordTools()

        Finally
            ' PrepareGrid turns redraw off, so it is turned back on here even if the setup
            ' throws.
            fgMain.Redraw = True
        End Try
    End Sub
    ''' <summary>
    ''' Get the preview pane template for the current view, or the entity's default preview pane template.
    ''' </summary>
    ''' <returns>The template id, or -1 if a template can not be found.</returns>
    ''' <remarks>Return -1 when a default template can not be found because this informs 
    ''' us that a template has already been looked for and that we should not try again.</remarks>
    Private Function GetPreviewPaneTemplateId() As Long
        Dim ptId As Long
        Try
            If ViewID > 0 Then

                Dim vi As ViewInfo = _zalleviaApplication.View(ViewID, True)
                If vi.PreviewPaneTemplateID > 0 Then
                    ptId = vi.PreviewPaneTemplateID
                Else
                    ptId = _zalleviaApplication.Entity(EntityID).EntityMetaData.DefaultPreviewPaneTemplateID
                End If
                vi = Nothing
            End If
            ' Any id below 1, including the 0 left when there is no view, becomes -1. If
            ' an exception is published, the function returns 0.
            Return If(ptId < 1, -1, ptId)
        Catch ex As Exception
            ExceptionManager.Publish(ex)
        End Try
    End Function
    ''' <summary>Setup the grid for display</summary>
    ''' <remarks></remarks>
    Private Sub PrepareGrid()
        With fgMain
            'First turn off redraw
            .Redraw = False
            .ExtendLastCol = True
            .Styles(StringLookup.Decode("ᒯᓒᓡᓎᓍ")).Border.Style = BorderStyleEnum.Raised


            ' The in-place editing right is read from the entity's permissions on every setup.
            If _zalleviaApplication.Entity(_entityName).GetPermissions().AllowInPlaceEditing = EntityPermissionType.True Then
                AllowInPlaceEditing = True
            Else
                AllowInPlaceEditing = False
            End If
            ' A positive template id enables the preview toggle.
            _previewTemplateId = GetPreviewPaneTemplateId()
            If _previewTemplateId > 0 Then
                AllowTogglePreview = True
            Else
                AllowTogglePreview = False
            End If
            ' The first setup forces NoEditMode. Later calls assign the current mode back to
            ' itself so that it is applied again under the permissions just read.
            If _initialized = False Then
                InPlaceEditMode = ELVInPlaceEditMode.NoEditMode
            Else
                'Reapply the current mode
                InPlaceEditMode = InPlaceEditMode
            End If


            _initialized = True
            .AllowResizing = AllowResizingEnum.Both
            .AllowMerging = AllowMergingEnum.Spill

            ' Only the header row and column 0 survive. Every other row and column is removed
            ' before the view is loaded again.
            .Cols.Fixed = 1
            .Cols(0).StyleDisplay.TextAlign = TextAlignEnum.CenterCenter
            .Cols(0).AllowResizing = False
            fgMain.Rows(0).AllowResizing = False
            .Rows.RemoveRange(1, .Rows.Count - 1)
            .Cols.RemoveRange(1, .Cols.Count - 1)


            'Column 0 always shows the current selection icon
            If HasSubViews() Then
                fgMain.SetCellImage(0, 0, imgListToolbar.Images(StringLookup.Decode("ᒱᓒᓎᓛᓊᓛᓌᓑᓢ")))
                fgMain.Cols(0).ImageAndText = False
                fgMain.Cols(0).ImageAlignFixed = ImageAlignEnum.CenterCenter
                fgMain.Cols(0).ImageAlign = ImageAlignEnum.CenterCenter
                fgMain.Cols(0).StyleFixedNew.BackColor = Color.White

            Else
                fgMain.SetCellImage(0, 0, Nothing)
            End If
            .Cols(0).Width = 20
            .Rows(0).Height = 20

        End With
    End Sub

    ''' <summary>
    ''' Setup the columns in the grid from the view
    ''' </summary>
    ''' <param name="bForceRefresh">Reload the view from the server</param>
    ''' <remarks></remarks>
    Private Sub LoadColumns(ByVal bForceRefresh As Boolean)

        Dim lngColLoop As Integer
        Dim viewInfo As ViewInfo
        Dim viewFields As ViewFields
        Dim entityInfo As EntityInfo
        Dim permissions As EntityPermissions
        Dim bAllowEditing As Boolean
        Dim enableFieldSecurity As Boolean


        ' Get the view specified CustomRowHeight.
        viewInfo = _zalleviaApplication.View(_viewId, bForceRefresh)
        ' A row height of zero or less in the view falls back to DEFAULT_ROW_Height (18).
        If viewInfo.RowHeight > 0 Then
            _rowHeight = viewInfo.RowHeight
        Else
            _rowHeight = DEFAULT_ROW_Height
        End If

        viewFields = viewInfo.ViewFields

        'Set the field level security flag if necessary
        entityInfo = _zalleviaApplication.Entity(_entityName)
        permissions = entityInfo.GetPermissions()
        ' Field-level security applies only when both edit and in-place editing are allowed.
        ' Otherwise it stays False.
        If permissions.Edit = EntityPermissionType.True AndAlso permissions.AllowInPlaceEditing = EntityPermissionType.True Then
            bAllowEditing = True
            enableFieldSecurity = entityInfo.EntityMetaData.FieldLevelSecurity
        Else
            bAllowEditing = False
        End If

        Columns.Clear()

        'Add the hash table
        _columnInfo = New Hashtable(viewFields.Count)

        'The first column
        Dim objdata As ColumnState
        'Add the column info for first col
        objdata = New ColumnState()
        ' The fixed column 0 gets its entry before the view fields, so it is always the first
        ' key added.
        objdata.Width = fgMain.Cols(0).Width
        objdata.Sequence = 0
        _columnInfo.Add(StringLookup.Decode("ᒯᓒᓡᓎᓍᒉᒬᓘᓕᓞᓖᓗ"), objdata)
        For lngColLoop = 0 To viewFields.Count - 1
            CreateColumn(viewFields(lngColLoop), entityInfo, viewInfo, bAllowEditing, enableFieldSecurity)
        Next


    End Sub


    ''' <summary>
    ''' Check if the field is a virtual field.
    ''' </summary>
    ''' <param name="fieldMeta"></param>
    ''' <returns>Return true if the filed is configured as Virtual column, else false.</returns>
    ''' <remarks>A field is said to Virtual when it is not persisted in DB i.e. Not In Table and also does not add data to the field.</remarks>
    Private Function IsLinkedField(ByVal fieldMeta As EntityFieldMetaData) As Boolean
        Try
            If fieldMeta Is Nothing Then
                Return False
            End If
            With fieldMeta
                'If the field is not a field in a table and also not an Updatable Field (is Insert only/UpdateOnly) and also the Field has a Join defined,
                'then this field is considered as Virtual Field here. Only Virtual Fields has JoinEntity and JoinEntityField defined.
                If (Not .InTable) AndAlso (Not .Updateable) AndAlso (.JoinedEntity <> Nothing) AndAlso (.JoinedField <> Nothing) AndAlso (.JoinForeignKey <> Nothing) Then
                    ' Get the Right FK field name from Joined Field
                    Dim fk As String = Convert.ToString(.JoinForeignKey)

                    If _zalleviaApplication.Entity(_entityName).EntityMetaData.Fields(fk).LinkType = FieldLinkType.ReverseJoin Then
                        Return True
                    End If

                End If
            End With
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Return False
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Get the joined entity record for the field which is a Virtual Field. This entity record keeps the Joined to other entity data.
    ''' </summary>
    ''' <param name="entityName"></param>
    ''' <param name="fieldName"></param>
    ''' <returns>Returns a entity record object which contains the Joined entity record, otherwise null.</returns>
    ''' <remarks>This method will only work for Virtual Field.</remarks>
    Private Function GetLinkedEntityObject(ByVal entityName As String, ByVal fieldName As String) As ZalleviaGenericEntityBase
        Try
            Dim FieldRecord As ZalleviaGenericEntityBase
            Dim entityInfo As EntityInfo = _zalleviaApplication.Entity(entityName)

            If entityInfo Is Nothing Then
                Return Nothing
            End If
            ' An unknown entity or field gives Nothing instead of an error.
            Dim fieldInfo As EntityFieldMetaData = entityInfo.EntityMetaData.Fields(fieldName)

            If (fieldInfo Is Nothing) Then
                Return Nothing
            End If

            FieldRecord = _zalleviaApplication.GetEntityObject(StringLookup.Decode("ᒮᓗᓝᓒᓝᓢᒯᓒᓎᓕᓍᓜ"), fieldInfo.ID)

            ' Check if its Virtual Field
            If (Not fieldInfo.InTable) AndAlso (Not fieldInfo.Updateable) AndAlso (fieldInfo.JoinedEntity <> Nothing) AndAlso (fieldInfo.JoinedField <> Nothing) AndAlso (fieldInfo.JoinForeignKey <> Nothing) Then
                Dim JoinedField As EntityFieldMetaData
                Dim joinedEntity As ZalleviaGenericEntityBase
                Dim JoinedToEntityName As String = fieldInfo.JoinedEntity
                Dim JoinedToFieldName As String = fieldInfo.JoinedField
                ' Get the Right FK field from Joined Field
                JoinedField = entityInfo.EntityMetaData.Fields(fieldInfo.JoinForeignKey)


                ' Get the joined entity record.
                If JoinedField.LinkType = FieldLinkType.ReverseJoin Then
                    ' The lookup recurses along reverse joins until it reaches a field that is
                    ' not virtual or cannot be resolved.
                    joinedEntity = GetLinkedEntityObject(JoinedToEntityName, JoinedToFieldName)
                    If joinedEntity IsNot Nothing Then
                        FieldRecord = joinedEntity
                    End If
                End If
            End If

            ' A record is returned only when the compared field differs from the fixed value.
            ' If FieldRecord is Nothing, GetValue throws, and the catch returns Nothing.
            If Not Equality.Equals(FieldRecord.GetValue(StringLookup.Decode("ᒵᓒᓗᓔᒽᓢᓙᓎ")), StringLookup.Decode("ᓎᓖᓋᓎᓍᓍᓎᓍ")) Then
                Return FieldRecord
            Else
                Return Nothing
            End If
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Return Nothing
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Maintains the initial sorting info.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ApplySortOrder()
        If ViewID > 0 Then
            Dim v As ViewInfo = _zalleviaApplication.View(ViewID, False)


            'If NullSort
            If v.PrimarySortField = "" Then

                _sortColumn = -1

            ElseIf fgMain.Cols.Contains(v.PrimarySortField) Then
                _sortColumn = fgMain.Cols(v.PrimarySortField).Index
                If v.PrimarySortAsc Then
                    _sortFlags = SortFlags.Ascending
                Else
                    _sortFlags = SortFlags.Descending
                End If
            Else
                _sortColumn = -1
            End If

            v = Nothing

        End If
    End Sub
End Class
#End Region
