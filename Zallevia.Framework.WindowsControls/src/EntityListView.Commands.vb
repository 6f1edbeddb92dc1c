Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.Application
Imports Zallevia.Framework.ExceptionManagement
Imports Zallevia.Framework.BusinessLogic
Imports Zallevia.Framework.BusinessLogic.GenericEntity
Imports Zallevia.Framework.DigitalDashboard

#If Not CONFIG = "Mono" Then
Imports C1.Win.C1FlexGrid
Imports Infragistics.Win.UltraWinToolbars
#End If


Partial Public Class EntityListView
    Inherits System.Windows.Forms.UserControl
    Implements IDashboardComponent
    Implements IZalleviaViewPlugIn
    Implements IZalleviaViewExecuteNonUI
    Implements IFormComponent
    ' The culture key and the three message texts are hidden in this code; their names stand in for them.
    Private Const cEntityListView2 As String = "cEntityListView2"
    Private Const cCannotRunReportNoSQL As String = "cCannotRunReportNoSQL"
    Private Const cCannotRunViewNoIDOrSQL As String = "cCannotRunViewNoIDOrSQL"
    Private Const cCouldNotSortSystemView As String = "cCouldNotSortSystemView"
    ' The Views entity, its sort sub-type and fields.
    Private Const cViews As String = "Views"
    Private Const cViewDetail As String = "ViewSorts"
    Private Const cFldCreatedBy As String = "UserID"
    Private Const cFldvwsystemView As String = "SystemView"
    Private Const cFldvwdField As String = "FieldName"
    Private Const cFldvwdSortOrder As String = "SortOrder"
    Private Const cPeriod As String = "."
    Private Const cCloseBracket As String = "]"

    ''' <summary>
    ''' Exports the selected records, or the whole view when no record is selected, through the export wizard.
    ''' </summary>
    Private Sub ExportRecords()
        Try
            ' Auto refresh stays paused while the query is built and the wizard runs. The
            ' Finally block turns it back on for every exit path, including the early Exit
            ' Sub.
            Me.OnDisableAutoRefresh(EventArgs.Empty)
            Dim ewx As Zallevia.Framework.WindowsForms.Excel.ExportWizardForm
            Dim IDFilter As String
            Dim SelectIDs As New ArrayList(fgMain.Rows.Selected.Count)
            ' With no saved view the export can only use the view SQL, so an empty one stops
            ' here with a message.
            If Me.ViewID < 1 Then
                If Me.ViewSQL Is Nothing OrElse Me.ViewSQL.Length < 1 Then
                    ZalleviaMessageBox.CultureMsgBox(cEntityListView2, cCannotRunReportNoSQL, UserCredentials, MsgBoxStyle.Information, ExceptionManager.MessageBoxCaption(Me), "", Nothing)
                    Exit Sub
                End If
            End If

            ' The IDs are fetched as strings so they can be joined straight into an IN list.
            SelectIDs = Me.GetSelectedIDs(GetType(String))

            Dim ViewQuery As String
            If SelectIDs.Count > 0 Then
                ' For example, selected IDs 5 and 9 give "[ID] IN (5,9)". The WHERE or AND
                ' prefix is added below.
                IDFilter = "[ID] IN (" & String.Join(",", CType(SelectIDs.ToArray(GetType(String)), String())) & ")"
                Dim WhereIndex, OrderByIndex As Integer

                ' Paged views rebuild the query from the stored count parts. When
                ' _wherePosition is above zero, _whereSql is taken to already hold a WHERE
                ' clause, so the ID list joins it with AND.
                If Me.EnablePaging Then
                    ' VI 18697: Section rewritten.
                    If Me._wherePosition > 0 Then
                        IDFilter = IDFilter.Insert(0, "AND ")
                    Else
                        IDFilter = IDFilter.Insert(0, "WHERE ")
                    End If

                    ViewQuery = _selectSql & _fromSql & _whereSql & IDFilter & _orderByClause
                Else
                    'VI 15198 add id to end of column
                    ViewQuery = _viewSql.ToLower
                    IDFilter = IDFilter.Insert(0, "WHERE ")
                    WhereIndex = ViewQuery.IndexOf("where")
                    OrderByIndex = ViewQuery.IndexOf("order by")
                    ' The view's own filter is replaced by the ID list, not combined with it.
                    ' Any ORDER BY is kept after the new filter.
                    If WhereIndex >= 0 Then
                        If OrderByIndex >= 0 Then
                            ViewQuery = ViewQuery.Remove(WhereIndex, OrderByIndex - WhereIndex)
                        Else
                            ViewQuery = ViewQuery.Substring(0, WhereIndex)
                        End If
                        ViewQuery = ViewQuery.Insert(WhereIndex, IDFilter)
                    ElseIf OrderByIndex >= 0 Then
                        ViewQuery = ViewQuery.Insert(OrderByIndex, IDFilter)
                    Else
                        ViewQuery += " " & IDFilter
                    End If
                End If
            Else
                ' With nothing selected, the whole source query is exported unchanged.
                ViewQuery = _viewSql
            End If

            ' The Query parameter is added only once and then overwritten, so the shared
            ' command never carries two of them.
            If _zalleviaApplication.Command.Parameters("Query") Is Nothing Then
                _zalleviaApplication.Command.Parameters.Add(ViewQuery, "Query")
            Else
                _zalleviaApplication.Command.Parameters("Query") = ViewQuery
            End If

            ewx = New Zallevia.Framework.WindowsForms.Excel.ExportWizardForm()
            ewx.EntityBaseViewName = Me.EntityBaseViewName
            ewx.DoAction(_zalleviaApplication, _entityId, _viewId)

        Finally
            Me.OnEnableAutoRefresh(EventArgs.Empty)
        End Try
    End Sub

    ''' <summary>
    ''' Refresh method for the IZalleviaViewExecuteNonUI interface
    ''' </summary>
    ''' <param name="ForceRefresh">When true, forces a refresh of the view</param>
    ''' <remarks></remarks>
    Public Sub Refresh(ByVal ForceRefresh As Boolean) Implements Zallevia.Framework.Application.IZalleviaViewExecuteNonUI.Refresh
        'VI 13637: check if we are canceling
        'VI 14678: Use the .Cancel functionality

        Dim CancelThis As Boolean = False
        ' Handlers can set CancelThis to skip the whole refresh, including both events raised
        ' after it.
        RaiseEvent BeforeRefresh(CancelThis)
        If Not CancelThis Then 'VI 13637: Stop if we are canceling.
            'Bug 20690
            'Sometime edit mode still active when toggle called before refresh, so finish edit and toggle mode
            If Me.InPlaceEditMode = ELVInPlaceEditMode.AllowEditMode Then
                fgMain.FinishEditing()
                SavePendingChanges(Me.fgMain, Me.fgMain.Row)
                Me.InPlaceEditMode = ELVInPlaceEditMode.NoEditMode
            End If
            Me.UpdateUserSettings()
            ' A value of -1 means no saved view. The order is: saved view, with the extra
            ' filter only when it is not blank; then the raw SQL source; otherwise a message.
            If Me._viewId <> -1 Then
                If Not Me._extraFilterSql Is Nothing AndAlso Me._extraFilterSql.Trim.Length > 0 Then
                    Me.ExecuteView(Me._viewId, ForceRefresh, Me._extraFilterSql)
                Else
                    Me.ExecuteView(Me._viewId, ForceRefresh)
                End If
            ElseIf Me._viewSql <> "" Then
                Me.ExecuteViewSQL(Me._viewSql)
            Else
                ZalleviaMessageBox.CultureMsgBox(cEntityListView2, cCannotRunViewNoIDOrSQL, Me.UserCredentials, MsgBoxStyle.OkOnly, "", "", Nothing)
            End If
            ' These events are raised even when neither a view nor SQL was available to run.
            RaiseEvent ViewRefreshed()
            RaiseEvent AfterRefresh() 'VI 13637

        End If
    End Sub

    ''' <summary>
    ''' Applies proper grouping to grid based on grouping fields in metadata. Only applicable to one level grouping (no support for nested groups).
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Private Sub ApplyGrouping()

        ' Grouping is never applied to custom SQL views. RefreshSubtotals uses the same test.
        If Not Me._viewInfo Is Nothing AndAlso Me._viewInfo.GroupingEnabled AndAlso Not Me._viewInfo.IsCustomSQL Then

            fgMain.Tree.Column = 1

            fgMain.Styles(CellStyleEnum.Subtotal0).BackColor = Me._accentColor 'VI 16292: This line should come before the next line.
            fgMain.Styles(CellStyleEnum.Subtotal0).ForeColor = System.Drawing.Color.Black
            ' VI 16011
            Me.RefreshSubtotals()
            fgMain.SubtotalPosition = Me._viewInfo.GroupingSubtotalPosition

            ' Merging is limited to columns whose AllowMerging is set, which is only the group
            ' field below.
            fgMain.AllowDragging = AllowDraggingEnum.None 'Bug# 22033
            fgMain.AllowMerging = AllowMergingEnum.RestrictCols

            'Set the grouping field to allow merging cells
            Dim GroupField As String = Me._viewInfo.GroupField

            ' Skipped when the group field is blank or is not a grid column.
            If GroupField <> "" AndAlso Not fgMain.Cols.Item(GroupField) Is Nothing Then
                fgMain.Cols.Item(GroupField).AllowMerging = True
            End If

            'make sure column names match between the flex grid and the aggregated columns for summary
            'as well as what we are grouping on
            Dim i As Integer
            Dim j As Integer
            Dim szGroupCaption As String

            ' Columns 0 and 1 are skipped, and column 1 is the tree column. Only grid columns
            ' with a matching entry in Columns get a subtotal, and the first match wins.
            For j = 2 To fgMain.Cols.Count - 1

                For i = 0 To Me.Columns.Count - 1
                    If Columns(i).Name = fgMain.Cols(j).Name Then
                        ' For example, GroupFieldLocalString "Region" and GroupingCaption
                        ' "Sales" give "Sales (Region )". A blank caption gives "Region ".
                        szGroupCaption = Me._viewInfo.GroupFieldLocalString & " "
                        If Trim(Me._viewInfo.GroupingCaption) <> "" Then
                            szGroupCaption = Me._viewInfo.GroupingCaption & " (" & szGroupCaption & ")"
                        End If

                        ' Level 0 subtotals, grouped on column 1, using the aggregate of the
                        ' matching view field for column j.
                        fgMain.Subtotal(Me.Columns(i).ViewField.AggregateFunction, 0, 1, j, szGroupCaption)
                        Exit For
                    End If
                Next

            Next
        End If

    End Sub

    ''' <summary>
    ''' Clears the subtotals of the grid when the view uses grouping. Works only with one level grouping (no nested group support)
    ''' </summary>
    ''' <remarks>
    '''
    ''' </remarks>
    Private Sub RefreshSubtotals()


        If Not Me._viewInfo Is Nothing AndAlso Me._viewInfo.GroupingEnabled AndAlso Not Me._viewInfo.IsCustomSQL Then

            fgMain.Subtotal(AggregateEnum.Clear)

        End If

    End Sub

    ''' <summary>
    ''' Handles the HandleDestroyed event of the UserControl
    ''' </summary>
    ''' <param name="sender">The object that fired the event.</param>
    ''' <param name="e">The arguments generated by the event.</param>
    ''' <remarks>
    ''' </remarks>
    Private Sub CleanUpOnHandleDestroyed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.HandleDestroyed
        ' VI 14561: Try to stop the "busy" when we move away from the grid.
        If Me.Busy Then Me.CancelOperation(False)
        'VI 15203 use toplevel objects to remove handler
        'VI 16275 explicitly remove from scopes property here
        If m_EntityMessageObject IsNot Nothing Then
            ' Unregistering stops the coordinator from delivering entity messages to a control
            ' that no longer has a handle.
            Me._zalleviaApplication.GlobalMessageCoordinator.UnRegisterListener(m_EntityMessageObject)
            Me.m_EntityMessageObject = Nothing
        End If
        'Remove this view from all view dependencies
        _newRecordActions.Remove(GetTopLevelELV)
        _openRecordActions.Remove(GetTopLevelELV)
        _deleteRecordsActions.Remove(GetTopLevelELV)
        UpdateUserSettings()

    End Sub

    ''' <summary>
    ''' Restores the view ID saved before the view SQL was executed.
    ''' </summary>
    ''' <param name="Cancel">Not used.</param>
    ''' <remarks>
    ''' </remarks>
    Private Sub RestoreSavedViewId(ByRef Cancel As Boolean)
        ' This is attached to BeforeLoad only while ExecuteViewSQL runs from an ADD message.
        ' It puts back the view ID saved before the load. Cancel is never set.
        Me._viewId = Me._savedViewId
    End Sub

    ''' <summary>
    ''' Handles messages about added, updated or deleted records of the entity shown in the grid.
    ''' </summary>
    ''' <param name="Topic">The topic of the message.</param>
    ''' <param name="Message">The message text.</param>
    ''' <remarks></remarks>
    Private Sub OnEntityMessageReceived(ByVal Topic As String, ByVal Message As String) Handles m_EntityMessageObject.MessageReceived
        Dim RecordID As Long
        Dim Pos As Integer
        Dim IDText As String, Action As String

        ' The topic must match exactly, with the entity name upper-cased. The message is
        ' expected as "ACTION|ID|...".
        If Topic = "ENTITY|" & UCase(EntityName) Then
            Pos = InStr(Message, "|")
            If Pos > 0 Then
                Action = UCase(Strings.Left(Message, Pos - 1))
                If Action = "ADD" Then
                    ' ADD messages are ignored while tmrWaiting is running. Inside a
                    ' ViewContainer they are also ignored unless its node is selected.
                    If Not tmrWaiting.Enabled Then
                        If Not TypeOf Me.Parent Is ViewContainer OrElse (TypeOf Me.Parent Is ViewContainer AndAlso CType(Me.Parent, ViewContainer).ViewNodeSelected) Then
                            Dim Elapsed As Single = 0
                            If IsNumeric(txtElapsed.Text) Then
                                Elapsed = CSng(txtElapsed.Text)
                            End If
                            'only refresh when the last load was quick or the view has few records
                            If Elapsed < 2 Or RecordCount < fgMain.BottomRow - fgMain.TopRow + 25 Then
                                If Not _columnsLoaded Then
                                    _bringToFrontOnExecute = False
                                    Refresh(False)
                                Else
                                    ' ExecuteViewSQL may change _viewId. It is saved here,
                                    ' restored by the BeforeLoad handler during the load, and
                                    ' restored again afterwards. The handler is removed
                                    ' straight after, so later loads are unaffected.
                                    _savedViewId = _viewId
                                    If _viewSql <> "" Then
                                        AddHandler BeforeLoad, AddressOf RestoreSavedViewId
                                        ExecuteViewSQL(_viewSql)
                                        RemoveHandler BeforeLoad, AddressOf RestoreSavedViewId
                                    End If
                                    _viewId = _savedViewId
                                    _columnsLoaded = True
                                    uToolbar.Tools(StringLookup.Decode("ᒹᓛᓘᓙᓎᓛᓝᓒᓎᓜ")).SharedProps.Enabled = True
                                    mnuViewProperties.Enabled = True
                                End If
                            End If
                        End If
                    End If
                Else
                    ' A second "|" must follow the ID. For example, "UPDATE|42|..." gives
                    ' IDText "42".
                    Dim NextPos As Integer = InStr(Pos + 1, Message, "|")
                    IDText = Mid(Message, Pos + 1, NextPos - Pos - 1)
                    If IsNumeric(IDText) Then
                        RecordID = CLng(IDText)
                    Else
                        RecordID = -1
                    End If
                    If fgMain.Cols.Contains("ID") Then
                        Dim IDCol As Integer = fgMain.Cols("ID").Index
                        Dim FoundRow As Integer = -1
                        ' The current row is checked first to avoid a full scan. Row 0 is the
                        ' header.
                        If fgMain.Row > 0 And fgMain.Row < fgMain.Rows.Count AndAlso IsNumeric(fgMain.Rows(fgMain.Row)(IDCol)) AndAlso CLng(fgMain.Rows(fgMain.Row)(IDCol)) = RecordID Then
                            FoundRow = fgMain.Row
                        End If
                        If FoundRow = -1 Then
                            ' The first row with the ID wins. Records not shown in the grid
                            ' are ignored.
                            For i As Integer = 1 To fgMain.Rows.Count - 1
                                If IsNumeric(fgMain.Rows(i)(IDCol)) AndAlso CLng(fgMain.Rows(i)(IDCol)) = RecordID Then
                                    FoundRow = i
                                    Exit For
                                End If
                            Next
                        End If
                        If FoundRow <> -1 Then
                            If Action = "DELETE" Then
                                fgMain.Rows.Remove(FoundRow)
                            ElseIf Action = "UPDATE" Then
                                UpdateRow(FoundRow, _zalleviaApplication.GetEntityObject(EntityName, RecordID))
                            End If
                        End If
                    End If
                End If
            End If
            ' For ADD messages RecordID is never parsed, so 0 is passed to the preview pane.
            ' After a delete the pane is reshown with 0 in place of the removed record.
            If UCase(Action) = "DELETE" Then
                If Not SplitContainer1.Panel2Collapsed AndAlso _previewTemplateId > 0 Then
                    ShowFormTemplate(CInt(_previewTemplateId), 0)
                    _forcePreviewReload = True
                End If
            ElseIf Not SplitContainer1.Panel2Collapsed AndAlso _previewTemplateId > 0 Then
                _forcePreviewReload = True
                ShowFormTemplate(CInt(_previewTemplateId), CInt(RecordID))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Called when a row has changed.
    ''' </summary>
    Private Sub NotifyRowChanged(ByVal Source As String, ByVal Action As String, ByVal Data As String)
    End Sub

    ''' <summary>
    ''' Handles the RecordHistory menu click event, showing the history of the current record.
    ''' </summary>
    ''' <param name="sender">The object that fired the event.</param>
    ''' <param name="e">The arguments generated by the event.</param>
    Private Sub OnShowHistoryClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuRecordHistory.Click
        ' Nothing happens when the current row has no numeric ID cell.
        If IsNumeric(fgMain(fgMain.Row, "ID")) Then
            _zalleviaApplication.ShowRecordHistory(_entityName, CLng(fgMain(fgMain.Row, "ID")), Me.ParentForm)
        End If
    End Sub

    ''' <summary>
    ''' Handles the ViewProperties menu click event, showing the view record and refreshing after changes.
    ''' </summary>
    ''' <param name="sender">The object that fired the event.</param>
    ''' <param name="e">The arguments generated by the event.</param>
    Private Sub OnViewDetailsClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuViewProperties.Click
        ' Only saved views have a view record to show. The view is refreshed, and forced, only
        ' when the dialog returns OK.
        If ViewID > 0 Then
            Try
                Me.OnDisableAutoRefresh(EventArgs.Empty)
                Dim ViewEntity As ZalleviaGenericEntityBase = Nothing
                If _zalleviaApplication.DisplayViewRecordDialog(ViewID, ViewEntity, Me.ParentForm) = DialogResult.OK Then
                    Refresh(True)
                End If
            Catch ex As Exception
                ' Errors are published and not rethrown, so auto refresh is still re-enabled
                ' below.
                ExceptionManager.Publish(ex)
            Finally
                Me.OnEnableAutoRefresh(EventArgs.Empty)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Handles the Refresh menu click event.
    ''' </summary>
    Private Sub OnRefreshClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuRefresh.Click
        Refresh(False)
    End Sub

    ''' <summary>
    ''' Handles the PrintRecord menu click event.
    ''' </summary>
    Private Sub OnPrintRecordClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuPrintRecord.Click
        ShowReportWizard()
    End Sub

    ''' <summary>
    ''' Handles the PrintView menu click event.
    ''' </summary>
    Private Sub OnPrintViewClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuPrintView.Click
        ZalleviaMessageBox.CultureMsgBox("EntityListView.PrintView", "Print View is not available.", UserCredentials, MsgBoxStyle.OkOnly, "", "", Nothing)
    End Sub

    ''' <summary>
    ''' Handles the MergeRecords menu click event.
    ''' </summary>
    ''' <param name="sender">The object that fired the event.</param>
    ''' <param name="e">The arguments generated by the event.</param>
    ''' <remarks>
    ''' </remarks>
    Private Sub OnMergeClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuMergeRecords.Click

        'Create the new Merge Record GUI
        Dim MergeGUI As New MergingGUI()

        'Initialize the Merge GUI with the current user, IDs which are selected and the entity which contains the IDs
        MergeGUI.Initialize(Me._userCredentials, Me.GetSelectedIDsText(), Me.EntityName)

        'Check to see if the ParentForm is modal and call the appropiate Show method
        If Me.ParentForm.Modal Then
            ' Parent forms that are modal pass True as the first argument. A ParentForm must
            ' be present.
            MergeGUI.Show(True, Me.ParentForm)
        Else
            MergeGUI.Show(False, Me.ParentForm)
        End If

    End Sub

    'VI 15616
    Private Sub OnColumnSortRequested(ByVal sender As Object, ByVal e As SortColEventArgs) Handles fgMain.BeforeSort
        'Fix to avoid Column Index out of range exception when sorting by clicking column header
        If _isApplyingSort Then

            'By clicking on a header in the header row along the top we may cause a sort.  Prior versions of
            'this code did nothing to abort sorting in the case of a click on the header, but we must be very careful
            'now because doing so could "shuffle" the order of rows in the grid, which would violate the currently
            'displayed sort order of the data.  A user could then click on a row element, causing the wrong row (or rows)
            'to expand or contract.
            If HasSubViews() Then
                ' This might have gotten triggered by a column header column click.  If so, ensure that the rows are moved
                ' to the top-most level.
                fgMain.Tree.Sort(0, e.Order, e.Col, e.Col)
                ' While the view's sort order is applied, the grid's own sort is always cancelled. With
                ' sub-views only the top-level nodes are sorted, so child rows stay under
                ' their parents.
                e.Handled = True
            Else
                e.Handled = True
            End If
        Else

            ' With no edit in progress and no sub-views, the grid sorts normally.
            If HasSubViews() Then
                ' This might have gotten triggered by a column header column click.  If so, ensure that the rows are moved
                ' to the top-most level.
                fgMain.Tree.Sort(0, e.Order, e.Col, e.Col)
                e.Handled = True
            End If
        End If
        'save the last sort eventargs so it can be applied after printing
        _sortColumn = e.Col
        _sortFlags = e.Order

    End Sub

    ''' <summary>
    ''' Handles the AfterResizeRow event of the grid, giving all top-level rows the height of the resized row.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">A RowColEventArgs that contains the event data.</param>
    ''' <remarks>
    ''' </remarks>
    Private Sub OnRowResized(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles fgMain.AfterResizeRow
        Dim GridRow As C1.Win.C1FlexGrid.Row
        ' The header row takes no further action.
        If e.Row = 0 Then
            e.Cancel = True
        ElseIf fgMain.Rows(e.Row).IsNode AndAlso fgMain.Rows(e.Row).Node.Level > 0 Then
            ' VI 14648: Don't permit resize on sub-levels of nodes.
            Me._ignoreNextMouseUp = True
        ElseIf Not fgMain.Rows(e.Row).IsNode OrElse (fgMain.Rows(e.Row).IsNode AndAlso fgMain.Rows(e.Row).Node.Level = 0) Then
            ' Restrict top-level nodes and regular grid rows.
            Me._ignoreNextMouseUp = True

            'resize all the rows to try to be consistent
            fgMain.Redraw = False
            Me._rowHeightChanged = True
            Me._rowHeight = fgMain.Rows(e.Row).HeightDisplay
            For Each GridRow In fgMain.Rows
                ' The header and nested node rows keep their own heights. Only ordinary rows
                ' and top-level nodes take the new height.
                If GridRow.Index > 0 AndAlso _
                    ((Not GridRow.IsNode) OrElse _
                    (GridRow.IsNode AndAlso GridRow.Node.Level = 0)) Then
                    GridRow.HeightDisplay = Me._rowHeight
                End If
            Next GridRow
            ' Changing every height moves the scroll position, so the resized row is selected
            ' and scrolled back into view.
            fgMain.Row = e.Row
            fgMain.ShowCell(e.Row, 1)
            fgMain.Redraw = True
            ' Listeners receive only the row index. The height is in _rowHeight.
            RaiseEvent AfterResizeRow(e.Row)

        End If
    End Sub

    ''' <summary>
    ''' Handles the AfterSort event of the grid, saving the sort order to the view and re-executing
    ''' the query when the view is paged.
    ''' </summary>
    ''' <param name="sender">The object that fired the event.</param>
    ''' <param name="e">The arguments generated by the event.</param>
    ''' <remarks>
    ''' </remarks>
    Private Sub OnSortOrderPersisted(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles fgMain.AfterSort
        'Bug 17941

        'Bug 23331
        'Only the user who created the view may change its sort order.

        Dim szSortOrder As System.String = CStr(IIf(e.Order = SortFlags.Ascending, "Ascending", "Descending"))
        Dim szColumnName As String = Me.fgMain.Cols(e.Col).Name

        If Me.ViewID > 0 Then

            Dim vi As ViewInfo = Me._zalleviaApplication.View(Me.ViewID, False)

            If Not vi Is Nothing Then
                ' Only the view's creator can save a sort, compared trimmed and
                ' case-insensitive. For other users nothing is saved and a paged view is not
                ' re-run.
                If Me.UserCredentials.SQLLogin.Trim.ToLower = CType(vi.Value(cFldCreatedBy), String).Trim.ToLower() Then
                    'VI 13323
                    Dim ViewModEntity As ZalleviaGenericEntityBase = Me._zalleviaApplication.GetEntityObject(cViews, ViewID)
                    'VI 14289 avoid error occurring on the next line for an update on a system view
                    If CInt(ViewModEntity.Fields.Item(cFldvwsystemView).Value) = 0 Then
                        Dim vdDetail As ZalleviaSubTypeBase = ViewModEntity.SubTypes(cViewDetail)
                        ' Clearing the detail leaves the clicked column as the view's only
                        ' sort column.
                        vdDetail.Clear()

                        Dim vwSort As ZalleviaGenericEntityBase = vdDetail.Add()

                        vwSort.SetValue(cFldvwdField, szColumnName)
                        vwSort.SetValue(cFldvwdSortOrder, szSortOrder)
                        vdDetail = Nothing
                        ' VI 14371: Unbound form will say no changes when it's save.  We must resave so that new detail rules are committed.

                        If ViewModEntity.Save(False) Then
                            ' After a successful save the view info is fetched again with
                            ' True.
                            vi = Me._zalleviaApplication.View(Me.ViewID, True)
                        End If

                        ' A grid sort only reorders the loaded page. With more than one page
                        ' the view is re-run so the saved order applies across all pages.
                        If _pagingEnabled AndAlso Me.TotalPages > 1 Then
                            'VI 13323
                            ExecuteView(Me.ViewID)
                        End If
                    Else
                        ZalleviaMessageBox.CultureMsgBox(cEntityListView2, cCouldNotSortSystemView, Me.UserCredentials, MsgBoxStyle.OkOnly, cViews, "", Nothing)
                        Exit Sub
                    End If
                Else
                    Exit Sub
                End If
            End If

        Else

            ' Views with no saved view sort on the server only when paged. A single page keeps
            ' the grid's own sort.
            If _pagingEnabled AndAlso Me.TotalPages > 1 Then

                'execute the sql
                If Me._fromSql.Contains(Me._baseView & cPeriod) OrElse Me._viewSql.Contains(Me._baseView & cCloseBracket) Then
                    Me._orderByClause = "ORDER BY " & Me._baseDatabase & ".dbo." & Me._baseView & "." & szColumnName
                Else
                    Me._orderByClause = "ORDER BY " & CStr(e.Col)
                End If

                If e.Order = SortFlags.Descending Then
                    Me._orderByClause &= " desc"
                Else
                    Me._orderByClause &= " asc"
                End If
                Me.ExecuteViewSQL(Me._selectSql, Me._fromSql, Me._whereSql, Me._orderByClause)
            End If
        End If

    End Sub


    ''' <summary>
    ''' Enables or disables a toolbar button of the outermost EntityListView.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Private Sub SetToolEnabled(key As String, Enabled As Boolean)
        ' Nested views share the toolbar of the outermost view.
        GetTopLevelELV().uToolbar.Tools(key).SharedProps.Enabled = Enabled
    End Sub


    ''' <summary>
    ''' Toggles visibility of the InPlaceEdit button as well as the delegate used to fire the button's click event.  This method should be called from the _TopEntityListView.Components().
    ''' </summary>
    ''' <param name="AllowInPlaceEditing">Boolean value determining button's visibility.</param>
    ''' <param name="ButtonClickDelegate">Delegate to inplace edit button's click event.</param>
    ''' <remarks>Bug 16892</remarks>
    Protected Sub ToggleInPlaceEditingButtonVisible(ByVal AllowInPlaceEditing As Boolean, ByVal ButtonClickDelegate As ClickInPlaceEditModeDelegate)
        Dim vlTopEntityListView As EntityListView = GetTopLevelELV()
        ' Button state and delegate are kept on the outermost view, so the last caller's
        ' delegate wins.
        vlTopEntityListView.uToolbar.Tools(StringLookup.Decode("ᒲᓗᒹᓕᓊᓌᓎᒮᓍᓒᓝ")).SharedProps.Visible = AllowInPlaceEditing
        vlTopEntityListView._clickInPlaceEditDelegate = ButtonClickDelegate
    End Sub

    'VI 16195 passing in the topEntityListview
    ''' <summary>
    ''' Toggles visibility of the TogglePreviewPane button, the preview pane splitter, as well as the delegate used to fire the button's click event.  This method should be called from the _TopEntityListView.Components().
    ''' </summary>
    ''' <param name="TogglePreviewPane">Boolean value determining the preview pane toolbar button's visibility.</param>
    ''' <param name="ButtonClickDelegate">Delegate to preview pane button's click event.</param>
    ''' <remarks>Bug 19626</remarks>
    Protected Sub TogglePreviewPaneButtonVisible(ByVal TogglePreviewPane As Boolean, ByVal ButtonClickDelegate As ClickTogglePreviewPaneDelegate)
        Dim vlShowPreviewPane As Boolean
        Dim vlTopEntityListView As EntityListView = GetTopLevelELV()
        'VI 14537: The preview pane only applies if the dashboard applies to a valid view.
        'If SQL is present for a dashboard situation, the process of merging the dashboard into view linkage
        'confuses things because by now the Toggle will have already been hit.  The upshot is that now ensure that ViewID is > 0, and 
        'that the views are a 1-1 match up.

        If ViewID > 0 AndAlso vlTopEntityListView.ViewID = ViewID Then
            vlShowPreviewPane = TogglePreviewPane
        Else
            vlShowPreviewPane = False
        End If
        vlTopEntityListView.uToolbar.Tools(StringLookup.Decode("ᒹᓛᓎᓟᓒᓎᓠ")).SharedProps.Visible = vlShowPreviewPane
        vlTopEntityListView._clickTogglePreviewPane = ButtonClickDelegate
        vlTopEntityListView.uToolbar.Tools("PreviewSplitter").SharedProps.Visible = vlShowPreviewPane
        If Not vlShowPreviewPane Then
            vlTopEntityListView.SplitContainer1.Panel2Collapsed = True

        End If
    End Sub

    ''' <summary>
    ''' Returns the outermost EntityListView control.
    ''' </summary>
    ''' <returns>EntityListView control</returns>
    ''' <remarks>
    ''' </remarks>
    Protected Function GetTopLevelELV() As EntityListView
        Dim c As Control

        'Locate first EntityListView (which could be the current view).
        c = Me
        ' The walk stops at a control with no parent, so the root control itself is never
        ' tested.
        Do Until c.Parent Is Nothing
            If TypeOf c Is EntityListView Then
                If TypeOf c.Parent Is ViewContainer Then
                    ' For example, for view B nested inside view A, and A inside a
                    ' ViewContainer, B's call returns A. An EntityListView ancestor that is
                    ' not under a ViewContainer hands the search to its own GetTopLevelELV.
                    Return c
                Else
                    If Not c Is Me Then
                        Return CType(c, EntityListView).GetTopLevelELV
                    End If
                End If
            End If
            c = c.Parent
        Loop
        ' When no EntityListView sits directly under a ViewContainer, the control itself is
        ' returned.
        Return Me
    End Function

    ''' <summary>
    ''' Handles the state of the in-place editing button.
    ''' </summary>
    ''' <value><c>True</c> or <c>False</c></value>
    ''' <returns>
    ''' <c>True</c> if the in-place editing button is pushed in (editing in-place is active),
    ''' <c>False</c> otherwise.
    ''' </returns>
    ''' <remarks>
    ''' </remarks>
    Protected Property InPlaceEditingButtonPushed() As Boolean
        Get
            Dim vlELV As EntityListView = Me.GetTopLevelELV()
            Return CType(vlELV.uToolbar.Tools(StringLookup.Decode("ᒲᓗᒹᓕᓊᓌᓎᒮᓍᓒᓝ")), StateButtonTool).Checked
        End Get
        Set(ByVal Value As Boolean)
            Dim vlELV As EntityListView = Me.GetTopLevelELV()
            CType(vlELV.uToolbar.Tools(StringLookup.Decode("ᒲᓗᒹᓕᓊᓌᓎᒮᓍᓒᓝ")), StateButtonTool).InitializeChecked(Value)
            ' Save, Undo and FilterDefault on the outermost view stay disabled while in-place
            ' editing is pushed in.
            vlELV.SetToolEnabled(StringLookup.Decode("ᒼᓊᓟᓎ"), Not Value)
            vlELV.SetToolEnabled("Undo", Not Value)
            vlELV.SetToolEnabled("FilterDefault", Not Value)
        End Set
    End Property
End Class
