Imports Zallevia.Framework.Application
Imports Zallevia.Framework.BusinessLogic
Imports Zallevia.Framework.DataServices

Partial Public Class EntityListView
    Inherits UserControl

    ''' <summary>
    ''' Looks up the tool for the requested action by key in the root tools collection and sends it
    ''' through HandleToolClick, so a call from code takes the same path as a user click. An enum
    ''' value with no case here leaves oItem as Nothing, and HandleToolClick still gets event args
    ''' holding that null tool.
    ''' </summary>
    Public Sub DoToolBarAction(ByVal iToolBar As ELVToolbarEnum)
        Dim oItem As Infragistics.Win.UltraWinToolbars.ToolBase = Nothing
        Dim oTools As Infragistics.Win.UltraWinToolbars.RootToolsCollection = Me.uToolbar.Tools
        Select Case iToolBar
            Case ELVToolbarEnum.DoAddToList
                oItem = oTools(StringLookup.Decode("ᒪᓍᓍᒽᓘᒵᓒᓜᓝ"))
            Case ELVToolbarEnum.DoBulkMessaging
                oItem = oTools(StringLookup.Decode("ᒶᓎᓜᓜᓊᓐᓒᓗᓐ"))
            Case ELVToolbarEnum.DoDelete
                oItem = oTools(StringLookup.Decode("ᒭᓎᓕᓎᓝᓎ"))
            Case ELVToolbarEnum.DoExcel
                oItem = oTools(StringLookup.Decode("ᒮᓡᓌᓎᓕ"))
            Case ELVToolbarEnum.DoFindDialog
                oItem = oTools(StringLookup.Decode("ᒯᓒᓗᓍ"))
            Case ELVToolbarEnum.DoInPlaceEdit
                oItem = oTools(StringLookup.Decode("ᒲᓗᒹᓕᓊᓌᓎᒮᓍᓒᓝ"))
            Case ELVToolbarEnum.DoNew
                oItem = oTools(StringLookup.Decode("ᒷᓎᓠ"))
            Case ELVToolbarEnum.DoOpen
                oItem = oTools(StringLookup.Decode("ᒸᓙᓎᓗ"))
            Case ELVToolbarEnum.DoPropertiesDialog
                oItem = oTools(StringLookup.Decode("ᒹᓛᓘᓙᓎᓛᓝᓒᓎᓜ"))
            Case ELVToolbarEnum.DoRefresh
                oItem = oTools(StringLookup.Decode("ᒻᓎᓏᓛᓎᓜᓑ"))
            Case ELVToolbarEnum.DoReportWizard
                oItem = oTools(StringLookup.Decode("ᒻᓎᓙᓘᓛᓝ"))
            Case ELVToolbarEnum.DoPreviewToggle
                oItem = oTools(StringLookup.Decode("ᒹᓛᓎᓟᓒᓎᓠ"))
        End Select
        oTools = Nothing

        Dim args As New Infragistics.Win.UltraWinToolbars.ToolClickEventArgs(oItem, Nothing)
        Me.HandleToolClick(Me, args)
    End Sub

    Public Sub CancelOperation()
        ' cancel the current operation with no message to user
        CancelOperation(False)
    End Sub

    ''' <summary>
    ''' Cancels only while Busy; when nothing is loading, the call does nothing.
    ''' </summary>
    Public Sub CancelOperation(ByVal InformUser As Boolean)
        Try
            ' protect against cancelling when nothing is happening
            If Me.Busy Then
                ' The caller's choice about informing the user holds only while CancelLoading
                ' runs. The Finally block always sets it back to True, so later cancels inform the
                ' user by default.
                _informUserOnCancel = InformUser
                CancelLoading(Nothing, Nothing)
            End If
        Catch e As Exception
            ' Exceptions are published, not rethrown, so callers of CancelOperation never see a
            ' failure.
            Zallevia.Framework.ExceptionManagement.ExceptionManager.Publish(e)
        Finally
            ' always reset cancel message to default
            _informUserOnCancel = True
        End Try
    End Sub

    ''' <summary>
    ''' Removes only the embedded controls whose type name matches, empties _paintItems, and drops
    ''' every grid row after row 0.
    ''' </summary>
    Public Sub Clear()
        Dim c As Control
        Dim i As Integer

        ' clear the rows in the grid and their controls
        i = fgMain.Controls.Count
        ' Walks from the last index down to the first, so each RemoveAt only shifts entries that
        ' were already visited.
        While i >= 1
            ' note that the controls collection is based on the index value AND the Zorder that the controls collection maintains
            ' the actual index of the control in the collection may not be the row number for the control.  
            ' deleting the controls from the first to last may cause a crash if you are deleting out of order, even if 
            ' the index values are in order.
            ' WARNING: If you try to iterate through an ascending list of control index values, deleting if the index you are interested in 
            ' of that type of control, you can crash the IDE
            c = fgMain.Controls(i - 1)
            ' The type name comparison ignores case. Controls of any other type stay in the
            ' collection and are not disposed.
            If String.Compare(c.GetType.Name, StringLookup.Decode("ᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠ"), True) = 0 Then
                fgMain.Controls.RemoveAt(i - 1)
                c.Dispose()
            End If
            i -= 1
        End While

        ' clear the select edit control array
        _paintItems.Clear()

        ' clear other info
        fgMain.Rows.RemoveRange(1, fgMain.Rows.Count - 1) ' long form for compile compliance

    End Sub


    ''' <summary>
    ''' Execute the view 
    ''' </summary>
    ''' <param name="ViewID">The view to execute</param>
    ''' <param name="ForceRefresh">Reload the view from the server</param>
    Public Sub ExecuteView(ByVal ViewID As Long, ByVal ForceRefresh As Boolean, ByVal FilterSQL As String)
        ' This overload always runs in asynchronous mode.
        ExecuteView(ViewID, ForceRefresh, False, FilterSQL)
    End Sub

    ''' <summary>
    ''' Execute the view 
    ''' </summary>
    ''' <param name="ViewID">The view to execute</param>
    ''' <param name="ForceRefresh">Reload the view from the server</param>
    ''' <param name="Synchronous">Should the view be executed with no user interface </param>
    Public Sub ExecuteView(ByVal ViewID As Long, ByVal ForceRefresh As Boolean, ByVal Synchronous As Boolean, ByVal FilterSQL As String)

        If _bringToFrontOnExecute Then
            Me.BringToFront()
        End If

        ' make sure we're not still in edit mode.  
        If Me.InPlaceEditMode = ELVInPlaceEditMode.AllowEditMode Then Me.InPlaceEditMode = ELVInPlaceEditMode.NoEditMode

        ' make sure if this list has unsaved settings, that they are saved before changing the view ID.
        ' We only need to update the user settings here.
        If _columnInfo IsNot Nothing Then UpdateUserSettings()

        ' the the view and entity id for this view
        Me.ViewID = ViewID

        ' _currentViewId becomes part of the per-user settings key read just below.
        _currentViewId = Me.ViewID

        ' The key joins a fixed prefix, the SQL login and the view ID, so the stored setting is
        ' separate for each user and view. Only when the returned value equals the compared string
        ' is _autoResizeColumns turned off; any other value turns it on.
        If _zalleviaApplication.GetUserValue(-1, -1, StringLookup.Decode("ᒪᒾᒽᒸᒻᒮᒼᒲᓃᒮᒿᒲᒮᓀᓈ") & _
        Me.UserCredentials.SQLLogin.ToString() & StringLookup.Decode("ᓈ") & _currentViewId, StringLookup.Decode("ᒽᒻᒾᒮ")) = StringLookup.Decode("ᒯᒪᒵᒼᒮ") Then
            'Sort preferences have not been set. Use these only the first time.
            _autoResizeColumns = False
        Else
            _autoResizeColumns = True
        End If

        ' set up things needed for execution.
        BuildNewRecordParameters()

        ' preview toggle needs to be a function of whether this view's preview pane is enabled or not
        If _viewInfo.ShowPreviewPane Then
            ' AllowTogglePreview is only ever set to True here. The else branch changes the mode
            ' but leaves AllowTogglePreview as it was.
            Me.AllowTogglePreview = True
            Me.PreviewToggleMode = ELVPreviewToggleMode.AllowPreviewMode
        Else
            Me.PreviewToggleMode = ELVPreviewToggleMode.NoPreviewMode
        End If

        'Fire the delegate to toggle preview pane. If the delegate is not set then toggle here.
        If Me.PreviewToggleMode = ELVPreviewToggleMode.AllowPreviewMode Then
            ' A container that supplied the delegate decides how the pane toggles;
            ' ApplyPreviewToggle is only the fallback when no delegate is set.
            If Not _clickTogglePreviewPane Is Nothing Then
                _clickTogglePreviewPane.Invoke(True)
            Else
                ApplyPreviewToggle(True)
            End If
        Else
            If Not _clickTogglePreviewPane Is Nothing Then
                _clickTogglePreviewPane.Invoke(False)
            Else
                ApplyPreviewToggle(False)
            End If

        End If

        ' in case of previous use, clear the old controls out
        Me.Clear()
        MyBase.Refresh()

        'validates the user credentials before accessing entities.
        If Me.UserCredentials Is Nothing Then
            Throw New elvConfigurationException(Me.UserCredentials, Me.EntityID)
        End If

        Try
            ' A loading exception from the wait cancels quietly, and execution then continues with
            ' the new view.
            Me.WaitForLoadingTimer()
        Catch le As elvLoadingException
            ' just get out
            Me.CancelOperation(False)
        End Try

        _synchronousMode = Synchronous
        Me.ViewID = ViewID
        ' Sub-views are rebuilt from scratch on every execute.
        Me.SubViews.Clear()

        Dim vi As Application.ViewInfo, sv As Application.SubView, i As Integer, ele As ELVSubView
        Dim pr As Prompt, ss As SQLStatement

        ' we align all the information we have for the view so we can use the ExecuteView functions unchanged
        vi = _zalleviaApplication.View(ViewID, ForceRefresh)

        ' A locked caption keeps the caller's text instead of the view name.
        If Not _captionLocked Then
            Me.Caption = vi.ViewName
        End If
        Me.EntityID = vi.EntityID

        ' A view must map to a positive entity ID. Otherwise a configuration error is raised
        ' before sub-views and prompts are processed.
        If Me.EntityID <= 0 Then Throw New elvConfigurationException(Me.UserCredentials, Me.EntityID)

        _columnsLoaded = vi.IsPromptedView

        ' transfer info from the generic ViewInfo class to ELV-specific classes
        Me.EnablePaging = vi.PagingEnabled
        Me.PageSize = vi.PagingSize

        ' Display name order: the referenced view's name, then the entity's display name in the
        ' user's culture, then the sub-view's own name.
        For i = 0 To vi.SubViews.Count - 1
            ' setup a subview object here.
            sv = vi.SubViews.Item(i)
            ele = New ELVSubView
            ' short name for displaying
            If sv.SubViewID > 0 Then
                ' Referenced sub-views are read with refresh off, even when the main view is
                ' force-refreshed.
                ele.Name = _zalleviaApplication.View(sv.SubViewID, False).ViewName
            Else ' subview is an entity
                If sv.EntityID > 0 Then
                    ele.Name = _zalleviaApplication.Entity(sv.EntityName).EntityMetaData.DisplayNameWithCulture(_userCredentials.CultureID, False, _userCredentials)

                Else
                    ele.Name = sv.Name
                End If
            End If
            ele.Description = sv.Description
            ele.EntityID = sv.EntityID
            ele.EntityName = sv.EntityName
            ele.ParentLink = sv.ParentLink
            ele.ChildLink = sv.ChildLink
            ele.IsGenerated = sv.IsGenerated
            ele.AllowEdit = sv.AllowEdit
            ele.AllowDelete = sv.AllowDelete
            ele.SQL = sv.SQL
            ele.SubViewID = sv.SubViewID
            Me.SubViews.Add(ele) ' add it to the collection
        Next

        ' set up paged mode
        If vi.PagingEnabled Then
            ' This branch only sets _pagingEnabled and never clears it. Later executes on this
            ' control, including ExecuteViewSQL, keep taking the paged path.
            _pagingEnabled = True
        End If

        ' handle case of a promptable view
        pr = New Prompt(Me)
        pr.UserCredential = _userCredentials
        ' Prompts are resolved against the view SQL before any filter is added.
        _viewSql = pr.ProcessPrompts(vi.ViewSQL)
        If _viewSql Is "" Then
            ' user cancelled out of process
            Me.ApplyViewLayout(False)
            Exit Sub
        End If

        ' penultimately, track the filter in a module level variable
        _extraFilterSql = FilterSQL


        ' parse the SQL statement to get additional information
        If _pagingEnabled = True Then
            ' In paged mode the filter is handed to SplitSqlParts, which merges it with any WHERE
            ' part of the statement. Otherwise SQLStatement appends it.
            SplitSqlParts(FilterSQL)
        Else
            ' single statement execute
            If FilterSQL IsNot Nothing AndAlso FilterSQL.Trim.Length > 0 Then
                'get the filter info from the SQL statement
                ss = New SQLStatement(_viewSql, _dataAction)
                'append the filter sql to the sql statement
                ss.AppendFilterSQL(FilterSQL)

                'copy the sql statement back to the grid
                _viewSql = ss.SQL
            End If
        End If

        ' clean up
        vi = Nothing

        ' set toolbar states
        Me.uToolbar.Tools(StringLookup.Decode("ᒹᓛᓘᓙᓎᓛᓝᓒᓎᓜ")).SharedProps.Enabled = True

        ' enable this here since the property dialog will now use this
        ' setup the form
        Me.mnuViewProperties.Enabled = True
        Me.UpdateToolbarVisibility()

        _gridPrepared = False

        ' The sub-view tool is shown only when the view has sub-views.
        Me.uToolbar.Tools(StringLookup.Decode("ᒱᓒᓎᓛᓊᓛᓌᓑᓢᒬᓕᓘᓜᓎ")).SharedProps.Visible = HasSubViews()

        ' generically execute this view 
        LoadPage(1, ForceRefresh)

        ' Runs after LoadPage. A non-empty parameter string from a ViewContainer parent replaces
        ' the one built by BuildNewRecordParameters.
        If Not Me.Parent Is Nothing AndAlso TypeOf Me.Parent Is ViewContainer Then
            Dim s As String = CType(Me.Parent, ViewContainer).GenerateParamString
            If s <> "" Then
                Me.NewRecordParameters = s
            End If
        End If

        ' update MRU list 
        If _updateMruList AndAlso Not _initialized Then
            Dim st As New DataAction(Me.UserCredentials)
            Dim sb As New System.Text.StringBuilder
            ' make sure we have a view id that is not in the current session
            ' if we call execute directly with a select SQL, the view ID is invalid
            ' the entity could also be invalid if the entity name is not filled in using the execute SQL call
            If Me.ViewID > 0 AndAlso _zalleviaApplication IsNot Nothing AndAlso _zalleviaApplication.Entity(Me.EntityID) IsNot Nothing AndAlso _zalleviaApplication.Entity(Me.EntityID).EntityMetaData.EnableMRU Then
                ' setup SP for doing this.  It returns a data table , but we're ignoring it.
                With sb
                    .Length = 0
                    .Append(_zalleviaApplication.GetEntityBaseDatabase(StringLookup.Decode("ᒿᓒᓎᓠᓜ")).ToString) ' database
                    .Append(StringLookup.Decode("ᒗᓍᓋᓘᒗᓜᓙᒶᓊᓒᓗᓝᓊᓒᓗᒮᓗᓝᓒᓝᓢᒶᓘᓜᓝᒻᓎᓌᓎᓗᓝᓕᓢᒾᓜᓎᓍᒵᓒᓜᓝᒉᒩᒮᓗᓝᓒᓝᓢᒦᒐᒿᓒᓎᓠᓜᒐ"))
                    .Append(StringLookup.Decode("ᒕᒉᒩᒻᓎᓌᓘᓛᓍᒲᒭᒦ") & Me.ViewID.ToString() & StringLookup.Decode("ᒕᒉᒩᒽᓢᓙᓎᒦᒐᒮᓡᓎᓌᓞᓝᓎᒐᒉᒉ"))
                End With
                ' The statement is built from fixed fragments plus the numeric view ID, and its
                ' result is not used.
                st.ExecuteNonQuery(sb.ToString)
            End If
        End If

        ' this is only needed the first time, not every subsequent time
        If Not _zalleviaApplication Is Nothing AndAlso Not _zalleviaApplication.UserCredentials Is Nothing AndAlso _zalleviaApplication.UserCredentials.CultureID > -1 Then
            ' Localized text is applied only for a non-negative culture ID.
            ' ELVConstants.UserCredentials is shared state and is overwritten on each such
            ' execute.
            Me.ApplyLocalizedText()
            ELVConstants.UserCredentials = _zalleviaApplication.UserCredentials
        End If

    End Sub

    ' pre-parse the parts of the SQL statement before any paged execute is performed.
    Private Sub SplitSqlParts(ByVal strFilterSQL As String)
        Dim mcSelectMatches As System.Text.RegularExpressions.MatchCollection
        Dim mcFromMatches As System.Text.RegularExpressions.MatchCollection
        Dim mcOrderByMatches As System.Text.RegularExpressions.MatchCollection
        Dim mcWhereMatches As System.Text.RegularExpressions.MatchCollection
        Dim mcParenMatches As System.Text.RegularExpressions.MatchCollection
        Dim mt As System.Text.RegularExpressions.Match
        Dim nLevelCount As Integer
        Dim nStringLocation As Integer
        Dim dictClauses As SortedList
        Dim sMatch As String
        Dim de As DictionaryEntry
        Dim fieldMeta As EntityFieldMetaData

        ' Resets every position so values from an earlier parse cannot leak into this one.
        _selectPosition = 0
        _fromIndex = 0
        _wherePosition = 0
        _orderByPosition = 0

        If _viewSql Is Nothing OrElse _viewSql.Length = 0 Then Throw New elvSQLSelectException(_viewSql)

        mcSelectMatches = _selectRegex.Matches(_viewSql)
        If mcSelectMatches.Count = 0 Then Throw New elvSQLSelectException(_viewSql)

        mcFromMatches = _fromRegex.Matches(_viewSql)
        mcOrderByMatches = _orderByRegex.Matches(_viewSql)
        mcWhereMatches = _whereRegex.Matches(_viewSql)
        mcParenMatches = _bracketRegex.Matches(_viewSql)

        ' With a single _selectRegex match there is no nesting check: the first from match and the
        ' last order-by and where matches are taken as the clauses.
        If mcSelectMatches.Count = 1 Then
            mt = mcSelectMatches(0)
            ' If the match starts on one of the two compared characters, the position is Index + 1
            ' (Index 0 gives 1). Otherwise InStr searches forward from the match.
            If _viewSql(mt.Index) = StringLookup.Decode("ᒼ") OrElse _viewSql(mt.Index) = StringLookup.Decode("ᓜ") Then
                _selectPosition = mt.Index + 1
            Else
                _selectPosition = InStr(mt.Index + 1, _viewSql, StringLookup.Decode("ᓜ"), CompareMethod.Text)
            End If
            'if there is no non-ambiguous clause, we have a real problem.
            If _selectPosition = 0 Then Throw New elvSQLSelectException(_viewSql)

            If mcFromMatches.Count > 0 Then
                mt = mcFromMatches(0)
                ' Starting InStr at Index + 1 turns the 0-based regex index into a 1-based start,
                ' so the search begins at the match itself.
                _fromIndex = InStr(mt.Index + 1, _viewSql, StringLookup.Decode("ᓏ"), CompareMethod.Text)
            Else
                _fromIndex = 0
            End If

            If mcOrderByMatches.Count = 0 Then
                _orderByPosition = 0
            Else
                ' The last match is used so that a clause inside an earlier subquery is not
                ' chosen.
                mt = mcOrderByMatches(mcOrderByMatches.Count - 1)
                _orderByPosition = InStr(mt.Index + 1, _viewSql, StringLookup.Decode("ᓘ"), CompareMethod.Text)
            End If

            If mcWhereMatches.Count = 0 Then
                _wherePosition = 0
            Else
                mt = mcWhereMatches(mcWhereMatches.Count - 1)
                _wherePosition = InStr(mt.Index + 1, _viewSql, StringLookup.Decode("ᓠ"), CompareMethod.Text)
            End If

        ElseIf mcSelectMatches.Count > 1 Then
            mt = mcSelectMatches(0)
            If _viewSql(mt.Index) = StringLookup.Decode("ᒼ") OrElse _viewSql(mt.Index) = StringLookup.Decode("ᓜ") Then
                _selectPosition = mt.Index + 1
            Else
                _selectPosition = InStr(mt.Index + 1, _viewSql, StringLookup.Decode("ᓜ"), CompareMethod.Text)
            End If
            'if there is no non-ambiguous clause, we have a real problem.
            If _selectPosition = 0 Then Throw New elvSQLSelectException(_viewSql)

            ' collect all clause positions after the first match, sorted by position
            dictClauses = New SortedList
            For Each mt In mcParenMatches
                If mt.Index > _selectPosition Then
                    ' Brackets are added first. Only _selectRegex matches check for an existing
                    ' key; the later Add calls throw on a duplicate position, because
                    ' SortedList.Add rejects duplicate keys.
                    dictClauses.Add(mt.Index, _viewSql.Substring(mt.Index, 1))
                End If
            Next
            For Each mt In mcSelectMatches
                If mt.Index > _selectPosition AndAlso Not dictClauses.ContainsKey(mt.Index) Then
                    dictClauses.Add(mt.Index, StringLookup.Decode("ᒼᒮᒵᒮᒬᒽ"))
                End If
            Next
            For Each mt In mcFromMatches
                If mt.Index > _selectPosition Then
                    dictClauses.Add(mt.Index, StringLookup.Decode("ᒯᒻᒸᒶ"))
                End If
            Next
            For Each mt In mcWhereMatches
                If mt.Index > _selectPosition Then
                    dictClauses.Add(mt.Index, StringLookup.Decode("ᓀᒱᒮᒻᒮ"))
                End If
            Next
            For Each mt In mcOrderByMatches
                If mt.Index > _selectPosition Then
                    dictClauses.Add(mt.Index, StringLookup.Decode("ᒸᒻᒭᒮᒻᒉᒫᓂ"))
                End If
            Next

            ' One bracket character raises the depth and the other lowers it. Keywords count only
            ' at depth 0.
            nLevelCount = 0
            For Each de In dictClauses
                nStringLocation = CInt(de.Key)
                sMatch = Convert.ToString(de.Value)

                If sMatch = StringLookup.Decode("ᒑ") Then
                    nLevelCount += 1
                ElseIf sMatch = StringLookup.Decode("ᒒ") Then
                    nLevelCount -= 1
                ElseIf nLevelCount = 0 Then
                    ' At base level
                    If _fromIndex = 0 Then
                        If sMatch = StringLookup.Decode("ᒯᒻᒸᒶ") Then
                            _fromIndex = InStr(nStringLocation + 1, _viewSql, StringLookup.Decode("ᓏ"), CompareMethod.Text)
                        End If
                    ElseIf _orderByPosition = 0 Then
                        If sMatch = StringLookup.Decode("ᓀᒱᒮᒻᒮ") Then
                            _wherePosition = InStr(nStringLocation + 1, _viewSql, StringLookup.Decode("ᓠ"), CompareMethod.Text)
                        ElseIf sMatch = StringLookup.Decode("ᒸᒻᒭᒮᒻᒉᒫᓂ") Then
                            _orderByPosition = InStr(nStringLocation + 1, _viewSql, StringLookup.Decode("ᓘ"), CompareMethod.Text)
                            Exit For
                        End If
                    End If
                End If
            Next
        End If

        ' With no order-by, or one placed before the where, a default ordering is built only for a
        ' positive view ID or for SQL that names the base view. In every other case _orderByClause
        ' is left unchanged.
        If _orderByPosition = 0 Or _orderByPosition < _wherePosition Then
            If Me.ViewID > 0 OrElse _viewSql.Contains(_baseView & StringLookup.Decode("ᒉ")) OrElse _viewSql.Contains(_baseView & StringLookup.Decode("ᒗ")) Then
                If Not _useSubTypes Then
                    _orderByClause = StringLookup.Decode("ᒸᒻᒭᒮᒻᒉᒫᓂᒉ") & _baseDatabase & StringLookup.Decode("ᒗᓍᓋᓘᒗ") & _baseView & StringLookup.Decode("ᒗᒲᒭᒉᒪᒼᒬ")
                Else
                    _orderByClause = StringLookup.Decode("ᒸᒻᒭᒮᒻᒉᒫᓂᒉ")
                    For Each fieldMeta In _zalleviaApplication.Entity(EntityName).EntityMetaData.Fields
                        If Convert.ToString(fieldMeta.ParentLinkedValue) <> "" OrElse fieldMeta.IsSequence Then
                            ' Each qualifying field is added with a trailing separator, and Left
                            ' then removes the final character.
                            _orderByClause = _orderByClause & _baseDatabase & StringLookup.Decode("ᒗᓍᓋᓘᒗ") & _baseView & StringLookup.Decode("ᒗ") & fieldMeta.Name & StringLookup.Decode("ᒉᒪᒼᒬᒕ")
                        End If
                    Next
                    ' With no qualifying field only the keyword is left, so the clause is cleared.
                    If _orderByClause = StringLookup.Decode("ᒸᒻᒭᒮᒻᒉᒫᓂᒉ") Then
                        _orderByClause = ""
                    Else
                        _orderByClause = Strings.Left(_orderByClause, Len(_orderByClause) - 1)
                    End If
                End If
            End If
        ElseIf _orderByPosition > 0 And _orderByPosition > _wherePosition Then
            _orderByClause = Mid(_viewSql, _orderByPosition)
            _viewSql = Strings.Left(_viewSql, _orderByPosition - 1)
        End If

        ' An existing where part is cut out of the source, and a joiner is added to it only when a
        ' filter follows. Without an existing where, a prefix is used only when a filter is given.
        If _wherePosition > 0 Then
            _whereSql = Mid(_viewSql, _wherePosition)
            If strFilterSQL IsNot Nothing AndAlso strFilterSQL <> "" Then
                _whereSql &= StringLookup.Decode("ᒉᓊᓗᓍᒉ")
            End If
            _viewSql = Strings.Left(_viewSql, _wherePosition - 1)
        ElseIf strFilterSQL Is Nothing OrElse strFilterSQL = "" Then
            _whereSql = ""
        Else
            _whereSql = StringLookup.Decode("ᒉᓀᓑᓎᓛᓎᒉ")
        End If

        ' glue in the user filter
        _whereSql &= strFilterSQL

        ' The select part ends just before the from position, and the from part runs to the end of
        ' the trimmed source.
        If _fromIndex > 0 Then
            _selectSql = Strings.Left(_viewSql, _fromIndex - 1)
            _fromSql = Mid(_viewSql, _fromIndex)
        Else
            _selectSql = _viewSql
            _fromSql = ""
        End If

        ' The separator is added only after non-empty from and where parts, so missing parts leave
        ' no gaps in the rebuilt SQL.
        _viewSql = _selectSql & StringLookup.Decode("ᑶᑳ") & _fromSql & _
            CStr(IIf(_fromSql = "", "", StringLookup.Decode("ᑶᑳ"))) & _whereSql & _
            CStr(IIf(_whereSql = "", "", StringLookup.Decode("ᑶᑳ"))) & _orderByClause
    End Sub

    Public Sub ExecuteView(ByVal ViewID As Long)
        ' execute the view 
        Me.ExecuteView(ViewID, False)

    End Sub

    Public Sub ExecuteView(ByVal ViewID As Long, ByVal ForceRefresh As Boolean)
        Me.ExecuteView(ViewID, ForceRefresh, Me.ExtraFilterSQL)
    End Sub

    Public Sub ExecuteViewSQL(ByVal SQL As String)
        ' execute the view 
        Me.ExecuteViewSQL(SQL, False)
    End Sub

    Public Sub ExecuteViewSQL(ByVal SQL As String, ByVal Synchronous As Boolean)
        ' An entity ID of -1 keeps the current EntityID; see the check in the full overload.
        Me.ExecuteViewSQL(-1, SQL, Synchronous)
    End Sub

    Public Sub ExecuteViewSQL(ByVal EntityID As Long, ByVal SQL As String)
        Me.ExecuteViewSQL(EntityID, SQL, False)
    End Sub

    ''' <summary>
    ''' Runs raw SQL with no saved view. The entity must end up positive, either passed in or
    ''' already set.
    ''' </summary>
    Public Sub ExecuteViewSQL(ByVal EntityID As Long, ByVal SQL As String, ByVal Synchronous As Boolean)
        ' execute the SQL directly.

        'validates the user credentials before accessing entities.
        If Me.UserCredentials Is Nothing Then
            Throw New elvConfigurationException(Me.UserCredentials, Me.EntityID)
        End If

        Try
            Me.WaitForLoadingTimer()
        Catch le As elvLoadingException
            ' just get out
            Me.CancelOperation(False)
        End Try

        If _bringToFrontOnExecute Then
            Me.BringToFront()
        End If

        If Me.ViewID <> -1 Then
            ' in case of previous use, clear the old controls out
            Me.Clear()
        End If

        ' set up things needed for execution.
        Me.BuildNewRecordParameters()

        ' the the view and entity id for this view
        _viewId = -1
        _synchronousMode = Synchronous
        If EntityID <> -1 Then Me.EntityID = EntityID ' save this value if set
        ' cant be valid if nothing when all said and done
        If Me.EntityID <= 0 Then Throw New elvConfigurationException(Me.UserCredentials, Me.EntityID)

        ' Columns are cleared only when the SQL differs, ignoring case, so running the same SQL
        ' again keeps the current column setup.
        If Columns.Count > 0 AndAlso String.Compare(_viewSql, SQL, True) <> 0 Then
            Me.Columns.Clear()
        End If

        _viewSql = SQL

        If _pagingEnabled Then
            ' In paged mode the SQL is split with no extra filter.
            SplitSqlParts("")
        End If

        ' set toolbar states
        Me.uToolbar.Tools(StringLookup.Decode("ᒹᓛᓘᓙᓎᓛᓝᓒᓎᓜ")).SharedProps.Enabled = False

        ' The properties tool and menu are turned off because raw SQL has no view properties to
        ' show.
        Me.mnuViewProperties.Enabled = False
        ' setup the form
        Me.UpdateToolbarVisibility()

        _gridPrepared = False

        ' this is only needed the first time, not every subsequent time
        If Not _zalleviaApplication Is Nothing AndAlso Not _zalleviaApplication.UserCredentials Is Nothing AndAlso _zalleviaApplication.UserCredentials.CultureID > -1 Then
            Me.ApplyLocalizedText()
            ELVConstants.UserCredentials = _zalleviaApplication.UserCredentials
        End If

        LoadData(1)

    End Sub

    Public Sub ExecuteViewSQL(ByVal SelectSQL As String, ByVal FromSQL As String)
        ' -1 keeps the current entity, and empty where and order-by parts are passed on.
        ExecuteViewSQL(-1, SelectSQL, FromSQL, "", "")
    End Sub

    Public Sub ExecuteViewSQL(ByVal EntityID As Integer, ByVal SelectSQL As String, ByVal FromSQL As String)
        ExecuteViewSQL(EntityID, SelectSQL, FromSQL, "", "")
    End Sub

    Public Sub ExecuteViewSQL(ByVal SelectSQL As String, ByVal FromSQL As String, ByVal WhereSQL As String)
        ExecuteViewSQL(-1, SelectSQL, FromSQL, WhereSQL, "")
    End Sub

    Public Sub ExecuteViewSQL(ByVal EntityID As Integer, ByVal SelectSQL As String, ByVal FromSQL As String, ByVal WhereSQL As String)
        ExecuteViewSQL(EntityID, SelectSQL, FromSQL, WhereSQL, "")
    End Sub

    Public Sub ExecuteViewSQL(ByVal SelectSQL As String, ByVal FromSQL As String, ByVal WhereSQL As String, ByVal OrderBySQL As String)
        ExecuteViewSQL(-1, SelectSQL, FromSQL, WhereSQL, OrderBySQL)
    End Sub

    Public Sub ExecuteViewSQL(ByVal EntityID As Integer, ByVal SelectSQL As String, ByVal FromSQL As String, ByVal WhereSQL As String, ByVal OrderBySQL As String)
        ExecuteViewSQL(EntityID, SelectSQL, FromSQL, WhereSQL, OrderBySQL, False)
    End Sub

End Class
